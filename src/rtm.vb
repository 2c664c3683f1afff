' Loads, edits and saves a skeletal animation: a set of named components and a list of frames,
' each frame holding one transform per component and a time. Every frame's move array is indexed
' by the component's position in ComponentNameList, so component and frame edits must keep the
' frames, ComponentList and ComponentNameList in step. Frame times run from 0 at the first frame
' to 1 at the last, and PlayTime gives the real length. The frame edits (insert, delete, merge,
' split, reverse) rebuild those times so that they still span 0 to 1. Per-frame work, such as
' transforms and offsets, is passed on to rtmFrame.
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class rtm

    ''' <summary>
    ''' Filled from the first 8 characters of the file on read. WriteToRtm does not use it and
    ''' writes its own fixed tag instead.
    ''' </summary>
    Public Signature As String

    ''' <summary>
    ''' The root motion over the whole animation. ReTotalMove computes it with Y forced to 0, and it
    ''' is nulled again when the motion is put back into the frames.
    ''' </summary>
    Public TotalMove As New Tcoords
    Public FrameCount As Integer
    Public ComponentCount As Integer
    ''' <summary>
    ''' Holds each component's name as bytes. The file stores 32 bytes per name, and WriteToRtm
    ''' writes these arrays as raw bytes with no length prefix.
    ''' </summary>
    Public ComponentList()() As Byte
    Public ComponentNameList() As String

    ''' <summary>
    ''' Times are fractions of PlayTime. The frame-edit methods set the first frame to 0 and the
    ''' last to 1.
    ''' </summary>
    Public Frames() As rtmFrame

    ''' <summary>
    ''' Not stored in the file. Init resets it to 0, so a freshly read animation has no play time
    ''' until the caller sets one.
    ''' </summary>
    Public PlayTime As Single

    Public FileName As String = ""
    Public Saved As Boolean = True

    ''' <summary>
    ''' Resizes the component arrays to ComponentCount and replaces every frame with a new empty
    ''' one, so the counts must be set first. A count of 0 gives empty arrays.
    ''' </summary>
    Public Sub Init()
        ReDim Preserve ComponentList(ComponentCount - 1)
        ReDim Preserve ComponentNameList(ComponentCount - 1)

        ReDim Preserve Frames(FrameCount - 1)
        For i As Integer = 0 To FrameCount - 1
            Frames(i) = New rtmFrame
            Frames(i).Init(ComponentCount)
        Next

        PlayTime = 0
    End Sub

    Public Sub SetAnim(ByVal newAnim As rtm)
        Signature = newAnim.Signature
        TotalMove.Copy(newAnim.TotalMove)
        FrameCount = newAnim.FrameCount
        ComponentCount = newAnim.ComponentCount

        ' The byte arrays are shared with the source animation, not cloned. remameComponent gives
        ' each renamed entry a new array instead of changing it in place, so sharing them does not
        ' leak renames back to the source.
        ReDim ComponentList(newAnim.ComponentCount - 1)
        ReDim ComponentNameList(newAnim.ComponentCount - 1)
        For i As Integer = 0 To newAnim.ComponentCount - 1
            ComponentList(i) = newAnim.ComponentList(i)
            ComponentNameList(i) = newAnim.ComponentNameList(i)
        Next

        ' Each frame is a new rtmFrame filled by SetFrame, so frame edits on this copy leave the
        ' source's frame objects alone.
        ReDim Frames(newAnim.FrameCount - 1)
        For i As Integer = 0 To newAnim.FrameCount - 1
            Frames(i) = New rtmFrame
            Frames(i).SetFrame(newAnim.Frames(i))
        Next

        PlayTime = newAnim.PlayTime
        FileName = newAnim.FileName

        Saved = newAnim.Saved
    End Sub

    Public Sub ReadFromRtm()

        If FileName <> "" Then

            Dim c1() As Byte

            Dim i, j, k, l As Integer

            Dim fs As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim br As New BinaryReader(fs)
            ' The file is closed whether the read ends or a short file throws.
            Try
                ' The fields are read in the same order WriteToRtm writes them: an 8-char tag, a
                ' 3-float TotalMove, two 32-bit counts, 32-byte component names, then per frame a
                ' time and, per component, a 32-byte name and 12 floats.
                Signature = New String(br.ReadChars(8))

                TotalMove.X = br.ReadSingle
                TotalMove.Y = br.ReadSingle
                TotalMove.Z = br.ReadSingle

                FrameCount = CInt(br.ReadUInt32)
                ComponentCount = CInt(br.ReadUInt32)

                ' This must come after the counts are read, because it sizes every array from
                ' them.
                Init()

                For i = 0 To ComponentCount - 1
                    c1 = br.ReadBytes(32)
                    ComponentNameList(i) = BConv.BytesToStr(c1)
                    ComponentList(i) = BConv.StringTozstr32(ComponentNameList(i))
                Next

                For i = 0 To FrameCount - 1
                    Frames(i).Init(ComponentCount)

                    Frames(i).Time = br.ReadSingle

                    For j = 0 To ComponentCount - 1

                        c1 = br.ReadBytes(32)
                        Frames(i).Moves(j).Component = c1
                        Frames(i).Moves(j).ComponentName = BConv.BytesToStr(c1)

                        ' The 12 floats are stored column by column: for each of the 4 columns l,
                        ' rows 0 to 2. The writer uses the same (t, s) order.
                        For l = 0 To 3
                            For k = 0 To 2
                                Frames(i).Moves(j).Transform.Transform(k, l) = br.ReadSingle
                            Next
                        Next
                    Next
                    ' The moves are stored in whatever order the file gives. This call gets the
                    ' class's component name order, which the rest of the class uses to index
                    ' Moves.
                    Frames(i).SortMoves(ComponentNameList)
                Next
            Finally
                fs.Close()
            End Try
        Else
            MsgBox("Error Class rtm.ReadFromRtm : Filename is null")
        End If
    End Sub

    Public Sub WriteToRtm()


        If FileName <> "" Then
            Dim fi, l, s, t As Integer
            Dim bw As New BinaryWriter(File.Create(FileName))
            ' The file is released whether the write ends or fails.
            Try
                ' BinaryWriter writes the string with a one-byte length prefix (7). The
                ' StreamWriter below reopens the file without truncating it and overwrites that
                ' first byte with R, so the file starts with the 8 bytes RTM_0101 that ReadFromRtm
                ' takes as Signature.
                bw.Write("TM_0101")
                bw.Write(TotalMove.X)
                bw.Write(TotalMove.Y)
                bw.Write(TotalMove.Z)
                ' Integers go out as 4 bytes, which matches the ReadUInt32 calls in the reader.
                bw.Write(FrameCount)
                bw.Write(ComponentCount)

                For l = 0 To ComponentCount - 1
                    bw.Write(ComponentList(l))
                Next

                For fi = 0 To FrameCount - 1
                    bw.Write(Frames(fi).Time)
                    For l = 0 To ComponentCount - 1
                        bw.Write(Frames(fi).Moves(l).Component)
                        For s = 0 To 3
                            For t = 0 To 2
                                bw.Write(Frames(fi).Moves(l).Transform.Transform(t, s))
                            Next
                        Next
                    Next
                Next
            Finally
                bw.Close()
            End Try

            ' StreamWriter on a stream uses UTF-8 with no byte-order mark, so only the one byte R
            ' is written, at offset 0.
            Dim sw As New StreamWriter(File.OpenWrite(FileName))
            sw.Write("R")
            sw.Close()

            Saved = True
        Else
            MsgBox("Error Class rtm.WriteToRtm : Filename is null")
        End If
    End Sub

    ''' <summary>
    ''' A linear search that returns the first index whose name matches. If no name matches, it
    ''' stops at and returns the last index. With an empty list it returns 0.
    ''' </summary>
    Public Function SelectComponent(ByVal componentName As String) As Integer
        Dim n As Integer
        n = 0
        While (n < ComponentNameList.Length - 1) And (componentName <> ComponentNameList(n))
            n += 1
        End While
        SelectComponent = n
    End Function

    Public Function SameComponents(ByVal ComponentList() As String) As Boolean
        SameComponents = ComponentListsMatches(ComponentNameList, ComponentList)
    End Function

    ''' <summary>
    ''' True when both lists have the same length and each entry of the first list appears somewhere
    ''' in the second. Order is ignored, and repeated names are not counted, so {a, a} matches {a,
    ''' b}.
    ''' </summary>
    Public Function ComponentListsMatches(ByVal ComponentList1() As String, ByVal ComponentList2() As String) As Boolean

        Dim i, j As Integer
        Dim trouve As Boolean

        ComponentListsMatches = False
        If ComponentList1.Length = ComponentList2.Length Then
            i = 0
            j = 0
            ComponentListsMatches = True
            Do While ComponentListsMatches = True And i < ComponentList1.Length
                trouve = False
                j = 0
                Do While trouve = False And j < ComponentList2.Length
                    If ComponentList1(i) = ComponentList2(j) Then
                        trouve = True
                    Else
                        j += 1
                    End If
                Loop
                If trouve = False Then
                    ComponentListsMatches = False
                Else
                    i += 1
                End If
            Loop
        End If
    End Function

#Region "Components Editing"
    ''' <summary>
    ''' Appends the component at the end of both name arrays and adds one move per frame. The move
    ''' starts from SetNull, or, when CopyOf is given, takes that component's transform in each
    ''' frame.
    ''' </summary>
    Public Sub addComponent(ByVal Name As String, ByVal CopyOf As String)

        Dim CopyOfIndex As Integer
        Dim fi As Integer
        Dim rtmFrameMove As New rtmFrameMove

        ComponentCount += 1
        ReDim Preserve ComponentList(ComponentCount - 1)
        ReDim Preserve ComponentNameList(ComponentCount - 1)
        ComponentNameList(ComponentCount - 1) = Name
        ComponentList(ComponentCount - 1) = BConv.StringTozstr32(Name)

        rtmFrameMove.Init()
        rtmFrameMove.Component = ComponentList(ComponentCount - 1)
        rtmFrameMove.ComponentName = ComponentNameList(ComponentCount - 1)
        rtmFrameMove.SetNull()

        ' The index is looked up in frame 0 only and then used for every frame, which relies on
        ' all frames keeping their moves in the same order.
        If CopyOf <> "" Then CopyOfIndex = Frames(0).SelectComponent(CopyOf)
        For fi = 0 To FrameCount - 1
            If CopyOf <> "" Then rtmFrameMove.SetTransform(Frames(fi).Moves(CopyOfIndex).Transform)
            Frames(fi).addMove(rtmFrameMove)
        Next
    End Sub

    ''' <summary>
    ''' The slot is found by SelectComponent, so the move index n in each frame must match the name
    ''' list's order.
    ''' </summary>
    Public Sub remameComponent(ByVal OldName As String, ByVal NewName As String)
        Dim n As Integer
        Dim zstr32() As Byte
        Dim fi As Integer

        n = SelectComponent(OldName)
        ComponentNameList(n) = NewName
        zstr32 = BConv.StringTozstr32(NewName)
        ComponentList(n) = BConv.StringTozstr32(NewName)

        For fi = 0 To FrameCount - 1
            Frames(fi).Moves(n).Component = zstr32
            Frames(fi).Moves(n).ComponentName = NewName
        Next
    End Sub

    Public Sub deleteComponent(ByVal Name As String)
        Dim n As Integer
        Dim fi As Integer

        n = SelectComponent(Name)

        ' Shifts the later names down by one over the removed slot before the arrays are shrunk by
        ' one. The frames' moves are removed at the same index n.
        For fi = n To ComponentCount - 2
            ComponentNameList(fi) = ComponentNameList(fi + 1)
            ComponentList(fi) = ComponentList(fi + 1)
        Next
        ReDim Preserve ComponentList(ComponentCount - 2)
        ReDim Preserve ComponentNameList(ComponentCount - 2)

        For fi = 0 To FrameCount - 1
            Frames(fi).deleteMove(n)
        Next
        ComponentCount -= 1
    End Sub
#End Region

    ''' <summary>
    ''' Gives the normalised time from a frame to the next one. Example with times 0, 0.25, 1: index
    ''' 0 gives 0.25 and index 1 gives 0.75. For the last frame, Diff=True returns the interval
    ''' before it (0.75), and Diff=False returns 1 minus its time (0 here).
    ''' </summary>
    Public Function GetFrameDuration(ByVal index As Integer, ByVal Diff As Boolean) As Single
        If index = FrameCount - 1 Then
            If Diff Then
                GetFrameDuration = Frames(index).Time - Frames(index - 1).Time
            Else
                GetFrameDuration = 1 - Frames(index).Time
            End If
        Else
            GetFrameDuration = Frames(index + 1).Time - Frames(index).Time
        End If
    End Function

#Region "Frames Editing"
    ''' <summary>
    ''' Copies frame indexFrom of iRtm into slot IndexTo and moves the later frames up by one. The
    ''' snapshot newRtm keeps the old frames and their times while the array is rebuilt.
    ''' </summary>
    Public Sub InsertFrame(ByVal iRtm As rtm, ByVal indexFrom As Integer, ByVal IndexTo As Integer, ByVal UpdateFrameTime As Boolean, ByVal UpdatePlayTime As Boolean)

        Dim i As Integer
        Dim newRtm As New rtm

        newRtm.SetAnim(Me)

        FrameCount += 1
        ReDim Preserve Frames(FrameCount - 1)
        For i = IndexTo + 1 To FrameCount - 1
            Frames(i) = newRtm.Frames(i - 1)
        Next

        ' A new frame object: at the end the slot is still empty, elsewhere the old one moved on.
        Frames(IndexTo) = New rtmFrame
        Frames(IndexTo).SetFrame(iRtm.Frames(indexFrom))
        Frames(IndexTo).SortMoves(ComponentNameList)

        Dim NewPlayTime, PlayTimeScaleFactor, FrameDuration() As Single
        Dim j As Integer

        If UpdateFrameTime Then

            PlayTimeScaleFactor = iRtm.GetFrameDuration(indexFrom, False)
            ' The inserted frame's length relative to this animation's PlayTime. Example:
            ' iRtm.PlayTime 4, PlayTime 2, source frame duration 0.25 gives 4/2*0.25 = 0.5.
            NewPlayTime = iRtm.PlayTime / PlayTime * iRtm.GetFrameDuration(indexFrom, False)

            ReDim FrameDuration(FrameCount - 1)
            j = 0

            ' j walks the old durations and skips the inserted slot. Dividing every duration by
            ' 1+NewPlayTime makes them sum to 1 again. In the example above, the new frame gets
            ' 0.5/1.5 = 1/3 and the old intervals shrink by 2/3.
            For i = 0 To FrameCount - 2
                If i = IndexTo Then
                    FrameDuration(i) = NewPlayTime / (1.0F + NewPlayTime)
                Else
                    FrameDuration(i) = newRtm.GetFrameDuration(j, False) / (1.0F + NewPlayTime)
                    j += 1
                End If
            Next
            FrameDuration(FrameCount - 1) = 0

            Frames(0).Time = 0
            For i = 1 To FrameCount - 2
                Frames(i).Time = Frames(i - 1).Time + FrameDuration(i - 1)
            Next
            Frames(FrameCount - 1).Time = 1

            ' In the example, PlayTime goes from 2 to 2 + 2*0.5 = 3, which matches the 1/3 share
            ' given to the inserted frame.
            If UpdatePlayTime Then PlayTime += PlayTime * NewPlayTime

        End If
    End Sub

    ''' <summary>
    ''' Removes a frame by copying the later frames down with SetFrame, then shrinks the array.
    ''' newRtm keeps the old times for the retiming below.
    ''' </summary>
    Public Sub DeleteFrame(ByVal index As Integer, ByVal UpdateFrameTime As Boolean, ByVal UpdatePlayTime As Boolean)

        Dim i, j As Integer
        Dim newRtm As New rtm

        newRtm.SetAnim(Me)

        For i = index + 1 To FrameCount - 1
            Frames(i - 1).SetFrame(Frames(i))
        Next
        FrameCount -= 1
        ReDim Preserve Frames(FrameCount - 1)

        Dim ScaleFactor, FrameDuration As Single

        If UpdateFrameTime Then

            ' The share of time that is left once the deleted frame's interval is gone. That
            ' interval is the one after it, or the one before it when the last frame is deleted.
            ScaleFactor = 1 - newRtm.GetFrameDuration(index, True)

            Frames(0).Time = 0
            j = 1

            ' j is the old frame index whose outgoing interval is used. At i = index+1 it jumps
            ' past the deleted frame. Example: times 0, 0.2, 0.5, 1 with index 1 gives ScaleFactor
            ' 0.7, and the new times are 0, 0.2/0.7 ≈ 0.286, 1.
            For i = 1 To FrameCount - 2
                If i = index + 1 Then j = i + 1
                FrameDuration = newRtm.GetFrameDuration(j - 1, False) / ScaleFactor
                Frames(i).Time = Frames(i - 1).Time + FrameDuration
                j += 1
            Next

            Frames(FrameCount - 1).Time = 1

            If UpdatePlayTime Then PlayTime *= ScaleFactor

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Appends rtm's frames after this one's. rtm's first frame replaces this animation's last
    ''' frame, so the result has FrameCount + rtm.FrameCount - 1 frames. Times are reweighted by
    ''' each animation's share of the combined play time.
    ''' </summary>
    Public Sub MergeWith(ByVal rtm As rtm)
        Dim i As Integer

        ' A zero play time would give no weight to one side. The missing one takes the other's
        ' value, or both become 1. This also writes to rtm.PlayTime.
        If PlayTime = 0 Or rtm.PlayTime = 0 Then
            If PlayTime = 0 Then
                If rtm.PlayTime = 0 Then
                    PlayTime = 1
                    rtm.PlayTime = 1
                Else
                    PlayTime = rtm.PlayTime
                End If
            Else
                rtm.PlayTime = PlayTime
            End If
        End If

        Dim FrameDuration() As Single
        ReDim FrameDuration(FrameCount + rtm.FrameCount - 1 - 1)

        ' Example: PlayTime 2 and rtm.PlayTime 1. This animation's intervals are scaled by 2/3 and
        ' rtm's by 1/3, so all the durations together still sum to 1.
        For i = 0 To FrameCount - 2
            FrameDuration(i) = PlayTime / (PlayTime + rtm.PlayTime) * GetFrameDuration(i, False)
        Next

        For i = 0 To rtm.FrameCount - 1
            FrameDuration(i + FrameCount - 1) = rtm.PlayTime / (PlayTime + rtm.PlayTime) * _
                rtm.GetFrameDuration(i, False)
        Next

        ReDim Preserve Frames(FrameCount + rtm.FrameCount - 1 - 1)

        For i = 0 To rtm.FrameCount - 1
            ' Slot FrameCount-1, which was this animation's last frame, is overwritten by rtm's
            ' first frame. Each appended frame is sorted to this animation's component order.
            Frames(i + FrameCount - 1) = New rtmFrame
            Frames(i + FrameCount - 1).SetFrame(rtm.Frames(i))
            Frames(i + FrameCount - 1).SortMoves(ComponentNameList)
        Next

        Frames(0).Time = 0
        For i = 1 To FrameCount + rtm.FrameCount - 2 - 1
            Frames(i).Time = Frames(i - 1).Time + FrameDuration(i - 1)
        Next
        Frames(FrameCount + rtm.FrameCount - 1 - 1).Time = 1

        PlayTime += rtm.PlayTime
        ' FrameCount is updated only at the end, because every index above is built from the old
        ' count.
        FrameCount = FrameCount + rtm.FrameCount - 1
    End Sub

    ''' <summary>
    ''' Splits at frame index into two animations that both contain that frame. Each half's times
    ''' are stretched back to 0..1, and PlayTime is divided in the same ratio.
    ''' </summary>
    Public Function Split(ByVal index As Integer) As rtm()

        Dim i As Integer
        Dim newRtms(1) As rtm
        newRtms(0) = New rtm
        newRtms(1) = New rtm
        Dim ScaleFactor As Single
        ScaleFactor = Frames(index).Time

        newRtms(0).FileName = FileName
        newRtms(1).FileName = FileName
        newRtms(0).Signature = Signature
        newRtms(1).Signature = Signature
        newRtms(0).TotalMove.Copy(TotalMove)
        newRtms(1).TotalMove.Copy(TotalMove)
        newRtms(0).FrameCount = index + 1
        newRtms(1).FrameCount = FrameCount - index
        newRtms(0).ComponentCount = ComponentCount
        newRtms(1).ComponentCount = ComponentCount
        ' Both halves share this animation's name arrays by reference, so a component edit on one
        ' half changes the other half's arrays too.
        newRtms(0).ComponentList = ComponentList
        newRtms(1).ComponentList = ComponentList
        newRtms(0).ComponentNameList = ComponentNameList
        newRtms(1).ComponentNameList = ComponentNameList
        ' Example: PlayTime 5 with Frames(index).Time 0.4 gives halves of 2 and 3.
        newRtms(0).PlayTime = PlayTime * ScaleFactor
        newRtms(1).PlayTime = PlayTime * (1.0F - ScaleFactor)


        ReDim newRtms(0).Frames(newRtms(0).FrameCount - 1)
        For i = 0 To newRtms(0).FrameCount - 1
            newRtms(0).Frames(i) = New rtmFrame
            newRtms(0).Frames(i).SetFrame(Frames(i))
            newRtms(0).Frames(i).Time /= ScaleFactor
        Next

        ReDim newRtms(1).Frames(newRtms(1).FrameCount - 1)
        For i = 0 To newRtms(1).FrameCount - 1
            newRtms(1).Frames(i) = New rtmFrame
            newRtms(1).Frames(i).SetFrame(Frames(i + index))
            ' Maps the time from s..1 onto 0..1. With s = 0.4, a frame at 0.7 becomes
            ' (0.7-0.4)/0.6 = 0.5.
            newRtms(1).Frames(i).Time = (newRtms(1).Frames(i).Time - ScaleFactor) / (1.0F - ScaleFactor)
        Next

        Return newRtms
    End Function

    ''' <summary>
    ''' When root motion is stored in TotalMove, it is first put back into the frames so that the
    ''' frames themselves are reversed. It is taken out again afterwards, so TotalMove is recomputed
    ''' for the reversed motion.
    ''' </summary>
    Public Sub Reverse(ByVal Linking As LinkProfiles)

        Dim i As Integer
        Dim TempRtm As rtm
        Dim n As Boolean
        If Not TotalMove.IsNull Then
            n = True
            ReTotalMove(Linking)
        End If
        TempRtm = New rtm
        TempRtm.SetAnim(Me)

        ' Frame i takes the data of frame n-1-i from the snapshot, and its time is mirrored with t
        ' → 1-t, so a frame at 0.25 ends up at 0.75.
        For i = 0 To FrameCount - 1
            Frames(i).SetFrame(TempRtm.Frames(FrameCount - 1 - i))
            Frames(i).Time = 1.0F - Frames(i).Time
        Next

        If n Then ReTotalMove(Linking)

    End Sub

    ''' <summary>
    ''' Inserts a frame halfway in time between IndexAfter and IndexAfter+1, so IndexAfter must be
    ''' before the last frame. Its pose comes from Generate using the two frames around it.
    ''' </summary>
    Public Sub GenerateFrame(ByVal IndexAfter As Integer, ByVal Linking As LinkProfile)

        Dim NewFrame As New rtmFrame
        Dim i As Integer

        NewFrame.SetFrame(Frames(IndexAfter))
        NewFrame.Time = (Frames(IndexAfter).Time + Frames(IndexAfter + 1).Time) / 2.0F
        FrameCount += 1

        ReDim Preserve Frames(FrameCount - 1)

        Frames(FrameCount - 1) = New rtmFrame
        ' Copies run from the back so that no frame is overwritten before it has been moved up.
        ' The slot added at the end is filled by the first copy.
        For i = FrameCount - 2 To IndexAfter + 1 Step -1
            Frames(i + 1).SetFrame(Frames(i))
        Next

        Frames(IndexAfter + 1).SetFrame(NewFrame)

        Frames(IndexAfter + 1).Generate(Frames(IndexAfter), Frames(IndexAfter + 2), Linking)
    End Sub
#Region "Move Editing"
    Public Function GetPivot(ByVal ComponentName As String, ByVal Linking As LinkProfile, _
        ByVal FrameIndex As Integer) As Tcoords

        GetPivot = Frames(FrameIndex).GetPivot(ComponentName, Linking)

    End Function

    Public Sub SetTransform(ByVal Component As String, ByVal FrameIndex As Integer, ByVal Transform As matrix3d)
        Frames(FrameIndex).SetTransform(Component, Transform)
    End Sub
    Public Function GetTransform(ByVal Component As String, ByVal FrameIndex As Integer) As matrix3d
        GetTransform = Frames(FrameIndex).GetTransform(Component)
    End Function

    Public Sub ApplyRelativeTransform(ByVal indexFrame As Integer, ByVal componentName As String, _
    ByVal OldMove As matrix3d, ByVal NewMove As matrix3d, ByVal Linking As LinkProfile)
        Frames(indexFrame).ApplyRelativeTransform(componentName, OldMove, NewMove, Linking)
    End Sub

    ''' <summary>
    ''' The frame indices come from a ListBox's selected indices, so the list's item order must
    ''' match the Frames order. The same applies to the other move-editing methods below.
    ''' </summary>
    Public Sub ResetComponent(ByVal ComponentName As String, ByVal Linking As LinkProfile, _
    ByVal ResetChildren As Boolean, ByVal FrameIndices As ListBox.SelectedIndexCollection)
        Dim i As Integer
        For i = 0 To FrameIndices.Count - 1
            Frames(FrameIndices(i)).ResetComponent(ComponentName, Linking, ResetChildren)
        Next
    End Sub
    Public Sub CopyComponentMove(ByVal ComponentName As String, ByVal CopiedFrame As rtmFrame, _
        ByVal Linking As LinkProfile, ByVal CopyChildren As Boolean, ByVal FrameIndices As ListBox.SelectedIndexCollection)
        Dim i As Integer
        For i = 0 To FrameIndices.Count - 1
            Frames(FrameIndices(i)).CopyComponentMove(ComponentName, CopiedFrame, Linking, _
                CopyChildren)
        Next
    End Sub
    Public Sub CancelTranslation(ByVal ComponentName As String, ByVal Linking As LinkProfile, _
        ByVal CancelChildrenTranslation As Boolean, ByVal FrameIndices As ListBox.SelectedIndexCollection)
        Dim i As Integer
        For i = 0 To FrameIndices.Count - 1
            Frames(FrameIndices(i)).CancelTranslation(ComponentName, Linking, _
                CancelChildrenTranslation)
        Next
    End Sub
    Public Sub Translate(ByVal ComponentName As String, ByVal TrCoords As Tcoords, _
        ByVal AbsoluteAxis As Boolean, ByVal Linking As LinkProfile, _
        ByVal FrameIndices As ListBox.SelectedIndexCollection)
        Dim i As Integer
        For i = 0 To FrameIndices.Count - 1
            Frames(FrameIndices(i)).Translate(ComponentName, TrCoords, AbsoluteAxis, _
                Linking)
        Next
    End Sub
    Public Sub ReScale(ByVal ComponentName As String, ByVal ReCoords As Tcoords, _
        ByVal AbsoluteAxis As Boolean, ByVal RescaleChildren As Boolean, ByVal Linking As LinkProfile, _
        ByVal FrameIndices As ListBox.SelectedIndexCollection)
        Dim i As Integer
        For i = 0 To FrameIndices.Count - 1
            Frames(FrameIndices(i)).ReScale(ComponentName, ReCoords, AbsoluteAxis, _
                RescaleChildren, Linking)
        Next
    End Sub
    Public Sub Rotate(ByVal ComponentName As String, ByVal Coords As Tcoords, _
        ByVal AbsolutePivot As Boolean, ByVal AbsoluteAxis As Boolean, ByVal Linking As LinkProfile, _
        ByVal FrameIndices As ListBox.SelectedIndexCollection)
        Dim i As Integer
        For i = 0 To FrameIndices.Count - 1
            Frames(FrameIndices(i)).Rotate(ComponentName, Coords, AbsolutePivot, _
                AbsoluteAxis, Linking)
        Next
    End Sub

    ''' <summary>
    ''' Uses the first frame's offset, inverted, for every frame, so the whole animation shifts
    ''' while the motion between frames stays the same.
    ''' </summary>
    Public Sub ReCenter(ByVal Linking As LinkProfiles)
        Dim i As Integer
        Dim offset As Tcoords
        offset = Frames(0).Get2Doffset(Linking)
        offset.invert()
        For i = 0 To FrameCount - 1
            Frames(i).AddOffset(offset)
        Next
    End Sub
    ''' <summary>
    ''' Each frame is recentred by its own offset, which also removes the motion between frames.
    ''' </summary>
    Public Sub ReCenterAll(ByVal Linking As LinkProfiles)
        Dim i As Integer
        Dim offset As Tcoords
        For i = 0 To FrameCount - 1
            offset = Frames(i).Get2Doffset(Linking)
            offset.invert()
            Frames(i).AddOffset(offset)
        Next
    End Sub
    Public Sub AddOffset(ByVal offset As Tcoords)
        Dim i As Integer
        For i = 0 To FrameCount - 1
            Frames(i).AddOffset(offset)
        Next
    End Sub
    Public Function Get2dOffset(ByVal Linking As LinkProfiles) As Tcoords
        Get2dOffset = Frames(0).Get2Doffset(Linking)
    End Function
#End Region

    ''' <summary>
    ''' Toggles the root motion. When TotalMove is null, the X and Z movement from the first frame
    ''' to the last is moved out of the frames into TotalMove. Otherwise it is added back into the
    ''' frames, and TotalMove is nulled.
    ''' </summary>
    Public Sub ReTotalMove(ByVal Linking As LinkProfiles)

        Dim i As Integer
        Dim offset As Tcoords
        Dim FrameMove As Tcoords

        If TotalMove.IsNull Then
            offset = Frames(0).Get2Doffset(Linking)
            FrameMove = Frames(FrameCount - 1).Get2Doffset(Linking)
            TotalMove.X = FrameMove.X - offset.X
            TotalMove.Y = 0
            TotalMove.Z = FrameMove.Z - offset.Z

            FrameMove = New Tcoords
            For i = 0 To FrameCount - 1
                ' Each frame loses the root motion in proportion to its time. Example: with
                ' TotalMove.X = 4, a frame at time 0.5 is shifted by -2 in X, and the last frame
                ' is shifted by -4.
                FrameMove.X = -1 * TotalMove.X * Frames(i).Time
                FrameMove.Y = 0
                FrameMove.Z = -1 * TotalMove.Z * Frames(i).Time
                Frames(i).AddOffset(FrameMove)
            Next
        Else
            Dim RootMove As New Tcoords
            For i = 0 To FrameCount - 1
                ' This is the reverse of the branch above: frame i gets TotalMove times its time
                ' added back.
                RootMove.X = TotalMove.X * Frames(i).Time
                RootMove.Y = 0
                RootMove.Z = TotalMove.Z * Frames(i).Time
                Frames(i).AddOffset(RootMove)
            Next
            TotalMove.setnull()
        End If
    End Sub

End Class
