<TestFixture>
Public Class StartTests

    <Test>
    Public Sub Start_OpensTheWindowWithTheSevenFormats()
        Using driver As New FormDriver()
            Assert.That(driver.Form.Text, [Is].EqualTo("OBLEMEX"))
            Assert.That(driver.Text("Label10"), [Is].EqualTo("Version 5"))
            Assert.That(driver.Text("Label11"), Does.Contain(DateTime.Now.Year.ToString()))
            ' Only each item's first three characters are compared, so any text after the code is
            ' free to change.
            Dim formats = driver.Ctl(Of ComboBox)("cbFormato").Items.Cast(Of String)().Select(Function(item) item.Substring(0, 3))
            Assert.That(formats, [Is].EqualTo({"606", "607", "608", "612", "613", "646", "656"}))
        End Using
    End Sub

    <Test>
    Public Sub Layout_ClearsTheInputsAndShowsOnlyTheFormatsFields()
        Using driver As New FormDriver()
            driver.Type("txtRnc", Rnc)
            ' Choosing a format clears what was typed, so the RNC entered just before must be
            ' gone.
            driver.Choose("606")
            Assert.That(driver.Text("txtRnc"), [Is].Empty)
            Assert.That({driver.Shown("txtITBIFac"), driver.Shown("txtMontoFac"), driver.Shown("txtPeriodoHasta")}, [Is].All.False)

            driver.Choose("612")
            ' 612 takes a period range, so the label changes and the Hasta box appears beside the
            ' amount.
            Assert.That(driver.Text("lblPeriodo"), [Is].EqualTo("Periodo Desde / Hasta"))
            Assert.That({driver.Shown("txtPeriodoHasta"), driver.Shown("txtMontoFac")}, [Is].All.True)
            Assert.That(driver.Shown("txtITBIFac"), [Is].False)

            driver.Choose("656")
            Assert.That(driver.Text("lblPeriodo"), [Is].EqualTo("Periodo"))
            Assert.That({driver.Shown("txtITBIFac"), driver.Shown("txtMontoFac"), driver.Shown("txtPeriodoHasta")}, [Is].All.False)
        End Using
    End Sub

    <Test>
    Public Sub Layout607_ShowsTheTotalsOnlyBefore201805()
        Using driver As New FormDriver()
            driver.Choose("607")
            ' 201804 still shows the totals and 201805 hides them, so the layout follows the
            ' period as it is typed.
            driver.Type("txtPeriodo", "201804")
            Assert.That({driver.Shown("txtITBIFac"), driver.Shown("txtMontoFac")}, [Is].All.True)
            driver.Type("txtPeriodo", "201805")
            Assert.That({driver.Shown("txtITBIFac"), driver.Shown("txtMontoFac")}, [Is].All.False)
        End Using
    End Sub

    <Test>
    Public Sub PickFile_PutsTheChosenPathInTheBox()
        Using driver As New FormDriver()
            Dim file = driver.WriteFile("606|" & Rnc & "|202401|1")
            ' The box is emptied first, so the path asserted can only come from the dialog's
            ' answer.
            driver.Type("txtpath", "")
            driver.AnswerFileDialog(Sub() driver.Ctl(Of Button)("txtOpenDialog").PerformClick(), file)
            Assert.That(driver.Text("txtpath"), [Is].EqualTo(file))
        End Using
    End Sub

    <Test>
    Public Sub ElapsedTime_ShowsHowLongTheCheckRanAndStops()
        Using driver As New FormDriver()
            driver.Check("606", Rnc, "202401", "606|" & Rnc & "|202401|1", Line606())
            ' Pump runs window messages until the label leaves its "..." placeholder.
            driver.Pump(Function() driver.Text("lblTiempoDeEjecucion") <> "...")
            Dim shown = driver.Text("lblTiempoDeEjecucion")
            ' The pattern allows 00:00:00 to 00:00:09, so a one-line check must finish within ten
            ' seconds.
            Assert.That(shown, Does.Match("^00:00:0\d$"))
            driver.PumpFor(1.5)
            ' After 1.5 more seconds the text is unchanged, showing the timer stopped with the
            ' check.
            Assert.That(driver.Text("lblTiempoDeEjecucion"), [Is].EqualTo(shown))
        End Using
    End Sub

    ''' <summary>Starts a check of a long 606 file and lets it run until the third line.</summary>
    Private Shared Function StartLongCheck(driver As FormDriver) As Threading.Thread
        driver.Choose("606")
        driver.Type("txtRnc", Rnc)
        driver.Type("txtPeriodo", "202401")
        ' Five hundred lines with distinct NCFs, from B0100000001 upward, raise no repeated-NCF
        ' messages and keep the check running long enough to be caught.
        driver.WriteFile({"606|" & Rnc & "|202401|500"}.Concat(Enumerable.Range(1, 500).Select(Function(n) Line606("B01" & n.ToString("D8")))).ToArray())
        driver.Ctl(Of Button)("btnVerified").PerformClick()
        ' The wait ends once lblRegAct, read with Val, reaches 3, so the worker is mid-file when
        ' it is returned.
        driver.Pump(Function() Val(driver.Text("lblRegAct")) >= 3)
        Return driver.Worker()
    End Function

    <Test>
    Public Sub Cancel_StopsTheCheckAndEnablesTheInputs()
        Using driver As New FormDriver()
            Dim worker = StartLongCheck(driver)
            ' While a check runs, the inputs are disabled.
            Assert.That(driver.Ctl(Of Control)("txtRnc").Enabled, [Is].False)
            driver.Ctl(Of Button)("btnCancel").PerformClick()
            ' Join returns True only if the thread ends within 5000 ms.
            Assert.That(worker.Join(5000), [Is].True)
            driver.PumpFor(0.3) ' lets through what the worker had already sent
            Assert.That(driver.Text("lblDetalleBarra"), [Is].EqualTo("Proceso Cancelado"))
            Assert.That({"cbFormato", "txtRnc", "txtPeriodo", "txtOpenDialog", "btnVerified"}.Select(Function(name) driver.Ctl(Of Control)(name).Enabled), [Is].All.True)
            Assert.That(driver.Ctl(Of Control)("btnCancel").Enabled, [Is].False)
            Assert.That(driver.Worker(), [Is].Null)
        End Using
    End Sub

    <Test>
    Public Sub Close_StopsTheRunningCheck()
        Using driver As New FormDriver()
            Dim worker = StartLongCheck(driver)
            driver.Form.Close()
            ' Closing the form with no Cancel must still end the worker within five seconds.
            Assert.That(worker.Join(5000), [Is].True)
        End Using
    End Sub

End Class
