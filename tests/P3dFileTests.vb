Public Class P3dFileTests
    <Fact>
    Public Sub OpensTwoLodModel()
        Dim file As String = WriteModel(TempDir(), "m.p3d", TwoLods())
        Dim model As New P3dUnwrap.p3d
        Assert.True(model.readFromFile(file))
        Assert.Equal(2UI, model.iLodCount)
        Assert.Equal(New String() {"data\a.paa", "data\b.jpg", "<unmapped>"}, model.Lods(0).strTextureList)
    End Sub
End Class
