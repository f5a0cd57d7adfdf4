' Validates a "608" report file, read from the path in txtpath, in either fixed-width or
' pipe-delimited form, plus two small helpers about voucher numbers and types. Each validator
' reads every line up front, checks the header (code, RNC/Cédula, period, record count) against
' the connected user's RNC and the typed period, then walks the detail lines in order, reporting
' each finding through Msg and updating progress controls through SetText. Both validators reset
' plinea, CantidadErrores and strPath and store the raw header in strEncabezadoArchivo before
' checking anything. A blank detail line ends the walk, and the lines counted up to it are
' compared with the header's declared count.
Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For series "A" or "P" the type is read from the two characters at offset 9, so such numbers
    ''' need at least 11 characters. Any other series must match the uppercased first character, and
    ''' the type is read from offsets 1–2. For example, "B0100000001" with serie "B" and type 1
    ''' gives "01", so True. A non-numeric pair makes CInt throw.
    ''' </summary>
    Private Function IsTaxVoucherNumberOf(ByVal serie As String, ByVal type As Integer, ByVal taxVoucherNum As String) As Boolean
        If String.IsNullOrEmpty(taxVoucherNum) Then Return False

        If serie = "A" OrElse serie = "P" Then
            Return (CInt(taxVoucherNum.Substring(9, 2)) = type)
        Else : Return taxVoucherNum.ToUpper.Substring(0, 1) = serie AndAlso (CInt(taxVoucherNum.Substring(1, 2)) = type)
        End If
    End Function

    ''' <summary>
    ''' Only types 4 and 2 give False. Every other value, including 0 and negatives, gives True.
    ''' </summary>
    Private Function SumarMontosTIPOVALIDO(ByVal TIPO_COMPROBANTE As Integer) As Boolean
        Dim Respuesta = True
        If TIPO_COMPROBANTE = 4 Or TIPO_COMPROBANTE = 2 Then
            Respuesta = False
        End If
        Return Respuesta
    End Function
    ''' <summary>
    ''' Fixed-width check of the 608 file. The header is always the first line; an empty file gives
    ''' an empty header. A wrong header length jumps to FIN and skips every line check.
    ''' </summary>
    Private Sub Valida_608(ByVal RncCedula As String, ByVal Periodo As String, ByRef IntCantErr As Integer)
        Dim IntCant608 = "0", StrError As String = "", NCF As String = ""
        ' Cleared first so it stays empty if reading the file below throws.
        strPath = ""

        Dim myString As System.Text.StringBuilder = New System.Text.StringBuilder
        plinea = 0

        Dim StrLinea As String

        Dim AR() As String = IO.File.ReadAllLines(Trim(txtpath.Text))
        strPath = txtpath.Text
        Dim objArchivo As New IO.StreamReader(Trim(txtpath.Text))
        objArchivo.Close()
        Dim ARLinea(20) As String

        Dim CodArchivo As String
        Dim NCedula As String
        Dim PeriodoArchivo As String
        Dim strNCF As String
        Dim CantidadReg As String

        Dim Filtro As New System.Collections.ArrayList
        Dim Coleccion As New System.Collections.Hashtable

        strNCF = ""

        _Msg.Append("0")

        CantidadErrores = 0

        ' The total shown includes the header line.
        SetText(AR.Length, lblTotalR)

        ' On an empty file, FirstOrDefault gives Nothing and RTrim turns it into "". The length
        ' checks below then report it.
        StrLinea = RTrim(AR.FirstOrDefault())

        ' The header is kept untrimmed, unlike StrLinea.
        strEncabezadoArchivo = AR.FirstOrDefault()

        'Valida el largo del Encabezado
        If Periodo >= 201501 Then
            ' Periodo is a string compared with a number, so it is converted numerically: "201412"
            ' selects the 24-character layout and "201501" the 26-character one. The 26-character
            ' layout is 3 code + 11 RNC + 6 yyyyMM + 6 count.
            If StrLinea.Length <> 26 Then
                Msg("Encabezado:La Longitud del encabezado :(" & StrLinea.Length & "), Debe Tener 26 caracteres ")
                GoTo FIN
            End If
            CodArchivo = StrLinea.Substring(0, 3)
            NCedula = StrLinea.Substring(3, 11)
            PeriodoArchivo = StrLinea.Substring(14, 6)
            CantidadReg = StrLinea.Substring(20, 6)
        Else
            ' The older layout is 3 + 11 + 4-digit year + 6 = 24.
            If StrLinea.Length <> 24 Then
                Msg("Encabezado:La Longitud del encabezado :(" & StrLinea.Length & "), Debe Tener 24 caracteres ")
                GoTo FIN
            End If
            CodArchivo = StrLinea.Substring(0, 3)
            NCedula = StrLinea.Substring(3, 11)
            PeriodoArchivo = StrLinea.Substring(14, 4)
            CantidadReg = StrLinea.Substring(18, 6)
        End If


        ' A wrong file code ends the check at once, so no detail lines are read and the count
        ' check is skipped.
        If CodArchivo <> "608" Then
            Msg("Encabezado:Codigo Inf. en el Archivo:(" & CodArchivo & "), No Corresponde al Selecionado ->608")
            Exit Sub
        End If

        If RncValido(NCedula, True) = False Then
            Msg("Encabezado:RNC/Cédula:(" & NCedula & "),  NO es válido")
        End If

        ' The RNC field is trimmed before comparing, so a shorter RNC padded with spaces to 11
        ' characters still matches.
        If Trim(NCedula) <> RncCedula Then
            Msg("Encabezado:RNC/Cédula:(" & NCedula & "), NO Coincide con el Usuario Conectado")
        End If

        ' The header period's date format follows the same 201501 split as the layout.
        If Periodo >= 201501 Then
            If ValidaFecha(PeriodoArchivo, "yyyyMM") = False Then
                Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), NO es válido")
            End If
        Else
            If ValidaFecha(PeriodoArchivo, "yyyy") = False Then
                Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), NO es válido")
            End If
        End If


        If NumeroValido(CantidadReg, 6) = False Then
            Msg("Encabezado:Cantidad Registros:(" & CantidadReg & "), NO es un numero válido")
        End If

        ' This is a plain string comparison, so the file period must equal the typed period
        ' character for character.
        If PeriodoArchivo <> Periodo Then
            Msg("Encabezado:Periodo Digitado:(" & Periodo & "), NO conincide con el especificado en el archivo (" & PeriodoArchivo & ")")
        End If

        ' Val reads the leading digits, so a four-digit year of 2006 fails. A six-digit period is
        ' compared as its whole number.
        If Val(PeriodoArchivo) < 2007 Then
            Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), Debe ser mayor o igual al 2007")
        End If

        Filtro.Add("Control")
        ' The "Control" key is seeded before any detail line is added.
        Coleccion.Add("Control", "Control")
        For X As Integer = 1 To AR.Length - 1
            plinea = plinea + 1
            ' Shows plinea + 1, the line's position in the file counting the header. With 10
            ' lines, the last detail line shows 10 and the bar reaches 100.
            SetText(plinea + 1, lblRegAct)
            SetText(100 * (plinea + 1) / (AR.Length), Me.pgBar)
            SetText("Verificando Errores " & CInt(100 * (plinea) / (AR.Length)) & "%", Me.lblDetalleBarra)

            StrLinea = RTrim(AR(X))
            'Valida el largo de la Linea
            If StrLinea.Length <> 29 Then
                If Len(StrLinea) > 0 Then
                    Msg("Detalle:Linea: " & plinea & ":la cantidad de caracteres:(" & Len(StrLinea) & "), No es la Requerida : 29 " & Len(StrLinea))
                Else
                    ' A blank line stops the walk and is not counted, so trailing blank lines
                    ' don't change the record count.
                    plinea = plinea - 1
                    Exit For
                End If
            Else

                ARLinea(0) = StrLinea.Substring(0, 19)
                ARLinea(1) = StrLinea.Substring(19, 8)
                ARLinea(2) = StrLinea.Substring(27, 2)

                ' A True result is reported together with the text in StrError.
                If ValidaNCF(NCedula, RncCedula, ARLinea(0).Trim, 608, StrError, 1) Then
                    Msg("Detalle:Linea: " & plinea & ":" & StrError)
                End If

                If Periodo >= 201501 Then
                    ' The first six characters of the date (yyyyMMdd) must equal the file period,
                    ' e.g. "20150315" needs period "201503".
                    If ARLinea(1).Substring(0, 6) <> PeriodoArchivo Then
                        Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & ARLinea(1) & "), No puede ser mayor al Periodo (" & (PeriodoArchivo) & ")")
                    End If

                Else
                    If ARLinea(1).Substring(0, 4) <> PeriodoArchivo Then
                        Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & ARLinea(1) & "), No puede ser mayor al Periodo (" & (PeriodoArchivo) & ")")
                    End If
                End If

                ' OrElse keeps non-numeric text away from the numeric > 10 comparison. Here "00"
                ' is accepted.
                If Not IsNumeric(ARLinea(2)) OrElse ARLinea(2) > 10 Then Msg("Detalle: Linea : " & plinea & ":Tipo de Anulación (" & ARLinea(2) & "), NO Valida")

                'Verificar que el ncf no este repetido por RNC
                Try
                    ' The key is the RNC plus the untrimmed NCF field. Hashtable.Add throws on an
                    ' existing key, and the catch turns that into a duplicate report.
                    Coleccion.Add(NCedula & ARLinea(0), NCedula & ARLinea(0))
                Catch ex As Exception
                    Msg("Detalle:Linea:" & plinea & " El NCF:(" & ARLinea(0) & ") Para el RNC (" & NCedula & "), Esta Repetido ")
                End Try
            End If
        Next

        ' The comparison is numeric, so a count of "000012" matches 12 lines.
        If plinea <> Val(CantidadReg) Then Msg("Encabezado:Cantidad de Registros en el Archivo:(" & CantidadReg & "), NO Coincide con la Cantidad Calculada:(" & plinea & ").")

' Header length errors land here, skipping all detail and count checks.
FIN:

    End Sub

    ''' <summary>
    ''' Pipe-delimited variant with header code|RNC|period|count. A header with fewer than four
    ''' fields is reported and stops the check.
    ''' </summary>
    Private Sub Valida_608_DELIMITED(ByVal RncCedula As String, ByVal Periodo As String, ByRef IntCantErr As Integer)
        Dim IntCant608 = "0", StrError As String = String.Empty

        Dim newline As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim StrLinea = String.Empty

        Dim AR() As String = IO.File.ReadAllLines(Trim(txtpath.Text))
        Dim ARLinea(20) As String

        Dim CodArchivo As String = String.Empty
        Dim NCedula As String = String.Empty
        Dim PeriodoArchivo As String = String.Empty
        Dim CantidadReg As String = String.Empty

        Dim Filtro As New System.Collections.ArrayList
        Dim BanNCF As Boolean = False

        plinea = 0

        _Msg.Append("0")

        CantidadErrores = 0

        SetText(AR.Length, lblTotalR)
        strPath = txtpath.Text
        StrLinea = RTrim(AR.FirstOrDefault())
        strEncabezadoArchivo = AR.FirstOrDefault()

        ' An empty header splits into a single field and is caught by the next check. Fields
        ' beyond the fourth are ignored.
        Dim arrayEncabezado() As String = StrLinea.Split("|")
        If arrayEncabezado.Length < 4 Then
            Msg("Encabezado:La Longitud del encabezado :(" & arrayEncabezado.Length & "), Debe Tener 4 campos ")
            Exit Sub
        End If

        ' The header fields are checked against widths 3, 11, 6 and 6 in order.
        If Not VALIDA_LENGTH(arrayEncabezado(0), 3, CodArchivo) Then
            Msg("Encabezado:Codigo Inf. en el Archivo:(" & CodArchivo & "), Incorrecto")
        End If

        If Not VALIDA_LENGTH(arrayEncabezado(1), 11, NCedula) Then
            ' An empty field gets its own message instead of the generic one.
            If String.IsNullOrEmpty(arrayEncabezado(1)) Then
                Msg("Encabezado:RNC/Cédula: NO puede estar vacío")
            Else
                Msg("Encabezado:RNC/Cédula:(" & NCedula & "),  NO es válido")
            End If

        End If

        If Not VALIDA_LENGTH(arrayEncabezado(2), 6, PeriodoArchivo) Then
            If String.IsNullOrEmpty(arrayEncabezado(2)) Then
                Msg("Encabezado:Periodo: NO puede estar vacío")
            Else
                Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), NO es válido")
            End If
        End If

        If Not VALIDA_LENGTH(arrayEncabezado(3), 6, CantidadReg) Then
            Msg("Encabezado:Cantidad Registros:(" & CantidadReg & "), NO es válido")
        End If

        ' Unlike the fixed-width check, a wrong file code is only reported, and the detail lines
        ' are still read.
        If CodArchivo <> "608" Then
            Msg("Encabezado:Codigo Inf. en el Archivo:(" & CodArchivo & "), No Corresponde al Selecionado ->608")
        End If

        If RncValido(NCedula, True) = False Then
            Msg("Encabezado:RNC/Cédula:(" & NCedula & "),  NO es válido")
        End If

        If Trim(NCedula) <> RncCedula Then
            Msg("Encabezado:RNC/Cédula:(" & NCedula & "), NO Coincide con el Usuario Conectado")
        End If

        If NumeroValido(CantidadReg, 6, False, False) = False Then
            Msg("Encabezado:Cantidad Registros:(" & CantidadReg & "), NO es un numero válido")
        End If

        ' Periodo must start with four digits, otherwise Convert.ToInt64 throws. From 2015 the
        ' header period is checked as yyyyMM, before that as yyyy.
        If Convert.ToInt64(Periodo.Substring(0, 4)) >= 2015 Then
            If ValidaFecha(PeriodoArchivo, "yyyyMM") = False Then
                Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), NO es válido")
            End If
        Else
            If ValidaFecha(PeriodoArchivo, "yyyy") = False Then
                Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), NO es válido")
            End If
        End If

        ' A four-character period must match exactly. A six-character period before 2015 is
        ' matched on its year, e.g. "201412" against "2014". Other lengths are not compared.
        If Len(Trim(Periodo)) = 4 Then
            If PeriodoArchivo <> Periodo Then
                Msg("Encabezado:Periodo Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & PeriodoArchivo & ")")
            End If
        ElseIf Len(Trim(Periodo)) = 6 Then
            If Convert.ToInt64(Periodo.Substring(0, 4)) < 2015 Then
                If PeriodoArchivo <> Mid(Trim(Periodo), 1, 4) Then
                    Msg("Encabezado:Periodo Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & PeriodoArchivo & ")")
                End If
            Else
                If PeriodoArchivo <> Periodo Then
                    Msg("Encabezado:Periodo Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & PeriodoArchivo & ")")
                End If
            End If
        End If

        Dim ArrOr() As String
        Dim D608 As DetailEnvios.SFormato608 = Nothing

        ' Trimmed so Val reads it cleanly in the final count check.
        CantidadReg = CantidadReg.Trim
        Filtro.Add("Control")

        For X As Integer = 1 To AR.Length - 1
            plinea = plinea + 1
            SetText(plinea + 1, lblRegAct)
            SetText(100 * (plinea + 1) / (AR.Length), Me.pgBar)
            SetText("Verificando Errores " & CInt(100 * (plinea) / (AR.Length)) & "%", Me.lblDetalleBarra)


            StrLinea = RTrim(AR(X))
            ArrOr = StrLinea.Split("|")
            ' At least three fields are needed, and extra fields are ignored. A blank line splits
            ' into one field and so lands here too.
            Dim MIN_LONG_DETALLE As Integer = 3
            If ArrOr.Length < MIN_LONG_DETALLE Then
                If Len(StrLinea) > 0 Then
                    Msg("Detalle:Linea: " & plinea & ":la cantidad de caracteres:(" & ArrOr.Length & "), No es la Requerida : 29 " & MIN_LONG_DETALLE)
                Else
                    ' As in the fixed-width check, a blank line ends the walk uncounted.
                    plinea = plinea - 1
                    Exit For
                End If
            Else

                D608.NCF = ArrOr(0).Trim
                D608.FECHA_NCF = ArrOr(1).Trim
                D608.TIPO_ANULACION = ArrOr(2).Trim

                ' All empty fields of the line are reported before the Exit Sub below.
                If String.IsNullOrEmpty(D608.NCF) Then
                    Msg("Detalle:Linea: " & plinea & ": NCF: NO puede estar vacío")
                    BanNCF = True
                End If
                If String.IsNullOrEmpty(D608.FECHA_NCF) Then
                    Msg("Detalle:Linea: " & plinea & ": FECHA NCF: NO puede estar vacío")
                    BanNCF = True
                End If
                If String.IsNullOrEmpty(D608.TIPO_ANULACION) Then
                    Msg("Detalle:Linea: " & plinea & ": TIPO ANULACION: NO puede estar vacío")
                    BanNCF = True
                End If

                ' BanNCF is never reset, so the first line with an empty field ends the whole
                ' check, skipping later lines and the count comparison.
                If BanNCF Then Exit Sub

                If ValidaNCF(NCedula, RncCedula, D608.NCF.Trim, 608, StrError, 1) Then
                    Msg("Detalle:Linea: " & plinea & ":" & StrError)
                End If

                ' Val(Mid(date, 1, 6)) turns "20190415" into 201904. NCFs starting with "B" need a
                ' date on or after PeriodoNuevoTipo, and all others a date before it.
                If D608.NCF.Substring(0, 1).ToUpper = "B" Then
                    If Val(Mid(D608.FECHA_NCF, 1, 6)) < PeriodoNuevoTipo Then
                        Msg("Detalle:Linea: " & plinea & ":NCF NO válido para este periodo: " & Periodo)
                    End If
                Else
                    If Val(Mid(D608.FECHA_NCF, 1, 6)) >= PeriodoNuevoTipo Then
                        Msg("Detalle:Linea: " & plinea & ":NCF NO válido para este periodo: " & Periodo)
                    End If
                End If

                ' The yyyyMM prefix of the date is compared as a string with the six-character
                ' period. Greater and smaller get different messages, and equal passes.
                If Len(Trim(Periodo)) = 6 Then
                    If D608.FECHA_NCF.Trim <> "" And D608.FECHA_NCF.Trim <> "0" Then
                        If Mid(D608.FECHA_NCF, 1, 6) > Periodo Then
                            Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & D608.FECHA_NCF & "), No puede ser mayor al Periodo (" & (Periodo) & ")")
                        ElseIf Mid(D608.FECHA_NCF, 1, 6) < Periodo Then
                            Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & D608.FECHA_NCF & "), No puede ser diferente al Periodo (" & (Periodo) & ")")
                        End If
                    Else
                        ' An empty date already ended the check above, so only a date of "0"
                        ' reaches this branch.
                        Msg("Detalle:Linea:" & plinea & ": El Periodo de la Factura:(" & D608.TIPO_ANULACION & "),Es Diferente Al Periodo (" & (Periodo) & ")")
                    End If
                ElseIf Len(Trim(Periodo)) = 4 Then
                    ' With a four-character period only the year prefix of the date is compared.
                    If D608.FECHA_NCF.Trim <> "" And D608.FECHA_NCF.Trim <> "0" Then
                        If Mid(D608.FECHA_NCF, 1, 4) > Periodo Then
                            Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & D608.FECHA_NCF & "), No puede ser mayor al Periodo (" & (Periodo) & ")")
                        ElseIf Mid(D608.FECHA_NCF, 1, 4) < Periodo Then
                            Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & D608.FECHA_NCF & "), No puede ser mayor al Periodo (" & (Periodo) & ")")
                        End If
                    Else
                        Msg("Detalle:Linea:" & plinea & ": El Periodo de la Factura:(" & D608.TIPO_ANULACION & "),Es Diferente Al Periodo (" & (Periodo) & ")")
                    End If
                End If

                ' Val gives 0 for "0", "00" and text with no leading digits, so all of these are
                ' rejected. Together with the next check, values from just above 0 up to 10 pass.
                If Val(D608.TIPO_ANULACION) = 0 Then Msg("Detalle: Linea : " & plinea & ":Tipo de Anulación (" & D608.TIPO_ANULACION & "), NO Valida")

                If Val(D608.TIPO_ANULACION) > 10 Then Msg("Detalle: Linea : " & plinea & ":Tipo de Anulación (" & D608.TIPO_ANULACION & "), NO Valida")
                ' The key is the RNC plus the trimmed NCF. ArrayList.Contains searches linearly
                ' through every key added so far.
                If Filtro.Contains(NCedula & D608.NCF) Then
                    Msg("Detalle:Linea:" & plinea & " El NCF:(" & D608.NCF & ") Para el RNC (" & NCedula & "), Esta Repetido ")
                Else
                    Filtro.Add(NCedula & D608.NCF)
                End If

                ' Mid(NCF, 2, 2) takes the type digits, e.g. "B1600000001" gives 16. Types 16 and
                ' 17 of the "B" series need a date period at or after vPeriodoInicioNCF16_17.
                If D608.NCF.Substring(0, 1).ToUpper = "B" AndAlso (Val(Mid(D608.NCF, 2, 2)) = 16 OrElse Val(Mid(D608.NCF, 2, 2)) = 17) Then
                    If Val(Mid(D608.FECHA_NCF, 1, 6)) < vPeriodoInicioNCF16_17 Then
                        Msg("Detalle:Linea:" & plinea & " Fecha Comprobante (" & D608.FECHA_NCF & ") Debe ser una fecha válida mayor o igual al período 201904")
                    End If
                End If
            End If
        Next
        ' Compared numerically, so a declared "000012" matches 12 counted lines.
        If plinea <> Val(CantidadReg) Then
            Msg("Encabezado:Cantidad de Registros en el Archivo:(" & CantidadReg & "), NO Coincide con la Cantidad Calculada:(" & plinea & ").")
        End If
    End Sub

End Class
