' Flights flown through Form1's Timer1, the simulator file rewritten between ticks.
<TestFixture>
Public Class FlightTests
    Inherits WithServer
    ''' <summary>
    ''' Reset to 47.449 before each test by Parked and raised 0.004 by every Fly, so the latitude
    ''' after n flies is 47.449 + 0.004n; three flies give the 47.461 that the crash test expects at
    ''' 570.
    ''' </summary>
    Private lat As Double

    <SetUp>
    Public Sub Parked()
        lat = 47.449
    End Sub

    ''' <summary>
    ''' Kts(150) gives "2B4 5056800", that is 150 × 33712.
    ''' </summary>
    Private Shared Function Kts(knots As Integer) As String
        Return "2B4 " & knots * 33712
    End Function

    ''' <summary>
    ''' Feet are divided by 3.28 to get metres and scaled by 65536; CLng rounds the result, and
    ''' Agl(0) gives "31E4 0".
    ''' </summary>
    Private Shared Function Agl(feet As Integer) As String
        Return "31E4 " & CLng(feet / 3.28 * 65536)
    End Function

    ''' <summary>
    ''' Fpm(1500) is 1500 × 256 / 196.8 = 1951.2, written as "2C8 1951"; Fpm(-700) becomes -911.
    ''' </summary>
    Private Shared Function Fpm(feetPerMinute As Integer) As String
        Return "2C8 " & CLng(feetPerMinute * 256 / (60 * 3.28))
    End Function

    ' One tick, the aircraft moved on by 0.004 degrees of latitude.
    Private Sub Fly(app As App, ParamArray lines As String())
        lat += 0.004
        ' Offset 560 is written on every tick from lat, so the position moves even when no other
        ' lines are given.
        app.SetSim(lines.Concat({"560 " & CLng(lat * 10001750.0 * 65536.0 * 65536.0 / 90)}).ToArray())
        app.Tick()
    End Sub

    ''' <summary>
    ''' Login clicks Start, and the first Tick is taken with the lines given here; Started(Kts(60))
    ''' is refused at that tick, and Started(Kts(40)) is accepted.
    ''' </summary>
    Private Function Started(ParamArray lines As String()) As App
        Dim app As New App("serverconfig.txt", Nothing, "simulator.txt", App.Sim(lines))
        app.Login()
        app.Tick()
        Return app
    End Function

    Private Sub Takeoff(app As App)
        Fly(app, Kts(15))
        ' The test expects 150 knots with BDC 4094 to be logged as "Flap2"; 366 is 0 here and at
        ' 529, and 1 in Land's touchdown tick.
        Fly(app, "366 0", Kts(150), "BDC 4094")
    End Sub

    Private Sub ToCruise(app As App)
        Fly(app, Agl(3000), Fpm(1500))
        Fly(app, Fpm(0))
        Fly(app, Agl(10000))
    End Sub

    Private Sub Land(app As App, sinkRate As Integer)
        Fly(app, Agl(400), Kts(140), Fpm(-700))
        Fly(app, Agl(20), Fpm(-sinkRate))
        Fly(app, "366 1", Agl(0), Fpm(0))
    End Sub

    <Test>
    Public Sub WholeFlightEndsInSummaryLogbookAndTrack()
        Using app = Started()
            StringAssert.Contains("FS Weights (LBS)", app.Log)
            Takeoff(app)
            StringAssert.Contains("Takeoff speed : 150 KTS / Flap2", app.Log)
            StringAssert.Contains("Takeoff Weight 150000 LBS", app.Log)
            StringAssert.Contains("Takeoff Weather: (VFR) WIND 18010", app.Log)
            StringAssert.Contains("Wind Components: H9.96 X0.87", app.Log)
            ToCruise(app)
            StringAssert.Contains("Airborne", app.Log)
            StringAssert.Contains("ENROUTE PHASE / LEVEL FLIGHT", app.Log)
            ' Nine flies in all (two in Takeoff, three in ToCruise, three in Land and one more at
            ' 506) move 0.036 degrees, about 2.2 NM, which the logbook summary at 515 shows as 2
            ' NM.
            Land(app, 600)
            StringAssert.Contains("Night(", app.Log)
            StringAssert.Contains("Landing: 600 fpm, 140 kts", app.Log)
            StringAssert.Contains("LSO inhibit", app.SessionLog)
            Fly(app, Kts(70))
            StringAssert.Contains("To end flight, press [STOP]", app.Log)
            app.Form.butStart.PerformClick()
            StringAssert.Contains("Ready to send flight report", app.Log)
            Assert.That(app.Form.panel_SendFlightReport.Left, [Is].EqualTo(12))
            Assert.That(File.ReadAllLines("mylogbook.txt").Length, [Is].EqualTo(1))
            StringAssert.Contains("-122.3093,47.4650,", File.ReadAllText(Directory.GetFiles("kml").Single()))
            ' A fresh Form1 reads mylogbook.txt from the same working folder, so its list shows
            ' the total of the flight just logged.
            Using again As New Form1()
                again.Show()
                StringAssert.Contains("1 flights, 0 hours, 2 NM", String.Join(vbLf, again.ListBox1.Items.Cast(Of String)()))
            End Using
        End Using
    End Sub

    <Test>
    Public Sub GoAroundAndTouchAndGo()
        Using app = Started()
            Takeoff(app)
            ToCruise(app)
            ' The height rises from 400 to 800 feet without a touchdown, which the test expects to
            ' be logged as a go-around.
            Fly(app, Agl(400))
            Fly(app, Agl(800))
            StringAssert.Contains("Going around", app.Log)
            Land(app, 600)
            Fly(app, "366 0", Agl(50))
            StringAssert.Contains("touch and go 1", app.Log)
            Assert.That(app.Field("Phase"), [Is].EqualTo(5))
        End Using
    End Sub

    <Test>
    Public Sub IrregularitiesAreLogged()
        Using app = Started()
            ' A fuel rise before takeoff is expected as a refuel, while the rise from 20000 to
            ' 30000 at 548 comes in flight and is expected as a 10000 LBS fuel difference that
            ' sets RefuelFlag.
            Fly(app, "Left_Main 20000")
            StringAssert.Contains("Refuel (OK): +10000 LBS", app.Log)
            Takeoff(app)
            ' The test expects C1A 512 to read as sim rate 2 and 2BC 35840 (280 × 128) as 280 kts.
            Fly(app, "36C 1", "36D 1", "264 1", "5DC 1", "C1A 512", "2BC " & 280 * 128, "570 " & 5000L * 1309102661)
            For Each expected In {"Aircraft stall", "Aircraft overspeed", "Paused flight", "Slewed flight", "Unusual sim rate 2", "280 kts below 10000 feet"}
                StringAssert.Contains(expected, app.Log)
            Next
            ' Together with Fly's own 0.004, the aircraft jumps 1.004 degrees in one tick; at
            ' about 60 NM per degree of latitude, that gives the 60 in the expected text.
            lat += 1
            Fly(app)
            StringAssert.Contains("non-normal movement: 60.", app.Log)
            Fly(app, "Left_Main 30000")
            StringAssert.Contains("FUEL DIFF: 10000LBS", app.Log)
            Assert.That(app.Field("RefuelFlag"), [Is].EqualTo(1))
            Fly(app, "Left_Main 0", "Right_Main 0", "Centre_Main 0")
            StringAssert.Contains("ZERO FUEL", app.Log)
            Fly(app, "3D00 Airbus A320")
            StringAssert.Contains("Aircraft Difference (!) Requires Restart", app.Log)
            Assert.That(app.Form.Timer1.Enabled, [Is].False)
            Assert.That(app.Form.butStart.Text, [Is].EqualTo("S T A R T"))
        End Using
    End Sub

    <TestCase("Yes")>
    <TestCase("No")>
    Public Sub CrashStopsTheFlightAndAsksWhetherToLogIt(answer As String)
        Using app = Started()
            ' A first session is ended and its report is sent before the new login, so the panel
            ' checks at 576 hold after an earlier report was sent.
            app.Form.Button1.PerformClick()
            app.Form.but_SendFlightReport.PerformClick()
            app.Login()
            app.Tick()
            Takeoff(app)
            Fly(app, "840 1")
            StringAssert.Contains("Crash: 47.4610", app.Log)
            ' The flight is only stopped on the tick after the crash is logged.
            Fly(app)
            Assert.That(app.Form.Timer1.Enabled, [Is].False)
            Dialogs.Reset(answer)
            app.Form.butStart.PerformClick()
            Assert.That(Dialogs.Shown, [Is].EqualTo({"Crash detected: to log this flight press Yes, otherwise press No"}))
            Assert.That(app.Form.panel_SendFlightReport.Left = 12 AndAlso app.Form.panel_SendFlightReport.Enabled, [Is].EqualTo(answer = "Yes"), "after an earlier report was sent")
            Assert.That(app.Form.butStart.Text, [Is].EqualTo(If(answer = "Yes", "STOP", "S T A R T")))
            Assert.That(File.Exists("mylogbook.txt"), [Is].EqualTo(answer = "Yes"))
            Assert.That(app.Form.Timer1.Enabled, [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub StartTooFastIsRefusedAndFastTaxiWarnsInTheSimulator()
        Using app = Started(Kts(60))
            StringAssert.Contains("Unable to start: too high or fast", app.Log)
            Assert.That(app.Form.Timer1.Enabled, [Is].False)
        End Using
        Using app = Started(Kts(40))
            Fly(app)
            ' The program's warning reaches offset 3380 only through the stub's write-back, which
            ' rewrites simulator.txt.
            StringAssert.Contains("3380 #####>>>  CHECK ACARS   <<<#####", File.ReadAllText("simulator.txt"))
        End Using
    End Sub

    <Test>
    Public Sub StopBeforeRolloutAsksToAbandon()
        Using app = Started()
            Takeoff(app)
            ' The first "No" keeps the flight running; the second click gets "Yes" and stops it,
            ' so the same question is shown twice.
            Dialogs.Reset("No", "Yes")
            app.Form.butStart.PerformClick()
            Assert.That(app.Form.Timer1.Enabled, [Is].True)
            app.Form.butStart.PerformClick()
            Assert.That(Dialogs.Shown.Distinct(), [Is].EqualTo({"If you end the flight now you will not be able to log your flight. Are you sure?"}))
            Assert.That(app.Form.Timer1.Enabled, [Is].False)
            Assert.That(app.Form.butStart.Text, [Is].EqualTo("S T A R T"))
        End Using
    End Sub

    <Test>
    Public Sub SteepLandingIsGradedByTheLso()
        Using app = Started()
            Takeoff(app)
            ToCruise(app)
            Fly(app, Agl(400), Kts(140), Fpm(-700))
            ' 5001 ticks go by with no Fly, so the position and all offsets stay the same before
            ' the steep landing.
            app.Tick(5001)
            Land(app, 1200)
            StringAssert.Contains("Landing: 1200 fpm", app.Log)
            StringAssert.Contains("CASE 1: ", app.Log)
        End Using
    End Sub
End Class
