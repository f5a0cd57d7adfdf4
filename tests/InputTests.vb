''' <summary>
''' Drives the window's inputs directly and asserts what each check reports. One parameterised test
''' enters a combination of format, RNC, periods, ITBIS and amount, then presses Verificar. It
''' expects a single message, focus on the named field, no worker thread, and empty error and
''' progress text. The other runs each format against an empty file and expects that validator's own
''' header message.
''' </summary>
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
            ' Leaving the code empty keeps the format unselected, which the first case expects as
            ' its message.
            If code <> "" Then driver.Choose(code)
            driver.Type("txtRnc", rnc)
            driver.Type("txtPeriodo", periodo)
            driver.Type("txtPeriodoHasta", hasta)
            driver.Type("txtITBIFac", itbis)
            driver.Type("txtMontoFac", monto)
            ' The file's content does not matter here, because each case is expected to stop
            ' before a check starts.
            If withFile Then driver.WriteFile("no se lee")

            ' MessageOf returns the text of the message shown while the click runs.
            Dim shown = driver.MessageOf(Sub() driver.Ctl(Of Button)("btnVerified").PerformClick())

            ' The message for period 209913 gives an example with the current year, so YYYY is
            ' filled in at run time.
            Assert.That(shown, [Is].EqualTo(expected.Replace("YYYY", DateTime.Now.Year.ToString())))
            If field <> "" Then Assert.That(driver.Ctl(Of Control)(field).Focused, [Is].True)
            ' A null worker shows that no check thread was started.
            Assert.That(driver.Worker(), [Is].Null)
            Assert.That(driver.Text("txtError") & driver.Text("lblDetalleBarra"), [Is].Empty)
        End Using
    End Sub

    ''' <summary>An empty file is checked as a file whose header is empty, by every validator.</summary>
    <TestCase("606", "202401", "Encabezado:La Longitud del encabezado :(1), Debe Tener 4 campos ")>
    <TestCase("607", "202401", "Encabezado:La Longitud del encabezado :(1), Debe Tener 4 campos ")>
    <TestCase("607", "201702", "Encabezado:La Longitud del encabezado :(0), Debe Tener 48 caracteres ")>
    <TestCase("608", "202401", "Encabezado:La Longitud del encabezado :(1), Debe Tener 4 campos ")>
    <TestCase("608", "201702", "Encabezado:La Longitud del encabezado :(0), Debe Tener 26 caracteres ")>
    <TestCase("612", "202401", "Encabezado:La Longitud del encabezado :(0), Debe Tener 54 caracteres ")>
    <TestCase("613", "202401", "Encabezado:La Longitud del encabezado :(0), Debe Tener 54 caracteres ")>
    <TestCase("646", "202401", "Encabezado: La cantidad de campos en el encabezado no es el correcto, [1] de [4]")>
    <TestCase("656", "202401", "La Longitud del encabezado :(1), Debe Tener 4 campos ")>
    Public Sub EmptyFile_IsListedAsAWrongHeader(code As String, periodo As String, expected As String)
        ' Hasta, ITBIS and amount are filled for every format, so the formats that need them pass
        ' the input checks and only the file is left to fail.
        Using driver As New FormDriver()
            driver.Choose(code)
            driver.Type("txtRnc", Samples.Rnc)
            driver.Type("txtPeriodo", periodo)
            driver.Type("txtPeriodoHasta", periodo)
            driver.Type("txtITBIFac", "180")
            driver.Type("txtMontoFac", "1000")
            ' With no lines the file is empty. Split on the delimiter, an empty header is one
            ' empty field, hence (1) for the delimited cases. The fixed-width cases (607 and 608
            ' at 201702, 612, 613) measure 0 characters.
            driver.WriteFile()
            driver.Verify()
            driver.AssertErrors(expected)
        End Using
    End Sub

End Class
