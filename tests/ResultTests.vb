Imports System.Reflection
Imports ICSharpCode.SharpZipLib.Zip

<TestFixture>
Public Class ResultTests

    Private Shared ReadOnly Report As String = Path.Combine(Application.StartupPath, "Informacion.txt")

    ''' <summary>Presses Ver Errores; under Mono opening the written report throws, which is ignored.</summary>
    Private Shared Sub ViewErrors(driver As FormDriver)
        Try
            driver.Ctl(Of Button)("btnVerErr").PerformClick()
        Catch ex As ComponentModel.Win32Exception
        End Try
    End Sub

    <Test>
    Public Sub VerErrores_WritesTheReportBesideTheProgram()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", "606|" & Rnc & "|202401|2", Line606())
            Assert.That(driver.Shown("btnVerErr"), [Is].True)
            File.Delete(Report)
            ViewErrors(driver)
            Dim written = File.ReadAllText(Report)
            Assert.That(written, Does.StartWith("El Archivo Contiene Errores" & vbNewLine & "Fecha/Hora: "))
            Assert.That(written, Does.Contain("Error(es): 1" & vbCrLf & "1. Encabezado:Cantidad de Registros en el Archivo:(2), NO Coincide con la Cantidad Calculada:(1)."))
        End Using
    End Sub

    ''' <summary>
    ''' The picked file is gone when Verificar is pressed. The worker writes the failure into the
    ''' error box through the window's thread, so it shows even where a control refuses a call
    ''' from another thread.
    ''' </summary>
    <Test>
    Public Sub FailureInsideACheck_IsReportedInTheBoxAndTheReport()
        Dim crossThreadChecks = Control.CheckForIllegalCrossThreadCalls
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            Using driver As New FormDriver()
                File.Delete(Report)
                driver.Check("656", Rnc, "202401", "656|" & Rnc & "|202401|1", Line656())
                File.Delete(driver.Text("txtpath"))
                driver.Verify()
                Const failure As String = "Error procesando información: "
                Assert.That(driver.Text("txtError"), Does.StartWith(failure))
                Assert.That(File.ReadAllText(Report), Does.Contain(failure))
            End Using
        Finally
            Control.CheckForIllegalCrossThreadCalls = crossThreadChecks
        End Try
    End Sub

    Private Shared Function Encrypt(text As String) As String
        Return CStr(GetType(frm_Verified).GetMethod("Encrypt", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {text}))
    End Function

    ''' <summary>
    ''' Guardar zips the validated 656 file as one entry named from its header, its line count and
    ''' the inputs, locked with the password taken from the offered ZIP name.
    ''' </summary>
    <Test>
    Public Sub Guardar_ZipsTheValidatedFileUnderEncryptedNames()
        Using driver As New FormDriver()
            Dim header = "656|" & Rnc & "|202401|1"
            driver.Check("656", Rnc, "202401", header, Line656())
            Dim target = Path.Combine(driver.Folder, "guardado.zip")
            Dim offered = driver.AnswerFileDialog(Sub() driver.Ctl(Of Button)("btnGuardar").PerformClick(), target)

            Assert.That(offered, Does.StartWith(Encrypt("S") & "2" & Encrypt("656") & Encrypt("1") & ".").And.EndWith(".zip"))
            Using zip As New ZipFile(target)
                ' Base64 holds no other character that Encrypt escapes.
                zip.Password = Mid(offered.Substring(0, offered.Length - 4).Replace("@dgrs", "/"), 58, 10)
                Assert.That(zip.Count, [Is].EqualTo(1))
                Dim entry = zip(0)
                Assert.That(entry.IsCrypted, [Is].True)
                Assert.That(entry.Name, [Is].EqualTo(Encrypt(Strings.Right(header, 18)) & "8i4" & Encrypt("S") & "." & Encrypt("656") & Encrypt("2") & Encrypt("2") & Encrypt(Rnc) & Encrypt("202401") & Encrypt("0") & ".txt"))
                Using content As New MemoryStream()
                    zip.GetInputStream(entry).CopyTo(content)
                    Assert.That(content.ToArray(), [Is].EqualTo(File.ReadAllBytes(driver.Text("txtpath"))))
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>A 606 ZIP is named with the file's totals, in the order the summary lists them.</summary>
    <Test>
    Public Sub Guardar606_NamesTheZipWithTheTotals()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", "606|" & Rnc & "|202401|1", Line606())
            Dim offered = driver.AnswerFileDialog(Sub() driver.Ctl(Of Button)("btnGuardar").PerformClick(), Path.Combine(driver.Folder, "guardado.zip"))
            Assert.That(offered, [Is].EqualTo(Encrypt("S") & "2" & Encrypt("606") & Encrypt("1") & "." & Encrypt("5") & "3" & Encrypt("1000|180|0|180|0|0|0|0|0") & ".zip"))
        End Using
    End Sub

End Class
