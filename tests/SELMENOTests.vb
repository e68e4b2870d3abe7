Public Class SELMENOTests
    <Fact>
    Public Sub SomenteNumerosKeepsTheAsciiDigits()
        Assert.Equal("12345000190", SomenteNumeros("12.345/0001-90 ٣x"))
        Assert.Equal("", SomenteNumeros(""))
        Assert.Equal("", SomenteNumeros(Nothing))
    End Sub
End Class
