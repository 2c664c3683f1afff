' PLACEHOLDER: to be written (issue 3)
Public Module Shapes2d
    Public Function PolyContainsPoint(ByVal poly() As Point, ByVal pt As Point) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function GetAngleFromHoriz(ByVal pt As Point) As Single
        Throw New NotImplementedException
    End Function
    Public Function GetPtDistance(ByVal a As Point, ByVal b As Point) As Single
        Throw New NotImplementedException
    End Function
End Module
