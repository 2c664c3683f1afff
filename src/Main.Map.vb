' Runs the UV map editor's canvas: it paints the texture, the faces of the selected map, the pin
' and drag feedback, and turns mouse drags into selection, panning, moving, rotating and rescaling
' of the selected UV vertices. The Paint handler sets W and H, the drawn texture size in pixels at
' the current zoom, and every U,V to pixel conversion here multiplies by them. Xrender and Yrender
' pan the view through a translate transform, so mouse points have them subtracted before use.
' MouseDown sets bMouseMove and the starting point, MouseMove applies each step, and MouseUp
' commits the change and runs any pending rectangle selection.
Imports System.Math
Imports System.Drawing.Drawing2D

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region " Procedures "

    ''' <summary>
    ''' Mode 0 selects vertices, 1 faces and 2 objects. The toolbar buttons and menu items are set
    ''' from the same value so the two stay in step.
    ''' </summary>
    Private Sub CallSetSelectMode(ByVal mode As Integer)
        SelectMode = mode
        ToolStripSelectVertex.Checked = (mode = 0)
        ToolStripSelectFace.Checked = (mode = 1)
        ToolStripSelectObject.Checked = (mode = 2)
        SelectVerticeToolStripMenuItem.Checked = (mode = 0)
        SelectFacesToolStripMenuItem.Checked = (mode = 1)
        SelectObjectsToolStripMenuItem.Checked = (mode = 2)
    End Sub

    ''' <summary>
    ''' Marks every face of the selected map as selected and records one undo step. It does nothing
    ''' while BlockSelection is set, which is the case while a Move, Rotate or Rescale UV panel is
    ''' open.
    ''' </summary>
    Private Sub CallSelectAll()
        If BlockSelection = False Then
            For Each face As p3dPolygon In selectedMap.faces
                face.SetSelect(True)
            Next
            CallAddUndo()
            CallReloadRenderSelection()
        End If
    End Sub

    ''' <summary>
    ''' Applies the rectangle or click that the last left drag made. Srectangle and Spt are in
    ''' unpanned pixels, the same space as U*W and V*H, so they compare directly with the face
    ''' coordinates built below.
    ''' </summary>
    Private Sub CallSelection()
        Dim face As p3dPolygon
        Dim coords() As Point
        Dim selectionTest As Boolean = False
        If BlockSelection = False Then
            ' MouseUp sets Prect just before calling this, and it is cleared at the end, so the
            ' selection is applied once per release.
            If Prect = True Then
                ' For CtrlKeys 0, 1 or 3 the old selection is cleared first and an undo step is
                ' forced. For 2 and 4 it is kept, and 4 deselects instead of selecting, because
                ' SetSelect receives CtrlKeys <> 4.
                If CtrlKeys = 0 Or CtrlKeys = 1 Or CtrlKeys = 3 Then
                    For Each lodFace As p3dMapObject In selectedLod.MyMapObjects
                        lodFace.SetSelect(False)
                    Next
                    selectionTest = True
                End If
                For Each face In selectedMap.faces
                    ReDim coords(face.iVertexCount - 1)
                    For index As Integer = 0 To face.iVertexCount - 1
                        coords(index) = New Point
                        ' Converts UV to pixels. For example, U = 0.5 with W = 512 gives X = 256.
                        coords(index).X = face.Vertice(index).U * W
                        coords(index).Y = face.Vertice(index).V * H
                        ' Vertex and object modes test each vertex against the rectangle. Face
                        ' mode, below, tests whether the face polygon contains the press point
                        ' Spt.
                        If SelectMode = 0 Or SelectMode = 2 Then
                            If Srectangle.Contains(coords(index)) Then
                                selectionTest = True
                                Select Case SelectMode
                                    Case 0
                                        face.Vertice(index).SetSelectNeighbours((CtrlKeys <> 4))
                                    Case 2
                                        face.MyMapObject.SetSelect((CtrlKeys <> 4))
                                End Select
                            End If
                        End If
                    Next
                    If SelectMode = 1 Then
                        If Shapes2d.PolyContainsPoint(coords, Spt) Then
                            selectionTest = True
                            face.SetSelect((CtrlKeys <> 4))
                        End If
                    End If
                Next
                ' An undo step and a redraw happen only if something was hit or the old selection
                ' was cleared.
                If selectionTest = True Then
                    CallAddUndo()
                    CallReloadRenderSelection()
                End If
                Prect = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the selected vertices about the pin. LoadMapObjects then rebuilds the LOD's map
    ''' objects from the changed vertices before the repaint and before the undo step is recorded.
    ''' </summary>
    Private Sub CallMirrorU()
        SelectedVertice.MirrorU(CallGetPin)
        selectedLod.LoadMapObjects()
        PictureBox1.Invalidate()
        Saved = False
        CallAddUndo()
    End Sub

    Private Sub CallMirrorV()
        SelectedVertice.MirrorV(CallGetPin)
        selectedLod.LoadMapObjects()
        PictureBox1.Invalidate()
        Saved = False
        CallAddUndo()
    End Sub

    ''' <summary>
    ''' Toggles the Move UV panel. Any other open panel is first closed by calling its own toggle,
    ''' so opening this one leaves the others shut. Selection stays blocked while the panel is open.
    ''' </summary>
    Private Sub CallMoveUV()
        If ColoursVisible Then CallColours()
        If PinPropertiesVisible Then CallPinProperties()
        If RotateUVVisible Then CallRotateUV()
        If RescaleUVVisible Then CallRescaleUV()
        MoveUVVisible = Not MoveUVVisible
        CallShowMoveUV(MoveUVVisible)
        MoveUVToolStripMenuItem.Checked = MoveUVVisible
        ToolStripMoveUV.Checked = MoveUVVisible
        BlockSelection = MoveUVVisible
    End Sub

    Private Sub CallRotateUV()
        If ColoursVisible Then CallColours()
        If PinPropertiesVisible Then CallPinProperties()
        If MoveUVVisible Then CallMoveUV()
        If RescaleUVVisible Then CallRescaleUV()
        RotateUVVisible = Not RotateUVVisible
        CallShowRotateUV(RotateUVVisible)
        RotateUVToolStripMenuItem.Checked = RotateUVVisible
        ToolStripRotateUV.Checked = RotateUVVisible
        BlockSelection = RotateUVVisible
    End Sub

    Private Sub CallRotateRight()
        ' Angle counts clockwise, as in the Rotate UV panel and the rotate drag, so a right turn
        ' adds 90.
        Angle = Angle + 90
        If Angle < 0 Then Angle = 360 + Angle
        ' Keeps Angle within 0 to 359, e.g. 270 + 90 becomes 0.
        If Angle >= 360 Then Angle = Angle - 360
        ' The vertices turn by -90 while Angle gains 90, and the left turn uses the opposite
        ' signs. The width-to-height ratio of the drawn texture is passed along with the pin.
        SelectedVertice.RotateVertice(-90, CallGetPin, (W / H))
        LabelStatus.Text = "Angle: " & Angle & " °"
        bSelectionRotated = True
        CallUpdateRotateUV()
        ' The turn is done, so the Rotate UV panel may turn the selection again.
        bSelectionRotated = False
        selectedLod.LoadMapObjects()
        bDoNotShowRotate = True
        PictureBox1.Invalidate()
        Saved = False
        CallAddUndo()
    End Sub

    Private Sub CallRotateLeft()
        ' Wraps into 0 to 359. Starting from 0, a left turn gives -90, which becomes 270.
        Angle = Angle - 90
        If Angle < 0 Then Angle = 360 + Angle
        If Angle >= 360 Then Angle = Angle - 360
        SelectedVertice.RotateVertice(90, CallGetPin, (W / H))
        LabelStatus.Text = "Angle: " & Angle & " °"
        bSelectionRotated = True
        CallUpdateRotateUV()
        bSelectionRotated = False
        selectedLod.LoadMapObjects()
        bDoNotShowRotate = True
        PictureBox1.Invalidate()
        Saved = False
        CallAddUndo()
    End Sub

    Private Sub CallRescaleUV()
        If ColoursVisible Then CallColours()
        If PinPropertiesVisible Then CallPinProperties()
        If MoveUVVisible Then CallMoveUV()
        If RotateUVVisible Then CallRotateUV()
        RescaleUVVisible = Not RescaleUVVisible
        CallShowRescaleUV(RescaleUVVisible)
        RescaleUVToolStripMenuItem.Checked = RescaleUVVisible
        ToolStripRescaleUV.Checked = RescaleUVVisible
        BlockSelection = RescaleUVVisible
    End Sub

    ''' <summary>
    ''' Puts the offsets shown in the Move, Rotate and Rescale panels back to no change: zero shift,
    ''' zero angle and scale 1.
    ''' </summary>
    Private Sub CallResetOffsets()
        MoveU = 0
        MoveV = 0
        Angle = 0
        ScaleU = 1
        ScaleV = 1
    End Sub

#End Region

#Region " Dessin "

    ''' <summary>
    ''' Draws one line at each multiple of W across and H down. The graphics are already translated
    ''' by Xrender and Yrender, so the loops start left of and above the visible edge to cover the
    ''' whole picture box.
    ''' </summary>
    Private Sub drawbackgroundGrid()
        Dim var As Integer
        'Dessine verticalement
        For var = CInt(-1 * Round(1 + Xrender / W)) To CInt((PictureBox1.Width - Xrender) / W + 1)
            render.DrawLine(Pens.Black, var * W, -1 * Yrender, var * W, PictureBox1.Height - Yrender)
        Next
        'Dessine horizontalement
        For var = CInt(-1 * Round(1 + Yrender / H)) To CInt((PictureBox1.Height - Yrender) / H + 1)
            render.DrawLine(Pens.Black, -1 * Xrender, var * H, PictureBox1.Width - Xrender, var * H)
        Next
    End Sub

    ''' <summary>
    ''' Outlines the faces of the LOD at bgLodIndex for the same texture as a reference. It is
    ''' skipped when that LOD is the one selected in the list, because DrawSelectedLod already draws
    ''' it.
    ''' </summary>
    Private Sub DrawBackGroundLod()
        Dim face As p3dPolygon, temp() As Point
        Dim lodmap As P3dLodMap
        If ListBoxLods.SelectedIndex <> bgLodIndex Then
            lodmap = model.Maps(maps.selectedIndex).lods(bgLodIndex).GetLodMap(maps.selectedTexture)
            For Each face In lodmap.faces
                ' One slot more than there are vertices, so the first point can be repeated at the
                ' end to close the outline.
                ReDim temp(face.iVertexCount)
                For index As Integer = 0 To face.iVertexCount - 1
                    temp(index) = New Point
                    temp(index).X = face.Vertice(index).U * W
                    temp(index).Y = face.Vertice(index).V * H
                Next
                temp(temp.Length - 1) = temp(0)
                render.DrawPolygon(FFacePen, temp)
            Next
        End If
    End Sub

    Private Sub AddArc(ByRef coords As Point(), ByRef i As Integer, ByRef path As GraphicsPath)
        ' Calculate the angular bounds of the pie wedge.
        Dim rect As New Rectangle(coords(i).X - 30, coords(i).Y - 30, 60, 60)
        Dim before As Point = New Point
        Dim after As Point = New Point
        If i = 0 Then
            before = coords(coords.Length - 1)
            after = coords(i + 1)
        ElseIf i = coords.Length - 1 Then
            before = coords(i - 1)
            after = coords(0)
        Else
            before = coords(i - 1)
            after = coords(i + 1)
        End If
        before.X = before.X - coords(i).X
        after.X = after.X - coords(i).X
        before.Y = before.Y - coords(i).Y
        after.Y = after.Y - coords(i).Y
        Dim startAngle As Single = Shapes2d.GetAngleFromHoriz(before)
        Dim endAngle As Single = Shapes2d.GetAngleFromHoriz(after)
        If startAngle > endAngle Then
            endAngle = -1 * (startAngle - endAngle - 360)
        Else
            endAngle = -1 * (startAngle - endAngle)
        End If
        path.AddPie(rect, startAngle, endAngle)
        path.CloseFigure()
    End Sub

    ''' <summary>
    ''' Draws the selected map's faces and vertex markers, and rebuilds SelectedVertice from the
    ''' vertices' selected flags. Mirror, rotate, move and rescale all act on that list, so it
    ''' reflects the state at the last paint. Shapes are collected into four paths, so each style is
    ''' filled or stroked once.
    ''' </summary>
    Private Sub DrawSelectedLod()
        Dim face As p3dPolygon, coords() As Point
        Dim FaceRect As New GraphicsPath
        Dim FaceSelect As New GraphicsPath
        Dim VertRect As New GraphicsPath
        Dim VertSelect As New GraphicsPath
        ' The list is emptied first so vertices deselected since the last paint drop out.
        SelectedVertice.ClearList()
        For Each face In selectedMap.faces 'Init vertex coords and list selected faces / vertices
            ReDim coords(face.iVertexCount - 1)
            For index As Integer = 0 To face.iVertexCount - 1
                coords(index) = New Point
                coords(index).X = face.Vertice(index).U * W
                coords(index).Y = face.Vertice(index).V * H
            Next
            For index As Integer = 0 To face.iVertexCount - 1
                ' Vertices whose MapSelected is true get the SFacePen marker. Others that are only
                ' selected get SFacePen2. Both kinds go into SelectedVertice.
                If face.Vertice(index).MapSelected() = True Then
                    VertSelect.AddRectangle(New Rectangle(coords(index).X - 3, coords(index).Y - 3, 6, 6))
                ElseIf face.Vertice(index).selected = True Then
                    VertRect.AddRectangle(New Rectangle(coords(index).X - 3, coords(index).Y - 3, 6, 6))
                End If
                If face.Vertice(index).selected = True Then SelectedVertice.addVertex(face.Vertice(index))
            Next
            ' Grows the array by one and repeats the first point so the polygon is closed.
            ReDim Preserve coords(face.iVertexCount)
            coords(face.iVertexCount) = coords(0)
            If face.selected = True Then
                FaceSelect.AddPolygon(coords)
            Else
                FaceRect.AddPolygon(coords)
            End If
        Next
        ' Unselected faces are drawn first, so selected ones appear on top.
        render.FillPath(FaceBrush, FaceRect) : render.DrawPath(FacePen, FaceRect)
        render.FillPath(SFaceBrush, FaceSelect) : render.DrawPath(SFacePen, FaceSelect)
        render.DrawPath(SFacePen2, VertRect) : render.DrawPath(SFacePen, VertSelect)
        FaceRect.Dispose() : FaceSelect.Dispose() : VertRect.Dispose() : VertSelect.Dispose()
    End Sub

    ''' <summary>
    ''' While a left drag is in progress in vertex or object mode, it shows the rubber band and
    ''' marks each vertex it currently contains with a black square. Face mode selects by the press
    ''' point, so no rectangle is drawn then.
    ''' </summary>
    Private Sub DrawSelectionRectangle()
        Dim face As p3dPolygon, coords() As Point
        If Srect And (SelectMode <> 1) Then
            For Each face In selectedMap.faces
                ReDim coords(face.iVertexCount)
                For index As Integer = 0 To face.iVertexCount - 1
                    coords(index) = New Point
                    coords(index).X = face.Vertice(index).U * W
                    coords(index).Y = face.Vertice(index).V * H
                    If Srectangle.Contains(coords(index)) Then
                        render.FillRectangle(Brushes.Black, coords(index).X - 3, coords(index).Y - 3, 6, 6)
                        render.DrawRectangle(SFacePen, coords(index).X - 3, coords(index).Y - 3, 6, 6)
                    End If
                Next
            Next
            render.FillRectangle(SFaceBrush, Srectangle)
            render.DrawRectangle(SFacePen, Srectangle)
        End If
    End Sub

    Private Sub DrawPin()
        ' The pin is a small cross in a circle at its place on the map.
        Dim x As Single = Pin.X * W, y As Single = Pin.Y * H
        render.DrawEllipse(PinPen, x - 5, y - 5, 10, 10)
        render.DrawLine(PinPen, x - 8, y, x + 8, y)
        render.DrawLine(PinPen, x, y - 8, x, y + 8)
    End Sub

    ''' <summary>
    ''' Draws a wedge of radius 100 pixels from 0 degrees, sweeping Angle degrees, around the pin
    ''' when UsePin is set and otherwise around the selection's centre. It draws only while
    ''' bSelectionRotated is set.
    ''' </summary>
    Private Sub DrawRotate()
        Dim rotCentre As New Drawing.Point
        If bSelectionRotated Then
            ' The first paint of a drag after a 90 degree turn skips the wedge and clears the flag.
            If bDoNotShowRotate Then
                bDoNotShowRotate = False
            Else
                If UsePin Then
                    rotCentre.X = Pin.X * W
                    rotCentre.Y = Pin.Y * H
                Else
                    rotCentre.X = SelectedVertice.Centre.X * W
                    rotCentre.Y = SelectedVertice.Centre.Y * H
                End If
                Dim mouse As New Point(mouseX - Xrender, mouseY - Yrender)
                Dim radius As Integer = 100
                render.DrawPie(SFacePen2, rotCentre.X - radius, rotCentre.Y - radius, radius * 2, radius * 2, 0, Angle)
            End If
        End If
    End Sub

#End Region

#Region " Actions Souris "

    ''' <summary>
    ''' KeyPreview is on only while the pointer is over the picture box. Every mouse handler below
    ''' checks it, so drags and the wheel act only inside the map view.
    ''' </summary>
    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        KeyPreview = True
    End Sub

    Private Sub PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseLeave
        KeyPreview = False
    End Sub

    ''' <summary>
    ''' Paint sets render to this event's Graphics and sets W and H, which the draw routines and the
    ''' mouse handlers use. The draw order sets the layering: grid, texture, grey overlay,
    ''' background LOD, selected LOD, pin, rubber band, then the rotation wedge. Any exception ends
    ''' the paint silently.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Try
            If PictureBox1.Enabled Then
                Dim image As Bitmap, Zoomfx As Single, Zoomfy As Single
                render = e.Graphics
                render.Clear(Color.Gray)
                render.TranslateTransform(Xrender, Yrender)
                image = maps.selectedPaa.GetBitmap()
                ' ScaleRender = -1 asks for fit-to-view. For an 800x600 box and a 512x512 texture,
                ' the factors are 1.5625 and 1.171875, so 1.171875 is used and W = H = 600.
                If ScaleRender = -1 Then
                    Zoomfx = PictureBox1.Width / image.Width
                    Zoomfy = PictureBox1.Height / image.Height
                    ScaleRender = Min(Zoomfx, Zoomfy)
                End If
                W = image.Width * ScaleRender : H = image.Height * ScaleRender
                drawbackgroundGrid()
                render.DrawImage(image, 0, 0, W, H)
                ' The overlay's alpha is 255 minus TextureTransparency. A value of 255 leaves the
                ' texture untouched, and 0 covers it with solid grey.
                Using overlay As New SolidBrush(Color.FromArgb(255 - TextureTransparency, Color.Gray))
                    render.FillRectangle(overlay, 0, 0, W, H)
                End Using
                DrawBackGroundLod()
                DrawSelectedLod()
                DrawPin()
                DrawSelectionRectangle()
                DrawRotate()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each wheel notch zooms by a factor of 1.25 about the pointer position, in or out by the sign
    ''' of Delta.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        If KeyPreview Then
            If e.Delta > 0 Then
                CallZoomIn(1.25, New Point(e.X, e.Y))
            Else
                CallZoomOut(1.25, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the picture box focus when the pointer rests on it while this form is active. Windows
    ''' Forms sends wheel events to the focused control.
    ''' </summary>
    Private Sub PictureBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseHover
        If KeyPreview And Not PictureBox1.Focused And (ActiveForm Is Me) Then PictureBox1.Focus()
    End Sub

    ''' <summary>
    ''' Records the press point, then picks the drag kind. A left press starts a rubber band. A
    ''' right press chooses by CtrlKeys: 0 moves the selection, 1 pans, 2 rotates and 4 rescales.
    ''' Other CtrlKeys values start no drag.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        If KeyPreview Then
            mouseX = e.X : mouseY = e.Y
            ' In pin placement mode the left click places the pin there, in UV, and ends the mode.
            If SetPin And e.Button = Windows.Forms.MouseButtons.Left Then
                ' Screen to UV: e.X = 356, Xrender = 100 and W = 512 give Pin.X = 0.5.
                Pin.X = (e.X - Xrender) / W : Pin.Y = (e.Y - Yrender) / H
                SetPin = False
                CallUpdatePinProperties()
                PictureBox1.Invalidate()
                Exit Sub
            End If
            Select Case e.Button
                Case Windows.Forms.MouseButtons.Left
                    bMouseMove = 1
                    Srect = True
                    Spt.X = e.X - Xrender : Spt.Y = e.Y - Yrender
                    Srectangle.X = e.X - Xrender : Srectangle.Y = e.Y - Yrender
                    Srectangle.Width = 1 : Srectangle.Height = 1
                Case Windows.Forms.MouseButtons.Right
                    Select Case CtrlKeys
                        Case 0
                            bMouseMove = 2
                            Me.Cursor = Cursors.NoMove2D
                            TotalMoveX = 0 : TotalMoveY = 0
                        Case 1
                            bMouseMove = 2
                            Me.Cursor = Cursors.NoMove2D
                        Case 2
                            bMouseMove = 2
                            Me.Cursor = Cursors.Hand
                            ' The rotate drag keeps its press point in unpanned pixels and
                            ' restarts Angle at 0, so the angle shown is measured from this click.
                            ptClick.X = mouseX - Xrender
                            ptClick.Y = mouseY - Yrender
                            Angle = 0
                        Case 4
                            bMouseMove = 2
                            Me.Cursor = Cursors.SizeAll
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Each event acts on the step since the previous event, because mouseX and mouseY are reset to
    ''' the current point at the end of every right-button drag step. The totals shown in the status
    ''' bar are accumulated separately.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If KeyPreview Then
            Select Case bMouseMove
                Case 1
                    ' Normalises the rectangle so it also grows correctly when dragged up or left
                    ' from the press point.
                    Srectangle.X = Min(Spt.X, e.X - Xrender)
                    Srectangle.Y = Min(Spt.Y, e.Y - Yrender)
                    Srectangle.Width = Abs(e.X - Xrender - Spt.X)
                    Srectangle.Height = Abs(e.Y - Yrender - Spt.Y)
                Case 2
                    Select Case CtrlKeys
                        Case 0
                            Dim mp1 As Single = 0, mp2 As Single = 0
                            ' Converts the pixel step to UV. A 10-pixel step with W = 500 moves by
                            ' 0.02. A locked axis contributes 0.
                            If LockU = False Then mp1 = (e.X - mouseX) / W
                            If LockV = False Then mp2 = (e.Y - mouseY) / H
                            ' While the pin properties panel is open, the drag moves the pin
                            ' instead of the vertices.
                            If PinPropertiesVisible Then
                                CallMovePin(mp1, mp2)
                            Else
                                SelectedVertice.MoveVertice(mp1, mp2)
                                CallRender()
                                bSelectionMoved = True
                                MoveU = mp1
                                MoveV = mp2
                                CallUpdateMoveUV()
                            End If
                            TotalMoveX += mp1
                            TotalMoveY += mp2
                            LabelStatus.Text = "Offsets: U " & TotalMoveX & "  V" & TotalMoveY
                        Case 1
                            ' Panning changes only the translate offsets. Nothing in the map is
                            ' edited.
                            Xrender += e.X - mouseX
                            Yrender += e.Y - mouseY
                        Case 2
                            ' All three points are taken relative to the pin in pixels. Angle is
                            ' the total turn since the click. The vertices turn by the small
                            ' difference between the previous and the current pointer angle, so
                            ' the turns of all steps add up to the full drag.
                            Dim PinUV As New Point(CallGetPin.X * W, CallGetPin.Y * H)
                            Dim ptBase = New Point(ptClick.X - PinUV.X, ptClick.Y - PinUV.Y)
                            Dim ptMove = New Point(e.X - Xrender - PinUV.X, e.Y - Yrender - PinUV.Y)
                            Dim ptBegin = New Point(mouseX - Xrender - PinUV.X, mouseY - Yrender - PinUV.Y)
                            Dim angBase As Integer = Shapes2d.GetAngleFromHoriz(ptBase)
                            AngleStart = angBase
                            Dim angMove As Integer = Shapes2d.GetAngleFromHoriz(ptMove)
                            ' Example: a base angle of 30 and a current angle of 10 give -20,
                            ' which is stored as 340.
                            Angle = angMove - angBase : If Angle < 0 Then Angle = 360 + Angle
                            Dim angBegin As Integer = Shapes2d.GetAngleFromHoriz(ptBegin)
                            SelectedVertice.RotateVertice(angBegin - angMove, CallGetPin, (W / H))
                            CallRender()
                            LabelStatus.Text = "Angle: " & Angle & " °"
                            bSelectionRotated = True
                            CallUpdateRotateUV()
                        Case 4
                            Dim PinUV As New Point(CallGetPin.X * W, CallGetPin.Y * H)
                            Dim mouseMove As New Point(e.X - Xrender, e.Y - Yrender)
                            Dim mouseBegin As New Point(mouseX - Xrender, mouseY - Yrender)
                            ' With proportions kept, the step ratio is the pointer's distance from
                            ' the pin now divided by its distance at the previous event, rounded
                            ' to two places and never below 0.01. Going from 40 to 44 pixels gives
                            ' 1.1 on both axes.
                            Dim atLeast As Single = 0.01
                            Dim distBegin As Double, distMove As Double, ratio1 As Double, ratio2 As Double
                            If bKeepProportions Then
                                distBegin = Shapes2d.GetPtDistance(PinUV, mouseBegin)
                                ' A start point exactly on the pin would divide by zero, so a
                                ' distance of 1 is used instead.
                                If distBegin = 0 Then distBegin = 1
                                ratio1 = Round(Math.Max(atLeast, Shapes2d.GetPtDistance(PinUV, mouseMove) / distBegin), 2)
                                If ratio1 < atLeast Then ratio1 = 1
                                SelectedVertice.RescaleVertice(ratio1, ratio1, CallGetPin)
                                ScaleU *= ratio1
                                ScaleV *= ratio1
                            Else
                                ' Without proportions, each axis uses its own distance from the
                                ' pin along that axis. A zero distance is replaced by 1 to avoid
                                ' dividing by zero.
                                distBegin = Math.Abs(mouseBegin.X - PinUV.X) : distMove = Math.Abs(mouseBegin.Y - PinUV.Y)
                                If distBegin = 0 Then distBegin = 1
                                If distMove = 0 Then distMove = 1
                                ratio1 = Round(Math.Abs(mouseMove.X - PinUV.X) / distBegin, 2)
                                ratio2 = Round(Math.Abs(mouseMove.Y - PinUV.Y) / distMove, 2)
                                ' A ratio below 0.01 or a locked axis leaves that axis unscaled
                                ' for this step.
                                If ratio1 < atLeast Or LockU Then ratio1 = 1
                                If ratio2 < atLeast Or LockV Then ratio2 = 1
                                SelectedVertice.RescaleVertice(ratio1, ratio2, CallGetPin)
                                CallRender()
                                ' ScaleU and ScaleV accumulate the product of the step ratios, so
                                ' the status bar shows the total scale since the panel offsets
                                ' were last reset.
                                ScaleU *= ratio1
                                ScaleV *= ratio2
                            End If
                            LabelStatus.Text = "Scale: U " & Round(ScaleU * 100, 0) & " %  V " & Round(ScaleV * 100, 0) & " %"
                            bSelectionRescaled = True
                            CallUpdateRescaleUV()
                    End Select
                    mouseX = e.X : mouseY = e.Y
            End Select
            PictureBox1.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Ends any drag. Each edit kind that happened is committed once: the map objects are rebuilt,
    ''' the document is marked unsaved, one undo step is recorded, and the flag is cleared. A
    ''' pending rubber band is then handed to CallSelection.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        If KeyPreview Then
            bMouseMove = 0
            If bSelectionMoved Then selectedLod.LoadMapObjects() : Saved = False : CallAddUndo() : bSelectionMoved = False
            If bSelectionRotated Then selectedLod.LoadMapObjects() : Saved = False : CallAddUndo() : bSelectionRotated = False
            If bSelectionRescaled Then selectedLod.LoadMapObjects() : Saved = False : CallAddUndo() : bSelectionRescaled = False
            Me.Cursor = Cursors.Arrow
            ' In a one-line If, both statements after Then depend on Srect, so CallSelection runs
            ' only after a left drag.
            If Srect Then Prect = True : CallSelection()
            Srect = False
        End If
        LabelStatus.Text = ""
    End Sub

#End Region

End Class
