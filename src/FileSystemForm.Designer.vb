<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileSystemForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ChooseFile = New System.Windows.Forms.OpenFileDialog
        Me.ChooseDirectory = New System.Windows.Forms.FolderBrowserDialog
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'FileSystemForm
        '
        Me.ClientSize = New System.Drawing.Size(305, 260)
        Me.Name = "FileSystemForm"
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents ChooseFile As System.Windows.Forms.OpenFileDialog
    Protected WithEvents ChooseDirectory As System.Windows.Forms.FolderBrowserDialog
    Protected WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
