' Handles the editor's UV commands on the main form. Panels of numeric boxes move, rotate and
' rescale the selected vertices, and each accepted change is applied to SelectedVertice,
' re-rendered in the preview, marked unsaved and recorded with CallAddUndo. Toolbar buttons and
' menu items are kept in step with shared flags such as LockU, LockV, UsePin and the panel
' visibility flags. Opening a file replaces the model, fills the texture list and clears History.
' Selecting a texture then fills the lod list, whose selection sets the selectedLod and
' selectedMap that every edit works on. Zoom and undo change the view and selection state, then
' invalidate PictureBox1 so the map repaints.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Windows.Forms
Imports System.IO
Imports System.Math

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Events"

    Private Sub NumericUpDownPinU_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownPinU.ValueChanged

        ' Typing a pin coordinate only repaints the map; the pin takes effect later, when a
        ' rotate, rescale or snap reads it through CallGetPin.
        Pin.X = NumericUpDownPinU.Value

        PictureBox1.Invalidate()

    End Sub


    Private Sub NumericUpDownPinV_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownPinV.ValueChanged

        Pin.Y = NumericUpDownPinV.Value

        PictureBox1.Invalidate()

    End Sub


    Private Sub CallUpdateMoveUVNumericIncrement()

        ' One arrow click moves by 1/W in U and 1/H in V, so with W = 256 a step is 0.00390625;
        ' the zoom commands call this again after changing the view.
        NumericUpDownMoveU.Increment = 1 / W
        NumericUpDownMoveV.Increment = 1 / H

    End Sub


    Private Sub CallShowMoveUV(ByVal show As Boolean)

        'Offset de texture

        PanelMoveUV.Visible = show

        ' Both the controls and the MoveU/MoveV totals return to zero, so the next panel edit is
        ' measured from where the vertices are now.
        NumericUpDownMoveU.Value = 0
        NumericUpDownMoveV.Value = 0

        MoveU = 0
        MoveV = 0

    End Sub


    Private Sub CallUpdateMoveUV()

        'update des Numeric pendant les deplacement fait a la souris

        If MoveUVVisible Then
            ' Mirrors a mouse drag into the controls; the ValueChanged handlers that this raises
            ' skip the vertex move while bSelectionMoved is set, so the drag is not applied twice.
            NumericUpDownMoveU.Value += MoveU
            NumericUpDownMoveV.Value += MoveV
        End If

    End Sub


    Private Sub NumericUpDownMoveU_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownMoveU.ValueChanged

        ' MoveU holds the U offset already applied, so only the difference is moved: going from
        ' 0.10 to 0.15 moves the selection by 0.05, and MoveU then becomes 0.15.
        If (Not bSelectionMoved) And MoveUVVisible Then
            SelectedVertice.MoveVertice(NumericUpDownMoveU.Value - MoveU, 0)
            CallRender()
            MoveU = NumericUpDownMoveU.Value
            PictureBox1.Invalidate()
            ' A change made in the panel is an edit like a drag: unsaved, and one undo step.
            selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
        End If

    End Sub


    Private Sub NumericUpDownMoveV_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownMoveV.ValueChanged

        If (Not bSelectionMoved) And MoveUVVisible Then
            ' Same scheme as the U handler, with MoveV holding the V offset already applied.
            SelectedVertice.MoveVertice(0, NumericUpDownMoveV.Value - MoveV)
            CallRender()
            MoveV = NumericUpDownMoveV.Value
            PictureBox1.Invalidate()
            selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
        End If

    End Sub


    Private Sub CallShowRotateUV(ByVal show As Boolean)

        PanelRotateUV.Visible = show

        ' Only showing the panel resets the angle; hiding it leaves Angle as it was.
        If show Then
            Angle = 0
            NumericUpDownAngle.Value = 0
        End If

    End Sub


    Private Sub CallUpdateRotateUV()

        ' Reflects the mouse rotation in the control; the handler skips the rotation while
        ' bSelectionRotated is set.
        If RotateUVVisible Then NumericUpDownAngle.Value = Angle

    End Sub


    Private Sub NumericUpDownAngle_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownAngle.ValueChanged

        If (Not bSelectionRotated) And RotateUVVisible Then

            'Turn with pin et pas slmt avec centre de gravite
            If NumericUpDownAngle.Value = -1 Then NumericUpDownAngle.Value = 359
            ' Setting the value inside its own handler raises this handler again with the wrapped
            ' value, so stepping down from 0 lands on 359 and stepping up from 359 lands on 0.
            If NumericUpDownAngle.Value = 360 Then NumericUpDownAngle.Value = 0
            ' The turn passed is the old Angle minus the new value: going from 10 to 15 passes -5,
            ' and wrapping from 0 to 359 passes -359. The pivot comes from CallGetPin, and W / H
            ' is passed alongside it.
            SelectedVertice.RotateVertice(Angle - NumericUpDownAngle.Value, CallGetPin(), W / H)
            CallRender()
            Angle = NumericUpDownAngle.Value
            PictureBox1.Invalidate()
            selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()

        End If

    End Sub


    Private Sub CallShowRescaleUV(ByVal show As Boolean)

        PanelRescaleUV.Visible = show

        If show Then
            ' The controls show percent and ScaleU/ScaleV hold the same factor as a fraction, so
            ' 100 matches 1.
            ScaleU = 1
            ScaleV = 1
            NumericUpDownRescaleU.Value = 100
            NumericUpDownRescaleV.Value = 100
        End If

    End Sub


    Private Sub CallUpdateRescaleUV()

        If RescaleUVVisible Then
            ' Converts the mouse-driven fraction to percent, so 1.25 shows as 125; the handlers
            ' skip the rescale while bSelectionRescaled is set.
            NumericUpDownRescaleU.Value = (ScaleU * 100)
            NumericUpDownRescaleV.Value = (ScaleV * 100)
        End If

    End Sub


    Private Sub CheckBoxKeepProportions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxKeepProportions.CheckedChanged

        ' Read only by the two rescale handlers, which copy one axis's percentage into the other
        ' while it is set.
        bKeepProportions = CheckBoxKeepProportions.Checked

    End Sub


    Private Sub NumericUpDownRescaleU_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownRescaleU.ValueChanged

        'event executed only if the mouse didn't raise the event already
        If (Not bSelectionRescaled) And RescaleUVVisible Then
            ' RescaleVertice gets the ratio of the new factor to the one already applied. From 100
            ' to 150 with ScaleU 1 it passes 1.5; from 150 to 200 it passes 2 / 1.5 ≈ 1.333. V
            ' gets 1 and so keeps its size.
            SelectedVertice.RescaleVertice((NumericUpDownRescaleU.Value / 100) / ScaleU, 1, CallGetPin)
            CallRender()
            ' Once ScaleU is updated, copying the value to the V box raises the V handler, which
            ' rescales V. Its copy back to U equals U's current value, so NumericUpDown raises no
            ' further event.
            ScaleU = NumericUpDownRescaleU.Value / 100

            'on autorise de garder le ratio largeur/hauteur
            If bKeepProportions Then NumericUpDownRescaleV.Value = NumericUpDownRescaleU.Value

            PictureBox1.Invalidate()
            selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
        End If

    End Sub


    Private Sub NumericUpDownRescaleV_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownRescaleV.ValueChanged

        'event executed only if the mouse didn't raise the event already
        If (Not bSelectionRescaled) And RescaleUVVisible Then
            ' Mirror of the U handler: only V is scaled, by the new factor over ScaleV, about the
            ' same pivot.
            SelectedVertice.RescaleVertice(1, (NumericUpDownRescaleV.Value / 100) / ScaleV, CallGetPin)
            CallRender()
            ScaleV = NumericUpDownRescaleV.Value / 100

            'on autorise de garder le ratio largeur/hauteur
            If bKeepProportions Then NumericUpDownRescaleU.Value = NumericUpDownRescaleV.Value

            PictureBox1.Invalidate()
            selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
        End If

    End Sub


    Public Sub CallReloadRender(ByVal reset As Boolean)


        Try

            ' When the preview is hidden nothing is sent to it; CallRefreshPreview catches it up
            ' when it is shown again.
            If bShowPreview Then

                ' The current model, lod, texture root and texture data are handed over on every
                ' call, so the preview always works on the objects the editor holds now.
                Preview.model = model
                Preview.SelectedLod = selectedLod
                Preview.Dir = Dir
                Preview.Textures = maps.TexData

                ' True is used when the whole model may have changed (open, new texture root),
                ' False when only the lod or the mapping changed; both paths end with
                ' ReloadSelection.
                If reset Then
                    'modelChanged
                    Preview.ResetRender()
                Else
                    Preview.ReloadModel()
                End If

                Preview.ReloadSelection()

            End If

        Catch ex As Exception
            ' Preview failures are reported in a message box and not passed on, so an edit or file
            ' open carries on regardless.
            MsgBox("Error Main.CallReloadRender: " + ex.Message, vbCritical + vbOKOnly, "Error...")
        End Try

    End Sub


    ''' <summary>
    ''' Lighter form of CallReloadRender: the same handover, but only the selection is reloaded.
    ''' </summary>
    Public Sub CallReloadRenderSelection()

        Try
            'interroge les bool globals pour savoir si render est lockee/visible
            If bShowPreview Then
                Preview.model = model
                Preview.SelectedLod = selectedLod
                Preview.Dir = Dir
                Preview.Textures = maps.TexData

                Preview.ReloadSelection()
            End If

        Catch ex As Exception
            MsgBox("Error CallReloadRenderSelection: " + ex.Message, vbCritical + vbOKOnly, "Error...")
        End Try


    End Sub


    Public Sub CallShowPreview()

        ' The toolbar button and the menu item are both updated so they never show different
        ' states.
        bShowPreview = Not bShowPreview
        ToolStripPreview.Checked = bShowPreview
        PreviewToolStripMenuItem.Checked = bShowPreview

        If bShowPreview Then
            CallRefreshPreview()
            Preview.CallShow()
        Else
            Preview.CallHide()
        End If

    End Sub


    Public Sub CallLockRender(ByVal locked As Boolean)

        ' CallOpenP3d sets this while it swaps the model, and clears it on every way out.
        Preview.LockRender = locked

    End Sub


    Private Sub CallRefreshPreview()

        ' The model, lod or selection may have changed while the preview was hidden.
        CallReloadRender(True)
        Preview.InitRender()

    End Sub


    Private Sub CallRender()
        ' Called after each accepted edit and by CallAddUndo, so the preview follows the UV
        ' changes.
        Preview.CallRender(True)
    End Sub

#End Region


#Region "Form"

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Closing is cancelled only when the user picks Cancel in the save prompt; in every other
        ' case the preview settings are stored first.
        Dim result As Boolean = CallCloseP3d()

        If result Then
            Preview.CallSaveMySettings()
        End If
        e.Cancel = Not result

    End Sub


    Private Sub Main_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' startup stays True until Form1_Load has restored the window, so that restoring does not
        ' overwrite the stored state.
        If Not startup Then
            My.Settings.ApplicationMaximized = (Me.WindowState = FormWindowState.Maximized)
        End If

    End Sub


    Private Sub Main_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        If Not startup Then

            ' Only bounds taken in the Normal state are stored, so a maximized size never replaces
            ' the restore size.
            If Me.WindowState = FormWindowState.Normal Then
                My.Settings.ApplicationPosition = Me.Location
                My.Settings.ApplicationSize = Me.Size

            End If

        End If

    End Sub

#End Region


#Region "Functions"


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = "P3d Unwrap version 1.1.5"

        'la on charge les settings
        FaceBrush.Color = Color.FromArgb(My.Settings.FaceTransparency, My.Settings.FaceColor)
        ' Outlines use full alpha while the face brushes take the stored transparency, so faces
        ' fill see-through with opaque edges; FFacePen alone takes a stored alpha.
        FacePen.Color = Color.FromArgb(255, My.Settings.FaceColor)

        SFaceBrush.Color = Color.FromArgb(My.Settings.SelectedTransparency, My.Settings.SelectedColor)
        SFacePen.Color = Color.FromArgb(255, My.Settings.SelectedColor)

        SFacePen2.Color = Color.FromArgb(255, My.Settings.HalfSelectedColor)
        PinPen.Color = Color.FromArgb(255, My.Settings.PinColor)

        FFacePen.Color = Color.FromArgb(My.Settings.BgLodTransparency, My.Settings.BgLodColor)

        TextureTransparency = My.Settings.TextureTransparency

        ' Until a file is open, every editing command and the map view stay disabled; CallOpenP3d
        ' enables them.
        Me.CtrlKeys = 0
        Me.CallShowPinProperties(False)
        Me.CallEnabledButtons(False)

        Me.SetPanelLocation(Me.PanelPinProperties)
        Me.SetPanelLocation(Me.PanelColours)
        Me.SetPanelLocation(Me.PanelMoveUV)
        Me.SetPanelLocation(Me.PanelRotateUV)
        Me.SetPanelLocation(Me.PanelRescaleUV)

        Me.LabelStatus.Text = ""

        ' Either the maximized state or the stored position and size is restored, never both.
        If My.Settings.ApplicationMaximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.Location = My.Settings.ApplicationPosition
            Me.Size = My.Settings.ApplicationSize
        End If

        startup = False

        ' With no stored texture root the folder dialog opens at once; cancelling it leaves Dir
        ' unchanged.
        If My.Settings.TextureRootDir = "" Then
            Me.CallSetRootDir()
        Else
            Dir = My.Settings.TextureRootDir
        End If

        Preview.CallLoadMySettings()

    End Sub


    Private Sub ListBoxTextures_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxTextures.SelectedIndexChanged

        ' Clearing raises the lod handler with index -1, which it ignores.
        ListBoxLods.Items.Clear()

        Dim nLod As Integer
        Dim i As Integer = ListBoxTextures.SelectedIndex

        If i <> -1 Then

            For nLod = 0 To model.Maps(i).lods.Length - 1
                ListBoxLods.Items.Add(model.Maps(i).lods(nLod).StrResolution)
            Next

            maps.selectIndex(i)

            ' During undo the lod index comes from History instead of defaulting to the first lod;
            ' either assignment runs the lod handler, which sets selectedLod.
            If Not History.Undoing Then
                ListBoxLods.SelectedIndex = 0
            Else
                ListBoxLods.SelectedIndex = History.IndexLod
            End If


            If i >= 0 Then Preview.SetSelectedTexture(model.Maps(i).Filename)

            ' View state is reset the same way as CallZoomAll, so each texture opens with the same
            ' view.
            bgLodIndex = 0
            ScaleRender = -1
            Xrender = 0
            Yrender = 0
            PictureBox1.Invalidate()

        End If

    End Sub


    Private Sub ListBoxLods_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxLods.SelectedIndexChanged

        'chaque changement d'index est un changement d'etat: sauver
        'sauver ce qu'on etait en train de creer avant de changer de bord de menu.

        Dim i As Integer = ListBoxLods.SelectedIndex
        ' Clearing the list raises this with SelectedIndex -1, as in the texture handler above.
        If i = -1 Then Exit Sub
        ' selectedLod comes from the selected texture's lod array, and selectedMap from that lod
        ' for the selected texture; the edit and export commands work on these two.
        selectedLod = model.Maps(maps.selectedIndex()).lods(i)
        selectedMap = selectedLod.GetLodMap(maps.selectedTexture())

        ' Outside undo, every lod change records a history step; while History.Undoing is set the
        ' replayed selection records nothing.
        If Not History.Undoing Then CallAddUndo()
        PictureBox1.Invalidate()

        CallReloadRender(False)
        'le texturemap peut changer sans le changement du lod, on reload pour le preview

    End Sub


    Private Sub SetPanelLocation(ByRef panel As Object)

        Dim point As New Point

        ' Puts the panel against the top right corner of PictureBox1: a box at X 10 with width 600
        ' and a panel 200 wide gives X 410. panel is Object, so Size and Location are resolved
        ' late.
        point.X = PictureBox1.Location.X + PictureBox1.Size.Width - panel.Size.Width
        point.Y = PictureBox1.Location.Y
        panel.Location = point

    End Sub


    Private Sub CallEnabledButtons(ByVal enabled As Boolean)

        ' Called with False from Form1_Load and with True once CallOpenP3d has loaded a file.
        Me.SaveToolStripMenuItem.Enabled = enabled
        Me.SaveAsToolStripMenuItem.Enabled = enabled

        Me.SetPinToolStripMenuItem.Enabled = enabled
        Me.UsePinToolStripMenuItem.Enabled = enabled
        Me.LockUToolStripMenuItem.Enabled = enabled
        Me.LockVToolStripMenuItem.Enabled = enabled

        Me.SelectVerticeToolStripMenuItem.Enabled = enabled
        Me.SelectFacesToolStripMenuItem.Enabled = enabled
        Me.SelectObjectsToolStripMenuItem.Enabled = enabled

        Me.MirrorUToolStripMenuItem.Enabled = enabled
        Me.MirrorVToolStripMenuItem.Enabled = enabled

        Me.ZoomInToolStripMenuItem.Enabled = enabled
        Me.ZoomOutToolStripMenuItem.Enabled = enabled
        Me.ZoomAllToolStripMenuItem.Enabled = enabled

        Me.ToolStripFileSave.Enabled = enabled
        Me.ToolStripUsePin.Enabled = enabled
        Me.ToolStripLockU.Enabled = enabled
        Me.ToolStripLockV.Enabled = enabled

        Me.ToolStripSelectVertex.Enabled = enabled
        Me.ToolStripSelectFace.Enabled = enabled
        Me.ToolStripSelectObject.Enabled = enabled

        Me.ToolStripMirrorU.Enabled = enabled
        Me.ToolStripMirrorV.Enabled = enabled

        Me.SnapToPinToolStripMenuItem.Enabled = enabled

        Me.ToolStripPinProperties.Enabled = enabled
        Me.PinPropertiesToolStripMenuItem.Enabled = enabled
        Me.PictureBox1.Enabled = enabled
        Me.ToolStripColours.Enabled = enabled
        Me.ColoursToolStripMenuItem.Enabled = enabled
        Me.ToolStripMoveUV.Enabled = enabled
        Me.MoveUVToolStripMenuItem.Enabled = enabled
        Me.ToolStripRotateUV.Enabled = enabled
        Me.RotateUVToolStripMenuItem.Enabled = enabled
        Me.ToolStripRescaleUV.Enabled = enabled
        Me.RescaleUVToolStripMenuItem.Enabled = enabled
        Me.ToolStripRotateRight.Enabled = enabled
        Me.ToolStripRotateLeft.Enabled = enabled
        Me.ToolStripPreview.Enabled = enabled
        Me.PreviewToolStripMenuItem.Enabled = enabled

        Me.ExportMapToolStripMenuItem.Enabled = enabled
        Me.ExportSelectionToolStripMenuItem.Enabled = enabled

    End Sub


    Public Sub CallSetRootDir()

        Dim oldDir As String = Me.Dir

        ' On Cancel, Dir and the stored setting keep their old values.
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            'par defaut les tex sont sous ce repertoire
            Dir = FolderBrowserDialog1.SelectedPath

            'on ajoute \ a la fin du dir si ce n'est pas le cas
            If Not Dir.Chars(Dir.Length - 1) = "\" Then Dir = Dir + "\"

            Debug.Print(Dir)

            ' The trailing backslash is added first, so a chosen folder "tex" is stored as "tex\"
            ' and file names can be appended directly.
            My.Settings.TextureRootDir = Dir

            If Not model Is Nothing Then
                ' With a model open, the maps are rebuilt from the new root and the preview is
                ' reset as if the model had changed.
                maps.init(Dir, model)
                CallReloadRender(True)
                'on change le dir, on refresh la preview
                ' The map is repainted with the reloaded texture.
                PictureBox1.Invalidate()
            End If

        End If

    End Sub


    Public Sub CallSetBgLod(ByVal lodIndex As Integer)

        ' The index is only stored here; the next repaint of PictureBox1 uses it.
        Me.bgLodIndex = lodIndex
        PictureBox1.Invalidate()

    End Sub


    Private Sub CallColours()

        ' Any other panel that is open is first toggled off through its own command, then this
        ' panel's visibility and both of its checks are flipped together.
        If PinPropertiesVisible Then CallPinProperties()
        If MoveUVVisible Then CallMoveUV()
        If RotateUVVisible Then CallRotateUV()
        If RescaleUVVisible Then CallRescaleUV()

        ColoursVisible = (Not ColoursVisible)
        CallShowColours(ColoursVisible)

        ColoursToolStripMenuItem.Checked = ColoursVisible
        ToolStripColours.Checked = ColoursVisible

    End Sub

#End Region


#Region "P3d"

    Private Sub CallOpenP3d()

        Dim nLod As Integer

        Try
            If OpenFileDialogP3d.ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' Declining the save prompt with Cancel ends the open before the file is read.
                If Me.CallCloseP3d Then

                    ' The preview is locked while the model is replaced and is unlocked on every
                    ' exit: refused file, success or exception.
                    Me.CallLockRender(True)

                    ' The file is read into its own object, so a refused file leaves the open
                    ' model as it was.
                    Dim newModel As New p3d()

                    Dim ret As Boolean = newModel.readFromFile(OpenFileDialogP3d.FileName)

                    If Not ret Then
                        MsgBox("Error Main.Open: invalid file", vbCritical + vbOKOnly, "Error...")
                        CallLockRender(False)
                        Exit Sub
                    End If

                    model = newModel

                    modelFileName = OpenFileDialogP3d.FileName

                    ListBoxTextures.Items.Clear()

                    ' nLod here is a texture index; the list order matches model.Maps, which the
                    ' texture handler relies on.
                    For nLod = 0 To model.MapCount - 1
                        ListBoxTextures.Items.Add(model.Maps(nLod).Filename)
                    Next

                    Me.Text = "P3d Toolbox - " + OpenFileDialogP3d.FileName

                    ' Maps, History and the history indices are rebuilt for the new model, and the
                    ' file starts in the saved state.
                    maps.init(Dir, model)

                    History.clear(model)

                    History.IndexLod = 0
                    History.IndexTexture = 0
                    Saved = True

                    CallUpdateInterface()
                    ' This runs the texture handler, which fills the lods and selects the first
                    ' one; the lod handler then sets selectedLod and calls CallAddUndo.
                    ListBoxTextures.SelectedIndex = 0

                    CallEnabledButtons(True)
                    SaveFileDialogP3d.FileName = modelFileName

                    CallLockRender(False)
                    CallReloadRender(True)

                End If

            End If

        Catch ex As Exception
            MsgBox("Error Main.Open: " + ex.Message, vbCritical + vbOKOnly, "Error...")
            ' An open that throws part way, such as a model without textures, unlocks the preview.
            CallLockRender(False)
        End Try

    End Sub


    Private Sub CallSaveP3d()

        ' Writes to the current file name without a dialog; any write error goes to the caller,
        ' because nothing here catches it.
        model.WriteToFile(modelFileName)

        Saved = True
        CallUpdateInterface()

    End Sub


    Private Sub CallSaveP3dAs()

        Try

            If SaveFileDialogP3d.ShowDialog() = Windows.Forms.DialogResult.OK Then

                modelFileName = SaveFileDialogP3d.FileName
                model.WriteToFile(modelFileName)

                Saved = True
                CallUpdateInterface()

            End If

        Catch ex As Exception
            MsgBox("Error Main.SaveAs: " + ex.Message, vbCritical + vbOKOnly, "Error...")
        End Try

    End Sub


    Private Function CallCloseP3d() As Boolean

        ' Stays True when no model is open or the model is already saved, so those cases close
        ' without a prompt.
        Dim result As Boolean = True

        If Not model Is Nothing Then
            If Not Saved Then
                Dim r As MsgBoxResult
                ' Yes saves first, No closes without saving, and only Cancel returns False.
                r = MsgBox("P3d is not saved. Save now ?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Nothing)
                If r = MsgBoxResult.Yes Then

                    CallSaveP3d()

                ElseIf r = MsgBoxResult.Cancel Then
                    result = False
                End If

            End If

        End If

        Return result

    End Function


    Private Sub CallExportMap(ByVal All As Boolean)

        If SaveMapDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The image is the size of the selected texture, so a face's U and V map straight onto
            ' its pixels.
            Dim faceMap As New Bitmap(maps.selectedPaa().GetBitmap.Width, maps.selectedPaa().GetBitmap.Height, Imaging.PixelFormat.Format32bppArgb)
            Dim g As Graphics = Graphics.FromImage(faceMap)
            Dim face As p3dPolygon
            Dim gp As Drawing2D.GraphicsPath

            gp = New Drawing2D.GraphicsPath
            Dim i As Integer
            For Each face In selectedMap.faces
                ' All exports every face of selectedMap; otherwise only the selected faces are
                ' drawn.
                If face.selected Or All Then

                    Dim points(face.iVertexCount - 1) As Point

                    For i = 0 To face.iVertexCount - 1
                        points(i) = New Point
                        ' UVs are scaled to pixels and rounded to whole numbers: U 0.3 on a
                        ' 100-pixel-wide texture gives X 30.
                        points(i).X = face.Vertice(i).U * maps.selectedPaa().GetBitmap.Width
                        points(i).Y = face.Vertice(i).V * maps.selectedPaa().GetBitmap.Height
                    Next

                    ' The array grows by one and repeats the first point, so each outline ends
                    ' where it started.
                    ReDim Preserve points(face.iVertexCount)
                    points(face.iVertexCount) = points(0)

                    gp.AddPolygon(points)
                End If

            Next

            ' The result is white face outlines on a gray background; the texture itself is not
            ' drawn.
            g.Clear(Color.Gray)
            g.DrawPath(Pens.White, gp)

            faceMap.Save(SaveMapDialog.FileName)
            gp.Dispose() : g.Dispose() : faceMap.Dispose()

        End If

    End Sub
#End Region

#Region "Display"

    Private Sub CallZoomIn(ByVal ratio As Single, ByVal center As Point)

        Dim newScale As Single

        newScale = ScaleRender
        ' The scale is capped at 128, so at the cap further zoom-ins leave the view as it is.
        newScale = Min(newScale * ratio, 128)

        ' The point under center stays fixed: new offset = center − (center − offset) × new/old.
        ' With scale 2 → 4, center.X 100 and Xrender 20, X becomes 100 − 80 × 2 = −60.
        Xrender = center.X - (center.X - Xrender) * (newScale / ScaleRender)
        Yrender = center.Y - (center.Y - Yrender) * (newScale / ScaleRender)
        ScaleRender = newScale

        CallUpdatePinNumericIncrement()
        CallUpdateMoveUVNumericIncrement()

        PictureBox1.Invalidate()

    End Sub


    Private Sub CallZoomOut(ByVal ratio As Single, ByVal center As Point)

        Dim newScale As Single

        newScale = ScaleRender
        ' The floor is 1/128, matching the zoom-in cap; the offsets are kept the same way as in
        ' CallZoomIn.
        newScale = Max(newScale / ratio, 1 / 128)

        Xrender = center.X - (center.X - Xrender) * (newScale / ScaleRender)
        Yrender = center.Y - (center.Y - Yrender) * (newScale / ScaleRender)
        ScaleRender = newScale

        CallUpdatePinNumericIncrement()
        CallUpdateMoveUVNumericIncrement()

        PictureBox1.Invalidate()

    End Sub


    Private Sub CallZoomAll()

        ' Same reset the texture handler uses when a texture is selected.
        Xrender = 0
        Yrender = 0
        ScaleRender = -1
        PictureBox1.Invalidate()

        CallUpdatePinNumericIncrement()
        CallUpdateMoveUVNumericIncrement()

    End Sub

#End Region

#Region "Undo/Redo"

    Private Sub CallUndo(ByVal redo As Boolean)

        ' While Undoing is set, the list handlers below restore History's indices instead of
        ' recording new steps; it is cleared only after both lists are set.
        History.Undoing = True

        If redo Then
            History.Redo()
        Else
            History.Undo()
        End If

        ' selectedLod and selectedMap are taken again from model after the history step, so edits
        ' act on what the model now holds.
        selectedLod = model.Maps(maps.selectedIndex()).lods(ListBoxLods.SelectedIndex)
        selectedMap = selectedLod.GetLodMap(maps.selectedTexture())

        ListBoxTextures.SelectedIndex = History.IndexTexture
        ListBoxLods.SelectedIndex = History.IndexLod
        History.Undoing = False

        CallUpdateInterface()
        ' The move, rotate and rescale offsets are reset after the restore, so panel totals never
        ' carry over from before the undo.
        CallResetOffsets()
        PictureBox1.Invalidate()

        CallReloadRender(False)

    End Sub


    Private Sub CallAddUndo()

        ' The texture and lod indices are recorded with each step; CallUndo puts them back into
        ' the two lists.
        History.addOperation(Me.ListBoxTextures.SelectedIndex, Me.ListBoxLods.SelectedIndex)
        CallUpdateInterface()
        CallRender()

    End Sub


    Private Sub CallUpdateInterface()

        ' Undo and redo are enabled on both toolbar and menu from History's own state, so they
        ' stay in step after each operation.
        Me.ToolStripUndo.Enabled = History.CanUndo()
        Me.ToolStripRedo.Enabled = History.CanRedo()
        Me.UndoToolStripMenuItem.Enabled = History.CanUndo()
        Me.RedoToolStripMenuItem.Enabled = History.CanRedo()

        ' The unsaved marker shows whenever Saved is False, which every edit handler sets before
        ' calling CallAddUndo.
        Me.ToolStripStatusSaved.Visible = Not Saved

    End Sub

#End Region

#Region "Pin"

    Private Sub CallSetPin()

        'enter pin placement mode
        SetPin = True

        'repaint should have been done on Panel1 but work only on Form1
        PictureBox1.Invalidate()

    End Sub


    Private Sub CallLockU()

        LockU = Not LockU
        ToolStripLockU.Checked = LockU
        LockUToolStripMenuItem.Checked = LockU

        ' The U and V locks exclude each other: turning one on clears the other, here and in
        ' CallLockV.
        If LockU And LockV Then
            LockV = False
            ToolStripLockV.Checked = False
            LockVToolStripMenuItem.Checked = False
        End If
        PictureBox1.Invalidate()

    End Sub


    Private Sub CallLockV()

        LockV = Not LockV
        ToolStripLockV.Checked = LockV
        LockVToolStripMenuItem.Checked = LockV

        If LockV Then
            LockU = False
            ToolStripLockU.Checked = False
            LockUToolStripMenuItem.Checked = False
        End If

        PictureBox1.Invalidate()

    End Sub


    Private Sub CallUsePin()

        UsePin = Not UsePin

        ToolStripUsePin.Checked = UsePin
        ' Snap-to-pin is offered only while the pin is in use.
        ToolStripSnapToPin.Enabled = UsePin
        SnapToPinToolStripMenuItem.Enabled = UsePin
        UsePinToolStripMenuItem.Checked = UsePin

        PictureBox1.Invalidate()

    End Sub


    Private Sub CallSnapToPin()

        ' Snaps the selection to the pin, passing the axis locks on, then records the change as
        ' one unsaved undo step.
        SelectedVertice.SnapTo(Me.Pin, LockU, LockV)
        selectedLod.LoadMapObjects()

        PictureBox1.Invalidate()
        Saved = False
        CallAddUndo()

        ' The running move totals are cleared after the snap and the move panel is refreshed from
        ' them.
        MoveU = 0
        MoveV = 0
        CallUpdateMoveUV()
        CallRender()

    End Sub


    Private Sub CallMovePin(ByVal Uoffset As Single, ByVal Voffset As Single)

        ' Offsets are added to the current pin, then the pin panel is refreshed through
        ' CallUpdatePinProperties.
        Pin.X += Uoffset
        Pin.Y += Voffset

        CallUpdatePinProperties()

    End Sub


    Private Sub CallPinProperties()

        ' Same exclusive-panel pattern as CallColours: other open panels are toggled off first.
        If ColoursVisible Then CallColours()
        If MoveUVVisible Then CallMoveUV()
        If RotateUVVisible Then CallRotateUV()
        If RescaleUVVisible Then CallRescaleUV()

        PinPropertiesVisible = (Not PinPropertiesVisible)
        CallShowPinProperties(PinPropertiesVisible)

        PinPropertiesToolStripMenuItem.Checked = PinPropertiesVisible
        ToolStripPinProperties.Checked = PinPropertiesVisible

    End Sub


    Private Function CallGetPin() As Object

        Dim pinPoint As New PointF(0, 0)

        ' Rotate and rescale turn about the pin when UsePin is on, otherwise about the selection's
        ' Centre; the result is a PointF returned as Object.
        If UsePin Then
            pinPoint = Pin
        Else
            pinPoint = SelectedVertice.Centre
        End If

        Return pinPoint

    End Function

#End Region

End Class
