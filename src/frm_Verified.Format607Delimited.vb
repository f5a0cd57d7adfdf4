Imports System.IO

Partial Public Class frm_Verified
    Inherits Form
#Region "variables"

    ''' <summary>
    ''' Checks a 607 sales report: header, then each pipe-separated detail line. Errors go through
    ''' Msg, and verified totals are written into D607 by reference. The file path comes from
    ''' txtpath. RncCedula is the logged-in user's RNC/Cédula, and Periodo is the period typed by
    ''' the user.
    ''' </summary>
    Private Sub Valida_607_DELIMITED(ByVal RncCedula As String, ByVal Periodo As String, ByVal pValidaTotales As Boolean, ByRef D607 As DetailEnvios.Detalle607)
        Dim PatronVerifica As String = "0"
        ' These ten running totals start at zero and grow as detail lines pass their checks. After
        ' each line whose voucher type is not 2 they are copied into D607's _VF fields, replacing
        ' what was there. Those fields therefore hold the totals as of the latest non-type-2 line
        ' that got that far.
        Dim PrMontofacturado As Double
        Dim PrItbisFacturado As Double
        Dim PrValorResumen As Double
        Dim PrItbisRetenidoTerceros As Double
        Dim PrRetRentaTerceros As Double
        Dim PrItbisPercibido As Double
        Dim PrRetRentaPercibido As Double
        Dim PrImpSelectivoConsumo As Double
        Dim PrOtrosImpuestos As Double
        Dim PrMontoPropinaLegal As Double
        'variables procesar
        Dim Msg_Detalle As String = String.Empty
        ' Tipo_Identificacion is handed to TipoIdentificacionValido_2 together with the line's
        ' identification type and RNC. Its value after that call becomes the label at the start of
        ' the message that follows.
        Dim Tipo_Identificacion As String = String.Empty
        Dim PrDetalleError As New System.Text.StringBuilder
        Dim Registro As String = String.Empty
        ' PrDetalleSep is replaced by each line's split, so nothing from an earlier line survives
        ' in it. NFormato607, by contrast, is overwritten one field at a time.
        Dim PrDetalleSep() As String
        '
        plinea = 0
        ' The whole file is read into memory at once, one array element per line, with line
        ' endings removed. A missing file or a bad path makes File.ReadAllLines throw. Nothing
        ' here catches that, so no check runs and D607 is not touched.
        Dim arrFileData() As String = File.ReadAllLines(Trim(txtpath.Text))
        ' strPath keeps the path text as typed, without the Trim used for reading, so any
        ' surrounding spaces are stored with it.
        strPath = txtpath.Text
        '
        Dim PrCodInformante As String = String.Empty
        ' PrRncCedula is the header RNC as left by VALIDA_LENGTH. It becomes D607.RNC, is passed
        ' to ValidaNCF for every line, and is compared with the RNC of type 12 lines.
        Dim PrRncCedula As String = String.Empty
        Dim PrPeriodoArchivo As String = String.Empty
        Dim PrPeriodo As String = String.Empty
        ' PrCantidadReg stays text. Val turns it into a number for the zero check and for the
        ' final comparison with the counted detail lines.
        Dim PrCantidadReg As String = String.Empty
        Dim PrMonto As String = String.Empty
        Dim PrCodigoFormato As String = String.Empty
        Dim PrTipoComprobante As String = String.Empty
        Dim Encabezado_err As String = String.Empty
        '
        Dim Lista_Registros As New ArrayList
        ' Hashtable_Duplicados gets one key per detail line that reaches the end of its checks,
        ' built from the trimmed RNC and the NCF. A second Add with the same key throws, and that
        ' exception is what marks a repeated voucher.
        Dim Hashtable_Duplicados As New Hashtable
        ' Cutover date for the ITBIS ceiling check: NCF dates before it use 16% of the amount, and
        ' dates on or after it use 18% of amount plus Impuesto Selectivo.
        Dim cFechaUltimoCambioImpuesto As Date = #1/1/2013#
        Dim Existen_errores As Boolean = False
        '
        PrPeriodo = ""
        '
        _Msg.Append("0")
        ' CantidadErrores, like plinea above, is form-level state. It is set to zero at the start
        ' of every run, so counts from an earlier file on the same form do not carry over.
        CantidadErrores = 0
        '
        SetText(CStr(arrFileData.Length), lblTotalR)
        ' The first line is always taken as the header; an empty file gives an empty header.
        Registro = RTrim(arrFileData.FirstOrDefault())
        ' strEncabezadoArchivo receives the first line exactly as read, without the RTrim applied
        ' to Registro. It is Nothing when the file has no lines at all.
        strEncabezadoArchivo = arrFileData.FirstOrDefault()
        ' NCFModificado is declared once for the whole method, but it is set back to 0 on each
        ' detail line before the modified-voucher type is worked out.
        Dim NCFModificado As Integer
        ' Splitting on the one-character string "|" splits on that character. An empty header
        ' gives a single empty element, so an empty file fails the four-field check with a length
        ' of 1. Example: A|B|C|D gives 4 elements and passes.
        Dim arrEncabezado() As String = Registro.Split("|")
        ' The header must have exactly four pipe-separated fields. Otherwise every other check,
        ' the whole detail loop and all totals are skipped, and D607 is left untouched.
        If arrEncabezado.Length <> 4 Then
            ' On this path lblTotalR has already been set, plinea stays 0, and no detail message
            ' can appear, because the loop lives entirely inside the Else branch.
            Msg("Encabezado:La Longitud del encabezado :(" + CStr(arrEncabezado.Length) + "), Debe Tener 4 campos ")
        Else
            ' VALIDA_LENGTH is called for the four header fields with the limits 3, 11, 6 and 12.
            ' Its third argument is the only place where PrCodInformante, PrRncCedula,
            ' PrPeriodoArchivo and PrCantidadReg get their values. Every later header check and
            ' the whole detail loop read those variables, not arrEncabezado, so they see whatever
            ' VALIDA_LENGTH stored, even when it returned False.
            If Not VALIDA_LENGTH(arrEncabezado(0), 3, PrCodInformante) Then
                Msg("Encabezado:Codigo Inf. en el Archivo:(" + PrCodInformante + "), Incorrecto")
            End If
            If Not VALIDA_LENGTH(arrEncabezado(1), 11, PrRncCedula) Then
                ' The empty test uses the raw header field, not PrRncCedula, to choose between the
                ' "empty" and "not valid" wording. Only one of those two messages comes from here,
                ' but RncValido and the user comparison below can add more for the same field.
                If String.IsNullOrEmpty(arrEncabezado(1)) Then
                    Msg("Encabezado:RNC/Cédula: NO puede estar vacío")
                Else
                    Msg("Encabezado:RNC/Cédula:(" + PrRncCedula + "),  NO es válido")
                End If
            End If
            If Not VALIDA_LENGTH(arrEncabezado(2), 6, PrPeriodoArchivo) Then
                Msg("Encabezado:Periodo:(" + PrPeriodoArchivo + "), NO es válido")
            End If
            If Not VALIDA_LENGTH(arrEncabezado(3), 12, PrCantidadReg) Then
                Msg("Encabezado:Cantidad Registros:(" + PrCantidadReg + "), NO es válido")
            End If
            ' PrPeriodo stays empty unless the typed period has exactly six characters. That
            ' choice decides between year/month and year-only date checks for each line.
            If Len(Trim(Periodo)) = 6 Then  'DETERMINAR SI TIENE ANO/MES MES 201105
                PrPeriodo = Periodo
                Periodo = Periodo.Substring(0, 6)
            End If

            ' D607.RNC is set from the header before any header check runs, so it is filled even
            ' when those checks fail.
            D607.RNC = Trim(PrRncCedula)
            'validar codigo informante
            If PrCodInformante <> "607" Then
                ' The informant code must equal the string 607 exactly. A value such as 0607 does
                ' not match, even if it passed the length check above.
                Msg("Encabezado:Codigo Inf. en el Archivo:(" + PrCodInformante + "), No Corresponde al Selecionado ->607")
            End If
            'valida el rnc o cedula 
            If Not RncValido(PrRncCedula, True) Then
                ' This can add a second "not valid" message for an RNC that VALIDA_LENGTH has
                ' already rejected, so one bad header RNC may produce several lines of output.
                Msg("Encabezado:RNC/Cédula:(" + PrRncCedula + "),  NO es válido")
            End If
            'validar rnc cedula
            If Trim(PrRncCedula) <> RncCedula Then
                ' Only the header side is trimmed. RncCedula is compared as passed in, so an
                ' otherwise equal value with surrounding spaces from the caller is reported as a
                ' mismatch.
                Msg("Encabezado:RNC/Cédula:(" + PrRncCedula + "), NO Coincide con el Usuario Conectado")
            End If

            'ano / mes 'valida el periodo del archivo
            If Convert.ToInt64(Periodo.Substring(0, 4)) >= 2015 Then
                ' The first four characters of the typed period choose the expected header format:
                ' a year of 2015 or later requires yyyyMM, and an earlier year requires yyyy.
                ' Example: Periodo 201506 gives 2015 and the yyyyMM check. A typed period shorter
                ' than four characters makes Substring throw, and non-digits make Convert.ToInt64
                ' throw. Neither exception is caught here.
                If Not ValidaFecha(PrPeriodoArchivo, "yyyyMM") Then
                    Msg("Encabezado:Periodo:(" + PrPeriodoArchivo + "), NO es válido")
                End If
            Else
                If Not ValidaFecha(PrPeriodoArchivo, "yyyy") Then
                    Msg("Encabezado:Periodo:(" + PrPeriodoArchivo + "), NO es válido")
                End If
            End If
            'Valida la cantidad de Registos
            If Not NumeroValido(PrCantidadReg, 12, False, False) Then
                Msg("Encabezado:Cantidad Registros:(" + PrCantidadReg + "), NO es un numero válido")
            End If
            'NO VAMOS A VALIDA MONTOS EN EL ENCABEZADO 
            'Periodo Digitado = Periodo Archivo
            If PrPeriodoArchivo <> Periodo Then
                ' This is a plain string comparison, so the typed period and the header period
                ' must match character for character. Example: file period 201806 with typed
                ' 201806 passes, while typed 2018 against file 201806 is reported.
                Msg("Encabezado:Periodo Digitado:(" + Periodo + "), NO coincide con el especificado en el archivo (" + PrPeriodoArchivo + ")")
            End If
            ' Mid returns the first four characters as a string, and Visual Basic converts it to a
            ' number to compare it with 2007. Example: 2006 is reported and 2007 is accepted.
            ' Non-numeric text here makes that conversion throw.
            If Mid(Periodo, 1, 4) < 2007 Then
                Msg("Encabezado:Periodo Digitado:(" + Periodo + "), Debe ser mayor o igual al 2007")
            End If
            'valida que el archivo no este en cero
            If Val(PrCantidadReg) = 0 Then
                ' Val reads leading digits and returns 0 for empty or non-numeric text. An empty,
                ' non-numeric or all-zero record count therefore gets this message. Example: both
                ' 000000000000 and abc give 0.
                Msg("Detalle:" & (plinea - 1) & ":El archivo NO debe estar en Cero (0).")
            End If
            ' DetalleVacio remembers that a blank detail line was seen, until the next line with
            ' enough fields reports it and clears the flag. Blank lines at the end of the file are
            ' never reported through it, because no full line follows them.
            Dim DetalleVacio As Boolean = False
            ' Threshold for type 2 lines: 50,000.00 for periods before 201807 and 250,000.00 from
            ' 201807 on. Example: Periodo "201806" keeps 50,000.00, and "201807" switches to
            ' 250,000.00.
            Dim PrMontoDeclarado As Double = 50000.0
            Dim PrMontoDeclarado2 As Double = 250000.0
            Dim PrNuevoPeriodo As Double = 201807
            ' Periodo is a string and is converted to a number for this comparison, so it must
            ' hold digits only.
            If Periodo >= PrNuevoPeriodo Then
                PrMontoDeclarado = PrMontoDeclarado2
            End If
            ' One instance is reused for every line. All 23 fields are reassigned per line, and
            ' TIPO_COMPROBANTE is recomputed before any use.
            Dim NFormato607 As New DetailEnvios.SFormato607
            'me posiciono en la primera filacon detalle
            Hashtable_Duplicados.Add("Control", "Control")
            ' Index 0 is the header, so details start at 1. plinea counts every line after the
            ' header, blank ones included, and is compared with the header's record count after
            ' the loop. A trailing empty line therefore makes the counts differ by one.
            For i As Integer = 1 To arrFileData.Length - 1
                ' Because plinea is raised before any check, every message for the current line,
                ' the progress labels and the final record count all share this one number.
                plinea = plinea + 1 'pa sacar el numerodelinea y los registros del detalle
                ' RTrim removes trailing spaces before the split, so spaces after the last field
                ' never reach TIPO_VENTA_OTRAS_FORMAS_VENTA. Leading spaces, and spaces inside
                ' fields, stay.
                Registro = RTrim(arrFileData(i))
                SetText(CStr(plinea + 1), lblRegAct)
                ' Progress uses plinea + 1 against the total line count. Example: a 5-line file
                ' after its first detail line shows 40.
                SetText(CStr((100 * (plinea + 1)) / arrFileData.Length), pgBar)
                ' The percentage label uses plinea without the +1 that the bar uses, and CInt
                ' rounds to the nearest whole number, ties going to even. Example: in a 3-line
                ' file, after the first detail line the label shows 33% while the bar value is
                ' about 66.67.
                SetText("Verificando Errores " & CInt(100 * plinea / arrFileData.Length) & "%", lblDetalleBarra)
                PrDetalleSep = Registro.Split("|")
                ' CANT_CAMPOS_607 is a minimum. A line with exactly 23 values has 22 pipes, and
                ' extra pipes only add fields that are ignored.
                Dim CANT_CAMPOS_607 As Integer = 23
                ' Lines with fewer than 23 fields are reported, except empty ones. Fields beyond
                ' the 23rd are ignored.
                If PrDetalleSep.Length < CANT_CAMPOS_607 Then
                    ' A line made only of spaces becomes empty after RTrim, so it counts as blank
                    ' rather than as a short line.
                    If Len(Registro) > 0 Then
                        Msg("Detalle:Linea: " & plinea & ":la cantidad de campos enviados:(" + CStr(PrDetalleSep.Length) + "), No es la Requerida : " & CStr(CANT_CAMPOS_607))
                    Else
                        ' After a blank line, the next complete line reports "El archivo no
                        ' contiene información." once.
                        DetalleVacio = True
                    End If
                Else
                    'segunda columna la cantidad de registros
                    NFormato607.RNC = PrDetalleSep(0)
                    ' Fields are read by position: 0 RNC, 1 identification type, 2 NCF, 3 modified
                    ' NCF, 4 income type, 5 NCF date, 6 retention date, 7 to 15 amounts and taxes,
                    ' and 16 to 22 the seven sales-type amounts. Only NCF and NCF_MODIFICADO are
                    ' trimmed here. Later checks trim some other fields where they need to.
                    NFormato607.TIPO_IDENTFICACION = PrDetalleSep(1)
                    NFormato607.NCF = PrDetalleSep(2).Trim
                    NFormato607.NCF_MODIFICADO = PrDetalleSep(3).Trim
                    NFormato607.TIPO_INGRESO = PrDetalleSep(4)
                    NFormato607.FECHA_NCF = PrDetalleSep(5)
                    NFormato607.FECHA_RETENCION = PrDetalleSep(6)
                    ' MONTO_FACTURADO holds the field as text, and .Length is read from it further
                    ' down. Sums such as PrMontofacturado += MONTO_FACTURADO therefore depend on
                    ' Visual Basic's implicit string-to-Double conversion, which follows the
                    ' current culture's decimal separator.
                    NFormato607.MONTO_FACTURADO = PrDetalleSep(7)
                    NFormato607.ITBIS_FACTURADO = PrDetalleSep(8)
                    NFormato607.ITBIS_RETENIDO_TERCEROS = PrDetalleSep(9)
                    NFormato607.ITBIS_PERCIBIDO = PrDetalleSep(10)
                    NFormato607.RETENCION_RENTA_TERCEROS = PrDetalleSep(11)
                    NFormato607.ISR_PERCIBIDO = PrDetalleSep(12)
                    NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO = PrDetalleSep(13)
                    NFormato607.OTROS_IMPUESTOS_TASAS = PrDetalleSep(14)
                    NFormato607.MONTO_PROPINA_LEGAL = PrDetalleSep(15)
                    NFormato607.TIPO_VENTA_EFECTIVO = PrDetalleSep(16)
                    NFormato607.TIPO_VENTA_CHEQUE = PrDetalleSep(17)
                    NFormato607.TIPO_VENTA_CREDITO = PrDetalleSep(18)
                    NFormato607.TIPO_VENTA_TARJETA_DEBITO_CREDITO = PrDetalleSep(19)
                    NFormato607.TIPO_VENTA_BONOS = PrDetalleSep(20)
                    NFormato607.TIPO_VENTA_PERMUTAS = PrDetalleSep(21)
                    NFormato607.TIPO_VENTA_OTRAS_FORMAS_VENTA = PrDetalleSep(22)
                    '
                    If DetalleVacio Then
                        Msg("Detalle:" & (plinea - 1) & ":El archivo no contiene información.")
                        DetalleVacio = False
                    End If
                    'grupo1 campos con validaciones numericas.
                    'ncf
                    If String.IsNullOrEmpty(NFormato607.NCF) Then
                        ' NCF was trimmed when it was copied from the line, so a field made only
                        ' of spaces counts as empty here.
                        Msg("Detalle:Linea: " & plinea & ":Debe ingresar un NCF válido")
                        Existen_errores = True
                    End If
                    'fecha retencion y fecha ncf
                    If String.IsNullOrEmpty(NFormato607.FECHA_NCF) Then
                        Msg("Detalle:Linea: " & plinea & ":FECHA NCF NO puede estar en blanco")
                        Existen_errores = True
                    End If
                    ' This date check runs even after the empty-date message above.
                    ' Existen_errores is set either way, so both NCF and date messages for this
                    ' line are given before the exit below.
                    If Not ValidaFecha(NFormato607.FECHA_NCF, "yyyyMMdd") Then
                        Existen_errores = True
                        Msg("Detalle:Linea:" & plinea & ": Fecha Comprobante:(" & NFormato607.FECHA_NCF & "),NO Valida")
                    End If
                    ' Existen_errores is never reset inside the loop. The first line with an empty
                    ' NCF or a bad FECHA_NCF ends the whole method. No later line is checked, the
                    ' record-count comparison and the totals adjustment below never run, and D607
                    ' keeps only the totals copied from earlier lines.
                    If Existen_errores = True Then
                        Exit Sub
                    Else
                        'validar la fecha del Comprobante
                        If NFormato607.NCF.Substring(0, 1).ToUpper = "B" Then
                            ' NCF is not empty here, because an empty NCF exits above, so
                            ' Substring(0, 1) has a character to read. The first six characters of
                            ' FECHA_NCF, taken as a number, are compared with PeriodoNuevoTipo. A
                            ' B-series NCF must be dated in or after that year/month, and any
                            ' other NCF before it. Both cases give the same message, and that
                            ' message names the typed period, not the date.
                            If Convert.ToInt64(NFormato607.FECHA_NCF.Substring(0, 6)) < PeriodoNuevoTipo Then
                                Msg("Detalle:Linea: " & plinea & ":NCF NO válido para este periodo: " & Periodo)
                            End If
                        Else
                            If Convert.ToInt64(NFormato607.FECHA_NCF.Substring(0, 6)) >= PeriodoNuevoTipo Then
                                Msg("Detalle:Linea: " & plinea & ":NCF NO válido para este periodo: " & Periodo)
                            End If
                        End If
                        '

                        If ValidaNCF(PrRncCedula, NFormato607.RNC.Trim(), NFormato607.NCF.Trim, 607, Msg_Detalle, 1) Then
                            ' ValidaNCF receives the header RNC, the line's trimmed RNC and NCF,
                            ' and the format number 607. A True result is treated as a finding,
                            ' and its text comes back through Msg_Detalle, a variable shared by
                            ' all lines.
                            Msg("Detalle:Linea: " & plinea & ":" + Msg_Detalle)
                        End If

                        'obtengo el tipo de comprobante
                        If NFormato607.NCF.Substring(0, 1).ToUpper = "B" Then
                            ' B-series NCF: the type is the two characters after the "B", for
                            ' example "B01..." gives 1. Any other NCF takes characters 9-10. An NCF
                            ' too short or not numeric there, already reported by ValidaNCF, gives
                            ' type 0.
                            NFormato607.TIPO_COMPROBANTE = Val(Mid(NFormato607.NCF, 2, 2))
                        Else
                            ' Mid is 1-based, so Mid(NCF, 10, 2) reads the same two characters as
                            ' Substring(9, 2), which the modified-NCF checks below use for non-B
                            ' values. Val stops at the first non-digit and returns 0 when there
                            ' are no leading digits.
                            NFormato607.TIPO_COMPROBANTE = Val(Mid(NFormato607.NCF, 10, 2))
                        End If
                        ' Resetting here keeps a modified-voucher type found on an earlier line
                        ' from carrying into this one. The rule that follows depends on
                        ' NCFModificado being 2 only for the current line.
                        NCFModificado = 0
                        ' NCFModificado holds the type of the modified voucher. It is 0 unless the
                        ' line is type 3 or 4 and has a modified NCF.
                        If NFormato607.TIPO_COMPROBANTE = 3 Or NFormato607.TIPO_COMPROBANTE = 4 Then
                            If NFormato607.NCF_MODIFICADO <> String.Empty Then
                                If NFormato607.NCF_MODIFICADO.Substring(0, 1).ToUpper = "B" Then
                                    ' The modified NCF's type is found the same way as the main
                                    ' NCF's: the two characters after a B, otherwise the two
                                    ' characters at positions 10 and 11 counted from 1. Example: a
                                    ' modified NCF starting with B02 gives 2.
                                    NCFModificado = Val(Mid(NFormato607.NCF_MODIFICADO, 2, 2))
                                Else
                                    NCFModificado = Val(Mid(NFormato607.NCF_MODIFICADO, 10, 2))
                                End If
                            End If
                        End If
                        'valida consumidor final 250,000.00
                        If NCFModificado = 2 And CDoble(NFormato607.MONTO_FACTURADO) < PrMontoDeclarado And NFormato607.TIPO_IDENTFICACION = String.Empty Then
                            NFormato607.TIPO_IDENTFICACION = 0
                        Else
                            'validar el tipo de identificacion
                            If Not T_Identif(CDoble(NFormato607.TIPO_IDENTFICACION), False) Then
                                Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido ")
                            End If
                        End If
                        ' The identification and voucher-type rules below run only when
                        ' TIPO_IDENTFICACION is a one-digit number. Otherwise a single "not a
                        ' valid number" message is given.
                        If NumeroValido(NFormato607.TIPO_IDENTFICACION, 1, False, False) Then
                            'obtengo el tipo de comprobante
                            If NFormato607.NCF.Substring(0, 1).ToUpper = "B" Then
                                NFormato607.TIPO_COMPROBANTE = Val(Mid(NFormato607.NCF, 2, 2))
                            Else
                                NFormato607.TIPO_COMPROBANTE = Val(Mid(NFormato607.NCF, 10, 2))
                            End If
                            ' Type 2 lines below the threshold are reported, because only lines at
                            ' or above it are expected. Lines at or above it need the consumer's
                            ' RNC and are added to D607's _MAYOR totals.
                            If NFormato607.TIPO_COMPROBANTE = 2 Then
                                ' Example: in period 201806 a type 2 line of 49,999.99 is reported
                                ' against 50,000.00, while one of 50,000.00 goes to the _MAYOR
                                ' sums. In 201807 the same 50,000.00 line is reported, because the
                                ' threshold has become 250,000.00.
                                If CDoble(NFormato607.MONTO_FACTURADO) < PrMontoDeclarado Then
                                    If Periodo >= PrNuevoPeriodo Then
                                        Msg("Detalle:Linea: " & plinea & ":Éste formato sólo requiere del detalle de los NCF's de Facturas de Consumo con montos iguales o mayores de RD$250,000.00")
                                    Else
                                        Msg("Detalle:Linea: " & plinea & ":Éste formato sólo requiere del detalle de los NCF's de Facturas de Consumo con montos iguales o mayores de RD$50,000.00")
                                    End If
                                Else
                                    ' The RNC is trimmed for this test, so a field made only of
                                    ' spaces counts as missing.
                                    If String.IsNullOrEmpty(NFormato607.RNC.Trim()) Then
                                        ' ToString("C") formats with the current culture's
                                        ' currency symbol and grouping, so the text that follows
                                        ' RD depends on the machine's regional settings.
                                        Msg("Detalle:Linea: " & plinea & ":Para el tipo de NCF 02, con montos mayores de RD" + PrMontoDeclarado.ToString("C") + ", deberá digitar Cédula del consumidor final, en la casilla correspondiente")
                                    End If
                                    '
                                    D607.MONTO_FACTURADO_MAYOR += CDoble(NFormato607.MONTO_FACTURADO)
                                    ' These _MAYOR fields are added to D607 directly, and this
                                    ' method never sets them to zero, so they build on whatever
                                    ' D607 holds when it is passed in. The amounts are added even
                                    ' when the missing-RNC message above was given.
                                    D607.ITBIS_FACTURADO_MAYOR += CDoble(NFormato607.ITBIS_FACTURADO)
                                    D607.IMP_SELECTIVO_CONSUMO_MAYOR += CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO)
                                    D607.OTROS_IMPUESTOS_TASAS_MAYOR += CDoble(NFormato607.OTROS_IMPUESTOS_TASAS)
                                    D607.MONTO_PROPINA_LEGAL_MAYOR += CDoble(NFormato607.MONTO_PROPINA_LEGAL)
                                End If

                            End If
                            'tipo de ingreso
                            If Trim(NFormato607.TIPO_INGRESO) = String.Empty Then
                                Msg("Detalle:Linea: " & plinea & ":Debe remitir el detalle correspondiente al ""Tipo de Ingreso"" según establece la Norma General sobre remisión de información")
                            Else

                                ' The income type was trimmed only for the empty test. The raw
                                ' value goes through Val, so text with no leading digits reaches
                                ' TipoIngresos as 0.
                                If Not TipoIngresos(Val(NFormato607.TIPO_INGRESO)) Then
                                    Msg("Detalle:Linea: " & plinea & ": Tipo de Ingreso (" & NFormato607.TIPO_INGRESO & ") NO válido")
                                End If
                            End If
                            'valida los tipos de comprobante modificado
                            If NFormato607.NCF.Substring(0, 1).ToUpper = "B" Then
                                If NFormato607.TIPO_COMPROBANTE = 3 Or NFormato607.TIPO_COMPROBANTE = 4 Then
                                    'ncf modificado
                                    If NFormato607.NCF_MODIFICADO = String.Empty Then
                                        ' NCF_MODIFICADO was trimmed when it was read, so a field
                                        ' made only of spaces also gets this message.
                                        Msg("Detalle:Linea: " & plinea & ":NCF: (" & NFormato607.NCF & "), Debe tener un NCF Modificado")
                                    Else
                                        ' When Valida_Caracteres rejects the modified NCF, only
                                        ' the identification type and RNC are checked.
                                        If Valida_Caracteres(NFormato607.NCF_MODIFICADO) Then
                                            If NFormato607.NCF_MODIFICADO.Substring(0, 1).ToUpper = "B" Then
                                                ' When the modified voucher is type 2, an RNC is
                                                ' checked only for identification types 1 and 2.
                                                ' Modified types 1, 14 and 15 require identification
                                                ' type 1 or 2.
                                                If CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 1 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 2 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 12 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 14 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 15 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 16 Then
                                                    ' Lengths are checked on the trimmed value: 11
                                                    ' characters for a B-series modified NCF here, and
                                                    ' 19 for other modified NCFs. A length message does
                                                    ' not stop the type and RNC checks that follow.
                                                    If NFormato607.NCF_MODIFICADO.Trim.Length <> 11 Then
                                                        Msg("Detalle:Linea: " & plinea & ":NCF: (" & NFormato607.NCF_MODIFICADO & "), NO es válido ")
                                                    End If
                                                    If CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 2 Then
                                                        ' This conversion of the identification type is
                                                        ' reached only after NumeroValido accepted it as a
                                                        ' one-digit number above.
                                                        If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                            If Not RncValido(NFormato607.RNC, True) Then
                                                                Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                            End If
                                                        End If
                                                    End If
                                                    ' Modified types 1, 14 and 15 need identification
                                                    ' type 1 or 2 and a valid RNC. For modified type 2
                                                    ' the RNC is checked only when one of those
                                                    ' identification types is given; otherwise nothing
                                                    ' is reported for it.
                                                    If CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 1 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 14 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(1, 2)) = 15 Then
                                                        If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                            'validar el campo cedula
                                                            If Not RncValido(NFormato607.RNC, True) Then
                                                                Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                            End If
                                                        Else
                                                            Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido para el tipo de NCF: (" & NFormato607.NCF_MODIFICADO.Substring(1, 2) & ") ")
                                                        End If

                                                    End If

                                                Else
                                                    ' Reached when the modified NCF's type is outside 1,
                                                    ' 2, 12, 14, 15 and 16. The message shows the line's
                                                    ' own voucher type, not the modified one.
                                                    Msg("Detalle:Linea: " & plinea & ":NCF Modificado: (" & NFormato607.NCF_MODIFICADO & "), NO es válido para el Tipo de Comprobante (" & NFormato607.TIPO_COMPROBANTE & ")")
                                                End If
                                                ' ValidaTIPONCF runs even after the allowed-type
                                                ' list has rejected the modified NCF, so one line
                                                ' can get both messages.
                                                If Not ValidaTIPONCF(NFormato607.NCF_MODIFICADO.Substring(1, 2)) Then
                                                    Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante Modificado: (" & NFormato607.NCF_MODIFICADO & "), NO es válido ")
                                                End If
                                            Else
                                                ' A non-B modified NCF inside the B path must be 19
                                                ' characters long and of type 1, 2, 12, 14 or 15.
                                                ' Type 16 is not in this list.
                                                If CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 1 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 2 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 12 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 14 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 15 Then
                                                    If NFormato607.NCF_MODIFICADO.Trim.Length <> 19 Then
                                                        Msg("Detalle:Linea: " & plinea & ":NCF: (" & NFormato607.NCF_MODIFICADO & "), NO es válido ")
                                                    End If
                                                    If CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 2 Then
                                                        If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                            If Not RncValido(NFormato607.RNC, True) Then
                                                                Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                            End If
                                                        End If
                                                    End If
                                                    If CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 1 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 14 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 15 Then
                                                        If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                            'validar el campo cedula
                                                            If Not RncValido(NFormato607.RNC, True) Then
                                                                Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                            End If
                                                        Else
                                                            Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido para el tipo de NCF: (" & NFormato607.NCF_MODIFICADO.Substring(9, 2) & ") ")
                                                        End If

                                                    End If

                                                Else
                                                    Msg("Detalle:Linea: " & plinea & ":NCF Modificado: (" & NFormato607.NCF_MODIFICADO & "), NO es válido para el Tipo de Comprobante (" & NFormato607.TIPO_COMPROBANTE & ")")
                                                End If
                                                If Not ValidaTIPONCF(NFormato607.NCF_MODIFICADO.Substring(9, 2)) Then
                                                    Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante Modificado: (" & NFormato607.NCF_MODIFICADO & "), NO es válido ")
                                                End If
                                            End If
                                        Else
                                            'validar el campo cedula
                                            If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                If Not RncValido(NFormato607.RNC, True) Then
                                                    Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                End If
                                            Else
                                                ' An identification type other than 1 or 2 is
                                                ' reported here without naming the modified NCF that
                                                ' caused this branch.
                                                Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido ")
                                            End If
                                        End If

                                    End If
                                Else
                                    ' For types other than 3 and 4, identification types 1 and 2
                                    ' require an RNC that matches the type and passes RncValido.
                                    If CDbl(NFormato607.TIPO_IDENTFICACION) < 3 And CDbl(NFormato607.TIPO_IDENTFICACION) > 0 Then
                                        ' TipoIdentificacionValido_2 and RncValido both run, and
                                        ' each can report the same RNC, so one bad value may give
                                        ' two messages.
                                        If Not TipoIdentificacionValido_2(NFormato607.TIPO_IDENTFICACION, NFormato607.RNC, Tipo_Identificacion) Then
                                            Msg("Detalle:Linea: " & plinea & ": " & Tipo_Identificacion & ": (" & NFormato607.RNC & "), NO es válido para el Tipo de Identificación (" & NFormato607.TIPO_IDENTFICACION & ")")
                                        End If
                                        If Not RncValido(NFormato607.RNC, True) Then
                                            Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                        End If
                                        ' Type 12 lines must carry the reporting RNC itself.
                                        If NFormato607.TIPO_COMPROBANTE = 12 Then 'se cuentan los rnc si son iguales al de archivo
                                            ' Both sides are trimmed here, so spaces around the
                                            ' line's RNC do not cause a mismatch with the header
                                            ' RNC.
                                            If Trim(NFormato607.RNC) <> Trim(PrRncCedula) Then
                                                Msg("Detalle:Linea: " & plinea & ":Rnc/Cédula (" & NFormato607.RNC & "), NO es válido. Debe ser el Rnc/Cédula de quien reporta para este tipo de comprobante ")
                                            End If
                                        End If
                                    Else
                                        ' In the B path, identification type 3 is accepted only
                                        ' with types 2 and 16. Identification types 0 and above 3
                                        ' get no message here.
                                        If CDbl(NFormato607.TIPO_IDENTFICACION) = 3 Then
                                            ' Example: identification type 3 with voucher type 2
                                            ' or 16 passes, while with voucher type 1 it is
                                            ' reported.
                                            If NFormato607.TIPO_COMPROBANTE <> 2 Then
                                                If NFormato607.TIPO_COMPROBANTE <> 16 Then
                                                    Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido ")
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Non-B path. Modified NCFs must be 19 characters long and of type
                                ' 1, 2, 12, 14 or 15.
                                NFormato607.TIPO_COMPROBANTE = Val(Mid(NFormato607.NCF, 10, 2))
                                If NFormato607.TIPO_COMPROBANTE = 3 Or NFormato607.TIPO_COMPROBANTE = 4 Then
                                    If String.IsNullOrEmpty(NFormato607.NCF_MODIFICADO) Then
                                        Msg("Detalle:Linea: " & plinea & ":NCF: (" & NFormato607.NCF & "), Debe tener un NCF Modificado")
                                    Else
                                        If Valida_Caracteres(NFormato607.NCF_MODIFICADO) Then
                                            ' This allowed list and the length of 19 are the same
                                            ' as for a non-B modified NCF under a B-series NCF.
                                            ' The two copies must be changed together, or B and
                                            ' non-B lines would be judged differently.
                                            If CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 1 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 2 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 12 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 14 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 15 Then
                                                If NFormato607.NCF_MODIFICADO.Trim.Length <> 19 Then
                                                    Msg("Detalle:Linea: " & plinea & ":NCF: (" & NFormato607.NCF_MODIFICADO & "), NO es válido ")
                                                End If
                                                If CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 2 Then
                                                    If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                        If Not RncValido(NFormato607.RNC, True) Then
                                                            Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                        End If
                                                    End If
                                                End If
                                                If CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 1 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 14 Or CDbl(NFormato607.NCF_MODIFICADO.Substring(9, 2)) = 15 Then
                                                    If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                        'validar el campo cedula
                                                        If Not RncValido(NFormato607.RNC, True) Then
                                                            Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                        End If
                                                    Else
                                                        Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido para el tipo de NCF: (" & NFormato607.NCF_MODIFICADO.Substring(9, 2) & ") ")
                                                    End If

                                                End If

                                            Else
                                                Msg("Detalle:Linea: " & plinea & ":NCF Modificado: (" & NFormato607.NCF_MODIFICADO & "), NO es válido para el Tipo de Comprobante (" & NFormato607.TIPO_COMPROBANTE & ")")
                                            End If
                                            If Not ValidaTIPONCF(NFormato607.NCF_MODIFICADO.Substring(9, 2)) Then
                                                Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante Modificado: (" & NFormato607.NCF_MODIFICADO & "), NO es válido ")
                                            End If
                                        Else
                                            'validar el campo cedula
                                            If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 1 Or CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) = 2 Then
                                                If Not RncValido(NFormato607.RNC, True) Then
                                                    Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                                End If
                                            Else
                                                Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido ")
                                            End If
                                        End If

                                    End If
                                Else
                                    ' Identification types 1 and 2 get the same three checks as in
                                    ' the B path: the type must match the RNC, RncValido must
                                    ' accept the RNC, and type 12 must carry the reporting RNC.
                                    If CDbl(NFormato607.TIPO_IDENTFICACION) < 3 And CDbl(NFormato607.TIPO_IDENTFICACION) > 0 Then
                                        If Not TipoIdentificacionValido_2(NFormato607.TIPO_IDENTFICACION, NFormato607.RNC, Tipo_Identificacion) Then
                                            Msg("Detalle:Linea: " & plinea & ": " & Tipo_Identificacion & ": (" & NFormato607.RNC & "), NO es válido para el Tipo de Identificación (" & NFormato607.TIPO_IDENTFICACION & ")")
                                        End If
                                        If Not RncValido(NFormato607.RNC, True) Then
                                            Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & NFormato607.RNC & "), NO es válido ")
                                        End If
                                        If NFormato607.TIPO_COMPROBANTE = 12 Then 'se cuentan los rnc si son iguales al de archivo
                                            If Trim(NFormato607.RNC) <> Trim(PrRncCedula) Then
                                                Msg("Detalle:Linea: " & plinea & ":Rnc/Cédula (" & NFormato607.RNC & "), NO es válido. Debe ser el Rnc/Cédula de quien reporta para este tipo de comprobante ")
                                            End If
                                        End If
                                    Else
                                        ' In the non-B path, type 2 accepts any identification
                                        ' type. Type 14 requires type 3, and every other type is
                                        ' reported.
                                        If NFormato607.TIPO_COMPROBANTE <> 2 Then
                                            ' Example: a type 14 line with identification type 3
                                            ' passes, and with type 0 it is reported. A type 1
                                            ' line with identification type 3 gets the generic
                                            ' message.
                                            If NFormato607.TIPO_COMPROBANTE = 14 Then
                                                If CDbl(Trim(NFormato607.TIPO_IDENTFICACION)) <> 3 Then
                                                    Msg("Detalle:Linea: " & plinea & ": Tipo de Identificación (" & NFormato607.TIPO_IDENTFICACION & "), no es válido para el Tipo de Comprobante (14)")
                                                End If
                                            Else
                                                Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & NFormato607.TIPO_IDENTFICACION & "), NO es válido ")
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            '
                        Else
                            ' When the identification type is not a one-digit number, every
                            ' identification and modified-NCF rule above is skipped, including the
                            ' required modified NCF for types 3 and 4. The checks that follow
                            ' still run.
                            Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación:(" & NFormato607.TIPO_IDENTFICACION & "), NO es un numero válido")
                        End If
                        '
                        If Not String.IsNullOrEmpty(Trim(NFormato607.TIPO_IDENTFICACION)) Then
                            ' Identification type 3 needs a non-empty RNC field. A purely numeric
                            ' value of 0 or less is rejected, while alphanumeric values pass.
                            If CDoble(Trim(NFormato607.TIPO_IDENTFICACION)) = 3 Then 'valido si es pasaporte el mismo puede estar vacío
                                ' OrElse and AndAlso short-circuit, so Val runs only on numeric
                                ' text. Examples: an empty RNC, 0 or -5 is reported, while AB123
                                ' passes.
                                If NFormato607.RNC.Trim() = String.Empty OrElse (IsNumeric(NFormato607.RNC.Trim()) AndAlso Val(NFormato607.RNC.Trim()) <= 0) Then
                                    Msg("Detalle:Linea: " & plinea & ": Pasaporte NO es válido")
                                End If
                            End If

                        End If
                        'tipo de comprobante
                        If Not (NFormato607.TIPO_COMPROBANTE = 3 Or NFormato607.TIPO_COMPROBANTE = 4) Then
                            ' Only types 3 and 4 may carry a modified NCF. Any other type with a
                            ' non-blank one is reported, showing both values. Type 0, which comes
                            ' from an NCF whose type characters are not digits, is treated like
                            ' any other type here.
                            If NFormato607.NCF_MODIFICADO.Trim.Length > 0 Then
                                Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante: (" & NFormato607.NCF & "), No permitido para enviar NCF MODIFICADO (" & NFormato607.NCF_MODIFICADO & ")")
                            End If
                        End If
                        ' Types 11 and 13 are rejected in this format even if ValidaTIPONCF
                        ' accepts them.
                        If NFormato607.TIPO_COMPROBANTE = 11 Or NFormato607.TIPO_COMPROBANTE = 13 Then
                            Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante: (" & NFormato607.NCF & "), No permitido para este formato")
                        End If
                        ' ValidaTIPONCF receives the number worked out from the NCF, so a type of
                        ' 0 from a short or non-numeric NCF is judged here as well.
                        If Not ValidaTIPONCF(NFormato607.TIPO_COMPROBANTE) Then
                            Msg("Detalle:Linea: " & plinea & ":Tipo de Comprobante: (" & NFormato607.NCF & "), NO es válido ")
                        End If
                        'validar fechas comprobante  ncf fecha retenion
                        If PrPeriodo > "" Then
                            If NFormato607.FECHA_RETENCION.Trim.Length = 0 Then
                                If NFormato607.FECHA_NCF.Substring(0, 6) <> PrPeriodo Then
                                    Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & NFormato607.FECHA_NCF.Substring(0, 6) & "),Es Diferente Al Periodo (" & PrPeriodo & ")")
                                End If
                            Else
                                ' Mid does not throw on short text, so a retention date shorter
                                ' than six characters is compared as it stands and reported as
                                ' different.
                                If Mid(NFormato607.FECHA_RETENCION, 1, 6) <> PrPeriodo Then
                                    Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Retención:(" & Mid(NFormato607.FECHA_RETENCION, 1, 6) & "),Es Diferente Al Periodo (" & PrPeriodo & ")")
                                End If
                            End If
                        Else
                            ' Without a six-character period, only the year is compared, against
                            ' the header period. Example: header period 2014 and an NCF dated
                            ' 20140503 with no retention date passes.
                            If NFormato607.FECHA_RETENCION.Trim.Length = 0 Then
                                If NFormato607.FECHA_NCF.Substring(0, 4) <> PrPeriodoArchivo Then
                                    Msg("Detalle:Linea:" & plinea & ": El Año de Fecha Comprobante:(" & NFormato607.FECHA_NCF.Substring(0, 4) & "),Es Diferente Al Periodo (" & PrPeriodoArchivo & ")")
                                End If
                            Else
                                If Mid(NFormato607.FECHA_RETENCION, 1, 4) <> PrPeriodoArchivo Then
                                    Msg("Detalle:Linea:" & plinea & ": El Año de Fecha Retención:(" & Mid(NFormato607.FECHA_RETENCION, 1, 4) & "),Es Diferente Al Periodo (" & PrPeriodoArchivo & ")")
                                End If
                            End If
                        End If
                        '

                        'NCF
                        If Not Valida_Caracteres(NFormato607.NCF) Then
                            Msg("Detalle:Linea: " & plinea & ":NCF: (" & NFormato607.NCF & "), NO es válido ")
                        End If
                        '3monto facturado
                        If Not NumeroValido(NFormato607.MONTO_FACTURADO, 12, False, False) Then
                            Msg("Detalle:Linea:" & plinea & " Monto Facturado:(" & NFormato607.MONTO_FACTURADO & "), Numero NO válido")
                        Else
                            ' Type 12 lines whose RNC matches the header RNC are added to the
                            ' billed total regardless of SumarMontosTIPOVALIDO. A type 12 line
                            ' with any other RNC is reported and not added. A negative type 12
                            ' amount skips this branch and reaches the "no puede ser negativo"
                            ' message below.
                            If Numero_NoNegativo(NFormato607.MONTO_FACTURADO) And NFormato607.TIPO_COMPROBANTE = 12 Then
                                If Trim(NFormato607.RNC) = Trim(PrRncCedula) Then
                                    PrMontofacturado += NFormato607.MONTO_FACTURADO
                                Else
                                    Msg("Detalle:Linea:" & plinea & " Para Comprobante Unico de Ingreso El Rnc/Cédula: (" & NFormato607.RNC & ") debe ser de quien reporta")
                                End If
                            Else
                                ' When Numero_NoNegativo returns False, the line is reported as
                                ' negative and its amount is not summed. Accepted types are added
                                ' in full when there is no retention date. With a retention date,
                                ' they are added only if the NCF date's year/month equals
                                ' PrPeriodo. When PrPeriodo is empty, such lines are never added.
                                ' Type 4 is subtracted when SumarMontosTIPOVALIDO rejects it.
                                If Numero_NoNegativo(NFormato607.MONTO_FACTURADO) Then
                                    'sumo el monto facturado 
                                    If NFormato607.NCF.Substring(0, 1).ToUpper = "B" Then
                                        ' Example: with PrPeriodo 201806, a B-series line of a
                                        ' type SumarMontosTIPOVALIDO accepts, with amount 1,000.00
                                        ' and no retention date, adds 1,000.00. With a retention
                                        ' date and an NCF dated 20180620 it still adds it, but
                                        ' with an NCF dated 20180520 it adds nothing. A type 4
                                        ' line of 200.00 that SumarMontosTIPOVALIDO rejects then
                                        ' takes 1,000.00 down to 800.00.
                                        If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                            If NFormato607.FECHA_RETENCION.Length = 0 Then
                                                PrMontofacturado += NFormato607.MONTO_FACTURADO
                                            Else
                                                If NFormato607.FECHA_NCF.Substring(0, 6) = PrPeriodo Then
                                                    PrMontofacturado += NFormato607.MONTO_FACTURADO
                                                End If
                                            End If
                                        Else
                                            If NFormato607.TIPO_COMPROBANTE = 4 Then
                                                PrMontofacturado -= NFormato607.MONTO_FACTURADO
                                            End If
                                        End If
                                    Else
                                        ' The non-B branch repeats the rules of the B branch
                                        ' above, so both must be edited together to keep the
                                        ' billed total consistent.
                                        If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                            If NFormato607.FECHA_RETENCION.Length = 0 Then
                                                PrMontofacturado += NFormato607.MONTO_FACTURADO
                                            Else
                                                If NFormato607.FECHA_NCF.Substring(0, 6) = PrPeriodo Then
                                                    PrMontofacturado += NFormato607.MONTO_FACTURADO
                                                End If
                                            End If
                                        Else
                                            If NFormato607.TIPO_COMPROBANTE = 4 Then
                                                PrMontofacturado -= NFormato607.MONTO_FACTURADO
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A negative amount adds nothing. For type 12 it also skips
                                    ' the RNC check made in the branch above, so no message about
                                    ' the reporting RNC appears for that line.
                                    Msg("Detalle:Linea:" & plinea & " Monto Facturado:(" & NFormato607.MONTO_FACTURADO & "), no puede ser negativo ")
                                End If
                            End If

                        End If
                        '4 itbis facturado
                        If Not NumeroValido(NFormato607.ITBIS_FACTURADO, 12, False, False) Then
                            ' An empty ITBIS Facturado is accepted without a message and adds
                            ' nothing. Only non-empty text that NumeroValido rejects is reported.
                            If Not String.IsNullOrEmpty(NFormato607.ITBIS_FACTURADO) Then
                                Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO válido")
                            End If
                        Else
                            If Numero_NoNegativo(NFormato607.ITBIS_FACTURADO) = True Then
                                If NFormato607.NCF.Substring(0, 1).ToUpper = "B" Then
                                    ' ITBIS follows the same inclusion rules as the billed amount.
                                    ' It is added in full when there is no retention date; with
                                    ' one, it is added only when the NCF date's year/month equals
                                    ' PrPeriodo. It is subtracted for type 4 when
                                    ' SumarMontosTIPOVALIDO rejects that type.
                                    If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                        If NFormato607.FECHA_RETENCION.Length = 0 Then
                                            PrItbisFacturado += NFormato607.ITBIS_FACTURADO
                                        Else
                                            If NFormato607.FECHA_NCF.Substring(0, 6) = PrPeriodo Then
                                                PrItbisFacturado += NFormato607.ITBIS_FACTURADO
                                            End If
                                        End If
                                    Else
                                        If NFormato607.TIPO_COMPROBANTE = 4 Then
                                            PrItbisFacturado -= NFormato607.ITBIS_FACTURADO
                                        End If
                                        ' PrValorResumen collects MONTO_FACTURADO from lines whose
                                        ' type SumarMontosTIPOVALIDO rejects, type 4 included, but
                                        ' only when ITBIS Facturado is numeric and passes
                                        ' Numero_NoNegativo. It is subtracted from PrMontofacturado
                                        ' after the loop when pValidaTotales is set.
                                        PrValorResumen += NFormato607.MONTO_FACTURADO
                                    End If
                                Else
                                    If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                        If NFormato607.FECHA_RETENCION.Length = 0 Then
                                            PrItbisFacturado += NFormato607.ITBIS_FACTURADO
                                        Else
                                            If NFormato607.FECHA_NCF.Substring(0, 6) = PrPeriodo Then
                                                PrItbisFacturado += NFormato607.ITBIS_FACTURADO
                                            End If
                                        End If
                                    Else
                                        If NFormato607.TIPO_COMPROBANTE = 4 Then
                                            PrItbisFacturado -= NFormato607.ITBIS_FACTURADO
                                        End If
                                        PrValorResumen += NFormato607.MONTO_FACTURADO
                                    End If
                                End If
                            Else
                                ' A negative ITBIS is reported. Because the branch above is
                                ' skipped, the line's billed amount is not collected into
                                ' PrValorResumen either.
                                Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), no puede ser negativo ")
                            End If


                        End If
                        'ITBIS Retenido por Terceros 5
                        If Not String.IsNullOrEmpty(NFormato607.ITBIS_RETENIDO_TERCEROS) Then
                            ' Retention fields are skipped entirely when either the NCF or the
                            ' modified NCF is B16. The B16 block below then requires them to be
                            ' zero.
                            If Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF) AndAlso Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF_MODIFICADO) Then
                                If Not NumeroValido(NFormato607.ITBIS_RETENIDO_TERCEROS, 12, False, False) Then
                                    Msg("Detalle:Linea:" & plinea & " ITBIS Retenido por Terceros:(" & NFormato607.ITBIS_RETENIDO_TERCEROS & "), NO válido")
                                Else
                                    ' When Numero_NoNegativo returns False, the value is reported as
                                    ' negative and not summed.
                                    If Not Numero_NoNegativo(CDoble(NFormato607.ITBIS_RETENIDO_TERCEROS)) Then
                                        Msg("Detalle:Linea:" & plinea & " ITBIS Retenido por Terceros:(" & NFormato607.ITBIS_RETENIDO_TERCEROS & "), no puede ser negativo ")
                                    Else

                                        ' A positive retention requires a retention date.
                                        If CDbl(NFormato607.ITBIS_RETENIDO_TERCEROS) > 0.0 Then
                                            ' Example: an ITBIS retenido of 18.00 with an empty
                                            ' retention date is reported, while 0.00 needs no
                                            ' date.
                                            If NFormato607.FECHA_RETENCION.Trim.Length = 0 Then
                                                Msg("Detalle:Linea:" & plinea & ": Fecha Retención:(" & NFormato607.FECHA_RETENCION & "), NO puede estar vacía")
                                            End If
                                        End If
                                        'sumo el itbis retenido
                                        If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                            ' A type that SumarMontosTIPOVALIDO rejects is left
                                            ' out here rather than subtracted, type 4 included,
                                            ' which differs from the billed amount and ITBIS
                                            ' above.
                                            PrItbisRetenidoTerceros += NFormato607.ITBIS_RETENIDO_TERCEROS
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        'itbis percibido
                        '6
                        If Not String.IsNullOrEmpty(NFormato607.ITBIS_PERCIBIDO) Then
                            ' An empty field skips both checks. Any value NumeroValido accepts,
                            ' 0.00 included, produces the message below.
                            If Not NumeroValido(NFormato607.ITBIS_PERCIBIDO, 12, False, False) Then
                                Msg("Detalle:Linea:" & plinea & " ITBIS Percibido:(" & NFormato607.ITBIS_PERCIBIDO & "), NO válido")
                            Else
                                ' Any valid value is both reported and still added to the total.
                                Msg("Detalle:Linea:" & plinea & " ITBIS percibido no debe contener valores")
                                'sumo el itbis percibido 
                                If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                    PrItbisPercibido += NFormato607.ITBIS_PERCIBIDO
                                End If
                            End If
                        End If
                        'retencion renta por terceros
                        If Not String.IsNullOrEmpty(NFormato607.RETENCION_RENTA_TERCEROS) Then
                            If Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF) AndAlso Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF_MODIFICADO) Then
                                'valida solo si es diferente de comprobante 16

                                If Not NumeroValido(NFormato607.RETENCION_RENTA_TERCEROS, 12, False, False) Then
                                    Msg("Detalle:Linea:" & plinea & " Retención Renta por Terceros:(" & NFormato607.RETENCION_RENTA_TERCEROS & "), NO válido")
                                Else
                                    If Not Numero_NoNegativo(NFormato607.RETENCION_RENTA_TERCEROS) Then
                                        Msg("Detalle:Linea:" & plinea & " Retención Renta por Terceros:(" & NFormato607.RETENCION_RENTA_TERCEROS & "), no puede ser negativo ")
                                    Else

                                        ' CDbl runs only after NumeroValido and Numero_NoNegativo
                                        ' have accepted the text. As with ITBIS retenido, a
                                        ' positive retention without a retention date is reported.
                                        If CDbl(NFormato607.RETENCION_RENTA_TERCEROS) > 0.0 Then
                                            If NFormato607.FECHA_RETENCION.Trim.Length = 0 Then
                                                Msg("Detalle:Linea:" & plinea & ": Fecha Retención(" & NFormato607.FECHA_RETENCION & "), NO puede estar vacía")
                                            End If
                                        End If
                                        If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                            PrRetRentaTerceros += NFormato607.RETENCION_RENTA_TERCEROS
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        '
                        If NFormato607.FECHA_RETENCION.Trim.Length <> 0 Then
                            ' For lines that are not B16, a retention date must be a valid
                            ' yyyyMMdd date, its year/month must equal the header period, and at
                            ' least one of the two retention amounts must be non-zero. Example:
                            ' with header period 201806, retention date 20180705 is reported as
                            ' outside the period.
                            If Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF) AndAlso Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF_MODIFICADO) Then
                                If Not ValidaFecha(NFormato607.FECHA_RETENCION, "yyyyMMdd") Then
                                    Msg("Detalle:Linea:" & plinea & ": Fecha Retención:(" & NFormato607.FECHA_RETENCION & "), NO Valida")
                                Else
                                    If NFormato607.FECHA_RETENCION.Substring(0, 6) <> PrPeriodoArchivo Then
                                        Msg("Detalle:Linea:" & plinea & ": Fecha Retención:(" & NFormato607.FECHA_RETENCION & "), NO corresponde al periodo")

                                    End If
                                    ' And evaluates both CDoble calls, and the message appears
                                    ' only when both retention amounts come out as 0.
                                    If CDoble(NFormato607.ITBIS_RETENIDO_TERCEROS) = 0 And CDoble(NFormato607.RETENCION_RENTA_TERCEROS) = 0 Then
                                        Msg("Detalle:Linea:" & plinea & " Debe especificar ITBIS Retenido por Terceros o Retención Renta por Terceros")
                                    End If
                                End If
                            End If
                        End If
                        '7 isr  percibido
                        If Not String.IsNullOrEmpty(NFormato607.ISR_PERCIBIDO) Then
                            If Not NumeroValido(NFormato607.ISR_PERCIBIDO, 12, False, False) Then
                                Msg("Detalle:Linea:" & plinea & " ISR Percibido:(" & NFormato607.ISR_PERCIBIDO & "), NO válido")
                            Else
                                ' As with ITBIS percibido, a valid value is reported and still
                                ' added to the total.
                                Msg("Detalle:Linea:" & plinea & " ISR percibido no debe contener valores")
                                If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                    PrRetRentaPercibido += NFormato607.ISR_PERCIBIDO
                                End If
                            End If
                        End If
                        '
                        ' 8 impuesto selectivo al consumo
                        If Not String.IsNullOrEmpty(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO) Then
                            ' For B16 lines this field, like the retentions, the other taxes and
                            ' the tip, is neither validated nor summed here. The B16 block further
                            ' down only requires it to be 0.
                            If Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF) AndAlso Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF_MODIFICADO) Then
                                If Not NumeroValido(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO, 12, False, False) Then
                                    Msg("Detalle:Linea:" & plinea & " Impuesto Selectivo al Consumo:(" & NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO & "), NO válido")
                                Else
                                    If Not Numero_NoNegativo(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO) Then
                                        Msg("Detalle:Linea:" & plinea & " Impuesto Selectivo al Consumo:(" & NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO & "), no puede ser negativo ")
                                    Else
                                        If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                            PrImpSelectivoConsumo += NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        '
                        ' 9 Otros impuestos tasas
                        If Not String.IsNullOrEmpty(NFormato607.OTROS_IMPUESTOS_TASAS) Then
                            If Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF) AndAlso Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF_MODIFICADO) Then
                                If Not NumeroValido(NFormato607.OTROS_IMPUESTOS_TASAS, 12, False, False) Then
                                    Msg("Detalle:Linea:" & plinea & " OTROS Impuestos/Tasas:(" & NFormato607.OTROS_IMPUESTOS_TASAS & "), NO válido")
                                Else
                                    If Not Numero_NoNegativo(NFormato607.OTROS_IMPUESTOS_TASAS) Then
                                        Msg("Detalle:Linea:" & plinea & " OTROS Impuestos/Tasas:(" & NFormato607.OTROS_IMPUESTOS_TASAS & "), no puede ser negativo ")
                                    Else
                                        If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                            PrOtrosImpuestos += NFormato607.OTROS_IMPUESTOS_TASAS
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        '
                        ' 10 Monto Propina Legal
                        If Not String.IsNullOrEmpty(NFormato607.MONTO_PROPINA_LEGAL) Then
                            If Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF) AndAlso Not IsTaxVoucherNumberOf("B", 16, NFormato607.NCF_MODIFICADO) Then
                                If Not NumeroValido(NFormato607.MONTO_PROPINA_LEGAL, 12, False, False) Then
                                    Msg("Detalle:Linea:" & plinea & " Monto Propina Legal:(" & NFormato607.MONTO_PROPINA_LEGAL & "), NO válido")
                                Else
                                    If Not Numero_NoNegativo(NFormato607.MONTO_PROPINA_LEGAL) Then
                                        Msg("Detalle:Linea:" & plinea & " Monto Propina Legal:(" & NFormato607.MONTO_PROPINA_LEGAL & "), no puede ser negativo ")
                                    Else
                                        If SumarMontosTIPOVALIDO(NFormato607.TIPO_COMPROBANTE) Then
                                            PrMontoPropinaLegal += NFormato607.MONTO_PROPINA_LEGAL
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        '
                        '11
                        If Not NumeroValido(NFormato607.TIPO_VENTA_EFECTIVO, 12, False, False) Then
                            ' Each of the seven sales-type amounts is optional on its own: empty
                            ' text is accepted, and other text that NumeroValido rejects is
                            ' reported. None of them is added to any total; they are only summed
                            ' further down to check that at least one is positive.
                            If Not String.IsNullOrEmpty(NFormato607.TIPO_VENTA_EFECTIVO) Then
                                Msg("Detalle:Linea:" & plinea & " Tipo de Venta: Efectivo:(" & NFormato607.TIPO_VENTA_EFECTIVO & "), NO válido")
                            End If
                        End If
                        'cheque
                        If Not NumeroValido(NFormato607.TIPO_VENTA_CHEQUE, 12, False, False) Then
                            If Not String.IsNullOrEmpty(NFormato607.TIPO_VENTA_CHEQUE) Then
                                Msg("Detalle:Linea:" & plinea & " Tipo de Venta: Cheque/Transferencia/Depósito:(" & NFormato607.TIPO_VENTA_CHEQUE & "), NO válido")
                            End If
                        End If
                        'Tarjeta Debito/Credito
                        If Not NumeroValido(NFormato607.TIPO_VENTA_TARJETA_DEBITO_CREDITO, 12, False, False) Then
                            If Not String.IsNullOrEmpty(NFormato607.TIPO_VENTA_TARJETA_DEBITO_CREDITO) Then
                                Msg("Detalle:Linea:" & plinea & " Tipo de Venta: Tarjeta Débito/Crédito:(" & NFormato607.TIPO_VENTA_TARJETA_DEBITO_CREDITO & "), NO válido")
                            End If
                        End If
                        '
                        If Not NumeroValido(NFormato607.TIPO_VENTA_CREDITO, 12, False, False) Then
                            If Not String.IsNullOrEmpty(NFormato607.TIPO_VENTA_CREDITO) Then
                                Msg("Detalle:Linea:" & plinea & " Tipo de Venta: A Crédito:(" & NFormato607.TIPO_VENTA_CREDITO & "), NO válido")
                            End If
                        End If
                        '
                        If Not NumeroValido(NFormato607.TIPO_VENTA_BONOS, 12, False, False) Then
                            If Not String.IsNullOrEmpty(NFormato607.TIPO_VENTA_BONOS) Then
                                Msg("Detalle:Linea:" & plinea & " Tipo de Venta: Bonos o Certificados de Regalo:(" & NFormato607.TIPO_VENTA_BONOS & "), NO válido")
                            End If
                        End If
                        '
                        If Not NumeroValido(NFormato607.TIPO_VENTA_PERMUTAS, 12, False, False) Then
                            If Not String.IsNullOrEmpty(NFormato607.TIPO_VENTA_PERMUTAS) Then
                                Msg("Detalle:Linea:" & plinea & " Tipo de Venta: Permuta:(" & NFormato607.TIPO_VENTA_PERMUTAS & "), NO válido")
                            End If
                        End If
                        '
                        If Not NumeroValido(NFormato607.TIPO_VENTA_OTRAS_FORMAS_VENTA, 12, False, False) Then
                            If Not String.IsNullOrEmpty(NFormato607.TIPO_VENTA_OTRAS_FORMAS_VENTA) Then
                                Msg("Detalle:Linea:" & plinea & " Otras Formas de Ventas:(" & NFormato607.TIPO_VENTA_OTRAS_FORMAS_VENTA & "), NO válido")
                            End If
                        End If
                        '
                        If NumeroValido(NFormato607.MONTO_FACTURADO, 12, False, False) Then
                            'validar el tipo de comprobante para el campo itbis facturado
                            If NFormato607.NCF.Substring(0, 1).ToUpper = "B" Then
                                ' A type 12 line with the reporting RNC must have a positive
                                ' amount. The message names ITBIS Facturado, but the value tested
                                ' is MONTO_FACTURADO.
                                If NFormato607.TIPO_COMPROBANTE = 12 And Trim(NFormato607.RNC) = PrRncCedula Then
                                    'debe ser solo positivos
                                    If CDbl(NFormato607.MONTO_FACTURADO.Trim()) <= 0.0 Then
                                        ' Reached for a type 12 line that carries the reporting
                                        ' RNC. Only a positive amount is required here, and the
                                        ' ITBIS ceilings are not applied.
                                        Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO es válido si el Monto Facturado es negativo")
                                    End If
                                Else
                                    ' Numero_NoNegativo gates all ceiling checks, so a negative
                                    ' amount, already reported above, gets no ITBIS comparison at
                                    ' all.
                                    If Numero_NoNegativo(NFormato607.MONTO_FACTURADO) Then
                                        ' ITBIS may not exceed the billed amount. The percentage
                                        ' ceiling runs only when Numero_NoNegativo accepts the
                                        ' amount.
                                        If CDoble(NFormato607.ITBIS_FACTURADO) > CDoble(NFormato607.MONTO_FACTURADO) Then
                                            ' Example: an amount of 100.00 with ITBIS 120.00 is
                                            ' reported here, and it also exceeds the percentage
                                            ' ceiling below, so the line can get two ITBIS
                                            ' messages.
                                            Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO Puede ser Mayor que el Monto Facturado (" & NFormato607.MONTO_FACTURADO & ") ")
                                        End If
                                        'calcular el itbis
                                        If ValidaFecha(NFormato607.FECHA_NCF, "yyyyMMdd") Then
                                            ' ConvierteFecha turns FECHA_NCF into a Date. That
                                            ' date is used only to choose between the 16% and 18%
                                            ' ceilings.
                                            Dim NFormatFECHA As Date = ConvierteFecha(NFormato607.FECHA_NCF, "yyyymmdd")
                                            ' The parsed date becomes a short-date string, and
                                            ' that string is converted back to Date for the
                                            ' comparison. The result therefore depends on the
                                            ' current culture's date format.
                                            If NFormatFECHA.ToShortDateString < cFechaUltimoCambioImpuesto Then
                                                ' ITBIS may not exceed 16% of the amount by more
                                                ' than 0.55. Example: an amount of 1,000.00 gives a
                                                ' ceiling of 160.00. An ITBIS of 160.50 passes and
                                                ' 160.60 is reported.
                                                If CDoble(NFormato607.ITBIS_FACTURADO) > Math.Round(CDoble(NFormato607.MONTO_FACTURADO) * 0.16, 2) And Math.Abs(CDoble(NFormato607.ITBIS_FACTURADO) - Math.Round(CDoble(NFormato607.MONTO_FACTURADO) * 0.16, 2)) > 0.55 Then
                                                    Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO Puede ser Mayor que el 16 % del Monto Facturado (" & NFormato607.MONTO_FACTURADO & ") ")
                                                End If
                                            Else
                                                ' From 1/1/2013 the base is the amount plus Impuesto
                                                ' Selectivo, at 18%, with the same 0.55 slack.
                                                ' Example: amount 1,000.00 and ISC 100.00 give a
                                                ' ceiling of 198.00. An ITBIS of 198.50 passes and
                                                ' 198.60 is reported.
                                                If CDoble(NFormato607.ITBIS_FACTURADO) > Math.Round((CDoble(NFormato607.MONTO_FACTURADO) + CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO)) * 0.18, 2) And Math.Abs(CDoble(NFormato607.ITBIS_FACTURADO) - Math.Round((CDoble(NFormato607.MONTO_FACTURADO) + CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO)) * 0.18, 2)) > 0.55 Then
                                                    Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO Puede ser Mayor que el 18 % de la base imponible  (" & CDoble(NFormato607.MONTO_FACTURADO) + CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO) & ") ")
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            Else
                                If NFormato607.TIPO_COMPROBANTE = 12 And Trim(NFormato607.RNC) = PrRncCedula Then
                                    'debe ser solo positivos
                                    If CDbl(NFormato607.MONTO_FACTURADO.Trim()) <= 0.0 Then
                                        Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO es válido si el Monto Facturado es negativo")
                                    End If
                                Else
                                    If Numero_NoNegativo(NFormato607.MONTO_FACTURADO) Then
                                        If CDoble(NFormato607.ITBIS_FACTURADO) > CDoble(NFormato607.MONTO_FACTURADO) Then
                                            Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO Puede ser Mayor que el Monto Facturado (" & NFormato607.MONTO_FACTURADO & ") ")
                                        End If
                                        'calcular el itbis
                                        Dim PrFecha As Date = ConvierteFecha(NFormato607.FECHA_NCF, "yyyymmdd")
                                        ' FECHA_NCF already passed ValidaFecha at the top of the
                                        ' line; otherwise the method would have exited. That is
                                        ' why this branch converts it without checking again.
                                        If PrFecha.ToShortDateString < cFechaUltimoCambioImpuesto Then
                                            If CDoble(NFormato607.ITBIS_FACTURADO) > Math.Round(CDoble(NFormato607.MONTO_FACTURADO) * 0.16, 2) And Math.Abs(CDoble(NFormato607.ITBIS_FACTURADO) - Math.Round(CDoble(NFormato607.MONTO_FACTURADO) * 0.16, 2)) > 0.55 Then
                                                Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO Puede ser Mayor que el 16 % del Monto Facturado (" & NFormato607.MONTO_FACTURADO & ") ")
                                            End If
                                        Else
                                            If CDoble(NFormato607.ITBIS_FACTURADO) > Math.Round((CDoble(NFormato607.MONTO_FACTURADO) + CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO)) * 0.18, 2) And Math.Abs(CDoble(NFormato607.ITBIS_FACTURADO) - Math.Round((CDoble(NFormato607.MONTO_FACTURADO) + CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO)) * 0.18, 2)) > 0.55 Then
                                                Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & NFormato607.ITBIS_FACTURADO & "), NO Puede ser Mayor que el 18 % de la base imponible (" & CDoble(NFormato607.MONTO_FACTURADO) + CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO) & ") ")
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            '12
                            If CDoble(NFormato607.MONTO_FACTURADO) = 0 Then
                                ' Both 0 and 0.00 give this message, whatever the voucher type,
                                ' while 0.01 passes.
                                Msg("Detalle:Linea:" & plinea & " Total Monto Facturado : debe contener valores mayores a 0.00")
                            Else
                                ' The limit counts every character of the raw text, separator and
                                ' sign included. Example: 12345678.9012 has 13 characters and is
                                ' reported.
                                If (NFormato607.MONTO_FACTURADO.Length > 12) Then
                                    Msg("Detalle:Linea:" & plinea & " Total Monto Facturado : (" & NFormato607.MONTO_FACTURADO & ") NO válido")
                                End If
                            End If

                            ' Every type except 4 needs the seven payment-type amounts to add up
                            ' to more than zero.
                            If Not (NFormato607.TIPO_COMPROBANTE = 4) Then
                                ' Example: all seven fields empty or 0.00 gives the message, while
                                ' Efectivo 100.00 with the rest empty passes. Type 4 lines are
                                ' exempt from this rule.
                                If CDoble(NFormato607.TIPO_VENTA_BONOS) + CDoble(NFormato607.TIPO_VENTA_CHEQUE) + CDoble(NFormato607.TIPO_VENTA_CREDITO) + CDoble(NFormato607.TIPO_VENTA_EFECTIVO) + CDoble(NFormato607.TIPO_VENTA_OTRAS_FORMAS_VENTA) + CDoble(NFormato607.TIPO_VENTA_TARJETA_DEBITO_CREDITO) + CDoble(NFormato607.TIPO_VENTA_PERMUTAS) <= 0.0 Then
                                    Msg("Detalle:Linea:" & plinea & " Tipo de Venta : debe indicar al menos un tipo de venta")
                                End If
                            End If


                        End If
                        'detalle
                        If NFormato607.TIPO_COMPROBANTE <> 2 Then
                            ' These assignments replace D607's totals with the running values
                            ' instead of adding to them. If the last detail lines are type 2,
                            ' whatever they added to the running totals never reaches D607,
                            ' because no later copy happens.
                            D607.MONTO_FACTURADO_VF = PrMontofacturado
                            D607.ITBIS_FACTURADO_VF = PrItbisFacturado
                            D607.ITBIS_RETENIDO_TERCEROS_VF = PrItbisRetenidoTerceros
                            D607.RETENCION_RENTA_TERCEROS_VF = PrRetRentaTerceros
                            D607.ITBIS_PERCIBIDO_VF = PrItbisPercibido
                            D607.ISR_PERCIBIDO_VF = PrRetRentaPercibido
                            D607.IMP_SELECTIVO_CONSUMO_VF = PrImpSelectivoConsumo
                            D607.OTROS_IMPUESTOS_TASAS_VF = PrOtrosImpuestos
                            D607.MONTO_PROPINA_LEGAL_VF = PrMontoPropinaLegal
                        End If
                        '
                        If IsTaxVoucherNumberOf("B", 16, NFormato607.NCF) OrElse IsTaxVoucherNumberOf("B", 16, NFormato607.NCF_MODIFICADO) Then
                            'valida fecha de retencion
                            If Not String.IsNullOrEmpty(NFormato607.FECHA_RETENCION) Then
                                ' A B16 NCF, or a line that modifies one, must carry no retention
                                ' date and zero retentions, Impuesto Selectivo, other taxes and
                                ' tip. These are the fields whose own checks above were skipped
                                ' for B16.
                                Msg("Detalle:Linea:" & plinea & " Este tipo de comprobante no requiere (Fecha de Retención)")
                            End If
                            'valida itbis retenido
                            If Not CDoble(NFormato607.ITBIS_RETENIDO_TERCEROS) = 0 Then
                                Msg("Detalle:Linea:" & plinea & " Este tipo de comprobante no requiere (ITBIS Retenido)")
                            End If
                            'valida retenion renta de terceros
                            If Not CDoble(NFormato607.RETENCION_RENTA_TERCEROS) = 0 Then
                                Msg("Detalle:Linea:" & plinea & " Este tipo de comprobante no requiere (Retención Renta Terceros)")
                            End If
                            'valida impuesto selectivo
                            If Not CDoble(NFormato607.IMPUESTO_SELECTIVO_AL_CONSUMO) = 0 Then
                                Msg("Detalle:Linea:" & plinea & " Este tipo de comprobante no requiere (Impuesto Selectivo al Consumo)")
                            End If

                            'valida monto otros impuestos
                            If Not CDoble(NFormato607.OTROS_IMPUESTOS_TASAS) = 0 Then
                                Msg("Detalle:Linea:" & plinea & " Este tipo de comprobante no requiere (Otros Impuestos)")
                            End If
                            'valida propina legal
                            If Not CDoble(NFormato607.MONTO_PROPINA_LEGAL) = 0 Then
                                Msg("Detalle:Linea:" & plinea & " Este tipo de comprobante no requiere (Monto Propina Legal)")
                            End If
                            'valida que el año y mes sea por lo menos a partir de abril de 2019
                            If CLng(NFormato607.FECHA_NCF.Substring(0, 6)) < vPeriodoInicioNCF16_17 Then
                                Msg("Detalle:Linea:" & plinea & " Fecha Comprobante (" & NFormato607.FECHA_NCF & ") Debe ser una fecha válida mayor o igual al período 201904")
                            End If
                        End If
                        '
                        'Valida duplicados
                        Try
                            ' The key is the trimmed RNC followed by the NCF. Hashtable.Add throws
                            ' when the key already exists, and that exception is reported as a
                            ' repeated NCF for the same RNC.
                            Hashtable_Duplicados.Add(NFormato607.RNC.Trim() + NFormato607.NCF, NFormato607.RNC.Trim() + NFormato607.NCF)
                        Catch ex As Exception
                            ' The duplicate check runs on every line that gets this far, even one
                            ' with other errors. Example: two lines with the same trimmed RNC and
                            ' NCF report the second one, while the same NCF under a different RNC
                            ' is accepted. The table was seeded with the key Control before the
                            ' loop, so a line whose trimmed RNC followed by NCF spells Control is
                            ' reported as repeated the first time it appears.
                            Msg("Detalle:Linea:" & plinea & " El NCF:(" & NFormato607.NCF & ") Para el RNC (" & NFormato607.RNC.Trim() & "), Esta Repetido ")
                        End Try
                    End If
                End If
            Next
            'diferente de cantidad de registro
            If plinea <> Val(PrCantidadReg) Then
                ' Val ignores leading zeros, so a header count of 000000000003 matches three
                ' detail lines. The count includes short and blank lines, so one blank line among
                ' three details gives 4 and this message.
                Msg("Encabezado:Cantidad de Registros en el Archivo:(" & PrCantidadReg & "), NO Coincide con la Cantidad Calculada:(" & plinea & ").")
            End If
            ' pValidaTotales has no effect anywhere else in this method.
            If pValidaTotales Then
                ' This changes only the local PrMontofacturado. D607.MONTO_FACTURADO_VF was
                ' already copied inside the loop and is not updated here, so the subtraction does
                ' not reach D607.
                PrMontofacturado -= PrValorResumen
            End If
        End If
    End Sub

#End Region

End Class
