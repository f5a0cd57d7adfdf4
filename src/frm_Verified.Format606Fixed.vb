' Validates a fixed-width file in the 606 layout, named in txtpath, against the expected RNC, the
' declared period and, optionally, three typed totals. Valida_606 reads every line at once and
' checks the 48-character header. It then walks the detail lines in order, cutting each into
' FacDetails at fixed offsets and passing the fields to validators such as RncValido,
' NumeroValido, FechaValida and ValidaNCF. A failed rule is reported through Msg and the scan goes
' on, so one line can produce several messages. Running totals built during the scan are compared
' at the end with the header's record count and with T1, T2 and T3, while SetText updates progress
' labels on each line.
Imports System.IO
Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' T1, T2 and T3 are the typed ITBIS, retained ITBIS and invoiced totals, and are checked only
    ''' when pValidaTotales is True. The function stops early only when the header length is wrong;
    ''' every other failure is reported and the scan continues.
    ''' </summary>
    Private Function Valida_606(ByVal RncCedula As String, ByVal Periodo As String, ByVal T1 As Double, ByVal T2 As Double, ByVal T3 As Double, ByVal pValidaTotales As Boolean, ByRef IntCantErr As Integer)
        Dim LikeCondicion As String = "0"
        Dim dbTotalITBIS As Double
        Dim dbTotalRetenido As Double
        Dim dbTotalFacturado As Double
        Dim strCodsAmparados As String = ""
        Dim strCalculoPago As String = ""
        ' strPath and plinea are form-level state that this method resets and then fills. plinea
        ' ends up holding the number of detail lines counted.
        strPath = ""
        Dim dbRentaRetenida As Double
        Dim sbMensajes As New System.Text.StringBuilder
        plinea = 0
        Dim lineaActual() As String
        ' Every line is loaded into memory at once, and index 0 is the header. An empty file has
        ' no index 0, so the header read below would fail.
        lineaActual = System.IO.File.ReadAllLines(Trim(txtpath.Text))
        strPath = txtpath.Text
        Dim file = New System.IO.StreamReader(Trim(txtpath.Text))
        file.Close()
        Dim FacDetails(20) As String
        Dim strEncabezado As String
        Dim strCodEncabez As String
        Dim strRncEncabez As String
        Dim fPeriodo As String
        Dim strCantidad As String
        Dim strMontotot As String
        Dim dbItbisFacturado As Double = 0
        Dim dListaEstados As New System.Collections.SortedList
        Dim strResp As String
        Dim FechaInicio As Date = New Date(2013, 1, 1)
        Dim dbTotalRenta As Double = 0
        strResp = ""
        _Msg.Append("0")
        CantidadErrores = 0
        ' The label gets the raw line count, header included, and this value is also the
        ' denominator of the progress figures below.
        Me.SetText(lineaActual.Length, Me.lblTotalR)
        '*ENCABEZADO******************************************
        strEncabezado = RTrim(lineaActual(0))
        strEncabezadoArchivo = lineaActual(0)
        ' RTrim runs first, so trailing spaces do not count toward the 48 characters. Exiting here
        ' skips all detail validation and the final total checks.
        If strEncabezado.Length <> 48 Then
            Msg("Encabezado:La Longitud del encabezado :(" & strEncabezado.Length & "), Debe Tener 48 caracteres ")
            Exit Function
        End If
        ' Header layout by offset: code 0-2, RNC 3-13, period yyyyMM 14-19, record count 20-31,
        ' invoiced total 32-47. Together these fill exactly 48 characters.
        strCodEncabez = strEncabezado.Substring(0, 3)
        strRncEncabez = strEncabezado.Substring(3, 11)
        fPeriodo = strEncabezado.Substring(14, 6)
        strCantidad = strEncabezado.Substring(20, 12)
        strMontotot = strEncabezado.Substring(32, 16)
        '** COMIENZA VALIDACION DEL ENCABEZADO*********************************
        If strCodEncabez <> "606" Then Msg("Encabezado:Codigo Inf. en el Archivo:(" & strCodEncabez & "), No Corresponde al Selecionado ->606")
        If RncValido(strRncEncabez, True) = False Then Msg("Encabezado:RNC/Cédula:(" & strRncEncabez & "),  NO es válido")
        ' The header RNC is trimmed before the comparison, but RncCedula is not, so the caller
        ' must pass it without padding.
        If Trim(strRncEncabez) <> RncCedula Then Msg("Encabezado:RNC/Cédula:(" & strRncEncabez & "), NO Coincide con el Usuario Conectado")
        If Not ValidaFecha(fPeriodo, "yyyyMM") Then Msg("Encabezado:Periodo:(" & fPeriodo & "), NO es válido")
        If Not NumeroValido(strCantidad, 12) Then Msg("Encabezado:Cantidad Registros:(" & strCantidad & "), NO es un numero válido")
        If Not NumeroValido(strMontotot, 16) Then Msg("Encabezado:Total Monto Facturado:(" & strMontotot & "), NO es un numero válido")
        ' This is an exact comparison of the header total with T3, with no tolerance, unlike the
        ' computed totals checked after the loop.
        If pValidaTotales = True AndAlso CDoble(strMontotot) <> T3 Then Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el especificado en el archivo (" & strMontotot & ")")
        If fPeriodo <> Periodo Then Msg("Encabezado:Periodo Digitado:(" & Periodo & "), NO conincide con el especificado en el archivo (" & fPeriodo & ")")
        ' Periodo is converted numerically, so a value such as 200612 is reported as earlier than
        ' 200701.
        If CDbl(Periodo) < 200701 Then Msg("Encabezado:Periodo Digitado:(" & Periodo & "), Debe ser mayor o igual al 200701")
        For i As Integer = 1 To lineaActual.Length - 1 Step +1
            plinea += 1
            Me.SetText(plinea + 1, Me.lblRegAct)
            ' Example: with 5 lines in the file, the first detail line sets plinea to 1, which
            ' gives 100*2/5 = 40 on the bar.
            Me.SetText(100 * (plinea + 1) / lineaActual.Length, pgBar)
            Me.SetText("Verificando Errores " & CInt(100 * (plinea) / lineaActual.Length) & "%", lblDetalleBarra)
            strEncabezado = RTrim(lineaActual(i))
            ' Lengths are taken after trailing spaces are removed, and every detail line must be
            ' exactly 104 characters, or 116 when it carries the income tax retention. The first
            ' blank line ends the scan. Decrementing plinea keeps that blank line out of the
            ' record count compared at the end.
            If strEncabezado.Length <> 104 AndAlso strEncabezado.Length <> 116 Then
                If Len(strEncabezado) > 0 Then
                    Msg("Detalle:Linea: " & plinea & ":la cantidad de caracteres:(" & Len(strEncabezado) & "), No es la Requerida : 104 " & Len(strEncabezado))
                Else
                    plinea -= 1
                    Exit For
                End If
            Else
                ' Detail layout by offset. FacDetails(10) is reset on every line, so a
                ' 104-character line never reuses the previous line's income retention.
                FacDetails(0) = strEncabezado.Substring(0, 11)  'RNC
                FacDetails(1) = strEncabezado.Substring(11, 1)  'TipoIdentificacion
                FacDetails(2) = strEncabezado.Substring(12, 2) 'TipoBienesServicios
                FacDetails(3) = strEncabezado.Substring(14, 19).Trim()   'NCF
                FacDetails(4) = strEncabezado.Substring(33, 19).Trim()    'DocumentoModificado
                FacDetails(5) = strEncabezado.Substring(52, 8)      'FechaComprobante
                FacDetails(6) = strEncabezado.Substring(60, 8)      'FechaPago
                FacDetails(7) = strEncabezado.Substring(68, 12)     'ITbisFacturado
                FacDetails(8) = strEncabezado.Substring(80, 12)    'ItbisRetenido
                FacDetails(9) = strEncabezado.Substring(92, 12)    'MontoFacturado
                FacDetails(10) = String.Empty
                'nueva implementacion
                If strEncabezado.Length = 116 AndAlso Not String.IsNullOrEmpty(strEncabezado.Substring(104, 12)) Then
                    FacDetails(10) = strEncabezado.Substring(104, 12)    'Retencion Renta
                End If
                'fin de nueva implementcion
                '**********VALIDACIONES****************************************************************************************************
                'RNC
                If RncValido(FacDetails(0), True) = False Then Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & FacDetails(0) & "), NO es válido ")
                If TipoIdentificacionValido(FacDetails(1), "-1-") = False Then Msg("Detalle: Linea : " & plinea & ":Tipo Identificacion : (" & FacDetails(1) & "), No válido")
                'TipoBienesServicio
                If TipoBienesServicios_606(FacDetails(2)) = False Then Msg("Detalle:Linea: " & plinea & ":Tipo Bien:(" & FacDetails(2) & "), NO es válido ")
                ' The first six characters of the receipt date are compared as yyyyMM against
                ' PeriodoNuevoTipo. An NCF starting with "B" needs a month at or after it; any
                ' other NCF needs a month before it. Example: date 20180430 gives 201804, which is
                ' below 201805, so a "B" NCF is reported.
                If Mid(FacDetails(3), 1, 1).ToUpper = "B" Then
                    If Convert.ToInt64(FacDetails(5).Substring(0, 6)) < PeriodoNuevoTipo Then Msg("Detalle:Linea: " & plinea & ":NCF NO válido para este periodo: " & Periodo)
                Else
                    If Convert.ToInt64(FacDetails(5).Substring(0, 6)) >= PeriodoNuevoTipo Then Msg("Detalle:Linea: " & plinea & ":NCF NO válido para este periodo: " & Periodo)
                End If
                ''Valida NCF Repetido +++
                If ValidaNCF(strRncEncabez.Trim, FacDetails(0).Trim, FacDetails(3).Trim, 606, strResp, 1) Then Msg("Detalle:Linea: " & plinea & ":" & strResp)
                'FechaComprobante
                If FechaValida(FacDetails(5)) = False Then Msg("Detalle:Linea:" & plinea & ": Fecha Comprobante:(" & FacDetails(5) & "),NO Valida")
                ' Identification type checks are nested. The digit must be non-blank, then
                ' numeric, then accepted by T_Identif before the RNC and NCF structure checks
                ' below run.
                If Trim(FacDetails(1)) <> "" Then
                    If NumeroValido(FacDetails(1), 1) Then
                        If T_Identif(FacDetails(1), False) Then

                            ' The one-character type is compared numerically. Types 1 and 2 go
                            ' through TipoIdentificacionValido_2 and a second RNC check, and type
                            ' 3 is treated as a passport.
                            If FacDetails(1) < 3 And FacDetails(1) > 0 Then
                                If TipoIdentificacionValido_2(FacDetails(1), FacDetails(0), strCalculoPago) = False Then Msg("Detalle:Linea: " & plinea & ": " & strCalculoPago & ": (" & FacDetails(0) & "), NO es válido para el Tipo de Identificación (" & FacDetails(1) & ")")
                                If RncValido(FacDetails(0), True) = False Then Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & FacDetails(0) & "), NO es válido ")
                            ElseIf FacDetails(1) = 3 Then
                                If Valida_CaracEspe(FacDetails(0), False) = False Then Msg("Detalle:Linea: " & plinea & ":El Pasaporte: (" & FacDetails(0) & "), es invalido")
                            End If
                            ' The NCF structure checks run only when Valida_Caracteres accepts the
                            ' NCF; otherwise the NCF itself is reported.
                            If Valida_Caracteres(FacDetails(3)) Then
                                ' For an NCF starting with "B", the two characters after the "B"
                                ' are the receipt type. They are compared with numbers, so "02"
                                ' equals 2. Type 02 is rejected, and types 03 and 04 lead to
                                ' checks on the modified document.
                                If Mid(FacDetails(3), 1, 1).ToUpper = "B" Then
                                    If FacDetails(3).Substring(1, 2) = 2 Then Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(3) & "), NO es válido ")
                                    If FacDetails(3).Substring(1, 2) = 3 Or FacDetails(3).Substring(1, 2) = 4 Then
                                        ' When the modified document also starts with "B", its
                                        ' type is read at the same positions. For an 11-character
                                        ' value, a modified type of 03, 04 or 13 is rejected.
                                        If Mid(FacDetails(4), 1, 1).ToUpper = "B" Then
                                            If FacDetails(4).Trim <> String.Empty Then
                                                If Valida_Caracteres(FacDetails(4)) Then
                                                    If FacDetails(4).Substring(1, 2) = 2 Then Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(4) & "), NO es válido ")
                                                    If FacDetails(4).Trim.Length = 11 Then
                                                        If Not Valida_Caracteres(FacDetails(4)) Then
                                                            Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(4) & "), NO es válido ")
                                                        Else
                                                            If FacDetails(4).Substring(1, 2) = 3 Or FacDetails(4).Substring(1, 2) = 4 Or FacDetails(4).Substring(1, 2) = 13 Then Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante Modificado: (" & FacDetails(4).Substring(1, 2) & "), NO es válido ")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' When the modified document does not start with "B",
                                            ' its type is read at positions 10-11 (Substring(9,
                                            ' 2)). A 19-character value of type 03, 04 or 13 is
                                            ' rejected.
                                            If FacDetails(4).Trim > "" Then
                                                If Valida_Caracteres(FacDetails(4)) Then
                                                    If FacDetails(4).Substring(9, 2) = 2 Then Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(4) & "), NO es válido ")
                                                    If FacDetails(4).Trim.Length = 19 Then
                                                        If Not Valida_Caracteres(FacDetails(4)) Then
                                                            Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(4) & "), NO es válido ")
                                                        Else
                                                            If FacDetails(4).Substring(9, 2) = 3 Or FacDetails(4).Substring(9, 2) = 4 Or FacDetails(4).Substring(9, 2) = 13 Then Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante Modificado: (" & FacDetails(4).Substring(9, 2) & "), NO es válido ")
                                                        End If
                                                    End If
                                                    ' For a modified document that does not start with
                                                    ' "B", the payment date's yyyyMM must be before
                                                    ' PeriodoNuevoTipo.
                                                    If Val(FacDetails(6).Substring(0, 6)) >= PeriodoNuevoTipo Then Msg("Detalle:Linea: " & plinea & ":NCF NO válido para este periodo: " & Periodo)
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' For an NCF that does not start with "B", the receipt type
                                    ' sits at positions 10-11. The same rules apply: type 02 is
                                    ' rejected, and 03 or 04 require a valid modified document.
                                    If FacDetails(3).Substring(9, 2) = 2 Then Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(3) & "), NO es válido ")
                                    If FacDetails(3).Substring(9, 2) = 3 Or FacDetails(3).Substring(9, 2) = 4 Then
                                        If FacDetails(4).Trim > "" Then
                                            If Valida_Caracteres(FacDetails(4)) Then
                                                If FacDetails(4).Substring(9, 2) = 2 Then Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(4) & "), NO es válido ")
                                                If FacDetails(4).Trim.Length = 19 Then
                                                    If Not Valida_Caracteres(FacDetails(4)) Then
                                                        Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(4) & "), NO es válido ")
                                                    Else
                                                        If FacDetails(4).Substring(9, 2) = 3 Or FacDetails(4).Substring(9, 2) = 4 Or FacDetails(4).Substring(9, 2) = 13 Then Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante Modificado: (" & FacDetails(4).Substring(9, 2) & "), NO es válido ")
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                Msg("Detalle:Linea: " & plinea & ":NCF: (" & FacDetails(3) & "), NO es válido ")
                            End If
                        End If
                    Else
                        Msg("Detalle:Tipo de Identificación:(" & FacDetails(1) & "), NO es un numero válido")
                    End If
                Else
                    Msg("Detalle:Tipo de Identificación:(" & FacDetails(1) & "), NO es válido")
                End If
                ' Goods and services type "11" is exempt from the period checks below. For any
                ' other type, a receipt month that differs from the header period is accepted only
                ' when the payment month matches the period and the line has retained ITBIS or
                ' income retention above zero.
                If FacDetails(2).Trim <> "" Then
                    If FacDetails(2).Trim <> "11" Then
                        If FacDetails(5).Substring(0, 6) <> fPeriodo Then
                            ' Removing every "0" tests whether the payment date has any non-zero
                            ' digit. For example, "00000000" leaves nothing and counts as no
                            ' payment date.
                            If FacDetails(6).Replace("0", "").Trim.Length > 0 Then
                                If FacDetails(6).Substring(0, 6) <> fPeriodo Then
                                    Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Pago:(" & FacDetails(6) & "),Es Diferente Al Periodo (" & fPeriodo & ")")
                                Else
                                    If CDoble(FacDetails(8)) > 0 Or CDoble(FacDetails(10)) > 0 Then
                                    Else
                                        Msg("Detalle:Linea:" & plinea & ": NCF No corresponde al Periodo Declarado y NO tiene ITBIS Retenido o Retenciones de Renta")
                                    End If
                                End If
                            Else
                                Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & FacDetails(5) & "),Es Diferente Al Periodo (" & fPeriodo & ")")
                            End If
                            ''''''''''''''''''''''''VALIDAR FECHA COMPROBANTE
                            If FacDetails(5).Substring(0, 6) > fPeriodo Then Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & FacDetails(5) & "), No puede ser mayor al Periodo (" & fPeriodo & ")")
                        End If
                    End If
                End If
                ' The payment date's format is checked only when it has a non-zero digit, so an
                ' all-zero placeholder passes.
                If FacDetails(6).Replace("0", "").Trim.Length > 0 And FechaValida(FacDetails(6)) = False Then Msg("Detalle:Linea:" & plinea & ": Fecha Pago:(" & FacDetails(6) & "),NO Valida")
                If NumeroValido(FacDetails(7), 12) = False Then
                    Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & FacDetails(7) & "), NO válido")
                Else
                    '########################  INICIO CORRECCION #################################################################################
                    '############### CORRECCION  PARA EL ITBIS FACTURADO POR NOTA DE CREDITO 
                    If FacDetails(5).Substring(0, 6) = fPeriodo Then
                        If Mid(FacDetails(3), 1, 1).ToUpper = "B" Then
                            ' Receipt type 04 subtracts its ITBIS and retained ITBIS. Example: an
                            ' in-period type 04 line with ITBIS 000000018.00 lowers dbTotalITBIS
                            ' by 18.
                            If FacDetails(3).Substring(1, 2) = 4 Then
                                Dim dbValor As Double = Val(FacDetails(7)) * (-1)
                                dbItbisFacturado += dbValor
                                dbTotalITBIS += dbValor
                                dbTotalRetenido += (Val(FacDetails(8)) * (-1))
                                dbRentaRetenida += FacDetails(9)
                            Else
                                dbItbisFacturado += FacDetails(7)
                                dbTotalITBIS += FacDetails(7)
                            End If
                        Else
                            If Val(Mid(FacDetails(3), 10, 2)) = 4 Then
                                Dim dbValor As Double = Val(FacDetails(7)) * (-1)
                                dbItbisFacturado += dbValor
                                dbTotalITBIS += dbValor
                                dbTotalRetenido += (Val(FacDetails(8)) * (-1))
                                dbRentaRetenida += FacDetails(9)
                            Else
                                dbItbisFacturado += FacDetails(7)
                                dbTotalITBIS += FacDetails(7)
                            End If
                        End If
                    End If
                    '######################### FIN CORRECCION #################################################################################
                End If
                ' Retained ITBIS above zero needs a non-zero invoiced ITBIS, and it may not exceed
                ' that ITBIS.
                If CDoble(FacDetails(7)) = 0 And CDoble(FacDetails(8)) > 0 Then Msg("Detalle:Linea:" & plinea & " Para tener ITBIS Retenido debe Especificar ITBIS Facturado ")
                If CDoble(FacDetails(8)) > CDoble(FacDetails(7)) Then Msg("Detalle:Linea:" & plinea & " El ITBIS Retenido no puede ser Mayor que el ITBIS Facturado ")
                If NumeroValido(FacDetails(8), 12) = False Then
                    Msg("Detalle:Linea:" & plinea & "ITBIS Retenido:(" & FacDetails(8) & "), Numero NO válido")
                Else
                    ' Retained ITBIS is added for every type except 04. Type 04 retained ITBIS is
                    ' counted only by the in-period subtraction above, so an out-of-period type 04
                    ' line adds nothing.
                    If Mid(FacDetails(3), 1, 1).ToUpper = "B" Then
                        If FacDetails(3).Substring(1, 2) <> 4 Then
                            dbTotalRetenido += FacDetails(8)
                        End If
                    Else
                        If Val(Mid(FacDetails(3), 10, 2)) <> 4 Then
                            dbTotalRetenido += FacDetails(8)
                        End If
                    End If
                End If
                ' Any retained ITBIS requires a payment date; one made only of zeros counts as absent.
                If CDoble(FacDetails(8)) > 0 And FacDetails(6).Replace("0", "").Trim.Length = 0 Then Msg("Detalle:Linea:" & plinea & " Si tiene ITBIS Retenido debe Especificar la Fecha de Pago")
                If NumeroValido(FacDetails(9), 12) = False Then
                    Msg("Detalle:Linea:" & plinea & " Monto Facturado:(" & FacDetails(9) & "), Numero NO válido")
                Else
                    ' Type 04 lines are left out of the invoiced total entirely, whatever their
                    ' receipt date.
                    If Mid(FacDetails(3), 1, 1).ToUpper = "B" Then
                        If FacDetails(3).Substring(1, 2) <> 4 Then
                            dbTotalFacturado += FacDetails(9)
                        End If
                    Else
                        If Val(Mid(FacDetails(3), 10, 2)) <> 4 Then
                            dbTotalFacturado += FacDetails(9)
                        End If
                    End If
                End If
                If CDoble(FacDetails(7)) > CDoble(FacDetails(9)) Then Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & FacDetails(7) & "), NO Puede ser Mayor que el Monto Facturado (" & FacDetails(9) & ") ")
                ' Receipts dated before FechaInicio (1 Jan 2013) are capped at 16% of the invoiced
                ' amount, and later ones at 18%. A line is reported only when the ITBIS is both
                ' above the cap and more than 0.55 away from it. Example: invoiced 1000 gives an
                ' 18% cap of 180.00, so ITBIS 180.50 passes and 180.60 is reported.
                If FechaValida(FacDetails(5)) AndAlso ConvierteFecha(FacDetails(5), "yyyymmdd").ToShortDateString < FechaInicio Then
                    If CDoble(FacDetails(7)) > Math.Round((CDoble(FacDetails(9)) * 0.16), 2) And Math.Abs(CDoble(FacDetails(7)) - Math.Round((CDoble(FacDetails(9)) * 0.16), 2)) > 0.55 Then
                        Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & FacDetails(7) & "), NO Puede ser Mayor que el 16 % del Monto Facturado (" & FacDetails(9) & ") ")
                    End If
                Else
                    If CDoble(FacDetails(7)) > Math.Round((CDoble(FacDetails(9)) * 0.18), 2) And Math.Abs(CDoble(FacDetails(7)) - Math.Round((CDoble(FacDetails(9)) * 0.18), 2)) > 0.55 Then
                        Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & FacDetails(7) & "), NO Puede ser Mayor que el 18 % del Monto Facturado (" & FacDetails(9) & ") ")
                    End If
                End If
                ' Income retention is checked only on 116-character lines. It may not exceed the
                ' invoiced amount, and it is summed into dbTotalRenta.
                If String.IsNullOrEmpty(FacDetails(10)) = False Then
                    If NumeroValido(FacDetails(10), 12) Then
                        If CDoble(FacDetails(10)) > CDoble(FacDetails(9)) Then Msg("Detalle:Linea:" & plinea & " Retencion Renta:(" & FacDetails(10) & "), NO Puede ser Mayor que el Monto Facturado (" & FacDetails(9) & ") ")
                        dbTotalRenta += FacDetails(10)
                    Else
                        Msg("Detalle:Linea:" & plinea & " Retencion Renta:(" & FacDetails(10) & "), Numero NO válido")
                    End If
                End If
                Try
                    ' SortedList.Add throws on a duplicate key. The key is the trimmed RNC
                    ' followed by the upper-cased NCF, so the same NCF from the same supplier
                    ' appearing twice in the file is caught here.
                    dListaEstados.Add(FacDetails(0).Trim & FacDetails(3).ToUpper, FacDetails(0).Trim & FacDetails(3).ToUpper)
                Catch ex As Exception
                    Msg("Detalle:Linea:" & plinea & " El NCF:(" & FacDetails(3) & ") Para el RNC (" & FacDetails(0) & "), Esta Repetido ")
                End Try
            End If
        Next
        ' plinea counts every non-blank detail line read before the first blank one, including
        ' lines rejected for length. Example: a header count of 000000000003 with three detail
        ' lines and then a blank line gives plinea 3, so nothing is reported.
        If plinea <> Val(strCantidad) Then Msg("Encabezado:Cantidad de Registros en el Archivo:(" & strCantidad & "), NO Coincide con la Cantidad Calculada:(" & plinea & ").")
        If pValidaTotales Then
            '''''''validar totales''''''''''''''
            If Math.Abs(T1 - Math.Round(dbTotalITBIS, 2)) > 5 Then Msg("Encabezado:Total ITBIS Facturado Digitado:(" & T1 & "), NO conicide con el calculado (" & dbTotalITBIS & ")")
            If Math.Abs(T2 - Math.Round(dbTotalRetenido, 2)) > 5 Then Msg("Encabezado:Total ITBIS Retenido Digitado:(" & T2 & "), NO conicide con el calculado (" & dbTotalRetenido & ")")
            If Math.Abs(T3 - Math.Round(dbTotalFacturado, 2)) > 5 Then Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el calculado (" & dbTotalFacturado & ")")
            ''''''''''''''''''''''''''''''''''''
        End If
        ' dbAdelantoITBIS is cleared when it equals the computed ITBIS total; otherwise it keeps
        ' its value.
        dbAdelantoITBIS = IIf(dbAdelantoITBIS = dbTotalITBIS, 0, dbAdelantoITBIS)
    End Function


End Class
