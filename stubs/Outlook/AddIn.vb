' Stand-in for the VSTO runtime that hosts an Outlook add-in (Microsoft.Office.Tools and
' Microsoft.VisualStudio.Tools.Applications.Runtime): the types ThisAddIn derives from, implements
' and calls, with only the members it uses.
Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    ''' <summary>
    ''' Marks the class the host creates when it loads the add-in.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(ByVal index As Integer)
        End Sub
    End Class

    Public Interface IStartup
        Sub Initialize()
        Sub InitializeDataBindings()
        Sub FinishInitialization()
    End Interface

    Public Interface IRuntimeServiceProvider
        Function GetService(ByVal serviceType As Type) As Object
    End Interface

    Public Interface IHostItemProvider
        Sub GetHostObject(ByVal primaryType As String, ByVal primaryCookie As String, ByRef hostObject As Object)
    End Interface

    Public Interface ICachedDataProvider
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(ByVal hostItem As Object)
        Sub StartCaching(ByVal hostItem As Object, ByVal memberName As String)
        Sub StopCaching(ByVal hostItem As Object, ByVal memberName As String)
        Function IsCached(ByVal hostItem As Object, ByVal memberName As String) As Boolean
        Function NeedsFill(ByVal hostItem As Object, ByVal memberName As String) As Boolean
    End Interface

End Namespace

Namespace Microsoft.Office.Tools

    Public Class AddIn
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        ''' <summary>
        ''' This stub drops all five arguments, and BeginInit and EndInit do nothing, whereas the
        ''' VSTO runtime's AddIn keeps the host item provider and runtime callback to reach the
        ''' host.
        ''' </summary>
        Public Sub New(ByVal hostItemProvider As Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider, ByVal runtimeCallback As Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider, ByVal primaryCookie As String, ByVal container As Object, ByVal identifier As String)
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class CustomTaskPaneCollection
        Implements IDisposable

        Public Sub New(ByVal hostItemProvider As Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider, ByVal runtimeCallback As Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider, ByVal primaryCookie As String, ByVal container As Object, ByVal identifier As String)
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        ''' <summary>
        ''' Dispose does nothing in this stub, whereas the runtime's collection disposes the task
        ''' panes it holds.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
