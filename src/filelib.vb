''' <summary>
''' File name helpers.
''' </summary>
Public Module filelib
    ''' <summary>
    ''' The extension of path with its dot, such as ".paa"; "" when it has none.
    ''' </summary>
    Public Function GetFileExtension(ByVal path As String) As String
        Return System.IO.Path.GetExtension(path)
    End Function
End Module
