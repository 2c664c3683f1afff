Imports System.Reflection
Imports P3dUnwrap

''' <summary>
''' The main window's features, driven through the procedures its menus, keys and mouse handlers call.
''' </summary>
Public Class MainTests
    ''' <summary>
    ''' Instance members, both public and non-public, so Main's private event handlers and controls
    ''' can be reached by name.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Calls a method of the form by name with the given arguments. An unknown name makes GetMethod
    ''' return Nothing and the call fail. Exceptions thrown inside arrive wrapped in
    ''' TargetInvocationException.
    ''' </summary>
    Private Shared Function Run(ByVal f As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return f.GetType().GetMethod(name, Flags).Invoke(f, args)
    End Function

    ''' <summary>A field, or a control (WithEvents property), of the form.</summary>
    Private Shared Function Fld(ByVal f As Object, ByVal name As String) As Object
        ' A plain field is looked up first; a control declared WithEvents is exposed as a
        ' property, so the property is the fallback.
        Dim fi As FieldInfo = f.GetType().GetField(name, Flags)
        If fi IsNot Nothing Then Return fi.GetValue(f)
        Return f.GetType().GetProperty(name, Flags).GetValue(f)
    End Function

    Private Shared Sub Key(ByVal f As Main, ByVal k As Keys)
        ' Each key is a full press: the handler gets the key with its modifiers, then a key-up
        ' that carries no key.
        Run(f, "Form1_KeyDown", f, New KeyEventArgs(k))
        Run(f, "Form1_KeyUp", f, New KeyEventArgs(Keys.None))
    End Sub

    ''' <summary>Button down at the first point, moves through the others, up at the last.</summary>
    Private Shared Sub Drag(ByVal f As Main, ByVal b As MouseButtons, ByVal ParamArray pts() As Point)
        ' With a single point the down and up fall on the same spot, which the form treats as a
        ' click; the moves carry a click count of 0.
        Run(f, "PictureBox1_MouseDown", f, New MouseEventArgs(b, 1, pts(0).X, pts(0).Y, 0))
        For Each p As Point In pts.Skip(1)
            Run(f, "PictureBox1_MouseMove", f, New MouseEventArgs(b, 0, p.X, p.Y, 0))
        Next
        Run(f, "PictureBox1_MouseUp", f, New MouseEventArgs(b, 1, pts.Last().X, pts.Last().Y, 0))
        ' Painting after the up lets the form recompute W, H and the selection before the test
        ' asserts.
        Paint(f)
    End Sub

    ''' <summary>Paints the map, which sets W and H and gathers the selection.</summary>
    Private Shared Sub Paint(ByVal f As Main)
        CType(Fld(f, "PictureBox1"), PictureBox).Refresh()
        ' Refresh invalidates and paints at once; DoEvents then lets any other queued messages
        ' run.
        Application.DoEvents()
    End Sub

    ''' <summary>The map pixel of a UV point.</summary>
    Private Shared Function Px(ByVal f As Main, ByVal u As Single, ByVal v As Single) As Point
        ' For example, with W 400 and Xrender 25, U 0.5 lands at pixel x 225; CInt rounds to whole
        ' pixels, hence the 0.01 tolerance in AssertUV.
        Return New Point(CInt(u * f.W + f.Xrender), CInt(v * f.H + f.Yrender))
    End Function

    ''' <summary>The quad of LOD 1 on data\a.paa (corners 0.1,0.1 0.5,0.1 0.5,0.5 0.1,0.5).</summary>
    Private Shared Function Quad(ByVal f As Main) As p3dPolygonVertex()
        ' The map is read afresh on each call, so it follows whichever map is selected; callers
        ' use corners 0 to 3.
        Return CType(Fld(f, "selectedMap"), P3dLodMap).faces(0).Vertice
    End Function

    ''' <summary>Within 0.01: clicks fall on whole pixels.</summary>
    Private Shared Sub AssertUV(ByVal u As Single, ByVal v As Single, ByVal pv As p3dPolygonVertex)
        Assert.InRange(pv.U, u - 0.01, u + 0.01)
        Assert.InRange(pv.V, v - 0.01, v + 0.01)
    End Sub

    ''' <summary>Whether the pixel at (x, y) or one next to it has the colour.</summary>
    Private Shared Function Near(ByVal bmp As Bitmap, ByVal x As Double, ByVal y As Double, ByVal c As Color) As Boolean
        ' A 3 by 3 block around the point absorbs rounding in the UV-to-pixel conversion; the
        ' point must lie at least one pixel inside the bitmap or GetPixel throws.
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                If bmp.GetPixel(CInt(x) + dx, CInt(y) + dy).ToArgb() = c.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Function Setting(ByVal name As String) As Object
        ' The settings object is found by its type name in Main's assembly. Changes go to the
        ' shared Default instance that the form reads, so each test that sets a value puts the old
        ' one back.
        Dim s As Object = GetType(Main).Assembly.GetType("P3dUnwrap.My.MySettings").GetProperty("Default").GetValue(Nothing)
        Return s.GetType().GetProperty(name).GetValue(s)
    End Function

    Private Shared Sub SetSetting(ByVal name As String, ByVal value As Object)
        Dim s As Object = GetType(Main).Assembly.GetType("P3dUnwrap.My.MySettings").GetProperty("Default").GetValue(Nothing)
        s.GetType().GetProperty(name).SetValue(s, value)
    End Sub

    ''' <summary>A shown main window with TwoLods() opened through File > Open.</summary>
    Private Shared Function OpenTwoLods(Optional ByRef file As String = Nothing) As Main
        ' The written path is handed back through the ByRef argument, for tests that check or
        ' reopen the file.
        file = WriteModel(TempDir(), "m.p3d", TwoLods())
        Dim f As New Main
        Using a As New DialogCatcher("Open")
            f.Show()
            ' The file name is set on the dialog before the open runs; like every call here that
            ' raises a dialog, it runs inside a catcher.
            CType(Fld(f, "OpenFileDialogP3d"), OpenFileDialog).FileName = file
            Run(f, "CallOpenP3d")
        End Using
        f.KeyPreview = True
        Paint(f)
        Return f
    End Function

    Private Shared Sub Close(ByVal f As Main)
        ' Closing an edited model asks whether to save, as the save test shows, so the close runs
        ' inside a catcher given No.
        Using a As New DialogCatcher("No")
            f.Close()
        End Using
        f.Dispose()
    End Sub

    <Fact>
    Public Sub StartOpensTitledWindowKeepsSavedStateAndAsksForTextureFolder()
        Dim oldDir As Object = Setting("TextureRootDir")
        ' An empty texture folder makes the start raise a Browse For Folder dialog; the old value
        ' is put back afterwards.
        SetSetting("TextureRootDir", "")
        SetSetting("ApplicationMaximized", True)
        Dim f As New Main
        Using a As New DialogCatcher()
            f.Show()
            Assert.Contains(a.Texts, Function(t) t.StartsWith("Browse For Folder"))
        End Using
        SetSetting("TextureRootDir", oldDir)
        Assert.Equal("P3d Unwrap version 1.1.5", f.Text)
        Assert.True(CType(Fld(f, "MenuStrip1"), MenuStrip).Visible)
        Assert.True(CType(Fld(f, "ToolStrip1"), ToolStrip).Visible And CType(Fld(f, "ToolStrip2"), ToolStrip).Visible)
        ' The resizes of the start do not overwrite the saved state.
        Assert.True(CBool(Setting("ApplicationMaximized")))
        ' FromArgb(255, c) forces the stored colour opaque, so the pen must carry the setting's
        ' RGB at full alpha.
        Assert.Equal(Color.FromArgb(255, CType(Setting("PinColor"), Color)).ToArgb(), f.PinPen.Color.ToArgb())
        Close(f)
    End Sub

    <Fact>
    Public Sub OpenListsTexturesAndLodsAndRefusesOdolAndUnknownFiles()
        Dim file As String = Nothing
        Dim f As Main = OpenTwoLods(file)
        Assert.Equal(New Object() {"data\a.paa", "data\b.jpg", "<unmapped>"}, CType(Fld(f, "ListBoxTextures"), ListBox).Items.Cast(Of Object)())
        Assert.Equal(2, CType(Fld(f, "ListBoxLods"), ListBox).Items.Count)
        Assert.EndsWith(file, f.Text)
        Dim model As Object = Fld(f, "model")
        Dim dir As String = TempDir()
        IO.File.WriteAllBytes(Path.Combine(dir, "odol.p3d"), New Byte() {79, 68, 79, 76, 7, 0, 0, 0, 1, 0, 0, 0})
        IO.File.WriteAllBytes(Path.Combine(dir, "junk.p3d"), Text.Encoding.ASCII.GetBytes("JUNKJUNKJUNK"))
        ' Both refused files must raise the invalid-file message.
        For Each name As String In {"odol.p3d", "junk.p3d"}
            Using a As New DialogCatcher("Open")
                CType(Fld(f, "OpenFileDialogP3d"), OpenFileDialog).FileName = Path.Combine(dir, name)
                Run(f, "CallOpenP3d")
                Assert.Contains(a.Texts, Function(t) t.Contains("Error Main.Open: invalid file"))
            End Using
            ' The open model stays whole.
            Assert.Same(model, Fld(f, "model"))
            Assert.EndsWith(file, f.Text)
            Assert.Equal(3, CType(Fld(f, "ListBoxTextures"), ListBox).Items.Count)
        Next
        ' A model of points only has no texture to show: the open fails and leaves the preview unlocked.
        Dim points As New TestLod
        points.AddVertex(0, 0, 0)
        Using a As New DialogCatcher("Open")
            CType(Fld(f, "OpenFileDialogP3d"), OpenFileDialog).FileName = WriteModel(dir, "points.p3d", points)
            Run(f, "CallOpenP3d")
            Assert.Contains(a.Texts, Function(t) t.Contains("Error Main.Open"))
        End Using
        ' The Preview form is the project's default instance, reached through My.Forms by
        ' reflection.
        Dim forms As Object = GetType(Main).Assembly.GetType("P3dUnwrap.My.MyProject").GetProperty("Forms", Flags Or BindingFlags.Static).GetValue(Nothing)
        Assert.False(CType(forms.GetType().GetProperty("Preview", Flags).GetValue(forms), Preview).LockRender)
        Close(f)
    End Sub

    <Fact>
    Public Sub ZoomAndPanKeysAndAltDrag()
        Dim f As Main = OpenTwoLods()
        ' Add scales by 1.25, for example from 1 to 1.25; Multiply, after a paint, brings the
        ' scale back.
        Dim scale As Single = f.ScaleRender
        Key(f, Keys.Add)
        Assert.Equal(scale * 1.25, f.ScaleRender, 3)
        Key(f, Keys.Multiply)
        Paint(f)
        Assert.Equal(scale, f.ScaleRender, 3)
        Key(f, Keys.NumPad4)
        ' Numpad 4 pans so that Xrender ends at 25.
        Assert.Equal(25, f.Xrender)
        ' With the second modifier set, a right drag pans by the mouse offset: going from (100,
        ' 100) to (110, 130) adds 10 to Xrender, taking it from 25 to 35, and 30 to Yrender.
        f.SetCtrlKeys(False, True, False)
        Drag(f, MouseButtons.Right, New Point(100, 100), New Point(110, 130))
        Assert.Equal(35, f.Xrender)
        Assert.Equal(30, f.Yrender)
        Close(f)
    End Sub

    <Fact>
    Public Sub SelectsVerticesFacesAndObjectsByDragClickCtrlAndCtrlA()
        Dim f As Main = OpenTwoLods()
        Dim q() As p3dPolygonVertex = Quad(f)
        ' Counts the selected corners among the quad's first four vertices.
        Dim count As Func(Of Integer) = Function() q.Take(4).Count(Function(pv) pv.selected)
        ' Vertices: a drag round the top corners, Ctrl adds the bottom ones, Ctrl+Shift removes the left ones.
        Drag(f, MouseButtons.Left, Px(f, 0.05, 0.05), Px(f, 0.6, 0.2))
        Assert.Equal(2, count())
        f.SetCtrlKeys(True, False, False)
        ' This box holds the bottom corners at V 0.5, so with Ctrl added all four are selected.
        Drag(f, MouseButtons.Left, Px(f, 0.05, 0.4), Px(f, 0.6, 0.6))
        Assert.Equal(4, count())
        f.SetCtrlKeys(True, False, True)
        ' Ctrl+Shift subtracts: the box up to U 0.2 holds the two corners at U 0.1.
        Drag(f, MouseButtons.Left, Px(f, 0.05, 0.05), Px(f, 0.2, 0.6))
        Assert.Equal(2, count())
        ' Faces: a click outside clears, a click inside selects the face.
        f.SetCtrlKeys(False, False, False)
        Key(f, Keys.F2)
        ' A one-point drag is a click, and (0.8, 0.8) lies outside the quad, which spans 0.1 to
        ' 0.5.
        Drag(f, MouseButtons.Left, Px(f, 0.8, 0.8))
        Assert.Equal(0, count())
        Drag(f, MouseButtons.Left, Px(f, 0.3, 0.3))
        Assert.Equal(4, count())
        ' Objects: a drag round one corner takes the whole quad.
        Drag(f, MouseButtons.Left, Px(f, 0.8, 0.8))
        Key(f, Keys.F3)
        ' The box holds only corner (0.1, 0.1), yet object mode selects all four.
        Drag(f, MouseButtons.Left, Px(f, 0.05, 0.05), Px(f, 0.15, 0.15))
        Assert.Equal(4, count())
        Key(f, Keys.F1)
        ' Back in vertex mode, a click outside clears the selection and Ctrl+A selects every
        ' corner.
        Drag(f, MouseButtons.Left, Px(f, 0.8, 0.8))
        Key(f, Keys.Control Or Keys.A)
        Assert.Equal(4, count())
        Close(f)
    End Sub

    <Fact>
    Public Sub MovesByRightDragPanelAndCtrlNumpad()
        Dim f As Main = OpenTwoLods()
        Key(f, Keys.Control Or Keys.A)
        Paint(f)
        ' The Move UV panel: an edit that leaves the model unsaved.
        Key(f, Keys.Control Or Keys.M)
        ' Corner 0 moves from (0.1, 0.1) to (0.2, 0.1) as soon as the value changes.
        CType(Fld(f, "NumericUpDownMoveU"), NumericUpDown).Value = 0.1D
        AssertUV(0.2, 0.1, Quad(f)(0))
        Assert.False(CBool(Fld(f, "Saved")))
        ' The second Ctrl+M closes the panel. The right drag then adds 0.1 to U and 0.05 to V,
        ' taking (0.2, 0.1) to (0.3, 0.15).
        Key(f, Keys.Control Or Keys.M)
        Drag(f, MouseButtons.Right, Px(f, 0.3, 0.3), Px(f, 0.4, 0.35))
        AssertUV(0.3, 0.15, Quad(f)(0))
        ' Ctrl+numpad moves by a whole texture, as an undo step of its own that marks the model unsaved.
        Key(f, Keys.Control Or Keys.S)
        Key(f, Keys.Control Or Keys.NumPad2)
        AssertUV(0.3, 1.15, Quad(f)(0))
        Assert.True(CType(Fld(f, "ToolStripStatusSaved"), ToolStripStatusLabel).Available)
        Key(f, Keys.Control Or Keys.Z)
        AssertUV(0.3, 0.15, Quad(f)(0))
        Key(f, Keys.Control Or Keys.Y)
        AssertUV(0.3, 1.15, Quad(f)(0))
        Close(f)
    End Sub

    <Fact>
    Public Sub RotatesByCtrlRightDragPanelAnd90DegreeTurns()
        Dim f As Main = OpenTwoLods()
        Key(f, Keys.Control Or Keys.A)
        Paint(f)
        ' A quarter turn counter-clockwise on screen, round the centre (0.3, 0.3): (0.5, 0.1) goes to (0.1, 0.1).
        f.SetCtrlKeys(True, False, False)
        Drag(f, MouseButtons.Right, Px(f, 0.5, 0.3), Px(f, 0.3, 0.1))
        AssertUV(0.1, 0.1, Quad(f)(1))
        f.SetCtrlKeys(False, False, False)
        ' Rotate right is a clockwise quarter turn, shown as 90 in the Rotate UV panel; 0 turns it back.
        Key(f, Keys.Control Or Keys.R)
        ' Corner 1, at (0.1, 0.1) after the drag, sits at offset (-0.2, -0.2) from the centre. A
        ' clockwise turn, on a screen whose V grows downward, takes that offset to (0.2, -0.2),
        ' which is the point (0.5, 0.1).
        Run(f, "CallRotateRight")
        Paint(f)
        AssertUV(0.5, 0.1, Quad(f)(1))
        Dim angle As NumericUpDown = CType(Fld(f, "NumericUpDownAngle"), NumericUpDown)
        Assert.Equal(90D, angle.Value)
        ' The angle counts from where the panel opened, so 0 brings the corner back to (0.1, 0.1);
        ' a left turn then takes it to (0.1, 0.5) with the panel showing 270.
        angle.Value = 0
        Paint(f)
        AssertUV(0.1, 0.1, Quad(f)(1))
        Run(f, "CallRotateLeft")
        Paint(f)
        AssertUV(0.1, 0.5, Quad(f)(1))
        Assert.Equal(270D, angle.Value)
        Close(f)
    End Sub

    <Fact>
    Public Sub RescalesByCtrlShiftRightDragAndPanelKeepingProportions()
        Dim f As Main = OpenTwoLods()
        Key(f, Keys.Control Or Keys.A)
        Paint(f)
        ' From 0.2 and 0.1 off the centre (0.3, 0.3) to 0.3 and 0.2: U times 1.5, V times 2.
        f.SetCtrlKeys(True, False, True)
        Drag(f, MouseButtons.Right, Px(f, 0.5, 0.4), Px(f, 0.6, 0.5))
        f.SetCtrlKeys(False, False, False)
        ' Corner 0, at offset (-0.2, -0.2), becomes (-0.3, -0.4), which is the point (0.0, -0.1);
        ' corner 2, at offset (0.2, 0.2), becomes (0.3, 0.4), which is the point (0.6, 0.7).
        AssertUV(0.0, -0.1, Quad(f)(0))
        AssertUV(0.6, 0.7, Quad(f)(2))
        Key(f, Keys.Control Or Keys.E)
        CType(Fld(f, "CheckBoxKeepProportions"), CheckBox).Checked = True
        ' With proportions kept, 50 halves both offsets from the centre (0.3, 0.3): corner 0's
        ' (-0.3, -0.4) becomes (-0.15, -0.2), which is the point (0.15, 0.1).
        CType(Fld(f, "NumericUpDownRescaleU"), NumericUpDown).Value = 50
        Paint(f)
        AssertUV(0.15, 0.1, Quad(f)(0))
        Close(f)
    End Sub

    <Fact>
    Public Sub MirrorsUAndVByShiftKeys()
        Dim f As Main = OpenTwoLods()
        Drag(f, MouseButtons.Left, Px(f, 0.05, 0.05), Px(f, 0.6, 0.2))
        ' The top corners alone: mirrored round their centre (0.3, 0.1).
        Key(f, Keys.Shift Or Keys.U)
        AssertUV(0.5, 0.1, Quad(f)(0))
        Key(f, Keys.Control Or Keys.A)
        Paint(f)
        ' With all four corners selected the V centre is 0.3, so corner 0's V of 0.1 becomes 0.5.
        Key(f, Keys.Shift Or Keys.V)
        AssertUV(0.5, 0.5, Quad(f)(0))
        Close(f)
    End Sub

    <Fact>
    Public Sub PinIsPlacedByCThenClickDrawnUsedSnappedAndLocksMoves()
        Dim f As Main = OpenTwoLods()
        ' C arms pin placement; the next click stores the UV under the cursor in Pin and clears
        ' SetPin.
        Key(f, Keys.C)
        Drag(f, MouseButtons.Left, Px(f, 0.7, 0.6))
        Dim pin As PointF = CType(Fld(f, "Pin"), PointF)
        Assert.Equal(0.7, pin.X, 2)
        Assert.Equal(0.6, pin.Y, 2)
        Assert.False(CBool(Fld(f, "SetPin")))
        ' The click placed the pin and selected nothing.
        Assert.DoesNotContain(Quad(f), Function(pv) pv.selected)
        ' The first Ctrl+C shows the pin panel with the pin's U; the second hides it again.
        Key(f, Keys.Control Or Keys.C)
        Assert.Equal(0.7, CDbl(CType(Fld(f, "NumericUpDownPinU"), NumericUpDown).Value), 2)
        Key(f, Keys.Control Or Keys.C)
        ' Drawn with the pin pen at its place.
        Using bmp As New Bitmap(f.W, f.H), g As Graphics = Graphics.FromImage(bmp)
            ' Pointing render at a bitmap's Graphics lets the drawing be read back pixel by pixel.
            f.render = g
            Run(f, "DrawPin")
            Assert.True(Near(bmp, 0.7 * f.W, 0.6 * f.H, f.PinPen.Color))
        End Using
        ' Use pin: mirror U round the pin's U 0.7, then snap the nearest corner onto the pin.
        Key(f, Keys.Control Or Keys.A)
        Paint(f)
        ' Shift+C turns on use pin, so the mirror centres on U 0.7 and corner 0's U of 0.1 becomes
        ' 1.3.
        Key(f, Keys.Shift Or Keys.C)
        Key(f, Keys.Shift Or Keys.U)
        AssertUV(1.3, 0.1, Quad(f)(0))
        ' After the mirror, corner 2 is at (0.9, 0.5), which is the corner nearest the pin, and
        ' Ctrl+Space puts it on (0.7, 0.6).
        Key(f, Keys.Control Or Keys.Space)
        AssertUV(0.7, 0.6, Quad(f)(2))
        ' Lock U: a move changes V only.
        Key(f, Keys.U)
        ' The drag asks for 0.1 in both U and V, but only V changes, from 0.6 to 0.7.
        Drag(f, MouseButtons.Right, Px(f, 0.3, 0.3), Px(f, 0.4, 0.4))
        AssertUV(0.7, 0.7, Quad(f)(2))
        Close(f)
    End Sub

    <Fact>
    Public Sub UndoAndRedoStepThroughEdits()
        Dim f As Main = OpenTwoLods()
        Key(f, Keys.Control Or Keys.A)
        Paint(f)
        ' The right drag adds 0.1 to U, taking corner 0 to (0.2, 0.1). The Rotate UV panel then
        ' turns the quad by 90 and closes, and Ctrl+Z undoes the turn alone.
        Drag(f, MouseButtons.Right, Px(f, 0.3, 0.3), Px(f, 0.4, 0.3))
        Key(f, Keys.Control Or Keys.R)
        CType(Fld(f, "NumericUpDownAngle"), NumericUpDown).Value = 90
        Key(f, Keys.Control Or Keys.R)
        Key(f, Keys.Control Or Keys.Z)
        AssertUV(0.2, 0.1, Quad(f)(0))
        ' The toolbar's Undo and Redo buttons.
        CType(Fld(f, "ToolStripUndo"), ToolStripButton).PerformClick()
        ' Undo again removes the move, and Redo puts it back.
        AssertUV(0.1, 0.1, Quad(f)(0))
        CType(Fld(f, "ToolStripRedo"), ToolStripButton).PerformClick()
        AssertUV(0.2, 0.1, Quad(f)(0))
        Close(f)
    End Sub

    <Fact>
    Public Sub ColoursPanelKeepsValuesInSettingsForTheNextStart()
        Dim f As Main = OpenTwoLods()
        Dim old As Object = Setting("FaceTransparency")
        ' A transparency of 40 gives alpha 102, which is 40 percent of 255. The setting stores the
        ' alpha itself, and a new window reads it at start.
        Run(f, "CallColours")
        CType(Fld(f, "NumericUpDownFaceTransparency"), NumericUpDown).Value = 40
        Assert.Equal(102, f.FaceBrush.Color.A)
        Assert.Equal(102, CInt(Setting("FaceTransparency")))
        Close(f)
        Dim g As New Main
        Using a As New DialogCatcher()
            g.Show()
        End Using
        Assert.Equal(102, g.FaceBrush.Color.A)
        SetSetting("FaceTransparency", old)
        Close(g)
    End Sub

    <Fact>
    Public Sub BackgroundLodIsDrawnBehindTheSelectedLod()
        Dim f As Main = OpenTwoLods()
        CType(Fld(f, "SetBackgroundLodToolStripMenuItem"), ToolStripMenuItem).PerformClick()
        CType(Fld(f, "ListBoxLods"), ListBox).SelectedIndex = 1
        Paint(f)
        ' The pen colour is changed so the background lod's lines can be told apart in the bitmap.
        f.FFacePen.Color = Color.Blue
        Using bmp As New Bitmap(f.W, f.H), g As Graphics = Graphics.FromImage(bmp)
            f.render = g
            Run(f, "DrawBackGroundLod")
            ' The left edge of LOD 1's quad, at U 0.1.
            Assert.True(Near(bmp, 0.1 * f.W, 0.3 * f.H, Color.Blue))
        End Using
        Close(f)
    End Sub

    <Fact>
    Public Sub SaveAndSaveAsWriteTheModelAndClosingAsksToSave()
        Dim file As String = Nothing
        Dim f As Main = OpenTwoLods(file)
        Key(f, Keys.Control Or Keys.A)
        Paint(f)
        ' Mirroring all corners round U 0.3 moves corner 0 from 0.1 to 0.5, the value the saved
        ' file is checked for; the status label shows while the model is unsaved.
        Key(f, Keys.Shift Or Keys.U)
        Assert.True(CType(Fld(f, "ToolStripStatusSaved"), ToolStripStatusLabel).Available)
        Key(f, Keys.Control Or Keys.S)
        Assert.False(CType(Fld(f, "ToolStripStatusSaved"), ToolStripStatusLabel).Available)
        Dim m As New p3d
        Assert.True(m.readFromFile(file))
        Assert.Equal(0.5, m.Lods(0).Polygons(0).Vertice(0).U, 2)
        Dim other As String = Path.Combine(TempDir(), "b.p3d")
        Using a As New DialogCatcher("Save")
            CType(Fld(f, "SaveFileDialogP3d"), SaveFileDialog).FileName = other
            Run(f, "CallSaveP3dAs")
        End Using
        Assert.True(m.readFromFile(other))
        Key(f, Keys.Shift Or Keys.U)
        ' Cancel on the save question stops the close, so the window stays shown.
        Using a As New DialogCatcher("Cancel")
            f.Close()
            Assert.Contains(a.Texts, Function(t) t.Contains("P3d is not saved. Save now ?"))
        End Using
        Assert.True(f.Visible)
        Close(f)
    End Sub

    <Fact>
    Public Sub ExportMapAndSelectionDrawOutlinesAtTextureSize()
        Dim f As Main = OpenTwoLods()
        Dim dir As String = TempDir()
        For Each all As Boolean In {True, False}
            Using a As New DialogCatcher("Save")
                ' True exports the whole map, False only the selection.
                CType(Fld(f, "SaveMapDialog"), SaveFileDialog).FileName = Path.Combine(dir, all & ".png")
                Run(f, "CallExportMap", all)
            End Using
            ' The missing texture is a 512 x 512 checker; the quad's left edge is at 0.1 * 512.
            Using bmp As New Bitmap(Path.Combine(dir, all & ".png"))
                Assert.Equal(New Size(512, 512), bmp.Size)
                ' Pixel (51, 150) lies on the quad's left edge, since 150/512 is about V 0.29.
                ' Nothing is selected, so only the full export shows white there.
                Assert.Equal(all, Near(bmp, 51, 150, Color.White))
            End Using
        Next
        Close(f)
    End Sub

    <Fact>
    Public Sub SetTextureDirectoryStoresItAndReloadsTextures()
        Dim f As Main = OpenTwoLods()
        Dim old As Object = Setting("TextureRootDir")
        Dim dir As String = TempDir()
        Using a As New DialogCatcher("OK")
            CType(Fld(f, "FolderBrowserDialog1"), FolderBrowserDialog).SelectedPath = dir
            f.CallSetRootDir()
        End Using
        ' The stored folder gains a trailing backslash, and the texture paths are rebuilt under it
        ' at once.
        Assert.Equal(dir & "\", CStr(Setting("TextureRootDir")))
        Dim maps As Object = Fld(f, "maps")
        Assert.Equal(dir & "\data\a.paa", CType(maps.GetType().GetField("TexData").GetValue(maps), P3dTexture())(0).Filename)
        SetSetting("TextureRootDir", old)
        Close(f)
    End Sub

    <Fact>
    Public Sub AboutShowsNameAndVersion()
        Dim f As Main = OpenTwoLods()
        Using a As New DialogCatcher()
            CType(Fld(f, "AboutToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            ' The dialog text carries both the title and the same version string as the window
            ' title.
            Assert.Contains(a.Texts, Function(t) t.StartsWith("About P3d Unwrap") And t.Contains("P3d Unwrap version 1.1.5"))
        End Using
        Close(f)
    End Sub

End Class
