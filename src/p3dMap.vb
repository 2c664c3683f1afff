''' <summary>
''' Groups the lods that share one texture file name: init starts the list with a first lod and
''' addLod appends more.
''' </summary>
Public Class P3dMap
    Public Filename As String
    Public lods() As P3dLod
    Public p3d As p3d

    Sub init(ByVal tex As String, ByRef lod As P3dLod, ByRef p3d As p3d)
        ReDim lods(0)
        Me.Filename = tex
        lods(0) = lod
        Me.p3d = p3d
    End Sub

    Sub addLod(ByVal lod As P3dLod)
        ReDim Preserve lods(lods.Length)
        lods(lods.Length - 1) = lod
    End Sub
End Class
