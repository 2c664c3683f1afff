Option Strict On
Imports System.IO

''' <summary>
''' One named LOD tag: a 64-byte name field, a 4-byte length, then the data.
''' </summary>
Public Class p3dLodTag
    Public Name As Byte(), Size As Byte(), Data As Byte()
    Public StrName As String
    Public iSize As UInt32
    Public MyLod As p3dLod

    Public Function ReadFromFile(ByRef P3dReader As BinaryReader, ByRef lod As p3dLod) As Boolean
        MyLod = lod

        Name = P3dReader.ReadBytes(64)
        Size = P3dReader.ReadBytes(4)
        iSize = BConv.BytesToUint32(Size)
        Data = P3dReader.ReadBytes(CType(iSize, Int32))

        Dim i As Integer = 0
        Dim bEnd As Boolean = False
        StrName = ""
        ' Only the first 32 name bytes are scanned, stopping at the first zero byte.
        While bEnd = False And i <= 31
            If Name(i) = 0 Then
                bEnd = True
            Else
                StrName = StrName & Chr(Name(i))
                i = i + 1
            End If
        End While
        ' True when this tag is the "#EndOfFile#" tag.
        Return (StrName = "#EndOfFile#")
    End Function
    ''' <summary>
    ''' Array fields are reference types, so the copy shares Name, Size and Data with the source
    ''' tag.
    ''' </summary>
    Public Sub Copy(ByRef tag As p3dLodTag, ByRef lod As p3dLod)
        MyLod = lod
        Name = tag.Name
        Size = tag.Size
        iSize = tag.iSize
        Data = tag.Data
        StrName = tag.StrName
    End Sub
    Public Sub WriteToFile(ByRef P3dWriter As BinaryWriter)
        P3dWriter.Write(Name)
        P3dWriter.Write(Size)
        P3dWriter.Write(Data)
    End Sub
End Class
