Imports System.IO

''' <summary>
''' One polygon corner: indices into the LOD's vertex and normal lists plus U,V texture coordinates,
''' with the raw index bytes kept for writing back.
''' </summary>
Public Class p3dPolygonVertex
    Public VertexIndex() As Byte, NormalIndex() As Byte, U As Single, V As Single
    Public iVertexIndex As UInt32, iNormalIndex As UInt32, MyPolygon As p3dPolygon, MyVertex As p3dVertex, MyMapObject As p3dMapObject
    Public selected As Boolean = False

    Public Sub ReadFromFile(ByRef P3dReader As BinaryReader, ByRef polygon As p3dPolygon)
        VertexIndex = P3dReader.ReadBytes(4)
        iVertexIndex = BConv.BytesToUint32(VertexIndex)
        NormalIndex = P3dReader.ReadBytes(4)
        iNormalIndex = BConv.BytesToUint32(NormalIndex)
        U = P3dReader.ReadSingle
        V = P3dReader.ReadSingle

        ' MyVertex is left unset here; addMyVertex must run before GetNeighbours or
        ' GetCustomVertex.
        MyPolygon = polygon
    End Sub
    ''' <summary>
    ''' Index arrays are shared with the source and MyVertex is not copied, so addMyVertex must be
    ''' called on the copy.
    ''' </summary>
    Public Sub Copy(ByRef PolyVertex As p3dPolygonVertex, ByRef polygon As p3dPolygon)
        VertexIndex = PolyVertex.VertexIndex
        iVertexIndex = PolyVertex.iVertexIndex
        NormalIndex = PolyVertex.NormalIndex
        iNormalIndex = PolyVertex.iNormalIndex
        U = PolyVertex.U
        V = PolyVertex.V
        MyPolygon = polygon
        selected = PolyVertex.selected
    End Sub
    Public Sub WriteToFile(ByRef P3dWriter As BinaryWriter)
        P3dWriter.Write(VertexIndex)
        P3dWriter.Write(NormalIndex)
        P3dWriter.Write(U)
        P3dWriter.Write(V)
    End Sub

    Public Function MyNormal() As p3dNormal
        Return MyPolygon.MyLod.Normals(CInt(iNormalIndex))
    End Function
    ''' <summary>
    ''' Resolves the vertex index and registers this corner with that vertex, which builds the
    ''' MyPolygonVertices list that GetNeighbours walks.
    ''' </summary>
    Public Sub addMyVertex()
        MyVertex = MyPolygon.MyLod.Vertice(CInt(iVertexIndex))
        MyVertex.AddPolygonVertex(Me)
    End Sub

    ''' <summary>
    ''' After the flag changes, the owning polygon recomputes its own selection state.
    ''' </summary>
    Public Sub SetSelect(ByVal sel As Boolean)
        selected = sel
        '"update" auch die übergeordnete selection
        MyPolygon.updateSelect()
    End Sub
    Public Sub SetSelectNeighbours(ByVal sel As Boolean)
        Dim polyVerts As p3dPolygonVertex() = GetNeighbours()
        Dim pv As p3dPolygonVertex
        For Each pv In polyVerts
            pv.SetSelect(sel)
        Next
    End Sub

    ''' <summary>
    ''' Collects corners on the same position vertex that have exactly equal U,V and the same
    ''' texture name, including this corner itself once registered; returns Nothing when none match.
    ''' </summary>
    Public Function GetNeighbours() As p3dPolygonVertex()
        Dim ar() As p3dPolygonVertex = Nothing, pv As p3dPolygonVertex
        For Each pv In MyVertex.MyPolygonVertices
            If U = pv.U And V = pv.V And _
            MyPolygon.StrTextureName = pv.MyPolygon.StrTextureName Then
                If ar Is Nothing Then
                    ReDim ar(0)
                    ar(0) = pv
                Else
                    ReDim Preserve ar(ar.Length)
                    ar(ar.Length - 1) = pv
                End If
            End If
        Next pv
        Return ar
    End Function

    ''' <summary>
    ''' True only when every neighbour found by GetNeighbours is selected.
    ''' </summary>
    Public Function MapSelected() As Boolean
        Dim ar As p3dPolygonVertex() = GetNeighbours()
        MapSelected = True
        Dim pv As p3dPolygonVertex
        For Each pv In ar
            If Not pv.selected Then MapSelected = False

        Next pv

    End Function
    ''' <summary>
    ''' Position comes from the resolved vertex and the normal from iNormalIndex in the polygon's
    ''' LOD.
    ''' </summary>
    Public Function GetCustomVertex() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured
        Return New Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured(MyVertex.coords.X, MyVertex.coords.Y, MyVertex.coords.Z, MyNormal.coords.X, MyNormal.coords.Y, MyNormal.coords.Z, U, V)
    End Function
End Class
