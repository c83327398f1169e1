<TestFixture>
Public Class FormTests
    Inherits WithServer

    <Test>
    Public Sub StartWithoutSimulatorIsRedAndReconnectsByClickAndTimer3()
        ' Only serverconfig.txt is copied, so there is no simulator.txt, the stub's Open throws,
        ' and the status starts red.
        Using app As New App("serverconfig.txt", Nothing)
            Assert.That(app.Form.fsuipcStatus.BackColor, [Is].EqualTo(Color.Red))
            StringAssert.Contains("FSUIPC: NO connection on start", app.Log)
            StringAssert.Contains("Version 2.97 is up-to-date.", app.Log)
            app.Form.fsuipcStatus.PerformClick()
            StringAssert.Contains("FSUIPC connection failed", app.Log)
            File.WriteAllText("simulator.txt", App.Sim())
            ' With the file now present, Timer3's tick is expected to reconnect and turn the
            ' status yellow; a click then confirms the connection.
            App.Raise(app.Form.Timer3, "OnTick", EventArgs.Empty)
            Assert.That(app.Form.fsuipcStatus.BackColor, [Is].EqualTo(Color.Yellow))
            app.Form.fsuipcStatus.PerformClick()
            StringAssert.Contains("FSUIPC connection is okay", app.Log)
        End Using
        ' A new App gets a new empty folder, so simulator.txt has to be written again before the
        ' click that turns the status green.
        Using app As New App("serverconfig.txt", Nothing)
            File.WriteAllText("simulator.txt", App.Sim())
            app.Form.fsuipcStatus.PerformClick()
            Assert.That(app.Form.fsuipcStatus.BackColor, [Is].EqualTo(Color.Green))
            StringAssert.Contains("FSUIPC Connection OK", app.Log)
        End Using
    End Sub

    <Test>
    Public Sub PasswordMaskToggleAndCommentsPlaceholder()
        Using app As New App("simulator.txt", Nothing)
            ' A click count of 2 makes this a double click; each one toggles the mask between none
            ' and "*".
            Dim doubleClick As New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0)
            App.Raise(app.Form.txtPassword, "OnMouseDoubleClick", doubleClick)
            Assert.That(app.Form.txtPassword.PasswordChar, [Is].EqualTo(ChrW(0)))
            App.Raise(app.Form.txtPassword, "OnMouseDoubleClick", doubleClick)
            Assert.That(app.Form.txtPassword.PasswordChar, [Is].EqualTo("*"c))

            App.Raise(app.Form.txtPirep, "OnGotFocus", EventArgs.Empty)
            Assert.That(app.Form.txtPirep.Text, [Is].Empty)
            app.Form.txtPirep.Text = "Smooth ride"
            App.Raise(app.Form.txtPirep, "OnGotFocus", EventArgs.Empty)
            Assert.That(app.Form.txtPirep.Text, [Is].EqualTo("Smooth ride"))
        End Using
    End Sub

    <Test>
    Public Sub OrgFileWithWrongSignatureIsRefused()
        ' The last line is a signature that the test expects to be rejected, so neither the
        ' airline name nor its title reaches the form.
        Using app As New App("simulator.txt", Nothing, "org.cfg", "ORG" + vbLf + "Sample Air" + vbLf + "http://127.0.0.1/" + vbLf + "logo.png" + vbLf + "AAAAAAAAAAAA" + vbLf)
            StringAssert.Contains("Invalid registration authentication", app.Log)
            StringAssert.DoesNotContain("Sample Air", app.Log)
            Assert.That(app.Form.Text, [Is].EqualTo("Version 2.97"))
        End Using
    End Sub

    <TestCase("12", "00", ">", "Day")>
    <TestCase("00", "00", "<", "Night")>
    Public Sub StatusClickLogsSunAltitude(hour As String, minute As String, sign As String, dayNight As String)
        ' 560 is zero (latitude 0 by Fly's scaling) and 568 is zero, while 23B and 23C give the
        ' hour and minute; noon must put the sun above 40 degrees and midnight below -40.
        Using app As New App("simulator.txt", App.Sim("560 0", "568 0", "23B " + hour, "23C " + minute))
            app.Form.tsLabel2.PerformClick()
            Dim line = app.Log.Split(CChar(vbLf)).Single(Function(l) l.Contains("Solar Altitude= "))
            Dim altitude = Double.Parse(line.Substring(line.IndexOf("= ") + 2))
            Assert.That(If(sign = ">", altitude > 40, altitude < -40), dayNight + ": " + line)
        End Using
    End Sub

    <Test>
    Public Sub ClosingAsksAndPutsTheBrowserSoundBack()
        Const sound = "HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current"
        ' Form1 is expected to empty this sound while it runs and to put the saved "click.wav"
        ' back when it closes.
        Microsoft.Win32.Registry.SetValue(sound, "", "click.wav")
        Dim app As New App("simulator.txt", Nothing)
        Assert.That(Microsoft.Win32.Registry.GetValue(sound, "", Nothing), [Is].Empty)
        ' The first close gets "No" and the form stays open; the second gets "Yes" and the form is
        ' disposed.
        Dialogs.Reset("No", "Yes")
        app.Form.Close()
        Assert.That(app.Form.IsDisposed, [Is].False)
        app.Form.Close()
        Assert.That(Dialogs.Shown, [Is].EqualTo({"Are you certain you want to close this program?", "Are you certain you want to close this program?"}))
        Assert.That(app.Form.IsDisposed, [Is].True)
        Assert.That(Microsoft.Win32.Registry.GetValue(sound, "", Nothing), [Is].EqualTo("click.wav"))
    End Sub

    <Test>
    Public Sub CustomMessageBoxReturnsClickedButtonText()
        ' Dialogs clicks the button whose text is "Beta", and it records "Choice", the third
        ' argument, as the dialog's text.
        Dialogs.Reset("Beta")
        Assert.That(CustomMessageBox.Show({"Alpha", "Beta"}, "Pick one", "Choice"), [Is].EqualTo("Beta"))
        Assert.That(Dialogs.Shown, [Is].EqualTo({"Choice"}))
    End Sub
End Class
