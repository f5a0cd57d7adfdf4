' Validates a pipe-delimited 656 text file. A four-field numeric header is checked against the
' RNC/Cédula and period the user entered. Each detail line is then checked for identification,
' tariff heading, acquisition form, customs declaration, fiscal voucher, date, expense type and
' amount. Every problem goes through Msg, which raises CantidadErrores and pushes the count and
' text to the form through SetText. The file is read twice: ReadAllLines supplies the header and
' the total line count, while a StreamReader, after its first ReadLine skips the header, feeds the
' detail loop. The class also holds helpers for other formats: 606 goods type, ISR withholding
' percentage, payment form and NCF type.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.IO.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip
Imports OBLEMEX.PreValidado.E_IWFFAC

Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

    '
    '


    Private Function Valida_656(ByVal RncCedula As String, ByVal Periodo As String)
        strPath = txtpath.Text
        Dim STRAux As String = String.Empty
        plinea = 0
        Dim strValue As New Text.StringBuilder
        Using sr As New StreamReader(Trim(txtpath.Text))
        Dim linesv As String() = File.ReadAllLines(Trim(txtpath.Text))
        Dim strtipo As String = String.Empty
        Dim strRnc As String = String.Empty
        Dim STRTRANSMISION As String = String.Empty
        Dim strcantidad As String = String.Empty
        Dim strPerActual = DateTime.Now.ToString("yyyyMM")
        'Cargando Datos


        Dim lineaprueba As String = String.Empty
        ' This read only moves the StreamReader past the header, so the While loop below starts on
        ' the first detail line.
        lineaprueba = RTrim(sr.ReadLine)
        ' The header values are then taken from the array copy of the same first line; an empty
        ' file gives an empty header.
        lineaprueba = RTrim(linesv.FirstOrDefault())
        strEncabezadoArchivo = linesv.FirstOrDefault()
        ' The error count restarts for every run, so lblErrores reflects only this file.
        CantidadErrores = 0
        ' The total comes from the array and includes the header line, so a header plus ten
        ' details shows 11.
        SetText(CStr(linesv.Length), lblTotalR)
        ' An empty header splits into a single empty field and fails the four-field check below.
        Dim aCamposPrueba = lineaprueba.Split("|"c)


        ' A wrong field count or a non-numeric field stops the validation here; the later header
        ' checks only report and let processing continue.
        If Not aCamposPrueba.Length.Equals(4) Then
            Msg(String.Format("La Longitud del encabezado :({0}), Debe Tener 4 campos ", aCamposPrueba.Count))
            Exit Function
        End If
        ' Every header field must pass IsNumeric, so "656|123456789|202401|10" passes, while a
        ' blank or lettered field ends the run.
        For Each valor In aCamposPrueba
            If Not IsNumeric(valor) Then
                Msg(String.Format("El encabezado del formato no Cumple con la estructura Requerida"))
                Exit Function
            End If
        Next
        strtipo = aCamposPrueba(0)
        strRnc = aCamposPrueba(1)
        STRTRANSMISION = aCamposPrueba(2)
        strcantidad = aCamposPrueba(3)

        ' A length of 9 matches an RNC and 11 a cédula; any other length is reported but
        ' processing continues.
        If strRnc.Length <> 11 AndAlso Not strRnc.Length = 9 Then Msg(String.Format("Encabezado: RNC/Cedula: ({0}),  No es válido", strRnc))
        If Trim(strRnc) <> RncCedula Then Msg(String.Format("Encabezado: El RNC / Cédula digitado en el encabezado: ({0}), NO Coincide con su RNC / Cédula, por favor verificar", strRnc))
        If strtipo <> "656" Then Msg(String.Format("Encabezado:Codigo Inf. en el Archivo:({0}), No Corresponde al Selecionado ->656", strtipo))
        ' The period is compared as text, so the header must carry exactly the same yyyyMM string
        ' the user entered.
        If STRTRANSMISION <> Periodo Then Msg(String.Format("Encabezado:Periodo Digitado:({0}), NO coincide con el especificado en el archivo ({1})", Periodo, STRTRANSMISION))
        ' Both values are yyyyMM, so converting them to integers orders them by year and then by
        ' month.
        If CInt(STRTRANSMISION) > CInt(strPerActual) Then Msg(String.Format("Encabezado:Periodo Digitado:({0}), es mayor al periodo actual ({1})", Periodo, strPerActual))

        Dim aCampos(9) As String


        ' Peek returns -1 at end of stream, so the loop runs once per remaining line, blank ones
        ' included.
        While Not sr.Peek = -1
            ' plinea counts every detail line, short ones too; it numbers the messages and is
            ' compared with the header count after the loop.
            plinea = plinea + 1
            lineaprueba = RTrim(sr.ReadLine)
            aCampos = lineaprueba.Split("|"c)
            ' A line with fewer than nine fields cannot fill the record, so it is reported and
            ' skipped without further checks.
            If aCampos.Length < 9 Then
                Msg("Detalle:" + CStr(plinea - 1) + ":El archivo no contiene información.")
                Continue While
            End If

            Dim detalle As New DetailEnvios.SFormato656

            ' Fields 0 to 8 are read by position, so a line with fewer than nine pipe-separated
            ' fields, such as a blank one, was reported above; any extra fields are ignored.
            detalle.rnc_cedula_Id = aCampos(0).Trim()
            detalle.Tipo_Id = aCampos(1).Trim()
            detalle.Partida_Arancelaria = aCampos(2).Trim()
            detalle.Forma_Adquisición = aCampos(3).Trim()
            detalle.Declaración_Aduanal = aCampos(4).Trim()
            detalle.Comprobante_Fiscal = aCampos(5).Trim()
            detalle.Fecha = aCampos(6).Trim()
            detalle.TIPO = aCampos(7).Trim()
            ' The amount is kept untrimmed here and trimmed just before its own check.
            detalle.Monto_Adquisición = aCampos(8)

            ' The helper returns an empty string when the identification fits its type, otherwise
            ' the message text.
            Dim validacionRnc As String = ValidarRnc_Cedula_656(detalle.rnc_cedula_Id, detalle.Tipo_Id)

            ' A supplier in the detail may not carry the same RNC as the filer in the header.
            If detalle.rnc_cedula_Id = strRnc Then
                Msg(String.Format("Detalle: Linea {0} : El RNC digitado en el encabezado no puede coincidir con el RNC digitado en el detalle", plinea))
            End If

            If Not String.IsNullOrEmpty(validacionRnc) Then Msg(String.Format("Detalle: Linea {0} : {1}", plinea, validacionRnc))

            ' ValidarRnc_Cedula_656 also reports an unknown type, so a value such as 4 yields two
            ' messages, one from each check.
            If String.IsNullOrEmpty(detalle.Tipo_Id) Then
                Msg(String.Format("Detalle: Linea {0} : El campo TIPO ID es obligatorio y no puede estar en blanco.", plinea))
            ElseIf Not (detalle.Tipo_Id = "1" OrElse detalle.Tipo_Id = "2" OrElse detalle.Tipo_Id = "3") Then
                Msg(String.Format("Detalle: Linea {0} : El tipo de identificación digitado no es válido. Solo se permiten los valores 1 para RNC, 
                                  2 para Cédula o 3 para Pasaporte u otro, por favor verificar.", plinea))
            End If

            ' The heading must match a list entry exactly, dots included, so "8436.80.90" passes
            ' and "84368090" does not.
            If String.IsNullOrEmpty(detalle.Partida_Arancelaria) Then
                Msg(String.Format("Detalle: Linea {0} : El campo Partida Arancelaria es obligatorio y no puede estar en blanco.", plinea))
            ElseIf Not EsPartidaArancelariaValida(detalle.Partida_Arancelaria) Then
                Msg(String.Format("Detalle: Linea {0} : La partida arancelaria digitada no se encuentra incluida en el Anexo A de la Norma, 
                                  por favor verificar.", plinea))
            End If

            ' Only 1 (local purchase) and 2 (import) are accepted; the two checks that follow
            ' depend on this value.
            If String.IsNullOrEmpty(detalle.Forma_Adquisición) Then
                Msg(String.Format("Detalle: Linea {0} : El campo Forma de Adquisición es obligatorio y no puede estar en blanco.", plinea))
            ElseIf Not (detalle.Forma_Adquisición = "1" OrElse detalle.Forma_Adquisición = "2") Then
                Msg(String.Format("Detalle: Linea {0} : La forma de adquisición digitada no es válida. Solo se permiten los valores 1 para Compra
                                  local o 2 para Importación, por favor verificar.", plinea))
            End If

            ' Only the first failing branch is reported. A declaration is required for imports,
            ' and any declaration given, even for a local purchase, must be at most 25 characters
            ' of letters, digits and hyphens.
            If detalle.Forma_Adquisición = "2" AndAlso String.IsNullOrEmpty(detalle.Declaración_Aduanal) Then
                Msg(String.Format("Detalle: Linea {0} : El número de Declaración Aduanal es obligatorio cuando la forma de adquisición corresponde 
                                  a Importación (2), por favor verificar.", plinea))
            ElseIf Not String.IsNullOrEmpty(detalle.Declaración_Aduanal) AndAlso detalle.Declaración_Aduanal.Length > 25 Then

                Msg(String.Format("Detalle: Linea {0} : El número de Declaración Aduanal digitado no puede ser mayor a 25 caracteres, por favor verificar.", plinea))
            ElseIf Not String.IsNullOrEmpty(detalle.Declaración_Aduanal) AndAlso Not Regex.IsMatch(detalle.Declaración_Aduanal, "^[A-Za-z0-9-]+$") Then
                Msg(String.Format("Detalle: Linea {0} : El número de Declaración Aduanal digitado no es válido. Solo se permiten caracteres 
                                  alfanuméricos y guiones, por favor verificar.", plinea))
            End If

            ' The voucher is required for local purchases; when present it must be exactly 11 or
            ' 13 alphanumerics, so a 12-character value fails.
            If detalle.Forma_Adquisición = "1" AndAlso String.IsNullOrEmpty(detalle.Comprobante_Fiscal) Then
                Msg(String.Format("Detalle: Linea {0} : El Comprobante Fiscal (NCF/e-CF) es obligatorio cuando la forma de adquisición corresponde 
                                  a Compra local (1), por favor verificar.", plinea))

            ElseIf Not String.IsNullOrEmpty(detalle.Comprobante_Fiscal) AndAlso Not Regex.IsMatch(detalle.Comprobante_Fiscal, "^(?:[A-Za-z0-9]{11}|[A-Za-z0-9]{13})$") Then
                Msg(String.Format("Detalle: Linea {0} : El Comprobante Fiscal (NCF/e-CF) digitado no es válido. Debe ser alfanumérico y contener
                                   11 o 13 caracteres, por favor verificar.", plinea))
            End If

            If String.IsNullOrEmpty(detalle.Fecha) Then
                Msg(String.Format("Detalle: Linea {0} : El campo Fecha de la operación es obligatorio y no puede estar en blanco.", plinea))
            Else
                Dim fechaOperacion As Date
                ' The exact pattern with the invariant culture demands four-digit year and
                ' two-digit month and day, so a one-digit month fails, as do impossible days.
                If Not Date.TryParseExact(detalle.Fecha, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, fechaOperacion) Then
                    Msg(String.Format("Detalle: Linea {0} : La fecha de la operación debe corresponder a una fecha válida y registrarse en el formato
                                  AAAA-MM-DD, por favor verificar.", plinea))
                End If
            End If

            ' Only 1 (acquisition) or 2 (installation) are accepted as expense type.
            If String.IsNullOrEmpty(detalle.TIPO) Then
                Msg(String.Format("Detalle: Linea {0} : El campo Tipo de gasto es obligatorio y no puede estar en blanco.", plinea))
            ElseIf detalle.TIPO <> "1" AndAlso detalle.TIPO <> "2" Then
                Msg(String.Format("Detalle: Linea {0} : El tipo de gasto digitado no es válido. Solo se permiten los valores 1 para Gasto de
                                  adquisición o 2 para Gasto de instalación, por favor verificar.", plinea))
            End If

            Dim MontoAdquisicion As Decimal
            Dim valorMonto As String = String.Empty
            If detalle.Monto_Adquisición IsNot Nothing Then valorMonto = detalle.Monto_Adquisición.Trim()
            If String.IsNullOrEmpty(valorMonto) Then
                Msg(String.Format("Detalle: Linea {0} : El campo Monto de la Adquisición es obligatorio y no puede estar en blanco.", plinea))
            ElseIf Not (Regex.IsMatch(valorMonto, "^\d+\.\d{2}$") AndAlso Decimal.TryParse(valorMonto, System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, MontoAdquisicion)) OrElse MontoAdquisicion < 0 Then
                Msg(String.Format("Detalle: Linea {0} : El monto de la adquisición no puede ser negativo y debe contener dos posiciones decimales, por favor verificar.", plinea))
            End If
        End While

        ' The header count is text and is converted for this comparison with the number of detail
        ' lines read, short lines included.
        If plinea <> strcantidad Then
            Msg("Encabezado: Cantidad de Registros en el Archivo:(" & strcantidad & "), NO Coincide con la Cantidad Calculada:(" & CStr(plinea) & ").")
        End If
        End Using


    End Function
    ''' <summary>
    ''' Returns an empty string when the identification suits its type, otherwise the message the
    ''' caller prints after the line number.
    ''' </summary>
    Private Function ValidarRnc_Cedula_656(ByVal identificacion As String, ByVal tipoIdentificacion As String) As String
        If String.IsNullOrEmpty(identificacion) Then Return "El campo RNC, Cédula o identificación es obligatorio."


        ' Trimming here lets the length rules ignore surrounding spaces.
        identificacion = identificacion.Trim()
        Dim identificacionTipo = tipoIdentificacion.Trim()


        ' RNC needs exactly 9 characters and cédula exactly 11. Passport or other has only a
        ' 25-character maximum and no minimum. An empty or unknown type reaches Case Else.
        Select Case identificacionTipo
            Case "1" ' RNC
                If identificacion.Length <> 9 Then Return "El RNC debe contener exactamente 9 caracteres."

            Case "2" ' Cédula
                If identificacion.Length <> 11 Then Return "La cédula debe contener exactamente 11 caracteres."

            Case "3" ' Pasaporte u otra identificación
                If identificacion.Length > 25 Then Return "El pasaporte u otra identificación solo permite un máximo de 25 caracteres."

            Case Else
                Return "El tipo de identificación no es válido."

        End Select


        Return String.Empty
    End Function

    ''' <summary>
    ''' Checks a tariff heading against a fixed list of 8-digit headings written with dots.
    ''' </summary>
    Private Function EsPartidaArancelariaValida(ByVal partida As String) As Boolean
        ' The array is rebuilt on every call, and Contains scans it for an exact, case-sensitive
        ' string match.
        Dim partidas As String() = New String() {
           "8436.80.90", "8437.10.10", "8437.10.90", "8437.80.11", "8437.80.19", "8437.80.91", "8437.80.99", "8438.10.10",
           "8438.10.20", "8438.20.10", "8438.20.20", "8438.30.90", "8438.40.00", "8438.50.00", "8439.10.00", "8439.20.00",
           "8439.30.00", "8440.10.00", "8441.10.00", "8441.20.00", "8441.30.00", "8441.40.00", "8441.80.00", "8442.30.00",
           "8443.13.00", "8443.16.00", "8443.17.00", "8443.19.10", "8443.19.90", "8443.39.21", "8443.39.22", "8443.39.23",
           "8444.00.90", "8445.30.00", "8445.90.00", "8446.10.00", "8446.21.00", "8446.30.00", "8447.20.20", "8447.90.00",
           "8448.11.00", "8448.32.10", "8449.00.10", "8450.20.00", "8452.10.10", "8452.21.00", "8452.29.90", "8453.10.00",
           "8453.20.00", "8453.80.00", "8454.20.00", "8454.30.00", "8455.10.00", "8455.21.00", "8455.22.00", "8455.30.00",
           "8456.11.00", "8456.12.00", "8456.20.00", "8456.30.00", "8457.10.00", "8457.20.00", "8457.30.00", "8458.11.00",
           "8458.19.00", "8458.91.00", "8458.99.00", "8459.10.00", "8459.21.00", "8459.29.00", "8459.51.00", "8459.59.00",
           "8459.69.00", "8459.70.00", "8460.12.00", "8460.19.00", "8460.22.00", "8460.29.00", "8460.31.00", "8460.39.00",
           "8460.40.00", "8460.90.10", "8460.90.90", "8461.20.00", "8461.30.00", "8461.40.00", "8461.50.00", "8461.90.00",
           "8462.10.00", "8462.21.00", "8462.29.00", "8462.31.00", "8462.39.00", "8462.41.00", "8462.49.00", "8462.91.00",
           "8462.99.10", "8462.99.90", "8463.10.10", "8463.10.90", "8463.20.00", "8463.30.00", "8463.90.10", "8464.10.00",
           "8464.20.10", "8464.20.90", "8465.10.00", "8465.91.00", "8465.92.00", "8465.93.00", "8465.94.00", "8465.95.00",
           "8465.96.00", "8465.99.10", "8465.99.20", "8467.11.10", "8467.11.20", "8467.11.90", "8467.19.30", "8467.19.40",
           "8467.19.90", "8468.20.11", "8468.20.19", "8468.20.90", "8468.80.00", "8471.30.00", "8471.41.00", "8471.49.00",
           "8474.10.00", "8474.20.00", "8474.31.00", "8474.32.00", "8474.39.10", "8474.39.90", "8474.80.10", "8474.80.20",
           "8474.80.90", "8475.10.00", "8475.21.00", "8475.29.00", "8477.10.00", "8477.20.00", "8477.30.00", "8477.40.00",
           "8477.51.00", "8477.59.10", "8477.59.90", "8477.80.00", "8478.10.10", "8478.10.90", "8479.10.00", "8479.20.00",
           "8479.30.00", "8479.40.00", "8479.50.00", "8479.60.00", "8479.81.00", "8479.82.00", "8479.89.10", "8479.89.30",
           "8479.89.40", "8486.20.00", "8501.31.20", "8501.61.10", "8501.61.20", "8501.61.30", "8501.62.00", "8501.63.00",
           "8501.64.00", "8502.11.10", "8502.11.20", "8502.11.30", "8502.12.00", "8502.13.00", "8502.20.10", "8502.20.20",
           "8502.31.00", "8502.39.10", "8502.39.20", "8502.39.90", "8502.40.00", "8504.21.20", "8504.22.10", "8504.22.20",
           "8504.23.00", "8504.31.00", "8504.32.10", "8504.32.20", "8504.33.10", "8504.33.20", "8504.34.00", "8504.40.10",
           "8504.40.20", "8504.40.30", "8504.40.90", "8504.50.00", "8505.90.10", "8514.10.10", "8514.10.90", "8514.20.00",
           "8514.30.00", "8514.40.00", "8515.19.00", "8515.21.00", "8515.29.00", "8515.31.00", "8515.39.00", "8515.80.00",
           "8543.10.00", "8543.30.00", "8543.70.00", "8401.10.00", "8401.20.00", "8402.11.00", "8402.12.00", "8402.19.00",
           "8402.20.00", "8403.10.00", "8405.10.00", "8413.11.00", "8413.19.00", "8414.40.00", "8414.60.00", "8417.10.00",
           "8417.20.00", "8417.80.10", "8417.80.90", "8419.20.00", "8419.31.00", "8419.32.00", "8419.40.00", "8419.50.10",
           "8419.50.20", "8419.60.00", "8419.81.00", "8419.89.10", "8419.89.31", "8419.89.39", "8419.89.40", "8419.89.50",
           "8420.10.00", "8421.21.90", "8421.22.00", "8421.39.10", "8422.20.00", "8422.30.00", "8422.40.00", "8423.20.00",
           "8423.30.00", "8423.81.00", "8423.82.00", "8424.30.00", "8425.11.00", "8425.19.00", "8425.31.00", "8425.39.00",
           "8426.11.00", "8426.12.00", "8426.19.00", "8426.20.00", "8426.30.00", "8426.41.00", "8426.99.00", "8427.10.00",
           "8427.20.00", "8428.10.00", "8428.20.00", "8428.31.00", "8428.32.00", "8428.33.00", "8428.39.00", "8428.40.00",
           "8428.60.00", "8428.90.00", "8429.11.00", "8429.19.00", "8429.20.00", "8429.30.00", "8429.40.00", "8429.51.00",
           "8429.52.00", "8429.59.00", "8430.10.00", "8430.31.00", "8430.39.00", "8430.41.00", "8430.49.00", "8430.50.00",
           "8430.61.10", "8430.61.90", "8430.69.00", "8432.80.20", "8432.80.90", "8433.11.10", "8433.11.90", "8433.19.10",
           "8433.30.00", "8434.20.00", "8436.10.00"
          }
        Return partidas.Contains(partida)
    End Function
    ''' <summary>
    ''' Lengths up to and including CANTIDAD pass; ValorAceptado is assigned only on success and keeps
    ''' its previous value otherwise.
    ''' </summary>
    Private Function VALIDA_LENGTH(ByVal VALOR As String, ByVal CANTIDAD As Integer, ByRef ValorAceptado As String) As Boolean
        Dim retval As Boolean = True

        ' With CANTIDAD 3, "ABC" is accepted and copied, while "ABCD" returns False.
        If VALOR.Length > CANTIDAD Then
            retval = False
        Else
            ValorAceptado = VALOR
        End If
        Return retval
    End Function

    'Tipo Bienes Servicios 
    Private Function TipoBienesServicios_606_newLayout(ByVal strTBien As String) As Boolean
        ' Three gates in order: the value must be numeric, pass NumeroValido with 2, and then fall
        ' between 1 and 11 as read by Val.
        If Not IsNumeric(strTBien) Then
            Return False
        ElseIf Not NumeroValido(strTBien, 2) Then
            Return False
        ElseIf Val(strTBien) < 1 OrElse Val(strTBien) > 11 Then
            Return False
        End If

        Return True
    End Function
    Private Function GETPercentTIPORETENCION_ISR(ByVal TIPO_RETENCION_ISR As Decimal, ByVal periodo As String) As Decimal
        Dim PercentTIPO As Decimal

        ' Types 1 to 3 give 10 percent, or 15 for periods above the threshold, and type 4 gives 2
        ' or 3 the same way. Types 5 and 9 give 1, type 6 gives 10, and 7 and 8 give 5; any other
        ' type stays 0.
        Select Case TIPO_RETENCION_ISR
            Case 1, 2, 3
                ' The period string is converted to a number, so the comparison works on the
                ' yyyyMM value, and IIf's result becomes Decimal on assignment.
                PercentTIPO = IIf(CDbl(periodo) > 202606, 15, 10)
            Case 4
                PercentTIPO = IIf(CDbl(periodo) > 202606, 3, 2)
            Case 5, 9
                PercentTIPO = 1
            Case 6
                PercentTIPO = 10
            Case 7, 8
                PercentTIPO = 5
        End Select

        ' The whole percentage becomes a fraction, so 15 yields 0.15; an unmatched type stays 0.
        If PercentTIPO > 0 Then PercentTIPO = PercentTIPO / 100

        Return PercentTIPO
    End Function
    Private Function FormaPagoValida(ByVal CODForma As Integer) As Boolean
        ' Payment form codes 1 to 7 inclusive are valid; anything outside that range is rejected.
        If CODForma < 1 OrElse CODForma > 7 Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Each call is one reported error: the counter rises first, then the new count and the message
    ''' are sent to the form controls.
    ''' </summary>
    Private Sub Msg(ByVal pMsg As String)
        CantidadErrores = CantidadErrores + 1
        SetText(CantidadErrores, lblErrores)
        SetText(pMsg, txtError)
    End Sub
    Private Function ValidaTIPONCF(ByVal STRTipoNCF As String) As Boolean
        Dim TIPONCF As Integer
        Dim Arrencabezado() As Integer
        Dim Valido As Boolean = True
        ' Val reads only a leading number, so "01" becomes 1 and is accepted, while "B01" becomes
        ' 0, which is not in the list.
        TIPONCF = CInt(Val(STRTipoNCF))
        Arrencabezado = New Integer() {1, 2, 3, 4, 11, 12, 13, 14, 15, 16, 17, 31, 33, 34, 41, 43, 44, 45, 46, 47}

        ' Array.Exists scans the list of accepted type numbers and returns True on the first
        ' match.
        Valido = Array.Exists(Arrencabezado, Function(valor) valor = TIPONCF)
        Return Valido
    End Function
End Class
