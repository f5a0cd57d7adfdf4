''' <summary>
''' Covers the 607 format in two layouts. Pipe-delimited files with period 202401 go through
''' FormDriver.Check. Fixed-width files with period 201702 go through the CheckFixedWidth overloads,
''' which also type ITBIS and amount totals that the check compares with the sums it computes. A
''' computed total may differ from a typed one by up to 5. Expected lists fix the exact text and
''' order of messages, with line errors first and header comparisons after them.
''' </summary>
<TestFixture>
Public Class Format607Tests

    <Test>
    Public Sub CleanDelimitedFile_ShowsGuardar()
        Using driver As New FormDriver()
            ' One detail line, declared as a count of 1 in the header.
            driver.Check("607", Rnc, "202401", "607|" & Rnc & "|202401|1", Line607())
            driver.AssertClean()
        End Using
    End Sub

    ''' <summary>
    ''' Consumer invoices (type 02) are listed only from 250,000.00 on; a type 12 invoice must carry
    ''' the reporter's own RNC.
    ''' </summary>
    <Test>
    Public Sub DelimitedFileWithErrors_ListsThem()
        Using driver As New FormDriver()
            driver.Check("607", Rnc, "202401", "607|" & Rnc & "|202401|3", Line607(monto:="0.00"), Line607("B0200000001"), Line607("B1200000001"))
            driver.AssertErrors(
                "Detalle:Linea:1 ITBIS Facturado:(180.00), NO Puede ser Mayor que el Monto Facturado (0.00) ",
                "Detalle:Linea:1 ITBIS Facturado:(180.00), NO Puede ser Mayor que el 18 % de la base imponible  (0) ",
                "Detalle:Linea:1 Total Monto Facturado : debe contener valores mayores a 0.00",
                "Detalle:Linea:1 Tipo de Venta : debe indicar al menos un tipo de venta",
                "Detalle:Linea: 2:Éste formato sólo requiere del detalle de los NCF's de Facturas de Consumo con montos iguales o mayores de RD$250,000.00",
                "Detalle:Linea: 3:NCF: Tipo Comprobante (12), El RNC Reportado debe ser el Mismo del Contribuyente !",
                "Detalle:Linea: 3:Rnc/Cédula (101000001), NO es válido. Debe ser el Rnc/Cédula de quien reporta para este tipo de comprobante ",
                "Detalle:Linea:3 Para Comprobante Unico de Ingreso El Rnc/Cédula: (101000001) debe ser de quien reporta")
        End Using
    End Sub

    ''' <summary>
    ''' An NCF too short to hold its type, an identification type, a retention date and an amount
    ''' that are not what they should be are listed, and the check goes on to the end.
    ''' </summary>
    <Test>
    Public Sub DelimitedMalformedFields_AreListedNotAFailure()
        Using driver As New FormDriver()
            driver.Check("607", Rnc, "202401", "607|" & Rnc & "|202401|4", Line607("A01"), Line607("B0100000002").Replace("|1|", "|X|"),
                         Line607("B0100000003").Replace("|20240115||", "|20240115|2024|"), Line607("B0100000004", ""))
            driver.AssertErrors(
                "Detalle:Linea: 1:NCF NO válido para este periodo: 202401",
                "Detalle:Linea: 1:NCF Invalido !",
                "Detalle:Linea: 1:Tipo de Comprobante: (A01), NO es válido ",
                "Detalle:Linea: 2:Tipo de Identificación: (X), NO es válido ",
                "Detalle:Linea: 2:Tipo de Identificación:(X), NO es un numero válido",
                "Detalle:Linea:3: El Año/Mes de Fecha Retención:(2024),Es Diferente Al Periodo (202401)",
                "Detalle:Linea:3: Fecha Retención:(2024), NO Valida",
                "Detalle:Linea:4 Monto Facturado:(), Numero NO válido")
        End Using
    End Sub

    Private Shared Sub CheckFixedWidth(driver As FormDriver, itbis As String, ParamArray lines As String())
        ' The count is lines.Length and the declared total is 1000.00, so only planted errors and
        ' the typed ITBIS are in play.
        CheckFixedWidth(driver, itbis, Header607Fixed(lines.Length, "1000.00"), lines)
    End Sub

    ''' <summary>
    ''' Period 201702 is used for the fixed-width layout. The ITBIS total comes from each test, and
    ''' the amount total is always 1000.
    ''' </summary>
    Private Shared Sub CheckFixedWidth(driver As FormDriver, itbis As String, header As String, lines As String())
        driver.Choose("607")
        driver.Type("txtRnc", Rnc)
        driver.Type("txtPeriodo", "201702")
        driver.Type("txtITBIFac", itbis)
        driver.Type("txtMontoFac", "1000")
        driver.WriteFile({header}.Concat(lines).ToArray())
        driver.Verify()
    End Sub

    <Test>
    Public Sub CleanFixedWidthFileWithItsTotals_ShowsGuardar()
        Using driver As New FormDriver()
            ' One default line matches both typed totals, ITBIS 180 and amount 1000.
            CheckFixedWidth(driver, "180", Line607Fixed())
            driver.AssertClean()
        End Using
    End Sub

    ''' <summary>The computed totals may differ from the typed ones by 5.</summary>
    <Test>
    Public Sub FixedWidthTotals_MustMatchTheTypedOnes()
        Using driver As New FormDriver()
            ' The ITBIS is 180 + 200 = 380 against the typed 376, which is 4 away and passes. The
            ' amounts add to 2000 against the typed 1000, so that is the only error.
            CheckFixedWidth(driver, "376", Line607Fixed(), Line607Fixed("A010010010100000002", "000000200.00"))
            driver.AssertErrors("Encabezado:Total Monto Facturado Digitado:(1000), NO conicide con el calculado (2000)")
        End Using
    End Sub

    ''' <summary>
    ''' A header count, an NCF type, an ITBIS and a date that are not numbers are listed, and the
    ''' check goes on to the end. A type 12 line of the reporter's own 9-digit RNC may carry no ITBIS.
    ''' </summary>
    <Test>
    Public Sub FixedWidthMalformedFields_AreListedNotAFailure()
        Using driver As New FormDriver()
            CheckFixedWidth(driver, "180", Header607Fixed(4, "1000.00").Replace("000000000004", "00000000000A"), {
                Line607Fixed("A01001001AB00000001"), Line607Fixed("A010010011200000002").Replace(Supplier, Rnc),
                Line607Fixed("A010010011200000003", "000000ABC.00").Replace(Supplier, Rnc),
                Line607Fixed("A010010010100000004", Space(12)).Replace("20170215", "2017AB15")})
            driver.AssertErrors(
                "Encabezado:Cantidad Registros:(00000000000A), NO es un numero válido",
                "Detalle:Linea: 1:NCF: (A01001001AB00000001), NO es válido ",
                "Detalle:Linea: 1:NCF Invalido !",
                "Detalle:Linea:2 ITBIS Facturado:(000000180.00), NO es válido si el Monto Facturado es negativo",
                "Detalle:Linea:3 ITBIS Facturado:(000000ABC.00), NO válido",
                "Detalle:Linea:4: El Año/Mes de Fecha Comprobante:(2017AB15),Es Diferente Al Periodo (201702)",
                "Detalle:Linea:4: Fecha Comprobante:(2017AB15),NO Valida",
                "Detalle:Linea:4 ITBIS Facturado:(            ), NO válido",
                "Encabezado:Cantidad de Registros en el Archivo:(00000000000A), NO Coincide con la Cantidad Calculada:(4).",
                "Encabezado:Total ITBIS Facturado Digitado:(180), NO conicide con el calculado (360)",
                "Encabezado:Total Monto Facturado Digitado:(1000), NO conicide con el calculado (4000)")
        End Using
    End Sub

End Class
