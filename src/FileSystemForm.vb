Partial Public Class FileSystemForm
    ''' <summary>
    ''' Base form for MainForm. It supplies the shared file and folder dialogs and the tooltip.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
