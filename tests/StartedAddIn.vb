Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Win32

''' <summary>
''' The add-in started in a new stand-in Outlook through the stand-in's own loader, with a fresh
''' registry key whose Path points at a settings folder of its own.
''' </summary>
Friend Class StartedAddIn
    Public ReadOnly Outlook As New Microsoft.Office.Interop.Outlook.Application()
    Private ReadOnly _bars As CommandBars = Outlook.ActiveExplorer().CommandBars
    Public ReadOnly AddIn As ThisAddIn
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Public Sub New(Optional ByVal userName As String = Nothing, Optional ByVal password As String = Nothing, Optional ByVal settings As String = Nothing)
        Registry.CurrentUser.DeleteSubKeyTree("Software\ELDALIO", False)
        Directory.CreateDirectory(Folder)
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(ELDALIOModule.regKey)
        key.SetValue("Path", Folder)
        If userName IsNot Nothing Then
            key.SetValue("UserName", userName)
            key.SetValue("Password", password)
        End If
        If settings IsNot Nothing Then File.WriteAllText(SettingsFile, settings)
        AddIn = Load(Outlook)
    End Sub

    ''' <summary>
    ''' Loads the add-in into this stand-in Outlook through the stand-in's own loader.
    ''' </summary>
    Public Shared Function Load(ByVal outlook As Microsoft.Office.Interop.Outlook.Application) As ThisAddIn
        ' The host gives every load a new application domain; here the write-once Globals.ThisAddIn
        ' is emptied instead.
        GetType(Globals).GetField("_ThisAddIn", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Return CType(Microsoft.Office.Interop.Outlook.Host.LoadAddIn(GetType(ThisAddIn).Assembly.Location, outlook), ThisAddIn)
    End Function

    Public ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(Folder, ELDALIOModule.IniFileName)
        End Get
    End Property

    Public Function Log() As String
        Return File.ReadAllText(Path.Combine(Folder, "ELDALIOConference.txt"))
    End Function

    Public Function Toolbar() As CommandBar
        Return _bars.Cast(Of CommandBar)().FirstOrDefault(Function(b) b.Name = "ELDALIO Toolbar")
    End Function

    ''' <summary>
    ''' The toolbar's button with this caption, on the toolbar or in its popup.
    ''' </summary>
    Public Function Button(ByVal caption As String) As CommandBarButton
        Dim controls As List(Of CommandBarControl) = Toolbar().Controls.Cast(Of CommandBarControl)().ToList()
        For Each popup As CommandBarPopup In controls.OfType(Of CommandBarPopup)().ToList()
            controls.AddRange(popup.Controls.Cast(Of CommandBarControl)())
        Next
        Return controls.OfType(Of CommandBarButton)().Single(Function(b) b.Caption.Trim = caption)
    End Function

    ''' <summary>
    ''' The stand-in's open item window, or Nothing.
    ''' </summary>
    Public Shared Function ItemWindow() As Form
        Return Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.GetType().Name = "ItemWindow")
    End Function

    Public Shared Sub Click(ByVal window As Control, ByVal text As String)
        For Each child As Control In window.Controls
            If TypeOf child Is Button AndAlso child.Text = text Then CType(child, Button).PerformClick() Else Click(child, text)
        Next
    End Sub
End Class
