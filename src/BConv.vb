''' <summary>
''' Conversions between the byte fields of P3D and RTM files and .NET values. Text is in the ANSI
''' code page, the one Chr uses for tag names, so names read back to the same bytes (under Mono
''' Encoding.Default is UTF-8, which turns every byte above 127 into U+FFFD).
''' </summary>
Public Module BConv
    ''' <summary>
    ''' A zero-terminated byte field to a String; without a zero the whole field is taken.
    ''' </summary>
    Public Function BytesToStr(ByVal bytes() As Byte) As String
        Dim length As Integer = Array.IndexOf(bytes, CByte(0))
        If length < 0 Then length = bytes.Length
        Return System.Text.Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(bytes, 0, length)
    End Function
    ''' <summary>
    ''' Four little-endian bytes to an unsigned integer.
    ''' </summary>
    Public Function BytesToUint32(ByVal bytes() As Byte) As UInteger
        Return BitConverter.ToUInt32(bytes, 0)
    End Function
    ''' <summary>
    ''' A String to a 32-byte field padded with zeros.
    ''' </summary>
    Public Function StringTozstr32(ByVal str As String) As Byte()
        Dim field(31) As Byte
        Dim bytes() As Byte = System.Text.Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetBytes(str)
        Array.Copy(bytes, field, Math.Min(bytes.Length, 32))
        Return field
    End Function
End Module
