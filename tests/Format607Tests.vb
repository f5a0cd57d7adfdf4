<TestFixture>
Public Class Format607Tests

    <Test>
    Public Sub CleanDelimitedFile_ShowsGuardar()
        Using driver As New FormDriver()
            driver.Check("607", Rnc, "202401", "607|" & Rnc & "|202401|1", Line607())
            driver.AssertClean()
        End Using
    End Sub

    ''' <summary>Consumer invoices (type 02) are listed only from 250,000.00 on.</summary>
    <Test>
    Public Sub DelimitedFileWithErrors_ListsThem()
        Using driver As New FormDriver()
            driver.Check("607", Rnc, "202401", "607|" & Rnc & "|202401|2", Line607(monto:="0.00"), Line607("B0200000001"))
            driver.AssertErrors(
                "Detalle:Linea:1 ITBIS Facturado:(180.00), NO Puede ser Mayor que el Monto Facturado (0.00) ",
                "Detalle:Linea:1 ITBIS Facturado:(180.00), NO Puede ser Mayor que el 18 % de la base imponible  (0) ",
                "Detalle:Linea:1 Total Monto Facturado : debe contener valores mayores a 0.00",
                "Detalle:Linea:1 Tipo de Venta : debe indicar al menos un tipo de venta",
                "Detalle:Linea: 2:Éste formato sólo requiere del detalle de los NCF's de Facturas de Consumo con montos iguales o mayores de RD$250,000.00")
        End Using
    End Sub

    Private Shared Sub CheckFixedWidth(driver As FormDriver, itbis As String, ParamArray lines As String())
        driver.Choose("607")
        driver.Type("txtRnc", Rnc)
        driver.Type("txtPeriodo", "201702")
        driver.Type("txtITBIFac", itbis)
        driver.Type("txtMontoFac", "1000")
        driver.WriteFile({Header607Fixed(lines.Length, "1000.00")}.Concat(lines).ToArray())
        driver.Verify()
    End Sub

    <Test>
    Public Sub CleanFixedWidthFileWithItsTotals_ShowsGuardar()
        Using driver As New FormDriver()
            CheckFixedWidth(driver, "180", Line607Fixed())
            driver.AssertClean()
        End Using
    End Sub

    ''' <summary>The computed totals may differ from the typed ones by 5.</summary>
    <Test>
    Public Sub FixedWidthTotals_MustMatchTheTypedOnes()
        Using driver As New FormDriver()
            CheckFixedWidth(driver, "376", Line607Fixed(), Line607Fixed("A010010010100000002", "000000200.00"))
            driver.AssertErrors("Encabezado:Total Monto Facturado Digitado:(1000), NO conicide con el calculado (2000)")
        End Using
    End Sub

End Class
