''' <summary>
''' Builds small MLOD P3D files in the layout that p3d.readFromFile reads, for the tests.
''' </summary>
Public Class TestLod
    ''' <summary>
    ''' Each entry is x, y, z. A vertex's index is its place in the list, which AddVertex returns
    ''' for use as a face corner.
    ''' </summary>
    Public Vertices As New List(Of Single())
    Public Faces As New List(Of TestFace)
    Public Tags As New List(Of KeyValuePair(Of String, Byte()))
    ''' <summary>
    ''' Written at the very end of the LOD's block, after the end tag.
    ''' </summary>
    Public Resolution As Single = 1.0F

    Public Function AddVertex(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Integer
        Vertices.Add(New Single() {x, y, z})
        Return Vertices.Count - 1
    End Function

    ''' <summary>corners are vertex indices; uvs holds U and V for each corner in turn.</summary>
    Public Sub AddFace(ByVal texture As String, ByVal corners() As Integer, ByVal uvs() As Single)
        ' MlodBytes writes four corner slots and reads U at UVs(2c) and V at UVs(2c + 1), so UVs
        ' needs two values per corner.
        Faces.Add(New TestFace With {.Texture = texture, .Corners = corners, .UVs = uvs})
    End Sub

    Public Sub AddTag(ByVal name As String, ByVal data() As Byte)
        Tags.Add(New KeyValuePair(Of String, Byte())(name, data))
    End Sub
End Class

Public Class TestFace
    Public Texture As String
    Public Corners() As Integer
    Public UVs() As Single
End Class

Public Module TestModels
    ''' <summary>A new empty folder under the temp folder.</summary>
    Public Function TempDir() As String
        ' The "N" format is 32 hex digits without hyphens, so each call gets its own folder.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "p3dtest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Sub WriteName(ByVal bw As BinaryWriter, ByVal name As String, ByVal size As Integer)
        ' The field starts zero-filled and the name's bytes go at its start. A name longer than
        ' size makes Array.Copy throw.
        Dim field(size - 1) As Byte
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(name)
        Array.Copy(bytes, field, bytes.Length)
        bw.Write(field)
    End Sub

    Public Function MlodBytes(ByVal ParamArray lods() As TestLod) As Byte()
        Dim ms As New MemoryStream
        Dim bw As New BinaryWriter(ms)
        WriteName(bw, "MLOD", 4)
        ' After the signature come the version &H101 and the number of LODs.
        bw.Write(&H101UI)
        bw.Write(CUInt(lods.Length))
        For Each lod As TestLod In lods
            WriteName(bw, "P3DM", 4)
            bw.Write(&H1C) : bw.Write(&H100)
            ' The vertex count appears twice because one normal per vertex follows the points. The
            ' face count comes third.
            bw.Write(lod.Vertices.Count) : bw.Write(lod.Vertices.Count) : bw.Write(lod.Faces.Count)
            bw.Write(0)
            For Each v As Single() In lod.Vertices
                ' Each point is x, y, z followed by an integer 0.
                bw.Write(v(0)) : bw.Write(v(1)) : bw.Write(v(2)) : bw.Write(0)
            Next
            ' One normal per vertex, pointing up.
            For i As Integer = 1 To lod.Vertices.Count
                bw.Write(0.0F) : bw.Write(1.0F) : bw.Write(0.0F)
            Next
            For Each f As TestFace In lod.Faces
                WriteName(bw, f.Texture, 32)
                bw.Write(f.Corners.Length)
                For c As Integer = 0 To 3
                    If c < f.Corners.Length Then
                        ' The corner's vertex index fills both of its first two fields, so the
                        ' corner uses normal i with vertex i. U and V follow.
                        bw.Write(f.Corners(c)) : bw.Write(f.Corners(c)) : bw.Write(f.UVs(2 * c)) : bw.Write(f.UVs(2 * c + 1))
                    Else
                        ' Slots past the corner count are all zeros.
                        bw.Write(0) : bw.Write(0) : bw.Write(0.0F) : bw.Write(0.0F)
                    End If
                Next
                bw.Write(0)
            Next
            ' After TAGG, each tag is a 64-byte name, a byte count and the bytes. The vertex tags
            ' used here carry one byte per vertex.
            WriteName(bw, "TAGG", 4)
            For Each t As KeyValuePair(Of String, Byte()) In lod.Tags
                WriteName(bw, t.Key, 64)
                bw.Write(t.Value.Length)
                bw.Write(t.Value)
            Next
            ' The end tag, with length 0, closes the tag list before the resolution.
            WriteName(bw, "#EndOfFile#", 64)
            bw.Write(0)
            bw.Write(lod.Resolution)
        Next
        ' 32 zero bytes follow the last LOD.
        WriteName(bw, "", 32)
        bw.Flush()
        Return ms.ToArray()
    End Function

    ''' <summary>
    ''' A model with two LODs and two textures (data\a.paa, data\b.jpg): LOD 1.0 has a textured quad,
    ''' a textured triangle and an untextured triangle, and a tag "head" naming vertices 0 to 3; LOD
    ''' 2.0 has one triangle on data\a.paa.
    ''' </summary>
    Public Function TwoLods() As TestLod()
        Dim lod1 As New TestLod With {.Resolution = 1.0F}
        For Each p As Single() In {New Single() {0, 0, 0}, New Single() {1, 0, 0}, New Single() {1, 1, 0}, New Single() {0, 1, 0},
                                   New Single() {2, 0, 0}, New Single() {3, 0, 0}, New Single() {2, 1, 0}}
            lod1.AddVertex(p(0), p(1), p(2))
        Next
        lod1.AddFace("data\a.paa", New Integer() {0, 1, 2, 3}, New Single() {0.1F, 0.1F, 0.5F, 0.1F, 0.5F, 0.5F, 0.1F, 0.5F})
        lod1.AddFace("data\b.jpg", New Integer() {4, 5, 6}, New Single() {0.6F, 0.6F, 0.9F, 0.6F, 0.6F, 0.9F})
        ' The untextured triangle shares vertex 1 with the quad, and vertices 4 and 6 with the
        ' b.jpg triangle.
        lod1.AddFace("", New Integer() {1, 4, 6}, New Single() {0, 0, 0, 0, 0, 0})
        ' One byte per vertex: 1 for vertices 0 to 3 and 0 for the other three.
        lod1.AddTag("head", New Byte() {1, 1, 1, 1, 0, 0, 0})
        Dim lod2 As New TestLod With {.Resolution = 2.0F}
        lod2.AddVertex(0, 0, 0) : lod2.AddVertex(1, 0, 0) : lod2.AddVertex(0, 1, 0)
        lod2.AddFace("data\a.paa", New Integer() {0, 1, 2}, New Single() {0.2F, 0.2F, 0.8F, 0.2F, 0.2F, 0.8F})
        Return New TestLod() {lod1, lod2}
    End Function

    ''' <summary>Writes the lods to a file and returns its path.</summary>
    Public Function WriteModel(ByVal dir As String, ByVal name As String, ByVal ParamArray lods() As TestLod) As String
        Dim file As String = Path.Combine(dir, name)
        ' WriteAllBytes replaces any file already at that path.
        IO.File.WriteAllBytes(file, MlodBytes(lods))
        Return file
    End Function
End Module
