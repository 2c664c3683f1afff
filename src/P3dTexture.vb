''' <summary>
''' Loads a texture image chosen by file extension: paa and pac through Paa, jpg and jpeg through a
''' stream, and a 512 by 512 checker placeholder for any other extension or a missing file.
''' GenerateChecker can add two checker bitmaps of the image's size, which GetBmp returns for
''' indexes 1 and 2, while index 0 returns the image.
''' </summary>
Public Class P3dTexture

    Private bmp As Bitmap
    Private Checkers() As Bitmap

    Public Filename As String = ""
    Public strName As String = ""
    Private type As Integer 'PAA or Other
    Public alphaDepth As Integer = 0

    ''' <summary>
    ''' Index 1 gives the 8-pixel checker and 2 the 32-pixel one; without checkers every index
    ''' returns the image.
    ''' </summary>
    Public Function GetBmp(ByVal CheckerIndex As Integer) As Bitmap
        If CheckerIndex = 0 Or Checkers Is Nothing Then
            Return Me.bmp
        Else
            Return Me.Checkers(CheckerIndex - 1)
        End If

    End Function

    Public Function GetBitmap() As Bitmap
        Return bmp
    End Function

    ''' <summary>
    ''' Dir is joined to the name by plain concatenation, so it must already end with a separator.
    ''' </summary>
    Public Sub Load(ByVal Dir As String, ByVal strTextureName As String, ByVal Checkers As Boolean)
        Me.strName = strTextureName
        Load(Dir & strTextureName, Checkers)
    End Sub


    Private Sub Load(ByVal filename As String, ByVal Checkers As Boolean)
        Dim ext As String = ""
        ' The extension is read only for existing files, so a missing file falls through to the
        ' placeholder.
        If System.IO.File.Exists(filename) = True Then ext = filelib.GetFileExtension(filename)
        Dim strExt As String = ext.ToLower

        If strExt = ".paa" OrElse strExt = ".pac" Then
            Dim p As New Paa
            p.FileName = filename
            p.ReadFromPaa()
            Me.Load(p, Checkers)

        ElseIf strExt = ".jpg" OrElse strExt = ".jpeg" Then
            ' Read through a stream: under Mono, FromFile does not map the backslashes of texture
            ' names.
            Me.bmp = Bitmap.FromStream(System.IO.File.OpenRead(filename))
            If Checkers = True Then
                GenerateChecker()
            End If

        Else
            Load(512, 512, Checkers)

        End If
    End Sub

    Public Sub Load(ByRef paa As Paa, ByVal Checkers As Boolean)
        Me.bmp = paa.GetBitmap(0)
        Me.alphaDepth = paa.MipMaps(0).AlphaDepth
        If Checkers = True Then
            GenerateChecker()
        End If
    End Sub

    ''' <summary>
    ''' Generates checkers whatever the flag, then replaces the blank image with the 8-pixel
    ''' checker.
    ''' </summary>
    Public Sub Load(ByVal Width As Integer, ByVal Height As Integer, ByVal Checkers As Boolean)
        Me.bmp = New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppPArgb)
        GenerateChecker()
        Me.bmp = Me.Checkers(0)
    End Sub

    Private Sub GenerateChecker()
        Dim i As Integer
        ReDim Checkers(1)
        Dim checkBrush As New SolidBrush(Color.FromArgb(255, 170, 170, 170))
        For i = 0 To 1
            '  <8 >32 
            Dim BitmapColor As Bitmap
            Dim sq As Integer
            If i = 0 Then
                sq = 8
            Else
                sq = 32
            End If

            BitmapColor = New Bitmap(bmp.Width, bmp.Height, Imaging.PixelFormat.Format32bppPArgb)
            Dim gr As Graphics = Graphics.FromImage(BitmapColor)
            gr.Clear(Color.FromArgb(255, 85, 85, 85))
            Dim x, y As Integer
            For x = 0 To (bmp.Width / sq) - 1
                For y = 0 To (bmp.Height / sq) - 1
                    ' Fills a square when x and y have the same parity: Math.Round rounds halves
                    ' to even, so the difference is 0 for even and 0.5 for odd, e.g. (1, 3) is
                    ' filled and (1, 2) is not.
                    If Math.Abs((Math.Round(x / 2) - (x / 2))) = Math.Abs((Math.Round(y / 2) - (y / 2))) Then
                        gr.FillRectangle(checkBrush, New Rectangle(x * sq, y * sq, sq, sq))
                    End If
                Next y
            Next x
            gr.Dispose()
            Me.Checkers(i) = BitmapColor
        Next
        checkBrush.Dispose()
    End Sub

End Class
