<TestFixture>
Public Class CurrencyTests

    Private Shared Sub CheckCurrency(driver As FormDriver, code As String, ParamArray lines As String())
        driver.Choose(code)
        driver.Type("txtRnc", Rnc)
        driver.Type("txtPeriodo", "202401")
        driver.Type("txtPeriodoHasta", "202401")
        driver.Type("txtMontoFac", "1000")
        driver.WriteFile({Header612(code, lines.Length, "1000.00")}.Concat(lines).ToArray())
        driver.Verify()
    End Sub

    <TestCase("612")>
    <TestCase("613")>
    Public Sub CleanFile_ShowsGuardar(code As String)
        Using driver As New FormDriver()
            CheckCurrency(driver, code, Line612())
            driver.AssertClean()
        End Using
    End Sub

    ''' <summary>Currency codes go from 01 to 11, and origin and destination differ.</summary>
    <TestCase("612")>
    <TestCase("613")>
    Public Sub FileWithErrors_ListsThem(code As String)
        Using driver As New FormDriver()
            CheckCurrency(driver, code, Line612("99", "02"), Line612("03", "12"), Line612("03", "03"))
            driver.AssertErrors(
                "Detalle:Linea: 1:El tipo de divisa origen no es válido ",
                "Detalle:Linea: 2:El tipo de divisa destino no es válido ",
                "Detalle:Linea: 3:La Divisa de Origen: (03), no debe ser igual a la Divisa de Destino : (03)",
                "Encabezado:Total Monto Facturado Digitado:(1000), NO conicide con el calculado (3000)")
        End Using
    End Sub

End Class
