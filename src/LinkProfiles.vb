' Keeps named parenting hierarchies ("linking profiles") over a model's component names and stores
' them in a sectioned ini file. LinkProfiles holds the component list, a CenterOn component name,
' the ini reader and several LinkProfile objects. Each LinkProfile holds one LinkNode per
' component, in the same order as that list. The ini stores each node's parent by name and its
' pivot in thousandths, so loads run in two passes: nodes first, then parent links. Add, delete
' and rename calls on LinkProfiles keep the name list, every profile and CenterOn in step.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

#End Region

''' <summary>
''' One profile: a name plus a forest of LinkNodes where each node holds parent and child
''' references. Links is only allocated by init, so it stays Nothing until init, CreateDefault,
''' SetProfile or LoadFromIni runs.
''' </summary>
Public Class LinkProfile
    Public ProfileName As String
    Public Links() As LinkNode

    ''' <summary>
    ''' Replaces Links with ComponentCount fresh, unlinked nodes; a count of zero gives an empty
    ''' array.
    ''' </summary>
    Public Sub init(ByVal ProfileName As String, ByVal ComponentCount As Integer)
        Dim i As Integer
        Me.ProfileName = ProfileName
        ReDim Links(ComponentCount - 1)
        For i = 0 To ComponentCount - 1
            Links(i) = New LinkNode
        Next
    End Sub
    ''' <summary>
    ''' Builds a flat profile with no parents, so every component is a root in the tree view.
    ''' </summary>
    Public Sub CreateDefault(ByVal ComponentList() As String, ByVal ini As IniReader)
        Dim i, ComponentCount As Integer
        ComponentCount = ComponentList.Length
        init("No Linking", ComponentCount)
        For i = 0 To ComponentCount - 1
            Links(i).init(ComponentList(i), ini)
        Next
    End Sub
    ''' <summary>
    ''' Deep copy: new nodes are created and filled by SetNode first, then links are rebuilt by name
    ''' so they point into this profile's own array and not into the source's nodes. Parent indexes
    ''' are looked up in the source profile and child indexes in this one, so both arrays are
    ''' assumed to be in the same order.
    ''' </summary>
    Public Sub SetProfile(ByVal Profile As LinkProfile)
        Dim i, ComponentCount, j, ChildCount As Integer
        ComponentCount = Profile.Links.Length
        init(Profile.ProfileName, ComponentCount)
        For i = 0 To ComponentCount - 1
            Links(i).SetNode(Profile.Links(i))
        Next
        For i = 0 To ComponentCount - 1
            If Not Profile.Links(i).parent Is Nothing Then
                j = Profile.GetComponentIndex(Profile.Links(i).parent.ComponentName) 'Get Parent Index
                Links(i).SetParent(Links(j))
            End If

            If Not Profile.Links(i).children Is Nothing Then
                ChildCount = Profile.Links(i).children.Length
                For j = 0 To ChildCount - 1
                    Dim cindex As Integer = GetComponentIndex(Profile.Links(i).children(j).ComponentName) 'Get Child Index
                    Links(i).addChild(Links(cindex))
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Linear search that returns the first node with an exact name match, or -1. With duplicate
    ''' names, later nodes can never be found.
    ''' </summary>
    Public Function GetComponentIndex(ByVal ComponentName As String) As Integer
        Dim Found As Boolean
        Dim i As Integer
        GetComponentIndex = -1
        Found = False
        i = 0
        Do Until Found = True Or i >= Links.Length
            If Links(i).ComponentName = ComponentName Then
                Found = True
            Else
                i = i + 1
            End If
        Loop
        If Found = True Then
            GetComponentIndex = i
        End If
    End Function
    ''' <summary>
    ''' The name must exist: a -1 from the lookup would index outside Links and throw.
    ''' </summary>
    Public Function GetComponentNode(ByVal ComponentName As String) As LinkNode
        Return Links(GetComponentIndex(ComponentName))
    End Function
    Public Sub LoadFromIni(ByVal ini As IniReader, ByVal ComponentList() As String, ByVal ProfileNumber As Integer)
        Dim ParentName As String
        Dim ComponentCount, i, dest As Integer
        Dim Found As Boolean

        ' Keys are prefixed with the profile number, so several profiles share the same
        ' per-component sections, e.g. profile 2 reads "profile2pivotx" in section "component0".
        ProfileName = ini.ReadString("general", "profile" & CStr(ProfileNumber) & "name", "Unnamed Profile")
        ComponentCount = ComponentList.Length
        init(ProfileName, ComponentCount)
        For i = 0 To ComponentCount - 1
            Links(i).init(ComponentList(i), ini)
            ' Pivots are stored as integers in thousandths; "/" yields a Double, so 1500 becomes
            ' 1.5.
            Links(i).pivot.X = ini.ReadInteger("component" & CStr(i), "profile" & CStr(ProfileNumber) & "pivotx", 0) / 1000
            Links(i).pivot.Y = ini.ReadInteger("component" & CStr(i), "profile" & CStr(ProfileNumber) & "pivoty", 0) / 1000
            Links(i).pivot.Z = ini.ReadInteger("component" & CStr(i), "profile" & CStr(ProfileNumber) & "pivotz", 0) / 1000
        Next
        ' A second pass is needed because a parent may come later in the list than its child. An
        ' empty or unknown parent name leaves the node as a root.
        For i = 0 To ComponentCount - 1
            ParentName = ini.ReadString("component" & CStr(i), "profile" & CStr(ProfileNumber) & "parent", "")
            If ParentName <> "" Then

                Found = False
                dest = 0
                Do Until Found = True Or dest >= ComponentCount
                    If Links(dest).ComponentName = ParentName Then
                        Found = True
                    Else
                        dest = dest + 1
                    End If
                Loop


                If Found = True Then
                    Links(i).parent = Links(dest)
                    Links(dest).addChild(Links(i))
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sections are numbered by array position, matching how LoadFromIni and LinkProfiles.LoadIni
    ''' read them back.
    ''' </summary>
    Public Sub WriteIni(ByVal ini As IniReader, ByVal indexProfile As Integer)
        Dim i, ComponentCount As Integer
        Dim tempx, tempy, tempz As Integer
        ini.Write("general", "profile" & CStr(indexProfile) & "name", ProfileName)
        ComponentCount = Links.Length

        For i = 0 To ComponentCount - 1
            If Links(i).parent Is Nothing Then
                ini.Write("component" & CStr(i), "profile" & CStr(indexProfile) & "parent", "")
            Else
                ini.Write("component" & CStr(i), "profile" & CStr(indexProfile) & "parent", Links(i).parent.ComponentName)
            End If

            ' Scaling by 1000 and rounding with CInt keeps only three decimals, so 1.5 is stored
            ' as 1500.
            tempx = CInt(Links(i).pivot.X * 1000)
            ini.Write("component" & CStr(i), "profile" & CStr(indexProfile) & "pivotx", tempx)
            tempy = CInt(Links(i).pivot.Y * 1000)
            ini.Write("component" & CStr(i), "profile" & CStr(indexProfile) & "pivoty", tempy)
            tempz = CInt(Links(i).pivot.Z * 1000)
            ini.Write("component" & CStr(i), "profile" & CStr(indexProfile) & "pivotz", tempz)
        Next
    End Sub
    ''' <summary>
    ''' Only roots are added at the top level; each root's own DisplayTree is handed the node
    ''' collection to build its branch.
    ''' </summary>
    Public Sub DisplayTree(ByVal Treeview As TreeView, ByVal TranslatorOn As Boolean)
        Dim i As Integer
        Treeview.Nodes.Clear()
        Treeview.BeginUpdate()
        For i = 0 To Links.Length - 1
            If Links(i).parent Is Nothing Then
                Links(i).DisplayTree(Treeview.Nodes, TranslatorOn)
            End If
        Next
        Treeview.EndUpdate()
        Treeview.ExpandAll()

    End Sub
    ''' <summary>
    ''' The name must exist in this profile; a -1 index would throw.
    ''' </summary>
    Public Sub UpdateTransName(ByVal ComponentName As String, ByVal ini As IniReader)  'When translator turned on or off
        Dim index As Integer
        index = GetComponentIndex(ComponentName)
        Links(index).UpdateTransName(ini)
    End Sub
    ''' <summary>
    ''' The new node is appended at the end and, if CopyMovesFrom names an existing component, it
    ''' becomes that component's child. Because the lookup returns the first match, a duplicate
    ''' CompName never shadows an older entry.
    ''' </summary>
    Public Sub addComponent(ByVal CompName As String, ByVal CopyMovesFrom As String, ByVal ini As IniReader) 'add new component
        Dim MovesFrom As Object
        Dim NewComponent As LinkNode
        Dim ComponentCount As Integer
        NewComponent = New LinkNode
        NewComponent.init(CompName, ini)
        ComponentCount = Links.Length
        ReDim Preserve Links(ComponentCount)
        Links(ComponentCount) = NewComponent
        MovesFrom = GetComponentIndex(CopyMovesFrom)
        If MovesFrom <> -1 Then
            NewComponent.parent = Links(MovesFrom)
            Links(MovesFrom).addChild(NewComponent)
        End If
    End Sub

    Public Sub deleteComponent(ByVal CompName As String)
        Dim CompIndex, i As Integer
        Dim Comp As LinkNode
        Dim Oldsize As Integer
        CompIndex = GetComponentIndex(CompName)
        If CompIndex <> -1 Then
            Comp = Links(CompIndex)

            ' The deleted node's children are handed up to its parent; without a parent they become
            ' roots.
            If Not Comp.parent Is Nothing Then
                Comp.parent.RemoveChild(CompName) 'Remove Childreferences
                If Not Comp.children Is Nothing Then
                    For i = 0 To Comp.children.Length - 1 'This method also makes the grandchildren one generation younger
                        Comp.parent.addChild(Comp.children(i))
                        Comp.children(i).parent = Comp.parent
                    Next
                End If
            ElseIf Not Comp.children Is Nothing Then
                For i = 0 To Comp.children.Length - 1
                    Comp.children(i).parent = Nothing
                Next
            End If
            Comp = Nothing
            'Remove component entries from array
            Oldsize = Links.Length
            ' Shifts later entries left over the removed slot, then drops the last slot; removing
            ' the only node leaves an empty array.
            For i = CompIndex + 1 To Oldsize - 1
                Links(i - 1) = Links(i)
            Next
            ReDim Preserve Links(Oldsize - 2)
        End If
    End Sub
    ''' <summary>
    ''' Only the node's name changes. Parent and child references are object references, so they
    ''' still hold, and WriteIni will save the new name as the parent name.
    ''' </summary>
    Public Sub renameComponent(ByVal CompName As String, ByVal NewName As String, ByVal ini As IniReader)
        Dim CompIndex As Object
        CompIndex = GetComponentIndex(CompName)
        If CompIndex <> -1 Then
            Links(CompIndex).ComponentName = NewName
            Links(CompIndex).UpdateTransName(ini)
        End If
    End Sub
    ''' <summary>
    ''' Returns a fresh Tcoords cleared by setnull when the name is unknown, otherwise the node's
    ''' own pivot value.
    ''' </summary>
    Public Function GetPivot(ByVal CompName As String) As Tcoords
        Dim CompIndex As Integer
        GetPivot = New Tcoords
        GetPivot.setnull()
        CompIndex = GetComponentIndex(CompName)
        If CompIndex <> -1 Then
            GetPivot = Links(CompIndex).pivot
        End If
    End Function
    ''' <summary>
    ''' Copies into the existing pivot rather than replacing it; unknown names are ignored.
    ''' </summary>
    Public Sub SetPivot(ByVal CompName As String, ByVal NewPivot As Tcoords)
        Dim CompIndex As Integer
        CompIndex = GetComponentIndex(CompName)
        If CompIndex <> -1 Then
            Links(CompIndex).pivot.Copy(NewPivot)
        End If
    End Sub
End Class

''' <summary>
''' Whole linking set for one model. Components is the master name list whose order must match every
''' profile's Links array and the numbered ini sections.
''' </summary>
Public Class LinkProfiles
    Public ModelType As String
    Public Components() As String
    Public Profiles() As LinkProfile
    Public IniPath As String = ""
    Public ini As IniReader
    ''' <summary>
    ''' Name of a component, or empty; deleteComponent clears it and renameComponent follows the
    ''' rename.
    ''' </summary>
    Public CenterOn As String = ""


    ''' <summary>
    ''' The new profiles are empty shells whose Links stay Nothing until each one is loaded or
    ''' copied.
    ''' </summary>
    Public Sub init(ByVal ModelType As String, ByVal ProfileCount As Integer)
        Dim i As Integer
        Me.ModelType = ModelType
        ReDim Profiles(ProfileCount - 1)
        For i = 0 To ProfileCount - 1
            Profiles(i) = New LinkProfile
        Next
    End Sub
    ''' <summary>
    ''' Clears the file state (path, reader, CenterOn) and builds a single "No Linking" profile. The
    ''' ini passed to the profile is the parameter, not the field that was just set to Nothing.
    ''' </summary>
    Public Sub CreateDefault(ByVal ComponentList() As String, ByVal ini As IniReader)
        Dim i, ComponentCount As Integer
        IniPath = ""
        Me.ini = Nothing
        CenterOn = ""
        ComponentCount = ComponentList.Length
        ReDim Components(ComponentCount - 1)
        For i = 0 To ComponentCount - 1
            Components(i) = ComponentList(i)
        Next
        init("Unknown model", 1)
        Profiles(0).CreateDefault(Components, ini)
    End Sub
    ''' <summary>
    ''' Copies names, CenterOn and profiles, and deep-copies each profile via SetProfile. The ini
    ''' reader object is shared, not duplicated: both branches amount to a plain assignment.
    ''' </summary>
    Public Sub SetLinking(ByVal Linking As LinkProfiles)
        Dim i, ComponentCount, ProfileCount As Integer

        IniPath = Linking.IniPath

        If Linking.ini Is Nothing Then
            ini = Nothing
        Else
            ini = Linking.ini
        End If

        CenterOn = Linking.CenterOn


        ComponentCount = Linking.Components.Length
        ReDim Components(ComponentCount - 1)
        For i = 0 To ComponentCount - 1
            Components(i) = Linking.Components(i)
        Next

        ProfileCount = Linking.Profiles.Length
        init(Linking.ModelType, ProfileCount)
        For i = 0 To ProfileCount - 1
            Profiles(i).SetProfile(Linking.Profiles(i))
        Next
    End Sub
    Public Function ComponentListMatches(ByVal ComponentList() As String) As Boolean
        Return ComponentListsMatches(Components, ComponentList)
    End Function
    ''' <summary>
    ''' True when the lengths match and every name in the first list occurs somewhere in the second;
    ''' order is ignored. Duplicates are not counted, so {"a","a"} matches {"a","b"}. The outer loop
    ''' stops at the first missing name.
    ''' </summary>
    Public Function ComponentListsMatches(ByVal ComponentList1() As String, ByVal ComponentList2() As String) As Boolean
        Dim i, j As Integer
        Dim Found As Boolean
        ComponentListsMatches = False
        If ComponentList1.Length = ComponentList2.Length Then
            i = 0
            j = 0
            ComponentListsMatches = True
            Do Until ComponentListsMatches = False Or i >= ComponentList1.Length
                Found = False 'Find component in componentlist 2
                j = 0
                Do Until Found = True Or j >= ComponentList2.Length
                    If ComponentList1(i) = ComponentList2(j) Then
                        Found = True
                    Else
                        j = j + 1
                    End If
                Loop
                If Found = False Then
                    ComponentListsMatches = False
                Else
                    i = i + 1
                End If
            Loop
        End If
    End Function
    ''' <summary>
    ''' Either loads the matching file or falls back to a flat default profile and warns the user.
    ''' In the fallback, CreateDefault receives whatever reader FindIni last left in the ini field.
    ''' </summary>
    Public Sub LoadLinking(ByVal RtmComponentList() As String, ByVal IniDirectory As String)
        IniPath = FindIni(RtmComponentList, IniDirectory)
        If IniPath <> "" Then
            LoadIni(IniPath)
        Else
            CreateDefault(RtmComponentList, ini)
            MsgBox("No linking profile was found that matches this rtm's component list." & Chr(13) & _
            "It is strongly recommanded to create one with the linking profile manager")
        End If
    End Sub
    ''' <summary>
    ''' Returns the full path of the first ".linking" file, in GetFiles order, whose component count
    ''' and name set match the rtm's list, or "" if none does. Each candidate is opened into the ini
    ''' field, so after a failed search that field still holds the last file tried.
    ''' </summary>
    Public Function FindIni(ByVal RtmComponentList() As String, ByVal iniDirectory As String) As String
        Dim ComponentCount, i, j As Integer
        Dim inilist() As String
        Dim Found As Boolean
        Dim CompList() As String
        FindIni = ""

        inilist = IO.Directory.GetFiles(iniDirectory)

        ' Starting at -1 and incrementing first lets the loop exit with i still pointing at the
        ' matching file.
        i = -1
        Found = False
        Do Until Found = True Or i >= inilist.Length - 1
            i = i + 1
            If filelib.GetFileExtension(inilist(i)) = ".linking" Then
                ini = New IniReader(inilist(i))
                ComponentCount = ini.ReadInteger("general", "componentcount", 0)

                ' Comparing counts first avoids reading names from files that cannot match.
                If ComponentCount = RtmComponentList.Length Then
                    ReDim CompList(ComponentCount - 1)
                    For j = 0 To ComponentCount - 1
                        CompList(j) = ini.ReadString("component" & CStr(j), "name", "unnamed component")
                    Next
                    If ComponentListsMatches(CompList, RtmComponentList) = True Then
                        Found = True
                        FindIni = inilist(i)
                    End If
                End If
            End If
        Loop

    End Function
    ''' <summary>
    ''' A missing file leaves the object unchanged. A missing profilecount or componentcount reads
    ''' as 0 and gives empty arrays.
    ''' </summary>
    Public Sub LoadIni(ByVal iniPath As String)
        Dim i, ProfileCount, ComponentCount As Integer
        Dim ModelType As String
        If IO.File.Exists(iniPath) = False Then
        Else
            Me.IniPath = iniPath
            ini = New IniReader(iniPath)
            ProfileCount = ini.ReadInteger("general", "profilecount", 0)
            ModelType = ini.ReadString("general", "modeltype", "unnamed model")
            init(ModelType, ProfileCount)
            CenterOn = ini.ReadString("general", "CenterOn", "")
            ComponentCount = ini.ReadInteger("general", "componentcount", 0)
            ReDim Components(ComponentCount - 1)

            ' Components must be filled before the profiles load, because LoadFromIni builds its
            ' nodes from this list.
            For i = 0 To ComponentCount - 1
                Components(i) = ini.ReadString("component" & CStr(i), "name", "unnamed component")
            Next
            For i = 0 To ProfileCount - 1
                Profiles(i).LoadFromIni(ini, Components, i)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes through the current ini reader, so one must have been set by LoadIni, a successful
    ''' FindIni or SetLinking; after CreateDefault it is Nothing.
    ''' </summary>
    Public Sub SaveIni()
        Dim i As Integer

        ini.Write("general", "modeltype", ModelType)
        ini.Write("general", "CenterOn", CenterOn)
        ini.Write("general", "componentcount", Components.Length)

        For i = 0 To Components.Length - 1
            ini.Write("component" & CStr(i), "name", Components(i))
        Next
        Dim ProfileCount As Integer = Profiles.Length
        ini.Write("general", "profilecount", ProfileCount)
        For i = 0 To ProfileCount - 1
            Profiles(i).WriteIni(ini, i)
        Next
    End Sub
    Public Sub DisplayTree(ByVal ProfileIndex As Integer, ByVal Treeview As TreeView, ByVal TranslatorOn As Boolean)
        Profiles(ProfileIndex).DisplayTree(Treeview, TranslatorOn)
    End Sub

    ''' <summary>
    ''' Grows the array first; existing indexes are preserved, so IndexReferenceProfile still refers
    ''' to the same profile. The copy is deep, so editing the new profile leaves the reference
    ''' profile untouched.
    ''' </summary>
    Public Sub AddProfile(ByVal NewProfileName As String, ByVal IndexReferenceProfile As Integer)
        Dim NewProIndex As Integer
        ReDim Preserve Profiles(Profiles.Length)
        NewProIndex = Profiles.Length - 1
        Profiles(NewProIndex) = New LinkProfile
        Profiles(NewProIndex).SetProfile(Profiles(IndexReferenceProfile)) 'Copy values from current linking profile to suppress defnull references
        Profiles(NewProIndex).ProfileName = NewProfileName
    End Sub
    ''' <summary>
    ''' Shifts later profiles down one slot and shrinks the array by one; later profile indexes
    ''' therefore drop by one.
    ''' </summary>
    Public Sub DeleteProfile(ByVal index As Integer)
        Dim i As Integer
        Profiles(index) = Nothing 'delete reference
        For i = index + 1 To Profiles.Length - 1
            Profiles(i - 1) = Profiles(i)
        Next
        ReDim Preserve Profiles(Profiles.Length - 2)
    End Sub


    ''' <summary>
    ''' Each profile must contain ComponentName, since LinkProfile.UpdateTransName indexes without
    ''' checking for -1.
    ''' </summary>
    Public Sub UpdateTransName(ByVal ComponentName As String, ByVal ini As IniReader) 'Update translator names
        Dim i As Integer = 0
        For i = 0 To Profiles.Length - 1
            Profiles(i).UpdateTransName(ComponentName, ini)
        Next

    End Sub

    ''' <summary>
    ''' Appends the name to the master list and a matching node to every profile, so the positions
    ''' in all arrays stay aligned.
    ''' </summary>
    Public Sub addComponent(ByVal CompName As String, ByVal CopyMovesFrom As String, ByVal ini As IniReader) 'Add new component
        Dim i, ComponentCount As Integer
        ComponentCount = Components.Length + 1
        ReDim Preserve Components(ComponentCount - 1)
        Components(ComponentCount - 1) = CompName
        For i = 0 To Profiles.Length - 1
            Profiles(i).addComponent(CompName, CopyMovesFrom, ini)
        Next
    End Sub
    ''' <summary>
    ''' Removes only the first matching name from the list. Every profile is still asked to delete,
    ''' and a profile without that name leaves it alone.
    ''' </summary>
    Public Sub deleteComponent(ByVal CompName As String)

        Dim i, j As Integer
        Dim found As Boolean
        Dim Oldsize As Integer

        Oldsize = Components.Length
        found = False
        i = 0
        Do Until found = True Or i >= Oldsize
            If Components(i) = CompName Then
                found = True
                For j = i + 1 To Oldsize - 1
                    Components(j - 1) = Components(j)
                Next
                ReDim Preserve Components(Oldsize - 2)
            Else
                i = i + 1
            End If
        Loop
        For i = 0 To Profiles.Length - 1
            Profiles(i).deleteComponent(CompName)
        Next
        If CenterOn = CompName Then
            CenterOn = ""
        End If
    End Sub

    ''' <summary>
    ''' Renames the first match in the list, in every profile, and in CenterOn, so references by
    ''' name stay consistent.
    ''' </summary>
    Public Sub renameComponent(ByVal CompName As String, ByVal NewName As String, ByVal ini As IniReader) 'rename component
        Dim CompCount As Integer
        Dim Found As Boolean
        Dim i As Integer

        CompCount = Components.Length
        Found = False
        i = 0
        Do Until Found = True Or i >= CompCount
            If Components(i) = CompName Then
                Found = True
                Components(i) = NewName
            Else
                i = i + 1
            End If
        Loop
        For i = 0 To Profiles.Length - 1
            Profiles(i).renameComponent(CompName, NewName, ini)
        Next
        If CenterOn = CompName Then
            CenterOn = NewName
        End If
    End Sub
    Public Function GetPivot(ByVal CompName As String, ByVal ProfileIndex As Integer) As Tcoords
        Return Profiles(ProfileIndex).GetPivot(CompName)
    End Function
    Public Sub SetPivot(ByVal ComName As String, ByVal NewPivot As Tcoords, ByVal ProfileIndex As Integer)
        Profiles(ProfileIndex).SetPivot(ComName, NewPivot)
    End Sub
    ''' <summary>
    ''' Each profile copies the same NewPivot into its own node, so later edits to one profile's
    ''' pivot do not affect the others.
    ''' </summary>
    Public Sub SetPivotAllProfiles(ByVal CompName As String, ByVal NewPivot As Tcoords)
        Dim i As Integer = 0
        For i = 0 To Profiles.Length - 1
            Profiles(i).SetPivot(CompName, NewPivot)
        Next
    End Sub
End Class
