''' <summary>
''' Checks the model reader and writer on small generated files. One model, with two lods and a
''' non-ASCII texture name, is read, grouped into per-texture maps with their lods, and written back
''' byte for byte. Another has its quad moved through a selection and a history, undone and redone,
''' saved and read again to check the moved UVs. Unsupported, unknown and cut-off files must make
''' the read return False and show a message naming the cause.
''' </summary>
Public Class P3dFileTests
    Private Shared Function IndexOf(ByVal bytes() As Byte, ByVal part() As Byte) As Integer
        ' Returns the first offset where part occurs, or -1 if it never does.
        For i As Integer = 0 To bytes.Length - part.Length
            If bytes.Skip(i).Take(part.Length).SequenceEqual(part) Then Return i
        Next
        Return -1
    End Function

    <Fact>
    Public Sub OpensTwoLodModel()
        ' Names are ANSI bytes from Windows tools: b.jpg's "b" becomes 0xE9, an e with an acute accent.
        Dim lods() As TestLod = TwoLods()
        ' A point that no face uses, as memory lods hold.
        lods(1).AddVertex(5, 5, 5)
        Dim bytes() As Byte = MlodBytes(lods)
        ' Adding 5 skips data\ and lands on the b.
        bytes(IndexOf(bytes, Text.Encoding.ASCII.GetBytes("data\b.jpg")) + 5) = &HE9
        Dim dir As String = TempDir()
        Dim file As String = Path.Combine(dir, "m.p3d")
        IO.File.WriteAllBytes(file, bytes)
        Dim model As New P3dUnwrap.p3d
        Assert.True(model.readFromFile(file))
        Assert.Equal(2UI, model.iLodCount)
        Dim textures() As String = {"data\a.paa", "data\" & ChrW(&HE9) & ".jpg", "<unmapped>"}
        Assert.Equal(textures, model.Lods(0).strTextureList)
        ' Main lists model.Maps as the textures and each map's lods by StrResolution.
        Assert.Equal(3, model.MapCount)
        Assert.Equal(textures, model.Maps.Select(Function(m) m.Filename))
        ' a.paa is used by both lods, so its map lists resolutions 1 and 2; the unmapped entry
        ' appears only under the lod with resolution 1, with a single face.
        Assert.Equal(New String() {"1", "2"}, model.Maps(0).lods.Select(Function(l) l.StrResolution))
        Assert.Equal(New String() {"1"}, model.Maps(2).lods.Select(Function(l) l.StrResolution))
        Assert.Single(model.Maps(2).lods(0).GetLodMap("<unmapped>").faces)
        model.Lods(1).Vertice(3).SetSelect(True)
        Assert.True(model.Lods(1).Vertice(3).selected)

        model.WriteToFile(Path.Combine(dir, "s.p3d"))
        ' Byte-for-byte equality shows that the accented name and the unused point are written
        ' back unchanged.
        Assert.Equal(bytes, IO.File.ReadAllBytes(Path.Combine(dir, "s.p3d")))
    End Sub

    <Fact>
    Public Sub MovedUVIsSaved()
        Dim file As String = WriteModel(TempDir(), "m.p3d", TwoLods())
        Dim model As New P3dUnwrap.p3d
        Assert.True(model.readFromFile(file))
        Dim history As New P3dUnwrap.Main.HistoryList
        history.clear(model)
        ' A first entry records the state before any edit, giving Undo a step to return to.
        history.addOperation(0, 0)

        ' As Main does: object-select the quad, collect the selected corners, move, regroup, record.
        Dim lod As P3dUnwrap.P3dLod = model.Maps(0).lods(0)
        Dim map As P3dUnwrap.P3dLodMap = lod.GetLodMap(model.Maps(0).Filename)
        map.faces(0).MyMapObject.SetSelect(True)
        Dim selection As New P3dUnwrap.Main.VerticeList
        For Each face As P3dUnwrap.p3dPolygon In map.faces
            For index As Integer = 0 To face.iVertexCount - 1
                If face.Vertice(index).selected Then selection.addVertex(face.Vertice(index))
            Next
        Next
        ' Only the quad's object is selected, so U goes from 0.1 to 0.35 and from 0.5 to 0.75,
        ' while the second polygon keeps its 0.6.
        selection.MoveVertice(0.25F, 0)
        lod.LoadMapObjects()
        history.addOperation(0, 0)

        ' Undo and redo rebuild the model by Copy; the saved file is that copy.
        history.Undo()
        ' Undo brings U back to 0.1; Redo then restores the moved state, which is what gets
        ' written.
        Assert.Equal(0.1F, model.Lods(0).Polygons(0).Vertice(0).U)
        history.Redo()
        model.WriteToFile(file)

        Dim saved As New P3dUnwrap.p3d
        Assert.True(saved.readFromFile(file))
        Dim quad As P3dUnwrap.p3dPolygon = saved.Lods(0).Polygons(0)
        Assert.Equal(New Single() {0.35F, 0.75F, 0.75F, 0.35F}, quad.Vertice.Take(4).Select(Function(v) v.U))
        Assert.Equal(New Single() {0.1F, 0.1F, 0.5F, 0.5F}, quad.Vertice.Take(4).Select(Function(v) v.V))
        Assert.Equal(0.6F, saved.Lods(0).Polygons(1).Vertice(0).U)
    End Sub

    <Fact>
    Public Sub RefusesOdolUnknownAndBrokenFiles()
        Dim good() As Byte = MlodBytes(TwoLods())
        Dim odol() As Byte = CType(good.Clone(), Byte())
        Text.Encoding.ASCII.GetBytes("ODOL").CopyTo(odol, 0)
        ' Byte 4 becomes the version number shown in the message, here v7.
        odol(4) = 7 : odol(5) = 0
        Dim mlod102() As Byte = CType(good.Clone(), Byte())
        ' Setting byte 4 to 2 yields the v102 message.
        mlod102(4) = 2
        Dim unknown() As Byte = CType(good.Clone(), Byte())
        Text.Encoding.ASCII.GetBytes("XYZW").CopyTo(unknown, 0)
        ' Cut in the first lod's polygons; the read used to go on and return True.
        Dim truncated() As Byte = good.Take(good.Length \ 2).ToArray()

        Dim dir As String = TempDir()
        For Each c As Tuple(Of Byte(), String) In {Tuple.Create(odol, "Cannot open ODOL v7"), Tuple.Create(mlod102, "Cannot open MLOD v102"),
                                                  Tuple.Create(unknown, "unknown format"), Tuple.Create(truncated, "Error P3dClass.ReadFromP3d")}
            Dim file As String = Path.Combine(dir, "bad.p3d")
            IO.File.WriteAllBytes(file, c.Item1)
            Using d As New DialogCatcher
                ' Each case must return False and show a dialog containing the expected text; that
                ' text also labels a failing assertion.
                Assert.False(New P3dUnwrap.p3d().readFromFile(file), c.Item2)
                Assert.Contains(d.Texts, Function(t) t.Contains(c.Item2))
            End Using
        Next
    End Sub
End Class
