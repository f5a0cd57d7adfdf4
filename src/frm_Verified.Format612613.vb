' Validates a fixed-width text file, named in txtpath, for the 612 and 613 formats, whose rules
' are the same except for the code expected in the header. Each routine reads the whole file,
' checks the 54-character header against the RNC, periods and total the user entered, and then
' checks each 92-character detail line. Every problem goes to Msg, and progress goes to the form's
' labels and bar through SetText. The routines set form fields that later steps read: strPath,
' strEncabezadoArchivo, plinea, _Msg and CantidadErrores. txtpath must hold a readable path before
' either routine runs.
#Region "Imports"

Imports System.IO
Imports System.Text
Imports System.Math

#End Region

Partial Public Class frm_Verified

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'strPath = Var Path : Instrucciones : Obtenemos la Ruta virtual del Archivo que seleccionamos para procesar

#End Region

#Region "Eventos"
#Region "Variables"


#End Region

#Region "Metodos"

    ''' <summary>
    ''' Checks a 612 file. RncCedula must equal the trimmed header RNC. Periodo and PeriodoHasta are
    ''' the periods the user typed, either yyyyMM or a four-digit year. T3 is the typed total, and
    ''' it is only compared when pValidaTotales is True. Errors are reported through Msg and never
    ''' thrown, except for an exception from reading the file.
    ''' </summary>
    Private Sub Valida_612(ByVal RncCedula As String, ByVal Periodo As String, ByVal PeriodoHasta As String, ByVal T3 As Double, ByVal pValidaTotales As Boolean, ByRef IntCantErr As Integer)


        '' Variables Locales
        Dim CodigoInfo As String = "0"
        ' Running sum of every detail amount that passes NumeroValido, compared with T3 at the
        ' end. It starts at 0 on each call.
        Dim TotalMontoFacturado As Double
        Dim strAns As String = ""
        Dim CodError As String = ""
        ' Cleared first so that strPath stays empty if ReadAllLines throws before the path is
        ' stored below.
        strPath = ""
        Dim Reporte As StringBuilder = New StringBuilder

        ' Shared counter of detail lines, which the header's record count is checked against after
        ' the loop.
        plinea = 0
        Dim linea As String
        '1er Abre el Archivo , para Validar encabezado y Detalle
        Dim Lineas() As String = System.IO.File.ReadAllLines(Trim(txtpath.Text))

        'Almacenamos la Ruta del Archivo para utilizarlo en procesos de Reversion
        strPath = txtpath.Text

        Dim sr As New StreamReader(Trim(txtpath.Text))
        sr.Close()
        'UBound(Lineas) indica que tiene un [1] registro por que encuentra salto de lineas

        ' Codigo 612 
        ' Ncaracteres = 92 

        Dim CampoDet(20) As String
        Dim CodigoInfoEnc As String
        Dim RncEnc As String
        Dim PerioDesde As String
        Dim PerioHasta As String
        Dim CantReg As String
        Dim TotalMonto As String

        Dim ListaIden As New ArrayList

        ' _Msg and CantidadErrores are form-level state that Msg and later steps use. They are
        ' prepared here, before any Msg call in this run.
        _Msg.Append("0")
        CantidadErrores = 0

        ' Mostrar Total, de registros
        SetText(CStr(Lineas.Length), Me.lblTotalR)

        ' Encabezado :
        ' 1. Codigo InF.        3               -> 612
        ' 2. Rnc / Cedula      11                             
        ' 3. Periodo Desde      6               -> yyyymm
        ' 4. Periodo Hasta      6               -> yyyymm
        ' 5. Cant.Registros    12 
        ' 6. Total Monto      16                             
        ' -- 

        'Validamos el encabezado del Archivo, antes de buscar los detalles 
        linea = RTrim(Lineas.FirstOrDefault())

        ' Almacena el Encabezado para usar despues en el Proceso de Validacion de listado (N)
        strEncabezadoArchivo = Lineas.FirstOrDefault()

        ' The header is trimmed on the right before this test, so trailing spaces in the total
        ' field make it shorter than 54. For an empty file, FirstOrDefault gives Nothing, VB's
        ' RTrim turns that into an empty string, and this message fires. With a bad length, no
        ' detail line is examined.
        If linea.Length <> 54 Then

            Msg("Encabezado:La Longitud del encabezado :(" & CStr(linea.Length) & "), Debe Tener 54 caracteres ")

        Else


            ' The header offsets run 0-2 code, 3-13 RNC, 14-19 and 20-25 periods, 26-37 record
            ' count and 38-53 total: 3+11+6+6+12+16 = 54.
            CodigoInfoEnc = linea.Substring(0, 3)
            RncEnc = linea.Substring(3, 11)
            PerioDesde = linea.Substring(14, 6)
            PerioHasta = linea.Substring(20, 6)
            CantReg = linea.Substring(26, 12)
            TotalMonto = linea.Substring(38, 16)

            ' A wrong information code is the only header error that stops the check at once. The
            ' other header checks go on and report all their problems together.
            If CodigoInfoEnc <> "612" Then
                Msg("Encabezado:Codigo Inf. en el Archivo:(" & CodigoInfoEnc & "), No Corresponde al Selecionado ->612")
                Exit Sub
            End If

            ' The header RNC is checked as it stands, padding included. The comparison with the
            ' connected user trims it first.
            If Not RncValido(RncEnc, True) Then
                Msg("Encabezado:RNC/Cédula:(" & RncEnc & "),  NO es válido")
            End If

            If Trim(RncEnc) <> RncCedula Then
                Msg("Encabezado:RNC/Cédula:(" & RncEnc & "), NO Coincide con el Usuario Conectado")

            End If

            If Not ValidaFecha(PerioDesde, "yyyyMM") Then
                Msg("Encabezado:Periodo Desde:(" & PerioDesde & "), NO es válido")
            End If

            If Not ValidaFecha(PerioHasta, "yyyyMM") Then
                Msg("Encabezado:Periodo Hasta:(" & PerioHasta & "), NO es válido")
            End If

            If Not NumeroValido(CantReg, 12) Then
                Msg("Encabezado:Cantidad Registros:(" & CantReg & "), NO es un numero válido")
            End If

            If Not NumeroValido(TotalMonto, 16) Then
                Msg("Encabezado:Total Monto Facturado:(" & TotalMonto & "), NO es un numero válido")
            Else
                ' CDbl runs only after NumeroValido accepts the 16-character total, so the
                ' conversion should not fail on text here.
                If pValidaTotales = True And CDbl(TotalMonto) <> T3 Then
                    Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el especificado en el archivo (" & TotalMonto & ")")
                End If
            End If
            ' The typed range is accepted either as a whole year (Periodo "yyyy01" with
            ' PeriodoHasta "yyyy12" from the same year) or as a single period where both are
            ' equal. For example, "yyyy01" with "yyyy03" is reported.
            If Periodo.Trim = Mid(Periodo, 1, 4) & "01" And PeriodoHasta.Trim = Mid(Periodo, 1, 4) & "12" Then
            ElseIf Periodo.Trim <> PeriodoHasta.Trim Then
                Msg("Encabezado:Periodo Desde Digitado:(" & Periodo & "), no coincide con el Periodo Hasta Digitado:(" & PeriodoHasta & ")")
            End If

            ' When the user typed only a year, only the first four characters of each header
            ' period are compared. Otherwise the full six characters must match exactly.
            If Periodo.Trim.Length = 4 Then
                If Mid(PerioDesde, 1, 4) <> Periodo Then
                    Msg("Encabezado:Periodo Desde Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & PerioDesde & ")")
                End If
                If Mid(PerioHasta, 1, 4) <> PeriodoHasta Then
                    Msg("Encabezado:Periodo Hasta Digitado:(" & PeriodoHasta & "), NO coincide con el especificado en el archivo (" & PerioHasta & ")")
                End If
            Else
                If PerioDesde <> Periodo Then
                    Msg("Encabezado:Periodo Desde Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & PerioDesde & ")")
                End If
                If PerioHasta <> PeriodoHasta Then
                    Msg("Encabezado:Periodo Hasta Digitado:(" & PeriodoHasta & "), NO coincide con el especificado en el archivo (" & PerioHasta & ")")
                End If
            End If

            ' This comparison runs whether or not the header total passed NumeroValido, and it
            ' converts the total through CDoble, not CDbl.
            If pValidaTotales = True And CDoble(TotalMonto) <> T3 Then
                Msg("Encabezado:Monto Total Digitado:(" & T3 & "), NO coincide con el especificado en el archivo (" & TotalMonto & ")")
            End If

            ListaIden.Add("Control")

            ' Busca la identificacion en el archivo
            For i As Integer = 1 To (Lineas.Length - 1)
                plinea = plinea + 1

                ' plinea + 1 is the line's position in the file, header included. With 11 lines,
                ' at plinea 5 the label shows 6, the bar gets 100*6/11 ≈ 54.5, and the text shows
                ' CInt(45.45) = 45%.
                SetText(CStr(plinea + 1), Me.lblRegAct)
                SetText(CStr((100 * (plinea + 1)) / Lineas.Length), Me.pgBar)
                SetText("Verificando Errores " & CInt(100 * plinea / Lineas.Length) & "%", Me.lblDetalleBarra)

                linea = RTrim(Lineas(i))

                ' Detail lines are trimmed on the right first, so a line whose last amount field
                ' ends in spaces also fails the 92 test.
                If linea.Length <> 92 Then
                    If Len(linea) > 0 Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":la cantidad de caracteres:(" & Len(linea) & "), No es la Requerida : 92 " & Len(linea))
                    Else
                        ' A blank line ends the scan and is taken back out of the count, so a
                        ' trailing blank line does not change the record comparison. Any lines
                        ' after a blank one are never checked.
                        plinea = plinea - 1
                        Exit For
                    End If

                Else

                    'Valor del Campo Detalle
                    CampoDet(0) = linea.Substring(0, 15)
                    ' The detail offsets run 0-14 identification, 15 type, 16-60 name, 61-68
                    ' purchase date, 69-70 and 71-72 currencies, 73-79 a 7-character field, 80-91
                    ' amount: 15+1+45+8+2+2+7+12 = 92.
                    CampoDet(1) = linea.Substring(15, 1)
                    CampoDet(2) = linea.Substring(16, 45)
                    CampoDet(3) = linea.Substring(61, 8)
                    CampoDet(4) = linea.Substring(69, 2)
                    CampoDet(5) = linea.Substring(71, 2)
                    CampoDet(6) = linea.Substring(73, 7)
                    CampoDet(7) = linea.Substring(80, 12)


                    If Trim(CampoDet(0)) = "" Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":Rnc / Pasaporte (" & CampoDet(0) & ") invalido ")
                    End If


                    ' Type checks go step by step: not blank, one digit, accepted by T_Identif,
                    ' and only then checked against the identification. Types 1 and 2 go to
                    ' TipoIdentificacionValido and RncValido, and type 3 to Valida_CaracEspe. Any
                    ' other type that T_Identif accepts gets no further check of the
                    ' identification.
                    If Trim(CampoDet(1)) <> "" Then
                        If NumeroValido(CampoDet(1), 1) Then
                            If T_Identif(CInt(CampoDet(1)), False) Then
                                If CDbl(CampoDet(1)) < 3 And CDbl(CampoDet(1)) > 0 Then
                                    ' CodError is passed by reference, and whatever
                                    ' TipoIdentificacionValido leaves in it becomes part of the
                                    ' message.
                                    If Not TipoIdentificacionValido(CChar(CampoDet(1)), CampoDet(0), CodError) Then
                                        Msg("Detalle:Linea: " & CStr(plinea) & ": " & CodError & ": (" & CampoDet(0) & "), NO es válido para el Tipo de Identificación (" & CampoDet(1) & ")")
                                    End If

                                    If Not RncValido(CampoDet(0), True) Then
                                        Msg("Detalle:Linea: " & CStr(plinea) & ":RNC/Cédula: (" & CampoDet(0) & "), NO es válido ")
                                    End If

                                ElseIf CDbl(CampoDet(1)) = 3 Then

                                    If Not Valida_CaracEspe(CampoDet(0), False) Then
                                        Msg("Detalle:Linea: " & CStr(plinea) & ":El Pasaporte: (" & CampoDet(0) & "), es invalido")

                                    End If

                                End If

                            Else
                                Msg("Detalle:Linea: " & CStr(plinea) & ":Tipo de Identificación: (" & CampoDet(1) & "), NO es válido ")

                            End If

                        Else
                            Msg("Detalle:Tipo de Identificación:(" & CampoDet(1) & "), NO es un numero válido")

                        End If

                    Else
                        Msg("Detalle:Tipo de Identificación:(" & CampoDet(1) & "), NO es válido")

                    End If


                    If Trim(CampoDet(2)) = "" Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":El Nombre o Razon Social es Invalido")
                    Else
                        ' On a 92-character line, Substring(16, 45) always yields 45 characters,
                        ' so RazonSocial is given 45 here every time.
                        If Not RazonSocial(Len(CampoDet(2))) Then
                            Msg("Detalle:Linea: " & CStr(plinea) & ":El Nombre o Razon Social es: (" & CStr(Len(CampoDet(2))) & ") caracteres, debe contener 45")
                        End If
                    End If


                    ' The codes are trimmed before they are compared, so two blank currency fields
                    ' also count as equal and are reported.
                    If CampoDet(4).Trim = CampoDet(5).Trim Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":La Divisa de Origen: (" & CampoDet(4) & "), no debe ser igual a la Divisa de Destino : (" & CampoDet(5) & ")")
                    End If


                    ' A date made only of zeros (and spaces) skips FechaValida. For example,
                    ' "00000000" becomes "" after Replace, so its length is 0.
                    If CampoDet(3).Replace("0", "").Trim.Length > 0 And Not FechaValida(CampoDet(3)) Then
                        Msg("Detalle:Linea:" & CStr(plinea) & ": Fecha Compra:(" & CampoDet(3) & "),NO Valida")
                    End If
                    ' Compares the date's first six characters, yyyyMM, with the header periods as
                    ' text. With equal-length digit strings this follows calendar order, so
                    ' "yyyy05" falls within "yyyy01" to "yyyy12". This check runs even when the
                    ' date is all zeros.
                    If Not (CampoDet(3).Substring(0, 6) >= PerioDesde And CampoDet(3).Substring(0, 6) <= PerioHasta) Then
                        Msg("Detalle:Linea:" & CStr(plinea) & ": El Año/Mes de Fecha de Compra:(" & CampoDet(3) & "), No puede ser mayor al Periodo (" & PerioDesde & ")")
                    End If

                    ' Val reads the leading digits of the two-character code and gives 0 when
                    ' there are none, so a non-numeric code reaches Divisas as 0.
                    If Not Divisas(Val(CampoDet(4))) Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":El tipo de divisa origen no es válido ")
                    End If

                    If Not Divisas(Val(CampoDet(5))) Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":El tipo de divisa destino no es válido ")
                    End If

                    If Trim(CampoDet(6)) = "" Then
                        Msg("Detalle:Linea:" & CStr(plinea) & " Monto Facturado:(" & CampoDet(7) & "), Numero NO válido")
                    End If


                    ' Only amounts that NumeroValido accepts as 12-character numbers are added to
                    ' the computed total. Rejected ones are reported and left out.
                    If Not NumeroValido(CampoDet(7), 12) Then
                        Msg("Detalle:Linea:" & CStr(plinea) & " Monto Moneda Origen:(" & CampoDet(7) & "), Numero NO válido")
                    Else
                        TotalMontoFacturado = TotalMontoFacturado + CDbl(CampoDet(7))
                    End If

                    If Trim(CampoDet(7)) = "" Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":Monto Moneda Origen NO válido")
                    End If
                End If

            Next

            ' Val reads the zero-padded count, so "000000000010" equals 10. plinea holds the
            ' detail lines counted before any blank line.
            If plinea <> Val(CantReg) Then
                Msg("Encabezado:Cantidad de Registros en el Archivo:(" & CStr(CantReg) & "), NO Coincide con la Cantidad Calculada:(" & CStr(plinea) & ").")
            End If

            If pValidaTotales = True Then
                ' The computed sum is rounded to two decimals and may differ from T3 by up to 5.
                ' With T3 = 1000, a sum of 1003.456 rounds to 1003.46, a gap of 3.46, which
                ' passes. A sum of 1006 is reported.
                If Abs(T3 - Math.Round(TotalMontoFacturado, 2)) > 5 Then
                    Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el calculado (" & TotalMontoFacturado & ")")
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Checks a 613 file with the same steps as Valida_612 and the same parameters. Only the code
    ''' required in the header and the text of its messages differ, so a change to either routine
    ''' usually needs the same change in the other.
    ''' </summary>
    Private Sub Valida_613(ByVal RncCedula As String, ByVal Periodo As String, ByVal PeriodoHasta As String, ByVal T3 As Double, ByVal pValidaTotales As Boolean, ByRef IntCantErr As Integer)

        '' Variables Locales
        Dim CodigoInfo As String = "0"
        ' Starts at 0 and collects every detail amount that NumeroValido accepts. It is checked
        ' against T3 after the loop.
        Dim TotalMontoFacturado As Double
        Dim strAns As String = ""
        Dim CodError As String = ""

        ' strPath and plinea are form fields shared with other routines. They are reset here so
        ' that this run starts clean.
        strPath = ""
        Dim Reporte As StringBuilder = New StringBuilder

        plinea = 0
        Dim linea As String
        '1er Abre el Archivo , para Validar encabezado y Detalle
        Dim Lineas() As String = System.IO.File.ReadAllLines(Trim(txtpath.Text))

        'Almacenamos la Ruta del Archivo para utilizarlo en procesos de Reversion
        strPath = txtpath.Text

        ' This second open of the same path is closed at once, and no data is read through it.
        Dim sr As New StreamReader(Trim(txtpath.Text))
        sr.Close()
        'UBound(Lineas) indica que tiene un [1] registro por que encuentra salto de lineas

        ' Codigo 613 
        ' Ncaracteres = 92 

        Dim CampoDet(20) As String
        Dim CodigoInfoEnc As String
        Dim RncEnc As String
        Dim PerioDesde As String
        Dim PerioHasta As String
        Dim CantReg As String
        Dim TotalMonto As String

        Dim ListaIden As New ArrayList

        ' The shared message state is prepared before the first Msg call of this run.
        _Msg.Append("0")
        CantidadErrores = 0

        ' Mostrar Total, de registros
        SetText(CStr(Lineas.Length), Me.lblTotalR)

        ' Encabezado :
        ' 1. Codigo InF.        3               -> 613
        ' 2. Rnc / Cedula      11                             
        ' 3. Periodo Desde      6               -> yyyymm
        ' 4. Periodo Hasta      6               -> yyyymm
        ' 5. Cant.Registros    12 
        ' 6. Total Monto      16                             
        ' -- 

        'Validamos el encabezado del Archivo, antes de buscar los detalles 
        linea = RTrim(Lineas.FirstOrDefault())

        ' Almacena el Encabezado para usar despues en el Proceso de Validacion de listado (N)
        strEncabezadoArchivo = Lineas.FirstOrDefault()

        ' The header must be exactly 54 characters after its right-hand spaces are removed.
        ' Otherwise the field offsets below would not line up and no detail is checked.
        If linea.Length <> 54 Then

            Msg("Encabezado:La Longitud del encabezado :(" & CStr(linea.Length) & "), Debe Tener 54 caracteres ")

        Else


            CodigoInfoEnc = linea.Substring(0, 3)
            RncEnc = linea.Substring(3, 11)
            PerioDesde = linea.Substring(14, 6)
            PerioHasta = linea.Substring(20, 6)
            CantReg = linea.Substring(26, 12)
            TotalMonto = linea.Substring(38, 16)

            ' "613" is the only value accepted here, and a mismatch ends the routine before any
            ' other header check.
            If CodigoInfoEnc <> "613" Then
                Msg("Encabezado:Codigo Inf. en el Archivo:(" & CodigoInfoEnc & "), No Corresponde al Selecionado ->613")
                Exit Sub
            End If

            If Not RncValido(RncEnc, True) Then
                Msg("Encabezado:RNC/Cédula:(" & RncEnc & "),  NO es válido")
            End If

            ' The RNC is trimmed before this test, so padding in the 11-character field does not
            ' matter here. It does for RncValido above.
            If Trim(RncEnc) <> RncCedula Then
                Msg("Encabezado:RNC/Cédula:(" & RncEnc & "), NO Coincide con el Usuario Conectado")

            End If

            If Not ValidaFecha(PerioDesde, "yyyyMM") Then
                Msg("Encabezado:Periodo Desde:(" & PerioDesde & "), NO es válido")
            End If

            If Not ValidaFecha(PerioHasta, "yyyyMM") Then
                Msg("Encabezado:Periodo Hasta:(" & PerioHasta & "), NO es válido")
            End If

            ' The record count is only checked for format here. It is compared with the counted
            ' lines after the loop.
            If Not NumeroValido(CantReg, 12) Then
                Msg("Encabezado:Cantidad Registros:(" & CantReg & "), NO es un numero válido")
            End If

            If Not NumeroValido(TotalMonto, 16) Then
                Msg("Encabezado:Total Monto Facturado:(" & TotalMonto & "), NO es un numero válido")
            Else
                If pValidaTotales = True And CDbl(TotalMonto) <> T3 Then
                    Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el especificado en el archivo (" & TotalMonto & ")")
                End If
            End If
            ' The empty first branch is the accepted whole-year case, January to December of
            ' Periodo's year. In every other case, the typed start and end must be identical.
            If Periodo.Trim = Mid(Periodo, 1, 4) & "01" And PeriodoHasta.Trim = Mid(Periodo, 1, 4) & "12" Then
            ElseIf Periodo.Trim <> PeriodoHasta.Trim Then
                Msg("Encabezado:Periodo Desde Digitado:(" & Periodo & "), no coincide con el Periodo Hasta Digitado:(" & PeriodoHasta & ")")
            End If

            ' A typed four-character year is matched against the year part of each header period.
            ' A six-character period must match the header field exactly.
            If Periodo.Trim.Length = 4 Then
                If Mid(PerioDesde, 1, 4) <> Periodo Then
                    Msg("Encabezado:Periodo Desde Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & PerioDesde & ")")
                End If
                If Mid(PerioHasta, 1, 4) <> PeriodoHasta Then
                    Msg("Encabezado:Periodo Hasta Digitado:(" & PeriodoHasta & "), NO coincide con el especificado en el archivo (" & PerioHasta & ")")
                End If
            Else
                If PerioDesde <> Periodo Then
                    Msg("Encabezado:Periodo Desde Digitado:(" & Periodo & "), NO coincide con el especificado en el archivo (" & PerioDesde & ")")
                End If
                If PerioHasta <> PeriodoHasta Then
                    Msg("Encabezado:Periodo Hasta Digitado:(" & PeriodoHasta & "), NO coincide con el especificado en el archivo (" & PerioHasta & ")")
                End If
            End If

            ' This runs even when the header total failed NumeroValido above, so CDoble has to
            ' cope with that text.
            If pValidaTotales = True And CDoble(TotalMonto) <> T3 Then
                Msg("Encabezado:Monto Total Digitado:(" & T3 & "), NO coincide con el especificado en el archivo (" & TotalMonto & ")")
            End If

            ListaIden.Add("Control")

            ' Busca la identificacion en el archivo
            For i As Integer = 1 To (Lineas.Length - 1)
                plinea = plinea + 1

                SetText(CStr(plinea + 1), Me.lblRegAct)
                SetText(CStr((100 * (plinea + 1)) / Lineas.Length), Me.pgBar)
                ' The percentage uses plinea, but the bar above uses plinea + 1, so the two can
                ' differ by one line's share.
                SetText("Verificando Errores " & CInt(100 * plinea / Lineas.Length) & "%", Me.lblDetalleBarra)

                linea = RTrim(Lineas(i))

                If linea.Length <> 92 Then
                    If Len(linea) > 0 Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":la cantidad de caracteres:(" & Len(linea) & "), No es la Requerida : 92 " & Len(linea))
                    Else
                        ' Stopping at the first empty line means the record count below only
                        ' covers the lines before it.
                        plinea = plinea - 1
                        Exit For
                    End If

                Else

                    'Valor del Campo Detalle
                    CampoDet(0) = linea.Substring(0, 15)
                    ' The fields are cut at fixed offsets, and their lengths add up to the 92
                    ' characters the line was just checked for.
                    CampoDet(1) = linea.Substring(15, 1)
                    CampoDet(2) = linea.Substring(16, 45)
                    CampoDet(3) = linea.Substring(61, 8)
                    CampoDet(4) = linea.Substring(69, 2)
                    CampoDet(5) = linea.Substring(71, 2)
                    CampoDet(6) = linea.Substring(73, 7)
                    CampoDet(7) = linea.Substring(80, 12)


                    If Trim(CampoDet(0)) = "" Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":Rnc / Pasaporte (" & CampoDet(0) & ") invalido ")
                    End If


                    ' A blank type, a non-digit and a digit that T_Identif rejects each get their
                    ' own message. Only types 1 to 3 go on to check the identification itself.
                    If Trim(CampoDet(1)) <> "" Then
                        If NumeroValido(CampoDet(1), 1) Then
                            If T_Identif(CInt(CampoDet(1)), False) Then
                                ' Types 1 and 2 are the ones checked as RNC or cédula. The
                                ' identification must pass both TipoIdentificacionValido and
                                ' RncValido, and each failure is reported separately.
                                If CDbl(CampoDet(1)) < 3 And CDbl(CampoDet(1)) > 0 Then
                                    If Not TipoIdentificacionValido(CChar(CampoDet(1)), CampoDet(0), CodError) Then
                                        Msg("Detalle:Linea: " & CStr(plinea) & ": " & CodError & ": (" & CampoDet(0) & "), NO es válido para el Tipo de Identificación (" & CampoDet(1) & ")")
                                    End If

                                    If Not RncValido(CampoDet(0), True) Then
                                        Msg("Detalle:Linea: " & CStr(plinea) & ":RNC/Cédula: (" & CampoDet(0) & "), NO es válido ")
                                    End If

                                ElseIf CDbl(CampoDet(1)) = 3 Then

                                    ' Type 3 is treated as a passport, and only Valida_CaracEspe
                                    ' is applied to it.
                                    If Not Valida_CaracEspe(CampoDet(0), False) Then
                                        Msg("Detalle:Linea: " & CStr(plinea) & ":El Pasaporte: (" & CampoDet(0) & "), es invalido")

                                    End If

                                End If

                            Else
                                Msg("Detalle:Linea: " & CStr(plinea) & ":Tipo de Identificación: (" & CampoDet(1) & "), NO es válido ")

                            End If

                        Else
                            Msg("Detalle:Tipo de Identificación:(" & CampoDet(1) & "), NO es un numero válido")

                        End If

                    Else
                        Msg("Detalle:Tipo de Identificación:(" & CampoDet(1) & "), NO es válido")

                    End If


                    If Trim(CampoDet(2)) = "" Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":El Nombre o Razon Social es Invalido")
                    Else
                        ' Reached only when the name is not blank. The length passed is always 45,
                        ' since the field is cut from a 92-character line.
                        If Not RazonSocial(Len(CampoDet(2))) Then
                            Msg("Detalle:Linea: " & CStr(plinea) & ":El Nombre o Razon Social es: (" & CStr(Len(CampoDet(2))) & ") caracteres, debe contener 45")
                        End If
                    End If


                    If CampoDet(4).Trim = CampoDet(5).Trim Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":La Divisa de Origen: (" & CampoDet(4) & "), no debe ser igual a la Divisa de Destino : (" & CampoDet(5) & ")")
                    End If


                    ' And does not short-circuit, so FechaValida is called even for an all-zero
                    ' date. Its result is simply ignored in that case.
                    If CampoDet(3).Replace("0", "").Trim.Length > 0 And Not FechaValida(CampoDet(3)) Then
                        Msg("Detalle:Linea:" & CStr(plinea) & ": Fecha Compra:(" & CampoDet(3) & "),NO Valida")
                    End If
                    ' The date's yyyyMM is compared as text with the header periods. A date
                    ' outside the range, earlier or later, gets the same message.
                    If Not (CampoDet(3).Substring(0, 6) >= PerioDesde And CampoDet(3).Substring(0, 6) <= PerioHasta) Then
                        Msg("Detalle:Linea:" & CStr(plinea) & ": El Año/Mes de Fecha de Compra:(" & CampoDet(3) & "), No puede ser mayor al Periodo (" & PerioDesde & ")")
                    End If

                    ' Each currency code is checked on its own, after the equality check above, so
                    ' one line can get up to three currency messages.
                    If Not Divisas(Val(CampoDet(4))) Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":El tipo de divisa origen no es válido ")
                    End If

                    If Not Divisas(Val(CampoDet(5))) Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":El tipo de divisa destino no es válido ")
                    End If

                    ' Only tests that the 7-character field is not blank. The message itself shows
                    ' the amount field.
                    If Trim(CampoDet(6)) = "" Then
                        Msg("Detalle:Linea:" & CStr(plinea) & " Monto Facturado:(" & CampoDet(7) & "), Numero NO válido")
                    End If


                    ' Amounts are summed as Double only when valid, so invalid lines lower the
                    ' computed total that is compared with T3.
                    If Not NumeroValido(CampoDet(7), 12) Then
                        Msg("Detalle:Linea:" & CStr(plinea) & " Monto Moneda Origen:(" & CampoDet(7) & "), Numero NO válido")
                    Else
                        TotalMontoFacturado = TotalMontoFacturado + CDbl(CampoDet(7))
                    End If

                    ' A blank amount also fails NumeroValido above, so it is reported by both
                    ' checks.
                    If Trim(CampoDet(7)) = "" Then
                        Msg("Detalle:Linea: " & CStr(plinea) & ":Monto Moneda Origen NO válido")
                    End If
                End If

            Next

            ' Compares the header's declared record count with plinea, the number of detail lines
            ' read before the first blank line.
            If plinea <> Val(CantReg) Then
                Msg("Encabezado:Cantidad de Registros en el Archivo:(" & CStr(CantReg) & "), NO Coincide con la Cantidad Calculada:(" & CStr(plinea) & ").")
            End If

            If pValidaTotales = True Then
                ' The tolerance is 5 units either way: a gap of exactly 5 passes, and anything
                ' above it is reported together with the unrounded sum.
                If Abs(T3 - Math.Round(TotalMontoFacturado, 2)) > 5 Then
                    Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el calculado (" & TotalMontoFacturado & ")")
                End If
            End If

        End If

    End Sub

#End Region

#End Region

End Class
