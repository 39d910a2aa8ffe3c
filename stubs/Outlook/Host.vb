' The stand-in Outlook program: loads the add-in .dll named on its command line the way the host
' does, and shows the explorer's command bars, the Calendar and the Sent Items in a window.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Namespace Microsoft.Office.Interop.Outlook

    Public Module Host

        Public Sub Main(ByVal args() As String)
            Dim outlook As New Application()
            Dim loaded As AddIn = LoadAddIn(System.IO.Path.GetFullPath(args(0)), outlook)
            System.Windows.Forms.Application.Run(New ExplorerWindow(outlook, loaded))
        End Sub

        ''' <summary>
        ''' Creates the add-in's class marked StartupObjectAttribute with a service provider that hands
        ''' out the Application, then runs Initialize, InitializeDataBindings and FinishInitialization.
        ''' </summary>
        Public Function LoadAddIn(ByVal path As String, ByVal outlook As Application) As AddIn
            ' The startup class is found only by its attribute, with no registry entry or manifest
            ' as the VSTO runtime uses.
            Dim startupType As Type = System.Reflection.Assembly.LoadFrom(path).GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False))
            Dim loaded As AddIn = CType(Activator.CreateInstance(startupType, New RuntimeServices(outlook)), AddIn)
            Dim startup As IStartup = CType(loaded, IStartup)
            startup.Initialize()
            startup.InitializeDataBindings()
            startup.FinishInitialization()
            Return loaded
        End Function

        ''' <summary>
        ''' What the host does when Outlook closes: the explorer's Close, then the add-in's shutdown.
        ''' </summary>
        Public Sub Unload(ByVal outlook As Application, ByVal loaded As AddIn)
            outlook.ActiveExplorer().RaiseClose()
            ' Shutdown is always raised here, whereas Outlook with fast shutdown can exit without
            ' raising it.
            loaded.OnShutdown()
        End Sub

        Private Class RuntimeServices
            Implements IRuntimeServiceProvider, IHostItemProvider

            Private ReadOnly _outlook As Application

            Public Sub New(ByVal outlook As Application)
                _outlook = outlook
            End Sub

            ''' <summary>
            ''' Only IHostItemProvider is served, and any other type gets Nothing, whereas the VSTO
            ''' runtime also hands out further services.
            ''' </summary>
            Public Function GetService(ByVal serviceType As Type) As Object Implements IRuntimeServiceProvider.GetService
                Return If(serviceType Is GetType(IHostItemProvider), Me, Nothing)
            End Function

            ''' <summary>
            ''' The type and cookie are ignored, and the Application is always returned, whereas the
            ''' runtime looks up the host object by primaryType.
            ''' </summary>
            Public Sub GetHostObject(ByVal primaryType As String, ByVal primaryCookie As String, ByRef hostObject As Object) Implements IHostItemProvider.GetHostObject
                hostObject = _outlook
            End Sub
        End Class

    End Module

    ''' <summary>
    ''' The explorer: a tool strip for each visible command bar, and the Calendar and Sent Items.
    ''' </summary>
    Friend Class ExplorerWindow
        Inherits Form

        Private ReadOnly _outlook As Application
        Private ReadOnly _loaded As AddIn
        Private ReadOnly _bars As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly _calendar As New ListBox With {.Dock = DockStyle.Fill}
        Private ReadOnly _sentItems As New ListBox With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' The window polls every 250 milliseconds, so the add-in's changes appear up to a quarter
        ''' second late, whereas Outlook redraws them as they change.
        ''' </summary>
        Private WithEvents _timer As New Timer With {.Interval = 250, .Enabled = True}
        Private _shownBars As String

        Public Sub New(ByVal outlook As Application, ByVal loaded As AddIn)
            _outlook = outlook
            _loaded = loaded
            Text = "Outlook (stand-in)"
            Size = New Drawing.Size(900, 600)
            Dim folders As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
            folders.Panel1.Controls.Add(_calendar)
            folders.Panel1.Controls.Add(New Label With {.Text = "Calendar", .Dock = DockStyle.Top})
            folders.Panel2.Controls.Add(_sentItems)
            folders.Panel2.Controls.Add(New Label With {.Text = "Sent Items", .Dock = DockStyle.Top})
            Controls.Add(folders)
            Controls.Add(_bars)
            For Each list As ListBox In {_calendar, _sentItems}
                AddHandler list.DoubleClick, AddressOf OpenSelected
            Next
        End Sub

        Private Sub ShowChanges() Handles _timer.Tick
            Dim bars As CommandBar() = _outlook.ActiveExplorer().CommandBars.Cast(Of CommandBar)().Where(Function(b) b.Visible).ToArray()
            Dim shown As String = String.Join("|", bars.Select(Function(b) b.Name & State(b.Controls)))
            If shown <> _shownBars Then
                _shownBars = shown
                _bars.Controls.Clear()
                For Each bar As CommandBar In bars
                    _bars.Controls.Add(ToStrip(bar))
                Next
            End If
            ShowFolder(_calendar, OlDefaultFolders.olFolderCalendar)
            ShowFolder(_sentItems, OlDefaultFolders.olFolderSentMail)
        End Sub

        ''' <summary>
        ''' What the window shows of the controls, to tell when to show them again.
        ''' </summary>
        Private Shared Function State(ByVal controls As CommandBarControls) As String
            Return String.Join(",", controls.Cast(Of CommandBarControl)().Select(Function(c) c.Caption & c.Enabled & c.Visible & c.BeginGroup &
                If(TypeOf c Is CommandBarPopup, "(" & State(CType(c, CommandBarPopup).Controls) & ")", "")))
        End Function

        Private Function ToStrip(ByVal bar As CommandBar) As ToolStrip
            Dim strip As New ToolStrip With {.Dock = DockStyle.None, .GripStyle = ToolStripGripStyle.Hidden}
            strip.Items.Add(New ToolStripLabel(bar.Name))
            AddItems(strip.Items, bar.Controls)
            Return strip
        End Function

        Private Sub AddItems(ByVal items As ToolStripItemCollection, ByVal controls As CommandBarControls)
            For Each control As CommandBarControl In controls
                If Not control.Visible Then Continue For
                If control.BeginGroup Then items.Add(New ToolStripSeparator())
                Dim item As ToolStripItem
                If TypeOf control Is CommandBarPopup Then
                    Dim dropDown As New ToolStripDropDownButton(control.Caption)
                    AddItems(dropDown.DropDownItems, CType(control, CommandBarPopup).Controls)
                    item = dropDown
                Else
                    Dim button As CommandBarButton = CType(control, CommandBarButton)
                    item = New ToolStripButton(control.Caption, Nothing, Sub() button.Execute())
                End If
                item.Enabled = control.Enabled
                items.Add(item)
            Next
        End Sub

        Private Sub ShowFolder(ByVal list As ListBox, ByVal folder As OlDefaultFolders)
            Dim items As Object() = _outlook.Session.GetDefaultFolder(folder).Items.Cast(Of Object)().ToArray()
            Dim lines As String() = items.Select(Function(i) Describe(i)).ToArray()
            If list.Items.Cast(Of ItemLine)().Select(Function(l) l.ToString()).SequenceEqual(lines) Then Return
            list.Items.Clear()
            For index As Integer = 0 To items.Length - 1
                list.Items.Add(New ItemLine With {.Item = items(index), .Text = lines(index)})
            Next
        End Sub

        Private Shared Function Describe(ByVal item As Object) As String
            Dim line As String = item.Subject
            If TypeOf item Is AppointmentItem Then line &= " | " & item.Location
            For Each prop As UserProperty In item.UserProperties
                line &= " | " & prop.Name & "=" & CStr(prop.Value)
            Next
            Return line
        End Function

        Private Sub OpenSelected(ByVal sender As Object, ByVal e As EventArgs)
            Dim line As ItemLine = CType(sender, ListBox).SelectedItem
            If line Is Nothing Then Return
            ' Other items only show their body in a message box here, whereas Outlook opens an
            ' inspector for a meeting request too.
            If TypeOf line.Item Is AppointmentItem Then
                CType(line.Item, AppointmentItem).Display()
            Else
                MessageBox.Show(line.Item.Body, line.Item.Subject)
            End If
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            _timer.Stop()
            Host.Unload(_outlook, _loaded)
            MyBase.OnFormClosed(e)
        End Sub

        Private Class ItemLine
            Public Item As Object
            Public Text As String

            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class
    End Class

    ''' <summary>
    ''' The inspector's window: the item's subject, location and body, with Send and Close.
    ''' </summary>
    Friend Class ItemWindow
        Inherits Form

        Private ReadOnly _outlook As Application
        Private ReadOnly _inspector As Inspector
        Private ReadOnly _item As AppointmentItem

        Public Sub New(ByVal outlook As Application, ByVal inspector As Inspector)
            _outlook = outlook
            _inspector = inspector
            _item = CType(inspector.CurrentItem, AppointmentItem)
            Text = _item.Subject
            Size = New Drawing.Size(640, 520)
            Dim body As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill, .Text = _item.Body}
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
            Dim sendButton As New Button With {.Text = "Send"}
            Dim closeButton As New Button With {.Text = "Close"}
            AddHandler sendButton.Click, Sub() If WithInspector(AddressOf _item.SendRequest) Then Close()
            AddHandler closeButton.Click, Sub() Close()
            buttons.Controls.AddRange({sendButton, closeButton})
            Controls.Add(body)
            Controls.Add(New Label With {.Text = "Location: " & _item.Location, .Dock = DockStyle.Top, .AutoSize = True})
            Controls.Add(New Label With {.Text = "Subject: " & _item.Subject, .Dock = DockStyle.Top, .AutoSize = True})
            Controls.Add(buttons)
        End Sub

        ''' <summary>
        ''' Runs one of the item's events with this window's inspector active.
        ''' </summary>
        Private Function WithInspector(ByVal raise As Func(Of Boolean)) As Boolean
            _outlook.Activate(_inspector)
            Return raise()
        End Function

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            e.Cancel = WithInspector(AddressOf _item.RaiseClose)
            If Not e.Cancel Then _outlook.Activate(Nothing)
            MyBase.OnFormClosing(e)
        End Sub
    End Class

End Namespace
