' PLACEHOLDER: to be written (issue 5)
Public Module LZSS
    Public Sub Decode(ByVal input() As Byte, ByVal output() As Byte)
        Throw New NotImplementedException
    End Sub
End Module
