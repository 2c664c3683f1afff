' A plain stand-in for Managed DirectX (namespace Microsoft.DirectX), the Windows-only renderer
' that no registry serves. Matrices and vectors compute; nothing is drawn.
Namespace Microsoft.DirectX

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX
            Y = valueY
            Z = valueZ
        End Sub
    End Structure

    ''' <summary>A 4x4 matrix for row vectors: a point p is transformed as p * M.</summary>
    Public Structure Matrix
        Public M11 As Single, M12 As Single, M13 As Single, M14 As Single
        Public M21 As Single, M22 As Single, M23 As Single, M24 As Single
        Public M31 As Single, M32 As Single, M33 As Single, M34 As Single
        Public M41 As Single, M42 As Single, M43 As Single, M44 As Single

        Public Shared ReadOnly Property Identity() As Matrix
            Get
                Return FromRows(New Single(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}})
            End Get
        End Property

        Private Shared Function FromRows(ByVal m As Single(,)) As Matrix
            Dim r As New Matrix
            r.SetRows(m)
            Return r
        End Function

        Private Sub SetRows(ByVal m As Single(,))
            M11 = m(0, 0) : M12 = m(0, 1) : M13 = m(0, 2) : M14 = m(0, 3)
            M21 = m(1, 0) : M22 = m(1, 1) : M23 = m(1, 2) : M24 = m(1, 3)
            M31 = m(2, 0) : M32 = m(2, 1) : M33 = m(2, 2) : M34 = m(2, 3)
            M41 = m(3, 0) : M42 = m(3, 1) : M43 = m(3, 2) : M44 = m(3, 3)
        End Sub

        Private Function ToRows() As Single(,)
            Return New Single(,) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
        End Function

        ''' <summary>Me = Me * other: other's transform follows this one.</summary>
        Public Sub Multiply(ByVal other As Matrix)
            Dim a As Single(,) = ToRows(), b As Single(,) = other.ToRows()
            Dim c(3, 3) As Single
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        c(i, j) += a(i, k) * b(k, j)
                    Next
                Next
            Next
            SetRows(c)
        End Sub

        Public Shared Function RotationX(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Return FromRows(New Single(,) {{1, 0, 0, 0}, {0, c, s, 0}, {0, -s, c, 0}, {0, 0, 0, 1}})
        End Function

        Public Shared Function RotationY(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Return FromRows(New Single(,) {{c, 0, -s, 0}, {0, 1, 0, 0}, {s, 0, c, 0}, {0, 0, 0, 1}})
        End Function

        Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Return FromRows(New Single(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {x, y, z, 1}})
        End Function

        ''' <summary>A left-handed view matrix looking from eye at target.</summary>
        Public Shared Function LookAtLH(ByVal eye As Vector3, ByVal target As Vector3, ByVal up As Vector3) As Matrix
            Dim z As Vector3 = Normalize(New Vector3(target.X - eye.X, target.Y - eye.Y, target.Z - eye.Z))
            Dim x As Vector3 = Normalize(Cross(up, z))
            Dim y As Vector3 = Cross(z, x)
            Return FromRows(New Single(,) {{x.X, y.X, z.X, 0}, {x.Y, y.Y, z.Y, 0}, {x.Z, y.Z, z.Z, 0},
                                           {-Dot(x, eye), -Dot(y, eye), -Dot(z, eye), 1}})
        End Function

        ''' <summary>A left-handed perspective projection.</summary>
        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znear As Single, ByVal zfar As Single) As Matrix
            Dim h As Single = CSng(1 / Math.Tan(fieldOfViewY / 2))
            Dim w As Single = h / aspectRatio
            Return FromRows(New Single(,) {{w, 0, 0, 0}, {0, h, 0, 0}, {0, 0, zfar / (zfar - znear), 1},
                                           {0, 0, -znear * zfar / (zfar - znear), 0}})
        End Function

        ''' <summary>A right-handed orthogonal projection of a width x height view.</summary>
        Public Shared Function OrthoRH(ByVal width As Single, ByVal height As Single, ByVal znear As Single, ByVal zfar As Single) As Matrix
            Return FromRows(New Single(,) {{2 / width, 0, 0, 0}, {0, 2 / height, 0, 0}, {0, 0, 1 / (znear - zfar), 0},
                                           {0, 0, znear / (znear - zfar), 1}})
        End Function

        Private Shared Function Cross(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        Private Shared Function Dot(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        Private Shared Function Normalize(ByVal a As Vector3) As Vector3
            Dim l As Single = CSng(Math.Sqrt(Dot(a, a)))
            If l = 0 Then Return a
            Return New Vector3(a.X / l, a.Y / l, a.Z / l)
        End Function
    End Structure

End Namespace
