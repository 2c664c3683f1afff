''' <summary>
''' Matrix helpers for matrix3d.
''' </summary>
Public Module MatLib
    ''' <summary>
    ''' The inverse of a 3x4 affine matrix (rows 0 to 2, offset in column 3, last row 0 0 0 1
    ''' implied): the inverse of the linear part, and minus that inverse times the offset.
    ''' </summary>
    Public Function Inv(ByVal m(,) As Single) As Single(,)
        Dim r(2, 3) As Single
        Dim det As Double = m(0, 0) * (m(1, 1) * m(2, 2) - m(1, 2) * m(2, 1)) _
                          - m(0, 1) * (m(1, 0) * m(2, 2) - m(1, 2) * m(2, 0)) _
                          + m(0, 2) * (m(1, 0) * m(2, 1) - m(1, 1) * m(2, 0))
        Dim row, col As Integer
        For row = 0 To 2
            For col = 0 To 2
                ' The cofactor of the transposed element, taken cyclically so the sign is built in.
                r(row, col) = CSng((m((col + 1) Mod 3, (row + 1) Mod 3) * m((col + 2) Mod 3, (row + 2) Mod 3) _
                                  - m((col + 1) Mod 3, (row + 2) Mod 3) * m((col + 2) Mod 3, (row + 1) Mod 3)) / det)
            Next
        Next
        For row = 0 To 2
            r(row, 3) = -(r(row, 0) * m(0, 3) + r(row, 1) * m(1, 3) + r(row, 2) * m(2, 3))
        Next
        Return r
    End Function
End Module
