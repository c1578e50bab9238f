''' <summary>
''' Checks ByteStringConverter on fixed values: hex encoding both ways, Nothing giving "", text to
''' bytes and back, "" giving Nothing, and Wait blocking about the requested time.
''' </summary>
Public Class ByteStringConverterTests
    <Fact>
    Public Sub Hex()
        Assert.Equal("0108AC", ByteStringConverter.Byte2HexChar({1, 8, &HAC}))
        Assert.Equal("", ByteStringConverter.Byte2HexChar(Nothing))
        Assert.Equal(New Byte() {&HA, &H5C}, ByteStringConverter.HexChar2Byte("0A5C"))
    End Sub

    <Fact>
    Public Sub Text()
        Dim b = ByteStringConverter.String2Byte("Wow.")
        Assert.Equal(New Byte() {&H57, &H6F, &H77, &H2E}, b)
        Assert.Equal("Wow.", ByteStringConverter.Byte2String(b))
        Assert.Null(ByteStringConverter.String2Byte(""))
    End Sub

    <Fact>
    Public Sub WaitLastsMsec()
        Dim t = Stopwatch.StartNew()
        ByteStringConverter.Wait(200)
        Assert.InRange(t.ElapsedMilliseconds, 199, 5000)
    End Sub
End Class
