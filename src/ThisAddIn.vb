' Outlook add-in that adds a temporary command bar for scheduling conference-call meetings and for
' account, options and about actions. IniConfig reads the INI file under AppPath and UserConfig
' also writes it; both create it from one template when it is missing. Startup builds the toolbar,
' copies registry credentials into the file when present, and hooks Inspectors and Sent Mail. Each
' scheduled meeting gets SentStatus "False" and a new GUID CustomId and joins _meetingColl, which
' wires its Open, Close and Send handlers. When its request reaches Sent Mail, the calendar copy
' with that CustomId gets the organizer text and SentStatus "True".
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core

Partial Public Class ThisAddIn

    ''' <summary>
    ''' Its NewInspector event stores each inspector Outlook opens in _Inspector. Shutdown sets this
    ''' field to Nothing, which, because it is WithEvents, also unhooks that handler.
    ''' </summary>
    Private WithEvents _InspectorCol As Outlook.Inspectors
    ''' <summary>
    ''' Only cleared at shutdown in this class. The GetOriginalBody and GetModifiedBody parameters
    ''' named _myMeeting shadow it inside those methods.
    ''' </summary>
    Private WithEvents _myMeeting As Outlook.AppointmentItem
    ''' <summary>
    ''' The Sent Mail folder's Items, kept in a field so the COM object and its ItemAdd subscription
    ''' live as long as the add-in. ItemAdd drives the post-send update of the calendar copy.
    ''' </summary>
    Private WithEvents _mySentItems As Outlook.Items
    ''' <summary>
    ''' The explorer that was active when the toolbar was built. Its Close handler sets this to
    ''' Nothing, and RemoveToolbarAndMenu releases it only if it is still set.
    ''' </summary>
    Private WithEvents _mainExplorer As Outlook.Explorer

    ''' <summary>
    ''' The add-in's command bar. It owns the popup and the schedule button, and the popup owns the
    ''' Manage Account, Options and About buttons. All are WithEvents fields so their Click handlers
    ''' bind and RemoveToolbarAndMenu can delete each one.
    ''' </summary>
    Private WithEvents _eldalioToolbar As Office.CommandBar
    Private WithEvents _manageHighSpeedPopup As Office.CommandBarPopup
    Private WithEvents _scheduleConferenceBtn As Office.CommandBarButton
    Private WithEvents _manageAccountBtn As Office.CommandBarButton
    Private WithEvents _optionsBtn As Office.CommandBarButton
    Private WithEvents _aboutBtn As Office.CommandBarButton

    ''' <summary>
    ''' A new form is created for each Options click and disposed once the dialog closes, so between
    ''' clicks this holds a disposed form.
    ''' </summary>
    Private WithEvents _frmOptions As frmOptions
    Public Const BCC_RECIPIENT As String = "schedule@bookings.example"

    ''' <summary>
    ''' Created on the first schedule click. Its Added, Removed and Cleared events attach and detach
    ''' the per-meeting handlers, so a meeting receives OnOpen, OnClose and OnSend only while it is
    ''' in this collection.
    ''' </summary>
    Private WithEvents _meetingColl As AppointmentCollection(Of Outlook.AppointmentItem)


#Region "Internal Code"

    ''' <summary>
    ''' Read-only view of the INI file at AppPath\IniFileName. The constructor writes the template
    ''' when the file is missing and then loads it once. Each getter looks its key up in that loaded
    ''' copy, trims the value and caches it in a field. When a key is absent, UserName, Password and
    ''' TollFreeNumber return an empty string. The other getters return their cached value instead,
    ''' which is an empty string (False for UseTollFree) until a read succeeds.
    ''' </summary>
    Public Class IniConfig
        Implements IDisposable


        ''' <summary>
        ''' Loaded once in New; Dispose drops it without saving.
        ''' </summary>
        Private _myIni As IniConfigration.IniFile
        ''' <summary>
        ''' Scratch reference reused by every getter, so after any read it holds the key looked up
        ''' last.
        ''' </summary>
        Private _key As IniConfigration.Key

        Private _userName As String = ""
        Private _password As String = ""
        Private _tollFreeNumber As String = ""
        Private _useTollFree As Boolean
        Private _confID As String = ""
        Private _skypeNumber As String = ""
        Private _confRoomNumber As String = ""
        Private _moderatorPin As String = ""
        Private _moderatorSkypeNumber As String = ""
        Private _moderatorTelNumber As String = ""
        Private _excludenumbers As String = ""

        ''' <summary>
        ''' Returns the untrimmed value of KeyName in SectionName of the given file. It returns an
        ''' empty string when INI is Nothing, when GetKey throws (the exception is swallowed) or
        ''' when the key is absent. Its local _key shadows the field, so calling it leaves the
        ''' getters' scratch key untouched.
        ''' </summary>
        Public Function GetKeyVal(ByVal INI As IniConfigration.IniFile, ByVal KeyName As String, ByVal SectionName As String) As String
            If Not INI Is Nothing Then
                Dim _key As IniConfigration.Key = Nothing

                Try
                    _key = INI.GetKey(KeyName, SectionName)
                Catch ex As Exception
                End Try

                If Not _key Is Nothing Then
                    Return _key.Value
                Else
                    _key = Nothing
                    Return ""
                End If

            Else
                Return ""
            End If
        End Function


        ''' <summary>
        ''' AppendText creates the file when it does not exist, so the template is written only on
        ''' first use and an existing file is never overwritten. Key names here must match the
        ''' getters exactly, including SkypeNumer as spelled. Only the two moderator keys are seeded
        ''' with non-empty values. UserConfig's constructor writes the same template, so a change to
        ''' one must be made in both.
        ''' </summary>
        Public Sub New()
            If Not System.IO.File.Exists(AppPath & "\" & IniFileName) Then
                Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(AppPath & "\" & IniFileName)
                Dim strData As String = ""
                strData &= "[User Info]" & Chr(13) & Chr(10)
                strData &= "UserName=" & Chr(13) & Chr(10)
                strData &= "Password=" & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strData &= "[Meeting Info]" & Chr(13) & Chr(10)
                strData &= "UseTollFree=" & Chr(13) & Chr(10)
                strData &= "SkypeNumer=" & Chr(13) & Chr(10)
                strData &= "SkypePrefix=" & Chr(13) & Chr(10)
                strData &= "Passcode=" & Chr(13) & Chr(10)
                strData &= "HostID=" & Chr(13) & Chr(10)
                strData &= "ModeratorSkypeNumber=456" & Chr(13) & Chr(10)
                strData &= "ModeratorTelephoneNumber=1555010100" & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strData &= "[Data]" & Chr(13) & Chr(10)
                strData &= "Includenumbers=" & Chr(13) & Chr(10)
                strData &= "Excludenumbers=" & Chr(13) & Chr(10)

                sw.Write(strData)
                sw.Close()
                sw = Nothing

            End If
            ' Loads the file, whether just written or already present, into _myIni; every getter
            ' reads from this copy.
            _myIni = New IniConfigration.IniFile(AppPath & "\" & IniFileName, True)

        End Sub

        Public ReadOnly Property IniPath() As String
            Get
                Return (AppPath & "\" & IniFileName)
            End Get
        End Property

        ''' <summary>
        ''' Writes the loaded contents back to IniPath. IniConfig has no setters, so the contents
        ''' written are what was read.
        ''' </summary>
        Private Sub SaveUserInfo()
            _myIni.Save(IniPath)
        End Sub

        ''' <summary>
        ''' An absent key returns an empty string and leaves _userName as it was.
        ''' </summary>
        Public ReadOnly Property UserName() As String
            Get
                _key = _myIni.GetKey("UserName", "User Info")
                If Not _key Is Nothing Then
                    _userName = _key.Value.Trim
                Else
                    Return ""
                End If
                Return _userName
            End Get
        End Property


        Public ReadOnly Property Password() As String
            Get
                _key = _myIni.GetKey("Password", "User Info")
                If Not _key Is Nothing Then
                    _password = _key.Value.Trim
                Else
                    Return ""
                End If
                Return _password
            End Get
        End Property
        ''' <summary>
        ''' Reads Includenumbers in section DATA, not a key of its own name. The body builders treat
        ''' it as a comma-separated list of phone entries and pull the US entry out of it with
        ''' RemoveUsNumber.
        ''' </summary>
        Public ReadOnly Property TollFreeNumber() As String
            Get
                _key = _myIni.GetKey("Includenumbers", "DATA")
                If Not _key Is Nothing Then
                    _tollFreeNumber = _key.Value.Trim
                Else
                    Return ""
                End If
                Return _tollFreeNumber
            End Get
        End Property

        ''' <summary>
        ''' Three cases give False: an empty value, a value CBool rejects (the exception is caught),
        ''' and an absent key before any successful read. Otherwise CBool decides: "True" or "1"
        ''' give True and "0" gives False. An absent key after a successful read returns the cached
        ''' value.
        ''' </summary>
        Public ReadOnly Property UseTollFree() As Boolean
            Get
                Try
                    _key = _myIni.GetKey("UseTollFree", "Meeting Info")
                    If Not _key Is Nothing Then
                        If _key.Value.Trim.Length > 0 Then
                            _useTollFree = CBool(_key.Value.Trim)
                        Else
                            Return False
                        End If

                    End If
                    Return _useTollFree
                Catch ex As Exception
                    Return False
                End Try

            End Get
        End Property

        ''' <summary>
        ''' Reads the Passcode key. An absent key returns the last value read, which is an empty
        ''' string at first.
        ''' </summary>
        Public ReadOnly Property ConfID As String
            Get
                _key = _myIni.GetKey("Passcode", "Meeting Info")
                If Not _key Is Nothing Then
                    _confID = _key.Value.Trim
                End If
                Return _confID
            End Get
        End Property

        ''' <summary>
        ''' Reads the key SkypeNumer, spelled as the template writes it.
        ''' </summary>
        Public ReadOnly Property SkypeNumber As String
            Get
                _key = _myIni.GetKey("SkypeNumer", "Meeting Info")
                If Not _key Is Nothing Then
                    _skypeNumber = _key.Value.Trim
                End If
                Return _skypeNumber
            End Get
        End Property

        ''' <summary>
        ''' Shares the _skypeNumber backing field with SkypeNumber, so the last read of either
        ''' property leaves its value in that field.
        ''' </summary>
        Public ReadOnly Property SkypePrefix As String
            Get
                _key = _myIni.GetKey("SkypePrefix", "Meeting Info")
                If Not _key Is Nothing Then
                    _skypeNumber = _key.Value.Trim
                End If
                Return _skypeNumber
            End Get
        End Property

        ''' <summary>
        ''' Reads the same Passcode key as ConfID, so on one file both return the same text. The
        ''' body builders print it as the conference room number.
        ''' </summary>
        Public ReadOnly Property ConferenceRoomNumber As String
            Get
                _key = _myIni.GetKey("Passcode", "Meeting Info")
                If Not _key Is Nothing Then
                    _confRoomNumber = _key.Value.Trim
                End If
                Return _confRoomNumber
            End Get
        End Property

        ''' <summary>
        ''' Reads HostID. GetModifiedBody uses it as the moderator PIN and also appends it after
        ''' SkypePrefix as the moderator's dial string.
        ''' </summary>
        Public ReadOnly Property ModeratorPin As String
            Get
                _key = _myIni.GetKey("HostID", "Meeting Info")
                If Not _key Is Nothing Then
                    _moderatorPin = _key.Value.Trim
                End If
                Return _moderatorPin
            End Get
        End Property

        Public ReadOnly Property ModeratorSkypeNumber As String
            Get
                _key = _myIni.GetKey("ModeratorSkypeNumber", "Meeting Info")
                If Not _key Is Nothing Then
                    _moderatorSkypeNumber = _key.Value.Trim
                End If
                Return _moderatorSkypeNumber
            End Get
        End Property


        Public ReadOnly Property ModeratorTelephoneNumber As String
            Get
                _key = _myIni.GetKey("ModeratorTelephoneNumber", "Meeting Info")
                If Not _key Is Nothing Then
                    _moderatorTelNumber = _key.Value.Trim
                End If
                Return _moderatorTelNumber
            End Get
        End Property

        ''' <summary>
        ''' Reads Excludenumbers in section DATA. The body builders print it under the toll-free
        ''' heading, one comma-separated entry per line.
        ''' </summary>
        Public ReadOnly Property Excludenumbers() As String
            Get
                _key = _myIni.GetKey("Excludenumbers", "DATA")
                If Not _key Is Nothing Then
                    _excludenumbers = _key.Value.Trim
                End If
                Return _excludenumbers
            End Get
        End Property


#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ''' <summary>
        ''' Only drops the references; nothing is saved. A second call does nothing beyond setting
        ''' the flag again.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _key = Nothing
                    _myIni = Nothing
                End If

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Read-write view of the same INI file. Setters change only the loaded copy through
    ''' ChangeValue, so nothing reaches disk until SaveUserInfo is called; Startup sets UserName and
    ''' Password and then saves. Unlike IniConfig, an absent key makes every getter return its
    ''' cached value. Each setter updates that cache too.
    ''' </summary>
    Public Class UserConfig
        Implements IDisposable

        Private _myIni As IniConfigration.IniFile
        Private _key As IniConfigration.Key

        Private _userName As String = ""
        Private _password As String = ""
        ''' <summary>
        ''' No initializer, so TollFreeNumber returns Nothing if it is read before the key is found
        ''' or a value is set.
        ''' </summary>
        Private _tollFreeNumber As String
        Private _useTollFree As Boolean

        ''' <summary>
        ''' Same template and loading as IniConfig's constructor; keep the two in step.
        ''' </summary>
        Public Sub New()
            If Not System.IO.File.Exists(AppPath & "\" & IniFileName) Then
                Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(AppPath & "\" & IniFileName)
                Dim strData As String = ""
                strData &= "[User Info]" & Chr(13) & Chr(10)
                strData &= "UserName=" & Chr(13) & Chr(10)
                strData &= "Password=" & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strData &= "[Meeting Info]" & Chr(13) & Chr(10)
                strData &= "UseTollFree=" & Chr(13) & Chr(10)
                strData &= "SkypeNumer=" & Chr(13) & Chr(10)
                strData &= "SkypePrefix=" & Chr(13) & Chr(10)
                strData &= "Passcode=" & Chr(13) & Chr(10)
                strData &= "HostID=" & Chr(13) & Chr(10)
                strData &= "ModeratorSkypeNumber=456" & Chr(13) & Chr(10)
                strData &= "ModeratorTelephoneNumber=1555010100" & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strData &= "[Data]" & Chr(13) & Chr(10)
                strData &= "Includenumbers=" & Chr(13) & Chr(10)
                strData &= "Excludenumbers=" & Chr(13) & Chr(10)

                sw.Write(strData)
                sw.Close()
                sw = Nothing
            End If
            _myIni = New IniConfigration.IniFile(AppPath & "\" & IniFileName, True)

        End Sub
        Public ReadOnly Property IniPath() As String
            Get
                Return (AppPath & "\" & IniFileName)
            End Get
        End Property
        ''' <summary>
        ''' Writes all pending ChangeValue edits to IniPath.
        ''' </summary>
        Public Sub SaveUserInfo()
            _myIni.Save(IniPath)
        End Sub

        ''' <summary>
        ''' The setter caches the value untrimmed, and the next get replaces it with the trimmed
        ''' file value.
        ''' </summary>
        Public Property UserName() As String
            Get
                _key = _myIni.GetKey("UserName", "User Info")
                If Not _key Is Nothing Then
                    _userName = _key.Value.Trim
                End If
                Return _userName
            End Get
            Set(ByVal Value As String)
                _userName = Value
                _myIni.ChangeValue("UserName", "User Info", _userName)
            End Set
        End Property


        Public Property Password() As String
            Get
                _key = _myIni.GetKey("Password", "User Info")
                If Not _key Is Nothing Then
                    _password = _key.Value.Trim
                End If
                Return _password
            End Get
            Set(ByVal Value As String)
                _password = Value
                _myIni.ChangeValue("Password", "User Info", _password)
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes Includenumbers in section Data, the same list that IniConfig exposes as
        ''' TollFreeNumber.
        ''' </summary>
        Public Property TollFreeNumber() As String
            Get
                _key = _myIni.GetKey("Includenumbers", "Data")
                If Not _key Is Nothing Then
                    _tollFreeNumber = _key.Value.Trim
                End If
                Return _tollFreeNumber
            End Get
            Set(ByVal Value As String)
                _tollFreeNumber = Value
                _myIni.ChangeValue("Includenumbers", "Data", _tollFreeNumber)
            End Set
        End Property

        ''' <summary>
        ''' An empty UseTollFree, as the template writes it, keeps the last value read (False at
        ''' first). Unlike IniConfig.UseTollFree there is no Try here: CBool of non-boolean text
        ''' throws to the caller.
        ''' </summary>
        Public Property UseTollFree() As Boolean
            Get
                _key = _myIni.GetKey("UseTollFree", "Meeting Info")
                If Not _key Is Nothing AndAlso _key.Value.Trim.Length > 0 Then
                    _useTollFree = CBool(_key.Value.Trim)
                End If
                Return _useTollFree
            End Get
            Set(ByVal Value As Boolean)
                _useTollFree = Value
                _myIni.ChangeValue("UseTollFree", "Meeting Info", _useTollFree.ToString)
            End Set
        End Property

        ''' <summary>
        ''' Writes the cached _userName and _password, not the file values, so on a new instance
        ''' they must first be read or set through the properties. Both must be non-blank after
        ''' trimming, or nothing is written. CreateSubKey opens regKey under HKEY_CURRENT_USER and
        ''' creates it if needed.
        ''' </summary>
        Public Sub SaveToRegistry()
            If ((_userName.Trim <> "") And (_password.Trim <> "")) Then
                My.Computer.Registry.CurrentUser.CreateSubKey(regKey).SetValue("UserName", _userName.Trim)
                My.Computer.Registry.CurrentUser.CreateSubKey(regKey).SetValue("Password", _password.Trim)
            End If

        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _key = Nothing
                    _myIni = Nothing
                End If

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

#End Region


#Region "Private Methods"

    ''' <summary>
    ''' AppPath is set first because IniConfig, UserConfig and the Manage Account handler all build
    ''' the INI path from it.
    ''' </summary>
    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup


        AppPath = ReturnAppPath()

        AddTrace("**************************************************************")
        AddTrace("Starting Application Start")
        ' Each of the three buffers becomes 5000 spaces: the format item {0,-5000} left-aligns an
        ' empty string in a field 5000 characters wide. The Manage Account handler overwrites
        ' strPass before it calls encryptPWD.
        strEncrypt = String.Format("{0,-5000}", "")
        strDecrypt = String.Format("{0,-5000}", "")
        strPass = String.Format("{0,-5000}", "")

        ' The toolbar must exist before the registry check below, which disables its buttons.
        CreateToolbarAndMenu()
        ' Without the registry key, every button except Options is disabled.
        ' SetELDALIOButtons turns them back on.
        If Not IsELDALIORegExist() Then
            ' The schedule button is created last, so it is Nothing when the toolbar could not
            ' be built, and there is no button to disable.
            If Not Me._scheduleConferenceBtn Is Nothing Then
                Me._manageAccountBtn.Enabled = False
                Me._scheduleConferenceBtn.Enabled = False
                Me._aboutBtn.Enabled = False
            End If
        Else
            ' Copies the registry credentials into the INI file's User Info section and saves it,
            ' because the Manage Account handler reads them only from the file. Each setter
            ' changes the loaded copy, and SaveUserInfo then writes both at once.
            Dim tmpUserConfig As New UserConfig
            tmpUserConfig.UserName = My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("UserName").ToString.Trim

            tmpUserConfig.Password = My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("Password").ToString.Trim

            tmpUserConfig.SaveUserInfo()
        End If

        ' These hooks are set whether or not the registry key exists.
        _InspectorCol = Application.Inspectors
        ' Meeting requests and cancellations that Outlook files here after sending raise ItemAdd,
        ' which updates the matching calendar appointment.
        _mySentItems = Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items
        AddTrace("Starting Application End")

    End Sub


    ''' <summary>
    ''' The toolbar is removed first, while the button fields still hold their objects. Setting each
    ''' WithEvents field to Nothing also removes the handlers bound through Handles. Any exception
    ''' stops the remaining steps and is shown in a message box.
    ''' </summary>
    Private Sub ThisAddIn_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        AddTrace("Shut down application Start")
        Try
            Me.RemoveToolbarAndMenu()
            Me._frmOptions = Nothing

            If Not Me._meetingColl Is Nothing Then
                ' Dispose runs only if the collection was ever created, which happens on the first
                ' schedule click.
                Me._meetingColl.Dispose()
            End If
            Me._meetingColl = Nothing
            Me._Inspector = Nothing
            Me._InspectorCol = Nothing
            Me._myMeeting = Nothing
            Me._mySentItems = Nothing
            Me._eldalioToolbar = Nothing


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        AddTrace("Shut down application End")
        AddTrace("**************************************************************")

    End Sub

    ''' <summary>
    ''' Order matters here. The body and both user properties are set before the item enters
    ''' _meetingColl, and Added wires the handlers before Display opens the inspector. This lets
    ''' OnSend and _mySentItems_ItemAdd find CustomId and SentStatus. Any failure is traced and
    ''' shown in a system-modal message box.
    ''' </summary>
    Private Sub _scheduleConferenceBtn_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _scheduleConferenceBtn.Click

        AddTrace("Schedule RenveRia Conference button Click Start")
        Dim _meeting As Outlook.AppointmentItem
        Dim _status As Outlook.UserProperty


        Try
            _meeting = Application.CreateItem(Outlook.OlItemType.olAppointmentItem)
            ' Created lazily, so the collection and its event wiring exist only once a meeting has
            ' been scheduled.
            If (_meetingColl Is Nothing) Then _meetingColl = New AppointmentCollection(Of Outlook.AppointmentItem)

            ' Resolves to the AppointmentItem overload because _meeting is declared as
            ' AppointmentItem. That overload also sets Location and turns the item into a meeting.
            Me.GetOriginalBody(_meeting)
            _status = _meeting.UserProperties.Add("SentStatus", Outlook.OlUserPropertyType.olText)
            _status.Value = "False"
            ' CustomId is a fresh GUID string for each meeting. _mySentItems_ItemAdd uses it as
            ' the key to find this appointment in the calendar after the request is sent.
            _meeting.UserProperties.Add("CustomId", Outlook.OlUserPropertyType.olText).Value = Guid.NewGuid().ToString
            Me._meetingColl.Add(_meeting)
            ' IndexOf finds the item just added, and Display shows it in a new inspector without
            ' blocking.
            Me._meetingColl(Me._meetingColl.IndexOf(_meeting)).Display()

        Catch ex As Exception
            AddTrace("Exception while creating / loading of meeting - " & ex.Message)
            MsgBox("Exception while creating / loading of meeting - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        Finally
            ' Only the local reference is cleared; _meetingColl still holds the appointment until
            ' OnClose removes it.
            _meeting = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Meeting-item variant of the attendee text. It sets the same subject and body as the
    ''' AppointmentItem overload but not Location or MeetingStatus. The three GetOriginalBody
    ''' overloads repeat the same body text, so a wording change must be made in each. Failures are
    ''' traced and shown, and the IniConfig is disposed in every case.
    ''' </summary>
    Private Sub GetOriginalBody(ByRef _myMeeting As Outlook.MeetingItem)
        Dim tmpConfig As IniConfig = Nothing
        Dim strBody As String = ""
        Dim strTollFreeNumber As String = ""

        Try
            tmpConfig = New IniConfig
            With _myMeeting
                Dim tmpNum As String = ""
                tmpNum = tmpConfig.TollFreeNumber
                ' tmpNum is passed ByRef, so RemoveUsNumber also strips the US entry from it, and
                ' the International list printed below omits that entry. For example, "UK 020, US
                ' 1-800-555 x12, DE 030" returns "US 1-800-555 x12, " and leaves tmpNum as "UK
                ' 020, DE 030". GetNumber then turns the removed entry into "1800555".
                strTollFreeNumber = GetNumber(RemoveUsNumber(tmpNum))
                .Subject = "Scheduled Conference Call"

                ' CurrentUser.Address is the session owner's address, so the invitation names
                ' whoever is logged on.
                strBody = Application.Session.CurrentUser.Address & " has invited you to a conference call." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "From Skype call : +" & tmpConfig.SkypePrefix & tmpConfig.ConfID & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strBody &= "To use a regular phone:" & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       From the US: call " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       # " & strTollFreeNumber.Trim & " (long distance costs apply)." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The Conference Room Number is : " & tmpConfig.ConferenceRoomNumber & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       International, call : " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                ' Each comma becomes a line break plus indent, giving every remaining entry its
                ' own line. With tmpNum "UK 020, DE 030", this prints "UK 020" and "DE 030" on two
                ' lines.
                strBody &= "       " & tmpNum.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The conference is free but premium national rate charges will apply to these calls." & Chr(13) & Chr(10)

                ' The toll-free list is added only when UseTollFree reads as True; GetModifiedBody
                ' always adds it.
                If tmpConfig.UseTollFree Then
                    strBody &= Chr(13) & Chr(10) & "       TollFree Number is : " & Chr(13) & Chr(10)
                    strBody &= Chr(13) & Chr(10) & "       " & tmpConfig.Excludenumbers.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10)
                End If

                .Body = strBody
                strBody = Nothing

            End With
        Catch ex As Exception
            AddTrace("Exception while Changing Message Body - " & ex.Message)
            MsgBox("Exception while Changing Message Body - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        Finally
            If Not tmpConfig Is Nothing Then
                tmpConfig.Dispose()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Attendee-facing text for a new meeting. The IniConfig values fill Subject, Location and
    ''' Body, and MeetingStatus olMeeting makes the appointment a meeting request that can carry
    ''' recipients. The schedule button calls this before the item is displayed, so the user sees
    ''' the text and can edit it. The body repeats the other overloads' text.
    ''' </summary>
    Private Sub GetOriginalBody(ByRef _myMeeting As Outlook.AppointmentItem, Optional ByVal useStatus As Boolean = True)
        Dim tmpConfig As IniConfig = Nothing
        Dim strBody As String = ""
        Dim strTollFreeNumber As String = ""

        Try
            tmpConfig = New IniConfig
            With _myMeeting
                Dim tmpNum As String = ""
                tmpNum = tmpConfig.TollFreeNumber
                strTollFreeNumber = GetNumber(RemoveUsNumber(tmpNum))
                .Subject = "Scheduled Conference Call"
                ' With the example list from the first overload, Location becomes "Telephone
                ' #1800555, conf ID: " followed by ConfID. If the list has no US entry, the number
                ' is empty.
                .Location = "Telephone #" & strTollFreeNumber.Trim & ", conf ID: " & tmpConfig.ConfID
                .MeetingStatus = Outlook.OlMeetingStatus.olMeeting

                strBody = Application.Session.CurrentUser.Address & " has invited you to a conference call." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                ' SkypePrefix and ConfID are joined with no separator after the "+".
                strBody &= "From Skype call : +" & tmpConfig.SkypePrefix & tmpConfig.ConfID & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strBody &= "To use a regular phone:" & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       From the US: call " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       # " & strTollFreeNumber.Trim & " (long distance costs apply)." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The Conference Room Number is : " & tmpConfig.ConferenceRoomNumber & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       International, call : " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                ' tmpNum here no longer contains the US entry removed above.
                strBody &= "       " & tmpNum.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The conference is free but premium national rate charges will apply to these calls." & Chr(13) & Chr(10)

                If tmpConfig.UseTollFree Then
                    strBody &= Chr(13) & Chr(10) & "       TollFree Number is : " & Chr(13) & Chr(10)
                    strBody &= Chr(13) & Chr(10) & "       " & tmpConfig.Excludenumbers.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10)
                End If

                .Body = strBody
                strBody = Nothing

            End With
        Catch ex As Exception
            AddTrace("Exception while Changing Message Body - " & ex.Message)
            MsgBox("Exception while Changing Message Body - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        Finally
            If Not tmpConfig Is Nothing Then
                tmpConfig.Dispose()
            End If
        End Try


    End Sub


    ''' <summary>
    ''' Collects the characters IsNumeric accepts, in order, and stops at the first "x" or "X", so
    ''' an extension is dropped: "US 1-800-555 x12" gives "1800555". Other characters are skipped,
    ''' and an empty string gives an empty string.
    ''' </summary>
    Public Shared Function GetNumber(ByVal _number As String) As String

        Dim strNumber As String = ""

        For Each c As Char In _number.ToCharArray
            If IsNumeric(c) Then
                strNumber &= c.ToString
            ElseIf c.ToString.ToLower = "x" Then
                Exit For
            End If
        Next
        Return strNumber
    End Function

    ''' <summary>
    ''' Late-bound variant. With on an Object resolves Subject, Location, MeetingStatus and Body at
    ''' run time, so any item exposing them works and one lacking them throws into the Catch. Calls
    ''' passing an AppointmentItem or MeetingItem bind to the typed overloads instead.
    ''' </summary>
    Private Sub GetOriginalBody(ByRef _myMeeting As Object)
        Dim tmpConfig As IniConfig = Nothing
        Dim strBody As String = ""
        Dim strTollFreeNumber As String = ""

        Try
            tmpConfig = New IniConfig
            With _myMeeting
                Dim tmpNum As String = ""
                tmpNum = tmpConfig.TollFreeNumber
                strTollFreeNumber = GetNumber(RemoveUsNumber(tmpNum))
                .Subject = "Scheduled Conference Call"
                .Location = "Telephone #" & strTollFreeNumber.Trim & ", conf ID: " & tmpConfig.ConfID
                ' Assigned late-bound, so an item without MeetingStatus fails here after Subject
                ' and Location have already been set.
                .MeetingStatus = Outlook.OlMeetingStatus.olMeeting

                strBody = Application.Session.CurrentUser.Address & " has invited you to a conference call." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "From Skype call : +" & tmpConfig.SkypePrefix & tmpConfig.ConfID & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strBody &= "To use a regular phone:" & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       From the US: call " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       # " & strTollFreeNumber.Trim & " (long distance costs apply)." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The Conference Room Number is : " & tmpConfig.ConferenceRoomNumber & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       International, call : " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       " & tmpNum.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The conference is free but premium national rate charges will apply to these calls." & Chr(13) & Chr(10)

                If tmpConfig.UseTollFree Then
                    strBody &= Chr(13) & Chr(10) & "       TollFree Number is : " & Chr(13) & Chr(10)
                    strBody &= Chr(13) & Chr(10) & "       " & tmpConfig.Excludenumbers.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10)
                End If

                .Body = strBody
                strBody = Nothing

            End With
        Catch ex As Exception
            AddTrace("Exception while Changing Message Body - " & ex.Message)
            MsgBox("Exception while Changing Message Body - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        Finally
            If Not tmpConfig Is Nothing Then
                tmpConfig.Dispose()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Finds the US entry in a comma-separated list, returns it and removes it from str (ByRef).
    ''' The entry starts just after ", US" begins, skipping the comma and space, or at position 0 if
    ''' the trimmed list starts with "US"; both checks ignore case. It runs through the next ", "
    ''' inclusive, or to the end. Worked example: "US 1-800, UK 020" gives startPos 0 and endPos 8,
    ''' removes "US 1-800, " and leaves "UK 020". With no US entry, or on any exception, it returns
    ''' an empty string and leaves str alone.
    ''' </summary>
    Private Function RemoveUsNumber(ByRef str As String) As String
        Dim startPos As Integer = -1
        Dim endPos As Integer = -1
        Dim strRemoved As String = ""
        Try


            startPos = str.Trim.IndexOf(", US", System.StringComparison.OrdinalIgnoreCase)
            If (startPos = -1) Then
                If (str.Trim.StartsWith("US", System.StringComparison.OrdinalIgnoreCase)) Then
                    startPos = str.Trim.IndexOf("US", System.StringComparison.OrdinalIgnoreCase)
                End If
            Else
                ' Skips the comma and space so the match starts at the letters US.
                startPos = startPos + 2
            End If

            If (startPos <> -1) Then
                endPos = str.Trim.IndexOf(", ", startPos)
                If (endPos = -1) Then
                    ' With no following ", ", the entry runs to the end. Length - 2 makes the
                    ' Substring length below (endPos - startPos + 2) reach exactly the last
                    ' character. For "UK 020, US 1-800", startPos 8 and endPos 14 give the 8
                    ' characters "US 1-800".
                    endPos = str.Trim.Length - 2
                End If
                strRemoved = str.Trim.Substring(startPos, (endPos - startPos + 2))
                If (strRemoved.Trim.Length > 0) Then

                    ' str is replaced by its trimmed form minus the entry, so the caller's list
                    ' loses it.
                    str = str.Trim.Replace(strRemoved, "")

                End If
                ' TrimEnd removes only trailing commas. A middle entry ends in ", ", so its comma
                ' stays behind the space; GetNumber skips both characters.
                Return strRemoved.TrimEnd(",")

            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Organizer-facing text written to the calendar copy once its request is sent. Location adds
    ''' the moderator PIN, the body puts ModeratorPin after SkypePrefix instead of ConfID, and the
    ''' toll-free list is always included. Attendees keep the GetOriginalBody text they were sent,
    ''' since _mySentItems_ItemAdd calls this only on the appointment found in the calendar.
    ''' </summary>
    Private Sub GetModifiedBody(ByRef _myMeeting As Outlook.AppointmentItem)
        Dim tmpConfig As IniConfig = Nothing
        Dim strBody As String = ""
        Dim strTollFreeNumber As String = ""

        Try

            With _myMeeting
                ' Created inside the With block. If New IniConfig throws, tmpConfig is still
                ' Nothing and Finally skips Dispose.
                tmpConfig = New IniConfig
                Dim tmpNum As String = ""
                tmpNum = tmpConfig.TollFreeNumber
                strTollFreeNumber = GetNumber(RemoveUsNumber(tmpNum))
                .Subject = "Scheduled Conference Call"

                .Location = "Telephone #" & strTollFreeNumber.Trim & ", conf ID: " & tmpConfig.ConfID & ", Moderator PIN : " & tmpConfig.ModeratorPin
                .MeetingStatus = Outlook.OlMeetingStatus.olMeeting

                strBody = "You have scheduled a conference call." & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "From Skype call : +" & tmpConfig.SkypePrefix & tmpConfig.ModeratorPin & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "To use a regular phone : " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       From the US : call " & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       # " & strTollFreeNumber.Trim & " (long distance costs apply)." & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strBody &= "       Your Moderator Skype# is : +" & tmpConfig.SkypePrefix & tmpConfig.ModeratorPin & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The Conference Room Number is : " & tmpConfig.ConferenceRoomNumber & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       Your Moderator PIN is : " & tmpConfig.ModeratorPin & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                strBody &= "       International, call:" & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       " & tmpNum.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                strBody &= "       The conference is free but premium national rate charges will apply to these calls." & Chr(13) & Chr(10)

                strBody &= Chr(13) & Chr(10) & "       TollFree Number is : " & Chr(13) & Chr(10)
                strBody &= Chr(13) & Chr(10) & "       " & tmpConfig.Excludenumbers.Trim.Replace(",", Chr(13) & Chr(10) & "      ").Trim & Chr(13) & Chr(10)
                .Body = strBody
                strBody = Nothing

            End With
        Catch ex As Exception
            AddTrace("Exception while Changing Message Body - " & ex.Message)
            MsgBox("Exception while Changing Message Body - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        Finally
            If Not tmpConfig Is Nothing Then
                tmpConfig.Dispose()
            End If
        End Try


    End Sub


    ''' <summary>
    ''' Bound with AddHandler in CreateToolbarAndMenu. Clearing the field means RemoveToolbarAndMenu
    ''' will not release the explorer later.
    ''' </summary>
    Private Sub myExplorer_Close()
        AddTrace("Explorer is going to closed")
        Try
            If Not _mainExplorer Is Nothing Then
                _mainExplorer = Nothing
            End If
        Catch ex As Exception
            AddTrace("Exception in Explorer close - " & ex.Message)
            MsgBox("Exception in Explorer close - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        End Try
        AddTrace("Explorer is closed")
    End Sub

    ''' <summary>
    ''' Reads UserName and Password straight from the INI file rather than through IniConfig. An
    ''' absent key shows a prompt and returns, while an empty value passes that check but fails the
    ''' length check below. When the file does not exist, nothing happens. Process.Start opens the
    ''' built address through the shell, which shows it in the default browser.
    ''' </summary>
    Private Sub _manageAccountBtn_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _manageAccountBtn.Click
        Dim _IniFile As IniConfigration.IniFile
        Dim _key As IniConfigration.Key
        Dim str As String
        Dim UserName As String = ""
        Dim Password As String = ""

        Try

            If System.IO.File.Exists(AppPath & "\" & IniFileName) Then

                _IniFile = New IniConfigration.IniFile(AppPath & "\" & IniFileName, True)


                _key = _IniFile.GetKey("UserName", "User Info")
                If Not _key Is Nothing Then
                    UserName = _key.Value.Trim
                    _key = Nothing
                Else

                    MsgBox("Please enter User Name" & vbCrLf & "Manage RenveRia Account -> Option ")
                    Return
                End If


                _key = _IniFile.GetKey("Password", "User Info")
                If Not _key Is Nothing Then
                    Password = _key.Value.Trim
                    _key = Nothing
                Else
                    MsgBox("Please enter Password" & vbCrLf & "Manage RenveRia Account -> Option ")
                    Return
                End If

                If Not _IniFile Is Nothing Then
                    _IniFile = Nothing
                End If

                ' encryptPWD takes no arguments, and strPass is set immediately before it is
                ' called; its result replaces Password.
                strPass = Password.Trim
                Password = encryptPWD()

                If ((UserName.Trim.Length <> 0) And (Password.Trim.Length <> 0)) Then
                    ' Left keeps the text before the first Chr(0). If there is no Chr(0),
                    ' InStr returns 0, Left gets -1 and throws, and the Catch below traces it
                    ' and tells the user.
                    str = "https://www.callportal.example/logon.jsp?login=" & Uri.EscapeDataString(UserName.Trim) & "&password=" & Uri.EscapeDataString(Left(Password, InStr(Password, Chr(0), CompareMethod.Binary) - 1)) & "&goto=make_payments.jsp?origin=olplugin"
                    System.Diagnostics.Process.Start(str)
                Else
                    MsgBox("Please check User Name and Password" & vbCrLf & "Manage RenveRia Account -> Option ")
                End If
            End If


        Catch ex As Exception
            AddTrace("Error while _manageAccountBtn_Click : " & ex.Message)
            MsgBox("Error while opening Manage Account : " & ex.Message)
        Finally
        End Try


    End Sub


    ''' <summary>
    ''' Shown modally, so the handler waits until the form closes and then disposes it. This button
    ''' stays enabled when the registry check disables the others.
    ''' </summary>
    Private Sub _optionsBtn_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _optionsBtn.Click
        _frmOptions = New frmOptions
        _frmOptions.ShowDialog()
        _frmOptions.Dispose()
    End Sub


    ''' <summary>
    ''' Opens the about page with the shell's open verb in a maximized window, using whichever
    ''' program handles the address.
    ''' </summary>
    Private Sub _aboutBtn_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles _aboutBtn.Click
        ' Parameters and directory are empty strings, not vbNullString, which Mono cannot pass
        ' through a Declare's ByVal String.
        ShellExecute(0, "open", "http://www.addinvendor.example/about_us.jsp", "", "", SW_SHOWMAXIMIZED)
    End Sub


    ''' <summary>
    ''' Builds the toolbar while a wait dialog is shown; each pair of Refresh calls repaints the
    ''' dialog between the COM calls that keep the thread busy. Controls are added in this order:
    ''' toolbar, popup, its Manage Account, Options and About buttons, then the schedule button. A
    ''' failure at any control leaves that field and every later one Nothing, and the outer Catch
    ''' closes the dialog.
    ''' </summary>
    Private Sub CreateToolbarAndMenu()

        Dim tmpWaitingDialog As frmWaitDialog
        Try
            tmpWaitingDialog = New frmWaitDialog
            tmpWaitingDialog.Show()
            tmpWaitingDialog.Label1.Refresh()
            tmpWaitingDialog.Refresh()
            AddTrace("Main application initiate successfully")

            _mainExplorer = Application.ActiveExplorer()
            tmpWaitingDialog.Label1.Refresh()
            tmpWaitingDialog.Refresh()
            If _mainExplorer Is Nothing Then
                AddTrace("Explorer can not be initialized")
            Else
                AddTrace("Explorer initialized")
                ' The cast to ExplorerEvents_10_Event selects the Close event, since Explorer also
                ' has a Close method with the same name.
                AddHandler CType(_mainExplorer, Outlook.ExplorerEvents_10_Event).Close, AddressOf myExplorer_Close
            End If

            tmpWaitingDialog.Label1.Refresh()
            tmpWaitingDialog.Refresh()
            'Add new toolbar
            AddTrace("Creating toolbar Start")
            Try
                tmpWaitingDialog.Refresh()
                tmpWaitingDialog.Label1.Refresh()
                ' The fourth argument marks the bar Temporary, so Office does not keep it
                ' between sessions. If no explorer is open this call throws. The Controls.Add
                ' below then fails into the outer Catch, leaving the buttons Nothing.
                _eldalioToolbar = Application.ActiveExplorer.CommandBars.Add("ELDALIO Toolbar", , , True)
                _eldalioToolbar.Position = MsoBarPosition.msoBarTop
                _eldalioToolbar.Visible = True
                tmpWaitingDialog.Refresh()
                tmpWaitingDialog.Label1.Refresh()
                AddTrace("Main toolbar created successfully")
            Catch ex As Exception
                tmpWaitingDialog.Refresh()
                tmpWaitingDialog.Label1.Refresh()
                MsgBox("Exception while Creating toolbar - " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                AddTrace("Exception while Creating toolbar - " & ex.Message)
            End Try

            'Add submenu for popup button
            AddTrace("Creating Manage RenveRia Account Popup")
            ' The fifth argument of Controls.Add marks the control Temporary, like the toolbar, so
            ' Office drops it at the end of the session. BeginGroup draws a separator before the
            ' popup.
            _manageHighSpeedPopup = _eldalioToolbar.Controls.Add(MsoControlType.msoControlPopup, , , , True)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            With _manageHighSpeedPopup
                .Caption = "Manage RenveRia Account"
                .Tag = "Manage RenveRia Account"
                .BeginGroup = True
                .Visible = True
            End With
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            'Add submenu to manage high speed
            _manageAccountBtn = _manageHighSpeedPopup.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, , , , True)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            With _manageAccountBtn
                .Caption = "Manage Account "
                .Style = MsoButtonStyle.msoButtonCaption
                .Tag = "Manage Account "
                .Visible = True
            End With

            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            _optionsBtn = _manageHighSpeedPopup.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, , , , True)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            With _optionsBtn
                .Caption = "Options"
                .Style = MsoButtonStyle.msoButtonCaption
                .Tag = "Options"
                .Visible = True
            End With

            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            _aboutBtn = _manageHighSpeedPopup.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, , , , True)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            With _aboutBtn
                .Caption = "About"
                .Style = MsoButtonStyle.msoButtonCaption
                .Tag = "About Button"
                .Visible = True
            End With

            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            ' Added to the toolbar itself, after the popup, and separated from it by BeginGroup.
            _scheduleConferenceBtn = _eldalioToolbar.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, , , , True)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            With _scheduleConferenceBtn
                .Caption = "Schedule RenveRia Conference "
                .Tag = "Schedule RenveRia Conference "
                .BeginGroup = True
                .Visible = True
            End With
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
            If Not tmpWaitingDialog Is Nothing Then
                tmpWaitingDialog.Close()
                tmpWaitingDialog = Nothing
            End If
        Catch ex As Exception
            AddTrace("Can not initiate main Application - " & ex.Message)
            If Not tmpWaitingDialog Is Nothing Then tmpWaitingDialog.Close()
        End Try
    End Sub


    ''' <summary>
    ''' On Error Resume Next lets each step run even when an earlier one fails, for instance when a
    ''' button is Nothing because toolbar creation stopped early. Children are deleted before their
    ''' popup, and the popup and schedule button before the toolbar. Each Delete is followed by
    ''' ReleaseComObject on the same reference. Err.Number is checked once at the end only to pick
    ''' the closing trace line, and both paths close the wait dialog.
    ''' </summary>
    Private Sub RemoveToolbarAndMenu()

        Dim tmpWaitingDialog As New frmWaitDialog
        tmpWaitingDialog.Show()
        AddTrace("Removing toolbar Start")
        On Error Resume Next

        tmpWaitingDialog.Refresh()
        tmpWaitingDialog.Label1.Refresh()

        tmpWaitingDialog.Refresh()
        tmpWaitingDialog.Label1.Refresh()

        'Delete items on the custom toolbar
        AddTrace("Removing Manage RenveRia Popup Items")

        ' Button deletion depends on the toolbar reference, not on each button; with the toolbar
        ' Nothing, none of them is deleted here.
        If Not _eldalioToolbar Is Nothing Then

            _manageAccountBtn.Delete()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_manageAccountBtn)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()

            _optionsBtn.Delete()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_optionsBtn)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()

            _aboutBtn.Delete()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_aboutBtn)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()

            _manageHighSpeedPopup.Delete()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_manageHighSpeedPopup)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()


            AddTrace("Removing Schedule RenveRia Conference Button")
            _scheduleConferenceBtn.Delete()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_scheduleConferenceBtn)
            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()

            AddTrace("Removing main toolbar")

            _eldalioToolbar.Delete()
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_eldalioToolbar)

            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()
        End If


        AddTrace("Removing other references")

        If Not _mainExplorer Is Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_mainExplorer)
        End If

        If Not Application Is Nothing Then
            ' Shutdown calls this method first and only clears fields afterwards; no later
            ' statement there reads Application.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Application)
        End If

        tmpWaitingDialog.Refresh()
        tmpWaitingDialog.Label1.Refresh()

        If Err.Number <> 0 Then

            tmpWaitingDialog.Refresh()
            tmpWaitingDialog.Label1.Refresh()


            AddTrace("Exception while removing items on the Custom toolbar - " & Err.Description)
        Else
            AddTrace("Removing toolbar End")
            On Error Resume Next
            tmpWaitingDialog.Close()
            tmpWaitingDialog = Nothing
            On Error GoTo 0
            Exit Sub
        End If
        AddTrace("Removing toolbar End with error")
        On Error Resume Next
        tmpWaitingDialog.Close()
        tmpWaitingDialog = Nothing
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' A meeting kept in _meetingColl has its Open, Close and Send events joined to OnOpen,
    ''' OnClose and OnSend until it leaves the collection.
    ''' </summary>
    Private Sub _meetingColl_Added(ByVal sender As Object, ByVal e As AppointmentCollection(Of Outlook.AppointmentItem).EventArgs(Of Outlook.AppointmentItem)) Handles _meetingColl.Added
        ' The item is cast to ItemEvents_10_Event because AppointmentItem also has Close and Send
        ' methods with the same names as these events. None of the handlers receive the item, so
        ' OnClose and OnSend take it from the active inspector.
        Dim _events As Outlook.ItemEvents_10_Event = e.Item
        AddHandler _events.Open, AddressOf OnOpen
        AddHandler _events.Close, AddressOf OnClose
        AddHandler _events.Send, AddressOf OnSend
    End Sub

    ''' <summary>
    ''' Raised by _meetingColl.Remove, which OnClose calls.
    ''' </summary>
    Private Sub _meetingColl_Removed(ByVal sender As Object, ByVal e As AppointmentCollection(Of Outlook.AppointmentItem).EventArgs(Of Outlook.AppointmentItem)) Handles _meetingColl.Removed
        RemoveMeetingHandlers(e.Item)
    End Sub

    Private Sub _meetingColl_Cleared(ByVal sender As Object, ByVal e As System.EventArgs) Handles _meetingColl.Cleared
        ' Cleared is raised while the items are still in the collection.
        For Each _meeting As Outlook.AppointmentItem In _meetingColl
            RemoveMeetingHandlers(_meeting)
        Next
    End Sub

    ''' <summary>
    ''' Takes the events interface, so AppointmentItem arguments convert implicitly. Each
    ''' RemoveHandler names the same method that AddHandler used in _meetingColl_Added.
    ''' </summary>
    Private Sub RemoveMeetingHandlers(ByVal _events As Outlook.ItemEvents_10_Event)
        RemoveHandler _events.Open, AddressOf OnOpen
        RemoveHandler _events.Close, AddressOf OnClose
        RemoveHandler _events.Send, AddressOf OnSend
    End Sub

    ''' <summary>
    ''' Runs for tracked meetings but does nothing, so Cancel keeps its value and the item opens
    ''' normally.
    ''' </summary>
    Private Sub OnOpen(ByRef Cancel As Boolean)
    End Sub
    ''' <summary>
    ''' Close passes no item, so the closing meeting is taken from the active inspector and removed
    ''' from _meetingColl, which detaches its handlers through _meetingColl_Removed. A
    ''' non-appointment item is ignored. If no inspector is active, the access throws and the
    ''' message box shows the error.
    ''' </summary>
    Private Sub OnClose(ByRef Cancel As Boolean)

        Dim _meeting As Outlook.AppointmentItem

        Try
            _meeting = TryCast(Application.ActiveInspector.CurrentItem, Outlook.AppointmentItem)
            If Not (_meeting Is Nothing) Then
                Me._meetingColl.Remove(_meeting)
            End If
        Catch ex As Exception
            MsgBox(" Error : " + ex.Message)
        Finally
            _meeting = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Saves the active meeting when it carries CustomId and its SentStatus is not "True". Saving
    ''' writes the appointment, with its CustomId, to the calendar, where _mySentItems_ItemAdd later
    ''' finds it. A meeting already marked "True" is sent again without this save. Cancel is never
    ''' set, so sending goes ahead.
    ''' </summary>
    Private Sub OnSend(ByRef Cancel As Boolean)
        Dim _meeting As Outlook.AppointmentItem
        Dim _enterProperty As Outlook.UserProperty
        Dim _sentProperty As Outlook.UserProperty
        Try
            _meeting = TryCast(Application.ActiveInspector.CurrentItem, Outlook.AppointmentItem)
            If Not (_meeting Is Nothing) Then
                With _meeting
                    _enterProperty = .UserProperties.Find("CustomId")
                    _sentProperty = .UserProperties.Find("SentStatus")
                    If (Not (_enterProperty Is Nothing) AndAlso _sentProperty.Value <> "True") Then _meeting.Save()
                End With
            End If
        Catch ex As Exception
            MsgBox(" Error : " + ex.Message)
        Finally
            _enterProperty = Nothing
            _meeting = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Bound through Handles but empty, so no send is cancelled here.
    ''' </summary>
    Private Sub Application_ItemSend(ByVal Item As Object, ByRef Cancel As Boolean) Handles Application.ItemSend

    End Sub

    ''' <summary>
    ''' Keeps only the latest inspector; each new one replaces the previous.
    ''' </summary>
    Private Sub _InspectorCol_NewInspector(ByVal Inspector As Microsoft.Office.Interop.Outlook.Inspector) Handles _InspectorCol.NewInspector

        Me._Inspector = Inspector

    End Sub

    ''' <summary>
    ''' Item is late-bound, so Item.class is read for any item type that lands in Sent Mail, and
    ''' only meeting requests and cancellations go on. The request's CustomId user property locates
    ''' the appointment in the default calendar. That appointment is rewritten with GetModifiedBody,
    ''' marked SentStatus "True" and saved. Items without CustomId, or without a matching calendar
    ''' entry, are left alone.
    ''' </summary>
    Private Sub _mySentItems_ItemAdd(ByVal Item As Object) Handles _mySentItems.ItemAdd
        Dim _objFolder As Outlook.MAPIFolder
        Dim _item As Outlook.AppointmentItem
        Dim _prop As Outlook.UserProperty
        Dim _find As String = ""
        Dim _status As Outlook.UserProperty

        Try
            If (((Item.class = Outlook.OlObjectClass.olMeetingCancellation) _
                Or (Item.class = Outlook.OlObjectClass.olMeetingRequest))) Then
                _prop = Item.UserProperties.Find("CustomId")
                If Not _prop Is Nothing Then
                    _objFolder = Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
                    ' A DASL filter on the user property named CustomId. Single quotes in the
                    ' value are doubled so a quote cannot close the string literal early; the GUID
                    ' strings the schedule button writes contain none. Items.Find returns the
                    ' first match or Nothing.
                    _find = "@SQL=" & Chr(34) _
                    & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/CustomId" & Chr(34) _
                    & " ='" & Replace(CStr(_prop.Value), "'", "''") & "'"
                    _item = TryCast(_objFolder.Items.Find(_find), Outlook.AppointmentItem)
                    If Not (_item Is Nothing) Then
                        Me.GetModifiedBody(_item)
                        _status = _item.UserProperties.Find("SentStatus")
                        ' Marking the meeting "True" makes OnSend skip its save when this meeting
                        ' is sent again.
                        _status.Value = "True"
                        _item.Save()
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(" Error while Sent Item Add : " & ex.Message)
        Finally
            _item = Nothing
            _status = Nothing
            _prop = Nothing
            _objFolder = Nothing
            _find = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Sets Enabled on Manage Account, Schedule and About together, undoing the Startup disabling;
    ''' Options is never touched. Requires all three buttons to exist, which means
    ''' CreateToolbarAndMenu must have completed.
    ''' </summary>
    Public WriteOnly Property SetELDALIOButtons() As Boolean
        Set(ByVal value As Boolean)
            _manageAccountBtn.Enabled = value
            _scheduleConferenceBtn.Enabled = value
            _aboutBtn.Enabled = value
        End Set
    End Property

#End Region


End Class
