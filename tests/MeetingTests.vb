Imports Microsoft.Office.Interop.Outlook

Public Class MeetingTests

    ''' <summary>
    ''' UseTollFree is written from the Boolean, so it reads True or False. Each number list holds
    ''' one US entry.
    ''' </summary>
    Private Shared Function Settings(ByVal useTollFree As Boolean) As String
        Return "[User Info]" & vbCrLf & "UserName=carol" & vbCrLf & "Password=0A1B" & vbCrLf &
            "[Meeting Info]" & vbCrLf & "UseTollFree=" & useTollFree & vbCrLf & "SkypePrefix=990044" & vbCrLf & "Passcode=4711021" & vbCrLf & "HostID=8833" & vbCrLf &
            "[Data]" & vbCrLf & "Includenumbers=UK 44 20 7946 0000, US 1 (555) 010-0199, DE 49 30 1234 5678" & vbCrLf &
            "Excludenumbers=US 1 (800) 555-0100, UK 0800 555 0101" & vbCrLf
    End Function

    ''' <summary>
    ''' The schedule button opens the meeting in an inspector and leaves that window open, so the
    ''' caller must close it or send from it.
    ''' </summary>
    Private Shared Function Schedule(ByVal started As StartedAddIn) As AppointmentItem
        started.Button("Schedule RenveRia Conference").Execute()
        Return CType(started.Outlook.ActiveInspector().CurrentItem, AppointmentItem)
    End Function

    <Fact>
    Public Sub ScheduleDisplaysAMeetingWithTheDialInDetails()
        Dim started As New StartedAddIn("carol", "0A1B", Settings(False))

        Dim meeting As AppointmentItem = Schedule(started)
        StartedAddIn.ItemWindow().Close()

        ' Only the US include entry feeds the location. GetNumber runs its digits together, so "US
        ' 1 (555) 010-0199" becomes 15550100199.
        Assert.Equal("Telephone #15550100199, conf ID: 4711021", meeting.Location)
        Assert.Equal(OlMeetingStatus.olMeeting, meeting.MeetingStatus)
        Assert.StartsWith("organizer@localhost has invited you to a conference call.", meeting.Body)
        ' The Skype number is SkypePrefix 990044 joined to Passcode 4711021, after a plus sign.
        Assert.Contains("From Skype call : +9900444711021" & vbCrLf, meeting.Body)
        ' The US entry is cut out of the include list, so the body lists only the UK and DE
        ' numbers, each on its own indented line.
        Assert.Contains(vbCrLf & "       UK 44 20 7946 0000" & vbCrLf & "       DE 49 30 1234 5678" & vbCrLf, meeting.Body)
        Assert.DoesNotContain("TollFree", meeting.Body)
        Assert.Equal("False", meeting.UserProperties.Find("SentStatus").Value)
        Assert.True(Guid.TryParse(CStr(meeting.UserProperties.Find("CustomId").Value), Nothing))

        ' The second schedule picks up the rewritten file, so the settings are read again each
        ' time a meeting is scheduled.
        IO.File.WriteAllText(started.SettingsFile, Settings(True))
        Dim tollFree As AppointmentItem = Schedule(started)
        StartedAddIn.ItemWindow().Close()
        Assert.Contains("TollFree Number is : " & vbCrLf & vbCrLf & "       US 1 (800) 555-0100" & vbCrLf & "       UK 0800 555 0101" & vbCrLf, tollFree.Body)
    End Sub

    <Fact>
    Public Sub SendRewritesTheCalendarCopyWithTheModeratorDetails()
        Dim started As New StartedAddIn("carol", "0A1B", Settings(False))
        Dim id As String = CStr(Schedule(started).UserProperties.Find("CustomId").Value)

        ' Sending rewrites the sender's calendar copy, which is then found through the CustomId
        ' set at scheduling.
        StartedAddIn.Click(StartedAddIn.ItemWindow(), "Send")

        Dim calendar As Items = started.Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar).Items
        Dim copy As AppointmentItem = calendar.Find("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/CustomId"" ='" & id & "'")
        ' The copy adds HostID 8833 as the moderator PIN. It lists the exclude numbers even though
        ' UseTollFree is False.
        Assert.Equal("Telephone #15550100199, conf ID: 4711021, Moderator PIN : 8833", copy.Location)
        Assert.StartsWith("You have scheduled a conference call.", copy.Body)
        Assert.Contains("Your Moderator PIN is : 8833", copy.Body)
        Assert.Contains("       US 1 (800) 555-0100" & vbCrLf & "       UK 0800 555 0101", copy.Body)
        Assert.Equal("True", copy.UserProperties.Find("SentStatus").Value)
        Dim request As MeetingItem = started.Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items.Cast(Of MeetingItem)().Single()
        Assert.StartsWith("organizer@localhost has invited you", request.Body)
        Assert.Null(StartedAddIn.ItemWindow())
        ' The add-in's private list of meetings, read through reflection, no longer holds the sent
        ' meeting.
        Dim meetings As IEnumerable(Of AppointmentItem) = GetType(ThisAddIn).GetProperty("_meetingColl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(started.AddIn)
        Assert.Empty(meetings)
    End Sub

    ''' <summary>
    ''' RemoveUsNumber takes the list ByRef and returns the US entry. The comma and space go with
    ''' the entry when another entry follows it, but stay in the rest when the entry is last. With
    ''' no US entry it returns "" and leaves the list as it was.
    ''' </summary>
    <Theory>
    <InlineData("US 1 (555) 010-0199, UK 44 20", "US 1 (555) 010-0199, ", "UK 44 20")>
    <InlineData("UK 44 20, US 1 (555) 010-0199, DE 49 30", "US 1 (555) 010-0199, ", "UK 44 20, DE 49 30")>
    <InlineData("UK 44 20, US 1 (555) 010-0199", "US 1 (555) 010-0199", "UK 44 20, ")>
    <InlineData("UK 44 20, DE 49 30", "", "UK 44 20, DE 49 30")>
    Public Sub RemoveUsNumberCutsTheUsEntryOut(ByVal numbers As String, ByVal usEntry As String, ByVal rest As String)
        Dim started As New StartedAddIn()
        Dim arguments As Object() = {numbers}

        ' Invoke writes the ByRef argument back into the arguments array, which is where the
        ' shortened list is read from.
        Dim removed As Object = GetType(ThisAddIn).GetMethod("RemoveUsNumber", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(started.AddIn, arguments)

        Assert.Equal(usEntry, removed)
        Assert.Equal(rest, arguments(0))
    End Sub

    <Fact>
    Public Sub GetNumberKeepsTheDigitsBeforeAnExtension()
        ' Only the digits ahead of the extension are kept, so "x12" adds nothing to 15550100142.
        Assert.Equal("15550100142", ThisAddIn.GetNumber("US 1 (555) 010-0142 x12"))
        Assert.Equal("15550100142", ThisAddIn.GetNumber("US 1 (555) 010-0142"))
        Assert.Equal("", ThisAddIn.GetNumber(""))
    End Sub

End Class
