''' <summary>
''' Gathers a connected patch of polygons by walking polygon corners rather than shared positions.
''' addPolygon takes a polygon's corners, and addVertex moves on to the polygons of the neighbours
''' that GetNeighbours returns for each corner. The MyMapObject back-reference marks items already
''' taken, which ends the mutual recursion. Clear drops those marks so that the items can be
''' gathered again, and SetSelect passes the selection to the whole collection.
''' </summary>
Public Class p3dMapObject
    Public MyVertice() As p3dPolygonVertex
    Public MyPolygons() As p3dPolygon

    Public selected As Boolean = False

    Private Sub addVertex(ByRef vertex As p3dPolygonVertex)
        Try
            If vertex.MyMapObject Is Nothing Then
                If MyVertice Is Nothing Then
                    ReDim MyVertice(0)
                    MyVertice(0) = vertex
                Else
                    ReDim Preserve MyVertice(MyVertice.Length)
                    MyVertice(MyVertice.Length - 1) = vertex
                End If
                vertex.MyMapObject = Me

                Dim neighb() As p3dPolygonVertex = vertex.GetNeighbours()
                For Each v As p3dPolygonVertex In neighb
                    addPolygon(v.MyPolygon)
                Next

            End If
        Catch ex As Exception
            ' The error is shown and then swallowed, so the walk stops on this branch, the
            ' collection may be partial, and the caller carries on.
            MsgBox("Error P3dMapObject.addVertex: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub
    Public Sub addPolygon(ByRef polygon As p3dPolygon)
        Try
            If polygon.MyMapObject Is Nothing Then
                If MyPolygons Is Nothing Then
                    ReDim MyPolygons(0)
                    MyPolygons(0) = polygon
                Else
                    ReDim Preserve MyPolygons(MyPolygons.Length)
                    MyPolygons(MyPolygons.Length - 1) = polygon
                End If
                polygon.MyMapObject = Me

                For i As Integer = 0 To polygon.iVertexCount - 1
                    ' A corner with no linked shared vertex is reported with its corner index, the
                    ' vertex count and the vertex index, and it is still added.
                    If polygon.Vertice(i).MyVertex Is Nothing Then
                        MsgBox(i & ":" & polygon.iVertexCount & "  " & polygon.Vertice(i).iVertexIndex)
                    End If

                    addVertex(polygon.Vertice(i))

                Next
            End If
        Catch ex As Exception
            MsgBox("Error P3dMapObject.addPolygon: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub
    Public Sub SetSelect(ByVal sel As Boolean)
        selected = sel
        For i As Integer = 0 To MyVertice.Length - 1
            MyVertice(i).SetSelect(sel)
        Next
        For i As Integer = 0 To MyPolygons.Length - 1
            MyPolygons(i).SetSelect(sel)
        Next
    End Sub

    Sub Clear()
        ' Clear only removes the marks; both arrays keep their entries.
        For Each v As p3dPolygonVertex In MyVertice
            v.MyMapObject = Nothing
        Next
        For Each p As p3dPolygon In MyPolygons
            p.MyMapObject = Nothing
        Next
    End Sub

End Class
