' PLACEHOLDER: to be written (issue 7)
Public Class IniReader
    Public Sub New(ByVal path As String)
    End Sub
    Public Function ReadString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Throw New NotImplementedException
    End Function
    Public Function ReadInteger(ByVal section As String, ByVal key As String, ByVal defaultValue As Integer) As Integer
        Throw New NotImplementedException
    End Function
    Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As String)
        Throw New NotImplementedException
    End Sub
    Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As Integer)
        Throw New NotImplementedException
    End Sub
End Class
