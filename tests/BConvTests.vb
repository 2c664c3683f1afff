Public Class BConvTests
    <Fact>
    Public Sub TextFieldStopsAtZeroAndRoundTrips()
        Dim field() As Byte = P3dUnwrap.BConv.StringTozstr32("head")
        Assert.Equal(32, field.Length)
        Assert.Equal("head", P3dUnwrap.BConv.BytesToStr(field))
        Assert.Equal(CUInt(&H101), P3dUnwrap.BConv.BytesToUint32(New Byte() {1, 1, 0, 0}))
    End Sub
End Class
