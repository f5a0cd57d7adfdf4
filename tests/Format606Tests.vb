''' <summary>
''' Runs the pipe-delimited 606 format through FormDriver.Check, using Header for the header and
''' Line606 for detail lines, whose named arguments change one field at a time. The expected lists
''' fix the order of messages: header fields first, then each line in turn, then the header count
''' against the counted lines, and the file totals last. Messages must match character for
''' character, trailing spaces included, so a change to any wording in the check breaks these tests.
''' </summary>
<TestFixture>
Public Class Format606Tests

    Private Shared Function Header(count As Integer) As String
        ' Builds the four pipe-separated fields: code, RNC, period and record count. The count is
        ' written as given, so a test can declare a count that differs from the lines it sends.
        Return "606|" & Rnc & "|202401|" & count
    End Function

    <Test>
    Public Sub CleanDelimitedFile_ShowsGuardar()
        Using driver As New FormDriver()
            ' The two lines carry different NCFs, so no repeat is reported, and the count of 2
            ' matches.
            driver.Check("606", Rnc, "202401", Header(2), Line606(), Line606("B0100000002"))
            driver.AssertClean()
        End Using
    End Sub

    <Test>
    Public Sub FileWithErrors_ListsEachProblemOnce()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", Header(3), Line606(services:="0.00"), Line606("B0100000002", isrPercibido:="abc"))
            driver.AssertErrors(
                "Detalle:Linea:1 Debe colocar monto(s) en la(s) casilla(s) de Servicios y/o Bienes",
                "Detalle:Linea:1 Monto Facturado (1000.00) no coincide con la sumatoria de los campos Monto Facturado en Servicios (0.00) y Monto Facturado en Bienes (0.00).",
                "Detalle:Linea:2 ISR percibido en Compras:(abc), Numero NO válido",
                "Encabezado:Cantidad de Registros en el Archivo:(3), NO Coincide con la Cantidad Calculada:(2).",
                "Detalle: Total Monto Facturado (2000) no coincide con la sumatoria de los campos Monto Facturado en Servicios (1000) y Monto Facturado en Bienes (0).")
        End Using
    End Sub

    <Test>
    Public Sub PeriodBefore201805_IsNotChecked()
        Using driver As New FormDriver()
            ' Period 201804 is one month before the cut-off. The expected text is the whole error
            ' box, so no line is checked.
            driver.Check("606", Rnc, "201804", "606|" & Rnc & "|201804|1", Line606())
            Assert.That(driver.Text("txtError"), [Is].EqualTo("1. Para este formato solo es permitido pre validar desde el período 201805 en adelante." & vbNewLine))
            Assert.That(driver.Shown("btnVerErr"), [Is].True)
        End Using
    End Sub

    ''' <summary>B series from 201805, e-NCF (E) from 201901, 19-character NCF only before 201805.</summary>
    <Test>
    Public Sub NcfSeries_MustFitTheirDateCutOffs()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", Header(4), Line606("B0100000001", "20180430"), Line606("E310000000001", "20181215"), Line606("A010010010100000001"), Line606("E310000000002"))
            Assert.That(driver.Errors().Where(Function(line) line.Contains("válido para este periodo")), [Is].EqualTo({
                "1. Detalle:Linea: 1:NCF NO válido para este periodo: 202401",
                "3. Detalle:Linea: 2:e-NCF NO válido para este periodo: 202401",
                "5. Detalle:Linea: 3:NCF NO válido para este periodo: 202401"}))
        End Using
    End Sub

    ''' <summary>The total may differ from services plus goods by 5; an NCF may appear once per RNC.</summary>
    <Test>
    Public Sub AmountToleranceAndRepeatedNcf_AreChecked()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", Header(3), Line606(services:="600.00", goods:="396.00"), Line606("B0100000002", services:="600.00", goods:="394.00"), Line606("B0100000002"))
            driver.AssertErrors(
                "Detalle:Linea:2 Monto Facturado (1000.00) no coincide con la sumatoria de los campos Monto Facturado en Servicios (600.00) y Monto Facturado en Bienes (394.00).",
                "Detalle:Linea:3 El NCF:(B0100000002) Para el RNC (101000001), Esta Repetido ",
                "Detalle: Total Monto Facturado (3000) no coincide con la sumatoria de los campos Monto Facturado en Servicios (2200) y Monto Facturado en Bienes (790).")
        End Using
    End Sub

    ''' <summary>
    ''' A header count that is not a number, an NCF too short to hold its type and a passport
    ''' longer than 11 characters are listed, and the check goes on to the end.
    ''' </summary>
    <Test>
    Public Sub MalformedFields_AreListedNotAFailure()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", "606|" & Rnc & "|202401|A", Line606("A01"), Line606("B0100000002").Replace(Supplier & "|1|", "PASAPORTE123|3|"))
            driver.AssertErrors(
                "Encabezado:Cantidad Registros:(A), NO es un numero válido",
                "Detalle:-1:El archivo NO debe estar en Cero (0).",
                "Detalle:Linea: 1:NCF NO válido para este periodo: 202401",
                "Detalle:Linea: 1:NCF Invalido !",
                "Detalle:Linea: 1:Tipo de Comprobante: (A01), NO es válido ",
                "Detalle:Linea: 2:RNC/Cédula: (PASAPORTE123), NO es válido ",
                "Detalle: Linea : 2:Tipo Identificacion : (3), No válido",
                "Detalle:Linea: 2:El Pasaporte: (PASAPORTE123), es invalido",
                "Encabezado:Cantidad de Registros en el Archivo:(A), NO Coincide con la Cantidad Calculada:(2).")
        End Using
    End Sub

    ''' <summary>
    ''' The header must name 606, the typed RNC and period; one without its four fields stops the
    ''' check before any line.
    ''' </summary>
    <Test>
    Public Sub HeaderChecks_NameWhatDoesNotMatch()
        Using driver As New FormDriver()
            ' The code, the RNC and the period each differ from what was chosen and typed. Take(3)
            ' checks only these, because more errors follow them.
            driver.Check("606", Rnc, "202401", "607|131000002|202312|1", Line606())
            Assert.That(driver.Errors().Take(3), [Is].EqualTo({
                "1. Encabezado:Codigo Inf. en el Archivo:(607), No Corresponde al Selecionado ->606",
                "2. Encabezado:RNC/Cédula:(131000002), NO Coincide con el Usuario Conectado",
                "3. Encabezado:Periodo Digitado:(202401), NO coincide con el especificado en el archivo (202312)"}))
        End Using
        Using driver As New FormDriver()
            ' With only three fields the length message is the only one, so no detail line is
            ' checked.
            driver.Check("606", Rnc, "202401", "606|" & Rnc & "|202401", Line606())
            driver.AssertErrors("Encabezado:La Longitud del encabezado :(3), Debe Tener 4 campos ")
        End Using
    End Sub

End Class
