''' <summary>
''' One component of a linking profile: its name, its pivot, and its place in the hierarchy.
''' parent and children point at other nodes of the same profile.
''' </summary>
Public Class LinkNode
    Public ComponentName As String
    Public TransName As String ' The name shown when the translator is on
    Public pivot As New Tcoords
    Public parent As LinkNode
    Public children() As LinkNode
    Public Sub init(ByVal name As String, ByVal ini As IniReader)
        ComponentName = name
        UpdateTransName(ini)
    End Sub
    Public Sub SetNode(ByVal node As LinkNode)
        ' Copies the name and pivot only; parent and children are set by the caller.
        ComponentName = node.ComponentName
        TransName = node.TransName
        pivot.Copy(node.pivot)
    End Sub
    Public Sub SetParent(ByVal node As LinkNode)
        ' The parent's children are not changed here.
        parent = node
    End Sub
    Public Sub addChild(ByVal node As LinkNode)
        ' The child's parent is not changed here.
        If children Is Nothing Then
            ReDim children(0)
        Else
            ReDim Preserve children(children.Length)
        End If
        children(children.Length - 1) = node
    End Sub
    Public Sub RemoveChild(ByVal name As String)
        Dim i, j As Integer
        If Not children Is Nothing Then
            For i = 0 To children.Length - 1
                If children(i).ComponentName = name Then
                    For j = i + 1 To children.Length - 1
                        children(j - 1) = children(j)
                    Next
                    ' Removing the last child leaves an empty array.
                    ReDim Preserve children(children.Length - 2)
                    Exit For
                End If
            Next
        End If
    End Sub
    Public Sub DisplayTree(ByVal nodes As TreeNodeCollection, ByVal TranslatorOn As Boolean)
        Dim i As Integer
        Dim TreeNode As TreeNode
        If TranslatorOn Then
            TreeNode = nodes.Add(ComponentName, TransName)
        Else
            TreeNode = nodes.Add(ComponentName, ComponentName)
        End If
        If Not children Is Nothing Then
            For i = 0 To children.Length - 1
                children(i).DisplayTree(TreeNode.Nodes, TranslatorOn)
            Next
        End If
    End Sub
    Public Sub UpdateTransName(ByVal ini As IniReader)
        ' The translated name is the value of the component name in the [translator] section;
        ' without an ini or an entry, the component name itself.
        If ini Is Nothing Then
            TransName = ComponentName
        Else
            TransName = ini.ReadString("translator", ComponentName, ComponentName)
        End If
    End Sub
End Class
