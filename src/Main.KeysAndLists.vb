' Handles the form's keyboard shortcuts and holds the helper classes they drive: textures loaded
' per model map, a list of polygon vertices with move, mirror, snap, rotate and scale operations
' on their U and V values, and an undo history of model snapshots. Each key press first passes
' through SetCtrlKeys, which folds the modifier state into one CtrlKeys code, and the key then
' picks its action by that code. Numeric-pad vertex moves reload the LOD's map objects, mark the
' model unsaved and record an undo step. HistoryList must get the live model through clear before
' addOperation can snapshot it, and HistoryEvent.apply writes a snapshot back into that same
' model.
Imports System.Math

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Shortcuts are ignored until a model file name is set, so no action can run against an
        ' unloaded model.
        If modelFileName <> "" Then
            If Me.KeyPreview = True Then

                ' CtrlKeys is refreshed before the Select, so every case below sees the modifiers
                ' held with this key.
                SetCtrlKeys(e.Control, e.Alt, e.Shift)

                ' KeyCode, not KeyValue: Mono's KeyValue keeps the modifier bits, so Ctrl+A
                ' would match no case there.
                Select Case e.KeyCode
                    Case Keys.Space
                        'Snap to pin: Ctrl + Space
                        If CtrlKeys = 2 Then CallSnapToPin()
                    Case Keys.F1
                        CallSetSelectMode(0)
                    Case Keys.F2
                        CallSetSelectMode(1)
                    Case Keys.F3
                        CallSetSelectMode(2)
                    Case Keys.A
                        'Select All: Ctrl + A
                        If CtrlKeys = 2 Then
                            CallSelectAll()
                            PictureBox1.Invalidate()
                        End If
                    Case Keys.Z
                        'Undo last action: Ctrl + Z
                        If CtrlKeys = 2 Then
                            CallUndo(False)
                            CallUpdateMoveUV()
                        End If
                    Case Keys.Y
                        'Redo last action: Ctrl + Y
                        If CtrlKeys = 2 Then
                            CallUndo(True)
                            CallUpdateMoveUV()
                        End If

                    Case Keys.O
                        'Open: Ctrl + O
                        If CtrlKeys = 2 Then CallOpenP3d()

                    Case Keys.M
                        'Move: Ctrl + M
                        If CtrlKeys = 2 Then CallMoveUV()

                    Case Keys.R
                        'Rotate: Ctrl + R
                        If CtrlKeys = 2 Then CallRotateUV()

                    Case Keys.E
                        'Scale: Ctrl + E
                        If CtrlKeys = 2 Then CallRescaleUV()

                    ' Only Shift alone (code 3) mirrors; any other modifier state, including none
                    ' or Ctrl, toggles the U lock instead.
                    Case Keys.U
                        'mirror U: Shift + U
                        If CtrlKeys = 3 Then
                            CallMirrorU()
                        Else
                            CallLockU()
                        End If

                    Case Keys.V
                        'mirror V: Shift + V
                        Select Case CtrlKeys
                            Case 3
                                CallMirrorV()
                            Case Else
                                CallLockV()
                        End Select

                    Case Keys.C
                        'Pin: C
                        'Pin properties: Ctrl + C
                        'Use pin: Shift + C
                        Select Case CtrlKeys
                            Case 0
                                CallSetPin()
                            Case 2
                                CallPinProperties()
                            Case 3
                                CallUsePin()
                        End Select

                    Case Keys.S
                        'save: Ctrl + S
                        If CtrlKeys = 2 Then CallSaveP3d()

                    Case Keys.NumPad8
                        'Move Up: Ctrl + NumPad 8
                        If CtrlKeys = 2 Then
                            ' With Ctrl the selection moves one unit in V; without it the view is
                            ' panned by 25 instead. Both branches end with a repaint.
                            SelectedVertice.MoveVertice(0, -1) : selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
                        Else
                            ' Panning shifts the render offset in the opposite direction to the
                            ' vertex move for the same key.
                            Yrender += 25
                        End If
                        PictureBox1.Invalidate()

                    Case Keys.NumPad2
                        'Move down: Ctrl + NumPad 2
                        If CtrlKeys = 2 Then
                            SelectedVertice.MoveVertice(0, 1) : selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
                        Else
                            Yrender -= 25
                        End If
                        PictureBox1.Invalidate()

                    Case Keys.NumPad4
                        'Move left: Ctrl + NumPad 4
                        If CtrlKeys = 2 Then
                            SelectedVertice.MoveVertice(-1, 0) : selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
                        Else
                            Xrender += 25
                        End If
                        PictureBox1.Invalidate()

                    Case Keys.NumPad6
                        'Move right: Ctrl + NumPad 6
                        If CtrlKeys = 2 Then
                            SelectedVertice.MoveVertice(1, 0) : selectedLod.LoadMapObjects() : Saved = False : CallAddUndo()
                        Else
                            Xrender -= 25
                        End If
                        PictureBox1.Invalidate()

                    Case Keys.Add, Keys.Oemplus
                        ' Zoom steps by a factor of 1.25 around the centre of the picture box,
                        ' e.g. a 400 by 300 box zooms about (200, 150).
                        CallZoomIn(1.25, New Point(PictureBox1.Width * 0.5, PictureBox1.Height * 0.5))


                    Case Keys.Subtract, Keys.OemOpenBrackets, Keys.OemMinus
                        CallZoomOut(1.25, New Point(PictureBox1.Width * 0.5, PictureBox1.Height * 0.5))

                    Case Keys.Multiply
                        CallZoomAll()

                End Select

                ' Focus goes back to the picture box after every handled key, whether or not a
                ' case matched.
                PictureBox1.Focus()

            End If
        End If

    End Sub


    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If Me.KeyPreview = True Then
            ' Recomputing on release clears the code once a modifier is let go, so a later key
            ' press with no modifiers does not reuse a stale code.
            SetCtrlKeys(e.Control, e.Alt, e.Shift)
        End If
    End Sub

    ''' <summary>
    ''' Later checks override earlier ones: 0 none, 1 Alt only, 2 Ctrl without Shift (Alt ignored,
    ''' so Ctrl+Alt gives 2), 3 Shift without Ctrl (Alt+Shift gives 3), 4 Ctrl+Shift with or without
    ''' Alt.
    ''' </summary>
    Public Sub SetCtrlKeys(ByVal Control As Boolean, ByVal Alt As Boolean, ByVal Shift As Boolean)

        Dim val As Integer = 0
        If (Alt And Not (Control And Shift)) Then val = 1
        If (Control And Not Shift) Then val = 2
        If (Shift And Not Control) Then val = 3
        If (Control And Shift) Then val = 4
        CtrlKeys = val

    End Sub

    Public Class ModelTextures

        Private TexCount As Integer
        Public TexData() As P3dTexture
        Private TexNames() As String
        Private SelIndex As Integer

        ''' <summary>
        ''' Sizes both arrays to the model's map count, so index i in TexData, TexNames and
        ''' GetBitmaps always refers to model.Maps(i); a count of zero gives empty arrays.
        ''' </summary>
        Sub init(ByVal dir As String, ByRef model As p3d)
            Dim i As Integer = 0

            TexCount = model.MapCount

            ReDim TexData(0 To TexCount - 1)
            ReDim TexNames(0 To TexCount - 1)

            For i = 0 To TexCount - 1
                ' create a texture and load it from the model's map file
                TexData(i) = New P3dTexture()
                ' The stored Filename carries the directory prefix, while TexNames keeps the bare
                ' map file name.
                TexData(i).Filename = dir & model.Maps(i).Filename
                TexData(i).Load(dir, model.Maps(i).Filename, True)
                TexNames(i) = model.Maps(i).Filename
            Next i

        End Sub


        ''' <summary>
        ''' The index is stored without checking; the selected accessors below read the arrays at it
        ''' directly, so it must lie within the map count.
        ''' </summary>
        Sub selectIndex(ByVal index As Integer)
            SelIndex = index
        End Sub
        Function selectedIndex() As Integer
            Return SelIndex
        End Function
        Function selectedTexture() As String
            Return TexNames(SelIndex)
        End Function
        Function selectedPaa() As P3dTexture
            Return TexData(SelIndex)
        End Function

        ''' <summary>
        ''' Returns one bitmap per map in map order, so a selectedIndex value can index the result.
        ''' </summary>
        Function GetBitmaps() As Bitmap()
            Dim i As Integer
            Dim a(0 To TexCount - 1) As Bitmap

            For i = 0 To TexCount - 1
                a(i) = TexData(i).GetBitmap()
            Next i

            Return a
        End Function
    End Class

    Public Class VerticeList
        ''' <summary>
        ''' Nothing stands for an empty list; every method below checks for it and then does nothing
        ''' or returns zeros.
        ''' </summary>
        Private vertice() As p3dPolygonVertex

        Sub ClearList()
            vertice = Nothing
        End Sub

        ''' <summary>
        ''' Grows the array by one slot per call, e.g. a list of 3 becomes 4 and the new vertex goes
        ''' in slot 3.
        ''' </summary>
        Sub addVertex(ByRef vertex As p3dPolygonVertex)

            If vertice Is Nothing Then
                ReDim vertice(0)
            Else
                ReDim Preserve vertice(vertice.Length)
            End If

            vertice(vertice.Length - 1) = vertex

        End Sub

        ''' <summary>
        '''  Returns bounds of current polygon selection
        ''' </summary>
        ''' <returns>A <typeparamref name="RectangleF">RectangleF</typeparamref> structure containing the bounding rectangle of current polygon selection</returns>
        Function SelectionBoundaries() As RectangleF
            Dim r As New RectangleF(0, 0, 0, 0)
            Dim fMinX, fMaxX, fMinY, fMaxY As Single

            ' An empty list returns the zero rectangle.
            If vertice Is Nothing = False Then

                fMinX = vertice(0).U
                fMinY = vertice(0).V
                fMaxX = vertice(0).U
                fMaxY = vertice(0).V

                For Each _pol As p3dPolygonVertex In vertice
                    fMinX = Min(fMinX, _pol.U)
                    fMaxX = Max(fMaxX, _pol.U)
                    fMinY = Min(fMinY, _pol.V)
                    fMaxY = Max(fMaxY, _pol.V)
                Next

                ' Example: vertices at (0.2, 0.5) and (0.6, 0.1) give X 0.2, Y 0.1, width 0.4,
                ' height 0.4.
                r.X = fMinX
                r.Y = fMinY
                r.Width = Abs(fMinX - fMaxX)
                r.Height = Abs(fMinY - fMaxY)

            End If

            Return r

        End Function

        ''' <summary>
        '''  Returns center of current polygon selection
        ''' </summary>
        ''' <returns> Returns center of current polygon selection as a <typeparamref name="PointF">PointF</typeparamref> </returns>
        Function Centre() As PointF
            ' Computes a weighted mean of the listed U and V values, where each vertex weighs 1
            ' divided by the number of its selected neighbours.
            Dim retval As New PointF(0, 0)
            Dim ReScaleSum As Double
            Dim bd As Integer

            If vertice Is Nothing = False Then
                For Each bp As p3dPolygonVertex In vertice
                    bd = 0
                    For Each _bp As p3dPolygonVertex In bp.GetNeighbours
                        If _bp.selected Then
                            bd += 1
                        End If
                    Next

                    ' Example: vertex A with two selected neighbours adds weight 0.5, vertex B
                    ' with one adds weight 1, so the centre is (0.5·A + B) / 1.5.
                    retval.X += bp.U * (1 / bd)
                    retval.Y += bp.V * (1 / bd)
                    ReScaleSum += (1 / bd)

                Next
                retval.X /= ReScaleSum
                retval.Y /= ReScaleSum
            End If

            Return retval

        End Function

        ''' <summary>
        ''' Adds the same offset to U and V of each listed vertex; SnapTo uses this to apply its
        ''' final shift.
        ''' </summary>
        Sub MoveVertice(ByVal Uoffset As Single, ByVal Voffset As Single)

            If vertice Is Nothing = False Then

                For Each bp As p3dPolygonVertex In vertice
                    With bp
                        .U += Uoffset
                        .V += Voffset
                    End With
                Next
            End If

        End Sub

        Sub MirrorU(ByVal Pin As PointF)

            If vertice Is Nothing = False Then

                For Each bp As p3dPolygonVertex In vertice
                    With bp
                        ' Reflects U across the pin: U becomes 2·Pin.X − U, e.g. U 0.3 with pin
                        ' 0.5 becomes 0.7.
                        .U -= 2 * (.U - Pin.X)
                    End With
                Next
            End If

        End Sub

        Sub MirrorV(ByVal Pin As PointF)

            If vertice Is Nothing = False Then

                For Each bp As p3dPolygonVertex In vertice
                    With bp
                        ' Reflects V across the pin line the same way: V becomes 2·Pin.Y − V.
                        .V -= 2 * (.V - Pin.Y)
                    End With
                Next

            End If

        End Sub

        ''' <summary>
        ''' Finds the listed vertex closest to Pt and shifts the whole list so that vertex lands on
        ''' Pt; a locked axis is left unmoved.
        ''' </summary>
        Sub SnapTo(ByVal Pt As PointF, ByVal LockU As Boolean, ByVal lockV As Boolean)
            Dim PinSnap As PointF
            Dim Dist1, Dist2 As Single

            If vertice Is Nothing = False Then
                ' A locked axis starts from Pt itself, so its offset stays zero; an unlocked axis
                ' starts from the first vertex as the initial candidate.
                PinSnap = New PointF(Pt.X, Pt.Y)
                If LockU = False Then PinSnap.X = vertice(0).U
                If lockV = False Then PinSnap.Y = vertice(0).V
                For Each bp As p3dPolygonVertex In vertice
                    ' No locks: full squared distance. LockU: only V distance is compared. lockV
                    ' alone: only U distance. With both locks the LockU branch runs with PinSnap
                    ' equal to Pt, so nothing moves.
                    If (LockU Or lockV) = False Then
                        Dist1 = (Pt.X - PinSnap.X) ^ 2 + (Pt.Y - PinSnap.Y) ^ 2
                        Dist2 = (Pt.X - bp.U) ^ 2 + (Pt.Y - bp.V) ^ 2
                        If Dist1 > Dist2 Then
                            PinSnap.X = bp.U
                            PinSnap.Y = bp.V
                        End If
                    ElseIf LockU Then
                        Dist1 = (Abs(Pt.Y - PinSnap.Y))
                        Dist2 = (Abs(Pt.Y - bp.V))
                        If Dist1 > Dist2 Then
                            PinSnap.Y = bp.V
                        End If
                    Else
                        Dist1 = (Abs(Pt.X - PinSnap.X))
                        Dist2 = (Abs(Pt.X - bp.U))
                        If Dist1 > Dist2 Then
                            PinSnap.X = bp.U
                        End If
                    End If
                Next
                ' Example without locks: Pt (0.5, 0.5), vertices (0.1, 0.1) and (0.45, 0.6); the
                ' second is nearer, so all vertices move by (0.05, −0.1).
                MoveVertice(Pt.X - PinSnap.X, Pt.Y - PinSnap.Y)
            End If

        End Sub

        ''' <summary>
        ''' Rotates each vertex about the pin by angle degrees. V is divided by ratio before
        ''' rotating and multiplied back after, so the turn happens in a space where U and V share
        ''' one scale.
        ''' </summary>
        Sub RotateVertice(ByVal angle As Integer, ByRef pin As PointF, ByVal ratio As Single)
            Dim theta As Single = angle * PI / 180
            Dim X, Y As Single
            If vertice Is Nothing = False Then

                For Each bp As p3dPolygonVertex In vertice
                    With bp
                        .U -= pin.X
                        .V -= pin.Y

                        X = .U
                        Y = .V / ratio

                        ' Example: angle 90, ratio 1 and an offset of (1, 0) from the pin give (0,
                        ' −1).
                        .U = X * Cos(theta) + Y * Sin(theta)
                        .V = (Y * Cos(theta) - X * Sin(theta)) * ratio

                        .U += pin.X
                        .V += pin.Y
                    End With
                Next

            End If
        End Sub

        ''' <summary>
        ''' Scales each vertex about the pin, e.g. U 0.7 with pin 0.5 and ScaleU 2 becomes 0.9; the
        ''' pin itself stays fixed.
        ''' </summary>
        Sub RescaleVertice(ByVal ScaleU As Double, ByVal ScaleV As Double, ByRef pin As PointF)

            If vertice Is Nothing = False Then

                For Each bp As p3dPolygonVertex In vertice
                    With bp
                        .U -= pin.X
                        .V -= pin.Y
                        bp.U *= ScaleU
                        bp.V *= ScaleV
                        .U += pin.X
                        .V += pin.Y
                    End With
                Next

            End If

        End Sub

    End Class


    ''' <summary>
    ''' One undo step: a model snapshot plus optional texture and LOD indexes, where −1 means the
    ''' step leaves that index unchanged.
    ''' </summary>
    Public Class HistoryEvent
        Public IndexTexture As Integer
        Public IndexLod As Integer

        Public History As HistoryList

        Public model As p3d

        Sub New()
            IndexTexture = -1
            IndexLod = -1

        End Sub

        ''' <summary>
        ''' Writes the snapshot into the history's live model and restores only the indexes this
        ''' step recorded.
        ''' </summary>
        Sub apply()

            History.model.Copy(model)

            If IndexTexture <> -1 Then History.IndexTexture = IndexTexture
            If IndexLod <> -1 Then History.IndexLod = IndexLod

        End Sub
    End Class

    ''' <summary>
    ''' Index points at the current state within Events; entries after it are redo steps.
    ''' </summary>
    Public Class HistoryList

        Private index As Integer = -1
        Private Events() As HistoryEvent
        Public IndexTexture As Integer = -1
        Public IndexLod As Integer = -1
        Public Undoing As Boolean = False

        Public model As p3d



        ''' <summary>
        ''' Index must be above 0, so the first recorded snapshot serves as the base state and is
        ''' never undone past.
        ''' </summary>
        Function CanUndo() As Boolean
            If Events Is Nothing Then Return False
            Return index > 0
        End Function

        Function CanRedo() As Boolean
            If Events Is Nothing Then Return False
            Return index < Events.Length - 1
        End Function

        ''' <summary>
        ''' Index moves before apply, so the restored state is that of the event now current.
        ''' </summary>
        Sub Undo()

            If CanUndo() Then
                index -= 1
                Events(index).apply()
            End If
        End Sub

        Sub Redo()
            If CanRedo() Then
                index += 1
                Events(index).apply()
            End If

        End Sub

        ''' <summary>
        ''' At index 50 the list holds 51 entries; each entry shifts down one slot, dropping the
        ''' oldest, and the new snapshot overwrites the last slot.
        ''' </summary>
        Sub addOperation(ByVal TexIndex As Integer, ByVal LodIndex As Integer)
            If index = 50 Then
                Dim i As Integer = 0
                For i = 1 To index
                    Events(i - 1) = Events(i)
                Next
            Else
                index += 1
            End If

            ' Resizing to index + 1 entries discards any redo steps. Example: five events, two
            ' undos leave index 2; adding makes index 3 and drops the old entries 3 and 4.
            ReDim Preserve Events(index)
            Events(index) = New HistoryEvent
            Events(index).History = Me
            Events(index).model = New p3d
            ' Takes a copy of the live model set by clear, so later edits do not change the stored
            ' step.
            Events(index).model.Copy(model)
            Events(index).IndexLod = LodIndex
            Events(index).IndexTexture = TexIndex

        End Sub

        ''' <summary>
        ''' Resets the history to empty and binds it to the model that later snapshots copy from and
        ''' that apply writes back into.
        ''' </summary>
        Sub clear(ByRef model As p3d)
            Events = Nothing
            Undoing = False
            index = -1

            Me.model = model

        End Sub
    End Class

End Class
