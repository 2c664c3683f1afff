<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Preview
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Preview))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripTopMost = New System.Windows.Forms.ToolStripButton
        Me.ToolStripShowHidden = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSplitChecker = New System.Windows.Forms.ToolStripSplitButton
        Me.X32ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.X8ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripLight = New System.Windows.Forms.ToolStripButton
        Me.ToolStripShowSelection = New System.Windows.Forms.ToolStripButton
        Me.ToolStripShowTexture = New System.Windows.Forms.ToolStripButton
        Me.Render2 = New System.Windows.Forms.PictureBox
        Me.ToolStrip1.SuspendLayout()
        CType(Me.Render2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripTopMost, Me.ToolStripShowHidden, Me.ToolStripSplitChecker, Me.ToolStripLight, Me.ToolStripShowSelection, Me.ToolStripShowTexture})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(641, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripTopMost
        '
        Me.ToolStripTopMost.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripTopMost.Image = CType(resources.GetObject("ToolStripTopMost.Image"), System.Drawing.Image)
        Me.ToolStripTopMost.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripTopMost.Name = "ToolStripTopMost"
        Me.ToolStripTopMost.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripTopMost.Text = "ToolStripButton1"
        Me.ToolStripTopMost.ToolTipText = "Topmost"
        '
        'ToolStripShowHidden
        '
        Me.ToolStripShowHidden.CheckOnClick = True
        Me.ToolStripShowHidden.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripShowHidden.Image = CType(resources.GetObject("ToolStripShowHidden.Image"), System.Drawing.Image)
        Me.ToolStripShowHidden.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripShowHidden.Name = "ToolStripShowHidden"
        Me.ToolStripShowHidden.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripShowHidden.Text = "ToolStripButton1"
        Me.ToolStripShowHidden.ToolTipText = "Show hidden faces"
        '
        'ToolStripSplitChecker
        '
        Me.ToolStripSplitChecker.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSplitChecker.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.X32ToolStripMenuItem, Me.X8ToolStripMenuItem, Me.NoneToolStripMenuItem})
        Me.ToolStripSplitChecker.Image = CType(resources.GetObject("ToolStripSplitChecker.Image"), System.Drawing.Image)
        Me.ToolStripSplitChecker.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSplitChecker.Name = "ToolStripSplitChecker"
        Me.ToolStripSplitChecker.Size = New System.Drawing.Size(32, 22)
        Me.ToolStripSplitChecker.Text = "ToolStripSplitButton1"
        Me.ToolStripSplitChecker.ToolTipText = "Checker"
        '
        'X32ToolStripMenuItem
        '
        Me.X32ToolStripMenuItem.CheckOnClick = True
        Me.X32ToolStripMenuItem.Name = "X32ToolStripMenuItem"
        Me.X32ToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.X32ToolStripMenuItem.Text = "32x32"
        '
        'X8ToolStripMenuItem
        '
        Me.X8ToolStripMenuItem.CheckOnClick = True
        Me.X8ToolStripMenuItem.Name = "X8ToolStripMenuItem"
        Me.X8ToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.X8ToolStripMenuItem.Text = "8x8"
        '
        'NoneToolStripMenuItem
        '
        Me.NoneToolStripMenuItem.Checked = True
        Me.NoneToolStripMenuItem.CheckOnClick = True
        Me.NoneToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.NoneToolStripMenuItem.Name = "NoneToolStripMenuItem"
        Me.NoneToolStripMenuItem.Size = New System.Drawing.Size(115, 22)
        Me.NoneToolStripMenuItem.Text = "None"
        '
        'ToolStripLight
        '
        Me.ToolStripLight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripLight.Image = My.Resources.Resources.LightsOff
        Me.ToolStripLight.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripLight.Name = "ToolStripLight"
        Me.ToolStripLight.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripLight.Text = "ToolStripButton1"
        Me.ToolStripLight.ToolTipText = "Disable shadows"
        '
        'ToolStripShowSelection
        '
        Me.ToolStripShowSelection.CheckOnClick = True
        Me.ToolStripShowSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripShowSelection.Image = CType(resources.GetObject("ToolStripShowSelection.Image"), System.Drawing.Image)
        Me.ToolStripShowSelection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripShowSelection.Name = "ToolStripShowSelection"
        Me.ToolStripShowSelection.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripShowSelection.Text = "ToolStripButton1"
        Me.ToolStripShowSelection.ToolTipText = "Show selection only"
        '
        'ToolStripShowTexture
        '
        Me.ToolStripShowTexture.CheckOnClick = True
        Me.ToolStripShowTexture.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripShowTexture.Image = CType(resources.GetObject("ToolStripShowTexture.Image"), System.Drawing.Image)
        Me.ToolStripShowTexture.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripShowTexture.Name = "ToolStripShowTexture"
        Me.ToolStripShowTexture.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripShowTexture.Text = "Show selected texture noly"
        '
        'Render2
        '
        Me.Render2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Render2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Render2.Location = New System.Drawing.Point(0, 28)
        Me.Render2.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Render2.Name = "Render2"
        Me.Render2.Size = New System.Drawing.Size(641, 412)
        Me.Render2.TabIndex = 1
        Me.Render2.TabStop = False
        '
        'Preview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(641, 440)
        Me.Controls.Add(Me.Render2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.KeyPreview = True
        Me.Name = "Preview"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Preview"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.Render2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents Render2 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripTopMost As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripShowHidden As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSplitChecker As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents X32ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripShowSelection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLight As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripShowTexture As System.Windows.Forms.ToolStripButton
End Class
