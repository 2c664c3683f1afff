<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents NumericUpDownMoveV As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownAngle As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownRescaleU As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownRescaleV As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxKeepProportions As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripRotateLeft As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripRotateRight As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveMapDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownTextureTransparency As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripPreview As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetTextureDirectoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents SetBackgroundLodToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private model As p3d
    Private modelFileName As String
    Private selectedLod As P3dLod
    Private selectedMap As P3dLodMap
    Private bgLodIndex As Integer 'index of the p3d lod that is drawn in the background. Only one lod is selectable at a time
    Private Dir As String 'directory of model
    Private Saved As Boolean
    Private maps As New ModelTextures 'simple list of textures in the model
    Private SelectedVertice As New VerticeList 'indexes of selected vertices/faces/objects
    Private History As New HistoryList 'contains user's selections and transforms
    Private ColoursVisible As Boolean
    Private PinPropertiesVisible As Boolean
    Private MoveUVVisible As Boolean
    Private MoveU As Single 'amount to move and amount already moved
    Private MoveV As Single
    Private RotateUVVisible As Boolean
    Private Angle As Integer 'amount to rotate, and already rotated. Angle can be negative to rotate anticlockwise
    Private RescaleUVVisible As Boolean
    Private ScaleU As Double 'amount to rescale, and already rescaled. scale is a multiplier. 1 = 100% = no change
    Private ScaleV As Double
    Private bKeepProportions As Boolean 'keep proportions and adjust both scaleU and ScaleV
    Private bShowPreview As Boolean 'show texture preview radar
    Private BlockSelection As Boolean 'stop updating selection when set here should be temporary
    ''' <summary>
    ''' True until Form1_Load has restored the window, so the Resize events raised while the form
    ''' is built and restored do not overwrite the stored settings.
    ''' </summary>
    Private startup As Boolean = True 'True = the window is not restored yet
    Private SelectMode As Integer '0=vertice, 1=face, 2=object. if double-click, select all connected
    Private Pin As PointF 'first click sets a pin that the next click marks the end and transforms occur relative to that point
    Private UsePin As Boolean
    Private SetPin As Boolean
    Private LockU As Boolean
    Private LockV As Boolean
    'render vars
    Public ScaleRender As Single 'zoom amount
    Public Xrender As Integer 'Center of the picture in the fplevel (panel), To zoom is necessary to center with this, to left click's points not move when zooming
    Public Yrender As Integer 'Center ot the picture in the fpLevel(panel), the same that with Xrender
    Public render As Graphics 'calculate the centers of our fpLevel (panel)
    Public Spt As Point
    Public Srect As Boolean 'determine if the rectangle selection is on or off
    Private Srectangle As Rectangle
    Public Prect As Boolean
    Private Prectangle As Rectangle
    Public W As Integer 'the length of the dotted rectangle
    Public H As Integer 'the height of the dotted rectangle
    ''' <summary>
    ''' Brushes and pens hold GDI+ resources and are not part of components, so the Dispose above
    ''' does not release them.
    ''' </summary>
    Public FaceBrush As New SolidBrush(Color.Black)
    Public FacePen As New Pen(Color.Black)
    Public SFaceBrush As New SolidBrush(Color.Black)
    Public SFacePen As New Pen(Color.Black)
    Public SFacePen2 As New Pen(Color.Black)
    Public FFacePen As New Pen(Color.Black)
    Public PinPen As New Pen(Color.Black)
    Public TextureTransparency As Integer
    Private bDoNotShowRotate As Boolean 'Previous operation was a Rotate 90, so keep it vertical
    Private AngleStart As Integer
    Private mouseX, mouseY As Integer
    ''' <summary>
    ''' Declared Integer rather than Boolean despite the b prefix, because it holds three states.
    ''' </summary>
    Private bMouseMove As Integer '0=entering, 1=up, 2=down
    Private bSelectionMoved As Boolean 'Did user move the vertices?
    Private bSelectionRotated As Boolean 'Did user rotate the vertices?
    Private bSelectionRescaled As Boolean 'Did user rescale the vertices?
    Private ptClick As Point
    Private TotalMoveX, TotalMoveY As Single
    Private CtrlKeys As Integer
End Class
