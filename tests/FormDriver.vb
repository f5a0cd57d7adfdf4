Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives frm_Verified as its user does: it sets the controls, clicks the buttons, answers the
''' dialogs and message boxes, and pumps the window's messages while the worker thread runs.
''' </summary>
Public Class FormDriver
    Implements IDisposable

    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Public ReadOnly Form As frm_Verified
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "prevalidado-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Form = New frm_Verified()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Function Ctl(Of T As Control)(name As String) As T
        Return DirectCast(Form.Controls.Find(name, True)(0), T)
    End Function

    Public Function Text(name As String) As String
        Return Ctl(Of Control)(name).Text
    End Function

    Public Function Shown(name As String) As Boolean
        Return Ctl(Of Control)(name).Visible
    End Function

    ''' <summary>Picks the format whose item starts with the code, as a click in the list does.</summary>
    Public Sub Choose(code As String)
        Dim cb = Ctl(Of ComboBox)("cbFormato")
        cb.SelectedIndex = cb.FindString(code)
        Application.DoEvents()
    End Sub

    Public Sub Type(name As String, value As String)
        Ctl(Of Control)(name).Text = value
    End Sub

    ''' <summary>Writes the report file the user picks and puts its path where the file dialog does.</summary>
    Public Function WriteFile(ParamArray lines As String()) As String
        Dim file = Path.Combine(Folder, "reporte.txt")
        IO.File.WriteAllText(file, String.Join(vbCrLf, lines))
        Type("txtpath", file)
        Return file
    End Function

    ''' <summary>Chooses a format, types the inputs, writes the file and presses Verificar.</summary>
    Public Sub Check(code As String, rnc As String, periodo As String, ParamArray lines As String())
        Choose(code)
        Type("txtRnc", rnc)
        Type("txtPeriodo", periodo)
        WriteFile(lines)
        Verify()
    End Sub

    ''' <summary>Presses Verificar and waits until the worker thread it starts has ended.</summary>
    Public Sub Verify()
        Ctl(Of Button)("btnVerified").PerformClick()
        Dim started = Worker()
        Pump(Function() started Is Nothing OrElse Not started.IsAlive)
        Application.DoEvents()
    End Sub

    ''' <summary>The thread of the running check, Nothing when none runs.</summary>
    Public Function Worker() As Thread
        Return TryCast(GetType(frm_Verified).GetField("WorkerThread", Hidden).GetValue(Form), Thread)
    End Function

    Public Sub Pump(done As Func(Of Boolean))
        Dim limit = DateTime.Now.AddSeconds(20)
        While Not done()
            If DateTime.Now > limit Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    Public Sub PumpFor(seconds As Double)
        Dim later = DateTime.Now.AddSeconds(seconds)
        Pump(Function() DateTime.Now > later)
    End Sub

    ''' <summary>The numbered lines of the error box.</summary>
    Public Function Errors() As String()
        Return Text("txtError").Split(New String() {vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' A check that found nothing: no error listed, Guardar offered, and the file left free for
    ''' the user to edit and save again.
    ''' </summary>
    Public Sub AssertClean()
        Assert.That(Text("txtError"), [Is].Empty)
        Assert.That(Text("lblDetalleBarra"), [Is].EqualTo("Proceso Completado"))
        Assert.That(Shown("btnGuardar") And Not Shown("btnVerErr"), [Is].True)
        OwnedByTheWindow("btnGuardar")
        Using IO.File.Open(Text("txtpath"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub

    ''' <summary>A check that listed exactly these errors, numbered and counted, and offers Ver Errores.</summary>
    Public Sub AssertErrors(ParamArray expected As String())
        Assert.That(Text("txtError"), [Is].EqualTo(String.Concat(expected.Select(Function(message, index) (index + 1) & ". " & message & vbNewLine))))
        Assert.That(Text("lblErrores"), [Is].EqualTo(expected.Length.ToString()))
        Assert.That(Text("lblDetalleBarra"), [Is].EqualTo("Proceso Completado"))
        Assert.That(Shown("btnVerErr") And Not Shown("btnGuardar"), [Is].True)
        OwnedByTheWindow("btnVerErr")
    End Sub

    ''' <summary>
    ''' A button the worker shows must be made by the window's thread, or it is never painted and
    ''' takes no click.
    ''' </summary>
    Private Sub OwnedByTheWindow(name As String)
        Assert.That(Ctl(Of Control)(name).InvokeRequired, [Is].False, name & " was made on the worker thread")
    End Sub

    ''' <summary>
    ''' Runs the action while a timer answers the first window it opens: answer gets that window and
    ''' closes it. Returns what answer returned.
    ''' </summary>
    Public Function WhenOpened(action As Action, answer As Func(Of Form, String)) As String
        Dim result As String = Nothing
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each open As Form In Application.OpenForms
                    If open IsNot Form AndAlso open.Visible AndAlso result Is Nothing Then
                        timer.Stop()
                        result = answer(open)
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return result
    End Function

    ''' <summary>Runs the action, reads the message box it shows and closes it.</summary>
    Public Function MessageOf(action As Action) As String
        Return WhenOpened(action,
            Function(box)
                Dim msg = CStr(box.GetType().GetField("msgbox_text", Hidden).GetValue(box))
                box.Close()
                Return msg
            End Function)
    End Function

    ''' <summary>
    ''' Runs the action and answers the file dialog it opens with the given path. Returns the file
    ''' name the dialog offered.
    ''' </summary>
    Public Function AnswerFileDialog(action As Action, file As String) As String
        Return WhenOpened(action,
            Function(dialogForm)
                Dim dialog = dialogForm.GetType().GetField("owner", Hidden Or BindingFlags.FlattenHierarchy).GetValue(dialogForm)
                Dim fileName = CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(dialog), ComboBox)
                Dim offered = fileName.Text
                fileName.Text = file
                CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(dialog), Button).PerformClick()
                Return offered
            End Function)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
        Form.Dispose()
        Application.DoEvents()
        Directory.Delete(Folder, True)
    End Sub
End Class
