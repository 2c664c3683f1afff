Imports P3dUnwrap

Public Class LinkProfilesTests
    <Fact>
    Public Sub SavedLinkingIsFoundLoadedAndShownAsTree()
        ' Dialog texts gathered by the catcher are checked empty at the end, so any message box
        ' raised by saving, loading or deleting fails the test.
        Using d As New DialogCatcher
            Dim dir As String = TempDir()
            ' A decoy linking file that names only hand and a non-linking file sit beside the
            ' saved one; FindIni must still return soldier.linking, whose components match all
            ' three names even though they are given in another order.
            File.WriteAllText(Path.Combine(dir, "a.linking"), "[general]" & vbLf & "componentcount=3" & vbLf & "[component0]" & vbLf & "name=hand" & vbLf)
            File.WriteAllText(Path.Combine(dir, "b.txt"), "")
            Dim linking As New LinkProfiles
            ' Profile 0 gets the chain body, then arm under body, then hand under arm, with a
            ' pivot on arm; the checks on profile 1 below show that AddProfile's copy keeps these
            ' parents and the pivot.
            linking.CreateDefault(New String() {"body"}, Nothing)
            linking.addComponent("arm", "body", Nothing)
            linking.addComponent("hand", "arm", Nothing)
            linking.SetPivot("arm", New Tcoords With {.X = 1.5F, .Y = -0.25F, .Z = 2}, 0)
            linking.CenterOn = "body"
            linking.AddProfile("second", 0)
            ' ini is pointed at the target path before SaveIni, because SaveIni writes through it.
            linking.ini = New IniReader(Path.Combine(dir, "soldier.linking"))
            linking.SaveIni()

            Dim back As New LinkProfiles
            Assert.Equal(Path.Combine(dir, "soldier.linking"), back.FindIni(New String() {"hand", "body", "arm"}, dir))
            back.LoadLinking(New String() {"hand", "body", "arm"}, dir)
            Assert.Equal("body", back.CenterOn)
            Assert.Equal("body", back.ini.ReadString("GENERAL", "centeron", ""))
            Assert.Equal(New String() {"No Linking", "second"}, back.Profiles.Select(Function(p) p.ProfileName))
            Dim arm As LinkNode = back.Profiles(1).GetComponentNode("arm")
            Assert.Equal("body", arm.parent.ComponentName)
            Assert.Equal("hand", arm.children.Single().ComponentName)
            Assert.Equal(New Single() {1.5F, -0.25F, 2}, New Single() {arm.pivot.X, arm.pivot.Y, arm.pivot.Z})
            Dim tree As New TreeView
            back.DisplayTree(0, tree, False)
            Assert.Equal("body", tree.Nodes.Cast(Of TreeNode).Single().Text)
            Assert.Equal("hand", tree.Nodes(0).Nodes.Cast(Of TreeNode).Single().Nodes.Cast(Of TreeNode).Single().Text)

            ' Deleting a middle component hands its child to its parent; saving again replaces the values.
            back.deleteComponent("arm")
            ' Removing profile 0 leaves second at index 0, so the trees and the Single check below
            ' use it.
            back.DeleteProfile(0)
            back.ini.Write("translator", "hand", "main")
            ' With the translator name read from ini and True passed to DisplayTree, hand is shown
            ' as main.
            back.UpdateTransName("hand", back.ini)
            back.SaveIni()
            back.DisplayTree(0, tree, True)
            Assert.Equal("main", tree.Nodes(0).Nodes.Cast(Of TreeNode).Single().Text)
            ' Reading the file back proves the second save replaced arm and the deleted profile
            ' rather than adding to them.
            back.LoadIni(back.IniPath)
            Assert.Equal(New String() {"body", "hand"}, back.Components)
            Assert.Equal("second", back.Profiles.Single().ProfileName)
            Assert.Equal("body", back.Profiles(0).GetComponentNode("hand").parent.ComponentName)
            ' Deleting a root makes its children roots, and a copy of the profile keeps them.
            back.deleteComponent("body")
            ' The copy becomes profile 1, and its tree shows hand as the only root.
            back.AddProfile("third", 0)
            back.DisplayTree(1, tree, False)
            Assert.Equal("hand", tree.Nodes.Cast(Of TreeNode).Single().Text)
            Assert.Empty(d.Texts)
        End Using
    End Sub
End Class
