''' <summary>
''' Holds a 3x4 affine transform in Transform(row, column): columns 0 to 2 are the 3x3 linear part
''' and column 3 is the translation. A new instance has no array until Init, SetTransform or a Set*
''' builder runs; each of these calls Init to allocate the 3x4 array and reset it to identity.
''' Multiply composes by right-multiplication, so SetRotation's product Rz·Ry·Rx turns a point about
''' X first. Invert hands the array to MatLib.Inv, and GetInvert does the same on a copy. GetScale,
''' GetTranslation and GetRotation read the parts back, with GetRotation using GetAngle to match a
''' sine and cosine to one angle.
''' </summary>
Public Class matrix3d ' Actually a 3x4 Matrix
   Public Transform(,) As Single
   Public Sub Init()
      ' ReDim Preserve keeps any old values, but SetNull then overwrites all twelve entries, so
      ' Init always leaves an identity matrix with zero translation.
      ReDim Preserve Transform(2, 3)
      SetNull()
   End Sub
   Public Sub SetNull()
      ' Init transformation matrix
      Dim RowsIndex As Integer
      Dim ColumnsIndex As Integer
      For RowsIndex = 0 To 2
         For ColumnsIndex = 0 To 3
            ' No row index reaches 3, so the translation column is always zeroed and only the
            ' three 3x3 diagonal entries become 1.
            If (RowsIndex = ColumnsIndex) Then
               Transform(RowsIndex, ColumnsIndex) = 1 ' Set diagonal entry to 1 (Unit Matrix)
            Else
               Transform(RowsIndex, ColumnsIndex) = 0
            End If
         Next
      Next
   End Sub
   ''' <summary>
   ''' Replaces Transform with Transform·Mat, treating both as 4x4 affine matrices with an implicit
   ''' bottom row of 0 0 0 1. Entry (r,c) is row r of this matrix dotted with column c of Mat.
   ''' Results go into a fresh array, so reading Transform while building is harmless and Mat may be
   ''' Me.
   ''' </summary>
   Public Sub Multiply(ByVal Mat As matrix3d)
      ' Multiplies this matrix by another one
      Dim RowsIndex As Integer = 0
      Dim ColumnsIndex As Integer = 0
      Dim NewTransform(2, 3) As Single
      Dim OldMatrix(,) As Single
      Dim NewMatrix(,) As Single
      OldMatrix = Mat.Transform
      NewMatrix = Transform
      For RowsIndex = 0 To 2
         For ColumnsIndex = 0 To 2
            NewTransform(RowsIndex, ColumnsIndex) = OldMatrix(0, ColumnsIndex) * NewMatrix(RowsIndex, 0) + OldMatrix(1, ColumnsIndex) * NewMatrix(RowsIndex, 1) + OldMatrix(2, ColumnsIndex) * NewMatrix(RowsIndex, 2)
         Next
         ' After the inner For loop ColumnsIndex holds 3, so this writes the translation column.
         ' It is this matrix's 3x3 part applied to Mat's translation, plus this matrix's own
         ' translation. Changing the inner loop's bound would move this write.
         NewTransform(RowsIndex, ColumnsIndex) = OldMatrix(0, 3) * NewMatrix(RowsIndex, 0) + OldMatrix(1, 3) * NewMatrix(RowsIndex, 1) + OldMatrix(2, 3) * NewMatrix(RowsIndex, 2) + NewMatrix(RowsIndex, 3)
      Next
      ' Transform now points at the new array, and any other holder of the old array keeps the old
      ' values.
      Transform = NewTransform
   End Sub
   Public Sub Invert()
      ' The array returned by MatLib.Inv replaces Transform outright.
      Transform = MatLib.Inv(Transform)
   End Sub
   Public Function GetInvert() As matrix3d
      ' The copy is inverted, so this matrix is left unchanged.
      Dim newmat As matrix3d = New matrix3d
      newmat.SetTransform(Me)
      newmat.Invert()
      Return newmat
   End Function
   Public Sub addOffset(ByVal offset As Tcoords)
      Transform(0, 3) = Transform(0, 3) + offset.X
      Transform(1, 3) = Transform(1, 3) + offset.Y
      Transform(2, 3) = Transform(2, 3) + offset.Z
   End Sub
   Public Sub setOffset(ByVal offset As Tcoords)
      Transform(0, 3) = offset.X
      Transform(1, 3) = offset.Y
      Transform(2, 3) = offset.Z
   End Sub
   ''' <summary>
   ''' Only the X and Z translation are kept; Y is always zero in the result.
   ''' </summary>
   Public Function Get2dOffset() As Tcoords
      Dim coord As New Tcoords
      coord.X = Transform(0, 3)
      coord.Y = 0
      coord.Z = Transform(2, 3)
      Return coord
   End Function

   Public Sub SetTransform(ByVal NewTransform As matrix3d)
      ' Sets the Transform matrix to the values of another matrix3d object (not a reference)
      Dim RowsIndex As Integer
      Dim ColumnsIndex As Integer
      ' Init allocates the array first, so a newly created instance can be the target.
      Init()
      For RowsIndex = 0 To 2
         For ColumnsIndex = 0 To 3
            Transform(RowsIndex, ColumnsIndex) = NewTransform.Transform(RowsIndex, ColumnsIndex)
         Next
      Next
   End Sub
   Public Sub SetTranslation(ByVal Coords As Tcoords)
      ' Sets a translation matrix
      Init()
      Transform(0, 3) = Coords.X
      Transform(1, 3) = Coords.Y
      Transform(2, 3) = Coords.Z
   End Sub
   Public Sub SetScale(ByVal Coords As Tcoords)
      ' Sets a scale matrix
      Init()
      Transform(0, 0) = Coords.X
      Transform(1, 1) = Coords.Y
      Transform(2, 2) = Coords.Z
   End Sub
   Public Sub SetRotation(ByVal Coords As Tcoords)
      ' Sets a rotation matrix ( rotations have to be in radians )
      Init()
      Dim xmat As matrix3d = New matrix3d
      Dim ymat As matrix3d = New matrix3d
      Dim zmat As matrix3d = New matrix3d
      ' X Axis
      xmat.Init()
      xmat.Transform(1, 1) = System.Math.Cos(Coords.X)
      xmat.Transform(1, 2) = -1 * System.Math.Sin(Coords.X)
      xmat.Transform(2, 1) = System.Math.Sin(Coords.X)
      xmat.Transform(2, 2) = System.Math.Cos(Coords.X)
      ' Y Axis
      ymat.Init()
      ymat.Transform(0, 0) = System.Math.Cos(Coords.Y)
      ymat.Transform(0, 2) = System.Math.Sin(Coords.Y)
      ymat.Transform(2, 0) = -1 * System.Math.Sin(Coords.Y)
      ymat.Transform(2, 2) = System.Math.Cos(Coords.Y)
      ' Z Axis
      zmat.Init()
      zmat.Transform(0, 0) = System.Math.Cos(Coords.Z)
      zmat.Transform(0, 1) = -1 * System.Math.Sin(Coords.Z)
      zmat.Transform(1, 0) = System.Math.Sin(Coords.Z)
      zmat.Transform(1, 1) = System.Math.Cos(Coords.Z)
      ' ZYX Order
      Multiply(zmat)
      Multiply(ymat)
      Multiply(xmat)
   End Sub
   Public Function GetScale() As Tcoords
      ' Returns the Scale part of the matrix
      Dim Coords As New Tcoords
      ' Each component is the length of one row of the 3x3 part, and translation plays no part. So
      ' SetScale(2,3,4) reads back as (2,3,4), and any pure rotation reads back as (1,1,1).
      Coords.X = System.Math.Sqrt(System.Math.Pow(Transform(0, 0), 2) + System.Math.Pow(Transform(0, 1), 2) + System.Math.Pow(Transform(0, 2), 2))
      Coords.Y = System.Math.Sqrt(System.Math.Pow(Transform(1, 0), 2) + System.Math.Pow(Transform(1, 1), 2) + System.Math.Pow(Transform(1, 2), 2))
      Coords.Z = System.Math.Sqrt(System.Math.Pow(Transform(2, 0), 2) + System.Math.Pow(Transform(2, 1), 2) + System.Math.Pow(Transform(2, 2), 2))
      Return Coords
   End Function
   Public Function GetTranslation() As Tcoords
      ' Returns the Translation part of the matrix
      Dim Coords As New Tcoords
      Coords.X = Transform(0, 3)
      Coords.Y = Transform(1, 3)
      Coords.Z = Transform(2, 3)
      Return Coords
   End Function
   Public Function GetAngle(ByVal Cos As Single, ByVal Sin As Single) As Single
      ' Returns an angle comprised between PI and -PI radians based on its Sine and Cosine.
      Dim CosAngle() As Single ' [0..PI] in radians
      Dim SinAngle() As Single ' [-PI/2..PI/2] in radians
      Dim CurDelta As Single
      Dim BestDelta As Single
      Dim indexSin As Integer
      Dim indexCos As Integer
      Dim Precision As Integer = 6
      Dim curAngle As Single
      ' Acos gives the cosine candidates ±a, and Asin gives s together with π−s or −π−s. The loop
      ' keeps the cosine candidate closest to any sine candidate, with a later tie winning because
      ' of <=. Rounding the inputs to six decimals pulls values a hair past ±1 back into the
      ' domain of Acos and Asin.
      ReDim CosAngle(1)
      CosAngle(0) = System.Math.Acos(System.Math.Round(Cos, Precision))
      CosAngle(1) = -1 * CosAngle(0)
      ReDim SinAngle(1)
      SinAngle(0) = System.Math.Asin(System.Math.Round(Sin, Precision))
      If (SinAngle(0) >= 0) Then
         SinAngle(1) = System.Math.Round(System.Math.PI, Precision) - SinAngle(0)
      Else
         SinAngle(1) = System.Math.Round(-System.Math.PI, Precision) - SinAngle(0)
      End If
      ' Example: Cos −1 and Sin 0 give cosine candidates π and −π and sine candidates 0 and
      ' 3.141593. π pairs with 3.141593 at a delta near zero, so π is returned.
      BestDelta = 9999
      CurDelta = 0
      For indexSin = 0 To 1
         For indexCos = 0 To 1
            CurDelta = System.Math.Abs(CosAngle(indexSin) - SinAngle(indexCos))
            If (CurDelta <= BestDelta) Then
               BestDelta = CurDelta
               curAngle = CosAngle(indexSin)
            End If
         Next
      Next
      ' When even the best pair is more than 0.01 apart, 9999 is returned as a no-match value,
      ' which GetRotation checks for.
      If (System.Math.Abs(System.Math.Round(BestDelta, 2)) > 0.01) Then
         curAngle = 9999
      End If
      Return curAngle
   End Function
   Public Function GetRotation() As Tcoords
      ' Returns the Rotation part of the matrix (rotations returned as radians [-PI .. PI])
      Dim RotAngles As New Tcoords
      Dim scale As New Tcoords
      Dim NewMat(,) As Single ' Transform matrix with scaling cancelled
      Dim KSin As Single ' Sine of Y axis rotation ( between -PI/2 and PI/2 radians )
      Dim KCos As Single ' Cosine of Y axis rotation
      Dim YAngleSin() As Single
      Dim YAngleCos() As Single
      Dim XAngle() As Single
      Dim ZAngle() As Single
      Dim BestDelta As Single
      Dim curAngle As Single
      Dim Pi As Single
      Dim oIndex As Integer
      Dim iIndex As Integer
      Dim XAngleError As Integer
      Dim ZAngleError As Integer
      ' Each row of the 3x3 part is divided by its own length from GetScale before any angle is
      ' read.
      scale.Copy(GetScale())
      ReDim NewMat(2, 2)
      For oIndex = 0 To 2
         For iIndex = 0 To 2
            Select Case oIndex
               Case 0
                  NewMat(oIndex, iIndex) = Transform(oIndex, iIndex) / scale.X
               Case 1
                  NewMat(oIndex, iIndex) = Transform(oIndex, iIndex) / scale.Y
               Case 2
                  NewMat(oIndex, iIndex) = Transform(oIndex, iIndex) / scale.Z
            End Select

         Next
      Next
      Pi = System.Math.PI

      ' CALCULATES ROTATION AROUND Y AXIS
      KSin = -1 * NewMat(2, 0)
      Select Case KSin
         Case 0 ' Determinant null
            ReDim YAngleCos(1)
            YAngleCos(0) = 1 ' The only suitable cosine is 1
            YAngleCos(1) = -1
         Case 1, -1 ' Determinant once only
            KCos = 0
         Case Else
      End Select
      ReDim YAngleSin(1)
      ReDim XAngle(1)
      ReDim ZAngle(1)
      ' In the Rz·Ry·Rx layout that SetRotation builds, entry (2,0) is −sin Y, so KSin is sin Y.
      ' Asin gives one Y, and π−Y (or −π−Y for a negative value) is the other Y with the same
      ' sine.
      YAngleSin(0) = System.Math.Asin(KSin)
      If YAngleSin(0) >= 0 Then
         YAngleSin(1) = Pi - YAngleSin(0)
      Else
         YAngleSin(1) = -Pi - YAngleSin(0)
      End If

      ' Calculates rotation around X axis
      For iIndex = 0 To 1
         ' With cos Y divided out, row 2 gives cos X and sin X, and column 0 gives cos Z and sin
         ' Z. Each Y candidate therefore yields its own X and Z, or 9999 where GetAngle finds no
         ' match.
         XAngle(iIndex) = GetAngle(Transform(2, 2) / scale.Z / Math.Cos(YAngleSin(iIndex)), Transform(2, 1) / scale.Z / Math.Cos(YAngleSin(iIndex)))
         If XAngle(iIndex) = 9999 Then
            XAngleError = 1
         End If
      Next
      ' Calculates rotation around Z axis
      For iIndex = 0 To 1
         ZAngle(iIndex) = GetAngle(Transform(0, 0) / scale.X / System.Math.Cos(YAngleSin(iIndex)), Transform(1, 0) / scale.Y / System.Math.Cos(YAngleSin(iIndex)))
         If ZAngle(iIndex) = 9999 Then
            ZAngleError = 1
         End If
      Next

      curAngle = 0
      BestDelta = 99999
      ' The triple with the smallest sum of absolute angles wins, the second one on a tie, and a
      ' 9999 makes its triple lose. Example: a pure Y turn of 0.5 gives (0, 0.5, 0) with sum 0.5
      ' against (π, 2.64, π), so the first triple is kept.
      For iIndex = 0 To 1
         curAngle = System.Math.Abs(XAngle(iIndex)) + System.Math.Abs(YAngleSin(iIndex)) + System.Math.Abs(ZAngle(iIndex))
         If curAngle <= BestDelta Then
            BestDelta = curAngle
            RotAngles.X = XAngle(iIndex)
            RotAngles.Y = YAngleSin(iIndex)
            RotAngles.Z = ZAngle(iIndex)
         End If
      Next
      Return RotAngles
   End Function
   Public Function isEqualTo(ByVal matrix As matrix3d) As Boolean
      Dim iIndex As Integer
      Dim jIndex As Integer
      ' All twelve entries, translation included, are rounded to three decimals before comparing,
      ' and the loops stop at the first mismatch. So 1.0002 equals 1.0, but 0.0004 and 0.0006
      ' differ because they round to 0.000 and 0.001.
      Dim Precision As Integer = 3
      isEqualTo = True
      iIndex = 0
      While (isEqualTo And iIndex <= 2)
         jIndex = 0
         While (isEqualTo And jIndex <= 3)
            If (System.Math.Round(matrix.Transform(iIndex, jIndex), Precision) <> System.Math.Round(Transform(iIndex, jIndex), Precision)) Then
               isEqualTo = False
            End If
            jIndex = jIndex + 1
         End While
         iIndex = iIndex + 1
      End While
   End Function
End Class
