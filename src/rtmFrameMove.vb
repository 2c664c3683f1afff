Public Class rtmFrameMove
   Public Component() As Byte ' 32 bytes
   Public ComponentName As String
   Public Transform As New matrix3d
   Public Sub Init()
      ReDim Preserve Component(31)
      Transform.Init()
   End Sub
   Public Sub SetNull()
      Transform.SetNull()
   End Sub
   Public Sub SetMove(ByVal newMove As rtmFrameMove)
      ' Copy a reference of the Move to the current Move
      Init()
      ' The byte array is shared with newMove, not copied. The matrix is copied by value below, so
      ' later matrix edits do not reach newMove.
      Component = newMove.Component
      ComponentName = newMove.ComponentName
      Transform.SetTransform(newMove.Transform)
   End Sub
   Public Function isEqualTo(ByVal Move As rtmFrameMove) As Boolean
      ' Only the matrices are compared, not names or Component bytes.
      Return Transform.isEqualTo(Move.Transform)
   End Function
   Public Sub addOffset(ByVal offset As Tcoords)
      Transform.addOffset(offset)
   End Sub
   Public Function Get2dOffset() As Tcoords
      Return Transform.Get2dOffset()
   End Function
   Public Sub SetTransform(ByVal NewTransform As matrix3d)
      Transform.SetTransform(NewTransform)
   End Sub
   ''' <summary>
   ''' Computes CurParent x RefParent^-1 x RefComp; if both parents are equal, the result is
   ''' RefComp. This Transform becomes the CurParent object itself, and RefParent is inverted in
   ''' place, so callers must pass copies.
   ''' </summary>
   Public Sub Copyrelative(ByVal CurParent As matrix3d, ByVal RefParent As matrix3d, ByVal RefComp As matrix3d)
      ' Coordinates from ComponentA in FrameA in AxisSystemA are given when passing to FrameB in AxisSystemB
      ' Change AxisSystemA to ParentA in FrameA
      ' Change AxisSystemB to ParentB in FrameA
      ' Change ComponentA from FrameA to FrameB
      ' Assumptions : RefParent and RefComp are Inverted
      ' Transformation Matrix of ParentB in FrameB : RefParent * CurParent
      ' Transformation Matrix of ComponentB in FrameB : RefParent * CurParent * RefComp
      Transform = CurParent
      RefParent.Invert()
      Transform.Multiply(RefParent)
      Transform.Multiply(RefComp)
   End Sub
   Public Sub ApplyRelativeTransform(ByVal OldMove As matrix3d, ByVal NewMove As matrix3d)
      ' Passes to a NewMove instead of the OldMove
      ' Methodology : Old and New Inverted components of frame1 -> frame2
      Dim NewTransform As New matrix3d
      ' This copy is required: Transform is overwritten next, but its old value is the last
      ' factor. The result is NewMove x OldMove^-1 x old Transform, so a Transform equal to
      ' OldMove becomes NewMove.
      NewTransform.SetTransform(Transform) ' Backup for safety
      ' ParentB = NewMove(1to2) ^ -1 * OldMove(1to2)
      ' ComponentB = OldMove(1to2) ^ -1 * NewMove(1to2) * ComponentA
      Transform.SetTransform(NewMove)
      Transform.Multiply(OldMove.GetInvert())
      Transform.Multiply(NewTransform)
   End Sub
End Class
