Namespace My.Resources

    ''' <summary>
    ''' The project's embedded resources.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        ''' <summary>
        ''' Blank placeholder image behind the Options dialog's title.
        ''' </summary>
        Friend ReadOnly Property image001() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("LorriTro.image001.png"))
            End Get
        End Property
    End Module
End Namespace
