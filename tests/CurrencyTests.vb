''' <summary>
''' Drives the 612 and 613 currency formats through the form with FormDriver. Each test hands its
''' detail lines to the short CheckCurrency overload, which builds a header that counts them and
''' declares a total of 1000.00, then passes it on to the long overload. The long overload chooses
''' the format, types the RNC, a single-month period range and a typed amount of 1000, writes the
''' file and presses Verificar. Every case runs once for each code, so both formats must give the
''' same messages word for word.
''' </summary>
<TestFixture>
Public Class CurrencyTests

    Private Shared Sub CheckCurrency(driver As FormDriver, code As String, ParamArray lines As String())
        ' Passing lines.Length as the count keeps the header count in step with the lines, so the
        ' only errors are the ones a test plants.
        CheckCurrency(driver, code, Header612(code, lines.Length, "1000.00"), lines)
    End Sub

    Private Shared Sub CheckCurrency(driver As FormDriver, code As String, header As String, lines As String())
        driver.Choose(code)
        driver.Type("txtRnc", Rnc)
        driver.Type("txtPeriodo", "202401")
        driver.Type("txtPeriodoHasta", "202401")
        driver.Type("txtMontoFac", "1000")
        ' The header goes first and the lines follow it, and WriteFile joins them with CRLF.
        driver.WriteFile({header}.Concat(lines).ToArray())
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
            ' The codes 99 and 12 fall outside 01 to 11, and 03 to 03 is the same currency. The
            ' three lines add to 3000, which the last message shows is 1000 each, against the
            ' typed 1000, so one header error follows the three line errors.
            CheckCurrency(driver, code, Line612("99", "02"), Line612("03", "12"), Line612("03", "03"))
            driver.AssertErrors(
                "Detalle:Linea: 1:El tipo de divisa origen no es válido ",
                "Detalle:Linea: 2:El tipo de divisa destino no es válido ",
                "Detalle:Linea: 3:La Divisa de Origen: (03), no debe ser igual a la Divisa de Destino : (03)",
                "Encabezado:Total Monto Facturado Digitado:(1000), NO conicide con el calculado (3000)")
        End Using
    End Sub

    ''' <summary>A header count and total and a currency code that are not numbers are listed.</summary>
    <TestCase("612")>
    <TestCase("613")>
    Public Sub MalformedFields_AreListedNotAFailure(code As String)
        Using driver As New FormDriver()
            ' Keeps the header's first 26 characters and puts a 12-character count and a
            ' 16-character total that are not numbers after them. The expected list shows both are
            ' reported, the typed 1000 is compared with the raw total, and the count check still
            ' runs at the end against a computed 1.
            CheckCurrency(driver, code, Header612(code, 1, "1000.00").Substring(0, 26) & "00000000000A" & "0000000000ABC.00", {Line612("AB", "02")})
            driver.AssertErrors(
                "Encabezado:Cantidad Registros:(00000000000A), NO es un numero válido",
                "Encabezado:Total Monto Facturado:(0000000000ABC.00), NO es un numero válido",
                "Encabezado:Monto Total Digitado:(1000), NO coincide con el especificado en el archivo (0000000000ABC.00)",
                "Detalle:Linea: 1:El tipo de divisa origen no es válido ",
                "Encabezado:Cantidad de Registros en el Archivo:(00000000000A), NO Coincide con la Cantidad Calculada:(1).")
        End Using
    End Sub

End Class
