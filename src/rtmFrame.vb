' Holds one animation frame: a time plus one rtmFrameMove per component, each carrying a name and
' a matrix3d. Its methods edit those matrices by component name and keep each component's
' descendants, as given by a LinkProfile, attached. Lookups go through SelectComponent, and
' GetTransform returns the move's own matrix object, so callers copy it with SetTransform whenever
' they need the old value after a change. Each edit builds the component's new matrix, stores it,
' then passes the old and new matrices to ApplyRelativeTransform, which left-multiplies every
' descendant by new·old⁻¹. Generate chains Rotate, ReScale and Translate to move each component
' that differs between two other frames toward their average.
Option Strict Off
Option Explicit On
Public Class rtmFrame
   Public Time As Single
   Public Moves() As rtmFrameMove
   Public Sub Init(ByVal ComponentCount As Integer)
      ' Every slot is then filled with a fresh, initialised move, so nothing earlier is kept; a
      ' count of 0 leaves an empty array.
      ReDim Preserve Moves(ComponentCount - 1)
      For index As Integer = 0 To ComponentCount - 1
         Moves(index) = New rtmFrameMove
         Moves(index).Init()
      Next
   End Sub
   Public Sub Setnull()
      Dim index As Integer
      ' Every move's matrix returns to identity; Moves must already exist, as Init or SetFrame
      ' makes it.
      For index = 0 To Moves.Length - 1
         Moves(index).SetNull()
      Next
   End Sub
   Public Sub SetFrame(ByVal NewFrame As rtmFrame)
      Time = NewFrame.Time
      ' New moves are built, and SetMove copies each name and matrix by value, so later matrix
      ' edits on either frame do not reach the other. SetMove takes the Component byte array by
      ' reference, so that array stays shared.
      ReDim Moves(NewFrame.Moves.Length - 1)
      For index As Integer = 0 To NewFrame.Moves.Length - 1
         Moves(index) = New rtmFrameMove
         Moves(index).Init()
         Moves(index).SetMove(NewFrame.Moves(index))
      Next
   End Sub
   Public Function isEqualTo(ByVal Frame As rtmFrame) As Boolean
      Dim indexFrameMove As Integer
      Dim isEqualFrame As Boolean = True
      indexFrameMove = 0
      ' Moves are paired by position over this frame's length only, so Frame needs at least as
      ' many moves. Names and Time are not compared, and matrices match at three decimals.
      While (indexFrameMove <= Moves.Length - 1 And isEqualFrame)
         If (Moves(indexFrameMove).isEqualTo(Frame.Moves(indexFrameMove)) = False) Then
            isEqualFrame = False
         End If
         indexFrameMove = indexFrameMove + 1
      End While
      Return isEqualFrame
   End Function
   Public Sub AddOffset(ByVal offset As Tcoords)
      Dim index As Integer
      ' Every move's translation gets the same offset, regardless of the link hierarchy.
      For index = 0 To Moves.Length - 1
         Moves(index).addOffset(offset)
      Next
   End Sub
   Public Function Get2Doffset(ByVal Linking As LinkProfiles) As Tcoords
      Dim offset As New Tcoords
      Dim index As Integer
      index = SelectComponent(Linking.CenterOn)
      ' A centre component missing from this frame gives no offset.
      If index = -1 Then Return offset
      ' The result carries the centre component's X and Z translation, with Y set to zero.
      Return Moves(index).Get2dOffset()
   End Function
   Public Function SelectComponent(ByVal componentName As String) As Integer
      Dim index As Integer = 0
      Dim found As Boolean = False
      ' Linear search by exact name, where the first of any duplicate names wins. A miss shows a
      ' message box and returns -1, which SetTransform, GetTransform and Get2Doffset test for.
      While (index < Moves.Length And found = False)
         If (Moves(index).ComponentName = componentName) Then
            found = True
         Else
            index = index + 1
         End If
      End While
      If found = False Then
         MsgBox("Error Class rtmFrame.selectComponent : " & componentName & " not found")
         index = -1
      End If
      Return index
   End Function
   Public Sub SortMoves(ByVal Compnames() As String)
      ' Sort moves into the order given by LinkProfileName.Component
      Dim iMove As Integer
      Dim Found As Boolean = True
      Dim tmpFrame As rtmFrame
      Dim SelectedMovePos As Integer
      iMove = 0
      ' Compnames must hold at least as many names as there are moves. This loop only checks
      ' whether the moves already follow Compnames; if they do, nothing is copied.
      While (Found = True And iMove < Moves.Length)
         If (Moves(iMove).ComponentName = Compnames(iMove)) Then
            iMove = iMove + 1
         Else
            Found = False
         End If
      End While
      If (Found = False) Then
         tmpFrame = New rtmFrame
         ' A full copy is needed because moves are overwritten in place, and reading from Me would
         ' lose moves not yet placed. Example: moves (b, a) with names (a, b) fail at position 0,
         ' so position 0 gets a and position 1 gets b, both from the copy.
         tmpFrame.SetFrame(Me)
         For iMove = 0 To tmpFrame.Moves.Length - 1
            SelectedMovePos = tmpFrame.SelectComponent(Compnames(iMove))
            Me.Moves(iMove).SetMove(tmpFrame.Moves(SelectedMovePos))
         Next
      End If
   End Sub
   Public Sub addMove(ByVal newMove As rtmFrameMove)
      ' Using Moves.Length as the new upper bound grows the array by one. The new move is a value
      ' copy of newMove through SetMove, and Moves must not be Nothing here.
      ReDim Preserve Moves(Moves.Length)
      Moves(Moves.Length - 1) = New rtmFrameMove
      Moves(Moves.Length - 1).SetMove(newMove)
   End Sub
   Public Sub deleteMove(ByVal index As Integer)
      Moves(index) = Nothing
      ' Later moves shift down one place, then the array shrinks by one; deleting the only move
      ' leaves an empty array.
      For n As Integer = index To Moves.Length - 2
         Moves(n) = Moves(n + 1)
      Next
      ReDim Preserve Moves(Moves.Length - 2)
   End Sub
   Public Function GetPivot(ByVal ComponentName As String, ByVal Linking As LinkProfile) As Tcoords
      ' Returns the component pivot in worldspace
      Dim NodeLink As LinkNode
      ' The rest pivot from the link node is carried through the parent's matrix in this frame. A
      ' component without a parent uses its own matrix instead.
      NodeLink = Linking.GetComponentNode(ComponentName)
      Dim pivot As New Tcoords
      pivot.Copy(NodeLink.pivot)
      Dim PivotTransform As New matrix3d
      If NodeLink.parent Is Nothing Then
         PivotTransform.SetTransform(GetTransform(ComponentName))
      Else
         PivotTransform.SetTransform(GetTransform(NodeLink.parent.ComponentName))
      End If
      pivot.Multiply(PivotTransform)
      Return pivot
   End Function
   Public Sub SetTransform(ByVal Component As String, ByVal Transform As matrix3d)
      Dim index As Integer = SelectComponent(Component)
      If index <> -1 Then
         ' Values are copied into the move's own matrix, so the argument is not shared with the
         ' frame; an unknown name changes nothing.
         Moves(index).SetTransform(Transform)
      End If
   End Sub
   Public Function GetTransform(ByVal Component As String) As matrix3d
      Dim index As Integer = SelectComponent(Component)
      Dim retMatrix As New matrix3d
      retMatrix.Init()
      If index <> -1 Then
         ' The move's own matrix object is returned, not a copy, so changing the result changes
         ' this frame, and CancelTranslation relies on this. An unknown name yields a fresh
         ' identity matrix instead.
         retMatrix = Moves(index).Transform
      End If
      Return retMatrix
   End Function
   Public Sub ApplyRelativeTransform(ByVal componentName As String, ByVal OldMove As matrix3d, ByVal NewMove As matrix3d, ByVal Linking As LinkProfile)
      ' Passes to a Newmove instead of the OldMove ( informations are useful for children moves )
      Dim NodeLink As LinkNode
      NodeLink = Linking.GetComponentNode(componentName)
      Dim NMoveIndex As Integer = SelectComponent(componentName)
      ' The move becomes NewMove·OldMove⁻¹ times its matrix, and the same two matrices go to every
      ' descendant, so the whole subtree shifts by one rigid change. Example: Old as a translation
      ' by (1,0,0) and New by (3,0,0) move the component and all its descendants +2 in X.
      Moves(NMoveIndex).ApplyRelativeTransform(OldMove, NewMove)
      If NodeLink.children Is Nothing = False Then
         Dim index As Integer
         For index = 0 To NodeLink.children.Length - 1
            ApplyRelativeTransform(NodeLink.children(index).ComponentName, OldMove, NewMove, Linking)
         Next
      End If
   End Sub
   Public Sub ResetComponent(ByVal ComponentName As String, ByVal Linking As LinkProfile, ByVal ResetChildren As Boolean)
      ' new : resets component from Rest
      Dim ComponentMT As New matrix3d
      ComponentMT.SetTransform(GetTransform(ComponentName))
      Dim ParentMT As New matrix3d
      ParentMT.Init()
      Dim NodeLink As LinkNode
      Dim compindex As Integer = Linking.GetComponentIndex(ComponentName)
      NodeLink = Linking.Links(compindex).parent
      If NodeLink Is Nothing = False Then
         ParentMT.SetTransform(GetTransform(NodeLink.ComponentName))
      End If
      ' With the component's own copy as OldMove and its parent's matrix as NewMove, the
      ' component's matrix becomes exactly its parent's, or identity for a root. Its descendants
      ' take the same change and keep their place relative to it. Example: a root translated by
      ' (5,0,0) becomes identity, and its subtree shifts −5 in X.
      ApplyRelativeTransform(ComponentName, ComponentMT, ParentMT, Linking)
      ' Each child is then reset against the parent matrix just written, recursively down the
      ' whole tree.
      If ResetChildren = True Then
         Dim NoLink As LinkNode
         NoLink = Linking.GetComponentNode(ComponentName)
         If NoLink.children Is Nothing = False Then
            Dim cindex As Integer
            For cindex = 0 To NoLink.children.Length - 1
               ResetComponent(NoLink.children(cindex).ComponentName, Linking, True)
            Next
         End If
      End If
   End Sub
   Public Sub CopyComponentMove(ByVal ComponentName As String, ByVal CopiedFrame As rtmFrame, ByVal Linking As LinkProfile, ByVal CopyChildren As Boolean)
      ' Copies a Component Move from the wanted Frame, Replaces it in the Current Frame and manages relative children positions
      ' copies into this frame the component transform from the copied frame
      Dim ParentMT As New matrix3d
      Dim CopiedParentMT As New matrix3d
      ParentMT.Init()
      CopiedParentMT.Init()
      Dim ComponentMt As New matrix3d
      Dim CopiedComponentMt As New matrix3d
      Dim nodelink As LinkNode
      Dim cindex As Integer
      Dim ParentName As String
      Dim ChildName As String
      Dim ComponentIndex As Integer
      Dim NewParentMt As matrix3d
      nodelink = Linking.GetComponentNode(ComponentName)
      If nodelink.parent Is Nothing Then
         ParentMT.SetNull()
         CopiedParentMT.SetNull()
      Else
         ParentName = nodelink.parent.ComponentName
         ParentMT.SetTransform(GetTransform(ParentName))
         ' Copies are needed because Copyrelative inverts its RefParent argument in place, and
         ' GetTransform would otherwise hand over CopiedFrame's live parent matrix.
         CopiedParentMT.SetTransform(CopiedFrame.GetTransform(ParentName))
      End If
      ComponentMt.SetTransform(GetTransform(ComponentName))
      CopiedComponentMt.SetTransform(CopiedFrame.GetTransform(ComponentName))
      ComponentIndex = SelectComponent(ComponentName)
      ' The component becomes ParentMT·CopiedParentMT⁻¹·CopiedComponentMt. It thus takes the
      ' placement relative to its parent that it has in CopiedFrame, but under this frame's
      ' parent.
      Moves(ComponentIndex).Copyrelative(ParentMT, CopiedParentMT, CopiedComponentMt)
      If nodelink.children Is Nothing = False Then
         ' NewParentMt is the component's live new matrix, while ComponentMt still holds its value
         ' from before the copy.
         NewParentMt = GetTransform(ComponentName)
         For cindex = 0 To nodelink.children.Length - 1
            ChildName = nodelink.children(cindex).ComponentName
            ' Each child is either copied the same way against the updated component, or just
            ' follows the component's change from ComponentMt to NewParentMt.
            If CopyChildren = True Then
               CopyComponentMove(ChildName, CopiedFrame, Linking, True)
            Else
               ApplyRelativeTransform(ChildName, ComponentMt, NewParentMt, Linking)
            End If
         Next
      End If
   End Sub
   Public Sub CancelTranslation(ByVal ComponentName As String, ByVal Linking As LinkProfile, ByVal CancelChildrenTranslation As Boolean)
      ' Cancels a component translation by rotating the translation in the parent axis system
      ' and then by resetting the translation to the component rest position ( children position is maintained )
      Dim ComponentMT As New matrix3d
      ComponentMT.SetTransform(GetTransform(ComponentName))
      Dim pivot As New Tcoords
      Dim CenterPivot As New Tcoords
      pivot.Copy(GetPivot(ComponentName, Linking))
      Dim LinkNode As LinkNode
      LinkNode = Linking.GetComponentNode(ComponentName)
      CenterPivot.Copy(LinkNode.pivot)
      Dim TCds As New Tcoords
      ' TCds is the shift from the rest pivot to the pivot's current place, so a pure translation
      ' by TCds keeps the pivot where it is.
      TCds.X = pivot.X - CenterPivot.X
      TCds.Y = pivot.Y - CenterPivot.Y
      TCds.Z = pivot.Z - CenterPivot.Z
      Dim rotCds As New Tcoords
      ' Saves Rotation
      rotCds.Copy(GetTransform(ComponentName).GetRotation())
      ' Sets Translation
      GetTransform(ComponentName).SetTranslation(TCds)
      ' The call above wrote into the frame's live matrix through GetTransform, making it a pure
      ' translation by TCds without moving any child. TranslationMT keeps a copy of that state.
      Dim TranslationMT As New matrix3d
      TranslationMT.SetTransform(GetTransform(ComponentName))
      ' Realigns Parent
      Rotate(ComponentName, rotCds, False, True, Linking)
      ' The following Rotate turned the component back by its saved angles, about its pivot placed
      ' by the parent's current matrix. It also carried the children from TranslationMT to the
      ' result.
      If LinkNode.children Is Nothing = False Then
         Dim cindex As Integer
         For cindex = 0 To LinkNode.children.Length - 1
            ' Each child cancels its own translation recursively once this component's matrix is
            ' final.
            If CancelChildrenTranslation = True Then
               CancelTranslation(LinkNode.children(cindex).ComponentName, Linking, True)
            Else
               ' Rotate already carried the child from the translation to the new matrix; that
               ' step is taken back so the child follows the change from the old matrix once.
               ApplyRelativeTransform(LinkNode.children(cindex).ComponentName, GetTransform(ComponentName), TranslationMT, Linking)
               ApplyRelativeTransform(LinkNode.children(cindex).ComponentName, ComponentMT, GetTransform(ComponentName), Linking)
            End If
         Next
      End If
   End Sub
   Public Sub Translate(ByVal ComponentName As String, ByVal Coords As Tcoords, ByVal AbsoluteAxis As Boolean, ByVal Linking As LinkProfile)
      ' Translates a component and his children
      Dim newTMT As New matrix3d ' new translation matrix3d
      Dim ComponentMt As New matrix3d
      Dim RelativeComponentMt As New matrix3d
      newTMT.SetTranslation(Coords)
      ComponentMt.SetTransform(GetTransform(ComponentName))
      ' In absolute axes the translation comes after the current matrix (T·Cur), along the outer
      ' axes. Otherwise Cur·T moves along the component's own turned and scaled axes. Example:
      ' with Cur a 90° turn about Z, Coords (1,0,0) gives a translation of (1,0,0) in the first
      ' case and about (0,1,0) in the second.
      If AbsoluteAxis = True Then
         RelativeComponentMt.SetTransform(newTMT)
         RelativeComponentMt.Multiply(ComponentMt)
      Else
         RelativeComponentMt.SetTransform(ComponentMt) ' Relative transform in this component axis system
         RelativeComponentMt.Multiply(newTMT)
      End If
      SetTransform(ComponentName, RelativeComponentMt)
      ' Translates children
      Dim NodeLink As LinkNode
      NodeLink = Linking.GetComponentNode(ComponentName)
      If NodeLink.children Is Nothing = False Then
         Dim cindex As Integer
         For cindex = 0 To NodeLink.children.Length - 1
            ' Children always follow, through the change from the saved ComponentMt to the new
            ' matrix.
            ApplyRelativeTransform(NodeLink.children(cindex).ComponentName, ComponentMt, RelativeComponentMt, Linking)
         Next
      End If
   End Sub
   Public Sub ReScale(ByVal ComponentName As String, ByVal Coords As Tcoords, ByVal AbsoluteAxis As Boolean, ByVal RescaleChildren As Boolean, ByVal Linking As LinkProfile)
      Dim linknode As LinkNode
      linknode = Linking.GetComponentNode(ComponentName)
      Dim ScaleMat As New matrix3d
      Dim PivotMat As New matrix3d
      Dim InvPivotMat As New matrix3d
      Dim CurMat As New matrix3d
      Dim RelMat As New matrix3d
      Dim pivot As New Tcoords
      ScaleMat.SetScale(Coords)
      CurMat.SetTransform(GetTransform(ComponentName))
      RelMat.Init()
      pivot.Copy(linknode.pivot)
      PivotMat.SetTranslation(pivot)
      pivot.invert()
      InvPivotMat.SetTranslation(pivot)
      ' In absolute axes, S·Cur scales the whole placement about the origin along the outer axes,
      ' translation included. Otherwise Cur·P·S·P' scales along the component's own axes, between
      ' the translation to the rest pivot and the translation to its inverted copy.
      If AbsoluteAxis = True Then
         RelMat.Multiply(ScaleMat)
         RelMat.Multiply(CurMat)
      Else
         RelMat.SetTransform(CurMat)
         RelMat.Multiply(PivotMat)
         RelMat.Multiply(ScaleMat)
         RelMat.Multiply(InvPivotMat)
      End If
      SetTransform(ComponentName, RelMat)
      If linknode.children Is Nothing = False Then
         ' Children follow only when RescaleChildren is set; otherwise they keep their matrices
         ' while the component changes.
         If RescaleChildren = True Then
            Dim cindex As Integer
            For cindex = 0 To linknode.children.Length - 1
               ApplyRelativeTransform(linknode.children(cindex).ComponentName, CurMat, RelMat, Linking)
            Next
         End If
      End If
   End Sub
   Public Sub Rotate(ByVal ComponentName As String, ByVal Coords As Tcoords, ByVal AbsolutePivot As Boolean, ByVal AbsoluteAxis As Boolean, ByVal Linking As LinkProfile)
      ' Rotates a component and moves his children
      Dim LinkComponent As LinkNode
      LinkComponent = Linking.GetComponentNode(ComponentName)
      Dim LinkParent As LinkNode
      ' A root component acts as its own parent, so with AbsoluteAxis its pivot is placed by its
      ' own matrix.
      If LinkComponent.parent Is Nothing Then
         LinkParent = LinkComponent
      Else
         LinkParent = LinkComponent.parent
      End If
      Dim Rot As New matrix3d
      Dim CurMat As New matrix3d
      Dim RelMat As New matrix3d
      Dim PivotMat As New matrix3d
      Dim InvPivotMat As New matrix3d
      Dim pivot As Tcoords
      Rot.SetRotation(Coords)
      ' CurMat must be a copy, because SetTransform below overwrites the live matrix while the
      ' children still need the old value.
      CurMat.SetTransform(GetTransform(ComponentName))
      ' With AbsolutePivot, Rot·Cur turns the component about the origin in outer axes. With
      ' AbsoluteAxis, the rest pivot is first placed by the parent's matrix, and P·Rot·P'·Cur
      ' turns about that point in outer axes. Otherwise, Cur·P·Rot·P' turns about the rest pivot
      ' in the component's own axes.
      If AbsolutePivot = True Then
         RelMat.SetTransform(Rot)
         RelMat.Multiply(CurMat)
      Else
         pivot = New Tcoords
         pivot.Copy(LinkComponent.pivot)
         If AbsoluteAxis = True Then
            pivot.Multiply(GetTransform(LinkParent.ComponentName))
            PivotMat.SetTranslation(pivot)
            pivot.invert()
            InvPivotMat.SetTranslation(pivot)
            RelMat.SetTransform(PivotMat)
            RelMat.Multiply(Rot)
            RelMat.Multiply(InvPivotMat)
            RelMat.Multiply(CurMat)
         Else
            PivotMat.SetTranslation(pivot)
            pivot.invert()
            InvPivotMat.SetTranslation(pivot)
            RelMat.SetTransform(CurMat)
            RelMat.Multiply(PivotMat)
            RelMat.Multiply(Rot)
            RelMat.Multiply(InvPivotMat)
         End If
      End If
      SetTransform(ComponentName, RelMat)
      If LinkComponent.children Is Nothing = False Then
         Dim cindex As Integer
         For cindex = 0 To LinkComponent.children.Length - 1
            ApplyRelativeTransform(LinkComponent.children(cindex).ComponentName, CurMat, RelMat, Linking)
         Next
      End If
   End Sub
   Public Sub Generate(ByVal Frame1 As rtmFrame, ByVal Frame2 As rtmFrame, ByVal Linking As LinkProfile)
      'Computes a rtmFrameMove containing transform-relatives componentMove's and ScaleMoves.
      Dim iComp As Integer
      Dim currentComponentLinkNode As LinkNode
      Dim FrameMat1 As New matrix3d
      Dim FrameMat2 As New matrix3d
      Dim SRT1 As Tcoords
      Dim SRT2 As Tcoords
      Dim RotOffset As Tcoords
      Dim ParentMat1 As New matrix3d
      Dim ParentMat2 As New matrix3d
      Dim ParentMatNow As New matrix3d
      ParentMat1.Init()
      ParentMat2.Init()
      SRT1 = New Tcoords
      SRT2 = New Tcoords
      RotOffset = New Tcoords
      Dim ScaleAverage As New Tcoords
      Dim SRTOld As New Tcoords
      Dim SRTSubstraction As New Tcoords
      Dim TranslationAverage As New Tcoords
      Dim RTOld As New Tcoords
      Dim RTNew As New Tcoords
      ' Extraction du scaling et du mouvement Translation + Rotation
      Dim axisSt1() As Integer
      Dim axisSt2() As Integer
      Dim axisSt1Rang As Integer
      Dim axisSt2Rang As Integer
      Dim axisSt3Rang As Integer
      ' Moves of this frame, Frame1 and Frame2 are matched by index, so all three must list
      ' components in the same order.
      For iComp = 0 To Moves.Length - 1
         currentComponentLinkNode = Linking.GetComponentNode(Moves(iComp).ComponentName)
         If currentComponentLinkNode.parent Is Nothing Then
            ParentMat1.SetNull()
            ParentMat2.SetNull()
         Else
            ParentMat1.SetTransform(Frame1.GetTransform(currentComponentLinkNode.parent.ComponentName))
            ParentMat2.SetTransform(Frame2.GetTransform(currentComponentLinkNode.parent.ComponentName))
            ParentMat1.Invert()
            ParentMat2.Invert()
         End If
         If (currentComponentLinkNode.ComponentName = "bricho") Then
            axisSt1Rang = 0
         End If
         FrameMat1.SetTransform(Frame1.Moves(iComp).Transform)
         FrameMat2.SetTransform(Frame2.Moves(iComp).Transform)
         ' Each frame's matrix is right-multiplied by the inverse of the parent's matrix in that
         ' same frame; a root uses identity.
         FrameMat1.Multiply(ParentMat1)
         FrameMat2.Multiply(ParentMat2)
         ' Components whose parent-relative matrices match at three decimals are skipped and keep
         ' this frame's matrix.
         If FrameMat1.isEqualTo(FrameMat2) = False Then
            SRTOld.Copy(FrameMat1.GetScale())
            SRTSubstraction.Copy(FrameMat2.GetScale())
            SRT1.Copy(FrameMat1.GetRotation())
            SRT2.Copy(FrameMat2.GetRotation())
            ' The place of the pivot in the parent's axes, so that a turn about the pivot moves
            ' nothing here.
            RTNew.Copy(currentComponentLinkNode.pivot)
            RTNew.Multiply(Frame1.Moves(iComp).Transform)
            RTNew.Multiply(ParentMat1)
            RTOld.Copy(currentComponentLinkNode.pivot)
            RTOld.Multiply(Frame2.Moves(iComp).Transform)
            RTOld.Multiply(ParentMat2)
            ' SRTOld and RTNew come from Frame1, and SRTSubstraction and RTOld from Frame2; only
            ' their averages are used below.
            ScaleAverage.SetAverage(SRTOld, SRTSubstraction)
            TranslationAverage.SetAverage(RTNew, RTOld)
            ' Rotations
            ReDim axisSt1(2)
            ReDim axisSt2(2)
            ' Angles are rounded to whole degrees, and −180 is folded onto 180, so both ends of
            ' the range count as one angle.
            axisSt1(0) = CInt(SRT1.X / System.Math.PI * 180)
            axisSt1(1) = CInt(SRT1.Y / System.Math.PI * 180)
            axisSt1(2) = CInt(SRT1.Z / System.Math.PI * 180)
            axisSt2(0) = CInt(SRT2.X / System.Math.PI * 180)
            axisSt2(1) = CInt(SRT2.Y / System.Math.PI * 180)
            axisSt2(2) = CInt(SRT2.Z / System.Math.PI * 180)
            For axisSt2Rang = 0 To 2
               If axisSt1(axisSt2Rang) = -180 Then
                  axisSt1(axisSt2Rang) = 180
               End If
               If axisSt2(axisSt2Rang) = -180 Then
                  axisSt2(axisSt2Rang) = 180
               End If
            Next
            ' Dividing the degree difference by 360 and multiplying by π gives half the difference
            ' in radians. Example: 10° and 50° give 40/360·π = π/9, a 20° turn.
            RotOffset.X = CSng((axisSt2(0) - axisSt1(0)) / 360 * System.Math.PI)
            RotOffset.Y = CSng((axisSt2(1) - axisSt1(1)) / 360 * System.Math.PI)
            RotOffset.Z = CSng((axisSt2(2) - axisSt1(2)) / 360 * System.Math.PI)
            ' The half turn is applied about the component's pivot in outer axes, and the children
            ' are carried along.
            Rotate(Moves(iComp).ComponentName, RotOffset, False, True, Linking)
            ' Then the scale against the parent goes to the average, and the pivot to the average
            ' place, carried by the parent's matrix in this frame.
            ParentMatNow.Init()
            If currentComponentLinkNode.parent Is Nothing = False Then
               ParentMatNow.SetTransform(GetTransform(currentComponentLinkNode.parent.ComponentName))
            End If
            FrameMat1.SetTransform(GetTransform(Moves(iComp).ComponentName))
            FrameMat1.Multiply(ParentMatNow.GetInvert())
            SRTOld.Copy(FrameMat1.GetScale())
            ' The average scale becomes a ratio against the scale the component now has relative
            ' to its parent. The absolute ReScale therefore lands on the average, since each row
            ' length is multiplied by its factor. Example: an average of 1.5 over a current 1.2
            ' gives 1.25.
            ScaleAverage.X = ScaleAverage.X / SRTOld.X
            ScaleAverage.Y = ScaleAverage.Y / SRTOld.Y
            ScaleAverage.Z = ScaleAverage.Z / SRTOld.Z
            ReScale(Moves(iComp).ComponentName, ScaleAverage, True, True, Linking)
            ' The average pivot place, held relative to the parents, is carried through the
            ' parent's current matrix. Subtracting where the pivot now lies gives the shift that
            ' the absolute Translate applies, children included.
            TranslationAverage.Multiply(ParentMatNow)
            RTNew.Copy(currentComponentLinkNode.pivot)
            RTNew.Multiply(GetTransform(Moves(iComp).ComponentName))
            TranslationAverage.X = TranslationAverage.X - RTNew.X
            TranslationAverage.Y = TranslationAverage.Y - RTNew.Y
            TranslationAverage.Z = TranslationAverage.Z - RTNew.Z
            Translate(Moves(iComp).ComponentName, TranslationAverage, True, Linking)
            If (currentComponentLinkNode.ComponentName = "bricho") Then
               axisSt3Rang = 0
            End If
         End If
      Next
   End Sub
End Class
