''' <summary>
''' The LZSS compression of the 1555, 4444 and 8080 PAA mipmaps.
''' </summary>
Public Module LZSS
    ''' <summary>
    ''' Unpacks input into output and stops when output is full, so bytes after the packed data
    ''' (the checksum) are not read. A flag byte comes before each run of eight items; its bits, low
    ''' bit first, mark a literal byte (1) or a back-reference (0). A back-reference is two bytes:
    ''' the distance back from the current output position is the first byte plus the high four
    ''' bits of the second as bits 8 to 11, and the length is the low four bits of the second plus
    ''' 3. It may overlap the bytes it writes; positions before the start of output read as spaces.
    ''' </summary>
    Public Sub Decode(ByVal input() As Byte, ByVal output() As Byte)
        Dim inPos As Integer = 0, outPos As Integer = 0
        Dim flags As Integer = 0, bit As Integer = 8
        Dim distance As Integer, length As Integer, i As Integer

        Do While outPos < output.Length
            If bit = 8 Then
                flags = input(inPos)
                inPos = inPos + 1
                bit = 0
            End If
            If (flags >> bit And 1) = 1 Then
                output(outPos) = input(inPos)
                inPos = inPos + 1
                outPos = outPos + 1
            Else
                distance = input(inPos) + (input(inPos + 1) And &HF0) * 16
                length = (input(inPos + 1) And &HF) + 3
                inPos = inPos + 2
                For i = 1 To length
                    If outPos >= output.Length Then Exit For
                    If outPos - distance < 0 Then
                        output(outPos) = 32
                    Else
                        output(outPos) = output(outPos - distance)
                    End If
                    outPos = outPos + 1
                Next
            End If
            bit = bit + 1
        Loop
    End Sub
End Module
