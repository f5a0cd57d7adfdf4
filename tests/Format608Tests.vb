<TestFixture>
Public Class Format608Tests

    <Test>
    Public Sub CleanDelimitedFile_ShowsGuardar()
        Using driver As New FormDriver()
            driver.Check("608", Rnc, "202401", "608|" & Rnc & "|202401|1", "B0100000001|20240115|01")
            driver.AssertClean()
        End Using
    End Sub

    <Test>
    Public Sub DelimitedFileWithErrors_ListsThem()
        Using driver As New FormDriver()
            driver.Check("608", Rnc, "202401", "608|" & Rnc & "|202401|2", "B0100000001|20231215|01", "B0100000001|20240115|11")
            driver.AssertErrors(
                "Detalle:Linea:1: El Año/Mes de Fecha Comprobante:(20231215), No puede ser diferente al Periodo (202401)",
                "Detalle: Linea : 2:Tipo de Anulación (11), NO Valida",
                "Detalle:Linea:2 El NCF:(B0100000001) Para el RNC (131000001), Esta Repetido ")
        End Using
    End Sub

    <Test>
    Public Sub CleanFixedWidthFile_ShowsGuardar()
        Using driver As New FormDriver()
            driver.Check("608", Rnc, "201702", Header608Fixed(1), Line608Fixed())
            driver.AssertClean()
        End Using
    End Sub

    <Test>
    Public Sub FixedWidthFileWithErrors_ListsThem()
        Using driver As New FormDriver()
            driver.Check("608", Rnc, "201702", Header608Fixed(1), Line608Fixed(tipo:="12"), Line608Fixed().Substring(1))
            driver.AssertErrors(
                "Detalle: Linea : 1:Tipo de Anulación (12), NO Valida",
                "Detalle:Linea: 2:la cantidad de caracteres:(28), No es la Requerida : 29 28",
                "Encabezado:Cantidad de Registros en el Archivo:(000001), NO Coincide con la Cantidad Calculada:(2).")
        End Using
    End Sub

End Class
