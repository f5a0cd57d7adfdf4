Imports System.IO
Imports System.Threading
Imports System.Text
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The single background check; Nothing means none is running, so Operation_Thread starts a new
    ''' worker only then, and both Verified_Data (at its end) and Cerrar_Thread reset it.
    ''' </summary>
    Dim WorkerThread As Thread
    ''' <summary>
    ''' Delegates that SetText and SetAttribute build to call themselves again on the UI thread
    ''' through Me.Invoke; they are cleared when a run ends or is cancelled.
    ''' </summary>
    Private dSetText As SetTextCallback
    Private dSetAttribute As SetValueCallback
    Private Stopth As Boolean
    ''' <summary>
    ''' Stream of the file picked in the dialog; it is closed before another is opened, at the end
    ''' of a run and on cancel, so at most one handle stays open.
    ''' </summary>
    Private strm As Stream
    Dim _Msg As StringBuilder
    Dim strEncabezadoArchivo As String
    Dim strTotalReg As String
    Dim CantidadErrores As Integer
    Dim plinea As Double
    Dim strRespuesta As String
    Dim intContador As Integer
    Dim bError As Boolean
    Dim strErrorCatch As String
    ''' <summary>
    ''' Passed to the Valida_ routines and set to 1 when Verified_Data catches an unexpected
    ''' exception.
    ''' </summary>
    Dim intCantErr As Integer
    ''' <summary>
    ''' The two output names built by Verified_Data, and only when a run ends with no error text.
    ''' </summary>
    Dim strArchivoZIP As String
    Dim strArchivoTXT As String
    ''' <summary>
    ''' Number of lines SetText has appended to a TextBox, which are the numbered error lines;
    ''' Operation_Thread resets it and Procesar_Error prints it as the error count.
    ''' </summary>
    Dim Count As Integer
    ''Variables para validacion de contenido
    Dim strPath As String
    ''' <summary>
    ''' The first three characters of the chosen format, e.g. "606 ..." gives 606; Verified_Data
    ''' picks the validation branch from it.
    ''' </summary>
    Dim intFormato As Integer
    Dim intPeriodo As Integer
    Dim dbAdelantoITBIS As Double
    Dim dtInicioEjecucion As Date


    ''' <summary>
    ''' Periods are yyyymm integers compared with txtPeriodo, e.g. 201712 is below 201805, so a 607
    ''' file goes to Valida_607 and a 606 file is rejected.
    ''' </summary>
    Private Const PeriodoNuevoTipo As Integer = 201805 'Este es el período donde el RNC podría ser 9 digitos, Que de lugar al tipo de dato Alfanumérico
    Private Const PeriodoTipoENCFs As Integer = 201901 'Este es el período donde inicia la asignación de tipos de comprobantes fiscales
    Private Const vPeriodoInicioNCF16_17 As Integer = 201904 'Este es el periodo desde el cual se permite y no ingreso los NCF de tipo 16, 17
    ''' <summary>
    ''' Written into the delimited ZIP name with the "0.##" format, so 1.50 becomes "1.5".
    ''' </summary>
    Dim VERSION_PREVALIDADO As Decimal
    Dim bValorRnc As Boolean ' variable para saber el periodo a evaluar para los rnc 
    Dim strFormatosV As String
    Dim strTipoComV As String

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtRnc As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents txtPeriodo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtITBIFac As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtMontoFac As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtpath As System.Windows.Forms.TextBox
    Friend WithEvents txtOpenDialog As System.Windows.Forms.Button
    Friend WithEvents btnVerified As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblTotalR As System.Windows.Forms.Label
    Friend WithEvents lblRegAct As System.Windows.Forms.Label
    Friend WithEvents lblErrores As System.Windows.Forms.Label
    Friend WithEvents pgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents lblDetalleBarra As System.Windows.Forms.Label
    Friend WithEvents btnVerErr As System.Windows.Forms.Button
    Friend WithEvents txtError As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbFormato As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtPeriodoHasta As System.Windows.Forms.TextBox
    Friend WithEvents lblG As System.Windows.Forms.Label
    Friend WithEvents lblRet As System.Windows.Forms.Label
    Friend WithEvents txtITBISRet As System.Windows.Forms.TextBox
    Friend WithEvents lblTiempoDeEjecucion As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tTiempoEjecucion As System.Windows.Forms.Timer

    ''' <summary>
    ''' The dialog only selects the file; the stream is opened in the FileOk handler.
    ''' </summary>
    Private Sub txtOpenDialog_Click(sender As System.Object, e As System.EventArgs) Handles txtOpenDialog.Click
        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.InitialDirectory = "C:\"
        OpenFileDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' FileOk is raised only when the user accepts a file.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk

        If Not strm Is Nothing Then strm.Close()
        strm = OpenFileDialog1.OpenFile()
        Me.txtpath.Text = OpenFileDialog1.FileName

    End Sub


    ''' <summary>
    ''' Runs on the worker thread. It disables the inputs, runs the validation for the chosen
    ''' format, enables the inputs again, then shows the Save button when txtError is empty or the
    ''' error button when it is not. UI changes go through SetAttribute and SetText so they run on
    ''' the UI thread.
    ''' </summary>
    Private Sub Verified_Data()
        Try
            'Controles inactivos
            SetAttribute(False, cbFormato, "Enabled")
            SetAttribute(False, txtRnc, "Enabled")
            SetAttribute(False, txtPeriodo, "Enabled")
            SetAttribute(False, txtITBIFac, "Enabled")
            SetAttribute(False, txtMontoFac, "Enabled")
            SetAttribute(False, txtOpenDialog, "Enabled")
            SetAttribute(False, btnVerified, "Enabled")
            SetAttribute(True, btnCancel, "Enabled")
            SetAttribute(False, txtITBISRet, "Enabled")

            Dim obj606 As New DetailEnvios.Detalle606
            Dim obj607 As New DetailEnvios.Detalle607
            Dim blnValida_Delimited As Boolean = False
            ' A period that is not numeric makes Convert throw; the Catch below then writes the
            ' message and opens the error report.
            If Convert.ToInt32(txtPeriodo.Text) >= PeriodoNuevoTipo Then blnValida_Delimited = True


            If intFormato = 606 Then  ''para el formato 606
                If blnValida_Delimited = True Then
                    Valida_606_DELIMITED(txtRnc.Text, txtPeriodo.Text, True, intCantErr, obj606) ''(Validación generando el archivo delimitado a partir de este período) 
                Else
                    SetText("Para este formato solo es permitido pre validar desde el período " & PeriodoNuevoTipo & " en adelante.", txtError)
                End If
            ElseIf intFormato = 607 Then    ''para el formato 607
                If blnValida_Delimited = True Then
                    Valida_607_DELIMITED(txtRnc.Text, txtPeriodo.Text, True, obj607) ''(Validación generando el archivo delimitado a partir de este período)
                Else
                    Valida_607(txtRnc.Text, txtPeriodo.Text, txtITBIFac.Text, 0, txtMontoFac.Text, True, intCantErr)
                End If

            ElseIf intFormato = 608 Then    ''para el formato 608
                If blnValida_Delimited = True Then
                    Valida_608_DELIMITED(txtRnc.Text, txtPeriodo.Text, intCantErr)
                Else
                    Valida_608(txtRnc.Text, txtPeriodo.Text, intCantErr) ''(la función cuenta la cantidad de errores)
                End If
            ElseIf intFormato = 612 Then   ''para el formato 612
                ' 612 and 613 always take the non-delimited naming branch further down, whatever
                ' the period.
                blnValida_Delimited = False     'Para el cargue no aplica Val Delimitado
                Valida_612(txtRnc.Text, txtPeriodo.Text, txtPeriodoHasta.Text, txtMontoFac.Text, True, intCantErr)
            ElseIf intFormato = 613 Then   ''para el formato 613
                blnValida_Delimited = False     'Para el cargue no aplica Val Delimitado
                Valida_613(txtRnc.Text, txtPeriodo.Text, txtPeriodoHasta.Text, txtMontoFac.Text, True, intCantErr)
            ElseIf intFormato = 646 Then   ''para el formato 646
                ' 646 and 656 always use delimited naming, even for periods before 201805.
                blnValida_Delimited = True     'Para el Formato 646 genera archivo Validado
                Valida_646(txtRnc.Text, txtPeriodo.Text)
            ElseIf intFormato = 656 Then   ''para el formato 656
                blnValida_Delimited = True     'Para el Formato 656 genera archivo Validado
                Valida_656(txtRnc.Text, txtPeriodo.Text)
            End If

            'Controles activos
            SetAttribute(True, cbFormato, "Enabled")
            SetAttribute(True, txtRnc, "Enabled")
            SetAttribute(True, txtPeriodo, "Enabled")
            SetAttribute(True, txtITBIFac, "Enabled")
            SetAttribute(True, txtMontoFac, "Enabled")
            SetAttribute(True, txtOpenDialog, "Enabled")
            SetAttribute(True, txtITBISRet, "Enabled")
            ' The total is read from the label before it may be cleared below, and is then
            ' encrypted into the TXT name.
            strTotalReg = Trim(lblTotalR.Text)
            ' Count 0 means SetText appended no error line, so the progress labels are cleared.
            If Count = 0 Then
                SetText("", lblTotalR)
                SetText("", lblRegAct)
                SetText("", lblErrores)
            End If
            SetAttribute(True, btnVerified, "Enabled")
            SetAttribute(False, btnCancel, "Enabled")

            SetText("Proceso Completado", lblDetalleBarra)

            WorkerThread = Nothing
            dSetText = Nothing
            If Not strm Is Nothing Then strm.Close()
            ' True makes Procesar_Error use the txtError text; the Catch sets it False so the
            ' caught message is used instead.
            bError = True
            ' Only empty or blank error text passes; the result is then packaged and offered for
            ' saving.
            If Trim(txtError.Text) <= "" Then
                'Armar archivo de texto delimitado
                Dim strTextoDelimitado As String = String.Empty
                ' Only 606 and 607 fill a summary object; for other formats the text stays empty
                ' and that empty text is still encrypted into the delimited ZIP name.
                If intFormato = 606 Then
                    strTextoDelimitado = getInfoResumen(obj606)
                ElseIf intFormato = 607 Then
                    strTextoDelimitado = getInfoResumen(obj607)
                End If

                If blnValida_Delimited AndAlso Not (intFormato = 612 Or intFormato = 613) Then
                    ' Each part is encrypted on its own and joined by the plain separators "2",
                    ' ".", "3" and "8i4". Mid(...,1,3) takes the first three characters of the
                    ' header. Delimited names also carry the version, the summary and the last 18
                    ' header characters; the other branch uses the last 16.
                    strArchivoZIP = Encrypt("S") & "2" & Encrypt(Mid(strEncabezadoArchivo?.Trim, 1, 3)) & Encrypt("1") & "." & Encrypt(String.Format("{0:0.##}", VERSION_PREVALIDADO)) & "3" & Encrypt(strTextoDelimitado)
                    strArchivoTXT = Encrypt(Strings.Right(strEncabezadoArchivo?.Trim, 18)) & "8i4" & Encrypt("S") & "." & Encrypt(Mid(strEncabezadoArchivo?.Trim, 1, 3)) & Encrypt("2") & Encrypt(strTotalReg) & Encrypt(txtRnc.Text) & Encrypt(Trim(intPeriodo)) & Encrypt(dbAdelantoITBIS)
                Else
                    strArchivoZIP = Encrypt("S") & "2" & Encrypt(Mid(strEncabezadoArchivo?.Trim, 1, 3)) & Encrypt("1") & "." & Encrypt(Strings.Right(strEncabezadoArchivo?.Trim, 16))
                    strArchivoTXT = Encrypt(Strings.Right(strEncabezadoArchivo?.Trim, 16)) & "8i4" & Encrypt("S") & "." & Encrypt(Mid(strEncabezadoArchivo?.Trim, 1, 3)) & Encrypt("2") & Encrypt(strTotalReg) & Encrypt(txtRnc.Text) & Encrypt(Trim(intPeriodo)) & Encrypt(dbAdelantoITBIS)
                End If

                SetAttribute(True, btnGuardar, "Visible")
                dSetAttribute = Nothing
            Else
                SetAttribute(True, btnVerErr, "Visible")
                dSetAttribute = Nothing
            End If

        Catch ex As Exception
            ' Cerrar_Thread raises ThreadAbortException in this thread when it aborts the worker;
            ' it is skipped so a cancel writes no error report.
            If Not TypeOf ex Is ThreadAbortException Then
                strErrorCatch = "Error procesando información: " & ex.Message
                intCantErr = 1
                ' This writes txtError directly instead of using SetText, so Count is not
                ' increased and no number is added to the line.
                Me.Invoke(New MethodInvoker(Sub() txtError.Text += strErrorCatch))
                bError = False
                Procesar_Error()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Arma una cadena delimitada por | con los valores de los campos del objeto,
    ''' excepto RNC, SECUENCIA y PERIODO
    ''' </summary>
    Private Function getInfoResumen(objResumen As Object) As String
        Dim strInfoIncluir As String = String.Empty
        Dim strNombrePropiedad As String = String.Empty
        Dim strCompletoIncluir As String = String.Empty
        ' GetFields returns only public fields, and reflection does not promise their order, so
        ' the order of values in the text follows whatever the runtime returns.
        Dim campos = objResumen.GetType.GetFields()
        For Each campo As Reflection.FieldInfo In campos
            Dim valor = campo.GetValue(objResumen)
            ' Fields that are Nothing are skipped without a slot, e.g. A="1", RNC="x", B=Nothing,
            ' C="2" gives "1|2".
            If Not valor Is Nothing Then
                strNombrePropiedad = campo.Name
                If strNombrePropiedad <> "RNC" And strNombrePropiedad <> "SECUENCIA" And strNombrePropiedad <> "PERIODO" Then
                    strCompletoIncluir = strCompletoIncluir & valor & "|"
                End If
            End If
        Next
        ' TrimEnd removes every trailing "|", including any that ends the last value itself.
        strInfoIncluir = strCompletoIncluir.TrimEnd("|")

        Return strInfoIncluir
    End Function

    ''Cuando el encabezado termina en dos ceros, se le agregan tres ceros al inicio
    ''y se toman los primeros 13 caracteres del mismo
    Private Function Valida_Encabezado(strEncabezado As String) As String
        ' CInt throws if the last two characters are not numeric. A 16-character header ending in
        ' "00" becomes "000" plus its first 13 characters, which is again 16 characters.
        If strEncabezado IsNot Nothing Then
            If CInt(Strings.Right(strEncabezado, 2)) = 0 Then
                Return "000" & Mid(strEncabezado, 1, 13)
            End If
        End If
        Return strEncabezado
    End Function

    ''' <summary>
    ''' Valida el tipo de retención ISR. 
    ''' </summary>
    Private Function TipoRetencionISR(strTBien As Integer) As Boolean
        ' Accepts 1 through 9 inclusive.
        If strTBien < 1 OrElse strTBien > 9 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Valida el tipo de Ingresos
    ''' </summary>
    Private Function TipoIngresos(strTBien As Integer) As Boolean
        ' Accepts 1 through 6 inclusive.
        If strTBien < 1 OrElse strTBien > 6 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds a text report and opens it with the program associated with .txt. When txtError is
    ''' empty, strRespuesta keeps its earlier value, and a report is written only if that value is
    ''' not empty.
    ''' </summary>
    Private Sub Procesar_Error()
        If Trim(txtError.Text) > "" Then
            strRespuesta = "El Archivo Contiene Errores"
            strRespuesta = strRespuesta & vbNewLine
            strRespuesta = strRespuesta & "Fecha/Hora: " & Now
            strRespuesta = strRespuesta & vbNewLine
            strRespuesta = strRespuesta & "Error(es): " & CStr(Count) & Chr(13) & Chr(10)

            If bError Then
                strRespuesta = strRespuesta & Trim(txtError.Text)
                strRespuesta = strRespuesta & vbNewLine
            Else
                strRespuesta = strRespuesta & vbNewLine & strErrorCatch
            End If

        End If

        If strRespuesta > "" Then
            If File.Exists(Application.StartupPath & "\Informacion.txt") Then
                ' The existing file is deleted first, so Append mode below creates a fresh file
                ' that holds only this report.
                File.Delete(Application.StartupPath & "\Informacion.txt")
            End If
            Dim fsArchivoControl As FileStream = New FileStream(Application.StartupPath & "\Informacion.txt", FileMode.Append, FileAccess.Write)
            Dim decoderq As UTF8Encoding = New UTF8Encoding()
            Dim buf() As Byte = decoderq.GetBytes(strRespuesta)

            fsArchivoControl.Write(buf, 0, buf.Length)
            fsArchivoControl.Close()
            System.Diagnostics.Process.Start(Application.StartupPath & "\Informacion.txt")
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and resets the previous run's results before starting a worker. The
    ''' implicit conversion of the format prefix to Integer throws here if the prefix is not
    ''' numeric.
    ''' </summary>
    Private Sub Operation_Thread()
        btnVerErr.Visible = False
        btnGuardar.Visible = False
        txtError.Text = ""
        Count = 0
        intFormato = Mid(Trim(cbFormato.Text), 1, 3)
        dbAdelantoITBIS = 0

#Region "Void"

        If WorkerThread Is Nothing Then

            dtInicioEjecucion = Now
            ' Started together with the worker; its Tick handler stops it once the worker has
            ' ended.
            tTiempoEjecucion.Start()
            WorkerThread = New Thread(AddressOf Verified_Data)
            WorkerThread.Start()
        End If

#End Region

    End Sub

    ''' <summary>
    ''' Shows the time the check has run; once the worker has ended or was cancelled, the last
    ''' time stays shown and the timer stops.
    ''' </summary>
    Private Sub tTiempoEjecucion_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tTiempoEjecucion.Tick
        ' The field is read once because the worker sets it to Nothing when it finishes, and a
        ' second read could return Nothing just before IsAlive is called.
        Dim worker As Thread = WorkerThread
        lblTiempoDeEjecucion.Text = (Now - dtInicioEjecucion).ToString("hh\:mm\:ss")
        If worker Is Nothing OrElse Not worker.IsAlive Then tTiempoEjecucion.Stop()
    End Sub

    ''' <summary>
    ''' Aborts the worker, which then ends through its ThreadAbortException Catch, and releases the
    ''' delegates and the file stream. Any failure is shown in a message box.
    ''' </summary>
    Private Sub Cerrar_Thread()

        Try
            If Not WorkerThread Is Nothing Then WorkerThread.Abort()
            WorkerThread = Nothing
            dSetText = Nothing
            dSetAttribute = Nothing
            If Not strm Is Nothing Then
                strm.Close()
                strm = Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, modGeneral.strNombreProject)

        End Try
    End Sub

    ''' <summary>
    ''' Sets the property late-bound: "Enabled" sets Enabled, and any other name sets Visible. Off
    ''' the UI thread it calls itself again through Invoke, where InvokeRequired is False.
    ''' </summary>
    Private Sub SetAttribute(ByVal Value As Boolean, ByVal objObjeto As Object, ByVal [Property] As String)
        ' The form is asked, not the control: a hidden button has no handle yet, and Mono then
        ' answers False on any thread, so the worker would make the button and it never paints.
        If Me.InvokeRequired Then

            dSetAttribute = New SetValueCallback(AddressOf SetAttribute)
            Me.Invoke(dSetAttribute, New Object() {Value, objObjeto, [Property]})
        Else
            If [Property] = "Enabled" Then
                objObjeto.Enabled = Value
            Else
                objObjeto.visible = Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' The action depends on the control's type name: a Label has its text replaced, a TextBox gets
    ''' a numbered line appended, and any other object gets the text assigned to its Value. Unlike
    ''' SetAttribute, InvokeRequired is asked of the control itself.
    ''' </summary>
    Private Sub SetText(ByVal text As String, ByVal objObjeto As Object)
        If objObjeto.InvokeRequired Then
            dSetText = New SetTextCallback(AddressOf SetText)
            Me.Invoke(dSetText, New Object() {text, objObjeto})

        Else
            If objObjeto.GetType.Name = "Label" Then
                objObjeto.Text = text
            Else
                If objObjeto.GetType.Name = "TextBox" Then
                    ' Count is increased here on the UI thread, so two errors give "1. msg" and
                    ' "2. msg" on separate lines.
                    Count = Count + 1
                    objObjeto.Text = objObjeto.Text & Count & ". " & text & vbNewLine
                Else
                    objObjeto.Value = text
                End If
            End If
        End If

    End Sub

    Private Sub btnVerified_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerified.Click
        ' The check starts only when Validar_Datos returns True.
        If Validar_Datos() Then
            Operation_Thread()
        End If

    End Sub

    Private Shared Function Encrypt(ByVal strText As String) As String
        Dim IV() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Try

            ' A DES key must be 8 bytes; the UTF-8 bytes of the first 8 characters fit only when
            ' every character takes one byte, otherwise CreateEncryptor throws.
            Dim strEncryptionKey As String = Strings.Left("KEY_HERE", 8)
            Dim byteKey() As Byte = System.Text.Encoding.UTF8.GetBytes(strEncryptionKey)

            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)
            Dim objDES As New System.Security.Cryptography.DESCryptoServiceProvider()
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, objDES.CreateEncryptor(byteKey, IV),
            System.Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Dim strEncrypted As String = Convert.ToBase64String(ms.ToArray())
            strEncrypted = Replace(strEncrypted, "/", "@dgrs")
            strEncrypted = Replace(strEncrypted, "\", "@dgls")
            strEncrypted = Replace(strEncrypted, ":", "@dgpu")
            strEncrypted = Replace(strEncrypted, "*", "@dga")
            strEncrypted = Replace(strEncrypted, "?", "@dgq")
            strEncrypted = Replace(strEncrypted, Chr(34), "@dgc")
            strEncrypted = Replace(strEncrypted, "<", "@dgma")
            strEncrypted = Replace(strEncrypted, ">", "@dgme")
            strEncrypted = Replace(strEncrypted, "|", "@dgpi")

            Return strEncrypted

        Catch ex As Exception
            ' On any failure the exception message is returned in place of the encrypted text and
            ' ends up inside the file name.
            Return ex.Message
        End Try

    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The abort comes first so the worker cannot change the controls again after they are
        ' enabled below.
        Cerrar_Thread()
        ' An update the stopped worker had already sent runs now, not over the lines below.
        Application.DoEvents()
        SetText("Proceso Cancelado", lblDetalleBarra)
        SetAttribute(True, cbFormato, "Enabled")
        SetAttribute(True, txtRnc, "Enabled")
        SetAttribute(True, txtPeriodo, "Enabled")
        SetAttribute(True, txtITBIFac, "Enabled")
        SetAttribute(True, txtMontoFac, "Enabled")
        SetAttribute(True, txtOpenDialog, "Enabled")
        SetAttribute(True, btnVerified, "Enabled")
        SetAttribute(False, btnCancel, "Enabled")
        SetAttribute(True, txtITBISRet, "Enabled")
    End Sub

End Class
