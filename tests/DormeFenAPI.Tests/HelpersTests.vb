Imports System.Globalization

Public Class HelpersTests

    Public Sub New()
        ' xUnit builds a new class instance for each test, so every test here runs under the
        ' Brazilian culture whatever the machine default is.
        CultureInfo.CurrentCulture = New CultureInfo("pt-BR")
    End Sub

    <Fact>
    Public Sub Helpers_ExtraemNumerosCompetenciaEData()
        Assert.Equal("12345678909", Helpers.ExtrairApenasNumeros("123.456.789-09"))
        Assert.Equal(CInt(Date.Now.ToString("yyyyMM")), Helpers.GetCompetenciaAtual())
        Assert.Equal("2026-12-10", Helpers.FormataData(#2026-12-10#))
        Assert.Null(Helpers.FormataData(Nothing))
    End Sub

    <Fact>
    Public Sub Helpers_ConvertemValorEDataBrasileirosParaOBanco()
        Assert.Equal("1234.56", Helpers.ValorFormatoIngles("1.234,56"))
        Assert.Equal("1234.5", Helpers.ValorFormatoIngles(1234.5D))
        ' A blank amount gives "0", not an empty string.
        Assert.Equal("0", Helpers.ValorFormatoIngles(" "))
        Assert.Equal("'2026-12-10'", Helpers.FormataDataSQL("10/12/2026", 3))
        ' 31/02 is no real date, so it becomes the SQL literal NULL; with True as the third
        ' argument, unparsable text gives INVALID instead.
        Assert.Equal("NULL", Helpers.FormataDataSQL("31/02/2026", 3))
        Assert.Equal("INVALID", Helpers.FormataDataSQL("x", 3, True))
    End Sub

End Class
