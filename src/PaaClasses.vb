Imports System.IO
Imports System.Drawing.Imaging

''' <summary>
''' One tag block of the file: an 8-byte name, a 4-byte little-endian length, then that many data
''' bytes; the name is kept in file byte order and only reversed for display by StrName.
''' </summary>
Public Class PaaTag
    Public name() As Byte
    Public size() As Byte
    Public data() As Byte

    ''' <summary>
    ''' ReDim gives upper bounds, so name holds 8 bytes and size holds 4.
    ''' </summary>
    Public Sub init()
        ReDim name(7)
        ReDim size(3)
    End Sub
    ''' <summary>
    ''' The caller has already read the first two name bytes to test them for the end marker, so
    ''' they arrive here as B1 and B2 and only the remaining six are read from the stream.
    ''' </summary>
    Public Sub ReadFromPaa(ByVal B1 As Byte, ByVal B2 As Byte, ByRef PaaReader As BinaryReader)
        init()
        name(0) = B1
        name(1) = B2

        For i = 2 To 7
            name(i) = PaaReader.ReadByte()
        Next

        size = PaaReader.ReadBytes(4)
        ' BinaryReader.ReadBytes silently returns a short array at end of stream, so a length
        ' larger than what is left is turned into an EndOfStreamException here instead of a
        ' truncated data array.
        If iSize() > PaaReader.BaseStream.Length - PaaReader.BaseStream.Position Then
            Throw New EndOfStreamException()
        End If
        data = PaaReader.ReadBytes(CInt(iSize))
    End Sub
    ''' <summary>
    ''' The stored size bytes are written back as they are and are not recomputed from data, so
    ''' anyone who changes data must update size to match or the file will no longer parse.
    ''' </summary>
    Public Sub WriteToPaa(ByRef PaaWriter As BinaryWriter)
        PaaWriter.Write(name)
        PaaWriter.Write(size)
        PaaWriter.Write(data)
    End Sub
    ''' <summary>
    ''' Little-endian: size bytes 10 00 00 00 give 16, and 00 01 00 00 give 256.
    ''' </summary>
    Public Function iSize() As UInt32
        Return CType(size(3) * 16777216 + size(2) * 65536 + size(1) * 256 + size(0), UInt32)
    End Function
    ''' <summary>
    ''' Builds the string from name(7) down to name(0), so stored bytes G,G,A,T,G,A,L,F read as
    ''' "FLAGTAGG", the form GetInfo matches against.
    ''' </summary>
    Public Function StrName() As String
        Dim s As String = ""
        Dim i As Integer = 0
        For i = 7 To 0 Step -1
            s = s & Chr(name(i))
        Next
        Return s
    End Function
    ''' <summary>
    ''' Only the two recognised tag names produce text; any other tag gives an empty string.
    ''' AVGCTAGG data is stored B,G,R,A, hence the reversed indices.
    ''' </summary>
    Public Function GetInfo() As String
        Dim s As String = ""
        Select Case StrName()
            Case "FLAGTAGG"
                s = "flag = " & data(0)
            Case "AVGCTAGG"
                s = ""
                s = s & "R:" & data(2) & ", "
                s = s & "G:" & data(1) & ", "
                s = s & "B:" & data(0) & ", "
                s = s & "A:" & data(3)
        End Select
        Return s
    End Function
End Class
''' <summary>
''' One mipmap level: a 2-byte width, a 2-byte height, a 3-byte data length (all little-endian),
''' then the encoded pixel data. HexType, copied from the parent file's type, selects the decoder,
''' and bmp caches the decoded image.
''' </summary>
Public Class PaaMipmap
    Public Width() As Byte, Height() As Byte, Size() As Byte, Data() As Byte
    Public HexType As String, bmp As Bitmap
    ''' <summary>
    ''' Set by Decode to 1, 4 or 8 when any pixel has alpha below 255, and left at 0 otherwise; it
    ''' is never reset, so a repeated Decode keeps any earlier value.
    ''' </summary>
    Public AlphaDepth As Integer = 0

    Public Sub init(ByVal hexType As String)
        ReDim Height(1), Width(1), Size(2)
        Me.HexType = hexType
    End Sub
    ''' <summary>
    ''' The first three header bytes were read by the caller to test for the all-zero terminator, so
    ''' they are passed in and only the second height byte is read here.
    ''' </summary>
    Public Sub ReadFromPaa(ByVal B1 As Byte, ByVal B2 As Byte, ByVal B3 As Byte, ByRef PaaReader As BinaryReader, ByVal Hextype As String)
        init(Hextype)
        Width(0) = B1
        Width(1) = B2
        Height(0) = B3
        Height(1) = PaaReader.ReadByte()
        Size = PaaReader.ReadBytes(3)
        ' Same guard as in PaaTag: a length beyond the remaining stream raises
        ' EndOfStreamException rather than yielding short data.
        If iSize() > PaaReader.BaseStream.Length - PaaReader.BaseStream.Position Then
            Throw New EndOfStreamException()
        End If
        Data = PaaReader.ReadBytes(CInt(iSize))
    End Sub
    Public Sub WriteToPaa(ByRef PaaWriter As BinaryWriter)
        PaaWriter.Write(Width)
        PaaWriter.Write(Height)
        PaaWriter.Write(Size)
        PaaWriter.Write(Data)
    End Sub

    ''' <summary>
    ''' 24-bit little-endian: bytes 00 10 00 give 4096.
    ''' </summary>
    Public Function iSize() As UInt32
        Return CType(Size(2) * 65536 + Size(1) * 256 + Size(0) * 1, UInt32)
    End Function
    ''' <summary>
    ''' Bytes 00 01 give a width of 256.
    ''' </summary>
    Public Function iWidth() As UInt32
        Return CType(Width(1) * 256 + Width(0) * 1, UInt32)
    End Function
    Public Function iHeight() As UInt32
        Return CType(Height(1) * 256 + Height(0) * 1, UInt32)
    End Function
    Public Function GetInfo() As String
        Return "Data Size: " & Data.Length
    End Function

    ''' <summary>
    ''' Expected decoded byte count: two bytes per pixel for the 16-bit formats, half a byte per
    ''' pixel for FF01. For example, 256×256 gives 131072 for "1555" and 32768 for "FF01". Any other
    ''' type gives 0.
    ''' </summary>
    Public Function outputSize() As ULong
        Select Case HexType
            Case "1555", "8080", "4444"
                Return (iWidth() * iHeight()) * 2
            Case "FF01"
                Return CType(iWidth() * iHeight() / 2, UInt64)
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' Returns False, leaving bmp unset, for every type except the three 16-bit formats and FF01.
    ''' Colours are written premultiplied by alpha to match the Format32bppPArgb bitmap.
    ''' </summary>
    Public Function Decode() As Boolean
        Select Case HexType
            Case "1555", "8080", "4444"
                Dim a As Integer, r As Integer, g As Integer, b As Integer
                Dim imgData() As Byte
                ' An upper bound of outputSize - 1 makes the buffer exactly outputSize bytes, one
                ' 16-bit word per pixel.
                Dim tmpData(CType(Me.outputSize - 1, Integer)) As Byte
                ' The buffer, sized to the expected output, is passed to LZSS.Decode together with
                ' the raw Data; the loop below reads it as pixel words.
                LZSS.Decode(Data, tmpData)
                Dim pic As BitmapData, ptr As IntPtr
                Dim bmpPos As Drawing.Rectangle
                Dim i As Integer = 0, j As Integer = 0, currentByte As Integer
                Dim x As Integer = 0

                bmp = New Bitmap(CType(iWidth, Int32), CType(iHeight, Int32), System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                bmpPos = New Drawing.Rectangle(0, 0, CType(iWidth, Int32), CType(iHeight, Int32))
                ' Pixels are assembled in the managed imgData array and copied into the locked
                ' bitmap in one go; at 32 bits per pixel each row is exactly width*4 bytes, so the
                ' flat layout matches the bitmap rows.
                pic = bmp.LockBits(bmpPos, System.Drawing.Imaging.ImageLockMode.ReadWrite, bmp.PixelFormat)
                ReDim imgData(iHeight() * iWidth() * 4 - 1)
                ptr = pic.Scan0
                For i = 0 To tmpData.Length - 1 Step 2
                    ' Little-endian word: the low byte comes first in the buffer.
                    currentByte = (tmpData(i) + (tmpData(i + 1) * 256))
                    Select Case HexType
                        Case "1555"
                            ' The top bit gives alpha 0 or 255. Each 5-bit channel is multiplied
                            ' by 8 (31 becomes 248) and then by a/255, so a transparent pixel
                            ' becomes 0,0,0; for example, word &HFFFF gives a=255 and r=g=b=248.
                            a = 255 * (currentByte >> 15)
                            r = CType((currentByte >> 10 And 31) * 8 * a / 255, Integer)
                            g = CType((currentByte >> 5 And 31) * 8 * a / 255, Integer)
                            b = CType((currentByte And 31) * 8 * a / 255, Integer)
                            If a < 255 Then
                                AlphaDepth = 1
                            End If
                        Case "8080"
                            ' The high byte is alpha and the low byte is one luminance value
                            ' copied to all three channels; for example, word &H80FF gives a=128
                            ' and r=g=b=128 after premultiplying.
                            a = (currentByte >> 8)
                            r = CType((currentByte And 255) * a / 255, Integer)
                            g = CType((currentByte And 255) * a / 255, Integer)
                            b = CType((currentByte And 255) * a / 255, Integer)
                            If a < 255 Then
                                AlphaDepth = 8
                            End If
                        Case "4444"
                            ' 17 spreads a nibble over 0 to 255, so 15 is fully opaque.
                            a = ((currentByte >> 12)) * 17
                            ' For example, word &HF800 gives a=15*17=255, r=8*17=136, and g=b=0.
                            r = CType((currentByte >> 8 And 15) * 17 * a / 255, Integer)
                            g = CType((currentByte >> 4 And 15) * 17 * a / 255, Integer)
                            b = CType((currentByte And 15) * 17 * a / 255, Integer)
                            If a < 255 Then
                                AlphaDepth = 4
                            End If
                    End Select

                    ' Pixel (x, j) starts at byte (j*width + x)*4, with bytes in B,G,R,A order as
                    ' GDI+ stores 32-bit pixels.
                    imgData(j * iWidth() * 4 + x * 4) = CType(b, Byte)
                    imgData(j * iWidth() * 4 + x * 4 + 1) = CType(g, Byte)
                    imgData(j * iWidth() * 4 + x * 4 + 2) = CType(r, Byte)
                    imgData(j * iWidth() * 4 + x * 4 + 3) = CType(a, Byte)

                    ' Pixels fill rows left to right; when x passes the last column it wraps to 0
                    ' and the row index j advances.
                    x = x + 1
                    If x > iWidth() - 1 Then
                        x = 0 : j = j + 1
                    End If

                Next
                ' The copy must happen while the bits are locked, because Scan0 is only valid
                ' until UnlockBits.
                System.Runtime.InteropServices.Marshal.Copy(imgData, 0, ptr, imgData.Length)
                bmp.UnlockBits(pic)
                Return True
            ' DXT1: each 8-byte block covers 4×4 pixels, holding two RGB565 endpoint colours
            ' followed by 32 bits of 2-bit palette indices. Data is read directly, with no LZSS
            ' step.
            Case "FF01"
                Dim x As Integer = 0, y As Integer = 0
                Dim imgData() As Byte
                Dim pic As BitmapData, ptr As IntPtr
                Dim colVal(3) As Drawing.Color
                Dim col0 As UInt64, col1 As UInt64, bits As UInt64, q As UInt64, shift As UInt64
                Dim r0 As Integer, g0 As Integer, b0 As Integer, r1 As Integer, g1 As Integer, b1 As Integer
                Dim bmpPos As System.Drawing.Rectangle
                Dim c As Integer, y1 As Integer, x1 As Integer, k As Integer, pos As Integer

                bmp = New Bitmap(CType(iWidth, Int32), CType(iHeight, Int32), System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                bmpPos = New Drawing.Rectangle(0, 0, CType(iWidth, Int32), CType(iHeight, Int32))
                pic = bmp.LockBits(bmpPos, System.Drawing.Imaging.ImageLockMode.ReadWrite, bmp.PixelFormat)
                ReDim imgData(iHeight() * iWidth() * 4 - 1)
                ptr = pic.Scan0

                ' The loop runs only over whole 8-byte blocks, so any trailing bytes shorter than
                ' a block are ignored.
                For pos = 0 To Data.Length - 8 Step 8

                    col0 = CType(Data(pos) + Data(pos + 1) * 256, UInt64)
                    col1 = CType(Data(pos + 2) + Data(pos + 3) * 256, UInt64)
                    ' 565 expansion: red and blue are 5 bits times 8, green is 6 bits times 4. For
                    ' example, col0 = &HF800 gives r0=248 and g0=b0=0.
                    r0 = CType((((col0 >> 11) And 31) * 8), Integer)
                    g0 = CType((((col0 >> 5) And 63) * 4), Integer)
                    b0 = CType(((col0 And 31) * 8), Integer)
                    r1 = CType((((col1 >> 11) And 31) * 8), Integer)
                    g1 = CType((((col1 >> 5) And 63) * 4), Integer)
                    b1 = CType(((col1 And 31) * 8), Integer)
                    colVal(0) = Color.FromArgb(255, r0, g0, b0)
                    colVal(1) = Color.FromArgb(255, r1, g1, b1)
                    ' If col0 > col1 as numbers, the block uses four opaque colours, with the
                    ' middle two at the thirds between the endpoints; r0=248 and r1=0 give 165 and
                    ' 83. Otherwise index 2 is the midpoint and index 3 is transparent black.
                    If col0 > col1 Then
                        colVal(2) = Color.FromArgb(255, CType(2 / 3 * r0 + 1 / 3 * r1, Integer), CType(2 / 3 * g0 + 1 / 3 * g1, Integer), CType(2 / 3 * b0 + 1 / 3 * b1, Integer))
                        colVal(3) = Color.FromArgb(255, CType(1 / 3 * r0 + 2 / 3 * r1, Integer), CType(1 / 3 * g0 + 2 / 3 * g1, Integer), CType(1 / 3 * b0 + 2 / 3 * b1, Integer))
                    Else
                        colVal(2) = Color.FromArgb(255, CType(0.5 * r0 + 0.5 * r1, Integer), CType(0.5 * g0 + 0.5 * g1, Integer), CType(0.5 * b0 + 0.5 * b1, Integer))
                        colVal(3) = Color.FromArgb(0, 0, 0, 0)
                    End If
                    c = 0
                    bits = 0
                    ' The four index bytes are combined little-endian, so the byte at pos+4 holds
                    ' the lowest bits.
                    For k = pos + 4 To pos + 7
                        q = Data(k)
                        shift = (k - (pos + 4)) * 8
                        q = q << shift
                        bits = bits + q
                    Next
                    For y1 = 0 To 3
                        For x1 = 0 To 3
                            ' Block pixel (x1, y1) uses bits 2*(4*y1+x1), so the first pixel row
                            ' comes from the lowest byte; shifting is applied after the arithmetic
                            ' and And applies last.
                            c = CInt(bits >> (y1 * 4 + x1) * 2 And 3)
                            ' Blocks that hang over the right or bottom edge, when a dimension is
                            ' not a multiple of 4, have their extra pixels dropped.
                            If x + x1 < iWidth() And y + y1 < iHeight() Then
                                imgData((y + y1) * iWidth() * 4 + (x + x1) * 4) = colVal(c).B
                                imgData((y + y1) * iWidth() * 4 + (x + x1) * 4 + 1) = colVal(c).G
                                imgData((y + y1) * iWidth() * 4 + (x + x1) * 4 + 2) = colVal(c).R
                                imgData((y + y1) * iWidth() * 4 + (x + x1) * 4 + 3) = colVal(c).A
                                If colVal(c).A < 255 Then
                                    AlphaDepth = 1
                                End If
                            End If
                        Next
                    Next
                    ' Blocks run left to right; passing the last column moves down one block row
                    ' of 4 pixels.
                    x = x + 4
                    If x > iWidth() - 1 Then
                        x = 0 : y = y + 4
                    End If

                Next
                'kopieren und bmp zurückgeben
                System.Runtime.InteropServices.Marshal.Copy(imgData, 0, ptr, imgData.Length)
                bmp.UnlockBits(pic)
                Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Decodes once and serves the cached bitmap afterwards. For an unsupported type, bmp stays
    ''' Nothing, so every call retries Decode and returns a new blank bitmap of the mipmap's size.
    ''' </summary>
    Public Function GetBitmap() As Bitmap
        Dim OK As Boolean = True
        If bmp Is Nothing Then OK = Decode()
        If OK Then
            Return bmp
        Else
            Return New Bitmap(CType(iWidth, Int32), CType(iHeight, Int32), System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        End If
    End Function
End Class
''' <summary>
''' A whole file: 2 type bytes, tags up to a two-zero-byte marker, then mipmaps up to a
''' three-zero-byte marker.
''' </summary>
Public Class Paa
    Public FileName As String, Type() As Byte, Tags() As PaaTag, MipMaps() As PaaMipmap

    ''' <summary>
    ''' Tags and MipMaps are appended to, not cleared, so a second call adds entries after the
    ''' existing ones. Any error closes the stream and shows a message box, keeping whatever was
    ''' read before the failure.
    ''' </summary>
    Public Sub ReadFromPaa()
        Dim PaaStream As FileStream = Nothing
        Try
            PaaStream = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)

            Dim PaaReader As BinaryReader = New BinaryReader(PaaStream)

            Dim b1 As Byte
            Dim b2 As Byte
            Dim b3 As Byte
            Dim bEnd As Boolean
            Dim u As Integer

            ReDim Type(1)
            Type(0) = PaaReader.ReadByte
            Type(1) = PaaReader.ReadByte

            bEnd = False
            Do Until bEnd = True
                b1 = PaaReader.ReadByte
                b2 = PaaReader.ReadByte
                ' Two zero bytes where a tag name would start end the tag list.
                bEnd = (b1 = 0 And b2 = 0)
                If bEnd = False Then

                    If Not Tags Is Nothing Then
                        u = Tags.Length
                    Else
                        u = 0
                    End If

                    ' Arrays grow by one element for each entry read.
                    ReDim Preserve Tags(u)
                    Tags(u) = New PaaTag
                    Tags(u).ReadFromPaa(b1, b2, PaaReader)
                End If
            Loop

            bEnd = False
            Do Until bEnd = True
                b1 = PaaReader.ReadByte
                b2 = PaaReader.ReadByte
                b3 = PaaReader.ReadByte

                ' A mipmap with width 0 and first height byte 0 marks the end of the list.
                bEnd = (b1 = 0 And b2 = 0 And b3 = 0)
                If bEnd = False Then
                    If Not MipMaps Is Nothing Then
                        u = MipMaps.Length
                    Else
                        u = 0
                    End If

                    ReDim Preserve MipMaps(u)
                    MipMaps(u) = New PaaMipmap
                    ' Each mipmap receives the file's type string, which later selects its
                    ' decoder.
                    MipMaps(u).ReadFromPaa(b1, b2, b3, PaaReader, HexType())
                End If
            Loop

            PaaStream.Close()
        Catch ex As Exception
            If Not PaaStream Is Nothing Then PaaStream.Close()
            MsgBox("Error PaaClass.ReadFromPaa: " & ex.Message, MsgBoxStyle.Critical, "Error...")
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors ReadFromPaa: type, tags, a two-byte zero marker, mipmaps, then trailing zeros.
    ''' TagCount and MipMapCount return -1 when empty, so those loops run zero times.
    ''' </summary>
    Public Sub WriteToPaa()
        Dim i As Integer = 0
        Dim PaaWriter As BinaryWriter = New BinaryWriter(File.Create(FileName))
        PaaWriter.Write(Type)

        For i = 0 To TagCount() - 1
            Tags(i).WriteToPaa(PaaWriter)
        Next
        For i = 0 To 1
            PaaWriter.Write(CByte(0))
        Next

        For i = 0 To MipMapCount() - 1
            MipMaps(i).WriteToPaa(PaaWriter)
        Next
        ' Six zero bytes are written; the reader takes the first three as the mipmap end marker.
        For i = 0 To 5
            PaaWriter.Write(CByte(0))
        Next
        PaaWriter.Close()
    End Sub

    Public Function StrType() As String
        Select Case HexType()
            Case "1555"
                StrType = "RGBA 5:5:5:1"
            Case "4444"
                StrType = "RGBA 4:4:4:4"
            Case "8888"
                StrType = "RGBA 8:8:8:8"
            Case "8080"
                StrType = "Luminosity/alpha 8:8"
            Case "4747"
                StrType = "Index Palette (P8)"

            Case "FF01"
                StrType = "DXT1"
            Case "FF02"
                StrType = "DXT2"
            Case "FF03"
                StrType = "DXT3"
            Case "FF04"
                StrType = "DXT4"
            Case "FF05"
                StrType = "DXT5"

            Case Else
                StrType = "unknown type " & HexType()
        End Select
    End Function
    ''' <summary>
    ''' Type is little-endian and formatted as uppercase hex without leading zeros: bytes 01 FF give
    ''' "FF01", and bytes 55 15 give "1555".
    ''' </summary>
    Public Function HexType() As String
        Return Hex$(Type(1) * 256 + Type(0))
    End Function
    ''' <summary>
    ''' Returns -1, not 0, when no tag array exists, so loops to TagCount()-1 do nothing.
    ''' </summary>
    Public Function TagCount() As Integer
        If Tags Is Nothing Then
            Return -1
        Else
            Return Tags.Length
        End If
    End Function
    Public Function StrTagName(ByVal i As Integer) As String
        Return Tags(i).StrName
    End Function
    Public Function MipMapCount() As Integer
        If MipMaps Is Nothing Then
            Return -1
        Else
            Return MipMaps.Length
        End If
    End Function
    ''' <summary>
    ''' Later tags shift down one place and the array shrinks by one; removing the only tag leaves
    ''' an empty array, so TagCount becomes 0 rather than -1.
    ''' </summary>
    Public Sub RemoveTag(ByVal index As Integer)
        Tags(index) = Nothing

        For i = index + 1 To Tags.Length - 1
            Tags(i - 1) = Tags(i)
        Next

        ReDim Preserve Tags(Tags.Length - 1 - 1)
    End Sub
    Public Sub RemoveTags()
        Tags = Nothing
    End Sub
    Public Sub RemoveMipmap(ByVal index As Integer)
        MipMaps(index) = Nothing

        For i = index + 1 To MipMaps.Length - 1
            MipMaps(i - 1) = MipMaps(i)
        Next

        ReDim Preserve MipMaps(MipMaps.Length - 1 - 1)
    End Sub

    Public Function GetTagInfo(ByVal index As Integer) As String
        Return Tags(index).GetInfo
    End Function
    Public Function GetMipMapInfo(ByVal index As Integer) As String
        Return MipMaps(index).GetInfo
    End Function

    ''' <summary>
    ''' Re-decodes unconditionally, replacing any cached bitmap; the success flag is discarded.
    ''' </summary>
    Public Sub decodeMipMap(ByVal index As Integer)
        MipMaps(index).Decode()
    End Sub
    Public Function GetBitmap(ByVal index As Integer) As Drawing.Bitmap
        Return MipMaps(index).GetBitmap()
    End Function
End Class
