<TestFixture>
Public Class InputTests

    ''' <summary>
    ''' Verificar with a missing or non-numeric input shows the message naming it, puts the focus
    ''' on that field (where the program moves it after the message) and starts no check.
    ''' </summary>
    <TestCase("", "", "", "", "", "", False, "Debe seleccionar un formato", "")>
    <TestCase("606", "", "202401", "", "", "", True, "Debe digitar el Rnc/Cédula", "txtRnc")>
    <TestCase("646", "13100A001", "202401", "", "", "", True, "El Rnc/Cédula debe ser numerico", "txtRnc")>
    <TestCase("606", Samples.Rnc, "", "", "", "", True, "Debe digitar el Periodo", "txtPeriodo")>
    <TestCase("608", Samples.Rnc, "2024A1", "", "", "", True, "El Periodo Desde debe ser numerico", "txtPeriodo")>
    <TestCase("607", Samples.Rnc, "209913", "", "", "", True, "Periodo incorrecto ej. (YYYY02)", "")>
    <TestCase("612", Samples.Rnc, "202401", "", "", "1000", True, "Debe digitar el Periodo Hasta", "txtPeriodoHasta")>
    <TestCase("607", Samples.Rnc, "201702", "", "", "1000", True, "Debe digitar el ITBIS Facturado", "txtITBIFac")>
    <TestCase("607", Samples.Rnc, "201702", "", "180", "mil", True, "El Monto Facturado debe ser numerico", "txtMontoFac")>
    <TestCase("613", Samples.Rnc, "202401", "202401", "", "", True, "Debe digitar el Monto Facturado", "txtMontoFac")>
    <TestCase("656", Samples.Rnc, "202401", "", "", "", False, "Debe incluir el archivo para enviar", "txtOpenDialog")>
    Public Sub MissingInput_ShowsItsMessageAndRunsNothing(code As String, rnc As String, periodo As String, hasta As String, itbis As String, monto As String, withFile As Boolean, expected As String, field As String)
        Using driver As New FormDriver()
            If code <> "" Then driver.Choose(code)
            driver.Type("txtRnc", rnc)
            driver.Type("txtPeriodo", periodo)
            driver.Type("txtPeriodoHasta", hasta)
            driver.Type("txtITBIFac", itbis)
            driver.Type("txtMontoFac", monto)
            If withFile Then driver.WriteFile("no se lee")

            Dim shown = driver.MessageOf(Sub() driver.Ctl(Of Button)("btnVerified").PerformClick())

            Assert.That(shown, [Is].EqualTo(expected.Replace("YYYY", DateTime.Now.Year.ToString())))
            If field <> "" Then Assert.That(driver.Ctl(Of Control)(field).Focused, [Is].True)
            Assert.That(driver.Worker(), [Is].Null)
            Assert.That(driver.Text("txtError") & driver.Text("lblDetalleBarra"), [Is].Empty)
        End Using
    End Sub

End Class
