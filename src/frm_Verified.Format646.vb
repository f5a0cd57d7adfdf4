' Checks a pipe-delimited text file made of one header line with four fields, followed by detail
' lines that must each have eleven fields. Valida_646 validates the header against the RNC and
' period passed in and against the current month. Only when the header has four fields does it go
' on to read every detail line, applying field rules chosen by client type, transaction type and
' beneficiary document type. Each failed rule is passed to Msg as a text message, and progress
' goes to labels and the bar through SetText. The regex helpers below supply the per-field
' patterns, and plinea, reset at the start, carries the detail count that is finally compared with
' the header's declared total.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Globalization

Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

#Region "Validacion Formato 646 version 4.0"


    ''' <summary>
    ''' RncCedula and Periodo are the values the header must match. The path comes from txtpath, and
    ''' the method reports problems only through Msg calls, so one run can produce many messages for
    ''' the same line or field.
    ''' </summary>
    Private Sub Valida_646(RncCedula As String, Periodo As String)

        Dim Infoid As String = "0"
        Dim Cadena, RNC, Tipo As String
        RNC = String.Empty
        Tipo = String.Empty
        strPath = String.Empty
        Dim sb As New StringBuilder
        Dim reg As String
        Dim Periodo_Reportado_AAAAMM As String = String.Empty
        ' plinea is not local, so it must be reset here. It counts detail lines only, feeds the
        ' line numbers in every detail message, and is compared with the declared total at the
        ' end.
        plinea = 0

        ' The file is opened twice. arrConsolidated gives the total line count (header included)
        ' and the raw header. objReader walks the file line by line, so plinea ends up counting
        ' only detail lines. An empty file gives an empty header.
        Dim arrConsolidated As String() = IO.File.ReadAllLines(Trim$(txtpath.Text))
        ' strPath keeps the untrimmed text of the box, while both reads use the trimmed path.
        strPath = txtpath.Text
        Using objReader As New System.IO.StreamReader(Trim$(txtpath.Text))
        Dim Campo(13) As String
        Dim Encabezado_Campo(4) As String

        _Msg.Append("0")
        ' CantidadErrores is reset to zero at the start of each run.
        CantidadErrores = 0

        ' The total shown includes the header line, so a file with one header and nine detail
        ' lines shows 10.
        SetText(CStr(arrConsolidated.Length), lblTotalR)

        Dim InfoCodigo, RncCedulaArchivo, Periodo_AAAAMM, TotalRegistros As String
        ' Taking the first six characters of the yyyyMMdd text gives the current year and month in
        ' the same AAAAMM shape as the header period, so the two can be compared as plain strings.
        Dim PeriodoActual_AAAAMM As String = DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture).Substring(0, 6)

        'Verificaion de Encabezado
        reg = RTrim(objReader.ReadLine)
        ' strEncabezadoArchivo keeps the header exactly as read, without the RTrim applied to reg.
        strEncabezadoArchivo = arrConsolidated.FirstOrDefault()
        ' Split on "|" gives one more field than there are pipes, so a valid header such as
        ' 646|RNC|period|count has exactly three pipes. A trailing pipe adds an empty fifth field
        ' and fails the count.
        Encabezado_Campo = reg.Split("|")
        ' When the field count is wrong, the whole Else branch is skipped, so no detail line is
        ' read or checked and the final total comparison never runs.
        If Not Encabezado_Campo.Length = 4 Then
            Msg("Encabezado: La cantidad de campos en el encabezado no es el correcto, [" & Encabezado_Campo.Length & "] de [4]")
        Else
            'Extrayendo Campos
            InfoCodigo = Encabezado_Campo(0).Trim
            RncCedulaArchivo = Encabezado_Campo(1).Trim
            Periodo_AAAAMM = Encabezado_Campo(2).Trim
            TotalRegistros = Encabezado_Campo(3).Trim

            If InfoCodigo <> "646" Then
                Msg("Encabezado:Código Inf. en el Archivo:(" & InfoCodigo & "), No Corresponde al Selecionado -> 646")
            End If

            ' Any length other than 9 gives a single message. Only a 9-character value goes on to
            ' the RncValido check and to the comparison with the connected user's RNC, and both of
            ' those can report independently.
            Select Case RncCedulaArchivo.Length
                Case Is <> 9
                    Msg("Encabezado: RNC:(" & RncCedulaArchivo & "),  No es válido")
                Case Is = 9
                    If Not RncValido(RncCedulaArchivo, True) Then
                        Msg("Encabezado: RNC:(" & RncCedulaArchivo & "),  NO es válido")
                    End If

                    ' RncCedulaArchivo is already trimmed, so only trailing or leading spaces in
                    ' the RncCedula argument could make equal values differ.
                    If Not Trim$(RncCedulaArchivo) = RncCedula Then
                        Msg("Encabezado: RNC:(" & RncCedulaArchivo & "), NO Coincide con el Usuario Conectado")
                    End If
            End Select

            If Not ValidaFecha(Periodo_AAAAMM, "yyyyMM") Then
                Msg("Encabezado:Período:(" & Periodo_AAAAMM & "), NO es válido, debe se en formato AAAAMM")
            End If

            ' These three header checks are independent. "0" passes the length and digit checks
            ' but fails the minimum, while "ABC" fails both the digit check and the minimum
            ' because Val returns 0 for it.
            If TotalRegistros.Length > 12 Then
                Msg("Encabezado: Cantidad Registros:(" & TotalRegistros & "), Excede la cantidad de dígitos permitidos [12]")
            End If

            If Not ValidaNumerico(TotalRegistros, 1, 12, 0, 0) Then
                Msg("Encabezado:Cantidad Registros:(" & TotalRegistros & "), NO es un número válido de 1 a 12 dígitos numéricos enteros")
            End If

            If Val(TotalRegistros) < 1 Then
                Msg("Encabezado: Cantidad Registros: (" & TotalRegistros & "), el valor mínimo permitido es 1")
            End If

            ' This is an exact string comparison, so "202401" and "20241" differ even when they
            ' could name the same month.
            If Periodo_AAAAMM <> Periodo Then
                Msg("Encabezado:Período Digitado:(" & Periodo & "), No coincide con el especificado en el archivo (" & Periodo_AAAAMM & ")")
            End If

            ' A file whose period is the month the check is run in is always reported, whatever
            ' its contents.
            If Periodo_AAAAMM = PeriodoActual_AAAAMM Then
                Msg("Encabezado:Periodo:(" & Periodo_AAAAMM & "), No puede ser Igual que el período actual (" & PeriodoActual_AAAAMM & ")")
            End If

            'Verificaion de Detalle

            Dim Tipo_Persona_Cliente() As String = {"P1", "P2", "P3", "P4", "P5", "P6", "P7", "P8", "E1", "E2", "E3"}
            ' Client types in this list need an 11-digit numeric identification in field 3.
            Dim Tipo_Persona_Cliente_Numerica() As String = {"P1", "P3", "P4", "P5", "P6"}
            ' These types take a passport-style identification of up to 20 letters and digits.
            Dim Tipo_Persona_Cliente_Alfanumerica() As String = {"P2", "P7", "P8"}
            Dim Tipo_Persona_Extranjera() As String = {"E1", "E3"}
            Dim Tipo_Persona_Extranjera_Localizacion_Interbancaria() As String = {"E2"}
            Dim Tipo_Documento_Beneficiario() As String = {"1", "2", "3"}
            ' IndexOf is case-sensitive, so "t" is rejected. "TI" passes both the list and the
            ' two-character limit, but only "T" triggers the beneficiary checks further down.
            Dim Tipo_Transaccion() As String = {"C", "T", "TI"}

            Dim Tipo_Persona_Cliente_Extranjera As String = String.Empty
            Dim Tipo_Persona_Cliente_Nacional As String = String.Empty

            Dim CampoCantidad As Integer

            ' Peek returns -1 at end of stream, so the loop runs once per remaining line,
            ' including blank lines, which then fail the field-count check.
            Do While objReader.Peek <> -1                       'Recorrer archivo completo
                plinea = plinea + 1
                reg = RTrim(objReader.ReadLine)
                CampoCantidad = reg.Split("|").Length           'Asignando qtty de campos
                '  Desplegar Progress Report
                SetText(CStr(plinea + 1), lblRegAct)
                ' For a file of 3 lines, the first detail line gives 100 * 2 / 3, about 66.7,
                ' passed as text. The label below uses plinea instead, and CInt rounds 100 * 1 / 3
                ' to 33.
                SetText(CStr(100 * (plinea + 1) / arrConsolidated.Length), pgBar)
                SetText("Verificando Errores " & CInt(100 * (plinea) / arrConsolidated.Length) & "%", lblDetalleBarra)

                ' Eleven fields means exactly ten pipes. A line with the wrong count gets only
                ' this message and none of its fields are checked.
                If Not CampoCantidad = 11 Then
                    Msg("Detalle: Linea:" & plinea & " La cantidad de campos del registro es " & CampoCantidad & " y debe ser 11")
                Else
                    ' Split replaces the 14-slot array declared earlier, so Campo has indexes 0 to
                    ' 10 from here on.
                    Campo = reg.Split("|")

                    ' The sequence checks all run, so an empty value yields three messages: empty,
                    ' not numeric and below the minimum of 1.
                    If Campo(0).Trim = "" Then
                        Msg("Detalle:Linea: " & plinea & ": Secuencia: (" & Campo(0) & "), esta vacío")
                    End If

                    If Campo(0).Trim.Length > 8 Then
                        Msg("Detalle:Linea: " & plinea & ": Secuencia: (" & Campo(0) & "), excedió la longitud límite de 8 dígitos")
                    End If

                    If Not ValidaNumerico(Campo(0).Trim, 1, 8, 0, 0) Then
                        Msg("Detalle:Linea: " & plinea & ": Secuencia: (" & Campo(0) & "),no es un valor numérico válido de 1 a 8 dígitos numéricos enteros")
                    End If

                    If Val(Campo(0).Trim) < 1 Then
                        Msg("Detalle:Linea: " & plinea & ": Secuencia: (" & Campo(0) & "), el valor mínimo permitido es 1")
                    End If

                    If Campo(1).Trim = "" Then
                        Msg("Detalle:Linea: " & plinea & ": Tipo persona cliente: (" & Campo(1) & ") esta vacío")
                    End If

                    ' Matching is exact and case-sensitive, so "p1" or "P9" is reported as not
                    ' valid.
                    If Array.IndexOf(Tipo_Persona_Cliente, Campo(1).Trim) = -1 Then
                        Msg("Detalle:Linea: " & plinea & ": Tipo persona cliente: (" & Campo(1) & ") no es válido")
                    End If

                    If Campo(1).Trim.Length > 2 Then
                        Msg("Detalle:Linea: " & plinea & ": Tipo persona cliente: (" & Campo(1) & "), excedió la longitud límite de 2 caracteres")
                    End If

                    If String.IsNullOrEmpty(Campo(2).Trim) Then
                        Msg("Detalle:Linea: " & plinea & ": Nombre de la persona cliente: (" & Campo(2) & ") es requerido y esta vacío")
                    End If

                    If Campo(2).Trim.Length > 115 Then
                        Msg("Detalle:Linea: " & plinea & ": Nombre de la persona cliente: (" & Campo(2) & "), excedió la longitud límite de 115 caracteres")
                    End If

                    ' The pattern accepts capital letters, digits, spaces and the symbols it lists,
                    ' but no lowercase letters. An empty value fails because of the '+'.
                    If Not ValidaAlfaNumerico_Mayuscula_Espacio(Campo(2).Trim) Then
                        Msg("Detalle:Linea: " & plinea & ": Nombre de la persona cliente: (" & Campo(2) & ") solo puede tener caracteres alfanuméricos, y las letras debe ir en mayúsculas")
                    End If

                    ' The date in field 4 is checked before the identification in field 3, which
                    ' sets the order of the messages. The period comparison and length check run
                    ' only after FechaValida accepts the value.
                    If Not FechaValida(Campo(4).Trim) Then
                        Msg("Detalle:Linea: " & plinea & ": Fecha de la transacción : (" & Campo(4) & "), no es válida (AAAAMMDD)")
                    Else
                        ' FechaYYYYMM takes the first six characters, so a date in the header
                        ' month, such as one beginning 202403 with header 202403, matches.
                        If Not FechaYYYYMM(Campo(4).Trim) = Periodo_AAAAMM Then
                            Msg("Detalle:Linea: " & plinea & ": Fecha de la transacción : (" & FechaYYYYMM(Campo(4)) & "), es diferente a la del período (" & Periodo_AAAAMM & ")")
                        End If

                        If Not Campo(4).Trim.Length = 8 Then
                            Msg("Detalle:Linea: " & plinea & ": Fecha de la transacción : (" & Campo(4) & "), excedió la longitud límite de 8 dígitos")
                        End If
                    End If

                    ' The identification rules depend on the client type in field 1. When that
                    ' type is in none of the lists and is not E1, E2 or E3, a non-empty
                    ' identification gets no further check.
                    If Campo(3).Trim = "" Then
                        Msg("Detalle:Linea: " & plinea & ": Identificación del cliente : (" & Campo(3) & ") esta vacío")
                    Else
                        ' IndexOf not equal to -1 means the type was found in the list.
                        If Not Array.IndexOf(Tipo_Persona_Cliente_Numerica, Campo(1).Trim) = -1 Then
                            ' ValidaNumerico trims its input itself, so the untrimmed field is
                            ' accepted with surrounding spaces. The pattern then requires exactly
                            ' 11 digits.
                            If Not ValidaNumerico(Campo(3), 11, 11, 0, 0) Then
                                Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(Cédula): (" & Campo(3) & ") debe tener 11 dígitos")
                            End If

                            ' Or evaluates both sides, so an all-zero value is reported here even
                            ' when RncValido accepts it.
                            If Not RncValido(Campo(3).Trim, False) Or ValidaRegex(Campo(3).Trim, "^(0+)$") Then
                                Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(Cédula): (" & Campo(3) & ") no es válida")
                            End If
                        End If

                        If Not Array.IndexOf(Tipo_Persona_Cliente_Alfanumerica, Campo(1).Trim) = -1 Then
                            If String.IsNullOrEmpty(Campo(3).Trim) Then
                                Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(Pasaporte): (" & Campo(3) & ") esta vacío")
                            Else
                                If Campo(3).Trim.Length > 20 Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(Pasaporte): (" & Campo(3) & ") excedió la longitud límite de 20 caracteres")
                                End If

                                If Not ValidaAlfaNumerico(Campo(3).Trim) Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(Pasaporte): (" & Campo(3) & ") no es válido solo letras en mayúsculas, números, sin caracteres especiales y sin espacios ")
                                End If
                            End If
                        End If

                        ' E1 clients are identified by a 9-digit RNC, checked with the same True
                        ' flag used for the header RNC.
                        If Campo(1).Trim = "E1" Then
                            If Not ValidaNumerico(Campo(3).Trim, 9, 9, 0, 0) Then
                                Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(RNC): (" & Campo(3) & ") debe tener 9 dígitos numéricos")
                            End If

                            If Not RncValido(Campo(3).Trim, True) Then
                                Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(RNC): (" & Campo(3) & ") no es válido")
                            End If
                        End If

                        ' E2 and E3 share the foreign-document rule: up to 20 characters, letters
                        ' and digits only.
                        If Campo(1).Trim = "E2" Or Campo(1).Trim = "E3" Then
                            If String.IsNullOrEmpty(Campo(3).Trim) Then
                                Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(No. Documento Extranjero): (" & Campo(3) & ") esta vacío")
                            Else
                                If Campo(3).Trim.Length > 20 Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(No. Documento Extranjero): (" & Campo(3) & ") excedió la longitud límite de 20 caracteres")
                                End If

                                ' ValidaAlfaNumerico also accepts lowercase letters, so "ab12"
                                ' passes this check.
                                If Not ValidaAlfaNumerico(Campo(3).Trim) Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación del cliente(No. Documento Extranjero): (" & Campo(3).Trim & ") no es válido, debe contener letras en mayúsculas, números, sin caracteres especiales y sin espacios ")
                                End If
                            End If
                        End If
                    End If

                    ' The length check and the list check are separate, so "XYZ" gets both
                    ' messages.
                    If Campo(5).Trim.Length > 2 Then
                        Msg("Detalle:Linea: " & plinea & ": Tipo de transacción: (" & Campo(5).Trim & "), excedió la longitud limite de 2 caracter")
                    End If

                    If Array.IndexOf(Tipo_Transaccion, Campo(5).Trim) = -1 Then
                        Msg("Detalle:Linea: " & plinea & ": Tipo de transacción: (" & Campo(5).Trim & ") no es válido, [T = Transferencia Electrónica,C = Emisión de cheque] en mayúscula")
                    End If
                    '
                    '  Condicional Segun Tipo_Transaccion
                    '
                    If Campo(5).Trim = "T" Then
                        ' Beneficiary fields 6 to 8 are checked only for transaction type "T"; for
                        ' "C" and "TI" they are not examined. This emptiness test uses the
                        ' untrimmed value, so " " is not reported as empty but still fails the
                        ' list check just below.
                        If Campo(6) = "" Then
                            Msg("Detalle:Linea: " & plinea & ": Tipo de Identificación de la persona beneficiaria: (" & Campo(6) & ")  esta vacío")
                        End If

                        If Array.IndexOf(Tipo_Documento_Beneficiario, Campo(6).Trim) = -1 Then
                            Msg("Detalle:Linea: " & plinea & ": Tipo de Identificación de la persona beneficiaria: (" & Campo(6) & ") no es válida")
                        End If

                        ' An empty document number gets only this message, and the type-specific
                        ' rules below are skipped.
                        If Campo(8).Trim = "" Then
                            Msg("Detalle:Linea: " & plinea & ": El No. de documento de identificación : (" & Campo(8) & ") de la persona beneficiaria esta vacío")
                        Else
                            ' Type 1 is a 9-digit RNC, type 2 an 11-digit cédula and type 3 a free
                            ' alphanumeric document of up to 20 characters. A type outside 1 to 3
                            ' gets no document check.
                            If Campo(6).Trim = "1" Then
                                If Campo(8).Trim = "" Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación de la persona beneficiaria(RNC): (" & Campo(8) & ") esta vacía")
                                End If

                                If Not ValidaNumerico(Campo(8).Trim, 9, 9, 0, 0) Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación de la persona beneficiaria(RNC): (" & Campo(8).Trim & ") debe tener 9 dígitos numéricos")
                                End If

                                ' As with the client cédula, Or runs both tests, so "000000000" is
                                ' reported even if RncValido accepts it.
                                If Not RncValido(Campo(8).Trim, True) Or ValidaRegex(Campo(8).Trim, "^(0+)$") Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación de la persona beneficiaria(RNC): (" & Campo(8) & ") no es válido")
                                End If
                            End If

                            If Campo(6).Trim = "2" Then
                                If Not ValidaNumerico(Campo(8).Trim, 11, 11, 0, 0) Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación de la persona beneficiaria(Cédula): (" & Campo(8).Trim & ") debe tener 11 dígitos")
                                End If

                                If Not RncValido(Campo(8).Trim, False) Or ValidaRegex(Campo(8).Trim, "^(0+)$") Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación de la persona beneficiaria(Cédula): (" & Campo(8).Trim & ") no es válida")
                                End If
                            End If

                            If Campo(6).Trim = "3" Then
                                If Campo(8).Trim.Length > 20 Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación de la persona beneficiaria(Cédula): (" & Campo(8).Trim & ") no es válida")
                                End If

                                If Not ValidaAlfaNumerico(Campo(8).Trim) Then
                                    Msg("Detalle:Linea: " & plinea & ": Identificación de la persona beneficiaria(Internacional): (" & Campo(8).Trim & ") no es válido, debe contener letras en mayúsculas, números, sin caracteres especiales y sin espacios ")
                                End If
                            End If
                        End If

                        ' All three name checks run, so an empty name is reported as empty and
                        ' also fails the pattern, which needs at least one character.
                        If Campo(7).Trim.Length > 115 Then
                            Msg("Detalle:Linea: " & plinea & ": Nombre de la persona beneficiaria: (" & Campo(7) & "), excedió la longitud límite de 115 caracteres")
                        End If

                        If String.IsNullOrEmpty(Campo(7).Trim) Then
                            Msg("Detalle:Linea: " & plinea & ": Nombre de la persona beneficiaria: (" & Campo(7) & ")esta vacio")
                        End If

                        If Not ValidaAlfaNumerico_Mayuscula_Espacio(Campo(7).Trim) Then
                            Msg("Detalle:Linea: " & plinea & ": Nombre de la persona beneficiaria: (" & Campo(7) & ") solo puede tener caracteres alfanuméricos, letras en mayúsculas")
                        End If
                    End If

                    ' Val reads leading digits with a period as the decimal point and stops at the
                    ' first other character. "1,500.00" is read as 1, and "" as 0, which is
                    ' reported.
                    If Val(Campo(9).Trim) <= 0 Then
                        Msg("Detalle:Linea: " & plinea & ": Monto impuesto retenido: (" & Campo(9) & "), debe indicar un valor mayor a 0.00 ")
                    End If

                    ' The limit here is 23 characters counting the point and decimals.
                    If Campo(9).Trim.Length > 23 Then
                        Msg("Detalle:Linea: " & plinea & ": Monto impuesto retenido: (" & Campo(9) & "), excedió la longitud límite de 20 dígitos")
                    End If

                    ' With minimum 1, maximum 12, 8 and 2, the pattern is one to twelve digits, a
                    ' point, then two to eight decimals. "1500.00" passes, while "1500" and
                    ' "1500.5" fail.
                    If Not ValidaNumerico(Campo(9).Trim, 1, 12, 8, 2) Then
                        Msg("Detalle:Linea: " & plinea & ": Monto impuesto retenido: (" & Campo(9) & ") no es un valor numérico válido en formáto 0.00, con 12 dígitos enteros positivo y máximo 8 dígitos decimales")
                    End If

                    ' Val gives 0 for an empty or non-numeric count, which is reported.
                    If Val(Campo(10).Trim) <= 0 Then
                        Msg("Detalle:Linea: " & plinea & ": Cantidad de transacciones: (" & Campo(10) & "), debe indicar un valor mayor a 0.00 ")
                    End If

                    If Campo(10).Trim.Length > 15 Then
                        Msg("Detalle:Linea: " & plinea & ": Cantidad de transacciones: (" & Campo(10) & "), excedió la longitud limite de 12 dígitos")
                    End If

                    ' With decimal arguments 2 and 0, exactly two decimals are required, so "3.00"
                    ' passes and "3" fails.
                    If Not ValidaNumerico(Campo(10).Trim, 1, 12, 2, 0) Then
                        Msg("Detalle:Linea: " & plinea & ": Cantidad de transacciones: (" & Campo(10) & ") no es un valor numérico válido en formáto 0.00, con 12 dígitos enteros positivo y 2 dígitos decimales")
                    End If

                End If

            Loop  '*** LOOP de LECTURA de ARCHIVO

            ' plinea is an Integer compared with a String. With implicit conversion the text is
            ' read as a number, so "005" and 5 are equal. When NumeroValido rejects the total, the
            ' mismatch message is given without any comparison.
            If NumeroValido(TotalRegistros, TotalRegistros.Length, False, False) = True Then
                If Not plinea = TotalRegistros Then
                    Msg("Encabezado:Cantidad de Registros en el Archivo:(" & TotalRegistros & "), NO Coincide con la Cantidad Calculada:(" & plinea & ").")
                End If
            Else
                Msg("Encabezado:Cantidad de Registros en el Archivo:(" & TotalRegistros & "), NO Coincide con la Cantidad Calculada:(" & plinea & ").")
            End If
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when the whole value is one or more of capital A to Z, digits, space or
    ''' the listed symbols. Lowercase letters and accented capitals such as Ñ fail.
    ''' </summary>
    Public Function ValidaAlfaNumerico_Mayuscula_Espacio(value As String) As Boolean
        Dim sRegEx As New Regex("^[A-Z0-9!@#$%^&*()/*\-_ ]+$")
        If sRegEx.IsMatch(value) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Takes the first six characters. Text shorter than six characters makes Substring throw.
    ''' </summary>
    Public Function FechaYYYYMM(Fecha As String) As String
        Return Fecha.Substring(0, 6)
    End Function

    ''' <summary>
    ''' Unlike the name check, this allows both cases of A to Z and digits only, with no space or
    ''' symbol, and an empty value fails.
    ''' </summary>
    Public Function ValidaAlfaNumerico(value As String) As Boolean

        Dim sRegEx As New Regex("^[A-Za-z0-9]+$")
        If sRegEx.IsMatch(value) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the pattern from the arguments. The integer part is MinLenght to MaxLenght digits, or
    ''' exactly that many when the two are equal. A decimal part is added only when MaxLenghtDecimal
    ''' is above 0: exactly MaxLenghtDecimal digits when MinLenghtDecimal is 0, otherwise a range.
    ''' When a decimal part is added, it is required. For example, 11, 11, 0, 0 gives ^([0-9]{11})$.
    ''' </summary>
    Public Function ValidaNumerico(Value As String, Optional ByVal MinLenght As Integer = 0, Optional ByVal MaxLenght As Integer = 1, Optional ByVal MaxLenghtDecimal As Integer = 0, Optional ByVal MinLenghtDecimal As Integer = 0) As Boolean

        Dim rg As String = String.Empty
        rg = "^([0-9]{" & MinLenght & "," & MaxLenght & "})"
        If MinLenght = MaxLenght Then
            rg = "^([0-9]{" & MinLenght & "})"
        End If

        If MaxLenghtDecimal > 0 And MinLenghtDecimal = 0 Then
            rg = rg & "(\.[0-9]{" & MaxLenghtDecimal & "})$"
        ElseIf MinLenghtDecimal > 0 And MaxLenghtDecimal > 0 Then
            rg = rg & "(\.[0-9]{" & MinLenghtDecimal & "," & MaxLenghtDecimal & "})$"
        Else
            rg += "$"
        End If

        Dim sRegEx As New Regex(rg)

        ' Trimming here lets callers pass fields that still have spaces around them.
        If sRegEx.IsMatch(Value.Trim) = True Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Computes 0.15 percent of MontoGravado and compares both amounts after rounding to two
    ''' decimals with halves rounded away from zero. For 1000 the expected amount is 1.50, so a
    ''' withheld 1.499 also rounds to 1.50 and matches.
    ''' </summary>
    Public Function ValidarImpRetenido(MontoGravado As Double, MontoImpRetenido As Double) As Boolean
        Dim ImpRetenido As Double = 0.0
        ImpRetenido = MontoGravado * 0.15 / 100

        If Math.Round(ImpRetenido, 2, MidpointRounding.AwayFromZero) = Math.Round(MontoImpRetenido, 2, MidpointRounding.AwayFromZero) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a new Regex from pRegex on every call and returns whether pValue matches anywhere,
    ''' unless the pattern is anchored as the all-zero check is.
    ''' </summary>
    Public Function ValidaRegex(pValue As String, pRegex As String) As Boolean
        Dim sRegEx As New Regex(pRegex)
        If sRegEx.IsMatch(pValue) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False when Codigo is not in the list of three-letter country codes. The search is
    ''' exact and case-sensitive, so "dom" or " DOM" is rejected.
    ''' </summary>
    Public Function ValidarCodigoLetrasPais(Codigo As String) As Boolean
        Dim valido As Boolean = True
        Dim CodigoPais As String() = {"AFG", "ALB", "ATA", "DZA", "ASM", "AND", "AGO", "ATG", "AZE", "ARG", _
                                      "AUS", "AUT", "BHS", "BHR", "BGD", "ARM", "BRB", "BEL", "BMU", "BTN", _
                                      "BOL", "BIH", "BWA", "BVT", "BRA", "BLZ", "IOT", "SLB", "VGB", "BRN", _
                                      "BGR", "MMR", "BDI", "BLR", "KHM", "CMR", "CAN", "CPV", "CYM", "CAF", _
                                      "LKA", "TCD", "CHL", "CHN", "TWN", "CXR", "CCK", "COL", "COM", "MYT", _
                                      "COG", "COD", "COK", "CRI", "HRV", "CUB", "CYP", "CZE", "BEN", "DNK", _
                                      "DMA", "DOM", "ECU", "SLV", "GNQ", "ETH", "ERI", "EST", "FRO", "FLK", _
                                      "SGS", "FJI", "FIN", "ALA", "FRA", "GUF", "PYF", "ATF", "DJI", "GAB", _
                                      "GEO", "GMB", "PSE", "DEU", "GHA", "GIB", "KIR", "GRC", "GRL", "GRD", _
                                      "GLP", "GUM", "GTM", "GIN", "GUY", "HTI", "HMD", "VAT", "HND", "HKG", _
                                      "HUN", "ISL", "IND", "IDN", "IRN", "IRQ", "IRL", "ISR", "ITA", "CIV", _
                                      "JAM", "JPN", "KAZ", "JOR", "KEN", "PRK", "KOR", "KWT", "KGZ", "LAO", _
                                      "LBN", "LSO", "LVA", "LBR", "LBY", "LIE", "LTU", "LUX", "MAC", "MDG", _
                                      "MWI", "MYS", "MDV", "MLI", "MLT", "MTQ", "MRT", "MUS", "MEX", "MCO", _
                                      "MNG", "MDA", "MNE", "MSR", "MAR", "MOZ", "OMN", "NAM", "NRU", "NPL", _
                                      "NLD", "CUW", "ABW", "SXM", "BES", "NCL", "VUT", "NZL", "NIC", "NER", _
                                      "NGA", "NIU", "NFK", "NOR", "MNP", "UMI", "FSM", "MHL", "PLW", "PAK", _
                                      "PAN", "PNG", "PRY", "PER", "PHL", "PCN", "POL", "PRT", "GNB", "TLS", _
                                      "PRI", "QAT", "REU", "ROU", "RUS", "RWA", "BLM", "SHN", "KNA", "AIA", _
                                      "LCA", "MAF", "SPM", "VCT", "SMR", "STP", "SAU", "SEN", "SRB", "SYC", _
                                      "SLE", "SGP", "SVK", "VNM", "SVN", "SOM", "ZAF", "ZWE", "ESP", "SSD", _
                                      "SDN", "ESH", "SUR", "SJM", "SWZ", "SWE", "CHE", "SYR", "TJK", "THA", _
                                      "TGO", "TKL", "TON", "TTO", "ARE", "TUN", "TUR", "TKM", "TCA", "TUV", _
                                      "UGA", "UKR", "MKD", "EGY", "GBR", "GGY", "JEY", "IMN", "TZA", "USA", _
                                      "VIR", "BFA", "URY", "UZB", "VEN", "WLF", "WSM", "YEM", "ZMB"}

        If Array.IndexOf(CodigoPais, Codigo) = -1 Then
            valido = False
        End If

        Return valido
    End Function

#End Region


End Class
