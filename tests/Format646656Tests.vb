''' <summary>
''' Checks the 646 and 656 forms with pipe-delimited files for period 202401, building detail lines
''' from the Samples helpers. Each test asserts either a clean result or the messages listed. The
''' 656 tests also show that a repeated verification recounts from scratch, and that blank or short
''' lines are listed without ending the check.
''' </summary>
<TestFixture>
Public Class Format646656Tests

    <Test>
    Public Sub Clean646File_ShowsGuardar()
        Using driver As New FormDriver()
            driver.Check("646", Rnc, "202401", "646|" & Rnc & "|202401|1", Line646())
            driver.AssertClean()
        End Using
    End Sub

    <Test>
    Public Sub File646WithErrors_ListsThem()
        Using driver As New FormDriver()
            ' The second line gets sequence 0, below the minimum of 1, and an amount with no
            ' decimal part. The header's count of 2 matches, so no count message is expected.
            driver.Check("646", Rnc, "202401", "646|" & Rnc & "|202401|2", Line646(), Line646("0", "150"))
            driver.AssertErrors(
                "Detalle:Linea: 2: Secuencia: (0), el valor mínimo permitido es 1",
                "Detalle:Linea: 2: Monto impuesto retenido: (150) no es un valor numérico válido en formáto 0.00, con 12 dígitos enteros positivo y máximo 8 dígitos decimales")
        End Using
    End Sub

    <Test>
    Public Sub Clean656File_ShowsGuardar()
        Using driver As New FormDriver()
            driver.Check("656", Rnc, "202401", "656|" & Rnc & "|202401|1", Line656())
            driver.AssertClean()
        End Using
    End Sub

    ''' <summary>A second check of the same file counts its errors afresh.</summary>
    <Test>
    Public Sub File656WithErrors_ListsThemAndCountsTheLines()
        Using driver As New FormDriver()
            ' Swapping Supplier for Rnc makes the detail RNC equal the header's, and 5000 lacks
            ' its two decimals. The header also says 1 while two lines follow.
            driver.Check("656", Rnc, "202401", "656|" & Rnc & "|202401|1", Line656(), Line656(monto:="5000").Replace(Supplier, Rnc))
            Dim listed = Sub()
                             driver.AssertErrors(
                                 "Detalle: Linea 2 : El RNC digitado en el encabezado no puede coincidir con el RNC digitado en el detalle",
                                 "Detalle: Linea 2 : El monto de la adquisición no puede ser negativo y debe contener dos posiciones decimales, por favor verificar.",
                                 "Encabezado: Cantidad de Registros en el Archivo:(1), NO Coincide con la Cantidad Calculada:(2).")
                             ' 3 equals the header plus the two detail lines.
                             Assert.That(driver.Text("lblTotalR"), [Is].EqualTo("3"))
                         End Sub
            ' The same assertions run once after Check and again after a second Verify, so
            ' messages or totals that grew between runs would fail them.
            listed()
            driver.Verify()
            listed()
        End Using
    End Sub

    ''' <summary>A blank line or one short of its nine fields is listed, and the check goes on.</summary>
    <Test>
    Public Sub File656WithShortLines_ListsThemNotAFailure()
        Using driver As New FormDriver()
            ' The blank line and the three-field line are the second and third detail lines, yet
            ' the messages number them 1 and 2. The header's count of 3 matches, so no count
            ' message is expected.
            driver.Check("656", Rnc, "202401", "656|" & Rnc & "|202401|3", Line656(), "", Supplier & "|1|8436.80.90")
            driver.AssertErrors("Detalle:1:El archivo no contiene información.", "Detalle:2:El archivo no contiene información.")
        End Using
    End Sub

End Class
