<TestFixture>
Public Class Format606Tests

    Public Const Rnc As String = "131000001"

    ''' <summary>A clean 606 detail line of January 2024: services 1000.00 with 18% ITBIS.</summary>
    Public Shared Function Line606(Optional ncf As String = "B0100000001", Optional services As String = "1000.00", Optional goods As String = "0.00", Optional isrPercibido As String = "") As String
        Return String.Join("|", {"101000001", "1", "02", ncf, "", "20240115", "", services, goods, "1000.00", "180.00", "", "", "", "180.00", "", "", "", isrPercibido, "", "", "", "01"})
    End Function

    <Test>
    Public Sub CleanDelimitedFile_ShowsGuardar()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", "606|" & Rnc & "|202401|2", Line606(), Line606("B0100000002"))
            Assert.That(driver.Text("txtError"), [Is].Empty)
            Assert.That(driver.Text("lblDetalleBarra"), [Is].EqualTo("Proceso Completado"))
            Assert.That(driver.Shown("btnGuardar"), [Is].True)
            Assert.That(driver.Shown("btnVerErr"), [Is].False)
        End Using
    End Sub

End Class
