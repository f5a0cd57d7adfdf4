<TestFixture>
Public Class StartTests

    <Test>
    Public Sub Start_OpensTheWindowWithTheSevenFormats()
        Using driver As New FormDriver()
            Assert.That(driver.Form.Text, [Is].EqualTo("OBLEMEX"))
            Assert.That(driver.Text("Label10"), [Is].EqualTo("Version 5"))
            Assert.That(driver.Text("Label11"), Does.Contain(DateTime.Now.Year.ToString()))
            Dim formats = driver.Ctl(Of ComboBox)("cbFormato").Items.Cast(Of String)().Select(Function(item) item.Substring(0, 3))
            Assert.That(formats, [Is].EqualTo({"606", "607", "608", "612", "613", "646", "656"}))
        End Using
    End Sub

End Class
