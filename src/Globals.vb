''' <summary>
''' Keeps the one add-in instance in a shared property so other code can reach it. Once a
''' non-Nothing value is stored, every further set throws NotSupportedException; setting Nothing
''' first leaves the slot open.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class Globals
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
    End Sub
    Private Shared _ThisAddIn As ThisAddIn
    Friend Shared Property ThisAddIn() As ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As ThisAddIn)
            If _ThisAddIn Is Nothing Then
                _ThisAddIn = value
            Else
                Throw New NotSupportedException
            End If
        End Set
    End Property

End Class
