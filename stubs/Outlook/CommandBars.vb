' Stand-in for the Office command bars that Outlook's explorer carries (Microsoft.Office.Core):
' only the members the add-in calls, under the real names, plus what the stand-in's window reads.
Namespace Microsoft.Office.Core

    Public Enum MsoBarPosition
        msoBarTop = 1
    End Enum

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
    End Enum

    Public Class CommandBars
        Implements IEnumerable

        Private ReadOnly _bars As New List(Of CommandBar)

        ''' <summary>
        ''' Position, MenuBar and Temporary are ignored here, and the bar is always appended,
        ''' whereas Office honours them and deletes Temporary bars when the application closes.
        ''' </summary>
        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal MenuBar As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
            Dim bar As New CommandBar(Me, CStr(Name))
            _bars.Add(bar)
            Return bar
        End Function

        Friend Sub Remove(ByVal bar As CommandBar)
            _bars.Remove(bar)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _bars.ToList().GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Private ReadOnly _owner As CommandBars

        Friend Sub New(ByVal owner As CommandBars, ByVal name As String)
            _owner = owner
            Me.Name = name
            Controls = New CommandBarControls()
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As CommandBarControls
        Public Property Position As MsoBarPosition
        Public Property Visible As Boolean

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable

        Private ReadOnly _controls As New List(Of CommandBarControl)

        ''' <summary>
        ''' Id, Parameter, Before and Temporary are ignored here, so each control goes at the end,
        ''' whereas Office inserts the control ahead of the one given as Before.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim control As CommandBarControl
            If CType(Type, MsoControlType) = MsoControlType.msoControlPopup Then
                control = New CommandBarPopup(Me)
            Else
                control = New CommandBarButton(Me)
            End If
            _controls.Add(control)
            Return control
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _controls.Count
            End Get
        End Property

        Friend Sub Remove(ByVal control As CommandBarControl)
            _controls.Remove(control)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _controls.ToList().GetEnumerator()
        End Function
    End Class

    Public MustInherit Class CommandBarControl
        Private ReadOnly _parent As CommandBarControls

        Friend Sub New(ByVal parent As CommandBarControls)
            _parent = parent
        End Sub

        Public Property Tag As String = ""
        Public Property Caption As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property BeginGroup As Boolean

        Public Sub Delete()
            _parent.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl

        Friend Sub New(ByVal parent As CommandBarControls)
            MyBase.New(parent)
        End Sub

        Public ReadOnly Property Controls As New CommandBarControls()
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal parent As CommandBarControls)
            MyBase.New(parent)
        End Sub

        Public Property Style As MsoButtonStyle

        ''' <summary>
        ''' Runs the button as a click on it does: raises Click.
        ''' </summary>
        Public Sub Execute()
            Dim cancelDefault As Boolean
            RaiseEvent Click(Me, cancelDefault)
        End Sub
    End Class

End Namespace
