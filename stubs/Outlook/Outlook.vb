' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook): only the members the
' add-in calls, under the real names and shapes, kept in memory for one run of the stand-in.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olAppointmentItem = 1
    End Enum

    Public Enum OlDefaultFolders
        olFolderSentMail = 5
        olFolderCalendar = 9
    End Enum

    Public Enum OlUserPropertyType
        olText = 1
    End Enum

    Public Enum OlMeetingStatus
        olMeeting = 1
    End Enum

    Public Enum OlObjectClass
        olMeetingRequest = 53
        olMeetingCancellation = 54
    End Enum

    Public Interface ExplorerEvents_10_Event
        Event Close()
    End Interface

    Public Interface ItemEvents_10_Event
        Event Open(ByRef Cancel As Boolean)
        Event Close(ByRef Cancel As Boolean)
        Event Send(ByRef Cancel As Boolean)
    End Interface

    Public Class Application
        Private ReadOnly _explorer As New Explorer()
        Private _activeInspector As Inspector

        Public Event ItemSend(ByVal Item As Object, ByRef Cancel As Boolean)

        Public Sub New()
            Session = New [NameSpace]()
        End Sub

        Public ReadOnly Property Session As [NameSpace]
        Public ReadOnly Property Inspectors As New Inspectors()

        ''' <summary>
        ''' The explorer, or Nothing once it is closed, as when Outlook runs with no explorer open.
        ''' </summary>
        Public Function ActiveExplorer() As Explorer
            Return If(_explorer.Closed, Nothing, _explorer)
        End Function

        Public Function ActiveInspector() As Inspector
            Return _activeInspector
        End Function

        ''' <summary>
        ''' ItemType is ignored, and an AppointmentItem is always made, whereas Outlook creates an
        ''' item of the requested type.
        ''' </summary>
        Public Function CreateItem(ByVal ItemType As OlItemType) As Object
            Return New AppointmentItem(Me)
        End Function

        ''' <summary>
        ''' Makes the inspector the active one while its item's events run.
        ''' </summary>
        Friend Sub Activate(ByVal inspector As Inspector)
            _activeInspector = inspector
        End Sub

        Friend Sub RaiseItemSend(ByVal item As Object, ByRef cancel As Boolean)
            RaiseEvent ItemSend(item, cancel)
        End Sub
    End Class

    Public Class [NameSpace]
        ''' <summary>
        ''' Only these two folders exist, so GetDefaultFolder throws KeyNotFoundException for any
        ''' other value, whereas Outlook returns each default folder.
        ''' </summary>
        Private ReadOnly _folders As New Dictionary(Of OlDefaultFolders, MAPIFolder) From {
            {OlDefaultFolders.olFolderCalendar, New MAPIFolder()},
            {OlDefaultFolders.olFolderSentMail, New MAPIFolder()}}

        ''' <summary>
        ''' The stand-in profile's user: the address comes from OUTLOOK_USER_ADDRESS.
        ''' </summary>
        Public ReadOnly Property CurrentUser As New Recipient(If(Environment.GetEnvironmentVariable("OUTLOOK_USER_ADDRESS"), "organizer@localhost"))

        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
            Return _folders(FolderType)
        End Function
    End Class

    Public Class Recipient
        Friend Sub New(ByVal address As String)
            Me.Address = address
        End Sub

        Public ReadOnly Property Address As String
    End Class

    Public Class Explorer
        Implements ExplorerEvents_10_Event

        Public Event Close() Implements ExplorerEvents_10_Event.Close

        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars()

        Friend Closed As Boolean

        Friend Sub RaiseClose()
            Closed = True
            RaiseEvent Close()
        End Sub
    End Class

    Public Class Inspectors
        Public Event NewInspector(ByVal Inspector As Inspector)

        Friend Sub RaiseNewInspector(ByVal inspector As Inspector)
            RaiseEvent NewInspector(inspector)
        End Sub
    End Class

    Public Class Inspector
        Friend Sub New(ByVal item As Object)
            CurrentItem = item
        End Sub

        Public ReadOnly Property CurrentItem As Object
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Items As New Items()
    End Class

    Public Class Items
        Implements IEnumerable

        Private ReadOnly _items As New List(Of Object)

        Public Event ItemAdd(ByVal Item As Object)

        ''' <summary>
        ''' Takes the filter the add-in writes: @SQL="...property set.../Name" ='value', with single
        ''' quotes doubled in the value; returns the first item whose user property Name has that
        ''' value, or Nothing.
        ''' </summary>
        Public Function Find(ByVal Filter As String) As Object
            ' Only this one filter shape is accepted, and anything else throws, whereas Outlook's
            ' Find takes general Jet and DASL filters.
            Dim match As Match = Regex.Match(Filter, "^@SQL=""[^""]*/([^/""]+)""\s*=\s*'((?:[^']|'')*)'\s*$")
            If Not match.Success Then Throw New ArgumentException("Condition is not valid.", "Filter")
            Dim value As String = match.Groups(2).Value.Replace("''", "'")
            For Each item As Object In _items
                Dim prop As UserProperty = item.UserProperties.Find(match.Groups(1).Value)
                If prop IsNot Nothing AndAlso CStr(prop.Value) = value Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Stores an item that is not here yet, raising ItemAdd.
        ''' </summary>
        Friend Sub Put(ByVal item As Object)
            If _items.Contains(item) Then Return
            _items.Add(item)
            RaiseEvent ItemAdd(item)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.ToList().GetEnumerator()
        End Function
    End Class

    Public Class UserProperties
        Implements IEnumerable

        Private ReadOnly _properties As New List(Of UserProperty)

        Public Function Add(ByVal Name As String, ByVal Type As OlUserPropertyType, Optional ByVal AddToFolderFields As Object = Nothing, Optional ByVal DisplayFormat As Object = Nothing) As UserProperty
            Dim prop As New UserProperty(Name)
            _properties.Add(prop)
            Return prop
        End Function

        Public Function Find(ByVal Name As String, Optional ByVal Custom As Object = Nothing) As UserProperty
            Return _properties.Find(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _properties.GetEnumerator()
        End Function
    End Class

    Public Class UserProperty
        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property Value As Object = ""
    End Class

    Public Class AppointmentItem
        Implements ItemEvents_10_Event

        Private ReadOnly _application As Application

        Public Event Open(ByRef Cancel As Boolean) Implements ItemEvents_10_Event.Open
        Public Event Close(ByRef Cancel As Boolean) Implements ItemEvents_10_Event.Close
        Public Event Send(ByRef Cancel As Boolean) Implements ItemEvents_10_Event.Send

        Friend Sub New(ByVal application As Application)
            _application = application
        End Sub

        Public Property Subject As String = ""
        Public Property Location As String = ""
        Public Property Body As String = ""
        Public Property MeetingStatus As OlMeetingStatus
        Public ReadOnly Property UserProperties As New UserProperties()

        ''' <summary>
        ''' Keeps the item in the Calendar.
        ''' </summary>
        Public Sub Save()
            _application.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar).Items.Put(Me)
        End Sub

        ''' <summary>
        ''' Opens the item in a window of its own, with Send and Close.
        ''' </summary>
        Public Sub Display(Optional ByVal Modal As Object = Nothing)
            Dim inspector As New Inspector(Me)
            _application.Inspectors.RaiseNewInspector(inspector)
            _application.Activate(inspector)
            ' Modal is ignored, and the window is always modeless, whereas Outlook shows a modal
            ' inspector when it is True.
            If Not RaiseOpen() Then Call New ItemWindow(_application, inspector).Show()
        End Sub

        Private Function RaiseOpen() As Boolean
            Dim cancel As Boolean
            RaiseEvent Open(cancel)
            Return cancel
        End Function

        Friend Function RaiseClose() As Boolean
            Dim cancel As Boolean
            RaiseEvent Close(cancel)
            Return cancel
        End Function

        ''' <summary>
        ''' Sends the meeting: raises Send, then the application's ItemSend, then puts a meeting
        ''' request carrying the subject, body and user properties into Sent Items. Returns False
        ''' when a handler cancelled.
        ''' </summary>
        Friend Function SendRequest() As Boolean
            Dim cancel As Boolean
            RaiseEvent Send(cancel)
            If Not cancel Then _application.RaiseItemSend(Me, cancel)
            If cancel Then Return False
            ' The appointment itself is not put in the Calendar here, whereas Outlook saves a sent
            ' meeting there.
            Dim request As New MeetingItem With {.Subject = Subject, .Body = Body}
            For Each prop As UserProperty In UserProperties
                request.UserProperties.Add(prop.Name, OlUserPropertyType.olText).Value = prop.Value
            Next
            _application.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Items.Put(request)
            Return True
        End Function
    End Class

    Public Class MeetingItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public ReadOnly Property UserProperties As New UserProperties()

        ''' <summary>
        ''' This stub always reports a meeting request, whereas Outlook's MeetingItem can also be a
        ''' cancellation or a response.
        ''' </summary>
        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olMeetingRequest
            End Get
        End Property
    End Class

End Namespace
