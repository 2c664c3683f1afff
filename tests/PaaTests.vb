Public Class PaaTests
    ''' <summary>Words as little-endian bytes, one per pixel.</summary>
    Private Function Words(ByVal ParamArray ws() As Integer) As Byte()
        Return ws.SelectMany(Function(w) New Byte() {CByte(w And 255), CByte(w >> 8)}).ToArray()
    End Function

    ''' <summary>
    ''' Plain greedy LZSS in the layout LZSS.Decode reads (longest match of 3 to 18 bytes up to 4095
    ''' back), followed by a four-byte checksum as in PAA files.
    ''' </summary>
    Private Function Pack(ByVal data() As Byte) As Byte()
        Dim out As New List(Of Byte), pos As Integer = 0
        Do While pos < data.Length
            Dim flagAt As Integer = out.Count
            out.Add(0)
            For bit As Integer = 0 To 7
                If pos >= data.Length Then Exit For
                Dim best As Integer = 0, bestDist As Integer = 0
                For dist As Integer = 1 To Math.Min(pos, 4095)
                    Dim n As Integer = 0
                    Do While n < 18 AndAlso pos + n < data.Length AndAlso data(pos + n - dist) = data(pos + n)
                        n += 1
                    Loop
                    If n > best Then best = n : bestDist = dist
                Next
                If best >= 3 Then
                    out.Add(CByte(bestDist And 255)) : out.Add(CByte((bestDist >> 4 And &HF0) Or (best - 3)))
                    pos += best
                Else
                    out(flagAt) = out(flagAt) Or CByte(1 << bit)
                    out.Add(data(pos)) : pos += 1
                End If
            Next
        Loop
        out.AddRange(BitConverter.GetBytes(data.Sum(Function(b) CInt(b))))
        Return out.ToArray()
    End Function

    ''' <summary>
    ''' Writes a PAA: type word, an AVGCTAGG and a FLAGTAGG tag, an empty palette, the mipmaps
    ''' (mipmap k is w >> k by h >> k) and the end.
    ''' </summary>
    Private Sub WritePaa(ByVal file As String, ByVal type As Integer, ByVal w As Integer, ByVal h As Integer, ByVal ParamArray mips()() As Byte)
        Using bw As New BinaryWriter(IO.File.Create(file))
            bw.Write(CUShort(type))
            bw.Write(Text.Encoding.ASCII.GetBytes("GGATCGVA")) : bw.Write(4) : bw.Write(New Byte() {30, 20, 10, 255})
            bw.Write(Text.Encoding.ASCII.GetBytes("GGATGALF")) : bw.Write(4) : bw.Write(New Byte() {1, 0, 0, 0})
            bw.Write(CUShort(0))
            For k As Integer = 0 To mips.Length - 1
                bw.Write(CUShort(w >> k)) : bw.Write(CUShort(h >> k))
                bw.Write(BitConverter.GetBytes(mips(k).Length), 0, 3) : bw.Write(mips(k))
            Next
            bw.Write(New Byte(5) {})
        End Using
    End Sub

    <Fact>
    Public Sub TexturesLoadFromTextureFolderUnderTheirMaps()
        Dim root As String = TempDir()
        Dim data As String = Path.Combine(root, "data")
        Directory.CreateDirectory(data)
        ' DXT1 8x4: a red/blue block in four-colour mode, then a blue/red block with the
        ' transparent index 3 and the half-way index 2 at its first two pixels.
        WritePaa(Path.Combine(data, "d.paa"), &HFF01, 8, 4, New Byte() {0, &HF8, &H1F, 0, &HE4, 0, 0, 0,
                                                                        &H1F, 0, 0, &HF8, &HB, 0, 0, 0})
        ' Row 1 repeats row 0, and 8080 repeats two pixels, so both unpack through back-references.
        WritePaa(Path.Combine(data, "a4.paa"), &H4444, 4, 2, Pack(Words(&HFF00, &HF0F0, &HF00F, &HFFF, &HFF00, &HF0F0, &HF00F, &HFFF)))
        WritePaa(Path.Combine(data, "a1.paa"), &H1555, 4, 1, Pack(Words(&HFC00, &H83E0, &H801F, &H7FFF)))
        WritePaa(Path.Combine(data, "ia.paa"), &H8080, 2, 4, Pack(Words(&HFFC8, &H80FF, &HFFC8, &H80FF, &HFFC8, &H80FF, &HFFC8, &H80FF)))
        Using b As New Bitmap(5, 3)
            Graphics.FromImage(b).Clear(Color.Blue)
            b.Save(Path.Combine(data, "j.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        Dim lod As New TestLod
        Dim names() As String = {"data\d.paa", "data\a4.paa", "data\a1.paa", "data\ia.paa", "data\j.jpg", "data\none.paa"}
        For Each name As String In names
            lod.AddFace(name, New Integer() {lod.AddVertex(0, 0, 0), lod.AddVertex(1, 0, 0), lod.AddVertex(0, 1, 0)}, New Single() {0, 0, 1, 0, 0, 1})
        Next
        Dim model As New P3dUnwrap.p3d
        Assert.True(model.readFromFile(WriteModel(root, "m.p3d", lod)))
        ' The texture folder as Set texture directory stores it, ending with a backslash.
        Dim maps As New P3dUnwrap.Main.ModelTextures
        maps.init(root & "\", model)
        Dim bmps() As Bitmap = maps.GetBitmaps()
        Dim at = Function(name As String, x As Integer, y As Integer) bmps(Array.IndexOf(names, name)).GetPixel(x, y)

        Assert.Equal(New Size() {New Size(8, 4), New Size(4, 2), New Size(4, 1), New Size(2, 4), New Size(5, 3), New Size(512, 512)},
                     bmps.Select(Function(b) b.Size).ToArray())
        Assert.Equal(Color.FromArgb(255, 248, 0, 0), at("data\d.paa", 0, 0))
        Assert.Equal(Color.FromArgb(255, 0, 0, 248), at("data\d.paa", 1, 0))
        Assert.Equal(Color.FromArgb(255, 165, 0, 83), at("data\d.paa", 2, 0))
        Assert.Equal(Color.FromArgb(0, 0, 0, 0), at("data\d.paa", 4, 0))
        Assert.Equal(Color.FromArgb(255, 124, 0, 124), at("data\d.paa", 5, 0))
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), at("data\a4.paa", 0, 1))
        Assert.Equal(Color.FromArgb(255, 0, 255, 0), at("data\a4.paa", 1, 1))
        Assert.Equal(Color.FromArgb(255, 0, 0, 255), at("data\a4.paa", 2, 1))
        Assert.Equal(Color.FromArgb(0, 0, 0, 0), at("data\a4.paa", 3, 1))
        Assert.Equal(Color.FromArgb(255, 248, 0, 0), at("data\a1.paa", 0, 0))
        Assert.Equal(Color.FromArgb(255, 0, 248, 0), at("data\a1.paa", 1, 0))
        Assert.Equal(Color.FromArgb(255, 0, 0, 248), at("data\a1.paa", 2, 0))
        Assert.Equal(Color.FromArgb(0, 0, 0, 0), at("data\a1.paa", 3, 0))
        Assert.Equal(Color.FromArgb(255, 200, 200, 200), at("data\ia.paa", 0, 3))
        Assert.Equal(Color.FromArgb(128, 255, 255, 255), at("data\ia.paa", 1, 3))
        Assert.True(at("data\j.jpg", 4, 2).B > 200 AndAlso at("data\j.jpg", 4, 2).R < 50)
        ' A missing file gives the 8-pixel grey checker.
        Assert.Equal(Color.FromArgb(255, 170, 170, 170), at("data\none.paa", 0, 0))
        Assert.Equal(Color.FromArgb(255, 85, 85, 85), at("data\none.paa", 8, 0))
        Assert.Equal(Color.FromArgb(255, 170, 170, 170), at("data\none.paa", 8, 8))
    End Sub

    <Fact>
    Public Sub PaaInfoWriteBackAndRemove()
        Dim dir As String = TempDir()
        Dim file As String = Path.Combine(dir, "t.paa")
        WritePaa(file, &H4444, 4, 2, Pack(Words(1, 2, 3, 4, 5, 6, 7, 8)), Pack(Words(9, 10)))
        Dim p As New P3dUnwrap.Paa With {.FileName = file}
        p.ReadFromPaa()
        Assert.Equal("RGBA 4:4:4:4", p.StrType())
        Assert.Equal(New String() {"AVGCTAGG", "FLAGTAGG"}, {p.StrTagName(0), p.StrTagName(1)})
        Assert.Equal("R:10, G:20, B:30, A:255", p.GetTagInfo(0))
        Assert.Equal("flag = 1", p.GetTagInfo(1))
        Assert.Equal("Data Size: " & Pack(Words(9, 10)).Length, p.GetMipMapInfo(1))

        p.FileName = Path.Combine(dir, "w.paa")
        p.WriteToPaa()
        Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(p.FileName))

        p.RemoveTag(0)
        p.RemoveMipmap(0)
        Assert.Equal(1, p.TagCount())
        Assert.Equal("FLAGTAGG", p.StrTagName(0))
        Assert.Equal(1, p.MipMapCount())
        Assert.Equal(2UI, p.MipMaps(0).iWidth())
    End Sub

    <Fact>
    Public Sub LzssLayoutOverlapSpacesAndFullOutput()
        ' Flags 0000 0011: two literals, then two back-references. "ab" + (distance 2, length 5)
        ' gives "abababa" by overlapping; distance &H105 reaches before the start and gives
        ' spaces, and it stops when the output is full though its length is 8.
        Dim output(11) As Byte
        P3dUnwrap.LZSS.Decode(New Byte() {3, 97, 98, 2, &H2, 5, &H15}, output)
        Assert.Equal("abababa     ", Text.Encoding.ASCII.GetString(output))
    End Sub
End Class
