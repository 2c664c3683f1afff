Imports P3dUnwrap

Public Class Shapes2dTests
    <Fact>
    Public Sub PolyContainsPointTellsInsideFromOutside()
        ' An open outline (last point not repeated), as CallSelection passes a face.
        Dim square() As Point = {New Point(10, 10), New Point(50, 10), New Point(50, 50), New Point(10, 50)}
        Assert.True(Shapes2d.PolyContainsPoint(square, New Point(30, 30)))
        Assert.False(Shapes2d.PolyContainsPoint(square, New Point(60, 30)))
        Assert.False(Shapes2d.PolyContainsPoint(square, New Point(30, 5)))
        ' An L shape: the notch is outside though it lies within the bounds.
        Dim ell() As Point = {New Point(0, 0), New Point(40, 0), New Point(40, 10), New Point(10, 10), New Point(10, 40), New Point(0, 40)}
        Assert.True(Shapes2d.PolyContainsPoint(ell, New Point(5, 30)))
        Assert.False(Shapes2d.PolyContainsPoint(ell, New Point(30, 30)))
    End Sub

    <Fact>
    Public Sub AnglesGrowClockwiseOnScreenLikeGdiAndDistanceIsEuclidean()
        ' y points down, so (0, 10) is below the centre: 90 degrees, as AddPie draws it.
        Assert.Equal(0, Shapes2d.GetAngleFromHoriz(New Point(10, 0)), 3)
        Assert.Equal(45, Shapes2d.GetAngleFromHoriz(New Point(10, 10)), 3)
        Assert.Equal(90, Shapes2d.GetAngleFromHoriz(New Point(0, 10)), 3)
        Assert.Equal(180, Shapes2d.GetAngleFromHoriz(New Point(-10, 0)), 3)
        Assert.Equal(270, Shapes2d.GetAngleFromHoriz(New Point(0, -10)), 3)
        Assert.Equal(315, Shapes2d.GetAngleFromHoriz(New Point(10, -10)), 3)
        Assert.Equal(5, Shapes2d.GetPtDistance(New Point(1, 1), New Point(4, 5)), 3)
    End Sub
End Class
