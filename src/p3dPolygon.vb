''' <summary>
''' Represents one face record made of a 32-byte texture name, a 4-byte vertex count, four corner
''' records and 4 flag bytes, read and written in that order. Reading or copying links the face in
''' both directions with the shared vertices of its first iVertexCount corners. The selected and
''' hidden states come from the corners, and GetCustomVertex turns the face into Direct3D triangles.
''' </summary>
Public Class p3dPolygon
    Public TextureName() As Byte
    Public VertexCount() As Byte
    Public Vertice() As p3dPolygonVertex
    Public flags() As Byte
    Public StrTextureName As String = ""
    Public iTextureIndex As Integer = 0
    Public iVertexCount As UInteger

    Public MyLod As P3dLod

    Public MyVertices() As p3dVertex
    Public MyObject As p3dObject
    Public MyMapObject As p3dMapObject

    Public selected As Boolean = False

    Public Sub ReadFromFile(ByRef P3dReader As System.IO.BinaryReader, ByRef Lod As P3dLod)
        MyLod = Lod

        TextureName = P3dReader.ReadBytes(32)
        VertexCount = P3dReader.ReadBytes(4)

        iVertexCount = BConv.BytesToUint32(VertexCount)
        StrTextureName = BConv.BytesToStr(TextureName)
        Dim i As Integer = 0

        ' Only triangles and quads are accepted. Another count is a broken record: the read stops
        ' here, and P3dLod.ReadFromFile reports it and passes it on, so the file is refused.
        If iVertexCount <> &H3 And iVertexCount <> &H4 Then
            Throw New System.IO.InvalidDataException("error polygon, vertexcount is invalid")
        Else
            ' The record always holds four corners; for a triangle the fourth is read but never
            ' linked or drawn.
            ReDim Vertice(3)
            For i = 0 To 3
                Vertice(i) = New p3dPolygonVertex
                Vertice(i).ReadFromFile(P3dReader, Me)
            Next

            ' Only the used corners are linked: each gets its shared vertex, and that vertex
            ' records this polygon in turn.
            ReDim MyVertices(iVertexCount - 1)
            For i = 0 To iVertexCount - 1
                Vertice(i).addMyVertex()
                MyVertices(i) = Vertice(i).MyVertex
                MyVertices(i).AddPolygon(Me)
            Next
        End If
        flags = P3dReader.ReadBytes(4)
    End Sub

    Public Sub Copy(ByRef Polygon As p3dPolygon, ByRef Lod As P3dLod)
        MyLod = Lod
        ' The byte arrays are assigned rather than copied, so both polygons refer to the same
        ' arrays.
        TextureName = Polygon.TextureName
        VertexCount = Polygon.VertexCount
        iVertexCount = Polygon.iVertexCount
        StrTextureName = Polygon.StrTextureName
        selected = Polygon.selected

        Dim i As Integer = 0
        ReDim Vertice(3)
        For i = 0 To 3
            Vertice(i) = New p3dPolygonVertex
            Vertice(i).Copy(Polygon.Vertice(i), Me)
        Next

        ReDim MyVertices(iVertexCount - 1)
        For i = 0 To iVertexCount - 1
            Vertice(i).addMyVertex()
            MyVertices(i) = Vertice(i).MyVertex
            MyVertices(i).AddPolygon(Me)
        Next
        flags = Polygon.flags
    End Sub

    Public Sub WriteToFile(ByRef P3dWriter As System.IO.BinaryWriter)
        ' The stored raw bytes are written, so changes to iVertexCount or StrTextureName alone do
        ' not reach the file.
        P3dWriter.Write(TextureName)
        P3dWriter.Write(VertexCount)
        For i As Integer = 0 To 3
            Vertice(i).WriteToFile(P3dWriter)
        Next
        P3dWriter.Write(flags)
    End Sub

    Public Sub SetSelect(ByVal sel As Boolean)
        selected = sel
        For Each v As p3dPolygonVertex In Vertice
            v.SetSelect(sel)
        Next
    End Sub

    Public Sub updateSelect()
        ' The polygon counts as selected only when every used corner is selected; the fourth
        ' corner of a triangle is ignored.
        Dim sel As Boolean = True
        For i As Integer = 0 To iVertexCount - 1
            If Vertice(i).selected = False Then sel = False
        Next
        selected = sel
    End Sub

    Public Function Hidden() As Boolean
        Dim i As Integer
        ' The polygon counts as hidden only when the shared vertex of every used corner is hidden.
        Dim hid As Boolean = True
        For i = 0 To iVertexCount - 1
            If Vertice(i).MyVertex.Hidden = False Then
                hid = False
                Exit For
            End If
        Next
        Return hid
    End Function

    Public Function GetCustomVertex() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured()
        Dim ret(2) As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured
        Dim i As Integer

        For i = 2 To 0 Step -1
            ret(i) = Vertice(i).GetCustomVertex
        Next

        ' A quad becomes two triangles, one from corners 0, 1 and 2 and one from corners 3, 2 and
        ' 0.
        If iVertexCount = 4 Then
            ReDim Preserve ret(5)
            ret(3) = Vertice(3).GetCustomVertex
            ret(4) = ret(2)
            ret(5) = ret(0)
        End If
        Return ret
    End Function
    Public Function GetidHS() As Integer
        ' The index runs from 0 to 3: 0 is selected and shown, 1 is unselected and shown, 2 is
        ' selected and hidden, and 3 is unselected and hidden.
        Dim hs As Integer = 0
        If selected = False Then hs = 1
        If Hidden() = True Then hs += 2
        Return hs
    End Function
End Class
