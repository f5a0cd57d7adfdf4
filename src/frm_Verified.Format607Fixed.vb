' Checks a fixed-width 607 text file, chosen in txtpath, against the period, RNC/Cédula and typed
' totals that the caller passes in, and reports each problem through Msg. Valida_607 reads the
' whole file and checks the header first; its layout depends on whether the period is 201501 or
' later. It then walks the 82-character detail lines, splitting each into seven fields and
' checking identification type, NCF types, dates, amounts and duplicates while summing ITBIS and
' invoiced amounts. It finishes by comparing the counted records with the header count and, when
' pValidaTotales is set, the sums with T1 and T3. It shares form-level state (strPath, plinea,
' _Msg, CantidadErrores) and reports progress to the form's labels and progress bar through
' SetText.
Imports System.Math
Imports System.Text
Imports System.IO

Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Periodo is the typed period as digits, for example 201503 or 201312, and RncCedula must
    ''' match the header's emitter. T1 and T3 are the typed ITBIS and invoiced totals. Only a wrong
    ''' header length or file code ends the run early; every other check reports and carries on, so
    ''' one run can collect many errors.
    ''' </summary>
    Private Sub Valida_607(ByVal RncCedula As String, ByVal Periodo As String, ByVal T1 As Double, ByVal T2 As Double, ByVal T3 As Double, ByVal pValidaTotales As Boolean, ByRef IntCantErr As Integer)
        Dim TotalItbis As Double
        Dim TotaMonto As Double
        Dim Mvalor As String = "0"
        Dim MError As String = ""
        Dim MErrorIdentificacion As String = ""

        strPath = ""
        Dim vBuf As New StringBuilder

        plinea = 0

        Dim Lineas() As String
        ' The whole file is loaded at once. Index 0 is the header and every later index is a
        ' detail record.
        Lineas = File.ReadAllLines(Trim(Me.txtpath.Text))
        strPath = Me.txtpath.Text

        Dim Arr(20) As String

        Dim Linea As String
        Dim Encabezado As String

        Dim CodArchivo As String
        Dim RncEmisor As String
        Dim PeriodoArchivo As String
        Dim PeriodoNCF As String
        Dim CantidadReg As String
        Dim Totalizada As String

        Dim icolBuscar As New ArrayList
        Dim hs1 As New Hashtable
        ' Receipts dated before this cutoff get the extra check that ITBIS stays within 16% of the
        ' amount.
        Dim Fecha_Limite2012 As Date = #1/1/2013#

        PeriodoNCF = ""

        _Msg.Append("0")
        CantidadErrores = 0
        ' The count shown includes the header line.
        Call SetText(CStr(Lineas.Length), lblTotalR)

        ' Trailing spaces are cut so they do not spoil the exact length test, while
        ' strEncabezadoArchivo keeps the raw first line.
        Encabezado = RTrim(Lineas.FirstOrDefault())
        strEncabezadoArchivo = Lineas.FirstOrDefault()

        ' From 201501 the header period is yyyyMM: 3 code + 11 RNC + 6 period + 12 count + 16
        ' total = 48. Earlier files use a 4-digit year, giving 46.
        If CDbl(Periodo) >= 201501 Then
            If Not Encabezado.Length = 48 Then
                Msg("Encabezado:La Longitud del encabezado :(" & Encabezado.Length & "), Debe Tener 48 caracteres ")
                Exit Sub
            End If

            'Descomponer Encabezado
            CodArchivo = Encabezado.Substring(0, 3)
            RncEmisor = Encabezado.Substring(3, 11)
            PeriodoArchivo = Encabezado.Substring(14, 6)
            CantidadReg = Encabezado.Substring(20, 12)
            Totalizada = Encabezado.Substring(32, 16)

        Else
            If Not Encabezado.Length = 46 Then
                Msg("Encabezado:La Longitud del encabezado :(" & Encabezado.Length & "), Debe Tener 46 caracteres ")
                Exit Sub
            End If

            'Descomponer Encabezado
            CodArchivo = Encabezado.Substring(0, 3)
            RncEmisor = Encabezado.Substring(3, 11)
            PeriodoArchivo = Encabezado.Substring(14, 4)
            CantidadReg = Encabezado.Substring(18, 12)
            Totalizada = Encabezado.Substring(30, 16)
        End If


        'Validaciones del Encabezado

        If CDbl(Periodo) >= 201501 Then
            ' A 6-digit typed period is kept in PeriodoNCF for the per-line date check. Before
            ' 201501, Periodo is cut to its year (201312 becomes "2013") so that it can match the
            ' 4-digit header period; from 201501 the cut leaves it unchanged.
            If Len(Trim(Periodo)) = 6 Then
                PeriodoNCF = Periodo
                Periodo = Periodo.Substring(0, 6)
            End If
        Else
            If Len(Trim(Periodo)) = 6 Then
                PeriodoNCF = Periodo
                Periodo = Periodo.Substring(0, 4)
            End If
        End If

        ' A wrong file code stops the run, because every later offset assumes the 607 layout.
        If Not CodArchivo = "607" Then
            Msg("Encabezado:Codigo Inf. en el Archivo:(" & CodArchivo & "), No Corresponde al Selecionado ->607")
            Exit Sub
        End If

        If Not RncValido(RncEmisor, True) Then Msg("Encabezado:RNC/Cédula:(" & RncEmisor & "),  NO es válido")
        If Not Trim(RncEmisor) = RncCedula Then Msg("Encabezado:RNC/Cédula:(" & RncEmisor & "), NO Coincide con el Usuario Conectado")
        If CDbl(Periodo) >= 201501 Then
            If Not ValidaFecha(PeriodoArchivo, "yyyyMM") Then Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), NO es válido")
        Else
            If Not ValidaFecha(PeriodoArchivo, "yyyy") Then Msg("Encabezado:Periodo:(" & PeriodoArchivo & "), NO es válido")
        End If

        If Not NumeroValido(CantidadReg, 12) Then
            Msg("Encabezado:Cantidad Registros:(" & CantidadReg & "), NO es un numero válido")
        End If

        If Not NumeroValido(Totalizada, 16) Then
            Msg("Encabezado:Total Monto Facturado:(" & Totalizada & "), NO es un numero válido")
        Else
            ' The header total must equal T3 exactly, while the computed sum at the end is allowed
            ' a tolerance.
            If pValidaTotales And CDbl(Totalizada) <> T3 Then Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el especificado en el archivo (" & Totalizada & ")")
        End If

        If Not PeriodoArchivo = Periodo Then Msg("Encabezado:Periodo Digitado:(" & Periodo & "), NO conincide con el especificado en el archivo (" & PeriodoArchivo & ")")
        ' For pre-2015 periods Periodo now holds only the year, so this compares years, such as
        ' 2006 against 2007.
        If CDbl(Periodo) < 2007 Then Msg("Encabezado:Periodo Digitado:(" & Periodo & "), Debe ser mayor o igual al 2007")


        ' hs1 collects identification+NCF keys so repeated pairs can be detected further down; it
        ' starts with this one fixed entry.
        hs1.Add("Control", "Control")

        ' Starting at index 1 skips the header. plinea is the 1-based record number used in
        ' messages and later compared with the header count.
        For pCont = 1 To Lineas.Length - 1

            plinea = plinea + 1

            Call SetText(CStr(plinea + 1), lblRegAct)
            ' Progress is (plinea+1)*100/Lineas.Length; with 10 lines and plinea 4 it shows 50.
            Call SetText(CStr(((plinea + 1) * 100) / Lineas.Length), pgBar)
            Call SetText("Verificando Errores " & CInt((plinea * 100) / Lineas.Length) & "%", lblDetalleBarra)

            Linea = RTrim(Lineas(pCont))

            ' Records are 11+1+19+19+8+12+12 = 82 characters. A non-empty line of another length
            ' is reported and skipped, while the first empty line ends the loop uncounted, so
            ' anything after it is never read.
            If Not Linea.Length = 82 Then
                If Len(Linea) > 0 Then
                    Msg("Detalle:Linea: " & plinea & ":la cantidad de caracteres:(" & Len(Linea) & "), No es la Requerida : 82 " & Len(Linea))
                Else
                    plinea = plinea - 1
                    Exit For
                End If
            Else

                Arr(0) = Linea.Substring(0, 11)     'RNC o Cedula
                Arr(1) = Linea.Substring(11, 1)     'Tipo de Identificacion
                Arr(2) = Linea.Substring(12, 19)    'NCF
                Arr(3) = Linea.Substring(31, 19)    'NCF Modificada
                Arr(4) = Linea.Substring(50, 8)     'Fecha comprobante
                Arr(5) = Linea.Substring(58, 12)    'ITBIS
                Arr(6) = Linea.Substring(70, 12)    'Monto Facturado


                'Tipo de Identificacion
                If Not Trim(Arr(1)) = "" Then
                    'Validar si es numerico
                    If NumeroValido(Arr(1), 1) Then
                        'Validar que exista el tipo de Indentificacion 1,2,3
                        If T_Identif(CInt(Arr(1)), False) Then
                            'Validar Tipo de NCF
                            If CDoble(Arr(2).Substring(9, 2)) = 3 Or CDoble(Arr(2).Substring(9, 2)) = 4 Then
                                ' The two characters at NCF offset 9 give the receipt type used
                                ' throughout. For types 03 and 04, the modified NCF in Arr(3) must
                                ' itself be type 01, 02, 12, 14 or 15.
                                If Arr(3) > "" Then
                                    ' When the modified NCF fails Valida_Caracteres, the line
                                    ' falls to the check below that only accepts identification
                                    ' types 1 or 2 with a valid RNC/Cédula.
                                    If Valida_Caracteres(Arr(3)) Then
                                        If CDbl(Arr(3).Substring(9, 2)) = 1 Or CDbl(Arr(3).Substring(9, 2)) = 2 Or CDbl(Arr(3).Substring(9, 2)) = 12 _
                                        Or CDbl(Arr(3).Substring(9, 2)) = 14 Or CDbl(Arr(3).Substring(9, 2)) = 15 Then
                                            'Validar longitud del NCF Modificados
                                            If Not Arr(3).Trim.Length = 19 Then
                                                Msg("Detalle:Linea: " & plinea & ":NCF: (" & Arr(3) & "), NO es válido ")
                                            End If
                                            'Si el NCF es el tipo 02, al rnc / cedula debe ser de contribuyentes registrados
                                            If CDbl(Arr(3).Substring(9, 2)) = 2 Then
                                                ' For a modified NCF of type 02 the RNC is checked
                                                ' only under identification 1 or 2; other
                                                ' identification types pass without a message.
                                                If CDbl(Arr(1).Trim) = 1 Or CDbl(Arr(1).Trim) = 2 Then
                                                    'Validar el rnc / Cedula
                                                    If Not RncValido(Arr(0), True) Then
                                                        Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & Arr(0) & "), NO es válido ")
                                                    End If
                                                End If
                                            End If
                                            ' Modified types 01, 14 and 15 need identification 1
                                            ' or 2; any other type gets the message in the Else
                                            ' branch.
                                            If CDbl(Arr(3).Substring(9, 2)) = 1 Or CDbl(Arr(3).Substring(9, 2)) = 14 Or CDbl(Arr(3).Substring(9, 2)) = 15 Then
                                                If CDbl(Arr(1).Trim) = 1 Or CDbl(Arr(1).Trim) = 2 Then
                                                    'Validar el rnc / Cedula
                                                    If Not RncValido(Arr(0), True) Then
                                                        Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & Arr(0) & "), NO es válido ")
                                                    End If
                                                Else
                                                    Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & Arr(1) & "), NO es válido para el tipo de NCF: (" & Arr(3).Substring(9, 2) & ") ")
                                                End If
                                            End If
                                        Else
                                            Msg("Detalle:Linea: " & plinea & ":NCF Modificado: (" & Arr(3) & "), NO es válido para el Tipo de Comprobante (" & Arr(2).Substring(9, 2) & ")")
                                        End If
                                    Else
                                        If CDbl(Arr(1).Trim) = 1 Or CDbl(Arr(1).Trim) = 2 Then
                                            'Validar el rnc / Cedula
                                            If Not RncValido(Arr(0), True) Then
                                                Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & Arr(0) & "), NO es válido ")
                                            End If
                                        Else
                                            Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & Arr(1) & "), NO es válido ")
                                        End If
                                    End If
                                End If
                            Else
                                'Tipo de Identificiacion 1 o 2: RNC o Cedula
                                If CDbl(Arr(1)) < 3 And CDbl(Arr(1)) > 0 Then
                                    'Debe pasar la validacion de Formatos de Cedula o Rnc
                                    If Not TipoIdentificacionValido(CChar(Arr(1)), Arr(0), MErrorIdentificacion) Then
                                        ' MErrorIdentificacion is filled by
                                        ' TipoIdentificacionValido and names which format, RNC or
                                        ' Cédula, the value failed.
                                        Msg("Detalle:Linea: " & plinea & ": " & MErrorIdentificacion & ": (" & Arr(0) & "), NO es válido para el Tipo de Identificación (" & Arr(1) & ")")
                                    End If

                                    'Validar el rnc / Cedula
                                    If Not RncValido(Arr(0), True) Then
                                        Msg("Detalle:Linea: " & plinea & ":RNC/Cédula: (" & Arr(0) & "), NO es válido ")
                                    End If

                                    ' A type 12 receipt must carry the reporter's own RNC/Cédula,
                                    ' compared after trimming both sides.
                                    If CDoble(Arr(2).Substring(9, 2)) = 12 Then
                                        If Not Trim(Arr(0)) = Trim(RncEmisor) Then
                                            Msg("Detalle:Linea: " & plinea & ":Rnc/Cédula (" & Arr(0) & "), NO es válido. Debe ser el Rnc/Cédula de quien reporta para este tipo de comprobante ")
                                        End If
                                    End If
                                Else
                                    ' Identification types other than 1 and 2 that T_Identif
                                    ' accepts get through with type 02, and with type 14 only when
                                    ' they are 3. For example, identification 3 with an 01 NCF
                                    ' gets the message below.
                                    If Not CDoble(Arr(2).Substring(9, 2)) = 2 Then
                                        If CDoble(Arr(2).Substring(9, 2)) = 14 Then
                                            If Not CDbl(Trim(Arr(1))) = 3 Then
                                                Msg("Detalle:Linea: " & plinea & ": Tipo de Identificación (" & Arr(1) & "), no es válido para el Tipo de Comprobante (14)")
                                            End If
                                        Else
                                            Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & Arr(1) & "), NO es válido ")
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            Msg("Detalle:Linea: " & plinea & ":Tipo de Identificación: (" & Arr(1) & "), NO es válido ")
                        End If
                    Else
                        Msg("Detalle:Tipo de Identificación:(" & Arr(1) & "), NO es un numero válido")
                    End If
                Else
                    Msg("Detalle:Tipo de Identificación:(" & Arr(1) & "), NO es válido")
                End If

                'Validar formato de Fecha Comprobante
                'yyyyMMdd

                If Not PeriodoNCF = "" Then
                    ' PeriodoNCF is set whenever the typed period had 6 digits, so the date's
                    ' yyyyMM must match it: with period 201503, a date of 20150228 is reported.
                    ' Only when it is empty is the year compared with the header period.
                    If Not Arr(4).Substring(0, 6) = PeriodoNCF Then
                        Msg("Detalle:Linea:" & plinea & ": El Año/Mes de Fecha Comprobante:(" & Arr(4) & "),Es Diferente Al Periodo (" & PeriodoNCF & ")")
                    End If
                Else
                    If Not Arr(4).Substring(0, 4) = PeriodoArchivo Then
                        Msg("Detalle:Linea:" & plinea & ": El Año de Fecha Comprobante:(" & Arr(4) & "),Es Diferente Al Periodo (" & PeriodoArchivo & ")")
                    End If
                End If

                If Not Valida_Caracteres(Arr(2)) Then
                    Msg("Detalle:Linea: " & plinea & ":NCF: (" & Arr(2) & "), NO es válido ")
                End If

                'Verificar NCF vs RNC y Tipo Afecto
                If ValidaNCF(RncCedula, Arr(0).Trim, Arr(2).Trim, 607, MError, 1) = True Then
                    Msg("Detalle:Linea: " & plinea & ":" & MError)
                End If


                'Validar ValidaFecha
                If Not ValidaFecha(Arr(4), "yyyyMMdd") Then
                    Msg("Detalle:Linea:" & plinea & ": Fecha Comprobante:(" & Arr(4) & "),NO Valida")
                End If


                'Validar ITBI FACTURADO
                If Not NumeroValido(Arr(5), 12) Then
                    Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & Arr(5) & "), NO válido")
                Else
                    ' Type 04 ITBIS is subtracted and every other type is added, so 100 on an 01
                    ' line and 30 on an 04 line give 70.
                    If Numero_NoNegativo(CDbl(Arr(5))) Then
                        If CDoble(Arr(2).Substring(9, 2)) = 4 Then
                            TotalItbis = TotalItbis - CDbl(Arr(5))
                        Else
                            TotalItbis = TotalItbis + CDbl(Arr(5))
                        End If
                    Else
                        Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & Arr(5) & "), no puede ser negativo ")
                    End If
                End If


                'Validar Monto Facturado
                If Not NumeroValido(Arr(6), 12) Then
                    Msg("Detalle:Linea:" & plinea & " Monto Facturado:(" & Arr(6) & "), Numero NO válido")
                Else
                    ' A type 12 amount that fails Numero_NoNegativo is not reported as negative
                    ' here. It is added to the total when the line carries the reporter's
                    ' RNC/Cédula, and otherwise reported as having the wrong RNC.
                    If Not Numero_NoNegativo(CDbl(Arr(6))) And CDoble(Arr(2).Substring(9, 2)) = 12 Then
                        If Trim(Arr(0)) = Trim(RncEmisor) Then
                            TotaMonto = TotaMonto + CDbl(Arr(6))
                        Else
                            Msg("Detalle:Linea:" & plinea & " Para Comprobante Unico de Ingreso El Rnc/Cédula: (" & Arr(0) & ") debe ser de quien reporta")
                        End If
                    Else
                        ' Outside that type 12 case, non-negative amounts follow the same sign
                        ' rule as ITBIS: type 04 subtracts and others add.
                        If Numero_NoNegativo(CDbl(Arr(6))) Then
                            If CDoble(Arr(2).Substring(9, 2)) = 4 Then
                                TotaMonto = TotaMonto - CDbl(Arr(6))
                            Else
                                TotaMonto = TotaMonto + CDbl(Arr(6))
                            End If
                        Else
                            Msg("Detalle:Linea:" & plinea & " Monto Facturado:(" & Arr(6) & "), no puede ser negativo ")
                        End If
                    End If
                End If

                ' This cross-check of ITBIS against the amount runs only when the amount field
                ' parses, even if ITBIS itself was reported above.
                If NumeroValido(Arr(6), 12) Then
                    ' For type 12 lines that carry the reporter's RNC, any positive ITBIS is
                    ' rejected.
                    If CDoble(Arr(2).Substring(9, 2)) = 12 And Trim(Arr(0)) = Trim(RncEmisor) Then
                        If CDoble(Arr(5)) > 0 Then
                            Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & Arr(5) & "), NO es válido si el Monto Facturado es negativo")
                        End If
                    Else
                        If Numero_NoNegativo(CDbl(Arr(6))) Then
                            ' CDoble is used on both fields, so the comparison is numeric, not a
                            ' string comparison.
                            If CDoble(Arr(5)) > CDoble(Arr(6)) Then Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & Arr(5) & "), NO Puede ser Mayor que el Monto Facturado (" & Arr(6) & ") ")

                            ' FechaValida is tested first so the conversion only runs on a usable
                            ' date. Dates before 1/1/2013 allow ITBIS above 16% by at most 0.55:
                            ' an amount of 1000.00 gives 160.00, so 160.50 passes and 160.60 is
                            ' reported.
                            If FechaValida(Arr(4)) AndAlso CDate(ConvierteFecha(Arr(4), "yyyymmdd").ToShortDateString) < Fecha_Limite2012 Then

                                If CDoble(Arr(5)) > Round(CDoble(Arr(6)) * 0.16, 2) And Math.Abs(CDoble(Arr(5)) - Round(CDoble(Arr(6)) * 0.16, 2)) > 0.55 Then
                                    Msg("Detalle:Linea:" & plinea & " ITBIS Facturado:(" & Arr(5) & "), NO Puede ser Mayor que el 16 % del Monto Facturado (" & Arr(6) & ") ")
                                End If
                            End If

                        End If

                    End If
                End If

                '--------------------------------------------------
                'Verificar Repetido
                Try
                    ' The key joins the trimmed identification with the untrimmed NCF.
                    ' Hashtable.Add throws when the key already exists, and the Catch turns any
                    ' exception here into a repeated-NCF message.
                    hs1.Add(Arr(0).Trim + Arr(2), Arr(0).Trim + Arr(2))


                Catch exp As Exception
                    Msg("Detalle:Linea:" & plinea & " El NCF:(" & Arr(2) & ") Para el RNC (" & Arr(0) & "), Esta Repetido ")
                End Try

            End If

        Next

        ' Val reads the zero-padded count, so "000000000012" becomes 12. Compared with plinea, it
        ' shows whether the header count matches the detail lines read before any blank line.
        If Not plinea = Val(CantidadReg) Then
            Msg("Encabezado:Cantidad de Registros en el Archivo:(" & CantidadReg & "), NO Coincide con la Cantidad Calculada:(" & plinea & ").")
        End If

        If pValidaTotales Then
            ' The computed sums are rounded to 2 decimals and may differ from the typed totals by
            ' up to 5: with T1 = 1000, a sum of 1004.99 passes and 1005.01 is reported.
            If Math.Abs(T1 - Round(TotalItbis, 2)) > 5 Then Msg("Encabezado:Total ITBIS Facturado Digitado:(" & T1 & "), NO conicide con el calculado (" & TotalItbis & ")")
            If Math.Abs(T3 - Round(TotaMonto, 2)) > 5 Then Msg("Encabezado:Total Monto Facturado Digitado:(" & T3 & "), NO conicide con el calculado (" & TotaMonto & ")")
        End If

    End Sub


End Class
