''' <summary>
''' Checks the 608 form's validation of voided-NCF files, both pipe-delimited for period 202401 and
''' fixed-width for period 201702. Each test hands FormDriver a format code, an RNC, a period and
''' the file's lines, header first. It then asserts either a clean result or the exact messages in
''' the order they are listed. Every test opens its own driver inside Using, so no state carries
''' from one test to the next.
''' </summary>
<TestFixture>
Public Class Format608Tests

    <Test>
    Public Sub CleanDelimitedFile_ShowsGuardar()
        Using driver As New FormDriver()
            ' The header's fourth field, 1, matches the single detail line, which holds NCF, date
            ' and voiding type 01, with the date inside 202401.
            driver.Check("608", Rnc, "202401", "608|" & Rnc & "|202401|1", "B0100000001|20240115|01")
            driver.AssertClean()
        End Using
    End Sub

    <Test>
    Public Sub DelimitedFileWithErrors_ListsThem()
        Using driver As New FormDriver()
            ' One NCF sits on both lines, so the second one is listed as repeated. The December
            ' 2023 date and type 11 are listed too, and since the header's count of 2 matches, no
            ' count message is expected.
            driver.Check("608", Rnc, "202401", "608|" & Rnc & "|202401|2", "B0100000001|20231215|01", "B0100000001|20240115|11")
            driver.AssertErrors(
                "Detalle:Linea:1: El Año/Mes de Fecha Comprobante:(20231215), No puede ser diferente al Periodo (202401)",
                "Detalle: Linea : 2:Tipo de Anulación (11), NO Valida",
                "Detalle:Linea:2 El NCF:(B0100000001) Para el RNC (131000001), Esta Repetido ")
        End Using
    End Sub

    ''' <summary>
    ''' A header count, a voiding type, a date and an NCF that are not what they should be are
    ''' listed, and the check goes on to the end; a header short of its four fields stops it.
    ''' </summary>
    <Test>
    Public Sub DelimitedMalformedFields_AreListedNotAFailure()
        Using driver As New FormDriver()
            driver.Check("608", Rnc, "202401", "608|" & Rnc & "|202401|A", "B0100000001|20240115|AB", "B0100000002|0|01", "B1|20240115|01")
            driver.AssertErrors(
                "Encabezado:Cantidad Registros:(A), NO es un numero válido",
                "Detalle: Linea : 1:Tipo de Anulación (AB), NO Valida",
                "Detalle:Linea: 2:NCF NO válido para este periodo: 202401",
                "Detalle:Linea:2: El Periodo de la Factura:(01),Es Diferente Al Periodo (202401)",
                "Detalle:Linea: 3:NCF Invalido !",
                "Encabezado:Cantidad de Registros en el Archivo:(A), NO Coincide con la Cantidad Calculada:(3).")
        End Using
        ' A header with only three fields is the one case expected to yield a single message, with
        ' nothing listed for the detail line.
        Using driver As New FormDriver()
            driver.Check("608", Rnc, "202401", "608|" & Rnc & "|202401", "B0100000001|20240115|01")
            driver.AssertErrors("Encabezado:La Longitud del encabezado :(3), Debe Tener 4 campos ")
        End Using
    End Sub

    <Test>
    Public Sub CleanFixedWidthFile_ShowsGuardar()
        Using driver As New FormDriver()
            ' The header is 608 plus the RNC padded to 11, then 201702 and a six-digit count, 26
            ' characters in all. Each line is NCF (19), date (8) and type (2), 29 characters.
            driver.Check("608", Rnc, "201702", Header608Fixed(1), Line608Fixed())
            driver.AssertClean()
        End Using
    End Sub

    <Test>
    Public Sub FixedWidthFileWithErrors_ListsThem()
        Using driver As New FormDriver()
            ' Dropping the first character leaves the third line at 28 of 29 characters. The
            ' header's 000001 then disagrees with the 2 detail lines counted.
            driver.Check("608", Rnc, "201702", Header608Fixed(1), Line608Fixed(tipo:="12"), Line608Fixed().Substring(1))
            driver.AssertErrors(
                "Detalle: Linea : 1:Tipo de Anulación (12), NO Valida",
                "Detalle:Linea: 2:la cantidad de caracteres:(28), No es la Requerida : 29 28",
                "Encabezado:Cantidad de Registros en el Archivo:(000001), NO Coincide con la Cantidad Calculada:(2).")
        End Using
    End Sub

    ''' <summary>A blank NCF, a voiding type and a header count that are not numbers are listed.</summary>
    <Test>
    Public Sub FixedWidthMalformedFields_AreListedNotAFailure()
        Using driver As New FormDriver()
            ' Swapping 000002 for 00000A keeps the header at 26 characters, so only its number is
            ' wrong. Space(19) gives a blank NCF of full width.
            driver.Check("608", Rnc, "201702", Header608Fixed(2).Replace("000002", "00000A"), Line608Fixed(Space(19)), Line608Fixed(tipo:="AB"))
            driver.AssertErrors(
                "Encabezado:Cantidad Registros:(00000A), NO es un numero válido",
                "Detalle:Linea: 1:NCF Invalido !",
                "Detalle: Linea : 2:Tipo de Anulación (AB), NO Valida",
                "Encabezado:Cantidad de Registros en el Archivo:(00000A), NO Coincide con la Cantidad Calculada:(2).")
        End Using
    End Sub

End Class
