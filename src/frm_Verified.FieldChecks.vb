' Validates the fields of tax report records for frm_Verified and handles the form's save, close
' and format-selection events. ValidaNCF parses a receipt number, checks its series, type and
' sequence, and applies the rules that link the reporting RNC and the reported RNC to the form
' code. It returns True on error and fills MSG, while the date, number, identifier and range
' helpers return True when the value is valid. BtnGuardar_Click copies the file at strPath beside
' the executable, Comprime packs it into a password-protected zip, and the zip is then moved to
' the path the user chose. cbFormato_SelectedValueChanged rearranges the input controls based on
' the first three characters of the selected format.
Option Strict Off
Option Explicit On
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Globalization

Partial Public Class frm_Verified

    Inherits System.Windows.Forms.Form

#Region "Validation_NCF"
    '''******************************************************************************
    '''Validación NCF y Exoneración
    '''******************************************************************************    

    Private Function ValidaNCF(ByVal pRncPrincipal As String, ByVal pRncReportado As String, ByVal pNCF1 As String, ByVal pFormulario As Integer, ByRef MSG As String, Optional ByVal pFlag As Integer = 1) As Boolean

        'Return true if there is an error

        Dim pSerie As String
        ' These are declared as strings but hold the CInt results from the 19-character layout, so
        ' the range checks below compare converted numbers under Option Strict Off.
        Dim strDivision As String
        Dim strMiembro As String
        Dim strModalidad As String
        Dim pTipoComprobante As String
        Dim pSecuencia As String
        ' Allowed series letters. Membership is tested with InStr against this comma list, and
        ' CompareMethod.Text makes the test case-insensitive.
        Dim pLstSerie As String = "A,P,B,E"
        Dim pLstTipoComprobante As String
        ' Type codes allowed for series E. Other series use pLstTipoComprobante, which is chosen
        ' below from the form code.
        Dim pLStTipoCompECF As String = "31,33,34,41,43,44,45,46,47"


        'quitar espacios
        pRncPrincipal = pRncPrincipal.Trim()
        ' All three values are trimmed up front because equality between the two RNCs decides
        ' several errors below. A Nothing argument throws here, outside any Try.
        pRncReportado = pRncReportado.Trim()
        pNCF1 = pNCF1.Trim()

        'arreglos para la validacion de Ncfs
        If pFormulario = "610" Then
            ' pFormulario is an Integer compared with string literals, and Option Strict Off
            ' converts it, so 610 selects this list. Any form code not listed falls to the default
            ' list in the Else branch.
            pLstTipoComprobante = "01,03,04,11,12,13,14,15"
        ElseIf pFormulario = "606" Then
            pLstTipoComprobante = "01,03,04,11,12,13,14,15,17"
        ElseIf pFormulario = "607" Then
            pLstTipoComprobante = "01,02,03,04,12,14,15,16"
        ElseIf pFormulario = "608" Then
            pLstTipoComprobante = "01,02,03,04,11,12,13,14,15,16,17,46"
        Else
            pLstTipoComprobante = "01,02,03,04,11,12,13,14,15"
        End If



        ''VALIDACION DE NCF
        If Mid(pNCF1, 1, 1).ToUpper = "B" Then
            ' Series B needs 11 characters: the letter, a 2-digit type and an 8-digit sequence.
            ' For example, B0100000005 gives type 01 and sequence 5.
            If pNCF1.Trim.Length <> 11 Then
                MSG = "NCF Invalido !"
                Return True
            Else
                pSerie = pNCF1.Trim.Substring(0, 1).ToUpper
                pTipoComprobante = pNCF1.Trim.Substring(1, 2)
                If IsNumeric(pNCF1.Trim.Substring(3, 8)) = True Then
                    pSecuencia = CDbl(pNCF1.Trim.Substring(3, 8))
                Else
                    MSG = "NCF Invalido !"
                    Return True
                End If
            End If
        ElseIf Mid(pNCF1, 1, 1).ToUpper = "E" Then
            ' Series E needs 13 characters: the letter, a 2-digit type and a 10-digit sequence.
            ' For example, E310000000012 gives type 31 and sequence 12.
            If pNCF1.Trim.Length <> 13 Then
                MSG = "e-NCF Invalido !"
                Return True
            Else
                pSerie = pNCF1.Trim.Substring(0, 1).ToUpper
                pTipoComprobante = pNCF1.Trim.Substring(1, 2)
                If IsNumeric(pNCF1.Trim.Substring(3, 10)) = True Then
                    pSecuencia = CDbl(pNCF1.Trim.Substring(3, 10))
                Else
                    MSG = "e-NCF Invalido !"
                    Return True
                End If
            End If

        Else

            ' Any other first letter uses the 19-character layout: series letter, 2-digit
            ' division, 3-digit member, 3-digit modality, 2-digit type, and an 8-digit sequence
            ' starting at index 11.
            If pNCF1.Trim.Length <> 19 Then
                MSG = "NCF Invalido !"
                Return True
            Else
                Try
                    pSerie = pNCF1.Substring(0, 1).ToUpper
                    ' CInt throws on non-numeric text, and the Catch below turns that into the
                    ' generic invalid-NCF message.
                    strDivision = CInt(pNCF1.Substring(1, 2))
                    strMiembro = CInt(pNCF1.Substring(3, 3))
                    strModalidad = CInt(pNCF1.Substring(6, 3))
                    pTipoComprobante = pNCF1.Substring(9, 2)
                    If IsNumeric(pNCF1.Trim.Substring(3, 10)) = True Then
                        pSecuencia = CDbl(pNCF1.Trim.Substring(11, 8))
                    Else
                        MSG = "NCF Invalido !"
                        Return True
                    End If

                    'Codigo Division
                    If (strDivision < 1 Or strDivision > 99) Then
                        MSG = "NCF: Codigo Division (" & strDivision & ") NO válido !"
                        Return True
                    End If

                    'Codigo Miembro
                    If (strMiembro < 1 Or strMiembro > 999) Then
                        MSG = "NCF: Codigo Punto Emision (" & strMiembro & ") NO válido !"
                        Return True
                    End If

                    'Codigo Modalidad
                    If (strModalidad < 1 Or strModalidad > 999) Then
                        MSG = "NCF: Codigo Area de Impresion (" & strModalidad & ") NO válido !"
                        Return True
                    End If

                Catch ex As Exception
                    MSG = "NCF Invalido ! "
                    Return True
                End Try

            End If
        End If

        Try

            '1. Serie no válida
            If (InStr(pLstSerie, pSerie, CompareMethod.Text)) = 0 Then
                MSG = "NCF: Serie (" & pSerie & ") No Valida !"
                Return True
            End If

            '8. Tipo de Comprobante NO VALIDO
            '9. Tipo ECF NO VALIDO
            If pSerie <> "E" And (InStr(pLstTipoComprobante, pTipoComprobante, CompareMethod.Text)) = 0 Or pSerie = "E" And (InStr(pLStTipoCompECF, pTipoComprobante, CompareMethod.Text)) = 0 Then
                MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & ") NO válido !"
                Return True
            End If


            'TODOS LOS NCF SECUENCIAS DE 8 DIGITOS
            If pSerie <> "E" And Not pSecuencia >= 1 And pSecuencia <= 99999999 Or pSerie = "E" And Not (pSecuencia >= 1 And pSecuencia <= 9999999999) Then
                MSG = "NCF: Secuencia (" & pSecuencia & ") No Valida !"
                Return True
            End If


            ' 10. Si el TIPO de Comprobante es <> 13,43,12 entonces EL Numero de RNC Reportado puede ser
            '     Diferente del Numero de RCN del Reportante
            '11. Si el tipo de Comprobante es = 13,43,12 entonces el RCN del Reportado debe ser = al RCN
            '12. El RNC Reportado no debe ser = al RNC del Reportante
            If InStr("01,02,03,04,11,12,13,14,15,16,17,31,33,34,41,43,44,45,46,47", pTipoComprobante, CompareMethod.Text) > 0 Then

                If InStr("12,13,43", pTipoComprobante, CompareMethod.Text) > 0 Then

                    ' Type 12 is refused in 606. In 607 the reported RNC must equal the reporting
                    ' one, 608 and 609 skip the comparison, and any other form requires the two to
                    ' differ.
                    If pTipoComprobante = "12" Then

                        '606 NO ACEPTA 12!!!!
                        If InStr("606", pFormulario.ToString, CompareMethod.Text) > 0 Then
                            MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & "), no es valido para este formato!"
                            Return True
                        End If

                        '607 Ventas debe ser el mismo!
                        If InStr("607", pFormulario.ToString, CompareMethod.Text) > 0 Then
                            If pRncPrincipal <> pRncReportado Then
                                MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & "), El RNC Reportado debe ser el Mismo del Contribuyente !"
                                Return True
                            End If
                            'No Obligatorio para 608 y 609!!!

                        ElseIf InStr("608,609", pFormulario.ToString, CompareMethod.Text) > 0 Then


                            'Para Los demas tiene que ser diferente!
                        ElseIf pRncPrincipal = pRncReportado Then
                            MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & "), El RNC Reportado no debe ser el Mismo del Contribuyente !"
                            Return True
                        End If

                    ElseIf pTipoComprobante = "13" Or (pSerie = "E" And pTipoComprobante = "43") Then

                        '607 NO ACEPTA 13!!!!
                        If InStr("607", pFormulario.ToString, CompareMethod.Text) > 0 Then
                            MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & "), no es valido para este formato!"
                            Return True
                        End If

                        '606 Tiene que ser el mismo!
                        If InStr("606", pFormulario.ToString, CompareMethod.Text) > 0 Then
                            If pRncPrincipal <> pRncReportado Then
                                MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & "), El RNC Reportado debe ser el Mismo del Contribuyente !"
                                Return True
                            End If
                            'No Obligatorio para 608 y 609!!!

                        ElseIf InStr("608,609", pFormulario.ToString, CompareMethod.Text) > 0 Then


                            'Para Los demas tiene que ser diferente!
                        ElseIf pRncPrincipal = pRncReportado Then
                            MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & "), El RNC Reportado no debe ser el Mismo del Contribuyente !"
                            Return True
                        End If

                    End If

                Else
                    'diferente
                    If InStr("606,607,608,609,612,613", pFormulario.ToString, CompareMethod.Text) = 0 Then
                        If pRncPrincipal = pRncReportado Then
                            MSG = "NCF: Tipo Comprobante (" & pTipoComprobante & "), El RNC Reportado no debe ser el Mismo del Contribuyente !"
                            Return True
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            ' Any conversion or string error during the rule checks is reported as a generic
            ' invalid NCF.
            MSG = "NCF Invalido ! "
            Return True
        End Try

        ' False means every check passed, and MSG is left untouched on this path.
        Return False

    End Function


    '''******************************************************************************
    '''Verifica que sea un formato de fecha valida!!!
    '''******************************************************************************
    Private Function FechaValida(ByVal strFecha As String) As Boolean

        ' Wraps ValidaFecha with the eight-digit year-month-day layout, so a value in any other
        ' layout, a future date or a year before 2004 is rejected.
        If ValidaFecha(strFecha, "yyyyMMdd") Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Parses with exactly the given layout and, unlike ValidaFecha, lets a FormatException reach
    ''' the caller. ParseExact uses the explicit format argument, so the ShortDatePattern setting
    ''' does not change the result.
    ''' </summary>
    Private Function ConvierteFecha(ByVal Fecha As String, ByVal format As String) As Date

        ' Crear formato especial.
        Dim Formatos As New System.Globalization.DateTimeFormatInfo
        Formatos.ShortDatePattern = format

        ' Crear variable a partir del formato especial.
        Dim FechaPrueba As Date = DateTime.ParseExact(Fecha, format, Formatos)

        Return FechaPrueba

    End Function

    ''' <summary>
    ''' Returns True only when the text parses exactly in the given layout, is not later than the
    ''' current moment, and has a year of 2004 or later. Parse errors are caught and reported as
    ''' False.
    ''' </summary>
    Private Function ValidaFecha(ByVal Fecha As String, ByVal format As String) As Boolean

        Try
            ' Crear formato especial.
            Dim Formatos As New System.Globalization.DateTimeFormatInfo
            ' A new DateTimeFormatInfo is culture-independent, so parsing does not depend on the
            ' machine's regional settings.
            Formatos.ShortDatePattern = format

            ' Crear variable a partir del formato especial.
            Dim FechaPrueba As Date = DateTime.ParseExact(Fecha, format, Formatos)

            ' Now includes the time of day, while a parsed value is midnight. For example, a
            ' yyyyMM value becomes the first day of that month, so the current month compares as
            ' not later and passes.
            Dim fechaActual As Date = Now

            If Date.Compare(FechaPrueba, fechaActual) > 0 Then
                Return False
            End If

            ' A well-formed date is still rejected when its year is before 2004.
            If Year(FechaPrueba) < 2004 Then
                Return False
            End If

        Catch ex As Exception
            Return False 'Error. No se recibió una fecha válida.
        End Try

        Return True 'la fecha esta OK!
    End Function

#End Region

#Region "Validaciones_Generales_RDA"
    'VALIDACION DE RNC
    'RNC debe se 9 o 11 digitos numericos
    'Digito de verificacion entre 0 y 9
    Private Function RncValido(ByVal strRnc As String, Optional ByVal ValidarCedulaRD As Boolean = True) As Boolean

        ' The trimmed text must be numeric and exactly 9 or 11 characters long. Length 10 and
        ' anything outside 9 to 11 return False.
        Dim strNew As String = Trim(strRnc)

        ' Accepts 9 or 11 numeric characters. An 11-character value of all zeros is rejected.
        If strNew.Length < 9 Or IsNumeric(strNew) = False Or strNew.Length > 11 Or strNew.Length = 10 Then
            Return False
        Else

            ' The final character, which acts as the check digit, must be numeric on its own, even
            ' when IsNumeric accepted the whole string.
            Dim RNCFact As String = Microsoft.VisualBasic.Right(strNew, 1)
            If IsNumeric(RNCFact) = False Then
                Return False
            ElseIf strNew.Length = 11 And strNew = "00000000000" Then
                Return False
            Else
                Return True
            End If
        End If

    End Function

#End Region

#Region "Verificador_de_Integridad"

    ' =====================================================================
    '  SUBRUTINA PRINCIPAL
    ' =====================================================================
    'La función GenDV_Para_Republica_Dominicana devuelve el dígito verificador del rif.
    'La función sólo se ejecuta si el rif tiene ocho o diez dígitos.
    Private Function GenDV_Para_Republica_Dominicana(ByVal rif As String) As Integer
        ' dig_ver is reused in the 10-digit loop to hold each weighted product, and suma
        ' accumulates across the loop.
        Dim dig_ver As Integer, suma As Integer, i As Byte, residuo As Integer, mul As String, cociente As Double
        dig_ver = 0
        suma = 0
        cociente = 0
        residuo = 0

        ' The 8-digit routine weights the positions by the digits of mul and takes the sum modulo
        ' 11. A remainder of 0 returns 2, a remainder of 1 returns 1, and any other remainder
        ' returns 11 minus it. For 10000000 the sum is 7, the remainder 7, and the result 4.
        If Len(rif) = 8 Then

            ' RUTINA DE VERIFICACIÓN PARA 8 DÍGITOS
            ' ==============================================
            mul = "79865432"
            For i = 1 To 8
                suma = suma + CDbl(Mid(rif, i, 1)) * CDbl(Mid(mul, i, 1))
            Next
            cociente = (suma / 11)
            ' Subtracting Int(suma / 11) * 11 from suma gives the remainder of suma divided by 11.
            residuo = suma - Int(cociente) * 11
            ' ===============================================
            If residuo = 0 Then
                Return 2
            ElseIf residuo = 1 Then
                Return 1
            Else
                Return 11 - residuo
            End If
        ElseIf Len(rif) = 10 Then

            ' RUTINA DE VERIFICACIÓN PARA 10 DÍGITOS
            ' ===================================================
            mul = "1212121212"
            ' The 10-digit routine uses alternating weights of 1 and 2. A two-digit product adds
            ' both of its digits, so 7 times 2 gives 14, which adds 1 plus 4.
            For i = 1 To 10
                dig_ver = CDbl(Mid(rif, i, 1)) * CDbl(Mid(mul, i, 1))
                suma = suma + CDbl(Mid(dig_ver, 1, 1)) + IIf(dig_ver > 9, Mid(dig_ver, 2, 1), 0)
            Next
            ' CInt rounds half to even, so suma/10 may round either way, and the next line adds 10
            ' when the result fell below suma. For a sum of 25: CInt(2.5) is 2, 20 rises to 30,
            ' and the result is 5. A sum that is already a multiple of ten yields 0.
            cociente = CInt(suma / 10) * 10
            If cociente < suma Then cociente = cociente + 10
            Return cociente - suma
            ' ===================================================
        Else
            ' Nothing in an Integer function becomes 0, so any other length returns 0, which looks
            ' the same as a computed check digit of 0.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' True when the trimmed text is numeric, has exactly plongitud characters, ends in a digit and
    ''' contains no comma. The last-digit test rejects text that IsNumeric accepts but that ends in
    ''' something other than a digit.
    ''' </summary>
    Private Function NumeroValido(ByVal pNumero As String, ByVal plongitud As Integer) As Boolean

        'Nuevo En Verificador!!!!

        pNumero = Trim(pNumero)
        Dim strNumero As String = Strings.Right(pNumero, 1)
        If Not IsNumeric(pNumero) Or (Not Len(Trim(pNumero)) = plongitud) Or Not IsNumeric(strNumero) Or pNumero.IndexOf(",") > -1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Text that is empty after trimming returns False, and a Nothing argument throws on Trim. With
    ''' AceptaNegativos, length is never checked. Without it, a minus sign is also rejected, and
    ''' when ValidaLongitud is set the trimmed length must equal plongitud.
    ''' </summary>
    Protected Function NumeroValido(ByVal pNumero As String, ByVal plongitud As Integer, ByVal AceptaNegativos As Boolean, ByVal ValidaLongitud As Boolean) As Boolean

        Dim esValido As Boolean = True

        Dim temp As String = pNumero.Trim()

        If String.IsNullOrEmpty(temp) Then
            Return False
        Else

            ' temp is already trimmed, so Len(temp) - 1 is the index of its last character.
            Dim strNumero As String = temp.Trim().Substring(Len(temp) - 1, 1)

            If AceptaNegativos Then

                If Not IsNumeric(temp) Or Not IsNumeric(strNumero) Or temp.IndexOf(",") > -1 Then
                    esValido = False
                End If

            Else

                If Not IsNumeric(temp) Or Not IsNumeric(strNumero) Or temp.IndexOf(",") > -1 Or temp.IndexOf("-") > -1 Then
                    esValido = False
                End If

                If ValidaLongitud Then
                    If Not Len(Trim(temp)) = plongitud Then
                        esValido = False
                    End If
                End If

            End If

            Return esValido

        End If

    End Function


#End Region

#Region "Archivo_Declaracion"

    Private Sub frm_Verified_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Runs on every close, whatever the close reason, and the close is not cancelled here.
        Cerrar_Thread()

    End Sub

    ''' <summary>
    ''' The user picks a destination first. strPath is then copied beside the executable, zipped
    ''' there and moved to the chosen file. The working text copy is removed whether or not the
    ''' dialog is accepted.
    ''' </summary>
    Private Sub BtnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click

        Dim savefile As SaveFileDialog = New SaveFileDialog
        Try
            ' A leftover copy is deleted first because File.Copy without overwrite throws when the
            ' target already exists.
            If File.Exists(Application.StartupPath & "\" & strArchivoTXT) Then
                File.Delete(Application.StartupPath & "\" & strArchivoTXT)
            End If
            If File.Exists(strPath) Then
                savefile.Filter = "RAR Files(*.rar)|*.rar"
                savefile.InitialDirectory = "C:\"
                savefile.FileName = strArchivoZIP & ".zip"
                Dim dialogresult As DialogResult = savefile.ShowDialog()
                If dialogresult = Windows.Forms.DialogResult.OK Then
                    File.Copy(strPath, Application.StartupPath & "\" & strArchivoTXT)
                    Comprime(Application.StartupPath & "\" & strArchivoZIP & ".zip", strArchivoTXT, Application.StartupPath & "\" & strArchivoTXT, strArchivoZIP)
                    Dim strSave As String
                    strSave = savefile.FileName
                    ' File.Move throws if the destination exists, so an existing file there is
                    ' deleted first. The case-insensitive full-path comparison stops it from
                    ' deleting the freshly built zip when the chosen path is that same file.
                    If File.Exists(strSave) AndAlso String.Compare(Path.GetFullPath(strSave), Path.GetFullPath(Application.StartupPath & "\" & strArchivoZIP & ".zip"), True) <> 0 Then
                        File.Delete(strSave)
                    End If
                    File.Move(Application.StartupPath & "\" & strArchivoZIP & ".zip", strSave)
                End If
                If File.Exists(Application.StartupPath & "\" & strArchivoTXT) Then
                    File.Delete(Application.StartupPath & "\" & strArchivoTXT)
                End If
            Else
                ' A missing source file is shown through the same message box as any other error.
                Throw New FileNotFoundException()
            End If
        Catch ex As FileNotFoundException
            MsgBox(ex.Message, MsgBoxStyle.Information, strNombreProject)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, strNombreProject)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one entry, named pNombre plus .txt, into pNombreZip at compression level 7. The
    ''' password is taken from OnlyNombreZIP after its tokens are replaced.
    ''' </summary>
    Private Sub Comprime(ByVal pNombreZip As String, ByVal pNombre As String, ByVal pNombreFull As String, ByVal OnlyNombreZIP As String)

        Dim strm As ZipOutputStream
        'Nombre del Archivo ZIP a generar
        strm = New ZipOutputStream(File.Create(pNombreZip))
        'Nivel de Compresión
        strm.SetLevel(7)

        'Abre el Archivo a Comprimir
        Dim str As FileStream = File.OpenRead(pNombreFull)
        ' The whole source file is buffered in memory and written to the entry in one call.
        Dim buffer(str.Length - 1) As Byte

        'Lee el Archivo a partir del Buffer
        str.Read(buffer, 0, buffer.Length)
        Dim entry As ZipEntry = New ZipEntry(pNombre & ".txt")

        'Agrega al Documento Zip los datos del Archivo

        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgrs", "/")
        ' Each token is turned back into a character that Windows file names cannot contain. Mid
        ' then takes up to ten characters from position 58 of the result, or fewer when the name
        ' is shorter.
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgls", "\")
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgpu", ":")
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dga", "*")
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgq", "?")
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgc", """")
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgma", "<")
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgme", ">")
        OnlyNombreZIP = Replace(OnlyNombreZIP, "@dgpi", "|")
        strm.Password = Mid(OnlyNombreZIP, 58, 10)

        ' The password is set before PutNextEntry, so it applies to the entry written next.
        strm.PutNextEntry(entry)

        strm.Write(buffer, 0, buffer.Length)

        ' Termina, Cierra y Libera los Recursos
        strm.Finish()
        ' Finish writes the zip directory, and Close also closes the file stream opened by
        ' File.Create. The source stream is closed last.
        strm.Close()
        str.Close()
    End Sub

#End Region


#Region "Manejo de Errores"

    Private Sub btnVerErr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerErr.Click
        ' The button simply delegates to Procesar_Error.
        Procesar_Error()
    End Sub

#End Region

#Region "Archivo_Validados"

    ''' <summary>
    ''' Non-numeric text maps to 0 instead of throwing, which Valida_CaracEspe relies on when it
    ''' tests for values below 1.
    ''' </summary>
    Private Function CDoble(ByVal pstr As String) As Double
        If IsNumeric(pstr) Then
            Return CDbl(pstr)
        Else
            Return 0

        End If
    End Function

    ''' <summary>
    ''' True when the first character is an ASCII letter and characters 2 through 19 are all digits.
    ''' Anything after position 19 is ignored.
    ''' </summary>
    Public Function Valida_Caracteres(ByVal strIn As String) As Boolean
        Dim bReturn As Boolean = True
        If Not System.Text.RegularExpressions.Regex.IsMatch(Mid(strIn, 1, 1), "^[a-zA-Z]$") Then
            bReturn = False
        ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(Mid(strIn, 2, 18), "^\d+$") Then
            bReturn = False
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' strErr is set from the length alone, as a noun phrase for the caller's message, before the
    ''' type is checked. Type 1 needs a valid 9-digit value and type 2 a valid 11-digit value, both
    ''' checked with NumeroValido. Any other type character passes unchecked.
    ''' </summary>
    Private Function TipoIdentificacionValido(ByVal strTBien As Char, ByVal prnc As String, ByRef strErr As String) As Boolean
        Dim bReturn As Boolean = True
        If prnc.Trim().Length = 11 Then
            strErr = "La Cédula"
        Else
            strErr = "El Rnc"
        End If

        If (strTBien = "1" Or strTBien = "2") Then
            Select Case (strTBien)
                Case "1" 'Registro de Contribuyente

                    If prnc.Trim().Length <> 9 Then  ''1.Longitud invalida (9)
                        bReturn = False
                    ElseIf Not NumeroValido(prnc.Trim(), prnc.Trim().Length) = True Then
                        bReturn = False
                    Else

                    End If

                Case "2" 'Cédula de identidad y electoral

                    If prnc.Trim().Length <> 11 Then  ''1.Longitud invalida (11)
                        bReturn = False
                    ElseIf Not NumeroValido(prnc.Trim(), prnc.Trim().Length) = True Then
                        bReturn = False
                    Else

                    End If


            End Select
        Else 'Exportacion LLena solo con "3" los espacios!
            bReturn = True
        End If

        Return bReturn

    End Function

    Public Function Numero_NoNegativo(ByVal dbNumber As Double) As Boolean
        Dim bReturn As Boolean = True
        ' Zero counts as valid, and only strictly negative values fail.
        If dbNumber < 0 Then
            bReturn = False
        Else
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' The newer layout accepts only types 1 and 2, while the older layout also accepts 3.
    ''' </summary>
    Private Function T_Identif(ByVal Val As Integer, Optional ByVal NewVersion As Boolean = False) As Boolean
        If NewVersion Then
            If Val > 2 Or Val <= 0 Then
                Return False
            Else
                Return True
            End If
        Else
            If Val > 3 Or Val <= 0 Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Text of five or more trimmed characters is read as yyyyMM, and shorter text as yyyy. Both go
    ''' through ValidaFecha, so a future period or a year before 2004 fails, and on failure focus
    ''' returns to the box.
    ''' </summary>
    Private Function Val_Periodo(ByVal strPeriodo As String, ByVal objText As TextBox, ByRef strErr As String) As Boolean
        Dim bReturn As Boolean = True
        If Len(Trim(objText.Text)) >= 5 Then

            ' yyyyMM parses to the first day of the month, so the current month passes the
            ' not-in-future check.
            If (Not ValidaFecha(objText.Text, "yyyyMM")) Then
                strErr = "Periodo incorrecto ej. (" & Now.Year & "02)"
                objText.Focus()
                bReturn = False
            Else

            End If

        Else

            If (Not ValidaFecha(objText.Text, "yyyy")) Then
                strErr = "Periodo incorrecto ej. (" & Now.Year & ")"
                objText.Focus()
                bReturn = False
            Else

            End If

        End If

        Return bReturn
    End Function

    'Valida si un string tiene caracteres especiales, retorna Falso si tiene caracteres especiales ingresados por parametro.
    Public Function Valida_CaracEspe(ByVal strIn As String, Optional ByVal validaLength As Boolean = False) As Boolean
        ' With validaLength, text longer than 11 characters must convert to at least 1. CDoble
        ' turns non-numeric text into 0, so such text fails.
        If validaLength Then
            If strIn.Length > 11 AndAlso CDoble(strIn.Trim) < 1 Then
                Return False
            End If
        End If
        ' The bracket is a single character class, so any comma, hyphen, @, !, #, $, %, ^, &, *,
        ' parenthesis, colon, ?, <, > or | makes the text invalid.
        If System.Text.RegularExpressions.Regex.IsMatch(strIn, "[(,)\(\-)\(@)\(!)\(#)\($)\(%)\(^)\(&)\(*)\())\(()\(:)\(?)\(<)\(>)\(|)]") Then
            Return False
        End If
        Return True
    End Function

    Private Function RazonSocial(ByVal Val As Integer) As Boolean
        Dim bReturn As Boolean = True
        ' Accepts codes 1 through 45.
        If Val > 45 Or Val <= 0 Then
            bReturn = False
        End If
        Return bReturn
    End Function

    Private Function Divisas(ByVal Val As Integer) As Boolean
        Dim bReturn As Boolean = True
        ' Accepts codes 1 through 11.
        If (Val > 11 Or Val < 1) Then
            bReturn = False
        End If
        Return bReturn
    End Function

#End Region

#Region "Formularios"

    Private Sub cbFormato_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbFormato.SelectedValueChanged

        ' Every change starts from cleared fields with the ITBIS and amount controls shown. Then
        ' the branch for the selected format adjusts them, and a format that matches no branch
        ' keeps this default.
        Clear_Text()
        Label4.Visible = True
        lblRet.Visible = True
        Label6.Visible = True
        txtITBIFac.Visible = True
        txtITBISRet.Visible = True
        txtMontoFac.Visible = True

        ' The comparison converts the first three characters to a number, so the format text must
        ' begin with digits.
        If Mid(Trim(cbFormato.Text), 1, 3) = 606 Then

            txtPeriodo.Width = 183
            Cambiar_608_Normal()
            Cambiar_612613_Normal()
            Visible_True()
            Cambiar_606_Cambio()
            lblG.Visible = False
            txtPeriodoHasta.Visible = False
            lblPeriodo.Text = "Periodo"
            txtITBIFac.Enabled = True
            txtMontoFac.Enabled = True

            Label4.Visible = False
            lblRet.Visible = False
            Label6.Visible = False

            txtITBIFac.Visible = False
            txtITBISRet.Visible = False
            txtMontoFac.Visible = False

            ' This undoes the Cambiar_606_Cambio call above, so in the final 606 layout the
            ' retention box stays hidden and the ITBIS box is 183 wide, with the 608 layout
            ' applied last.
            Cambiar_606_Normal()
            Cambiar_608_Down()

        ElseIf Mid(Trim(cbFormato.Text), 1, 3) = 607 Then

            txtPeriodo.Width = 183
            Cambiar_606_Normal()
            Cambiar_608_Normal()
            Cambiar_612613_Normal()
            Visible_True()
            lblG.Visible = False
            txtPeriodoHasta.Visible = False
            lblPeriodo.Text = "Periodo"
            txtITBIFac.Enabled = True
            txtMontoFac.Enabled = True
        ElseIf Mid(Trim(cbFormato.Text), 1, 3) = 608 Then
            lblPeriodo.Text = "Periodo"

            txtPeriodo.Width = 183
            Cambiar_606_Normal()
            Cambiar_608_Down()
            Visible_False()

        ElseIf Mid(Trim(cbFormato.Text), 1, 3) = 612 Or Mid(Trim(cbFormato.Text), 1, 3) = 613 Then

            ' The narrow period box leaves room for txtPeriodoHasta, which Visible_True shows, to
            ' match the Desde / Hasta label.
            txtPeriodo.Width = 80
            Visible_True()
            Cambiar_606_Normal()
            Cambiar_612613_Down()
            txtPeriodo.Enabled = True
            txtITBIFac.Enabled = True
            txtMontoFac.Enabled = True
            lblPeriodo.Text = "Periodo Desde / Hasta"

        ElseIf Mid(Trim(cbFormato.Text), 1, 3) = 646 Or Mid(Trim(cbFormato.Text), 1, 3) = 656 Then
            lblPeriodo.Text = "Periodo"

            ' The box is narrowed as for 612, but Visible_False then hides the second period box
            ' and the ITBIS and amount fields.
            txtPeriodo.Width = 80

            Cambiar_606_Normal()
            Cambiar_608_Down()
            Visible_False()


        End If

    End Sub

    Private Sub Cambiar_606_Normal()
        txtITBISRet.Visible = False
        lblRet.Visible = False
        ' Width 183 fills the space the hidden retention box would use.
        txtITBIFac.Width = 183
    End Sub

    Private Sub Cambiar_606_Cambio()
        txtITBISRet.Visible = True
        lblRet.Visible = True
        ' Width 52 makes room for the retention box to sit beside the ITBIS box.
        txtITBIFac.Width = 52
    End Sub

    Private Sub Visible_False()
        ' Only the single period box stays on screen, and the ITBIS and amount fields and their
        ' labels are hidden.
        lblPeriodo.Visible = True
        lblG.Visible = False
        Label4.Visible = False
        Label6.Visible = False
        txtPeriodo.Visible = True
        txtPeriodoHasta.Visible = False
        txtITBIFac.Visible = False
        txtMontoFac.Visible = False

    End Sub

    Private Sub Visible_True()
        ' Restores both period boxes, the ITBIS and amount fields, and their labels. The retention
        ' box is left unchanged.
        lblPeriodo.Visible = True
        lblG.Visible = True
        Label4.Visible = True
        Label6.Visible = True
        txtPeriodo.Visible = True
        txtPeriodoHasta.Visible = True
        txtITBIFac.Visible = True
        txtMontoFac.Visible = True

    End Sub

#End Region

End Class
