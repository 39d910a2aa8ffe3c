''' <summary>
''' Small window shown while the add-in builds or removes its toolbar.
''' </summary>
Public Class frmWaitDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As System.Windows.Forms.Label

    Public Sub New()
        Me.Label1 = New System.Windows.Forms.Label()
        ' Filling the client area and centring the text keeps the message in the middle of the
        ' fixed 300 by 80 window.
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label1.Text = "Please wait, the ELDALIO add-in is busy..."
        Me.ClientSize = New System.Drawing.Size(300, 80)
        Me.Controls.Add(Me.Label1)
        ' With no control box, the title bar shows no close button or system menu.
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ELDALIO"
    End Sub
End Class
