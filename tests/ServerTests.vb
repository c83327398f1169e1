''' <summary>
''' Exercises the client against the test server from the WithServer base: login, update check and
''' self-update, position reports and flight reports. Each test builds an App from config files,
''' drives its form, then checks the dialogs recorded in Dialogs.Shown, the App log and files the
''' server writes under Server.Dir. Tests stop and restart the server or its FTP side midway, so the
''' order of calls within a test matters.
''' </summary>
<TestFixture>
Public Class ServerTests
    Inherits WithServer

    <Test>
    Public Sub LoginAcceptedSavesUserAndArmsTracking()
        Using app As New App("serverconfig.txt", Nothing, "simulator.txt", Nothing)
            app.Login()
            Dim saved = File.ReadAllLines("userconfig.txt")
            Assert.That(saved(0), [Is].EqualTo("pilot1"))
            ' A fresh form still shows secret1, so the stored value must be one the client can
            ' turn back into the password.
            StringAssert.DoesNotContain("secret1", saved(1), "the password is not kept in clear text")
            Assert.That(app.Form.butStart.Text, [Is].EqualTo("STOP"))
            Assert.That(app.Form.Timer1.Enabled, [Is].True)
            StringAssert.Contains("Login OK", app.Log)
            Using again As New Form1()
                again.Show()
                Assert.That(again.txtPassword.Text, [Is].EqualTo("secret1"))
            End Using
        End Using
    End Sub

    <Test>
    Public Sub LoginRefusedOrServerDownDoesNotTrack()
        Using app As New App("serverconfig.txt", Nothing, "simulator.txt", Nothing)
            app.Login(pass:="wrong")
            ' Only one dialog is expected, so the refusal must not also raise a timeout or other
            ' message.
            Assert.That(Dialogs.Shown, [Is].EqualTo({"Incorrect username and/or password"}))
            StringAssert.Contains("Login failure", app.Log)
            Server.Stop()
            app.Login()
            Assert.That(Dialogs.Shown.Last(), [Is].EqualTo("Server timeout"))
            Assert.That(app.Form.Timer1.Enabled, [Is].False)
            Assert.That(app.Form.butStart.Text, [Is].EqualTo("S T A R T"))
            Assert.That(File.Exists("userconfig.txt"), [Is].False)
        End Using
        Server.Start()
        ' This URL is one the server does not serve, so its own error text reaches the user.
        Using app As New App("serverconfig.txt", "http://127.0.0.1/nothere.php", "simulator.txt", Nothing)
            app.Login()
            Assert.That(Dialogs.Shown.Last(), [Is].EqualTo("The server has denied your request with the following message: Not found."))
        End Using
    End Sub

    <Test>
    Public Sub NewerVersionIsOfferedAndDeclined()
        ' Version 3.00 is newer than the client's 2.97, so start-up offers an update.
        Server.Start("3.00")
        Dialogs.Reset("No")
        Using app As New App("simulator.txt", Nothing)
            Assert.That(Dialogs.Shown, [Is].EqualTo({"An update is available. Update now?"}))
            StringAssert.Contains(".... update declined.", app.Log)
        End Using
    End Sub

    <Test>
    Public Sub UpdateAcceptedFetchesTheUpdaterOverFtpAndStartsIt()
        Server.Start("3.00")
        Dialogs.Reset("Yes")
        Using app As New App("simulator.txt", Nothing)
            Assert.That(Dialogs.Shown.Last(), [Is].EqualTo("Initalizing....PLEASE WAIT"))
            Assert.That(File.ReadAllBytes("fsacarsUpdater.exe"), [Is].EqualTo(File.ReadAllBytes(Path.Combine(App.Bin, "fsacarsUpdater.exe"))))
            ' The updater runs as its own process, so this polls every 100 ms for up to 10 s.
            Assert.That(New Constraints.ActualValueDelegate(Of Boolean)(Function() File.Exists("updater.log")), [Is].True.After(10000, 100), "the updater ran")
            StringAssert.StartsWith("fsacarsUpdater ran at ", File.ReadAllText("updater.log"))
        End Using
        ' With only FTP down the version check still succeeds, so the failure comes at the
        ' download and the updater is neither saved nor run.
        Server.StopFtp()
        Dialogs.Reset("Yes")
        Using app As New App("simulator.txt", Nothing)
            StringAssert.Contains(":Unable to connect to the remote server", app.SessionLog)
            Assert.That(File.Exists("fsacarsUpdater.exe"), [Is].False)
            Assert.That(File.Exists("updater.log"), [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub PositionReportAndFlightReportReachTheServer()
        Using app As New App("serverconfig.txt", Nothing, "simulator.txt", Nothing)
            app.Login()
            app.Tick()
            app.Tick()
            ' Carriage returns are removed so the lat/lon pair matches whatever line ending the
            ' server wrote.
            Dim posreps = File.ReadAllText(Path.Combine(Server.Dir, "posreps.txt")).Replace(vbCr, "")
            StringAssert.Contains("lat2=47.4490" + vbLf + "lon2=-122.3093", posreps)
            ' Splitting on the user field gives two pieces only when it appears exactly once, so
            ' two ticks yield a single report.
            Assert.That(posreps.Split({"user=pilot1"}, StringSplitOptions.None).Length, [Is].EqualTo(2), "one report in 30 s")
            app.Form.Button1.PerformClick()
            Assert.That(app.Form.panel_SendFlightReport.Left, [Is].EqualTo(12))
            app.Form.txtPirep.Text = "Smooth ride & on time"
            app.Form.but_SendFlightReport.PerformClick()
            StringAssert.Contains("Flight report was received.", app.Log)
            Dim report = File.ReadAllText(Path.Combine(Server.Dir, "reports", "1.txt"))
            ' The ampersand in the text must reach the server unchanged rather than splitting the
            ' field.
            StringAssert.Contains("pirep=Smooth ride & on time" + Environment.NewLine, report)
            StringAssert.Contains("aircraft=Boeing 737-800", report)
            Assert.That(app.Form.panel_SendFlightReport.Visible, [Is].False)
            Assert.That(app.Form.butStart.Text, [Is].EqualTo("S T A R T"))
        End Using
    End Sub

    <Test>
    Public Sub FlightReportTimeoutCanBeResentAndUnknownUserGetsServersMessage()
        Using app As New App("serverconfig.txt", Nothing, "simulator.txt", Nothing)
            app.Login()
            app.Tick()
            Server.Stop()
            app.Form.Button1.PerformClick()
            app.Form.but_SendFlightReport.PerformClick()
            Assert.That(Dialogs.Shown, [Is].EqualTo({"Server timeout "}))
            ' The panel stays enabled after a timeout so the same report can be sent again.
            Assert.That(app.Form.panel_SendFlightReport.Enabled, [Is].True)
            Server.Start()
            ' An empty user list makes the server reject pilot1.
            File.WriteAllText(Path.Combine(Server.Dir, "users.txt"), "")
            Dialogs.Reset("Yes")
            app.Form.but_SendFlightReport.PerformClick()
            ' A resend first warns about a possible duplicate, then shows the server's refusal
            ' verbatim.
            Assert.That(Dialogs.Shown, [Is].EqualTo({"You may be re-submitting the same flight report. Are you sure you want to do this?.", "Server Response: Flight report refused: unknown user or password."}))
            Assert.That(app.Form.panel_SendFlightReport.Visible, [Is].False)
        End Using
    End Sub
End Class
