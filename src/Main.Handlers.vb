' Connects the main form's toolbar buttons and menu items to shared Call routines, so each command
' behaves the same from either control. Several toolbar and menu pairs pass the same argument:
' select mode 0, 1 or 2, and False or True to CallUndo. The colour handlers keep the drawing pens
' and brushes, the colour panel's buttons and spin boxes, and My.Settings in step, then repaint
' PictureBox1. Transparency appears to the user as a 0 to 100 percentage and is stored as a 0 to
' 255 alpha; the code converts between them by multiplying or dividing by 2.55. The pin handlers
' place the pin panel over the top right of PictureBox1 and load the pin coordinates into its spin
' boxes, with step sizes taken from W and H.
Imports Microsoft.DirectX.Direct3D

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region " Handles "

#Region " Toolbar "

    ''' <summary>
    ''' Each toolbar handler only forwards to a Call routine that a menu handler also uses, so a
    ''' change to a command belongs in the Call routine, not in one handler.
    ''' </summary>
    Private Sub ToolStripFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripFileOpen.Click
        Call CallOpenP3d()
    End Sub
    Private Sub ToolStripFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripFileSave.Click
        Call CallSaveP3d()
    End Sub
    Private Sub ToolStripUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripUndo.Click
        ' Undo and redo share CallUndo; the Boolean selects redo when True, and the menu handlers
        ' pass the same values.
        Call CallUndo(False)
    End Sub
    Private Sub ToolStripRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripRedo.Click
        Call CallUndo(True)
    End Sub
    Private Sub ToolStripUsePin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripUsePin.Click
        Call CallUsePin()
    End Sub
    Private Sub ToolStripLockU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLockU.Click
        Call CallLockU()
    End Sub
    Private Sub ToolStripLockV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLockV.Click
        Call CallLockV()
    End Sub
    Private Sub ToolStripSelectVertex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSelectVertex.Click
        ' The numbers 0, 1 and 2 pick vertex, face and object selection here and in the matching
        ' menu handlers, so any change to the numbering must be made in both places.
        Call CallSetSelectMode(0)
    End Sub
    Private Sub ToolStripSelectFace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSelectFace.Click
        Call CallSetSelectMode(1)
    End Sub
    Private Sub ToolStripSelectObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSelectObject.Click
        Call CallSetSelectMode(2)
    End Sub
    Private Sub ToolStripMirrorU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMirrorU.Click
        Call CallMirrorU()
    End Sub
    Private Sub ToolStripMirrorV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMirrorV.Click
        Call CallMirrorV()
    End Sub
    Private Sub ToolStripSnapToPin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSnapToPin.Click
        Call CallSnapToPin()
    End Sub
    Private Sub ToolStripPinProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripPinProperties.Click
        Call CallPinProperties()
    End Sub
    Private Sub ToolStripColours_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripColours.Click
        Call CallColours()
    End Sub
    Private Sub ToolStripMoveUV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMoveUV.Click
        Call CallMoveUV()
    End Sub
    Private Sub ToolStripRotateUV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripRotateUV.Click
        Call CallRotateUV()
    End Sub
    Private Sub ToolStripRescaleUV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripRescaleUV.Click
        Call CallRescaleUV()
    End Sub
    Private Sub ToolStripRotateLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripRotateLeft.Click
        Call CallRotateLeft()
    End Sub
    Private Sub ToolStripRotateRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripRotateRight.Click
        Call CallRotateRight()
    End Sub
    Private Sub ToolStripPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripPreview.Click
        Call CallShowPreview()
    End Sub

#End Region

#Region " Menu "

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Call CallOpenP3d()
    End Sub
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        Call CallSaveP3d()
    End Sub
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        Call CallSaveP3dAs()
    End Sub
    Private Sub ExportMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMapToolStripMenuItem.Click
        ' The same export routine serves both menu items; True comes from the whole-map item and
        ' False from the selection item.
        Call CallExportMap(True)
    End Sub
    Private Sub ExportSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportSelectionToolStripMenuItem.Click
        Call CallExportMap(False)
    End Sub
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Closing goes through the normal form close, so any closing handlers of the form still
        ' run.
        Me.Close()
    End Sub
    Private Sub SelectVerticeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectVerticeToolStripMenuItem.Click
        Call CallSetSelectMode(0)
    End Sub
    Private Sub SelectFacesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectFacesToolStripMenuItem.Click
        Call CallSetSelectMode(1)
    End Sub
    Private Sub SelectObjectsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectObjectsToolStripMenuItem.Click
        Call CallSetSelectMode(2)
    End Sub
    Private Sub ZoomInToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomInToolStripMenuItem.Click
        ' Zooms by a factor of 1.25 about the centre of PictureBox1. For an 800 by 600 box the
        ' point is (400, 300); for an odd width such as 801, 400.5 is rounded by CInt to the even
        ' value 400.
        Call CallZoomIn(1.25F, New System.Drawing.Point(CInt(PictureBox1.Width * 0.5), CInt(PictureBox1.Height * 0.5)))
    End Sub
    Private Sub ZoomOutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomOutToolStripMenuItem.Click
        ' Uses the same factor and centre point as zoom in, so zooming in and then out at the
        ' centre restores the view's scale.
        Call CallZoomOut(1.25F, New System.Drawing.Point(CInt(PictureBox1.Width * 0.5), CInt(PictureBox1.Height * 0.5)))
    End Sub
    Private Sub ZoomAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomAllToolStripMenuItem.Click
        Call CallZoomAll()
    End Sub
    Private Sub UndoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoToolStripMenuItem.Click
        Call CallUndo(False)
    End Sub
    Private Sub RedoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RedoToolStripMenuItem.Click
        Call CallUndo(True)
    End Sub
    Private Sub MirrorUToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MirrorUToolStripMenuItem.Click
        Call CallMirrorU()
    End Sub
    Private Sub MirrorVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MirrorVToolStripMenuItem.Click
        Call CallMirrorV()
    End Sub
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' Opens the about box modally; input to the main form waits until the box is closed.
        DialogAbout.ShowDialog()
    End Sub
    Private Sub SetPinToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetPinToolStripMenuItem.Click
        Call CallSetPin()
    End Sub
    Private Sub UsePinToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsePinToolStripMenuItem.Click
        Call CallUsePin()
    End Sub
    Private Sub LockUToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockUToolStripMenuItem.Click
        Call CallLockU()
    End Sub
    Private Sub LockVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockVToolStripMenuItem.Click
        Call CallLockV()
    End Sub
    Private Sub SnapToPinToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SnapToPinToolStripMenuItem.Click
        Call CallSnapToPin()
    End Sub
    Private Sub PinPropertiesToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PinPropertiesToolStripMenuItem.Click
        Call CallPinProperties()
    End Sub
    Private Sub ColorsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColoursToolStripMenuItem.Click
        Call CallColours()
    End Sub
    Private Sub MoveUVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveUVToolStripMenuItem.Click
        Call CallMoveUV()
    End Sub
    Private Sub RotateUVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotateUVToolStripMenuItem.Click
        Call CallRotateUV()
    End Sub
    Private Sub RescaleUVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RescaleUVToolStripMenuItem.Click
        Call CallRescaleUV()
    End Sub
    Private Sub PreviewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewToolStripMenuItem.Click
        Call CallShowPreview()
    End Sub
    Private Sub SetTextureDirectoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetTextureDirectoryToolStripMenuItem.Click
        Call CallSetRootDir()
    End Sub
    Private Sub SetBackgroundLodToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetBackgroundLodToolStripMenuItem.Click
        ' SelectedIndex is -1 when no item in ListBoxLods is selected, and that value is passed on
        ' unchanged.
        Call CallSetBgLod(ListBoxLods.SelectedIndex)
    End Sub

#End Region

#Region " Colours "

    ''' <summary>
    ''' Loads the current pen, brush and transparency values into the colour panel only when it is
    ''' shown. Alphas become percentages by dividing by 2.55 and rounding; for example alpha 128
    ''' gives 50.196, shown as 50. Setting a spin box to a new value raises its ValueChanged handler
    ''' below, which writes the rounded percentage back as 50 times 2.55, so the stored alpha can
    ''' shift slightly.
    ''' </summary>
    Private Sub CallShowColours(ByVal show As Boolean)
        PanelColours.Visible = show
        If show Then
            ButtonVerticeColor.BackColor = FacePen.Color
            ButtonSelectedVerticeColor.BackColor = SFacePen.Color
            ButtonPartialSelectedVerticeColor.BackColor = SFacePen2.Color
            ButtonBackgroundVerticeColor.BackColor = FFacePen.Color
            NumericUpDownBackgroundLodTransparency.Value = CInt(Math.Round(FFacePen.Color.A / 2.55, 0))
            ButtonPinColor.BackColor = PinPen.Color
            PanelFaceColor.BackColor = FaceBrush.Color
            NumericUpDownFaceTransparency.Value = CInt(Math.Round(FaceBrush.Color.A / 2.55, 0))
            PanelSelectedFaceColor.BackColor = SFaceBrush.Color
            NumericUpDownSelectedFaceTransparency.Value = CInt(Math.Round(SFaceBrush.Color.A / 2.55, 0))
            ' TextureTransparency is kept on the same 0 to 255 scale as an alpha, so it uses the
            ' same conversion as the colours above it.
            NumericUpDownTextureTransparency.Value = CInt(Math.Round(TextureTransparency / 2.55, 0))
        End If
    End Sub
    ''' <summary>
    ''' Shared by the colour buttons: the dialog opens on the clicked button's current colour, and
    ''' if the user cancels, neither the pen nor the button changes. BackColor is read and set
    ''' late-bound through the Object sender. Callers that recompute further colours pass False and
    ''' repaint on their own.
    ''' </summary>
    Private Sub ButtonColorClick(ByRef sender As Object, ByRef Pn As Pen, ByVal invalidate As Boolean)
        ColorDialog1.Color = sender.BackColor
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The whole pen colour, alpha included, is replaced by the dialog's colour; the
            ' background handler below therefore saves and restores the alpha itself.
            Pn.Color = ColorDialog1.Color
            sender.BackColor = ColorDialog1.Color
            If invalidate Then PictureBox1.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' The face brush takes the pen's new red, green and blue but keeps its own alpha, so the face
    ''' transparency survives a colour change. This also runs after a cancelled dialog, when it
    ''' rebuilds the same colour.
    ''' </summary>
    Private Sub ButtonVerticeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonVerticeColor.Click
        Call ButtonColorClick(sender, FacePen, False)
        Dim Col As New Color
        Col = Color.FromArgb(FaceBrush.Color.A, FacePen.Color.R, FacePen.Color.G, FacePen.Color.B)
        FaceBrush.Color = Col
        My.Settings.FaceColor = Col
        PanelFaceColor.BackColor = Col
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Works like the face colour handler, but for the selected-face pen and brush and their
    ''' setting.
    ''' </summary>
    Private Sub ButtonSelectedVerticeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectedVerticeColor.Click
        Call ButtonColorClick(sender, SFacePen, False)
        Dim Col As New Color
        Col = Color.FromArgb(SFaceBrush.Color.A, SFacePen.Color.R, SFacePen.Color.G, SFacePen.Color.B)
        SFaceBrush.Color = Col
        My.Settings.SelectedColor = Col
        PanelSelectedFaceColor.BackColor = Col
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Only a pen is involved here, so ButtonColorClick repaints by itself and the setting is saved
    ''' afterwards.
    ''' </summary>
    Private Sub ButtonPartialSelectedVerticeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPartialSelectedVerticeColor.Click
        Call ButtonColorClick(sender, SFacePen2, True)
        My.Settings.HalfSelectedColor = SFacePen2.Color
    End Sub
    Private Sub ButtonBackgroundVerticeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBackgroundVerticeColor.Click
        ' The alpha is captured before the dialog, which overwrites it, and is put back onto the
        ' pen afterwards.
        Dim A As Integer = FFacePen.Color.A
        Call ButtonColorClick(sender, FFacePen, True)
        ' The setting is written before the old alpha is restored, so it stores the dialog's
        ' colour. The transparency is stored separately in BgLodTransparency.
        My.Settings.BgLodColor = FFacePen.Color
        Dim Col As New Color
        Col = Color.FromArgb(A, FFacePen.Color)
        FFacePen.Color = Col
        PanelBackgroundLodColour.BackColor = Col
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Converts the percentage to an alpha: 0 gives 0, 50 gives 127.5, and 100 gives 255. The
    ''' product is converted to an integer where an alpha is needed. The brush takes FacePen's
    ''' colour with this alpha, while the pen keeps its own alpha.
    ''' </summary>
    Private Sub NumericUpDownFaceTransparency_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownFaceTransparency.ValueChanged
        Dim Col As New Color
        Col = Color.FromArgb(sender.value * 2.55, FacePen.Color)
        FaceBrush.Color = Col
        PanelFaceColor.BackColor = Col
        My.Settings.FaceTransparency = sender.value * 2.55
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Same conversion as the face handler, applied to the selected-face brush with SFacePen's
    ''' colour.
    ''' </summary>
    Private Sub NumericUpDownSelectedFaceTransparency_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownSelectedFaceTransparency.ValueChanged
        Dim Col As New Color
        Col = Color.FromArgb(sender.value * 2.55, SFacePen.Color)
        SFaceBrush.Color = Col
        PanelSelectedFaceColor.BackColor = Col
        My.Settings.SelectedTransparency = sender.value * 2.55
        PictureBox1.Invalidate()
    End Sub
    ''' <summary>
    ''' Unlike the face handlers, this changes the alpha of the pen itself, because the background
    ''' LOD is drawn with FFacePen and has no brush in this file.
    ''' </summary>
    Private Sub NumericUpDownBackgroundLodTransparency_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownBackgroundLodTransparency.ValueChanged
        Dim Col As New Color
        Col = Color.FromArgb(sender.value * 2.55, FFacePen.Color)
        FFacePen.Color = Col
        PanelBackgroundLodColour.BackColor = Col
        My.Settings.BgLodTransparency = sender.value * 2.55
        PictureBox1.Invalidate()
    End Sub
    Private Sub ButtonPinColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPinColor.Click
        ' The pin pen has no matching brush, so ButtonColorClick repaints and only the setting
        ' remains to be saved.
        Call ButtonColorClick(sender, PinPen, True)
        My.Settings.PinColor = PinPen.Color
    End Sub
    Private Sub NumericUpDownTextureTransparency_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownTextureTransparency.ValueChanged
        ' The field and the setting get the same 0 to 255 value; the repaint makes the new texture
        ' transparency visible.
        TextureTransparency = sender.value * 2.55
        My.Settings.TextureTransparency = sender.value * 2.55
        PictureBox1.Invalidate()
    End Sub

#End Region

#Region " Pin "

    ''' <summary>
    ''' One spin step equals 1/W for U and 1/H for V; for example, W = 256 gives a step of
    ''' 0.00390625. Division with / is floating point, so a W or H of zero gives infinity, and the
    ''' Decimal constructor then throws.
    ''' </summary>
    Private Sub CallUpdatePinNumericIncrement()
        NumericUpDownPinU.Increment = New Decimal(1 / W)
        NumericUpDownPinV.Increment = New Decimal(1 / H)
    End Sub
    ''' <summary>
    ''' The panel's right edge is lined up with PictureBox1's right edge and its top with
    ''' PictureBox1's top. With PictureBox1 at X = 10, width 600, and a panel 150 wide, the panel
    ''' goes to X = 460. The panel is positioned and made visible before its values are loaded.
    ''' </summary>
    Private Sub CallShowPinProperties(ByVal show As Boolean)
        PanelPinProperties.Visible = show
        If show Then
            Dim Loc As New Point
            Loc.X = PictureBox1.Location.X + PictureBox1.Size.Width - PanelPinProperties.Size.Width
            Loc.Y = PictureBox1.Location.Y
            PanelPinProperties.Location = Loc
            Call CallUpdatePinProperties()
        End If
    End Sub
    ''' <summary>
    ''' Does nothing unless PinPropertiesVisible is true. The step sizes are refreshed first so that
    ''' they match the current W and H before the values are set.
    ''' </summary>
    Private Sub CallUpdatePinProperties()
        If PinPropertiesVisible Then
            CallUpdatePinNumericIncrement()
            ' The Value setter of NumericUpDown throws if the pin coordinate is outside the spin
            ' box's Minimum to Maximum range, so those limits must cover every pin position.
            NumericUpDownPinU.Value = Pin.X
            NumericUpDownPinV.Value = Pin.Y
        End If
    End Sub

#End Region

#End Region

End Class
