' PLACEHOLDER: to be written (issue 7)
Public Class LinkNode
    Public ComponentName As String
    Public pivot As New Tcoords
    Public parent As LinkNode
    Public children() As LinkNode
    Public Sub init(ByVal name As String, ByVal ini As IniReader)
        Throw New NotImplementedException
    End Sub
    Public Sub SetNode(ByVal node As LinkNode)
        Throw New NotImplementedException
    End Sub
    Public Sub SetParent(ByVal node As LinkNode)
        Throw New NotImplementedException
    End Sub
    Public Sub addChild(ByVal node As LinkNode)
        Throw New NotImplementedException
    End Sub
    Public Sub RemoveChild(ByVal name As String)
        Throw New NotImplementedException
    End Sub
    Public Sub DisplayTree(ByVal nodes As TreeNodeCollection, ByVal TranslatorOn As Boolean)
        Throw New NotImplementedException
    End Sub
    Public Sub UpdateTransName(ByVal ini As IniReader)
        Throw New NotImplementedException
    End Sub
End Class
