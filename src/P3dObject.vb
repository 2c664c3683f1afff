''' <summary>
''' Gathers a connected piece of mesh, in which addPolygon and addVertex call each other to walk
''' from a polygon to its vertices and from a vertex to its polygons, so one call collects
''' everything reachable. The MyObject back-reference marks items already taken and ends the
''' recursion. SetSelect then passes the selection to every gathered item.
''' </summary>
Public Class p3dObject
    Public MyVertices() As p3dVertex
    Public MyPolygons() As p3dPolygon

    Public selected As Boolean = False

    Private Sub addVertex(ByRef vertex As p3dVertex)
        If vertex.MyObject Is Nothing Then
            If MyVertices Is Nothing Then
                ReDim MyVertices(0)
                MyVertices(0) = vertex
            Else
                ' Each add grows the array by one, so entries keep the order in which the walk
                ' reaches them.
                ReDim Preserve MyVertices(MyVertices.Length)
                MyVertices(MyVertices.Length - 1) = vertex
            End If
            vertex.MyObject = Me

            For i As Integer = 0 To vertex.MyPolygons.Length - 1
                addPolygon(vertex.MyPolygons(i))
            Next
        End If
    End Sub
    Public Sub addPolygon(ByRef polygon As p3dPolygon)
        If polygon.MyObject Is Nothing Then
            If MyPolygons Is Nothing Then
                ReDim MyPolygons(0)
                MyPolygons(0) = polygon
            Else
                ReDim Preserve MyPolygons(MyPolygons.Length)
                MyPolygons(MyPolygons.Length - 1) = polygon
            End If
            polygon.MyObject = Me

            For i As Integer = 0 To polygon.MyVertices.Length - 1
                addVertex(polygon.MyVertices(i))
            Next
        End If
    End Sub
    Public Sub SetSelect(ByVal sel As Boolean)
        selected = sel
        ' Needs addPolygon to have run first, since both arrays stay Nothing until an item is
        ' added.
        For i As Integer = 0 To MyVertices.Length - 1
            MyVertices(i).SetSelect(sel)
        Next
        For i As Integer = 0 To MyPolygons.Length - 1
            MyPolygons(i).SetSelect(sel)
        Next
    End Sub
End Class
