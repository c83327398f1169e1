''' <summary>
''' Checks what start-up writes to the log when no server or login configuration exists and the
''' logbook holds two flights.
''' </summary>
<TestFixture>
Public Class StartTests

    <SetUp>
    Public Sub Answers()
        Dialogs.Reset()
    End Sub

    <Test>
    Public Sub StartLogsHeaderConfigSummaryAndUpdateTimeout()
        ' With the server stopped, the update check times out.
        Server.Stop()
        Using app As New App("simulator.txt", Nothing, "mylogbook.txt", "01/02/2026|1.50|300" + vbLf + "01/03/2026|2.25|450" + vbLf)
            Assert.That(app.Form.Text, [Is].EqualTo("Version 2.97"))
            StringAssert.Contains("============================== 2.97 =", app.Log)
            StringAssert.Contains("File missing: serverconfig.txt", app.Log)
            StringAssert.Contains("File missing: userconfig.txt", app.Log)
            StringAssert.Contains("Previous flight: 01/03/2026", app.Log)
            ' Totals come from the two logbook lines: 300+450 gives 750 NM, and 1.50+2.25 hours,
            ' 3.75, shows as 4.
            StringAssert.Contains("2 flights, 4 hours, 750 NM", app.Log)
            StringAssert.Contains("checking for update - server timeout", app.Log)
            Assert.That(app.Form.fsuipcStatus.BackColor, [Is].EqualTo(Color.ForestGreen))
        End Using
    End Sub
End Class
