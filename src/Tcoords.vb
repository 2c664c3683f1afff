''' <summary>
''' The coordinates of a vertex, normal, pivot or offset.
''' </summary>
Public Class Tcoords
    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Sub ReadFromFile(ByVal br As System.IO.BinaryReader)
        X = br.ReadSingle
        Y = br.ReadSingle
        Z = br.ReadSingle
    End Sub
    Public Sub WriteToFile(ByVal bw As System.IO.BinaryWriter)
        bw.Write(X)
        bw.Write(Y)
        bw.Write(Z)
    End Sub
    Public Sub Copy(ByVal coords As Tcoords)
        X = coords.X
        Y = coords.Y
        Z = coords.Z
    End Sub
    ''' <summary>
    ''' Transforms the point by the 3x4 matrix: the linear part times the point, plus the offset.
    ''' </summary>
    Public Sub Multiply(ByVal mat As matrix3d)
        Dim t(,) As Single = mat.Transform
        Dim newX As Single = t(0, 0) * X + t(0, 1) * Y + t(0, 2) * Z + t(0, 3)
        Dim newY As Single = t(1, 0) * X + t(1, 1) * Y + t(1, 2) * Z + t(1, 3)
        Dim newZ As Single = t(2, 0) * X + t(2, 1) * Y + t(2, 2) * Z + t(2, 3)
        X = newX
        Y = newY
        Z = newZ
    End Sub
    ''' <summary>
    ''' Moves toward coords by the fraction factor: 1 takes coords, 0.5 the middle.
    ''' </summary>
    Public Sub AddWeightedCoord(ByVal coords As Tcoords, ByVal factor As Single)
        X += (coords.X - X) * factor
        Y += (coords.Y - Y) * factor
        Z += (coords.Z - Z) * factor
    End Sub
    Public Function IsNull() As Boolean
        Return X = 0 AndAlso Y = 0 AndAlso Z = 0
    End Function
    Public Sub setnull()
        X = 0
        Y = 0
        Z = 0
    End Sub
    Public Sub invert()
        X = -X
        Y = -Y
        Z = -Z
    End Sub
    Public Sub SetAverage(ByVal a As Tcoords, ByVal b As Tcoords)
        X = (a.X + b.X) / 2
        Y = (a.Y + b.Y) / 2
        Z = (a.Z + b.Z) / 2
    End Sub
End Class
