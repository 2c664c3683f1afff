Imports System.Math

''' <summary>
''' Plane geometry on screen points, in the picture box's coordinates (y pointing down).
''' </summary>
Public Module Shapes2d

    ''' <summary>
    ''' True when pt lies inside the outline poly (even-odd rule), e.g. a click inside a face.
    ''' The outline may be open or closed: the last point is joined back to the first.
    ''' </summary>
    Public Function PolyContainsPoint(ByVal poly() As Point, ByVal pt As Point) As Boolean
        Dim inside As Boolean = False
        Dim j As Integer = poly.Length - 1
        For i As Integer = 0 To poly.Length - 1
            ' Counts the edges crossed by a ray going right from pt.
            If (poly(i).Y > pt.Y) <> (poly(j).Y > pt.Y) Then
                If pt.X < poly(i).X + (pt.Y - poly(i).Y) * CDbl(poly(j).X - poly(i).X) / (poly(j).Y - poly(i).Y) Then
                    inside = Not inside
                End If
            End If
            j = i
        Next
        Return inside
    End Function

    ''' <summary>
    ''' Angle in degrees (0 to 360) of the vector pt from the horizontal, measured as GDI+
    ''' measures it: y points down, so angles grow clockwise on screen, e.g. (0, 10) gives 90.
    ''' </summary>
    Public Function GetAngleFromHoriz(ByVal pt As Point) As Single
        Dim angle As Double = Atan2(pt.Y, pt.X) * 180 / PI
        If angle < 0 Then angle += 360
        Return angle
    End Function

    ''' <summary>
    ''' Distance between two points, e.g. (0, 0) and (3, 4) give 5.
    ''' </summary>
    Public Function GetPtDistance(ByVal a As Point, ByVal b As Point) As Single
        Return Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
    End Function

End Module
