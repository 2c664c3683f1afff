Partial Class Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripFileOpen = New System.Windows.Forms.ToolStripButton
        Me.ToolStripFileSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripUndo = New System.Windows.Forms.ToolStripButton
        Me.ToolStripRedo = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripUsePin = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSnapToPin = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLockU = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLockV = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSelectVertex = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSelectFace = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSelectObject = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMirrorU = New System.Windows.Forms.ToolStripButton
        Me.ToolStripMirrorV = New System.Windows.Forms.ToolStripButton
        Me.ToolStripRotateLeft = New System.Windows.Forms.ToolStripButton
        Me.ToolStripRotateRight = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripPreview = New System.Windows.Forms.ToolStripButton
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetTextureDirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.SetPinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UsePinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SnapToPinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LockUToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LockVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.SelectVerticeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SelectFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SelectObjectsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.MirrorUToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MirrorVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomInToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomOutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PinPropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ColoursToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MoveUVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotateUVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RescaleUVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenFileDialogP3d = New System.Windows.Forms.OpenFileDialog
        Me.ListBoxLods = New System.Windows.Forms.ListBox
        Me.ListBoxTextures = New System.Windows.Forms.ListBox
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusSaved = New System.Windows.Forms.ToolStripStatusLabel
        Me.LabelStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SaveFileDialogP3d = New System.Windows.Forms.SaveFileDialog
        Me.PanelPinProperties = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelPinV = New System.Windows.Forms.Label
        Me.LabelPinU = New System.Windows.Forms.Label
        Me.NumericUpDownPinV = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDownPinU = New System.Windows.Forms.NumericUpDown
        Me.LabelPinProperties = New System.Windows.Forms.Label
        Me.ButtonPinColor = New System.Windows.Forms.Button
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.ToolStripPinProperties = New System.Windows.Forms.ToolStripButton
        Me.ToolStripColours = New System.Windows.Forms.ToolStripButton
        Me.ToolStripMoveUV = New System.Windows.Forms.ToolStripButton
        Me.ToolStripRotateUV = New System.Windows.Forms.ToolStripButton
        Me.ToolStripRescaleUV = New System.Windows.Forms.ToolStripButton
        Me.ButtonVerticeColor = New System.Windows.Forms.Button
        Me.ButtonSelectedVerticeColor = New System.Windows.Forms.Button
        Me.ButtonPartialSelectedVerticeColor = New System.Windows.Forms.Button
        Me.LabelVertice = New System.Windows.Forms.Label
        Me.LabelSelectedVertice = New System.Windows.Forms.Label
        Me.LabelPartialSelectedVertice = New System.Windows.Forms.Label
        Me.NumericUpDownFaceTransparency = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDownSelectedFaceTransparency = New System.Windows.Forms.NumericUpDown
        Me.PanelFaceColor = New System.Windows.Forms.Panel
        Me.PanelSelectedFaceColor = New System.Windows.Forms.Panel
        Me.LabelFaceTransparency = New System.Windows.Forms.Label
        Me.LabelSFaceTransparency = New System.Windows.Forms.Label
        Me.LabelTransparency = New System.Windows.Forms.Label
        Me.PanelColours = New System.Windows.Forms.Panel
        Me.Label12 = New System.Windows.Forms.Label
        Me.NumericUpDownTextureTransparency = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.PanelBackgroundLodColour = New System.Windows.Forms.Panel
        Me.NumericUpDownBackgroundLodTransparency = New System.Windows.Forms.NumericUpDown
        Me.ButtonBackgroundVerticeColor = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.PanelMoveUV = New System.Windows.Forms.Panel
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.NumericUpDownMoveU = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.NumericUpDownMoveV = New System.Windows.Forms.NumericUpDown
        Me.PanelRotateUV = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.NumericUpDownAngle = New System.Windows.Forms.NumericUpDown
        Me.PanelRescaleUV = New System.Windows.Forms.Panel
        Me.CheckBoxKeepProportions = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.NumericUpDownRescaleU = New System.Windows.Forms.NumericUpDown
        Me.Label11 = New System.Windows.Forms.Label
        Me.NumericUpDownRescaleV = New System.Windows.Forms.NumericUpDown
        Me.SaveMapDialog = New System.Windows.Forms.SaveFileDialog
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.SetBackgroundLodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPinProperties.SuspendLayout()
        CType(Me.NumericUpDownPinV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownPinU, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        CType(Me.NumericUpDownFaceTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownSelectedFaceTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelColours.SuspendLayout()
        CType(Me.NumericUpDownTextureTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownBackgroundLodTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMoveUV.SuspendLayout()
        CType(Me.NumericUpDownMoveU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownMoveV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRotateUV.SuspendLayout()
        CType(Me.NumericUpDownAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRescaleUV.SuspendLayout()
        CType(Me.NumericUpDownRescaleU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownRescaleV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripFileOpen, Me.ToolStripFileSave, Me.ToolStripSeparator6, Me.ToolStripUndo, Me.ToolStripRedo, Me.ToolStripSeparator1, Me.ToolStripUsePin, Me.ToolStripSnapToPin, Me.ToolStripLockU, Me.ToolStripLockV, Me.ToolStripSeparator2, Me.ToolStripSelectVertex, Me.ToolStripSelectFace, Me.ToolStripSelectObject, Me.ToolStripSeparator3, Me.ToolStripMirrorU, Me.ToolStripMirrorV, Me.ToolStripRotateLeft, Me.ToolStripRotateRight, Me.ToolStripSeparator8, Me.ToolStripPreview})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(792, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripFileOpen
        '
        Me.ToolStripFileOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripFileOpen.Image = CType(resources.GetObject("ToolStripFileOpen.Image"), System.Drawing.Image)
        Me.ToolStripFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripFileOpen.Name = "ToolStripFileOpen"
        Me.ToolStripFileOpen.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripFileOpen.Tag = "enabled"
        Me.ToolStripFileOpen.Text = "ToolStripButton1"
        Me.ToolStripFileOpen.ToolTipText = "Open p3d"
        '
        'ToolStripFileSave
        '
        Me.ToolStripFileSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripFileSave.Image = CType(resources.GetObject("ToolStripFileSave.Image"), System.Drawing.Image)
        Me.ToolStripFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripFileSave.Name = "ToolStripFileSave"
        Me.ToolStripFileSave.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripFileSave.Text = "ToolStripButton1"
        Me.ToolStripFileSave.ToolTipText = "Save p3d"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripUndo
        '
        Me.ToolStripUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripUndo.Enabled = False
        Me.ToolStripUndo.Image = CType(resources.GetObject("ToolStripUndo.Image"), System.Drawing.Image)
        Me.ToolStripUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripUndo.Name = "ToolStripUndo"
        Me.ToolStripUndo.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripUndo.Text = "ToolStripButton1"
        Me.ToolStripUndo.ToolTipText = "Undo"
        '
        'ToolStripRedo
        '
        Me.ToolStripRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripRedo.Enabled = False
        Me.ToolStripRedo.Image = CType(resources.GetObject("ToolStripRedo.Image"), System.Drawing.Image)
        Me.ToolStripRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripRedo.Name = "ToolStripRedo"
        Me.ToolStripRedo.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripRedo.Text = "ToolStripButton2"
        Me.ToolStripRedo.ToolTipText = "Redo"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripUsePin
        '
        Me.ToolStripUsePin.CheckOnClick = True
        Me.ToolStripUsePin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripUsePin.Image = CType(resources.GetObject("ToolStripUsePin.Image"), System.Drawing.Image)
        Me.ToolStripUsePin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripUsePin.Name = "ToolStripUsePin"
        Me.ToolStripUsePin.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripUsePin.Text = "ToolStripButton1"
        Me.ToolStripUsePin.ToolTipText = "Use Pin"
        '
        'ToolStripSnapToPin
        '
        Me.ToolStripSnapToPin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSnapToPin.Enabled = False
        Me.ToolStripSnapToPin.Image = CType(resources.GetObject("ToolStripSnapToPin.Image"), System.Drawing.Image)
        Me.ToolStripSnapToPin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSnapToPin.Name = "ToolStripSnapToPin"
        Me.ToolStripSnapToPin.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSnapToPin.Text = "Snap to pin"
        '
        'ToolStripLockU
        '
        Me.ToolStripLockU.CheckOnClick = True
        Me.ToolStripLockU.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLockU.Image = CType(resources.GetObject("ToolStripLockU.Image"), System.Drawing.Image)
        Me.ToolStripLockU.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripLockU.Name = "ToolStripLockU"
        Me.ToolStripLockU.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripLockU.Text = "U"
        Me.ToolStripLockU.ToolTipText = "Lock U axis"
        '
        'ToolStripLockV
        '
        Me.ToolStripLockV.CheckOnClick = True
        Me.ToolStripLockV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLockV.Image = CType(resources.GetObject("ToolStripLockV.Image"), System.Drawing.Image)
        Me.ToolStripLockV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripLockV.Name = "ToolStripLockV"
        Me.ToolStripLockV.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripLockV.Text = "V"
        Me.ToolStripLockV.ToolTipText = "Lock V axis"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSelectVertex
        '
        Me.ToolStripSelectVertex.Checked = True
        Me.ToolStripSelectVertex.CheckOnClick = True
        Me.ToolStripSelectVertex.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripSelectVertex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSelectVertex.Image = CType(resources.GetObject("ToolStripSelectVertex.Image"), System.Drawing.Image)
        Me.ToolStripSelectVertex.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSelectVertex.Name = "ToolStripSelectVertex"
        Me.ToolStripSelectVertex.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSelectVertex.Text = "ToolStripButton1"
        Me.ToolStripSelectVertex.ToolTipText = "Select Vertices"
        '
        'ToolStripSelectFace
        '
        Me.ToolStripSelectFace.CheckOnClick = True
        Me.ToolStripSelectFace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSelectFace.Image = CType(resources.GetObject("ToolStripSelectFace.Image"), System.Drawing.Image)
        Me.ToolStripSelectFace.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSelectFace.Name = "ToolStripSelectFace"
        Me.ToolStripSelectFace.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSelectFace.Text = "ToolStripButton2"
        Me.ToolStripSelectFace.ToolTipText = "Select Faces"
        '
        'ToolStripSelectObject
        '
        Me.ToolStripSelectObject.CheckOnClick = True
        Me.ToolStripSelectObject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSelectObject.Image = CType(resources.GetObject("ToolStripSelectObject.Image"), System.Drawing.Image)
        Me.ToolStripSelectObject.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSelectObject.Name = "ToolStripSelectObject"
        Me.ToolStripSelectObject.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSelectObject.Text = "ToolStripButton3"
        Me.ToolStripSelectObject.ToolTipText = "Select Objects"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripMirrorU
        '
        Me.ToolStripMirrorU.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripMirrorU.Image = CType(resources.GetObject("ToolStripMirrorU.Image"), System.Drawing.Image)
        Me.ToolStripMirrorU.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMirrorU.Name = "ToolStripMirrorU"
        Me.ToolStripMirrorU.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripMirrorU.Text = "ToolStripButton1"
        Me.ToolStripMirrorU.ToolTipText = "Mirror U"
        '
        'ToolStripMirrorV
        '
        Me.ToolStripMirrorV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripMirrorV.Image = CType(resources.GetObject("ToolStripMirrorV.Image"), System.Drawing.Image)
        Me.ToolStripMirrorV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMirrorV.Name = "ToolStripMirrorV"
        Me.ToolStripMirrorV.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripMirrorV.Text = "ToolStripButton2"
        Me.ToolStripMirrorV.ToolTipText = "Mirror V"
        '
        'ToolStripRotateLeft
        '
        Me.ToolStripRotateLeft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripRotateLeft.Image = CType(resources.GetObject("ToolStripRotateLeft.Image"), System.Drawing.Image)
        Me.ToolStripRotateLeft.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripRotateLeft.Name = "ToolStripRotateLeft"
        Me.ToolStripRotateLeft.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripRotateLeft.Text = "ToolStripRotateLeft"
        Me.ToolStripRotateLeft.ToolTipText = "Rotate left"
        '
        'ToolStripRotateRight
        '
        Me.ToolStripRotateRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripRotateRight.Image = CType(resources.GetObject("ToolStripRotateRight.Image"), System.Drawing.Image)
        Me.ToolStripRotateRight.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripRotateRight.Name = "ToolStripRotateRight"
        Me.ToolStripRotateRight.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripRotateRight.Text = "ToolStripRotateRight"
        Me.ToolStripRotateRight.ToolTipText = "Rotate right"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripPreview
        '
        Me.ToolStripPreview.CheckOnClick = True
        Me.ToolStripPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripPreview.Image = CType(resources.GetObject("ToolStripPreview.Image"), System.Drawing.Image)
        Me.ToolStripPreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripPreview.Name = "ToolStripPreview"
        Me.ToolStripPreview.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripPreview.Text = "ToolStripButton1"
        Me.ToolStripPreview.ToolTipText = "3d preview"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ViewToolStripMenuItem, Me.WindowToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(792, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ExportMapToolStripMenuItem, Me.ExportSelectionToolStripMenuItem, Me.SetTextureDirectoryToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Tag = "enabled"
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.OpenToolStripMenuItem.Text = "Open     Ctrl+O"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.SaveToolStripMenuItem.Text = "Save      Ctrl+S"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save as ..."
        '
        'ExportMapToolStripMenuItem
        '
        Me.ExportMapToolStripMenuItem.Name = "ExportMapToolStripMenuItem"
        Me.ExportMapToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ExportMapToolStripMenuItem.Text = "Export map"
        '
        'ExportSelectionToolStripMenuItem
        '
        Me.ExportSelectionToolStripMenuItem.Name = "ExportSelectionToolStripMenuItem"
        Me.ExportSelectionToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ExportSelectionToolStripMenuItem.Text = "Export selection"
        '
        'SetTextureDirectoryToolStripMenuItem
        '
        Me.SetTextureDirectoryToolStripMenuItem.Name = "SetTextureDirectoryToolStripMenuItem"
        Me.SetTextureDirectoryToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.SetTextureDirectoryToolStripMenuItem.Text = "Set texture directory"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ExitToolStripMenuItem.Tag = "enabled"
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.ToolStripSeparator7, Me.SetPinToolStripMenuItem, Me.UsePinToolStripMenuItem, Me.SnapToPinToolStripMenuItem, Me.LockUToolStripMenuItem, Me.LockVToolStripMenuItem, Me.ToolStripSeparator5, Me.SelectVerticeToolStripMenuItem, Me.SelectFacesToolStripMenuItem, Me.SelectObjectsToolStripMenuItem, Me.ToolStripSeparator4, Me.MirrorUToolStripMenuItem, Me.MirrorVToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Enabled = False
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.UndoToolStripMenuItem.Text = "Undo                Ctrl+Z"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Enabled = False
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.RedoToolStripMenuItem.Text = "Redo                Ctrl+Y"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(208, 6)
        '
        'SetPinToolStripMenuItem
        '
        Me.SetPinToolStripMenuItem.Name = "SetPinToolStripMenuItem"
        Me.SetPinToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.SetPinToolStripMenuItem.Text = "Set Pin             C"
        '
        'UsePinToolStripMenuItem
        '
        Me.UsePinToolStripMenuItem.CheckOnClick = True
        Me.UsePinToolStripMenuItem.Name = "UsePinToolStripMenuItem"
        Me.UsePinToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.UsePinToolStripMenuItem.Text = "Use Pin            Shift+C"
        '
        'SnapToPinToolStripMenuItem
        '
        Me.SnapToPinToolStripMenuItem.Enabled = False
        Me.SnapToPinToolStripMenuItem.Name = "SnapToPinToolStripMenuItem"
        Me.SnapToPinToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.SnapToPinToolStripMenuItem.Text = "Snap to pin      Ctrl+Space"
        '
        'LockUToolStripMenuItem
        '
        Me.LockUToolStripMenuItem.CheckOnClick = True
        Me.LockUToolStripMenuItem.Name = "LockUToolStripMenuItem"
        Me.LockUToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.LockUToolStripMenuItem.Text = "Lock U              U"
        '
        'LockVToolStripMenuItem
        '
        Me.LockVToolStripMenuItem.CheckOnClick = True
        Me.LockVToolStripMenuItem.Name = "LockVToolStripMenuItem"
        Me.LockVToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.LockVToolStripMenuItem.Text = "Lock V              V"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(208, 6)
        '
        'SelectVerticeToolStripMenuItem
        '
        Me.SelectVerticeToolStripMenuItem.Checked = True
        Me.SelectVerticeToolStripMenuItem.CheckOnClick = True
        Me.SelectVerticeToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SelectVerticeToolStripMenuItem.Name = "SelectVerticeToolStripMenuItem"
        Me.SelectVerticeToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.SelectVerticeToolStripMenuItem.Text = "Select Vertice     F1"
        '
        'SelectFacesToolStripMenuItem
        '
        Me.SelectFacesToolStripMenuItem.CheckOnClick = True
        Me.SelectFacesToolStripMenuItem.Name = "SelectFacesToolStripMenuItem"
        Me.SelectFacesToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.SelectFacesToolStripMenuItem.Text = "Select Faces       F2"
        '
        'SelectObjectsToolStripMenuItem
        '
        Me.SelectObjectsToolStripMenuItem.CheckOnClick = True
        Me.SelectObjectsToolStripMenuItem.Name = "SelectObjectsToolStripMenuItem"
        Me.SelectObjectsToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.SelectObjectsToolStripMenuItem.Text = "Select Objects    F3"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(208, 6)
        '
        'MirrorUToolStripMenuItem
        '
        Me.MirrorUToolStripMenuItem.Name = "MirrorUToolStripMenuItem"
        Me.MirrorUToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.MirrorUToolStripMenuItem.Text = "Mirror U     Shift+U"
        '
        'MirrorVToolStripMenuItem
        '
        Me.MirrorVToolStripMenuItem.Name = "MirrorVToolStripMenuItem"
        Me.MirrorVToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.MirrorVToolStripMenuItem.Text = "Mirror V     Shift+V"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomInToolStripMenuItem, Me.ZoomOutToolStripMenuItem, Me.ZoomAllToolStripMenuItem, Me.SetBackgroundLodToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(41, 20)
        Me.ViewToolStripMenuItem.Text = "View"
        '
        'ZoomInToolStripMenuItem
        '
        Me.ZoomInToolStripMenuItem.Name = "ZoomInToolStripMenuItem"
        Me.ZoomInToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ZoomInToolStripMenuItem.Text = "Zoom In        +"
        '
        'ZoomOutToolStripMenuItem
        '
        Me.ZoomOutToolStripMenuItem.Name = "ZoomOutToolStripMenuItem"
        Me.ZoomOutToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ZoomOutToolStripMenuItem.Text = "Zoom Out      -"
        '
        'ZoomAllToolStripMenuItem
        '
        Me.ZoomAllToolStripMenuItem.Name = "ZoomAllToolStripMenuItem"
        Me.ZoomAllToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ZoomAllToolStripMenuItem.Text = "Zoom All        *"
        '
        'WindowToolStripMenuItem
        '
        Me.WindowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PinPropertiesToolStripMenuItem, Me.ColoursToolStripMenuItem, Me.MoveUVToolStripMenuItem, Me.RotateUVToolStripMenuItem, Me.RescaleUVToolStripMenuItem, Me.PreviewToolStripMenuItem})
        Me.WindowToolStripMenuItem.Name = "WindowToolStripMenuItem"
        Me.WindowToolStripMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.WindowToolStripMenuItem.Text = "Panels"
        '
        'PinPropertiesToolStripMenuItem
        '
        Me.PinPropertiesToolStripMenuItem.CheckOnClick = True
        Me.PinPropertiesToolStripMenuItem.Name = "PinPropertiesToolStripMenuItem"
        Me.PinPropertiesToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.PinPropertiesToolStripMenuItem.Text = "Pin properties       Ctrl+C"
        '
        'ColoursToolStripMenuItem
        '
        Me.ColoursToolStripMenuItem.Name = "ColoursToolStripMenuItem"
        Me.ColoursToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.ColoursToolStripMenuItem.Text = "Colours"
        '
        'MoveUVToolStripMenuItem
        '
        Me.MoveUVToolStripMenuItem.CheckOnClick = True
        Me.MoveUVToolStripMenuItem.Name = "MoveUVToolStripMenuItem"
        Me.MoveUVToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.MoveUVToolStripMenuItem.Text = "Move UV               Ctrl+M"
        '
        'RotateUVToolStripMenuItem
        '
        Me.RotateUVToolStripMenuItem.CheckOnClick = True
        Me.RotateUVToolStripMenuItem.Name = "RotateUVToolStripMenuItem"
        Me.RotateUVToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.RotateUVToolStripMenuItem.Text = "Rotate UV             Ctrl+R"
        '
        'RescaleUVToolStripMenuItem
        '
        Me.RescaleUVToolStripMenuItem.CheckOnClick = True
        Me.RescaleUVToolStripMenuItem.Name = "RescaleUVToolStripMenuItem"
        Me.RescaleUVToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.RescaleUVToolStripMenuItem.Text = "Rescale UV            Ctrl+E"
        '
        'PreviewToolStripMenuItem
        '
        Me.PreviewToolStripMenuItem.CheckOnClick = True
        Me.PreviewToolStripMenuItem.Name = "PreviewToolStripMenuItem"
        Me.PreviewToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.PreviewToolStripMenuItem.Text = "3d preview"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.AboutToolStripMenuItem.Tag = "enabled"
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'OpenFileDialogP3d
        '
        Me.OpenFileDialogP3d.DefaultExt = "p3d"
        Me.OpenFileDialogP3d.FileName = "*.p3d"
        Me.OpenFileDialogP3d.Filter = """OFP models""|*.p3d"
        '
        'ListBoxLods
        '
        Me.ListBoxLods.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBoxLods.FormattingEnabled = True
        Me.ListBoxLods.Location = New System.Drawing.Point(0, 368)
        Me.ListBoxLods.Name = "ListBoxLods"
        Me.ListBoxLods.Size = New System.Drawing.Size(155, 147)
        Me.ListBoxLods.TabIndex = 0
        '
        'ListBoxTextures
        '
        Me.ListBoxTextures.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBoxTextures.FormattingEnabled = True
        Me.ListBoxTextures.Location = New System.Drawing.Point(0, 52)
        Me.ListBoxTextures.Name = "ListBoxTextures"
        Me.ListBoxTextures.Size = New System.Drawing.Size(155, 303)
        Me.ListBoxTextures.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusSaved, Me.LabelStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 519)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(792, 22)
        Me.StatusStrip1.TabIndex = 11
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusSaved
        '
        Me.ToolStripStatusSaved.Image = CType(resources.GetObject("ToolStripStatusSaved.Image"), System.Drawing.Image)
        Me.ToolStripStatusSaved.Name = "ToolStripStatusSaved"
        Me.ToolStripStatusSaved.Size = New System.Drawing.Size(16, 17)
        Me.ToolStripStatusSaved.Visible = False
        '
        'LabelStatus
        '
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(63, 17)
        Me.LabelStatus.Text = "LabelStatus"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Enabled = False
        Me.PictureBox1.Location = New System.Drawing.Point(161, 52)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(602, 463)
        Me.PictureBox1.TabIndex = 21
        Me.PictureBox1.TabStop = False
        '
        'SaveFileDialogP3d
        '
        Me.SaveFileDialogP3d.DefaultExt = "p3d"
        Me.SaveFileDialogP3d.FileName = "*.p3d"
        Me.SaveFileDialogP3d.Filter = """OFP models""|*.p3d"
        '
        'PanelPinProperties
        '
        Me.PanelPinProperties.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelPinProperties.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelPinProperties.Controls.Add(Me.Label1)
        Me.PanelPinProperties.Controls.Add(Me.LabelPinV)
        Me.PanelPinProperties.Controls.Add(Me.LabelPinU)
        Me.PanelPinProperties.Controls.Add(Me.NumericUpDownPinV)
        Me.PanelPinProperties.Controls.Add(Me.NumericUpDownPinU)
        Me.PanelPinProperties.Location = New System.Drawing.Point(539, 418)
        Me.PanelPinProperties.Name = "PanelPinProperties"
        Me.PanelPinProperties.Size = New System.Drawing.Size(102, 85)
        Me.PanelPinProperties.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Pin coordinates"
        '
        'LabelPinV
        '
        Me.LabelPinV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPinV.AutoSize = True
        Me.LabelPinV.Location = New System.Drawing.Point(4, 50)
        Me.LabelPinV.Name = "LabelPinV"
        Me.LabelPinV.Size = New System.Drawing.Size(14, 13)
        Me.LabelPinV.TabIndex = 4
        Me.LabelPinV.Text = "V"
        '
        'LabelPinU
        '
        Me.LabelPinU.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPinU.AutoSize = True
        Me.LabelPinU.Location = New System.Drawing.Point(4, 24)
        Me.LabelPinU.Name = "LabelPinU"
        Me.LabelPinU.Size = New System.Drawing.Size(15, 13)
        Me.LabelPinU.TabIndex = 3
        Me.LabelPinU.Text = "U"
        '
        'NumericUpDownPinV
        '
        Me.NumericUpDownPinV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownPinV.DecimalPlaces = 5
        Me.NumericUpDownPinV.Increment = New Decimal(New Integer() {1, 0, 0, 262144})
        Me.NumericUpDownPinV.Location = New System.Drawing.Point(24, 48)
        Me.NumericUpDownPinV.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownPinV.Minimum = New Decimal(New Integer() {10, 0, 0, -2147483648})
        Me.NumericUpDownPinV.Name = "NumericUpDownPinV"
        Me.NumericUpDownPinV.Size = New System.Drawing.Size(65, 20)
        Me.NumericUpDownPinV.TabIndex = 2
        '
        'NumericUpDownPinU
        '
        Me.NumericUpDownPinU.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownPinU.DecimalPlaces = 5
        Me.NumericUpDownPinU.Increment = New Decimal(New Integer() {1, 0, 0, 262144})
        Me.NumericUpDownPinU.Location = New System.Drawing.Point(24, 22)
        Me.NumericUpDownPinU.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownPinU.Minimum = New Decimal(New Integer() {10, 0, 0, -2147483648})
        Me.NumericUpDownPinU.Name = "NumericUpDownPinU"
        Me.NumericUpDownPinU.Size = New System.Drawing.Size(65, 20)
        Me.NumericUpDownPinU.TabIndex = 1
        '
        'LabelPinProperties
        '
        Me.LabelPinProperties.AutoSize = True
        Me.LabelPinProperties.Location = New System.Drawing.Point(32, 120)
        Me.LabelPinProperties.Name = "LabelPinProperties"
        Me.LabelPinProperties.Size = New System.Drawing.Size(22, 13)
        Me.LabelPinProperties.TabIndex = 6
        Me.LabelPinProperties.Text = "Pin"
        '
        'ButtonPinColor
        '
        Me.ButtonPinColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonPinColor.Location = New System.Drawing.Point(3, 115)
        Me.ButtonPinColor.Name = "ButtonPinColor"
        Me.ButtonPinColor.Size = New System.Drawing.Size(23, 22)
        Me.ButtonPinColor.TabIndex = 5
        Me.ButtonPinColor.UseVisualStyleBackColor = True
        '
        'ColorDialog1
        '
        Me.ColorDialog1.AnyColor = True
        Me.ColorDialog1.FullOpen = True
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripPinProperties, Me.ToolStripColours, Me.ToolStripMoveUV, Me.ToolStripRotateUV, Me.ToolStripRescaleUV})
        Me.ToolStrip2.Location = New System.Drawing.Point(768, 49)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(24, 470)
        Me.ToolStrip2.TabIndex = 22
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripPinProperties
        '
        Me.ToolStripPinProperties.CheckOnClick = True
        Me.ToolStripPinProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripPinProperties.Image = CType(resources.GetObject("ToolStripPinProperties.Image"), System.Drawing.Image)
        Me.ToolStripPinProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripPinProperties.Name = "ToolStripPinProperties"
        Me.ToolStripPinProperties.Size = New System.Drawing.Size(21, 20)
        Me.ToolStripPinProperties.Text = "ToolStripButton1"
        Me.ToolStripPinProperties.ToolTipText = "Pin Properties"
        '
        'ToolStripColours
        '
        Me.ToolStripColours.CheckOnClick = True
        Me.ToolStripColours.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripColours.Image = CType(resources.GetObject("ToolStripColours.Image"), System.Drawing.Image)
        Me.ToolStripColours.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripColours.Name = "ToolStripColours"
        Me.ToolStripColours.Size = New System.Drawing.Size(21, 20)
        Me.ToolStripColours.Text = "ToolStripButton1"
        Me.ToolStripColours.ToolTipText = "Colours"
        '
        'ToolStripMoveUV
        '
        Me.ToolStripMoveUV.CheckOnClick = True
        Me.ToolStripMoveUV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripMoveUV.Image = CType(resources.GetObject("ToolStripMoveUV.Image"), System.Drawing.Image)
        Me.ToolStripMoveUV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMoveUV.Name = "ToolStripMoveUV"
        Me.ToolStripMoveUV.Size = New System.Drawing.Size(21, 20)
        Me.ToolStripMoveUV.Text = "ToolStripButton1"
        Me.ToolStripMoveUV.ToolTipText = "Move UV"
        '
        'ToolStripRotateUV
        '
        Me.ToolStripRotateUV.CheckOnClick = True
        Me.ToolStripRotateUV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripRotateUV.Image = CType(resources.GetObject("ToolStripRotateUV.Image"), System.Drawing.Image)
        Me.ToolStripRotateUV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripRotateUV.Name = "ToolStripRotateUV"
        Me.ToolStripRotateUV.Size = New System.Drawing.Size(21, 20)
        Me.ToolStripRotateUV.Text = "ToolStripButton2"
        Me.ToolStripRotateUV.ToolTipText = "Rotate UV"
        '
        'ToolStripRescaleUV
        '
        Me.ToolStripRescaleUV.CheckOnClick = True
        Me.ToolStripRescaleUV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripRescaleUV.Image = CType(resources.GetObject("ToolStripRescaleUV.Image"), System.Drawing.Image)
        Me.ToolStripRescaleUV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripRescaleUV.Name = "ToolStripRescaleUV"
        Me.ToolStripRescaleUV.Size = New System.Drawing.Size(21, 20)
        Me.ToolStripRescaleUV.Text = "ToolStripButton3"
        Me.ToolStripRescaleUV.ToolTipText = "Rescale UV"
        '
        'ButtonVerticeColor
        '
        Me.ButtonVerticeColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonVerticeColor.Location = New System.Drawing.Point(3, 3)
        Me.ButtonVerticeColor.Name = "ButtonVerticeColor"
        Me.ButtonVerticeColor.Size = New System.Drawing.Size(23, 22)
        Me.ButtonVerticeColor.TabIndex = 7
        Me.ButtonVerticeColor.UseVisualStyleBackColor = True
        '
        'ButtonSelectedVerticeColor
        '
        Me.ButtonSelectedVerticeColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSelectedVerticeColor.Location = New System.Drawing.Point(3, 31)
        Me.ButtonSelectedVerticeColor.Name = "ButtonSelectedVerticeColor"
        Me.ButtonSelectedVerticeColor.Size = New System.Drawing.Size(23, 22)
        Me.ButtonSelectedVerticeColor.TabIndex = 8
        Me.ButtonSelectedVerticeColor.UseVisualStyleBackColor = True
        '
        'ButtonPartialSelectedVerticeColor
        '
        Me.ButtonPartialSelectedVerticeColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonPartialSelectedVerticeColor.Location = New System.Drawing.Point(3, 59)
        Me.ButtonPartialSelectedVerticeColor.Name = "ButtonPartialSelectedVerticeColor"
        Me.ButtonPartialSelectedVerticeColor.Size = New System.Drawing.Size(23, 22)
        Me.ButtonPartialSelectedVerticeColor.TabIndex = 9
        Me.ButtonPartialSelectedVerticeColor.UseVisualStyleBackColor = True
        '
        'LabelVertice
        '
        Me.LabelVertice.AutoSize = True
        Me.LabelVertice.Location = New System.Drawing.Point(32, 8)
        Me.LabelVertice.Name = "LabelVertice"
        Me.LabelVertice.Size = New System.Drawing.Size(40, 13)
        Me.LabelVertice.TabIndex = 10
        Me.LabelVertice.Text = "Vertice"
        '
        'LabelSelectedVertice
        '
        Me.LabelSelectedVertice.AutoSize = True
        Me.LabelSelectedVertice.Location = New System.Drawing.Point(32, 36)
        Me.LabelSelectedVertice.Name = "LabelSelectedVertice"
        Me.LabelSelectedVertice.Size = New System.Drawing.Size(49, 13)
        Me.LabelSelectedVertice.TabIndex = 11
        Me.LabelSelectedVertice.Text = "Selected"
        '
        'LabelPartialSelectedVertice
        '
        Me.LabelPartialSelectedVertice.AutoSize = True
        Me.LabelPartialSelectedVertice.Location = New System.Drawing.Point(32, 64)
        Me.LabelPartialSelectedVertice.Name = "LabelPartialSelectedVertice"
        Me.LabelPartialSelectedVertice.Size = New System.Drawing.Size(84, 13)
        Me.LabelPartialSelectedVertice.TabIndex = 12
        Me.LabelPartialSelectedVertice.Text = "Partialy selected"
        '
        'NumericUpDownFaceTransparency
        '
        Me.NumericUpDownFaceTransparency.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownFaceTransparency.Location = New System.Drawing.Point(31, 163)
        Me.NumericUpDownFaceTransparency.Name = "NumericUpDownFaceTransparency"
        Me.NumericUpDownFaceTransparency.Size = New System.Drawing.Size(41, 20)
        Me.NumericUpDownFaceTransparency.TabIndex = 13
        Me.NumericUpDownFaceTransparency.UpDownAlign = System.Windows.Forms.LeftRightAlignment.Left
        '
        'NumericUpDownSelectedFaceTransparency
        '
        Me.NumericUpDownSelectedFaceTransparency.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownSelectedFaceTransparency.Location = New System.Drawing.Point(31, 191)
        Me.NumericUpDownSelectedFaceTransparency.Name = "NumericUpDownSelectedFaceTransparency"
        Me.NumericUpDownSelectedFaceTransparency.Size = New System.Drawing.Size(41, 20)
        Me.NumericUpDownSelectedFaceTransparency.TabIndex = 14
        Me.NumericUpDownSelectedFaceTransparency.UpDownAlign = System.Windows.Forms.LeftRightAlignment.Left
        '
        'PanelFaceColor
        '
        Me.PanelFaceColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelFaceColor.Location = New System.Drawing.Point(3, 162)
        Me.PanelFaceColor.Name = "PanelFaceColor"
        Me.PanelFaceColor.Size = New System.Drawing.Size(23, 22)
        Me.PanelFaceColor.TabIndex = 15
        '
        'PanelSelectedFaceColor
        '
        Me.PanelSelectedFaceColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelSelectedFaceColor.Location = New System.Drawing.Point(3, 190)
        Me.PanelSelectedFaceColor.Name = "PanelSelectedFaceColor"
        Me.PanelSelectedFaceColor.Size = New System.Drawing.Size(23, 22)
        Me.PanelSelectedFaceColor.TabIndex = 16
        '
        'LabelFaceTransparency
        '
        Me.LabelFaceTransparency.AutoSize = True
        Me.LabelFaceTransparency.Location = New System.Drawing.Point(78, 168)
        Me.LabelFaceTransparency.Name = "LabelFaceTransparency"
        Me.LabelFaceTransparency.Size = New System.Drawing.Size(31, 13)
        Me.LabelFaceTransparency.TabIndex = 17
        Me.LabelFaceTransparency.Text = "Face"
        '
        'LabelSFaceTransparency
        '
        Me.LabelSFaceTransparency.AutoSize = True
        Me.LabelSFaceTransparency.Location = New System.Drawing.Point(78, 194)
        Me.LabelSFaceTransparency.Name = "LabelSFaceTransparency"
        Me.LabelSFaceTransparency.Size = New System.Drawing.Size(49, 13)
        Me.LabelSFaceTransparency.TabIndex = 18
        Me.LabelSFaceTransparency.Text = "Sel. face"
        '
        'LabelTransparency
        '
        Me.LabelTransparency.AutoSize = True
        Me.LabelTransparency.Location = New System.Drawing.Point(3, 146)
        Me.LabelTransparency.Name = "LabelTransparency"
        Me.LabelTransparency.Size = New System.Drawing.Size(72, 13)
        Me.LabelTransparency.TabIndex = 19
        Me.LabelTransparency.Text = "Transparency"
        '
        'PanelColours
        '
        Me.PanelColours.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelColours.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelColours.Controls.Add(Me.Label12)
        Me.PanelColours.Controls.Add(Me.NumericUpDownTextureTransparency)
        Me.PanelColours.Controls.Add(Me.Label3)
        Me.PanelColours.Controls.Add(Me.PanelBackgroundLodColour)
        Me.PanelColours.Controls.Add(Me.NumericUpDownBackgroundLodTransparency)
        Me.PanelColours.Controls.Add(Me.ButtonBackgroundVerticeColor)
        Me.PanelColours.Controls.Add(Me.Label2)
        Me.PanelColours.Controls.Add(Me.LabelPinProperties)
        Me.PanelColours.Controls.Add(Me.LabelTransparency)
        Me.PanelColours.Controls.Add(Me.ButtonPinColor)
        Me.PanelColours.Controls.Add(Me.ButtonVerticeColor)
        Me.PanelColours.Controls.Add(Me.LabelSFaceTransparency)
        Me.PanelColours.Controls.Add(Me.ButtonSelectedVerticeColor)
        Me.PanelColours.Controls.Add(Me.LabelFaceTransparency)
        Me.PanelColours.Controls.Add(Me.ButtonPartialSelectedVerticeColor)
        Me.PanelColours.Controls.Add(Me.PanelSelectedFaceColor)
        Me.PanelColours.Controls.Add(Me.PanelFaceColor)
        Me.PanelColours.Controls.Add(Me.LabelVertice)
        Me.PanelColours.Controls.Add(Me.NumericUpDownSelectedFaceTransparency)
        Me.PanelColours.Controls.Add(Me.LabelSelectedVertice)
        Me.PanelColours.Controls.Add(Me.NumericUpDownFaceTransparency)
        Me.PanelColours.Controls.Add(Me.LabelPartialSelectedVertice)
        Me.PanelColours.Location = New System.Drawing.Point(177, 62)
        Me.PanelColours.Name = "PanelColours"
        Me.PanelColours.Size = New System.Drawing.Size(133, 278)
        Me.PanelColours.TabIndex = 24
        Me.PanelColours.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(78, 248)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(43, 13)
        Me.Label12.TabIndex = 26
        Me.Label12.Text = "Texture"
        '
        'NumericUpDownTextureTransparency
        '
        Me.NumericUpDownTextureTransparency.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownTextureTransparency.Location = New System.Drawing.Point(31, 245)
        Me.NumericUpDownTextureTransparency.Name = "NumericUpDownTextureTransparency"
        Me.NumericUpDownTextureTransparency.Size = New System.Drawing.Size(41, 20)
        Me.NumericUpDownTextureTransparency.TabIndex = 25
        Me.NumericUpDownTextureTransparency.UpDownAlign = System.Windows.Forms.LeftRightAlignment.Left
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(78, 222)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 13)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Bg lod"
        '
        'PanelBackgroundLodColour
        '
        Me.PanelBackgroundLodColour.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelBackgroundLodColour.Location = New System.Drawing.Point(3, 218)
        Me.PanelBackgroundLodColour.Name = "PanelBackgroundLodColour"
        Me.PanelBackgroundLodColour.Size = New System.Drawing.Size(23, 22)
        Me.PanelBackgroundLodColour.TabIndex = 23
        '
        'NumericUpDownBackgroundLodTransparency
        '
        Me.NumericUpDownBackgroundLodTransparency.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownBackgroundLodTransparency.Location = New System.Drawing.Point(31, 219)
        Me.NumericUpDownBackgroundLodTransparency.Name = "NumericUpDownBackgroundLodTransparency"
        Me.NumericUpDownBackgroundLodTransparency.Size = New System.Drawing.Size(41, 20)
        Me.NumericUpDownBackgroundLodTransparency.TabIndex = 22
        Me.NumericUpDownBackgroundLodTransparency.UpDownAlign = System.Windows.Forms.LeftRightAlignment.Left
        '
        'ButtonBackgroundVerticeColor
        '
        Me.ButtonBackgroundVerticeColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonBackgroundVerticeColor.Location = New System.Drawing.Point(3, 87)
        Me.ButtonBackgroundVerticeColor.Name = "ButtonBackgroundVerticeColor"
        Me.ButtonBackgroundVerticeColor.Size = New System.Drawing.Size(23, 22)
        Me.ButtonBackgroundVerticeColor.TabIndex = 20
        Me.ButtonBackgroundVerticeColor.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(32, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Background lod"
        '
        'PanelMoveUV
        '
        Me.PanelMoveUV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelMoveUV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelMoveUV.Controls.Add(Me.Label8)
        Me.PanelMoveUV.Controls.Add(Me.Label4)
        Me.PanelMoveUV.Controls.Add(Me.NumericUpDownMoveU)
        Me.PanelMoveUV.Controls.Add(Me.Label5)
        Me.PanelMoveUV.Controls.Add(Me.NumericUpDownMoveV)
        Me.PanelMoveUV.Location = New System.Drawing.Point(177, 418)
        Me.PanelMoveUV.Name = "PanelMoveUV"
        Me.PanelMoveUV.Size = New System.Drawing.Size(104, 74)
        Me.PanelMoveUV.TabIndex = 25
        Me.PanelMoveUV.Visible = False
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(3, 3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(52, 13)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Move UV"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "V"
        '
        'NumericUpDownMoveU
        '
        Me.NumericUpDownMoveU.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownMoveU.DecimalPlaces = 5
        Me.NumericUpDownMoveU.Increment = New Decimal(New Integer() {1, 0, 0, 262144})
        Me.NumericUpDownMoveU.Location = New System.Drawing.Point(26, 19)
        Me.NumericUpDownMoveU.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownMoveU.Minimum = New Decimal(New Integer() {10, 0, 0, -2147483648})
        Me.NumericUpDownMoveU.Name = "NumericUpDownMoveU"
        Me.NumericUpDownMoveU.Size = New System.Drawing.Size(65, 20)
        Me.NumericUpDownMoveU.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(15, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "U"
        '
        'NumericUpDownMoveV
        '
        Me.NumericUpDownMoveV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownMoveV.DecimalPlaces = 5
        Me.NumericUpDownMoveV.Increment = New Decimal(New Integer() {1, 0, 0, 262144})
        Me.NumericUpDownMoveV.Location = New System.Drawing.Point(26, 45)
        Me.NumericUpDownMoveV.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownMoveV.Minimum = New Decimal(New Integer() {10, 0, 0, -2147483648})
        Me.NumericUpDownMoveV.Name = "NumericUpDownMoveV"
        Me.NumericUpDownMoveV.Size = New System.Drawing.Size(65, 20)
        Me.NumericUpDownMoveV.TabIndex = 9
        '
        'PanelRotateUV
        '
        Me.PanelRotateUV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelRotateUV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelRotateUV.Controls.Add(Me.Label7)
        Me.PanelRotateUV.Controls.Add(Me.Label6)
        Me.PanelRotateUV.Controls.Add(Me.NumericUpDownAngle)
        Me.PanelRotateUV.Location = New System.Drawing.Point(302, 426)
        Me.PanelRotateUV.Name = "PanelRotateUV"
        Me.PanelRotateUV.Size = New System.Drawing.Size(107, 52)
        Me.PanelRotateUV.TabIndex = 26
        Me.PanelRotateUV.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(57, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Rotate UV"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(37, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Angle:"
        '
        'NumericUpDownAngle
        '
        Me.NumericUpDownAngle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownAngle.Location = New System.Drawing.Point(46, 23)
        Me.NumericUpDownAngle.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.NumericUpDownAngle.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.NumericUpDownAngle.Name = "NumericUpDownAngle"
        Me.NumericUpDownAngle.Size = New System.Drawing.Size(53, 20)
        Me.NumericUpDownAngle.TabIndex = 0
        '
        'PanelRescaleUV
        '
        Me.PanelRescaleUV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelRescaleUV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelRescaleUV.Controls.Add(Me.CheckBoxKeepProportions)
        Me.PanelRescaleUV.Controls.Add(Me.Label9)
        Me.PanelRescaleUV.Controls.Add(Me.Label10)
        Me.PanelRescaleUV.Controls.Add(Me.NumericUpDownRescaleU)
        Me.PanelRescaleUV.Controls.Add(Me.Label11)
        Me.PanelRescaleUV.Controls.Add(Me.NumericUpDownRescaleV)
        Me.PanelRescaleUV.Location = New System.Drawing.Point(512, 62)
        Me.PanelRescaleUV.Name = "PanelRescaleUV"
        Me.PanelRescaleUV.Size = New System.Drawing.Size(111, 94)
        Me.PanelRescaleUV.TabIndex = 27
        Me.PanelRescaleUV.Visible = False
        '
        'CheckBoxKeepProportions
        '
        Me.CheckBoxKeepProportions.AutoSize = True
        Me.CheckBoxKeepProportions.Location = New System.Drawing.Point(3, 71)
        Me.CheckBoxKeepProportions.Name = "CheckBoxKeepProportions"
        Me.CheckBoxKeepProportions.Size = New System.Drawing.Size(106, 17)
        Me.CheckBoxKeepProportions.TabIndex = 18
        Me.CheckBoxKeepProportions.Text = "Keep proportions"
        Me.CheckBoxKeepProportions.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(3, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "Rescale UV"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 47)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(14, 13)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "V"
        '
        'NumericUpDownRescaleU
        '
        Me.NumericUpDownRescaleU.DecimalPlaces = 2
        Me.NumericUpDownRescaleU.Location = New System.Drawing.Point(26, 19)
        Me.NumericUpDownRescaleU.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NumericUpDownRescaleU.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericUpDownRescaleU.Name = "NumericUpDownRescaleU"
        Me.NumericUpDownRescaleU.Size = New System.Drawing.Size(56, 20)
        Me.NumericUpDownRescaleU.TabIndex = 13
        Me.NumericUpDownRescaleU.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 21)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(15, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "U"
        '
        'NumericUpDownRescaleV
        '
        Me.NumericUpDownRescaleV.DecimalPlaces = 2
        Me.NumericUpDownRescaleV.Location = New System.Drawing.Point(26, 45)
        Me.NumericUpDownRescaleV.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NumericUpDownRescaleV.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericUpDownRescaleV.Name = "NumericUpDownRescaleV"
        Me.NumericUpDownRescaleV.Size = New System.Drawing.Size(56, 20)
        Me.NumericUpDownRescaleV.TabIndex = 14
        Me.NumericUpDownRescaleV.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'SaveMapDialog
        '
        Me.SaveMapDialog.DefaultExt = "png"
        Me.SaveMapDialog.FileName = "*.png"
        Me.SaveMapDialog.Filter = """PNG portable network praphics (*.png)""|*.png"
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.ShowNewFolderButton = False
        '
        'SetBackgroundLodToolStripMenuItem
        '
        Me.SetBackgroundLodToolStripMenuItem.Name = "SetBackgroundLodToolStripMenuItem"
        Me.SetBackgroundLodToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.SetBackgroundLodToolStripMenuItem.Text = "Set background lod"
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 541)
        Me.Controls.Add(Me.PanelRescaleUV)
        Me.Controls.Add(Me.PanelRotateUV)
        Me.Controls.Add(Me.PanelMoveUV)
        Me.Controls.Add(Me.PanelColours)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.PanelPinProperties)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ListBoxLods)
        Me.Controls.Add(Me.ListBoxTextures)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Main"
        Me.ShowIcon = False
        Me.Text = "P3d Unwrap"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPinProperties.ResumeLayout(False)
        Me.PanelPinProperties.PerformLayout()
        CType(Me.NumericUpDownPinV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownPinU, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        CType(Me.NumericUpDownFaceTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownSelectedFaceTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelColours.ResumeLayout(False)
        Me.PanelColours.PerformLayout()
        CType(Me.NumericUpDownTextureTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownBackgroundLodTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMoveUV.ResumeLayout(False)
        Me.PanelMoveUV.PerformLayout()
        CType(Me.NumericUpDownMoveU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownMoveV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRotateUV.ResumeLayout(False)
        Me.PanelRotateUV.PerformLayout()
        CType(Me.NumericUpDownAngle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRescaleUV.ResumeLayout(False)
        Me.PanelRescaleUV.PerformLayout()
        CType(Me.NumericUpDownRescaleU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownRescaleV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
