''' <summary>
''' Holds one normal vector as Tcoords tied to its level of detail; reading and writing leave the
''' byte layout to Tcoords, and Copy builds new coordinates from another normal.
''' </summary>
Public Class p3dNormal
    Public coords As Tcoords

    Public MyLod As P3dLod

    Public Sub ReadFromFile(ByRef P3dReader As System.IO.BinaryReader, ByRef lod As P3dLod)
        coords = New Tcoords
        coords.ReadFromFile(P3dReader)
        MyLod = lod
    End Sub

    Public Sub Copy(ByRef Normal As p3dNormal, ByRef lod As P3dLod)
        coords = New Tcoords
        coords.Copy(Normal.coords)
        MyLod = lod
    End Sub

    Public Sub WriteToFile(ByRef P3dWriter As System.IO.BinaryWriter)
        coords.WriteToFile(P3dWriter)
    End Sub
End Class
