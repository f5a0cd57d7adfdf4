''' <summary>Small report files for each format, clean unless a test changes a field.</summary>
Public Module Samples

    Public Const Rnc As String = "131000001"
    Public Const Supplier As String = "101000001"

    ''' <summary>A 606 line of January 2024: services 1000.00 with 18% ITBIS, paid in cash.</summary>
    Public Function Line606(Optional ncf As String = "B0100000001", Optional fecha As String = "20240115", Optional services As String = "1000.00", Optional goods As String = "0.00", Optional isrPercibido As String = "") As String
        Return String.Join("|", {Supplier, "1", "02", ncf, "", fecha, "", services, goods, "1000.00", "180.00", "", "", "", "180.00", "", "", "", isrPercibido, "", "", "", "01"})
    End Function

    ''' <summary>A 607 line of January 2024: 1000.00 sold in cash with 18% ITBIS.</summary>
    Public Function Line607(Optional ncf As String = "B0100000001", Optional monto As String = "1000.00") As String
        Return String.Join("|", {Supplier, "1", ncf, "", "01", "20240115", "", monto, "180.00", "", "", "", "", "", "", "", monto, "", "", "", "", "", ""})
    End Function

    ''' <summary>A fixed-width 607 line of February 2017: 1000.00 with 180.00 ITBIS.</summary>
    Public Function Line607Fixed(Optional ncf As String = "A010010010100000001", Optional itbis As String = "000000180.00") As String
        Return Supplier.PadRight(11) & "1" & ncf & Space(19) & "20170215" & itbis & "000001000.00"
    End Function

    Public Function Header607Fixed(count As Integer, total As String) As String
        Return "607" & Rnc.PadRight(11) & "201702" & count.ToString("D12") & total.PadLeft(16, "0"c)
    End Function

    Public Function Header608Fixed(count As Integer) As String
        Return "608" & Rnc.PadRight(11) & "201702" & count.ToString("D6")
    End Function

    ''' <summary>A fixed-width 608 line: an NCF of February 2017 voided for reason 01.</summary>
    Public Function Line608Fixed(Optional ncf As String = "A010010010100000001", Optional tipo As String = "01") As String
        Return ncf & "20170215" & tipo
    End Function

    Public Function Header612(code As String, count As Integer, total As String) As String
        Return code & Rnc.PadRight(11) & "202401" & "202401" & count.ToString("D12") & total.PadLeft(16, "0"c)
    End Function

    ''' <summary>A 612/613 line: 1000.00 changed from currency 01 into 02 in January 2024.</summary>
    Public Function Line612(Optional origen As String = "01", Optional destino As String = "02") As String
        Return Supplier.PadRight(15) & "1" & "COMERCIAL EJEMPLO SRL".PadRight(45) & "20240115" & origen & destino & "0058.50" & "000001000.00"
    End Function

    ''' <summary>A 646 line: 150.00 withheld on three cheques to a cédula holder in January 2024.</summary>
    Public Function Line646(Optional secuencia As String = "1", Optional monto As String = "150.00") As String
        Return String.Join("|", {secuencia, "P1", "JUAN PEREZ", "00100000001", "20240115", "C", "", "", "", monto, "3.00"})
    End Function

    ''' <summary>A 656 line: a machine bought locally in January 2024.</summary>
    Public Function Line656(Optional partida As String = "8436.80.90", Optional monto As String = "5000.00") As String
        Return String.Join("|", {Supplier, "1", partida, "1", "", "B0100000001", "2024-01-15", "1", monto})
    End Function

End Module
