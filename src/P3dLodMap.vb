''' <summary>
''' Groups the polygons of one level of detail that share a texture name into faces, in the order
''' they are found; the name "&lt;unmapped&gt;" selects polygons whose texture name is empty.
''' </summary>
Public Class P3dLodMap
    Public strTextureName As String
    Public faces() As p3dPolygon

    Public MyLod As P3dLod
    Public Sub init(ByVal Lod As P3dLod, ByVal tex As String, ByRef P3dlod As P3dLod)
        Dim i As Integer
        Dim temp As String = tex
        strTextureName = tex
        If temp = "<unmapped>" Then temp = ""
        For i = 0 To Lod.iPolygonCount - 1
            If Lod.Polygons(i).StrTextureName = temp Then
                If faces Is Nothing Then
                    ReDim faces(0)
                Else
                    ReDim Preserve faces(faces.Length)
                End If
                faces(faces.Length - 1) = Lod.Polygons(i)
            End If
        Next

        MyLod = P3dlod
    End Sub
End Class
