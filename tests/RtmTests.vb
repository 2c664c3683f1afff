Imports P3dUnwrap

''' <summary>
''' Builds rtm animations in memory and checks file round trips, frame and component edits, linked
''' transforms and tag-weighted vertex moves against the expected times, matrices and points.
''' MakeRtm gives every move a translation built from its frame and component index, so a single
''' moved point tells which source move landed where. Moved and Fmt apply a matrix to a point and
''' turn the result into a rounded string. AssertTimesAndOrder checks the invariants that each edit
''' must keep. The editing tests run inside a DialogCatcher and end by asserting that no dialog text
''' was shown.
''' </summary>
Public Class RtmTests
    ''' <summary>An animation with these components and one frame per time; each move is a translation.</summary>
    Private Function MakeRtm(ByVal names() As String, ByVal times() As Single) As rtm
        Dim anim As New rtm With {.FrameCount = times.Length}
        anim.Init()
        ' Frame times are fractions of PlayTime, so the insertion test reads a time of 0.25 here
        ' as 0.5 seconds.
        anim.PlayTime = 2
        For Each name As String In names
            anim.addComponent(name, "")
        Next
        For f As Integer = 0 To times.Length - 1
            anim.Frames(f).Time = times(f)
            For c As Integer = 0 To names.Length - 1
                ' Translation (f, c, f + c) makes each move distinct: frame 1, component 2 is (1,
                ' 2, 3), which is how the insertion test recognises the frame taken from the other
                ' animation.
                anim.Frames(f).Moves(c).Transform.SetTranslation(Pt(f, c, f + c))
            Next
        Next
        Return anim
    End Function

    Private Function Pt(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Tcoords
        Return New Tcoords With {.X = x, .Y = y, .Z = z}
    End Function

    ''' <summary>Where the matrix takes the point, rounded to 3 places.</summary>
    Private Function Moved(ByVal m As matrix3d, ByVal x As Single, ByVal y As Single, ByVal z As Single) As String
        ' Multiply changes the point in place, so only the copy made by Pt moves.
        Dim c As Tcoords = Pt(x, y, z)
        c.Multiply(m)
        Return Fmt(c)
    End Function

    Private Function Fmt(ByVal c As Tcoords) As String
        ' InvariantCulture and three fixed decimals keep the strings comparable under any machine
        ' culture and hide float noise such as 0.99999.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.000} {1:0.000} {2:0.000}", c.X, c.Y, c.Z)
    End Function

    ''' <summary>
    ''' The invariants: as many frames as FrameCount, times starting at 0, ending at 1 and strictly
    ''' rising, and each frame's moves in ComponentNameList order.
    ''' </summary>
    Private Sub AssertTimesAndOrder(ByVal anim As rtm)
        Assert.Equal(anim.FrameCount, anim.Frames.Length)
        Assert.Equal(0.0F, anim.Frames(0).Time)
        Assert.Equal(1.0F, anim.Frames(anim.FrameCount - 1).Time)
        For f As Integer = 0 To anim.FrameCount - 1
            If f > 0 Then Assert.True(anim.Frames(f).Time > anim.Frames(f - 1).Time)
            Assert.Equal(anim.ComponentNameList, anim.Frames(f).Moves.Select(Function(m) m.ComponentName).ToArray())
        Next
    End Sub

    <Fact>
    Public Sub WrittenRtmReadsBackEqual()
        Dim anim As rtm = MakeRtm(New String() {"head", "body"}, New Single() {0, 0.25F, 1})
        ' A rotation on one move checks that a matrix beyond a pure translation also survives the
        ' file.
        anim.Frames(1).Moves(0).Transform.SetRotation(Pt(0.1F, 0.2F, 0.3F))
        anim.FileName = Path.Combine(TempDir(), "a.rtm")
        anim.WriteToRtm()
        Dim back As New rtm With {.FileName = anim.FileName}
        ' The copy is read by file name alone, so signature, frame count, names, times and whole
        ' matrices must all come from what WriteToRtm wrote.
        back.ReadFromRtm()
        Assert.Equal("RTM_0101", back.Signature)
        Assert.Equal(3, back.FrameCount)
        Assert.Equal(New String() {"head", "body"}, back.ComponentNameList)
        For f As Integer = 0 To 2
            Assert.Equal(anim.Frames(f).Time, back.Frames(f).Time)
            For c As Integer = 0 To 1
                Assert.Equal(anim.ComponentNameList(c), back.Frames(f).Moves(c).ComponentName)
                Assert.Equal(anim.Frames(f).Moves(c).Transform.Transform, back.Frames(f).Moves(c).Transform.Transform)
            Next
        Next
    End Sub

    <Fact>
    Public Sub FrameAndComponentEditsKeepTimesAndOrder()
        Using d As New DialogCatcher
            Dim anim As rtm = MakeRtm(New String() {"head", "body", "arm"}, New Single() {0, 0.25F, 0.5F, 1})
            Dim other As rtm = MakeRtm(New String() {"arm", "head", "body"}, New Single() {0, 0.5F, 1})
            ' In seconds the frames sit at 0, 0.5, 1 and 2. The other's frame 1 goes in at index 2
            ' and lasts 0.5 × 2 = 1 second, so the later frames move to 2 and 3. Dividing by the
            ' new PlayTime 3 gives 0, 0.1667, 0.3333, 0.6667 and 1.
            anim.InsertFrame(other, 1, 2, True, True)
            AssertTimesAndOrder(anim)
            ' The inserted frame lasts 0.5 of the other's PlayTime 2, a quarter more than this one's 2.
            Assert.Equal(New Double() {0, 0.1667, 0.3333, 0.6667, 1}, anim.Frames.Select(Function(f) Math.Round(f.Time, 4)).ToArray())
            Assert.Equal(3.0F, anim.PlayTime)
            ' Frame 2 is the inserted one. Here component 1 is "body", which is index 2 in the
            ' other animation, so its move is the other's frame 1, component 2: (1, 2, 3).
            ' Components are matched by name, not by position.
            Assert.Equal("1.000 2.000 3.000", Moved(anim.Frames(2).Moves(1).Transform, 0, 0, 0))
            anim.DeleteFrame(1, True, True)
            AssertTimesAndOrder(anim)
            ' A frame inserted after the last one is appended.
            anim.InsertFrame(other, 0, anim.FrameCount, False, False)
            ' The appended frame is the other's frame 0, where body is component 2, hence (0, 2,
            ' 2).
            Assert.Equal("0.000 2.000 2.000", Moved(anim.Frames(anim.FrameCount - 1).Moves(1).Transform, 0, 0, 0))
            anim.DeleteFrame(anim.FrameCount - 1, False, False)
            ' The frames after a deleted one keep their own gaps (.2 .3 .4 over .9).
            Dim uneven As rtm = MakeRtm(New String() {"head"}, New Single() {0, 0.1F, 0.3F, 0.6F, 1})
            uneven.DeleteFrame(0, True, True)
            ' Deleting frame 0 leaves 0.1, 0.3, 0.6 and 1. Shifted to start at 0 and divided by
            ' 0.9, this gives 0, 0.2/0.9, 0.5/0.9 and 1.
            Assert.Equal(New Double() {0, 0.2222, 0.5556, 1}, uneven.Frames.Select(Function(f) Math.Round(f.Time, 4)).ToArray())
            anim.DeleteFrame(anim.FrameCount - 1, True, True)
            AssertTimesAndOrder(anim)
            anim.MergeWith(other)
            AssertTimesAndOrder(anim)
            For Each half As rtm In anim.Split(2)
                AssertTimesAndOrder(half)
            Next
            anim.Reverse(Nothing)
            AssertTimesAndOrder(anim)
            ' With "arm" as the second argument, leg starts with arm's moves, as the check on
            ' frame 1 below shows.
            anim.addComponent("leg", "arm")
            anim.remameComponent("head", "skull")
            anim.deleteComponent("body")
            AssertTimesAndOrder(anim)
            ' The renamed component keeps head's place, body drops out, and the new component
            ' comes last.
            Assert.Equal(New String() {"skull", "arm", "leg"}, anim.ComponentNameList)
            Assert.Equal(Moved(anim.Frames(1).Moves(1).Transform, 0, 0, 0), Moved(anim.Frames(1).Moves(2).Transform, 0, 0, 0))
            Assert.Empty(d.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub LinkedEditsMoveChildrenAndTurnAboutPivots()
        Using d As New DialogCatcher
            Dim anim As rtm = MakeRtm(New String() {"body", "arm"}, New Single() {0, 0.5F, 1})
            For f As Integer = 0 To 2
                anim.Frames(f).Setnull()
            Next
            Dim linking As New LinkProfiles
            linking.CreateDefault(anim.ComponentNameList, Nothing)
            Dim prof As LinkProfile = linking.Profiles(0)
            ' Arm is made body's child on both sides of the link. Its pivot (1, 0, 0) is the point
            ' the turn and the scaling below work about.
            prof.Links(1).SetParent(prof.Links(0))
            prof.Links(0).addChild(prof.Links(1))
            prof.SetPivot("arm", Pt(1, 0, 0))
            Dim frames As New ListBox With {.SelectionMode = SelectionMode.MultiExtended}
            frames.Items.AddRange(New Object() {"0", "1", "2"})
            ' The edits are passed frame 1 alone as the selection, and arm is that frame's arm
            ' move.
            frames.SetSelected(1, True)
            Dim arm As rtmFrameMove = anim.Frames(1).Moves(1)

            anim.Translate("body", Pt(1, 0, 0), True, prof, frames.SelectedIndices)
            ' Moving body also carries its child, putting the arm's origin at (1, 0, 0).
            Assert.Equal("1.000 0.000 0.000", Moved(arm.Transform, 0, 0, 0))
            anim.Frames(1).Setnull()
            anim.Rotate("arm", Pt(0, 0, CSng(Math.PI / 2)), False, True, prof, frames.SelectedIndices)
            ' A quarter turn about Z through the pivot keeps (1, 0, 0) fixed and takes (2, 0, 0),
            ' one unit out along X, to (1, 1, 0).
            Assert.Equal("1.000 0.000 0.000", Moved(arm.Transform, 1, 0, 0))
            Assert.Equal("1.000 1.000 0.000", Moved(arm.Transform, 2, 0, 0))
            ' The inverse undoes the turn; the rest of the frame edits rely on it.
            Dim undo As matrix3d = arm.Transform.GetInvert()
            undo.Multiply(arm.Transform)
            Dim identity As New matrix3d
            identity.Init()
            Assert.True(undo.isEqualTo(identity))
            anim.Frames(1).Setnull()
            anim.ReScale("arm", Pt(2, 2, 2), False, True, prof, frames.SelectedIndices)
            ' Scaling by 2 about the pivot doubles the distance from it: (2, 0, 0), 1 from the
            ' pivot, ends 2 away at (3, 0, 0).
            Assert.Equal("3.000 0.000 0.000", Moved(arm.Transform, 2, 0, 0))
            ' Cancelling the body's translation leaves the arm where it sits on the body.
            For Each m As rtmFrameMove In anim.Frames(1).Moves
                m.Transform.SetRotation(Pt(0, 0, CSng(Math.PI / 2)))
                m.Transform.addOffset(Pt(2, 0, 0))
            Next
            anim.CancelTranslation("body", prof, False, frames.SelectedIndices)
            ' Before the call the arm turns (1, 0, 0) to (0, 1, 0) and the offset adds (2, 0, 0),
            ' giving (2, 1, 0). The same result afterwards shows the arm kept its place.
            Assert.Equal("2.000 1.000 0.000", Moved(arm.Transform, 1, 0, 0))

            ' A generated frame sits halfway in time and turns halfway.
            anim.Frames(1).Setnull()
            anim.Frames(1).Moves(1).Transform.SetRotation(Pt(0, 0, CSng(40 * Math.PI / 180)))
            ' The new frame goes between frames 0 and 1, so at times 0 and 0.5 it lands at 0.25,
            ' and between 0° and 40° the arm turns 20°. The animation now has four frames, which
            ' the Frames(3) lines below rely on.
            anim.GenerateFrame(0, prof)
            Assert.Equal(0.25F, anim.Frames(1).Time)
            Assert.Equal(20.0, anim.Frames(1).Moves(1).Transform.GetRotation().Z * 180 / Math.PI, 3)
            ' Between a body at rest and one three times as big and 4 along X, it is twice as big
            ' and 2 along X.
            Dim grow As rtm = MakeRtm(New String() {"body", "arm"}, New Single() {0, 1})
            grow.Frames(0).Setnull()
            grow.Frames(1).Setnull()
            grow.Frames(1).Moves(0).Transform.SetScale(Pt(3, 3, 3))
            grow.Frames(1).Moves(0).Transform.addOffset(Pt(4, 0, 0))
            grow.GenerateFrame(0, prof)
            ' Midway the scale is 2 and the offset 2, so (1, 0, 0) goes to 2 × 1 + 2 = 4 along X.
            Assert.Equal("4.000 0.000 0.000", Moved(grow.Frames(1).Moves(0).Transform, 1, 0, 0))
            ' A root's move copied from another frame takes its child along.
            anim.Frames(2).Moves(0).Transform.SetTranslation(Pt(5, 0, 0))
            ' After the generated frame, Frames(2) is the old frame 1. Copying its body move into
            ' frame 0 also shifts frame 0's arm, body's child, so the arm's origin reads (5, 0,
            ' 0).
            anim.Frames(0).CopyComponentMove("body", anim.Frames(2), prof, False)
            Assert.Equal("5.000 0.000 0.000", Moved(anim.Frames(0).Moves(1).Transform, 0, 0, 0))

            ' The root motion from the first to the last frame is taken out in proportion to time.
            anim.Frames(3).Moves(0).Transform.SetTranslation(Pt(10, 2, 4))
            linking.CenterOn = "body"
            anim.ReTotalMove(linking)
            ' Body goes from (5, 0, 0) in frame 0 to (10, 2, 4) in frame 3. TotalMove keeps only X
            ' and Z of that change, (5, 0, 4), and frame 3, at time 1, loses all of it, leaving
            ' (5, 2, 0).
            Assert.Equal("5.000 0.000 4.000", Fmt(anim.TotalMove))
            Assert.Equal("5.000 2.000 0.000", Moved(anim.Frames(3).Moves(0).Transform, 0, 0, 0))
            anim.ReCenter(linking)
            ' ReCenter takes frame 0's body position (5, 0, 0) off the frames shown: frame 0 goes
            ' to the origin and frame 3 from (5, 2, 0) to (0, 2, 0).
            Assert.Equal("0.000 0.000 0.000", Moved(anim.Frames(0).Moves(0).Transform, 0, 0, 0))
            Assert.Equal("0.000 2.000 0.000", Moved(anim.Frames(3).Moves(0).Transform, 0, 0, 0))
            Assert.Empty(d.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub TaggedVerticesFollowFrame()
        Dim lods() As TestLod = TwoLods()
        ' Vertex 0 is also in "neck" at half weight (byte 129).
        lods(0).AddTag("neck", New Byte() {129, 0, 0, 0, 0, 0, 0})
        Dim model As New P3dUnwrap.p3d
        Assert.True(model.readFromFile(WriteModel(TempDir(), "m.p3d", lods)))
        ' "HEAD" is matched to the model's tag "head" despite the case. "leg" has no tag, so its
        ' (0, 9, 0) moves nothing. Neck keeps MakeRtm's (0, 1, 1).
        Dim anim As rtm = MakeRtm(New String() {"HEAD", "neck", "leg"}, New Single() {0, 1})
        anim.Frames(0).Moves(0).Transform.SetTranslation(Pt(3, 0, 0))
        anim.Frames(0).Moves(2).Transform.SetTranslation(Pt(0, 9, 0))
        ' Vertices 1 to 3, only in head, move 3 along X. Vertices 4 to 6, in no tag, stay put.
        model.ApplyRtm(anim.Frames(0))
        ' Vertex 0: full weight to (3, 0, 0), then half weight to (0, 1, 1): (3 + 0.5 * 0) / 1.5 and so on.
        Assert.Equal(New String() {"2.000 0.333 0.333", "4.000 0.000 0.000", "4.000 1.000 0.000", "3.000 1.000 0.000",
                                   "2.000 0.000 0.000", "3.000 0.000 0.000", "2.000 1.000 0.000"}, model.Lods(0).Vertice.Select(Function(v) Fmt(v.coords)))
        ' The second LOD has no tags, so its vertex stays at (0, 1, 0).
        Assert.Equal("0.000 1.000 0.000", Fmt(model.Lods(1).Vertice(2).coords))
    End Sub
End Class
