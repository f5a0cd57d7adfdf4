Imports System.IO

Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

#Region "Valida del Reporte 606 en Delimitado"

    ''' <summary>
    ''' Checks the pipe-delimited 606 file named in txtpath: first the header line, then each detail
    ''' line. Every problem is reported through Msg. D606 is filled only when pValidaTotales is
    ''' True, and only if no required field is blank.
    ''' </summary>
    Private Sub Valida_606_DELIMITED(ByVal RncCedula As String, ByVal Periodo As String, ByVal pValidaTotales As Boolean, ByRef IntCantErr As Integer, ByRef D606 As DetailEnvios.Detalle606)

        Dim strDescriError As String = String.Empty
        Dim VDatos() As String
        Dim NumMaxCol As String = "0"

        ' dItbis1L is the ITBIS Facturado total that goes into D606. Only lines whose voucher
        ' month equals the header period feed it. Types 4 and 34 add their amount negated, and
        ' every other type adds it as is, so 500.00 billed plus a 100.00 type 4 note leaves
        ' 400.00.
        Dim dItbis1L As Double
        ' Retained ITBIS total for D606, fed from two places. Types 4 and 34 subtract their amount
        ' only when the voucher month equals the period. Every other type adds its amount in the
        ' retained ITBIS check, with no test of the voucher month.
        Dim dItbisRetenido1L As Double
        ' Total invoiced for in-period lines other than types 4 and 34. After the loop, the type 4
        ' and 34 amounts gathered in dtotMontoFactL are subtracted from it before it is compared
        ' and stored in D606.
        Dim dTotalMontoFact As Double
        ' Income-tax retention total for D606. Types 4 and 34 subtract their amount for in-period
        ' vouchers. Every other type adds its amount after the retention checks, whatever the
        ' voucher month.
        Dim dMontoRetencionRenta As Double
        Dim dItbisFacturadoL As Double
        ' ITBIS por Adelantar total. It takes in-period lines only, adding amounts that are
        ' positive and not above ITBIS Facturado, and subtracting the amounts of types 4 and 34.
        Dim dItbisAdelantarL As Double
        ' ITBIS llevado al Costo total, built like the advance total: positive in-period amounts
        ' no larger than ITBIS Facturado are added, and types 4 and 34 are negated.
        Dim dItbisCostoL As Double
        ' Proportional ITBIS total, kept under the same rules as the cost and advance totals.
        Dim dItbisProporcionL As Double
        ' Perceived ITBIS and ISR totals. They take lines from any month and leave out types 4 and
        ' 34. A positive value is reported on its line but is still added here.
        Dim dItbisPercibidoCom As Double
        Dim dIsrPercibidoCom As Double
        ' Services and goods totals for in-period lines other than types 4 and 34. After the loop
        ' they are netted against dtotMontoServiciosL and dtotMontoBienesL, and their sum is
        ' compared with the invoiced total.
        Dim dTotalMontoBienes As Double
        Dim dTotalMontoServicios As Double

        ' Holds the text of the most recent ValidaNCF call and is reported when that call returns
        ' True. The NCF check and the modified-NCF checks share this variable, so each report uses
        ' the text of the call just made.
        Dim strMsgNCF As String = String.Empty

        ' Invoiced, services and goods amounts of in-period type 4 and 34 lines, collected as
        ' positive values. They are kept apart so the running totals can be reduced by them once,
        ' after the loop.
        Dim dtotMontoFactL As Double
        Dim dtotMontoServiciosL As Double
        Dim dtotMontoBienesL As Double

        Dim strLineaReportada As String = String.Empty

        ' Each line of the file becomes one element: index 0 is the header and the rest are detail
        ' lines. File.ReadAllLines throws if the trimmed path does not name a readable file, and
        ' that exception leaves the method before any message is added.
        Dim strRegistros() As String = File.ReadAllLines(Trim(Me.txtpath.Text))

        ' The form-level strPath receives the path exactly as typed, without the Trim used for
        ' reading.
        strPath = Me.txtpath.Text

        Dim fsr1 As New StreamReader(Trim(Me.txtpath.Text))
        fsr1.Close()

        ' Number of detail fields. Indices 0 through 22 are read below, and a line with fewer
        ' fields is reported and not checked further.
        Dim intNumMaxColumnas As Integer = 23

        Dim ArrEncabezado(intNumMaxColumnas) As String

        Dim strCodArchivo As String = String.Empty
        Dim strRncArchivo As String = String.Empty
        Dim strPeriodoArchivo As String = String.Empty
        Dim strCantidadReg As String = String.Empty

        ' Keys of the RNC and NCF pairs already seen in this file, used to report a voucher
        ' repeated within the same submission. A new list is made on every call, so repeats are
        ' found only inside one file.
        Dim NCFsReportados As New SortedList()
        ' Vouchers dated before this date are held to the 16% ITBIS cap; later ones to 18%.
        Dim _FechaPrimerPeriodo As New Date(2013, 1, 1)

        ' Handed to TipoIdentificacionValido_2 and then placed at the start of its message. One
        ' variable serves every line.
        Dim _strMensajeSalida As String = String.Empty

        ' This runs on every call before any line is examined, so the shared _Msg builder holds
        ' this entry even when the header check ends the method.
        _Msg.Append("0")

        ' The class-level CantidadErrores counter starts again from zero for each file checked.
        CantidadErrores = 0

        ' The count shown includes the header, so a header plus 10 detail lines shows 11.
        SetText(CStr(strRegistros.Length), Me.lblTotalR)

        ' FirstOrDefault gives Nothing for an empty file, and RTrim turns Nothing into an empty
        ' string. An empty file therefore splits into one field and fails the four-field test
        ' below instead of throwing.
        strLineaReportada = RTrim(strRegistros.FirstOrDefault())

        'TOMA EL PRIMER REGISTRO DE 'ENCABEZADO'
        strEncabezadoArchivo = strRegistros.FirstOrDefault()

        ' A header in the form code|RNC|yyyyMM|count splits into 4 fields. RTrim removed trailing
        ' spaces from the whole line, but spaces inside a field remain.
        VDatos = strLineaReportada.Split("|"c)

        ' The header must split into exactly 4 fields. Any other count stops before the detail
        ' lines.
        If Not VDatos.Length = 4 Then
            ' Leaving here skips the detail lines, the record count check and the totals, so D606
            ' is left as the caller passed it.
            Msg("Encabezado:" & "La Longitud del encabezado :(" & VDatos.Length _
                & "), Debe Tener 4 campos ")
            Exit Sub
        End If

        'VALIDO EL ENCABEZADO DEL ARCHIVO
        If VALIDA_LENGTH(VDatos(0), 3, strCodArchivo) = False Then
            ' VALIDA_LENGTH receives each header field with its expected width, 3 for the code.
            ' The later header checks read strCodArchivo, strRncArchivo, strPeriodoArchivo and
            ' strCantidadReg, the variables handed to it, not the raw VDatos fields. No header
            ' check stops the method, and each one that fails adds its own message.
            Msg("Encabezado:" & "Codigo Inf. en el Archivo:(" & strCodArchivo & "), Incorrecto")
        End If

        ' The RNC can be reported twice: once for its length here, and again if RncValido rejects
        ' it below.
        If VALIDA_LENGTH(VDatos(1), 11, strRncArchivo) = False Then
            Msg("Encabezado:RNC/Cédula:(" & strRncArchivo & "),  NO es válido")
        End If

        ' Width 6 matches the yyyyMM period. A blank period gets its own message, and any other
        ' failure quotes the value.
        If VALIDA_LENGTH(VDatos(2), 6, strPeriodoArchivo) = False Then
            If String.IsNullOrEmpty(VDatos(2)) Then
                Msg("Encabezado:Periodo: NO puede estar vacío")
            Else
                Msg("Encabezado:Periodo:(" & strPeriodoArchivo & "), NO es válido")
            End If
        End If

        ' The record count field may be up to 12 characters wide.
        If VALIDA_LENGTH(VDatos(3), 12, strCantidadReg) = False Then
            Msg("Encabezado:Cantidad Registros:(" & strCantidadReg & "), NO es válido")
        End If

        ' The code must be the text 606 exactly. A value such as 605 passes the width test above
        ' and is still reported here.
        If strCodArchivo <> "606" Then
            Msg("Encabezado:" & "Codigo Inf. en el Archivo:(" & strCodArchivo & "), No Corresponde al Selecionado ->606")
        End If

        ' RncValido is called with True as its second argument, as it is for the detail lines.
        If RncValido(strRncArchivo, True) = False Then
            Msg("Encabezado:RNC/Cédula:(" & strRncArchivo & "),  NO es válido")
        End If

        ' The RNC in the header must equal the RncCedula passed in.
        If Trim(strRncArchivo) <> RncCedula Then
            ' Only the header side is trimmed. RncCedula is compared as passed, so any space in it
            ' prevents a match.
            Msg("Encabezado:RNC/Cédula:(" & strRncArchivo & "), NO Coincide con el Usuario Conectado")
        End If

        ' ValidaFecha gets the yyyyMM format to match the six-character period.
        If ValidaFecha(strPeriodoArchivo, "yyyyMM") = False Then
            Msg("Encabezado:Periodo:(" & strPeriodoArchivo & "), NO es válido")
        End If

        ' The count must pass NumeroValido with width 12 and the same two False arguments used for
        ' every amount field.
        If NumeroValido(strCantidadReg, 12, False, False) = False Then
            Msg("Encabezado:Cantidad Registros:(" & strCantidadReg & "), NO es un numero válido")
        End If

        ' Val reads only leading digits and returns 0 for text such as abc as well as for 0. A
        ' non-numeric count therefore also produces this message.
        If Val(strCantidadReg) = 0 Then
            Msg("Detalle:" & CStr(Me.plinea - 1) & ":El archivo NO debe estar en Cero (0).")
        End If

        ' Both values are compared as text, so the period typed in must use the same yyyyMM form
        ' as the file.
        If strPeriodoArchivo <> Periodo Then
            ' The typed period and the file's period must match exactly as text. 202401 against
            ' 202401 passes, while 2024-01 against 202401 does not.
            Msg("Encabezado:Periodo Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & strPeriodoArchivo & ")")
        End If

        ' Periodo must be numeric here, or CDbl throws.
        If CDbl(Periodo) < 200701 Then
            ' Comparing as a number keeps 200612 out and lets 200701 and every later period
            ' through.
            Msg("Encabezado:Periodo Digitado:(" & Periodo & "), Debe ser mayor o igual al 200701")
        End If

        ' Fields of the current detail line, replaced on each pass of the loop.
        Dim Detalle As String()
        ' One instance is reused for every detail line. Each field is overwritten at the top of
        ' the loop except TIPO_COMPROBANTE, which only the NCF branches below set, so on a line
        ' where no branch runs it keeps the previous line's value.
        Dim Formato606 As New DetailEnvios.SFormato606
        ' Set by any failure among the required-field checks. Because it leads straight out of the
        ' method, it never needs to be cleared between lines.
        Dim activarContinue As Boolean = False

        ' plinea is a form member, so after the method returns it still holds the number of detail
        ' lines read.
        Me.plinea = 0

        ' Index 0 is the header, so detail lines start at 1. plinea counts detail lines for the
        ' messages and for the header count check.
        For X = 1 To strRegistros.Length - 1

            ' The line is counted before any check, so every message for it quotes the same
            ' number. The first detail line is 1.
            Me.plinea = Me.plinea + 1

            'Línea reportada en el TXT
            strLineaReportada = RTrim(strRegistros(X))

            'Progreso de la Barra
            SetText(CStr(Me.plinea + 1), Me.lblRegAct)
            ' For example, a 50-line file at plinea 9 shows 100 * 10 / 50 = 20.
            SetText(CStr(100 * (Me.plinea + 1) / strRegistros.Length), Me.pgBar)
            SetText("Verificando Errores " & CStr(CInt(100 * Me.plinea / (strRegistros.Length))) & "%", _
               Me.lblDetalleBarra)

            'SEPARA DATOS DE LA LINEA X CON EL DELIMITADOR '|'
            Detalle = strLineaReportada.Split("|"c)

            ' Lines with fewer than 23 fields are reported and skipped; any fields after index 22
            ' are ignored. The first empty line ends the loop. It is not counted, and nothing
            ' after it is checked.
            If Detalle.Length < intNumMaxColumnas Then

                ' A line with text but too few fields, such as a|b|c with 3 fields, is reported
                ' and skipped. A line of only spaces has been RTrimmed to empty, so it counts as
                ' empty and ends the loop.
                If Len(strLineaReportada) > 0 Then
                    Msg("Detalle:Linea: " & CStr(Me.plinea) & ":" & _
                        "la cantidad de campos enviados:(" & CStr(Detalle.Length) & "), No es la Requerida : " & intNumMaxColumnas)
                Else
                    'LINEA VACIA: DISMINUYE EL CONTADOR DE LINEAS DE DETALLE
                    Me.plinea = Me.plinea - 1

                    ' Leaving the loop this way still runs the record count check and the totals
                    ' below. The required-field exit further down skips them.
                    Exit For
                End If

            Else

                ' Only NCF and NCF_MODIFICADO are trimmed as they are copied. Every other field
                ' keeps its spaces, and the numeric and comparison checks below see them.
                Formato606.RNC = Detalle(0)
                Formato606.TIPO_IDENTFICACION = Detalle(1)
                Formato606.TIPO_BIENES_SERVICIOS = Detalle(2)
                ' Trimming lets the prefix tests read the first real character, so a leading space
                ' does not hide a B or E prefix.
                Formato606.NCF = Detalle(3).Trim()
                Formato606.NCF_MODIFICADO = Detalle(4).Trim()
                Formato606.FECHA_NCF = Detalle(5)
                Formato606.FECHA_PAGO_STR = Detalle(6)
                Formato606.MONTO_FACTURADO_EN_SERVICIOS = Detalle(7)
                Formato606.MONTO_FACTURADO_BIENES = Detalle(8)
                Formato606.TOTAL_MONTO_FACTURADO = Detalle(9)
                Formato606.ITBIS_FACTURADO = Detalle(10)
                Formato606.ITBIS_RETENIDO = Detalle(11)
                Formato606.PROPORCION_ITBIS = Detalle(12)
                Formato606.ITBIS_LLEVADO_AL_COSTO = Detalle(13)
                Formato606.ITBIS_POR_ADELANTAR = Detalle(14)
                Formato606.ITBIS_PERCIBIDO_COMPRAS = Detalle(15)
                Formato606.TIPO_RETENCION_EN_ISR = Detalle(16)
                Formato606.MONTO_RETENCION_RENTA = Detalle(17)
                Formato606.ISR_PERCIBIDO_EN_COMPRA = Detalle(18)
                Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO = Detalle(19)
                Formato606.OTROS_IMPUESTOS_TASAS = Detalle(20)
                Formato606.MONTO_PROPINA_LEGAL = Detalle(21)
                Formato606.FORMA_DE_PAGO = Detalle(22)

                ' These fields are required before anything else runs, because the checks further
                ' down index into them.
                If String.IsNullOrEmpty(Formato606.RNC) Then
                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ": RNC/Cédula: NO puede estar en blanco")
                    activarContinue = True
                End If

                ' The NCF was trimmed when copied, so an NCF made only of spaces is blank here.
                If String.IsNullOrEmpty(Formato606.NCF) Then
                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ": NCF: NO puede estar en blanco")
                    activarContinue = True
                End If

                If String.IsNullOrEmpty(Formato606.FECHA_NCF) Then
                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ": FECHA NCF: NO puede estar en blanco")
                    activarContinue = True
                End If

                If String.IsNullOrEmpty(Formato606.TIPO_IDENTFICACION) Then
                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ": Tipo Identificacion: NO puede estar en blanco")
                    activarContinue = True
                Else
                    ' IsNumeric accepts forms such as 1.5. The narrower one-digit check comes
                    ' later, once the required fields are known to be present.
                    If IsNumeric(Formato606.TIPO_IDENTFICACION) = False Then
                        Msg("Detalle: Linea " & ": " & CStr(Me.plinea) & ":Tipo Identificacion : (" & Formato606.TIPO_IDENTFICACION & "), No válido")
                        activarContinue = True
                    End If
                End If

                ' From here on, FECHA_NCF.Substring(0, 6) is read as the voucher's yyyyMM.
                If ValidaFecha(Formato606.FECHA_NCF, "yyyyMMdd") = False Then
                    ' ValidaFecha gets the full yyyyMMdd format here. FechaValida later checks the
                    ' same value with the same message, so one bad date can be reported twice.
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & ": Fecha Comprobante:(" & Formato606.FECHA_NCF & "),NO Valida")
                    activarContinue = True
                End If


                ' Any blank or unreadable field above ends the whole validation. The remaining
                ' lines, the record-count check and the totals are all skipped. The checks below
                ' take Substring of NCF and FECHA_NCF and need these fields present.
                If activarContinue = True Then
                    Exit Sub
                End If

                ' The line RNC is passed untrimmed. For identification types 1 and 2, RncValido
                ' runs again further down, so a bad RNC can produce two messages.
                If RncValido(Formato606.RNC, True) = False Then
                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":RNC/Cédula: (" & Formato606.RNC & "), NO es válido ")
                End If


                ' CChar passes only the first character of the identification type.
                If TipoIdentificacionValido(CChar(Formato606.TIPO_IDENTFICACION), "-1-") = False Then
                    ' This check comes after the required-field exit. It reports a numeric type
                    ' that TipoIdentificacionValido rejects for the -1- argument.
                    Msg("Detalle: Linea " & ": " & CStr(Me.plinea) & ":Tipo Identificacion : (" & Formato606.TIPO_IDENTFICACION & "), No válido")
                End If

                ' TipoBienesServicios_606_newLayout receives the goods or services type as copied,
                ' spaces included.
                If TipoBienesServicios_606_newLayout(Formato606.TIPO_BIENES_SERVICIOS) = False Then
                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":Tipo Bienes y Servicios:(" & Formato606.TIPO_BIENES_SERVICIOS & "), NO es válido ")
                End If


                ' The first letter of the NCF decides which cut-off applies to its voucher month.
                ' "B" must be on or after PeriodoNuevoTipo, and "E" on or after
                ' PeriodoTipoENCFs. Any other prefix must be before PeriodoNuevoTipo, and
                ' once the declared period reaches that cut-off such a line also needs a payment
                ' date. The yyyyMM of the voucher date is compared as a number, so 20190315
                ' becomes 201903.
                If Formato606.NCF.Substring(0, 1).ToUpper() = "B" Then

                    ' The message quotes the typed Periodo, not the voucher month that failed the
                    ' test.
                    If Convert.ToInt64(Formato606.FECHA_NCF.Substring(0, 6)) < PeriodoNuevoTipo Then
                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF NO válido para este periodo: " & Periodo)
                    End If

                ElseIf Formato606.NCF.Substring(0, 1).ToUpper() = "E" Then

                    ' Same test for an e-NCF, made against PeriodoTipoENCFs instead of
                    ' PeriodoNuevoTipo.
                    If Convert.ToInt64(Formato606.FECHA_NCF.Substring(0, 6)) < PeriodoTipoENCFs Then
                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "e-NCF NO válido para este periodo: " & Periodo)
                    End If

                Else

                    If String.IsNullOrEmpty(Formato606.FECHA_NCF) Then
                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "FECHA NCF NO puede ser en blanco")
                    Else
                        ' The test is reversed here: an NCF with another prefix whose voucher
                        ' month is the PeriodoNuevoTipo month or later is reported.
                        If Convert.ToInt64(Formato606.FECHA_NCF.Substring(0, 6)) >= PeriodoNuevoTipo Then
                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF NO válido para este periodo: " & Periodo)
                        Else
                            ' This test uses the typed Periodo, not the header period or the
                            ' voucher month. CType throws on non-numeric text, though CDbl on the
                            ' same value in the header checks would already have thrown.
                            If CType(Periodo, Integer) >= PeriodoNuevoTipo Then
                                If String.IsNullOrEmpty(Formato606.FECHA_PAGO_STR) Then
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF NO válido para este periodo: " & Periodo)
                                End If
                            End If
                        End If
                    End If

                End If


                'VERIFICA SI SE REPITE EL NCF Y RNC DELIMITADO
                If ValidaNCF(strRncArchivo.Trim, Formato606.RNC.Trim, Formato606.NCF.Trim, 606, strMsgNCF, 1) = True Then
                    ' ValidaNCF receives the header RNC, the trimmed line RNC and NCF, the form
                    ' number 606 and 1. When it returns True, the text it left in strMsgNCF is
                    ' reported as is.
                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & strMsgNCF)
                End If

                ' This second date check calls FechaValida with no format argument.
                If FechaValida(Formato606.FECHA_NCF) = False Then
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & ": Fecha Comprobante:(" & Formato606.FECHA_NCF & "),NO Valida")
                End If

                'VALIDA EL CAMPO TIPO IDENTIFICACION DE DOCUMENTO

                If Trim(Formato606.TIPO_IDENTFICACION) = "" Then
                    Msg("Detalle:" & "Tipo de Identificación:(" & Formato606.TIPO_IDENTFICACION & "), NO es válido")
                Else
                    ' A width of 1 means only a single-digit type passes, so 10 is rejected here
                    ' even though IsNumeric accepted it.
                    If Not NumeroValido(Formato606.TIPO_IDENTFICACION, 1, False, False) Then
                        Msg("Detalle:" & "Tipo de Identificación:(" & Formato606.TIPO_IDENTFICACION & "), NO es un numero válido")
                    Else

                        ' Types 1 and 2 are checked against the RNC or cédula format. Type 3 is
                        ' checked as a passport for special characters.
                        If T_Identif(CInt(Formato606.TIPO_IDENTFICACION), False) = True Then

                            ' CDbl sends 1 and 2 into the RNC or cédula branch and 3 into the
                            ' passport branch. Any other type that T_Identif accepts gets neither
                            ' identification check but still has its NCF checked below.
                            If CDbl(Formato606.TIPO_IDENTFICACION) < 3 And CDbl(Formato606.TIPO_IDENTFICACION) > 0 Then

                                ' CChar passes the one-digit type, and whatever _strMensajeSalida
                                ' then holds opens the message.
                                If TipoIdentificacionValido_2(CChar(Formato606.TIPO_IDENTFICACION), Formato606.RNC, _strMensajeSalida) = False Then
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ": " & _strMensajeSalida & ": (" & Formato606.RNC & "), NO es válido para el Tipo de Identificación (" & Formato606.TIPO_IDENTFICACION & ")")
                                End If

                                If RncValido(Formato606.RNC, True) = False Then
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":RNC/Cédula: (" & Formato606.RNC & "), NO es válido ")
                                End If
                            ElseIf CDbl(Formato606.TIPO_IDENTFICACION) = 3 Then
                                ' Valida_CaracEspe receives the passport text and True.
                                If Valida_CaracEspe(Formato606.RNC, True) = False Then
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":El Pasaporte: (" & Formato606.RNC & "), es invalido")
                                End If
                            End If

                            ' Every voucher-type branch below sits inside this test. When it
                            ' fails, TIPO_COMPROBANTE is not set for this line and only the NCF
                            ' message at the end of this branch is added.
                            If Valida_Caracteres(Formato606.NCF) = True Then

                                ' The prefix is read in upper case, so b and B take the same
                                ' branch.
                                If Formato606.NCF.Substring(0, 1).ToUpper() = "B" Then
                                    ' For a "B" NCF the type is the two characters after the
                                    ' prefix, so "B0100000001" gives 1.
                                    Formato606.TIPO_COMPROBANTE = Val(Mid(Formato606.NCF, 2, 2))
                                    ' A modified NCF is checked for repeats with the same
                                    ' ValidaNCF call as the NCF. Replace renames every occurrence
                                    ' of NCF in the returned text, so the message names the
                                    ' modified voucher.
                                    If Not String.IsNullOrEmpty(Formato606.NCF_MODIFICADO) Then
                                        If ValidaNCF(strRncArchivo.Trim, Formato606.RNC.Trim, Formato606.NCF_MODIFICADO.Trim, 606, strMsgNCF, 1) = True Then
                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & Replace(strMsgNCF, "NCF", "NCF MODIFICADO"))
                                        End If
                                    End If

                                    ' Types 3 and 4 must name the voucher they modify. The
                                    ' modified voucher may not be of types 2, 3, 4 or 13, and it
                                    ' may not be an e-NCF.
                                    If (Formato606.TIPO_COMPROBANTE = 3 Or Formato606.TIPO_COMPROBANTE = 4) Then
                                        ' A blank modified NCF on a type 3 or 4 voucher is
                                        ' reported, and none of the structure checks below run.
                                        If String.IsNullOrEmpty(Formato606.NCF_MODIFICADO) Then
                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado o Factura, NO puede estar en blanco")
                                        Else

                                            If Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "B" Then

                                                If Not Trim(Formato606.NCF_MODIFICADO) = String.Empty Then
                                                    If Valida_Caracteres(Formato606.NCF_MODIFICADO) Then
                                                        ' Substring(1, 2) takes the two characters after the
                                                        ' prefix, so a modified NCF starting B02 gives 2 and
                                                        ' is reported.
                                                        If CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 2 Then
                                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF_MODIFICADO & "), NO es válido para este formato de envío")
                                                        End If
                                                        ' Only an 11-character B modified NCF goes on to the
                                                        ' check against types 3, 4 and 13. A shorter or
                                                        ' longer one skips it.
                                                        If Formato606.NCF_MODIFICADO.Trim.Length = 11 Then
                                                            If Not Valida_Caracteres(Formato606.NCF_MODIFICADO) Then
                                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                            Else
                                                                ' Example: B0400000001 gives 4 and is reported as a
                                                                ' type that may not be modified.
                                                                If (CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 3) Or (CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 4) Or (CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 13) Then
                                                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & (Formato606.NCF_MODIFICADO.Substring(1, 2)) & "), NO es válido ")
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        ' No se valida la estructura porque esta mala, el mensaje se emitio sobre la estructura
                                                    End If

                                                    ' ValidaTIPONCF gets the two characters as text,
                                                    ' such as 03, and runs whether or not
                                                    ' Valida_Caracteres passed.
                                                    If ValidaTIPONCF(Formato606.NCF_MODIFICADO.Substring(1, 2)) = False Then
                                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                    End If

                                                Else

                                                End If

                                            Else
                                                ' A type 3 or 4 B voucher may not modify an e-NCF.
                                                ' The message quotes the voucher's own NCF, not the
                                                ' modified one.
                                                If Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E" Then
                                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF & "), Tipo de Nota de Crédito no puede afectar un Número de Comprobante Fiscal Electrónico (e-NCF)")
                                                Else
                                                    ' A modified NCF with neither a B nor an E prefix
                                                    ' has its type read at zero-based offsets 9 and 10,
                                                    ' not just after the prefix.
                                                    If Formato606.NCF_MODIFICADO.Trim > "" Then
                                                        If Valida_Caracteres(Formato606.NCF_MODIFICADO) Then
                                                            ' Same type 2 test as for a B modified NCF, read at
                                                            ' offset 9.
                                                            If CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 2 Then
                                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF_MODIFICADO & "), NO es válido para este formato de envío ")
                                                            End If
                                                            ' Only a 19-character modified NCF goes on to the
                                                            ' check against types 3, 4 and 13.
                                                            If Formato606.NCF_MODIFICADO.Trim.Length = 19 Then
                                                                If Not Valida_Caracteres(Formato606.NCF_MODIFICADO) Then
                                                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                                Else
                                                                    If (CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 3) Or (CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 4) Or (CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 13) Then
                                                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & (Formato606.NCF_MODIFICADO.Substring(9, 2)) & "), NO es válido ")
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            ' No se valida la estructura porque esta mala, el mensaje se emitio sobre la estructura
                                                        End If

                                                        ' The offset-9 type goes to ValidaTIPONCF whatever
                                                        ' the length of the modified NCF.
                                                        If ValidaTIPONCF(Formato606.NCF_MODIFICADO.Substring(9, 2)) = False Then
                                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                        End If

                                                    End If

                                                End If
                                            End If

                                        End If
                                    End If

                                Else

                                    ' Reached for an NCF that passed Valida_Caracteres and does
                                    ' not start with B.
                                    If Formato606.NCF.Substring(0, 1).ToUpper() = "E" Then

                                        ' For an e-NCF the type also follows the prefix, so
                                        ' "E310000000001" gives 31. An e-NCF shorter than 13
                                        ' characters is reported.
                                        Formato606.TIPO_COMPROBANTE = Val(Mid(Formato606.NCF, 2, 2))

                                        ' An e-NCF of 13 or more characters passes this length
                                        ' test.
                                        If Formato606.NCF.Length < 13 Then
                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Estructura de e-NCF no válido")
                                        End If

                                        ' The modified NCF of an e-NCF line is checked for repeats
                                        ' as in the B case, with NCF renamed in the message.
                                        If Not String.IsNullOrEmpty(Formato606.NCF_MODIFICADO) Then
                                            If ValidaNCF(strRncArchivo.Trim, Formato606.RNC.Trim, Formato606.NCF_MODIFICADO.Trim, 606, strMsgNCF, 1) = True Then
                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & Replace(strMsgNCF, "NCF", "NCF MODIFICADO"))
                                            End If
                                        End If


                                        ' Types 33 and 34 must name the voucher they modify. An
                                        ' "E" modified voucher must have 13 or more characters and
                                        ' be of type 31, 33, 44 or 45. A "B" modified voucher may
                                        ' not be of type 2, 4, 12 or 13.
                                        If Formato606.TIPO_COMPROBANTE = 33 Or Formato606.TIPO_COMPROBANTE = 34 Then

                                            ' An e-NCF of type 33 or 34 with no modified NCF is
                                            ' reported, and the structure checks below are
                                            ' skipped.
                                            If String.IsNullOrEmpty(Formato606.NCF_MODIFICADO.Trim) Then
                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado o Factura, NO puede estar en blanco")
                                            Else

                                                ' A modified NCF with a B or E prefix has its type
                                                ' in the two characters after the prefix. Any other
                                                ' prefix is handled in the Else branch, which reads
                                                ' offset 9.
                                                If Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E" Or Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "B" Then

                                                    ' Un e-NCF modificado debe tener 13 posiciones y ser de tipo 31, 33, 44 o 45
                                                    If Not (Formato606.NCF_MODIFICADO.Length >= 13 OrElse Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper <> "E") OrElse
                                                        (Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E" AndAlso InStr("31,33,44,45", Formato606.NCF_MODIFICADO.Substring(1, 2), CompareMethod.Text) = 0) Then
                                                        ' Tracing the condition: E310000000001 has 13
                                                        ' characters and type 31, so both parts are False
                                                        ' and nothing is reported. E320000000001 fails the
                                                        ' type list, and E3100 fails the length. A B
                                                        ' modified NCF makes both parts False, so this
                                                        ' message is never raised for it.
                                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Estructura de e-NCF o Documento Modificado, no válido")
                                                    End If

                                                    If (Formato606.NCF_MODIFICADO.Trim <> String.Empty) Then
                                                        If Valida_Caracteres(Formato606.NCF_MODIFICADO) Then

                                                            ' A modified type of 2 is reported for either
                                                            ' prefix. IIf names it e-NCF or NCF from the first
                                                            ' letter.
                                                            If CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 2 Then
                                                                Msg(String.Format("Detalle:" & "Linea: " & CStr(Me.plinea) & ":{0}: (" & Formato606.NCF_MODIFICADO & "), NO es válido ", IIf(Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E", "e-NCF", "NCF")))
                                                            End If

                                                            'Formato B01  1234567890
                                                            If Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper() = "B" And Formato606.NCF_MODIFICADO.Trim.Length = 11 OrElse
                                                            Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper() = "E" And Formato606.NCF_MODIFICADO.Trim.Length = 13 Then

                                                                ' And binds tighter than OrElse, so the test above
                                                                ' reads as a B of 11 characters or an E of 13. Any
                                                                ' other length skips the type list check.
                                                                If Not Valida_Caracteres(Formato606.NCF_MODIFICADO) Then
                                                                    Msg(String.Format("Detalle:" & "Linea: " & CStr(Me.plinea) & ":{0}: (" & Formato606.NCF_MODIFICADO & "), NO es válido ", IIf(Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E", "e-NCF", "NCF")))
                                                                Else
                                                                    ' An E modified voucher must be type 31, 33, 44 or
                                                                    ' 45, and a B one may not be 2, 4, 12 or 13.
                                                                    ' Example: B1200000001 gives 12 and is reported,
                                                                    ' while E450000000001 gives 45 and passes.
                                                                    If (Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E" And Not (CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 31 Or CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 33 Or CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 44 Or CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 45)) Or
                                                                        (Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "B" And (CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 2 Or CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 4 Or CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 12 Or CDbl(Formato606.NCF_MODIFICADO.Substring(1, 2)) = 13)) Then
                                                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & (Formato606.NCF_MODIFICADO.Substring(1, 2)) & "), NO es válido ")
                                                                    End If
                                                                End If

                                                            End If

                                                        Else
                                                            ' No valida la estructura porque no está bien formada
                                                        End If

                                                        ' ValidaTIPONCF gets the two characters after the
                                                        ' prefix for both B and E modified NCFs.
                                                        If ValidaTIPONCF(Formato606.NCF_MODIFICADO.Substring(1, 2)) = False Then
                                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                        End If

                                                    End If

                                                Else

                                                    If (Formato606.NCF_MODIFICADO.Trim > "") Then

                                                        ' The type digits sit at offset 9 in a 19-character
                                                        ' NCF and at offset 1 otherwise. The first check
                                                        ' reads offset 9, and the list check below reads
                                                        ' offset 1 unless the length is 19.
                                                        Dim PosNumerosNcfModificado As Integer = 9

                                                        ' The first type 2 check reads offset 9 because
                                                        ' PosNumerosNcfModificado still holds its starting
                                                        ' value.
                                                        If Valida_Caracteres(Formato606.NCF_MODIFICADO) Then

                                                            If CDbl(Formato606.NCF_MODIFICADO.Substring(PosNumerosNcfModificado, 2)) = 2 Then
                                                                Msg(String.Format("Detalle:" & "Linea: " & CStr(Me.plinea) & ":{0}: (" & Formato606.NCF_MODIFICADO & "), NO es válido ", IIf(Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E", "e-NCF", "NCF")))
                                                            End If

                                                            PosNumerosNcfModificado = 1

                                                            If Formato606.NCF_MODIFICADO.Trim.Length = 19 Then

                                                                PosNumerosNcfModificado = 9

                                                                If Not Valida_Caracteres(Formato606.NCF_MODIFICADO) Then
                                                                    Msg(String.Format("Detalle:" & "Linea: " & CStr(Me.plinea) & ":{0}: (" & Formato606.NCF_MODIFICADO & "), NO es válido ", IIf(Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E", "e-NCF", "NCF")))
                                                                End If
                                                            End If

                                                            ' InStr searches the text 02,04,12,13 for the two
                                                            ' characters. For a pair of digits, only 02, 04, 12
                                                            ' and 13 are found, so a single digit padded with
                                                            ' another character does not match.
                                                            If InStr("02,04,12,13", Formato606.NCF_MODIFICADO.Substring(PosNumerosNcfModificado, 2), CompareMethod.Text) <> 0 Then
                                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & (Formato606.NCF_MODIFICADO.Substring(PosNumerosNcfModificado, 2)) & "), NO es válido ")
                                                            End If

                                                        End If

                                                    End If

                                                    ' This ValidaTIPONCF call reads offset 9 even when
                                                    ' the list check above used offset 1.
                                                    If ValidaTIPONCF(Formato606.NCF_MODIFICADO.Substring(9, 2)) = False Then
                                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                    End If

                                                End If
                                            End If

                                        End If

                                    Else

                                        ' For an NCF that starts with neither "B" nor "E", the
                                        ' voucher type is read from characters 9 and 10, not from
                                        ' characters 1 and 2.
                                        Formato606.TIPO_COMPROBANTE = Val(Mid(Formato606.NCF, 10, 2))

                                        ' Trim > "" is True for any non-blank modified NCF.
                                        If (Formato606.NCF_MODIFICADO.Trim > "") Then

                                            If ValidaNCF(strRncArchivo.Trim, Formato606.RNC.Trim, Formato606.NCF_MODIFICADO.Trim, 606, strMsgNCF, 1) = True Then
                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & Replace(strMsgNCF, "NCF", "NCF MODIFICADO"))
                                            End If

                                            If (Formato606.TIPO_COMPROBANTE = 3 Or _
                                            Formato606.TIPO_COMPROBANTE = 4) Then
                                                If Valida_Caracteres(Formato606.NCF_MODIFICADO) Then

                                                    ' As in the B branch, the message quotes the
                                                    ' voucher's own NCF.
                                                    If Formato606.NCF_MODIFICADO.Substring(0, 1).ToUpper = "E" Then
                                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & Formato606.NCF & "), Tipo de Nota de Crédito no puede afectar un Número de Comprobante Fiscal Electrónico (e-NCF)")
                                                    End If

                                                    ' Here the type is read at offset 9 whatever the
                                                    ' modified NCF's prefix.
                                                    If CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 2 Then
                                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                    End If
                                                    ' Only a 19-character modified NCF reaches the check
                                                    ' against types 3, 4 and 13.
                                                    If Formato606.NCF_MODIFICADO.Trim.Length = 19 Then
                                                        If Not Valida_Caracteres(Formato606.NCF_MODIFICADO) Then
                                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                                        Else
                                                            If (CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 3) Or (CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 4) Or (CDbl(Formato606.NCF_MODIFICADO.Substring(9, 2)) = 13) Then
                                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & (Formato606.NCF_MODIFICADO.Substring(9, 2)) & "), NO es válido ")
                                                            End If
                                                        End If
                                                    End If
                                                Else

                                                End If
                                            End If
                                            ' This check runs for any non-blank modified NCF on
                                            ' this path, not only for types 3 and 4.
                                            If ValidaTIPONCF(Formato606.NCF_MODIFICADO.Substring(9, 2)) = False Then
                                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado: (" & Formato606.NCF_MODIFICADO & "), NO es válido ")
                                            End If
                                        ElseIf (Formato606.TIPO_COMPROBANTE = 3 Or Formato606.TIPO_COMPROBANTE = 4) Then
                                            ' A type 3 or 4 voucher with a blank modified NCF is
                                            ' reported here.
                                            Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante Modificado o Factura, NO puede estar en blanco")
                                        End If
                                    End If
                                End If
                                ' The type goes in as CStr of the number, so B01 is passed as 1.
                                ' The modified-NCF calls above pass two characters such as 03.
                                If ValidaTIPONCF(CStr(Formato606.TIPO_COMPROBANTE)) = False Then
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante: (" & Formato606.NCF & "), NO es válido ")
                                End If

                                ' Type 2 is rejected for the voucher itself, as well as being
                                ' rejected as a modified type above.
                                If Formato606.TIPO_COMPROBANTE = 2 Then
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF & "), NO es válido ")
                                End If

                                ' Type 11 requires an 11-character identification on the line.
                                If Formato606.TIPO_COMPROBANTE = 11 And (Not Formato606.RNC.Length = 11) Then
                                    ' The RNC length is taken untrimmed, so spaces count toward
                                    ' the 11 characters.
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Debe ingresar una cédula: (" & Formato606.NCF & "), para este tipo de comprobante")
                                End If

                                ' Type 12 is rejected outright, with the same text as a failed
                                ' ValidaTIPONCF.
                                If Formato606.TIPO_COMPROBANTE = 12 Then '  (DCMT) Documento comercial o equivalente
                                    Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante: (" & Formato606.NCF & "), NO es válido ")
                                End If

                                'Se agrega el e-NCF Electrónico para Gastos Menores (43)
                                If Formato606.TIPO_COMPROBANTE = 13 Or Formato606.TIPO_COMPROBANTE = 43 Then

                                    ' Any positive ITBIS Facturado is reported for these two
                                    ' types.
                                    If CDoble(Formato606.ITBIS_FACTURADO) > 0 Then
                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante: (" & Formato606.NCF & "), NO puede contener ITBIS")
                                    End If

                                    ' The line RNC must match the RncCedula passed in exactly,
                                    ' spaces included.
                                    If Not Formato606.RNC = RncCedula Then
                                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "Tipo de Comprobante: (" & Formato606.NCF & "), NO puede contener RNC distinto a quien reporta")
                                    End If

                                End If

                            Else
                                Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & "NCF: (" & Formato606.NCF & "), NO es válido ")
                            End If

                        End If

                    End If
                End If

                ' Only types 3, 4, 33 and 34 may carry a modified NCF.
                If Not ((Formato606.TIPO_COMPROBANTE = 3 Or Formato606.TIPO_COMPROBANTE = 4) Or (Formato606.TIPO_COMPROBANTE = 33 Or Formato606.TIPO_COMPROBANTE = 34)) Then
                    ' TIPO_COMPROBANTE here is whatever the branches above set. For any other
                    ' type, a modified NCF of any length is reported.
                    If Formato606.NCF_MODIFICADO.Trim.Length > 0 Then
                        Msg("Detalle:" & "Linea: " & CStr(Me.plinea) & ":" & _
                          "Tipo de Comprobante: (" & Formato606.NCF & "), No permitido para enviar NCF MODIFICADO (" & Formato606.NCF_MODIFICADO & ")")
                    End If
                End If

                ' A blank goods or services type skips the month checks entirely.
                If Trim(Formato606.TIPO_BIENES_SERVICIOS) = "" Then

                Else
                    ' Goods or services type 11 is exempt from the period-month checks. For other
                    ' types, when the voucher month differs from the period, a payment date is
                    ' required. If the payment date is not all zeros, it must fall in the period
                    ' and the line must carry retained ITBIS or income-tax retention.
                    If Trim(Formato606.TIPO_BIENES_SERVICIOS) <> "11" Then
                        If Not String.IsNullOrEmpty(Formato606.FECHA_NCF) Then
                            ' Text comparison of the voucher's yyyyMM with the header period. Any
                            ' difference opens the payment-date checks.
                            If Formato606.FECHA_NCF.Substring(0, 6) <> strPeriodoArchivo Then
                                If Not String.IsNullOrEmpty(Formato606.FECHA_PAGO_STR) Then
                                    ' Removing every "0" leaves nothing for "00000000", so an
                                    ' all-zero payment date is treated the same as an absent one.
                                    If Formato606.FECHA_PAGO_STR.Replace("0", "").Trim.Length > 0 Then
                                        ' The payment month must equal the header period. Being
                                        ' present is not enough.
                                        If Formato606.FECHA_PAGO_STR.Substring(0, 6) <> strPeriodoArchivo Then
                                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & ": El Ańo/Mes de Fecha Pago:(" & Formato606.FECHA_PAGO_STR & "),Es Diferente Al Periodo (" & strPeriodoArchivo & ")")
                                        Else
                                            ' A payment in the period passes only when retained
                                            ' ITBIS or income-tax retention is positive. Otherwise
                                            ' the line is reported as outside the declared period.
                                            If CDoble(Formato606.ITBIS_RETENIDO) > 0 Or CDoble(Formato606.MONTO_RETENCION_RENTA) > 0 Then
                                            Else
                                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & ": NCF No corresponde al Periodo Declarado y NO tiene ITBIS Retenido o Retenciones de Renta")
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A voucher from another month with no payment date at all is
                                    ' reported here.
                                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & ": El Ańo/Mes de Fecha Comprobante:(" & Formato606.FECHA_NCF & "),Es Diferente Al Periodo (" & strPeriodoArchivo & ")")
                                End If

                                ' Equal-width yyyyMM strings sort by date as text, so a voucher
                                ' month of 202403 on a 202402 header is reported as later than the
                                ' period. This test runs whether or not a payment date was given.
                                If Formato606.FECHA_NCF.Substring(0, 6) > strPeriodoArchivo Then
                                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & ": El Ańo/Mes de Fecha Comprobante:(" & Formato606.FECHA_NCF & "), No puede ser mayor al Periodo (" & strPeriodoArchivo & ")")
                                End If
                            End If

                        End If
                    End If
                End If

                ' The same all-zero rule applies here. A payment date made only of zeros skips the
                ' FechaValida check.
                If (Formato606.FECHA_PAGO_STR.Replace("0", "").Trim.Length > 0 And FechaValida(Formato606.FECHA_PAGO_STR) = False) Then
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & ": Fecha Pago:(" & Formato606.FECHA_PAGO_STR & "),NO Valida")
                End If


                'VALIDA LOS DEMAS CAMPOS DEL DETALLE DEL 606

                'VALIDA ITBIS FACTURADO
                If Not String.IsNullOrEmpty(Formato606.ITBIS_FACTURADO) Then
                    ' A blank ITBIS Facturado skips this check.
                    If NumeroValido(Formato606.ITBIS_FACTURADO, 12, False, False) = False Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS Facturado:(" & Formato606.ITBIS_FACTURADO & "), NO válido")
                    End If
                End If

                ' Only lines whose voucher month equals the declared period feed the totals. Types
                ' 4 and 34 are subtracted here: their ITBIS, retention, advance, cost and
                ' proportional amounts are negated, and their invoiced amounts are set aside to be
                ' subtracted after the loop. Every other type adds only its ITBIS Facturado here.
                ' Its remaining amounts are added in the field checks below, which skip 4 and 34
                ' so nothing is counted twice.
                If Formato606.FECHA_NCF.Substring(0, 6) = strPeriodoArchivo Then

                    If Formato606.TIPO_COMPROBANTE = 4 Or Formato606.TIPO_COMPROBANTE = 34 Then

                        ' Example: ITBIS Facturado of 36.00 on a type 4 line becomes -36.00 and
                        ' lowers both ITBIS totals by that amount.
                        Dim ITBIS_FACTURADO_ As Decimal = CDoble(Formato606.ITBIS_FACTURADO) * -1

                        dItbisFacturadoL = dItbisFacturadoL + ITBIS_FACTURADO_

                        dItbis1L = dItbis1L + ITBIS_FACTURADO_

                        ' The retention, advance, cost and proportional amounts of these types are
                        ' subtracted only here. The field checks further down skip types 4 and 34
                        ' when adding, so each amount is counted once.
                        dItbisRetenido1L = dItbisRetenido1L + (CDoble(Formato606.ITBIS_RETENIDO) * -1)

                        dItbisAdelantarL = dItbisAdelantarL + (CDoble(Formato606.ITBIS_POR_ADELANTAR) * -1)

                        dItbisCostoL = dItbisCostoL + (CDoble(Formato606.ITBIS_LLEVADO_AL_COSTO) * -1)

                        dMontoRetencionRenta = dMontoRetencionRenta + (CDoble(Formato606.MONTO_RETENCION_RENTA) * -1)

                        dItbisProporcionL = dItbisProporcionL + (CDoble(Formato606.PROPORCION_ITBIS) * -1)

                        ' Invoiced, services and goods amounts are stored as positive values and
                        ' subtracted from the running totals after the loop.
                        dtotMontoFactL = dtotMontoFactL + CDoble(Formato606.TOTAL_MONTO_FACTURADO)
                        dtotMontoServiciosL = dtotMontoServiciosL + CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS)
                        dtotMontoBienesL = dtotMontoBienesL + CDoble(Formato606.MONTO_FACTURADO_BIENES)

                    Else
                        dItbisFacturadoL = dItbisFacturadoL + CDoble(Formato606.ITBIS_FACTURADO)

                        dItbis1L = dItbis1L + CDoble(Formato606.ITBIS_FACTURADO)

                    End If
                End If

                ' With no real payment date, no retention amount or retention type is accepted.
                ' With a payment date, it may not precede the voucher date. Both are yyyyMMdd
                ' strings of the same width, so comparing them as text orders them by date:
                ' "20240105" < "20240110".
                If Formato606.FECHA_PAGO_STR.Replace("0", "").Trim.Length = 0 Then
                    ' A payment date that is blank or all zeros cannot carry an income-tax
                    ' retention amount.
                    If CDoble(Formato606.MONTO_RETENCION_RENTA) > 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Retención Renta debe contener una Fecha de Pago")
                    End If
                    ' Any retention type above 0 also needs a real payment date.
                    If CDoble(Formato606.TIPO_RETENCION_EN_ISR) > 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Tipo Retención en ISR debe contener una Fecha de Pago")
                    End If
                Else
                    If Formato606.FECHA_PAGO_STR < Formato606.FECHA_NCF Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Fecha de Pago no puede ser menor a la fecha de comprobante")
                    End If

                    ' These service-retention rules apply only when the header RNC has 9
                    ' characters and the supplier identification type is 2.
                    If strRncArchivo.Length = 9 Then
                        ' A supplier with identification type 2 and services above zero must show
                        ' a retention type, and for periods up to 202606 a retention amount too.
                        If Val(Formato606.TIPO_IDENTFICACION) = 2 And CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) > 0 Then
                            ' The non-zero retention amount is required only for periods up to and
                            ' including 202606. Later periods are handled by the check after the
                            ' retention-type checks.
                            If CDoble(strPeriodoArchivo) <= 202606 AndAlso CDoble(Formato606.MONTO_RETENCION_RENTA) = 0 Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Retención Renta debe contener un valor mayor a 0.00")
                            End If

                            ' The retention-type requirement has no period limit.
                            If CDoble(Formato606.TIPO_RETENCION_EN_ISR) = 0 Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Tipo Retención en ISR debe contener un valor mayor a 0.00")
                            End If

                        End If

                        ' For types 7 and 9 the base is the total invoiced, so a retention amount
                        ' on a zero total is reported.
                        If CDoble(Formato606.TIPO_RETENCION_EN_ISR) = 7 Or CDoble(Formato606.TIPO_RETENCION_EN_ISR) = 9 Then
                            If Val(Formato606.TIPO_IDENTFICACION) = 2 And CDoble(Formato606.TOTAL_MONTO_FACTURADO) = 0 Then
                                If Not CDoble(Formato606.MONTO_RETENCION_RENTA) = 0 Then
                                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Facturado en Bienes o Servicios debe contener un valor mayor a 0.00")
                                End If
                            End If
                        Else
                            ' For other types the base is services, so a retention amount with
                            ' zero services is reported.
                            If Val(Formato606.TIPO_IDENTFICACION) = 2 And CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) = 0 Then
                                If Not CDoble(Formato606.MONTO_RETENCION_RENTA) = 0 Then
                                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Facturado en Servicios debe contener un valor mayor a 0.00")
                                End If
                            End If
                        End If
                    End If
                End If

                If CDoble(Formato606.MONTO_RETENCION_RENTA) > 0 Then
                    If strRncArchivo.Length = 9 Then
                        If CDoble(Formato606.TIPO_RETENCION_EN_ISR) <> 7 And CDoble(Formato606.TIPO_RETENCION_EN_ISR) <> 9 Then
                            ' Reported only when all three are missing at once: no real payment
                            ' date, an identification type other than 2, and zero services. If any
                            ' one of them is present, this message does not appear.
                            If Formato606.FECHA_PAGO_STR.Replace("0", "").Trim.Length = 0 And Integer.Parse(Formato606.TIPO_IDENTFICACION) <> 2 And CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) = 0 Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Retención debe de tener valor los campos FECHA PAGO, MONTO FACTURADO EN SERVICIOS y TIPO IDENTIFICACION = 2")
                            End If
                        End If
                    End If
                End If

                If Val(Formato606.TIPO_RETENCION_EN_ISR) > 0 Then
                    If strRncArchivo.Length = 9 Then
                        If CDoble(Formato606.TIPO_RETENCION_EN_ISR) <> 7 And CDoble(Formato606.TIPO_RETENCION_EN_ISR) <> 9 Then
                            ' Same three-way test as for the retention amount, triggered here by a
                            ' positive retention type.
                            If Formato606.FECHA_PAGO_STR.Replace("0", "").Trim.Length = 0 And Integer.Parse(Formato606.TIPO_IDENTFICACION) <> 2 And CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) = 0 Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Tipo Retención en ISR debe incluir valor en los campos: FECHA PAGO, MONTO FACTURADO EN SERVICIOS y TIPO IDENTIFICACION = 2")
                            End If
                        End If
                    End If
                End If

                ' The pairing works both ways: an amount needs a type here, and a type needs an
                ' amount in the period checks below.
                If (CDoble(Formato606.MONTO_RETENCION_RENTA) > 0 And CDoble(Formato606.TIPO_RETENCION_EN_ISR) = 0) Then
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Retencion Renta debe incluir el Tipo Retención en ISR.")
                End If

                If CDoble(strPeriodoArchivo) > 202606 Then

                    ' For periods after 202606 a retention type with no retention amount is
                    ' reported. The one exception is type 7 on an e-NCF of type 45 that has a
                    ' payment date. Both parts of the OrElse must be true to skip the check.
                    If Not ((Formato606.NCF.Substring(0, 1).ToUpper = "E") AndAlso (Formato606.TIPO_COMPROBANTE = 45) AndAlso (Formato606.FECHA_PAGO_STR.Replace("0", "").Trim.Length > 0)) OrElse Not (CDoble(Formato606.TIPO_RETENCION_EN_ISR) = 7) Then
                        ' Example: for a period after 202606, type 7 with no amount on
                        ' E450000000001 with a real payment date skips this check, while the same
                        ' line on a B voucher is reported.
                        If CDoble(Formato606.TIPO_RETENCION_EN_ISR) > 0 And CDoble(Formato606.MONTO_RETENCION_RENTA) = 0 Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Tipo Retención Renta debe incluir el Monto Retención Renta.")
                        End If
                    End If

                Else
                    ' Up to 202606 there is no exception, and every positive retention type needs
                    ' an amount.
                    If CDoble(Formato606.TIPO_RETENCION_EN_ISR) > 0 And CDoble(Formato606.MONTO_RETENCION_RENTA) = 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Tipo Retención Renta debe incluir el Monto Retencion Renta")
                    End If
                End If


                'valida reporte 606
                If Formato606.ITBIS_RETENIDO.Trim.Length = 0 Then
                    ' Here a payment date of zeros counts as present. Its first six characters are
                    ' 000000, which does not equal a real period, so such a line goes no further.
                    If Formato606.FECHA_PAGO_STR.Trim.Length > 0 And CDoble(Formato606.ITBIS_FACTURADO) > 0 Then
                        If Formato606.FECHA_PAGO_STR.Substring(0, 6) = strPeriodoArchivo Then
                            If strRncArchivo.Length = 9 Then
                                ' With blank retained ITBIS and a payment in the period, a type 2
                                ' supplier of services whose voucher is from another month is
                                ' reported.
                                If Formato606.FECHA_NCF.Substring(0, 6) <> strPeriodoArchivo Then
                                    If CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) > 0 AndAlso CDbl(Formato606.TIPO_IDENTFICACION) = 2 Then
                                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " El ITBIS Retenido debe ser mayor o igual a 0.00.")
                                    End If
                                End If
                                ' Types 11 and 41 with blank retained ITBIS are reported whatever
                                ' the voucher month, once ITBIS Facturado is positive and the
                                ' payment falls in the period.
                                If Formato606.TIPO_COMPROBANTE = 11 Or Formato606.TIPO_COMPROBANTE = 41 Then
                                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " El ITBIS Retenido debe ser mayor o igual a 0.00.")
                                End If
                            End If
                        End If
                    End If
                Else
                    If Not NumeroValido(Formato606.ITBIS_RETENIDO, 12, False, False) Then
                        If String.IsNullOrEmpty(Formato606.ITBIS_RETENIDO) Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & "ITBIS Retenido: NO puede estar en blanco")
                        Else
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & "ITBIS Retenido:(" & Formato606.ITBIS_RETENIDO & "), Numero NO válido")
                        End If
                    Else
                        ' Retained ITBIS requires billed ITBIS and a payment date, and may not
                        ' exceed the billed ITBIS.
                        If CDoble(Formato606.ITBIS_RETENIDO) > 0 Then
                            ' Example: retained 18.00 with ITBIS Facturado of 0 is reported here.
                            ' With ITBIS Facturado of 15.00 it is instead reported as larger than
                            ' the ITBIS billed.
                            If CDoble(Formato606.ITBIS_FACTURADO) = 0 Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Para tener ITBIS Retenido debe Especificar ITBIS Facturado ")
                            End If
                            ' Only a blank payment date is caught here. A date of zeros has a
                            ' trimmed length of 8 and passes.
                            If Formato606.FECHA_PAGO_STR.Trim.Length = 0 Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Si tiene ITBIS Retenido debe Especificar la Fecha de Pago")
                            End If
                            If CDoble(Formato606.ITBIS_RETENIDO) > CDoble(Formato606.ITBIS_FACTURADO) Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " El ITBIS Retenido no puede ser Mayor que el ITBIS Facturado ")
                            End If
                            If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                                ' Unlike the other ITBIS totals, retained ITBIS is added here
                                ' whatever the voucher month. Only types 4 and 34 are excluded.
                                dItbisRetenido1L = dItbisRetenido1L + CDoble(Formato606.ITBIS_RETENIDO)
                            End If
                        End If

                    End If

                End If

                ' Unlike services and goods, the total has no blank test first, so a blank total
                ' goes straight to NumeroValido.
                If Not NumeroValido(Formato606.TOTAL_MONTO_FACTURADO, 12, False, False) Then
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Facturado:(" & Formato606.TOTAL_MONTO_FACTURADO & "), Numero NO válido")
                Else
                    If Formato606.FECHA_NCF.Substring(0, 6) = strPeriodoArchivo Then
                        If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                            dTotalMontoFact = dTotalMontoFact + CDoble(Formato606.TOTAL_MONTO_FACTURADO)
                        End If
                    End If
                End If

                ' Services and goods are checked only when present. Their in-period sums feed the
                ' totals cross-check after the loop.
                If Not String.IsNullOrEmpty(Formato606.MONTO_FACTURADO_EN_SERVICIOS) Then
                    If Not NumeroValido(Formato606.MONTO_FACTURADO_EN_SERVICIOS, 12, False, False) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Facturado en Servicios:(" & Formato606.MONTO_FACTURADO_EN_SERVICIOS & "), Numero NO válido")
                    Else
                        If Formato606.FECHA_NCF.Substring(0, 6) = strPeriodoArchivo Then
                            If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                                dTotalMontoServicios = dTotalMontoServicios + CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS)
                            End If
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(Formato606.MONTO_FACTURADO_BIENES) Then
                    If Not NumeroValido(Formato606.MONTO_FACTURADO_BIENES, 12, False, False) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Facturado en Bienes:(" & Formato606.MONTO_FACTURADO_BIENES & "), Numero NO válido")
                    Else
                        If Formato606.FECHA_NCF.Substring(0, 6) = strPeriodoArchivo Then
                            If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                                dTotalMontoBienes = dTotalMontoBienes + CDoble(Formato606.MONTO_FACTURADO_BIENES)
                            End If
                        End If
                    End If
                End If

                ' Every line needs a non-zero amount in services or goods, or both.
                If CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) = 0 And CDoble(Formato606.MONTO_FACTURADO_BIENES) = 0 Then
                    ' The test uses the converted amounts, so 0.00 in both fields is reported the
                    ' same as 0.
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Debe colocar monto(s) en la(s) casilla(s) de Servicios y/o Bienes")
                End If

                ' A difference of up to 5 between the total and services plus goods is accepted.
                ' With a total of 1000.00 and services of 600.00, goods of 396.00 pass (difference
                ' 4) and 394.00 are reported (difference 6).
                If Math.Abs(CDoble(Formato606.TOTAL_MONTO_FACTURADO) - Math.Round(CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) + CDoble(Formato606.MONTO_FACTURADO_BIENES), 2)) > 5 Then
                    ' The sum of services and goods is rounded to cents before the difference is
                    ' taken. The total itself is not rounded.
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Facturado (" & Formato606.TOTAL_MONTO_FACTURADO & ") no coincide con la sumatoria de los campos Monto Facturado en Servicios (" & Formato606.MONTO_FACTURADO_EN_SERVICIOS & ") y Monto Facturado en Bienes (" & Formato606.MONTO_FACTURADO_BIENES & ").")
                End If

                If Not String.IsNullOrEmpty(Formato606.ITBIS_PERCIBIDO_COMPRAS) Then
                    If Not NumeroValido(Formato606.ITBIS_PERCIBIDO_COMPRAS, 12, False, False) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS percibido en Compras:(" & Formato606.ITBIS_PERCIBIDO_COMPRAS & "), Numero NO válido")
                    Else
                        If CDbl(Formato606.ITBIS_PERCIBIDO_COMPRAS) > 0 Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS percibido en Compras no debe contener valores")
                        End If
                        ' This total is not limited to the declared period either. Any positive
                        ' value is already reported as an error just above.
                        If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                            dItbisPercibidoCom = dItbisPercibidoCom + CDoble(Formato606.ITBIS_PERCIBIDO_COMPRAS)
                        End If

                    End If
                End If

                If Not String.IsNullOrEmpty(Formato606.ISR_PERCIBIDO_EN_COMPRA) Then
                    If Not NumeroValido(Formato606.ISR_PERCIBIDO_EN_COMPRA, 12, False, False) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ISR percibido en Compras:(" & Formato606.ISR_PERCIBIDO_EN_COMPRA & "), Numero NO válido")
                    Else
                        ' Same rule as perceived ITBIS: a positive amount is reported, yet still
                        ' summed for types other than 4 and 34, with no test of the voucher month.
                        If CDbl(Formato606.ISR_PERCIBIDO_EN_COMPRA) > 0 Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ISR percibido en Compras no debe contener valores")
                        End If
                        If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                            dIsrPercibidoCom = dIsrPercibidoCom + CDoble(Formato606.ISR_PERCIBIDO_EN_COMPRA)
                        End If
                    End If
                End If

                If Not String.IsNullOrEmpty(Formato606.ITBIS_POR_ADELANTAR) Then
                    If Not NumeroValido(Formato606.ITBIS_POR_ADELANTAR, 12, False, False) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS por Adelantar:(" & Formato606.ITBIS_POR_ADELANTAR & "), Numero NO válido")
                    Else
                        If CDoble(Formato606.ITBIS_POR_ADELANTAR) > 0 Then
                            ' An amount over ITBIS Facturado is reported and left out of the
                            ' advance total. An amount within it is added only for in-period
                            ' lines.
                            If CDoble(Formato606.ITBIS_POR_ADELANTAR) > CDoble(Formato606.ITBIS_FACTURADO) Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS por Adelantar no puede ser mayor al ITBIS Facturado")
                            Else
                                If Formato606.FECHA_NCF.Substring(0, 6) = strPeriodoArchivo Then
                                    If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                                        dItbisAdelantarL = dItbisAdelantarL + CDoble(Formato606.ITBIS_POR_ADELANTAR)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                'ITBIS sujeto a proporcionalidad (Art. 349)
                If NumeroValido(Formato606.PROPORCION_ITBIS, 12, False, False) = False Then
                    ' A value that fails NumeroValido is reported only when it is not blank.
                    If Not String.IsNullOrEmpty(Formato606.PROPORCION_ITBIS) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS sujeto a proporcionalidad:(" & Formato606.PROPORCION_ITBIS & "), Numero NO válido")
                    End If
                Else
                    If CDoble(Formato606.PROPORCION_ITBIS) > 0 Then
                        ' Same cap as for the advance: proportional ITBIS over ITBIS Facturado is
                        ' reported and not summed.
                        If CDoble(Formato606.PROPORCION_ITBIS) > CDoble(Formato606.ITBIS_FACTURADO) Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS sujeto a Proporcionalidad (Art. 349), no puede ser mayor al ITBIS Facturado")
                        Else
                            If Formato606.FECHA_NCF.Substring(0, 6) = strPeriodoArchivo Then
                                If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                                    dItbisProporcionL = dItbisProporcionL + CDoble(Formato606.PROPORCION_ITBIS)
                                End If
                            End If
                        End If
                    End If
                End If

                If NumeroValido(Formato606.ITBIS_LLEVADO_AL_COSTO, 12, False, False) = False Then
                    ' As with the proportional amount, a failing value is reported only when it is
                    ' not blank.
                    If Not String.IsNullOrEmpty(Formato606.ITBIS_LLEVADO_AL_COSTO) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS llevado al Costo:(" & Formato606.ITBIS_LLEVADO_AL_COSTO & "), Numero NO válido")
                    End If
                Else
                    If CDoble(Formato606.ITBIS_LLEVADO_AL_COSTO) > 0 Then
                        ' Example: a cost of 50.00 against ITBIS Facturado of 40.00 is reported
                        ' and not added to the cost total.
                        If CDoble(Formato606.ITBIS_LLEVADO_AL_COSTO) > CDoble(Formato606.ITBIS_FACTURADO) Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS llevado al costo no puede ser mayor al ITBIS Facturado")
                        Else
                            If Formato606.FECHA_NCF.Substring(0, 6) = strPeriodoArchivo Then
                                If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                                    dItbisCostoL = dItbisCostoL + CDoble(Formato606.ITBIS_LLEVADO_AL_COSTO)
                                End If
                            End If
                        End If
                    End If
                End If

                ' ITBIS por Adelantar must equal ITBIS Facturado minus ITBIS llevado al Costo, to
                ' the cent. For example, 180.00 billed with 30.00 taken to cost requires 150.00.
                ' Blank fields count as zero here.
                If Math.Round(CDoble(Formato606.ITBIS_POR_ADELANTAR), 2) <> Math.Round(CDoble(Formato606.ITBIS_FACTURADO) - CDoble(Formato606.ITBIS_LLEVADO_AL_COSTO), 2) Then
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS por Adelantar (" & Formato606.ITBIS_POR_ADELANTAR & ") no coincide con la diferencia entre los campos ITBIS Facturado (" & Formato606.ITBIS_FACTURADO & ") e ITBIS llevado al costo: (" & Formato606.ITBIS_LLEVADO_AL_COSTO & ")")
                End If

                'verifica tipo retencion ISR
                If Not String.IsNullOrEmpty(Formato606.TIPO_RETENCION_EN_ISR) Then
                    ' The retention type has at most two digits, and 0 skips the TipoRetencionISR
                    ' list check.
                    If NumeroValido(Formato606.TIPO_RETENCION_EN_ISR, 2, False, False) = False Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Tipo Retención en ISR:(" & Formato606.TIPO_RETENCION_EN_ISR & "), Numero NO válido")
                    Else
                        ' Val of 00 or 0 is 0, which skips the list check.
                        If Val(Formato606.TIPO_RETENCION_EN_ISR) <> 0 Then
                            ' CInt converts the validated text to the number TipoRetencionISR
                            ' receives.
                            If TipoRetencionISR(CInt(Formato606.TIPO_RETENCION_EN_ISR)) = False Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Tipo Retención en ISR:(" & Formato606.TIPO_RETENCION_EN_ISR & "), NO válido")
                            End If
                        End If
                    End If

                    ' Retencion de alquileres comerciales (09)
                    If CDbl(Formato606.TIPO_RETENCION_EN_ISR) = 9 Then
                        ' Compared as a number, so 02 and 2 both satisfy it.
                        If CDbl(Formato606.TIPO_BIENES_SERVICIOS) <> 2 Then
                            Msg($"Detalle:Linea: {plinea} Tipo de Bienes y Servicios debe ser (02 - GASTOS POR TRABAJOS, SUMINISTROS Y SERVICIOS) para este tipo de retención")
                        End If

                        ' Uses the type set from the NCF. The message quotes that number, not the
                        ' NCF.
                        If (Not Formato606.TIPO_COMPROBANTE = 11 And Not Formato606.TIPO_COMPROBANTE = 41) Then
                            Msg($"Detalle: Linea: {plinea} NCF ({Formato606.TIPO_COMPROBANTE}) debe ser tipo B11 o E41 para este tipo de retención.")
                        End If

                        ' Type 9 computes its retention cap from goods, so goods must be non-zero.
                        If (CDoble(Formato606.MONTO_FACTURADO_BIENES) = 0) Then
                            Msg($"Detalle: Linea: {plinea} Monto Facturado en Bienes ({Formato606.MONTO_FACTURADO_BIENES}) no puede ser cero (0) para este tipo de retención.")
                        End If

                        ' Periods before 202506 cannot use retention type 9.
                        If (CDoble(strPeriodoArchivo) < 202506) Then
                            Msg($"Detalle: Linea: {plinea} El tipo de retención indicado no es válido para este periodo ({strPeriodoArchivo}).")
                        End If

                    End If
                End If


                ' The selective consumption tax is not checked when either the NCF or the modified
                ' NCF matches prefix "B" with type 16.
                If Not String.IsNullOrEmpty(Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO) AndAlso Not IsTaxVoucherNumberOf("B", 16, Formato606.NCF) AndAlso Not IsTaxVoucherNumberOf("B", 16, Formato606.NCF_MODIFICADO) Then
                    ' When the NCF or the modified NCF is B type 16, the selective tax field is
                    ' not checked at all, not even for bad text.
                    If NumeroValido(Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO, 12, False, False) = False Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Impuesto Selectivo al Consumo:(" & Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO & "), NO válido")
                    Else
                        If Numero_NoNegativo(Convert.ToDouble(CDec(Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO))) Then

                        Else
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Impuesto Selectivo al Consumo:(" & Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO & "), no puede ser negativo ")
                        End If
                    End If
                End If


                If Not String.IsNullOrEmpty(Formato606.OTROS_IMPUESTOS_TASAS) Then
                    If NumeroValido(Formato606.OTROS_IMPUESTOS_TASAS, 12, False, False) = False Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " OTROS Impuestos/Tasas:(" & Formato606.OTROS_IMPUESTOS_TASAS & "), NO válido")
                    Else
                        ' Other taxes follow the same two steps: NumeroValido, then the
                        ' non-negative test.
                        If Numero_NoNegativo(Convert.ToDouble(CDec(Formato606.OTROS_IMPUESTOS_TASAS))) Then

                        Else
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " OTROS Impuestos/Tasas:(" & Formato606.OTROS_IMPUESTOS_TASAS & "), no puede ser negativo ")
                        End If
                    End If
                End If

                If Not String.IsNullOrEmpty(Formato606.MONTO_PROPINA_LEGAL) Then
                    If NumeroValido(Formato606.MONTO_PROPINA_LEGAL, 12, False, False) = False Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Propina Legal:(" & Formato606.MONTO_PROPINA_LEGAL & "), NO válido")
                    Else
                        ' Only a non-negative tip goes on to the 10% cap.
                        If Numero_NoNegativo(Convert.ToDouble(CDec(Formato606.MONTO_PROPINA_LEGAL))) Then
                            ' The tip may be at most 10% of the total invoiced. A total of 1000.00
                            ' allows up to 100.00.
                            If (CDoble(Formato606.MONTO_PROPINA_LEGAL) > (CDoble(Formato606.TOTAL_MONTO_FACTURADO) * 0.1)) Then
                                Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & "Error en Monto de Propina Legal: (" & Formato606.MONTO_PROPINA_LEGAL & "), NO puede ser mayor al 10% del Total Monto Facturado:(" & Formato606.TOTAL_MONTO_FACTURADO & ") ")
                            End If
                        Else
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Monto Propina Legal:(" & Formato606.MONTO_PROPINA_LEGAL & "), no puede ser negativo ")
                        End If
                    End If
                End If

                ' The payment method has at most two digits and must be in the FormaPagoValida
                ' list.
                If NumeroValido(Formato606.FORMA_DE_PAGO, 2, False, False) = False Then
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Forma de Pago:(" & Formato606.FORMA_DE_PAGO & "), NO válido")
                Else
                    ' Val then CInt turns 01 into 1 before FormaPagoValida.
                    If FormaPagoValida(CInt(Val(Formato606.FORMA_DE_PAGO))) = False Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Forma de Pago:(" & Formato606.FORMA_DE_PAGO & "), NO válido")
                    End If
                End If

                'ITBIS Facturado Vs monto facturado
                If CDoble(Formato606.ITBIS_FACTURADO) > CDoble(Formato606.TOTAL_MONTO_FACTURADO) Then
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS Facturado:(" & Formato606.ITBIS_FACTURADO & "), NO Puede ser Mayor que el Monto Facturado (" & Formato606.TOTAL_MONTO_FACTURADO & ") ")
                End If


                ' The ITBIS rate caps apply only when FechaValida accepts the voucher date.
                ' Otherwise no cap is checked.
                If FechaValida(Formato606.FECHA_NCF) = True Then
                    ' Vouchers dated before _FechaPrimerPeriodo are capped at 16% of the total.
                    ' Later ones are capped at 18% of the total plus the selective consumption
                    ' tax. Both conditions must hold to report, which allows 0.55 of rounding.
                    ' With a total of 1000.00 and no selective tax the cap is 180.00: 180.50
                    ' passes and 180.60 is reported.
                    If CDate(ConvierteFecha(Formato606.FECHA_NCF, "yyyymmdd").ToShortDateString) < (_FechaPrimerPeriodo) Then
                        ' For an earlier voucher with a total of 500.00 the cap is 80.00: 80.50
                        ' passes and 80.60 is reported.
                        If CDoble(Formato606.ITBIS_FACTURADO) > Math.Round(CDoble(Formato606.TOTAL_MONTO_FACTURADO) * 0.16, 2) And (Math.Abs(CDoble(Formato606.ITBIS_FACTURADO) - Math.Round(CDoble(Formato606.TOTAL_MONTO_FACTURADO) * 0.16, 2)) > 0.55) Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS Facturado:(" & Formato606.ITBIS_FACTURADO & "), NO Puede ser Mayor que el 16 % del Monto Facturado (" & Formato606.TOTAL_MONTO_FACTURADO & ") ")
                        End If
                    Else
                        'El cálculo del ITBIS se realiza en primera instancia sobre la totalidad del Costo de la compra(l ITBIS facturado)
                        If CDoble(Formato606.ITBIS_FACTURADO) > Math.Round((CDoble(Formato606.TOTAL_MONTO_FACTURADO) + CDoble(Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO)) * 0.18, 2) And (Math.Abs(CDoble(Formato606.ITBIS_FACTURADO) - Math.Round((CDoble(Formato606.TOTAL_MONTO_FACTURADO) + CDoble(Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO)) * 0.18, 2)) > 0.55) Then
                            ' The base adds the selective tax to the total: a total of 1000.00
                            ' with selective tax of 100.00 gives a base of 1100.00 and a cap of
                            ' 198.00.
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " ITBIS Facturado:(" & Formato606.ITBIS_FACTURADO & "), NO Puede ser Mayor que el 18 % de la base imponible  (" & CDoble(Formato606.TOTAL_MONTO_FACTURADO) + CDoble(Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO) & ") ")
                        End If
                    End If
                End If

                'Monto Retencion Vs Monto Facturado
                If Not String.IsNullOrEmpty(Formato606.MONTO_RETENCION_RENTA) Then

                    ' The retention may never exceed the total invoiced, whatever its type.
                    If NumeroValido(Formato606.MONTO_RETENCION_RENTA, 12, False, False) = True Then

                        'Monto Retencion Vs Monto Facturado
                        If CDoble(Formato606.MONTO_RETENCION_RENTA) > CDoble(Formato606.TOTAL_MONTO_FACTURADO) Then
                            Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Retención Renta:(" & Formato606.MONTO_RETENCION_RENTA & "), NO Puede ser Mayor que el Monto Facturado (" & Formato606.TOTAL_MONTO_FACTURADO & ") ")
                        End If

                        ' A retention type of 0 skips the rate cap, but the amount is still summed
                        ' below.
                        If CDoble(Formato606.TIPO_RETENCION_EN_ISR) <> 0 Then
                            If CDoble(Formato606.TIPO_RETENCION_EN_ISR) = 7 Then
                                ' The base of the retention cap depends on the retention type.
                                ' Type 7 uses the total, type 9 uses goods, and every other type
                                ' uses services. The rate comes from GETPercentTIPORETENCION_ISR
                                ' for that type and the header period. With the 1% the type 9
                                ' message states, goods of 5000.00 allow at most 50.00.
                                If CDoble(Formato606.MONTO_RETENCION_RENTA) > Math.Round((CDoble(Formato606.TOTAL_MONTO_FACTURADO) * GETPercentTIPORETENCION_ISR(Formato606.TIPO_RETENCION_EN_ISR, strPeriodoArchivo)), 2) Then
                                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Retención Renta:(" & Formato606.MONTO_RETENCION_RENTA & "), excede el valor esperado de acuerdo al tipo de retención indicada. ")
                                End If
                            ElseIf CDoble(Formato606.TIPO_RETENCION_EN_ISR) = 9 Then
                                'MONTO_RETENCION_RENTA debe ser igual a: 1% del valor registrado en MONTO_FACTURADO_EN_BIENES.
                                If CDoble(Formato606.MONTO_RETENCION_RENTA) > Math.Round((CDoble(Formato606.MONTO_FACTURADO_BIENES) * GETPercentTIPORETENCION_ISR(Formato606.TIPO_RETENCION_EN_ISR, strPeriodoArchivo)), 2) Then
                                    Msg($"Detalle: Linea: {plinea}, Monto Retención Renta ({Formato606.MONTO_RETENCION_RENTA}) debe ser igual al 1% del valor registrado en el Monto Facturado en Bienes ({Formato606.MONTO_FACTURADO_BIENES}) para este tipo de retención.")
                                End If

                            Else
                                ' For a rate of 0.10 from GETPercentTIPORETENCION_ISR, services of
                                ' 2000.00 allow up to 200.00. The product is rounded to cents
                                ' before the comparison.
                                If CDoble(Formato606.MONTO_RETENCION_RENTA) > Math.Round((CDoble(Formato606.MONTO_FACTURADO_EN_SERVICIOS) * GETPercentTIPORETENCION_ISR(Formato606.TIPO_RETENCION_EN_ISR, strPeriodoArchivo)), 2) Then
                                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Retención Renta:(" & Formato606.MONTO_RETENCION_RENTA & "), excede el valor esperado de acuerdo al tipo de retención indicada. ")
                                End If
                            End If
                        End If

                        ' Unlike the invoiced and ITBIS totals, the retention is added whatever
                        ' the voucher month. Only types 4 and 34 are left out, since their
                        ' in-period amounts were subtracted earlier.
                        If Formato606.TIPO_COMPROBANTE <> 4 And Formato606.TIPO_COMPROBANTE <> 34 Then
                            dMontoRetencionRenta = dMontoRetencionRenta + CDoble(Formato606.MONTO_RETENCION_RENTA)
                        End If

                    Else
                        ' Reached when the retention amount is present but fails NumeroValido. In
                        ' that case it is neither capped nor summed.
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Retencion Renta:(" & Formato606.MONTO_RETENCION_RENTA & "), Numero NO válido")
                    End If

                End If

                ' For B17 and E47 vouchers the tax fields must be zero, the voucher month must be
                ' 201904 or later, and the line RNC must equal the header RNC.
                If IsTaxVoucherNumberOf("B", 17, Formato606.NCF) Or _
                       IsTaxVoucherNumberOf("E", 47, Formato606.NCF) Then

                    'Si es comprobante exterior entonces verificamos algunos campos:

                    If CDoble(Formato606.ITBIS_RETENIDO) <> 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Este tipo de comprobante no requiere (ITBIS percibido)")
                    End If
                    If CDoble(Formato606.PROPORCION_ITBIS) <> 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Este tipo de comprobante no requiere (ITBIS sujeto Proporcionalidad (Art. 349))")
                    End If
                    If CDoble(Formato606.ITBIS_LLEVADO_AL_COSTO) <> 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Este tipo de comprobante no requiere (ITBIS llevado al Costo)")
                    End If
                    If CDoble(Formato606.ITBIS_PERCIBIDO_COMPRAS) <> 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Este tipo de comprobante no requiere (ITBIS percibido en compras)")
                    End If
                    ' The tax fields that are summed or capped for other vouchers must all be zero
                    ' for these voucher types.
                    If CDoble(Formato606.IMPUESTO_SELECTIVO_AL_CONSUMO) <> 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Este tipo de comprobante no requiere (Impuesto Selectivo al Consumo)")
                    End If
                    If CDoble(Formato606.OTROS_IMPUESTOS_TASAS) <> 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Este tipo de comprobante no requiere (Otros Impuestos)")
                    End If
                    If CDoble(Formato606.MONTO_PROPINA_LEGAL) <> 0 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Este tipo de comprobante no requiere (Monto Propina Legal)")
                    End If
                    ' CLng reads the voucher's yyyyMM and compares it with vPeriodoInicioNCF16_17.
                    ' The message states 201904 as that limit.
                    If CLng(Formato606.FECHA_NCF.Substring(0, 6)) < vPeriodoInicioNCF16_17 Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " Fecha Comprobante (" & Formato606.FECHA_NCF & ") Debe ser una fecha válida mayor o igual al período 201904")
                    End If
                    ' Compared exactly, spaces included, with the header RNC held in
                    ' strRncArchivo.
                    If (Not Formato606.RNC = strRncArchivo) Then
                        Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & " El RNC o CÉDULA (" & Formato606.RNC & ") debe ser igual a (" & strRncArchivo & ")")
                    End If

                End If

                'VALIDA QUE EL RNC Y NCF NO SE REPITAN EN EL ENVIO DEL ARCHIVO
                Try
                    ' SortedList.Add throws when the key already exists, and any exception here is
                    ' reported as a repeated voucher. The key is the trimmed RNC followed by the
                    ' upper-cased NCF, so "b0100000001" and "B0100000001" for the same RNC
                    ' collide.
                    NCFsReportados.Add(Formato606.RNC.Trim() & Formato606.NCF.ToUpper(), _
                        Formato606.RNC.Trim() & Formato606.NCF.ToUpper)
                Catch ex As Exception
                    ' The repeated line is reported and processing goes on. The first occurrence
                    ' stays in the list, so a third copy is reported as well.
                    Msg("Detalle:" & "Linea:" & CStr(Me.plinea) & _
                        " El NCF:(" & Formato606.NCF & ") Para el RNC (" & Formato606.RNC & "), Esta Repetido ")
                End Try

            End If

        Next

        ' plinea counts only the detail lines read before the first empty line. A trailing blank
        ' line therefore does not break the match with the header count.
        If Not Me.plinea = Val(strCantidadReg) Then
            ' Example: a header count of 10 with nine detail lines before an empty line reports a
            ' calculated count of 9.
            Msg("Encabezado:" & "Cantidad de Registros en el Archivo:(" & strCantidadReg & _
                "), NO Coincide con la Cantidad Calculada:" & "(" & CStr(Me.plinea) & ").")
        End If

        ' Without pValidaTotales the per-line checks still run, but the totals cross-check is
        ' skipped and D606 is left unchanged.
        If pValidaTotales Then

            ' dTotalMontoFact, dTotalMontoServicios and dTotalMontoBienes never include types 4
            ' and 34. Subtracting the amounts collected for those types therefore makes them count
            ' as negatives. For example, an invoice of 1000.00 and a type 4 note of 200.00 give a
            ' total of 800.00.
            dTotalMontoFact -= dtotMontoFactL
            dTotalMontoServicios -= dtotMontoServiciosL
            dTotalMontoBienes -= dtotMontoBienesL

            ' Net services plus net goods, after the type 4 and 34 amounts are subtracted.
            Dim dSumaMontoservicioBienes As Double = dTotalMontoServicios + dTotalMontoBienes

            ' A header count of zero or non-numeric text skips this cross-check, but D606 is still
            ' filled below.
            If Val(strCantidadReg) > 0 Then
                ' Same 5-unit tolerance as the per-line check, applied to the net totals after
                ' types 4 and 34 are subtracted.
                If Math.Abs(dTotalMontoFact - Math.Round(dSumaMontoservicioBienes, 2)) > 5 Then
                    ' The message shows the net totals, so the figures quoted already have the
                    ' type 4 and 34 amounts subtracted.
                    Msg("Detalle: Total Monto Facturado (" & dTotalMontoFact & ") no coincide con la sumatoria de los campos Monto Facturado en Servicios (" & dTotalMontoServicios & ") y Monto Facturado en Bienes (" & dTotalMontoBienes & ").")
                End If
            End If

            ' The stored amounts mix two scopes. MONTO_FACTURADO, ITBIS_FACTURADO,
            ' ITBIS_POR_ADELANTAR, ITBIS_LLEVADO_COSTO and ITBIS_SUJETO_PROPORCION count only
            ' vouchers from the header period. ITBIS_RETENIDO, MONTO_RETENCION_RENTA and both
            ' perceived totals also include vouchers from other months, other than types 4 and 34.
            With D606
                .MONTO_FACTURADO = dTotalMontoFact
                .ITBIS_FACTURADO = dItbis1L
                .ITBIS_RETENIDO = dItbisRetenido1L
                .ITBIS_POR_ADELANTAR = dItbisAdelantarL
                .ITBIS_LLEVADO_COSTO = dItbisCostoL
                .MONTO_RETENCION_RENTA = dMontoRetencionRenta
                .ITBIS_SUJETO_PROPORCION = dItbisProporcionL
                .ITBIS_PERCIBIDO_COMPRAS = dItbisPercibidoCom
                .ISR_PERCIBIDO_COMPRAS = dIsrPercibidoCom
                ' PERIODO comes from the header text converted by CDoble, so 202401 is stored as
                ' the number 202401. RNC is the header RNC, not RncCedula.
                .PERIODO = CDoble(strPeriodoArchivo)
                .RNC = strRncArchivo
            End With
        End If

    End Sub

#End Region


End Class
