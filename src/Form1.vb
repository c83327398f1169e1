Imports Microsoft.Win32

Public Class Form1

    ''' <summary>
    ''' Version string sent with the login query, the update check and the flight report, and shown
    ''' in the window title and status label; the update server's reply decides whether it counts as
    ''' current.
    ''' </summary>
    Const appVersion As String = "2.97"

    ' FSUIPC variables:
    Dim playerLatitude As FSUIPC.Offset(Of Long) = New FSUIPC.Offset(Of Long)(&H560)
    ''' <summary>
    ''' Each Offset declared without a group name joins the connection's default group, so the plain
    ''' FSUIPCConnection.Process() call at the top of Timer1_Tick reads all of them at once; the
    ''' values are raw and Timer1_Tick scales them before use.
    ''' </summary>
    Dim playerLongitude As FSUIPC.Offset(Of Long) = New FSUIPC.Offset(Of Long)(&H568)
    Dim onGround As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H366)
    Dim simRate As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HC1A)
    Dim slew As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H5DC)
    Dim pause As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H264)
    Dim crashed As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H840)
    Dim stalled As FSUIPC.Offset(Of Byte) = New FSUIPC.Offset(Of Byte)(&H36C)
    Dim overspeed As FSUIPC.Offset(Of Byte) = New FSUIPC.Offset(Of Byte)(&H36D)
    Dim groundSpeed As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&H2B4)
    Dim indicatedAirSpeed As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&H2BC)
    Dim playerAltitude As FSUIPC.Offset(Of Long) = New FSUIPC.Offset(Of Long)(&H570)
    Dim playerRA As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&H31E4)
    Dim playerVSI As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&H2C8)
    ''' <summary>
    ''' These string offsets carry group names, so the default Process() skips them; Timer1_Tick
    ''' refreshes each one with its own Process(groupName) call and ends the tick if any of them
    ''' fails.
    ''' </summary>
    Dim aircraftTitle As FSUIPC.Offset(Of String) = New FSUIPC.Offset(Of String)("AircraftTitle", &H3D00, 256)
    Dim atcFlightNumber As FSUIPC.Offset(Of String) = New FSUIPC.Offset(Of String)("atcFlightNumber", &H3130, 12)
    Dim atcIdentifier As FSUIPC.Offset(Of String) = New FSUIPC.Offset(Of String)("atcIdentifier", &H313C, 12)
    Dim atcAirline As FSUIPC.Offset(Of String) = New FSUIPC.Offset(Of String)("atcAirline", &H3160, 24)
    Dim atcModel As FSUIPC.Offset(Of String) = New FSUIPC.Offset(Of String)("atcModel", &H3500, 24)
    Dim atcType As FSUIPC.Offset(Of String) = New FSUIPC.Offset(Of String)("atcType", &H3178, 24)
    Dim fsHourNow As FSUIPC.Offset(Of Byte) = New FSUIPC.Offset(Of Byte)(&H23B)
    Dim fsMinuteNow As FSUIPC.Offset(Of Byte) = New FSUIPC.Offset(Of Byte)(&H23C)
    Dim playerTransponder As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H354)
    Dim timeOfDay As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H115E)
    Dim playerParkingBrake As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HBC8)
    Dim playerWeight As FSUIPC.Offset(Of Double) = New FSUIPC.Offset(Of Double)(&H30C0)
    Dim playerOEWeight As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&H1330)
    ''' <summary>
    ''' Assigning Value to statusmesg or statuscomd queues a write that the next default-group
    ''' Process() call sends to the simulator; the preflight block of Timer1_Tick sets both
    ''' together.
    ''' </summary>
    Dim statusmesg As FSUIPC.Offset(Of String) = New FSUIPC.Offset(Of String)(&H3380, 128)
    Dim statuscomd As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&H32FA)
    Dim zaxis As FSUIPC.Offset(Of Double) = New FSUIPC.Offset(Of Double)(&H3090)
    Dim wxVisibility As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HE8A)
    Dim wxLowerBase As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HEA4)
    Dim wxUpperBase As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HE9C)
    Dim wxLowerCoverage As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&HEA6)
    Dim wxUpperCoverage As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&HE9E)
    Dim wxWindSpeed1 As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HEF0)
    Dim wxWindSpeed2 As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HF72)
    Dim wxWindSpeed3 As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H4D8)
    Dim wxWindDir1 As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HEF2)
    Dim wxWindDir2 As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HF74)
    Dim wxWindDir3 As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H4DA)
    Dim playerGear As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&HBEC)
    Dim playerTailhook As FSUIPC.Offset(Of Double) = New FSUIPC.Offset(Of Double)(&H3BA0)
    Dim playerG As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H11BA)
    Dim playerGMax As FSUIPC.Offset(Of Double) = New FSUIPC.Offset(Of Double)(&H34D0)
    Dim playerGMin As FSUIPC.Offset(Of Double) = New FSUIPC.Offset(Of Double)(&H34D8)
    Dim magvarR As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H2A0)
    Dim playerHeading As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&H580)
    Dim playerFlaps As FSUIPC.Offset(Of Integer) = New FSUIPC.Offset(Of Integer)(&HBDC)
    Dim playerFlapsDetent As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H3BFA)
    Dim fsVer As FSUIPC.Offset(Of Short) = New FSUIPC.Offset(Of Short)(&H3308)

    ''' <summary>
    ''' Fetched again from the connection on every Timer1 tick; getFuel and logFuel call RefreshData
    ''' on it before reading tank weights, and Timer1_Tick reads PayloadWeightLbs from it.
    ''' </summary>
    Dim ps As FSUIPC.PayloadServices   'object that we will use for our FSUIPC Payload Services

    ' Other variables:
    Dim UserName As String
    Dim UserPass As String
    Dim FSUIPCisOK As Boolean
    ''' <summary>
    ''' Flight state driven by Timer1_Tick: 0 preflight, 1 taxi out, 2 just lifted off, 3 climbing,
    ''' 4 en route, 5 approach below 500 ft AGL, 6 landing roll, 7 rolled out and ready to report, 8
    ''' crash. butStart_Click reads it to choose how STOP ends the session.
    ''' </summary>
    Dim Phase As Long
    ''' <summary>
    ''' Each of these counts Timer1 ticks while its condition holds, so its meaning in seconds
    ''' depends on Timer1.Interval (1000 ms in most phases, 200 ms during the approach and landing
    ''' roll); only the first tick of each writes a log line.
    ''' </summary>
    Dim PauseCount As Integer
    Dim SlewCount As Integer
    Dim OverspeedCount As Integer
    Dim StallCount As Integer
    Dim SimCount As Integer
    Dim SpeedCount As Integer
    ''' <summary>
    ''' Set to 1 when fuel rises by more than 1% from phase 2 on; it is sent with the report and
    ''' also arms the large-jump crash check in Timer1_Tick.
    ''' </summary>
    Dim RefuelFlag As Integer
    Dim CrashFlag As Integer
    Dim ZeroFuel As Integer
    ''' <summary>
    ''' Largest single-tick position jump above 0.5 NM seen during the session, sent as warpNM.
    ''' </summary>
    Dim warpNM As Double
    Dim FuelDiff As Double
    Dim FuelStart As Double
    Dim FuelStop As Double
    Dim PlaneOEW As Double
    Dim WeightTakeoff As Double
    Dim WeightLanding As Double
    Dim PlaneLat As Double
    Dim PlaneLon As Double
    Dim LatStart As Double
    Dim LonStart As Double
    Dim LatLand As Double
    Dim LonLand As Double
    Dim LatStop As Double
    Dim LonStop As Double
    Dim Rollout As Double
    Dim prevLat As Double
    Dim prevLon As Double
    Dim prevFuel As Double
    Dim prevMSL As Long
    Dim Aircraft As String
    Dim TimeOut As Date
    Dim TimeOff As Date
    Dim TimeOn As Date
    Dim TimeIn As Date
    Dim TakeoffKTS As Long
    Dim LandingKTS As Long
    Dim LandingFPS As Long
    Dim DirectNM As Double
    Dim ActualNM As Double
    Dim LandingFR As String
    Dim TakeoffFR As String
    Dim fsTimeOut As String
    Dim fsTimeOff As String
    Dim fsTimeOn As String
    Dim fsTimeIn As String
    Dim urlUserQuery As String
    Dim urlPosrep As String
    Dim urlPirep As String
    Dim urlReport As String
    Dim urlAuth As String
    ''' <summary>
    ''' Time of the last position report attempt; PositionReport waits until 30 seconds have passed
    ''' since it. It starts at the default Date, so the first call gets past the throttle.
    ''' </summary>
    Dim posrepTime As Date
    Dim vfps As Double
    Dim browserClickRegValue As String
    Dim viewPirepURL As String
    Dim tenMinTally As Date
    Dim pxsum As Double
    Dim pxn As Double
    Dim prevWeight As Double

    ''' <summary>
    ''' Track samples for the KML export, written in parallel at the same index; Timer1_Tick stops
    ''' adding at 37000 entries, below the array bound, and XMLFlightTrack reads indexes 0 through
    ''' logCount.
    ''' </summary>
    Dim loglat(37200) As Double
    Dim loglon(37200) As Double
    Dim logmsl(37200) As Double
    Dim logkts(37200) As Double
    Dim logCount As Long

    Dim OrgName As String
    Dim OrgURL As String
    Dim OrgLogo As String
    Dim OrgPass As String

    Dim timer3Counter As Long

    ''' <summary>
    ''' Approach samples taken on each tick of phase 5, stored from index 1 upward and counted by
    ''' lso_count; Timer1_Tick grows the arrays when the count passes their upper bound, and
    ''' lsoReport reads them after touchdown.
    ''' </summary>
    Dim lso_count As Double
    Dim lso_lat(5000) As Double
    Dim lso_lon(5000) As Double
    Dim lso_radalt(5000) As Double
    Dim lso_gs(5000) As Double
    Dim lso_grade As String
    Dim lso_score As String
    Dim lsoRAStart As Double
    Dim lsoRAStop As Double
    Dim windSpeedStart As Long
    Dim windSpeedStop As Long
    Dim windDirStart As Long
    Dim windDirStop As Long
    Dim FuelNow As Double
    Dim PlanePayload As Double
    Dim pirepPressFlag As Boolean
    Dim PlaneZFW As Double
    ''' <summary>
    ''' butStart_Click seeds gmin at 20 and gmax at -20 so the first G sample replaces both;
    ''' Timer1_Tick then widens the range on every tick in every phase.
    ''' </summary>
    Dim gmax As Double
    Dim gmin As Double
    Dim minMSL As Double
    Dim maxMSL As Double
    ''' <summary>
    ''' Weights derived from total weight minus fuel and payload when the simulator reports an OEW
    ''' of zero; the report then sends these in place of PlaneOEW and PlaneZFW.
    ''' </summary>
    Dim XP_OEW As Integer
    Dim XP_ZFW As Integer
    Dim TakeoffHWC As Double
    Dim TakeoffXWC As Double
    Dim LandingHWC As Double
    Dim LandingXWC As Double
    ''' <summary>
    ''' Running sums built on each en-route tick: total wind speed, the two wind vector parts, the
    ''' headwind component and the sample count; the flight report divides each sum by wind_n to get
    ''' averages.
    ''' </summary>
    Dim wind_spd_sum As Double
    Dim wind_u_sum As Double
    Dim wind_v_sum As Double
    Dim wind_n As Double
    Dim wind_avgdir As Double
    Dim wind_avgspd As Double
    Dim wind_htx_sum As Double
    Dim wind_avghtx As Double
    ''' <summary>
    ''' Number of touch-and-go or stop-and-go lift-offs; once it is non-zero, the landing speed and
    ''' vertical rate captured near the ground stop being updated.
    ''' </summary>
    Dim tag_flag As Integer
    ''' <summary>
    ''' omaxtaxi holds the highest taxi speed before takeoff. dmaxtaxi stays 0 until destination
    ''' taxi is detected in phase 7, is then set to 1 as an armed marker, and after that keeps the
    ''' highest ground speed.
    ''' </summary>
    Dim omaxtaxi As Double
    Dim dmaxtaxi As Double
    Dim taxi1 As Double
    Dim taxi2 As Double
    Dim TakeoffFlaps As Integer
    Dim LandingFlaps As Integer
    Dim DayNight As String
    ''' <summary>
    ''' Per-tank fuel text built by getFuel; the previous tick's text is kept so a fuel jump can be
    ''' logged with both the before and the after tank breakdown.
    ''' </summary>
    Dim currfuelStr As String
    Dim prevfuelStr As String

    ''' <summary>
    ''' Writes back the sound-scheme value that Form1_Load read before blanking it, so the
    ''' navigation sound setting is restored when the form goes away.
    ''' </summary>
    Private Sub Form1_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current", "", browserClickRegValue, RegistryValueKind.String)

    End Sub

    ''' <summary>
    ''' Asks for confirmation on every close attempt; answering No cancels the close.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If MessageBox.Show("Are you certain you want to close this program?", "Close fsACARS?", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.No Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Startup order matters here. The browser sound is silenced before any WebBrowser navigation.
    ''' The three config files are read before login needs their URLs and saved credentials. The
    ''' start button and login fields are enabled here only if the FSUIPC connection opens. The
    ''' pilot summary and the update check run last, and the update check can block for several
    ''' seconds while it waits on the server.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Disable Browser Sound Notification

        browserClickRegValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current", "", Nothing)
        ' The value read just above is kept in browserClickRegValue so Form1_Disposed can restore
        ' it; here the entry is set to an empty string.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current", "", "", RegistryValueKind.String)


        ' MultipleInstances counts this process too, so a result above 1 means another copy is
        ' already running.
        Dim multiInstance = MultipleInstances()
        If multiInstance > 1 Then
            ' Any answer other than Yes stops the program at once with End.
            Dim response = MsgBox("ACARS is currently running. Start in a new window?", MsgBoxStyle.YesNo, "Multiple Instances")
            If response <> MsgBoxResult.Yes Then
                End
            End If
        End If

        Dim verstr = "============================== " + appVersion + " ="
        log(verstr, True)
        log("FLIGHTLOG.EXAMPLE", True)
        log("================================[A]==", True)
        Me.Text = "Version " + appVersion

        log("Number of instances: " & multiInstance, False)

        ' ParseConfigFile fills the server URLs and auth value used by login, position and flight
        ' reports. ParseOrgFile may replace the window title set just above. ParseUserFile fills
        ' the login boxes.
        ParseConfigFile()
        ParseOrgFile()
        ParseUserFile() ' Retrieve saved user config

        ' FSUIPC connection
        Try
            ' Open throws when no simulator connection is available; the catch leaves FSUIPCisOK
            ' False, and Timer3_Tick or a click on the status panel can try again later.
            FSUIPC.FSUIPCConnection.Open()
            FSUIPC.FSUIPCConnection.Process()
            fsuipcStatus.BackColor = Color.ForestGreen
            FSUIPCisOK = True
            butStart.Enabled = True
            txtUsername.Enabled = True
            txtPassword.Enabled = True

            Dim toolTipPass As New ToolTip

            toolTipPass.SetToolTip(txtPassword, " Double-click on password field to mask/unmask password.")

            log("FSUIPC: connection on start", True)


        Catch ex As Exception
            fsuipcStatus.BackColor = Color.Red
            log("FSUIPC: NO connection on start", True)
            FSUIPCisOK = False
        End Try


        showPilotSummary()
        CheckForSoftwareUpdate()

    End Sub

    ''' <summary>
    ''' Serves as both START and STOP, chosen by the button's current text. STOP ends the session in
    ''' a way that depends on Phase. START logs in against the server; if the server answers USEROK
    ''' and FSUIPC is connected, it resets all per-flight state and starts Timer1.
    ''' </summary>
    Private Sub butStart_Click(sender As Object, e As EventArgs) Handles butStart.Click

        UserName = txtUsername.Text
        UserPass = txtPassword.Text

        If butStart.Text = "STOP" Then
            log("User pressed [Stop]", True)

            ' A completed landing. FlightReporter records the in-block time and fuel while Phase
            ' still reads 7; then the timer stops and XMLFlightTrack writes the track. The panel
            ' shown here sends the report later through but_SendFlightReport_Click.
            If Phase = 7 Then
                ' Flag for flight report
                panel_SendFlightReport.Left = 12
                panel_SendFlightReport.Top = 12
                panel_SendFlightReport.Visible = True
                panel_SendFlightReport.Enabled = True
                txtPirep.Text = "Comments (optional):"
                FlightReporter()
                Phase = 0   ' Set aircraft to off line
                Timer1.Enabled = False
                XMLFlightTrack()
                Exit Sub

            ElseIf Phase = 8 Then
                Dim response = MsgBox("Crash detected: to log this flight press Yes, otherwise press No", vbYesNo, "Log This Flight?")
                If response <> vbYes Then
                    butStart.Text = "S T A R T"
                    Timer1.Enabled = False
                    Phase = 0
                    Exit Sub
                Else
                    ' Flag for flight report
                    panel_SendFlightReport.Left = 12
                    panel_SendFlightReport.Top = 12
                    panel_SendFlightReport.Visible = True
                    panel_SendFlightReport.Enabled = True
                    txtPirep.Text = "Comments (optional):"
                    FlightReporter()
                    Phase = 0   ' Set aircraft to off line
                    Timer1.Enabled = False
                    XMLFlightTrack()
                    Exit Sub
                End If
            Else
                ' In any other phase the flight has not rolled out, so stopping discards it after
                ' confirmation and unlocks the login fields.
                Dim response = MsgBox("If you end the flight now you will not be able to log your flight. Are you sure?", vbYesNo, "Stop Flight?")
                If response = vbYes Then
                    butStart.Text = "S T A R T"
                    butStart.BackColor = Color.Green
                    Timer1.Enabled = False
                    Phase = 0
                    txtUsername.Enabled = True
                    txtPassword.Enabled = True
                End If
                Exit Sub
            End If
        End If

        log("userquery authentication: " + UserName, True)

        ' A blank page holding the marker text "nothing" is written first, so the wait loop below
        ' can tell when the server's reply has replaced it.
        WebBrowser1.Navigate("about:blank")
        WebBrowser1.Document.OpenNew(False)
        WebBrowser1.Document.Write("nothing")
        WebBrowser1.Refresh()
        Application.DoEvents()

        ' 13 Jul 2017 - Format user query string
        Dim userQueryURL As String
        ' PlaneLat and PlaneLon hold the values from the last Timer1 tick, which are 0 before any
        ' tick has run in this process.
        userQueryURL = urlUserQuery _
            + "?user=" + UserName _
            + "&pass=" + UserPass _
            + "&auth=" + urlAuth _
            + "&ver=" + appVersion _
            + "&lat=" & PlaneLat _
            & "&lon=" & PlaneLon _
            & "&eqpt=" + aircraftTitle.Value
        WebBrowser1.Navigate(userQueryURL)

        Dim TestTimer As Date = Now()

        ' Pumps window messages while waiting so the browser can load the reply; once DateDiff
        ' shows more than six seconds, it reports a timeout and returns without changing any
        ' state.
        Do While WebBrowser1.DocumentText = "nothing"
            If DateDiff(DateInterval.Second, TestTimer, Now) > 6 Then
                MsgBox("Server timeout")
                Exit Sub
            End If
            Application.DoEvents()
        Loop


        Dim html_output As String = WebBrowser1.DocumentText


        ' Success needs the reply to be exactly USEROK, while the NOUSR check below trims
        ' whitespace first; any other text is shown to the user as a server message.
        If html_output = "USEROK" Then

            log("Login OK", True)

            ' Credentials are saved only after the server accepts them.
            SaveUserConfig(UserName, UserPass)

            If FSUIPCisOK Then

                butStart.Text = "STOP"
                butStart.BackColor = Color.Red
                txtUsername.Enabled = False
                txtPassword.Enabled = False

                ' Initialize variables

                PauseCount = 0
                ' Everything a flight accumulates is cleared here, and Phase is set to 0 so the
                ' first tick of Timer1 runs the preflight start check.
                StallCount = 0
                OverspeedCount = 0
                SlewCount = 0
                SimCount = 0
                SpeedCount = 0
                ZeroFuel = 0
                FuelDiff = 0
                RefuelFlag = 0
                CrashFlag = 0
                warpNM = 0
                ActualNM = 0
                Phase = 0
                pirepPressFlag = False
                logCount = 0
                lso_grade = ""
                lso_score = ""
                ' Each range starts inverted so the first real sample replaces the bound; maxMSL
                ' and minMSL use the same pattern for XMLFlightTrack.
                gmin = 20
                gmax = -20
                maxMSL = -100
                minMSL = 254000
                wind_spd_sum = 0
                wind_htx_sum = 0
                wind_u_sum = 0
                wind_v_sum = 0
                wind_n = 0
                tag_flag = 0
                omaxtaxi = 0
                dmaxtaxi = 0
                taxi1 = 0
                taxi2 = 0

                log("Session start [508]", True)
                ' Starting Timer1 begins the phase state machine; nothing else in this method
                ' reads the simulator.
                Timer1.Enabled = True
            Else
                log("FSUIPC - no connection [513]", True)
            End If
        Else
            If html_output.Trim = "NOUSR" Then
                MsgBox("Incorrect username and/or password", MsgBoxStyle.Exclamation, "Login failed")
                log("Login failure", True)
            Else
                MsgBox("The server has denied your request with the following message: " + html_output, MsgBoxStyle.Exclamation, "Server Message")
                log("Server message: " + html_output, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the whole flight monitor. Each tick reads the simulator, converts raw values, works out
    ''' the weather flight rule and fuel on board, and advances the phase state machine. It then
    ''' applies the checks shared by all phases (stall, overspeed, pause, slew, sim rate, speed
    ''' below 10000 ft, aircraft change, fuel jumps, position jumps, crashes), sends a throttled
    ''' position report, samples the track and updates the elapsed-time label. The prev values are
    ''' stored last, so every comparison in the tick uses the previous tick's data.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick


        ' The default group is read only while the connection is believed good; a failure marks it
        ' down and ends the tick, leaving Timer3_Tick to reconnect.
        If FSUIPCisOK Then
            Try
                FSUIPC.FSUIPCConnection.Process()
                fsuipcStatus.BackColor = Color.ForestGreen
                FSUIPCisOK = True
            Catch ex As Exception
                fsuipcStatus.BackColor = Color.Red
                FSUIPCisOK = False
                Exit Sub
            End Try
        End If

        ' Each named string group is read separately; if any read throws, the tick ends here,
        ' before any flight state is changed.
        Try
            FSUIPC.FSUIPCConnection.Process("AircraftTitle")
        Catch ex As Exception
            log("FSUIPC AircraftTitle (null)", False)
            Exit Sub
        End Try
        Try
            FSUIPC.FSUIPCConnection.Process("atcIdentifier")
        Catch ex As Exception
            log("FSUIPC atcIdentifier (null)", False)
            Exit Sub
        End Try
        Try
            FSUIPC.FSUIPCConnection.Process("atcAirline")
        Catch ex As Exception
            log("FSUIPC atcAirline (null)", False)
            Exit Sub
        End Try
        Try
            FSUIPC.FSUIPCConnection.Process("atcFlightNumber")
        Catch ex As Exception
            log("FSUIPC atcFlightNumber (null)", False)
            Exit Sub
        End Try
        Try
            FSUIPC.FSUIPCConnection.Process("atcType")
        Catch ex As Exception
            log("FSUIPC atcType (null)", False)
            Exit Sub
        End Try
        Try
            FSUIPC.FSUIPCConnection.Process("atcModel")
        Catch ex As Exception
            log("FSUIPC atcModel (null)", False)
            Exit Sub
        End Try

        Try
            ps = FSUIPC.FSUIPCConnection.PayloadServices 'don't call this in a subroutine, need to do it every timer tick
        Catch ex As Exception
            log("FSUIPC PayloadServices (null)", False)
            Exit Sub
        End Try

        PlanePayload = ps.PayloadWeightLbs

        ' The raw OEW is divided by 256; a result of 0 sends the start check and the report down
        ' the derived-weight path that uses XP_OEW and XP_ZFW.
        PlaneOEW = playerOEWeight.Value / 256
        ' Scales the raw 64-bit value to decimal degrees: a raw value equal to 10001750 × 65536 ×
        ' 65536 gives exactly 90, and negative raw values give southern latitudes.
        PlaneLat = playerLatitude.Value * 90.0 / (10001750.0 * 65536.0 * 65536.0)
        ' Divides by 65536 four times, so the full 2^64 range maps to 360 degrees; a raw value of
        ' 2^62 gives 90, and negative raw values give western longitudes.
        PlaneLon = playerLongitude.Value * 360.0 / (65536.0 * 65536.0 * 65536.0 * 65536.0)
        ' Dividing with / gives a Double, and assigning it to Integer rounds to the nearest whole
        ' number with halves going to even: a raw 3371200 gives 100 kt, and 1702456 (50.5) gives
        ' 50.
        Dim playerGS_KTS As Integer = groundSpeed.Value / 33712 ' knots
        Dim playerAltitudeMSL As Long = playerAltitude.Value / 1309102661 'feet
        ' A raw value of 256 is a rate of 1 and 512 a rate of 2; the shared checks below count
        ' every tick where the rate is above 1.
        Dim simRateNow As Integer = simRate.Value / 256
        Dim playerASI As Integer = indicatedAirSpeed.Value / 128 'knots
        ' A raw value of 6553600 gives 100 × 3.28 = 328 ft; the result is rounded into a Long.
        Dim playerAltitudeAGL As Long = playerRA.Value / 65536 * 3.28 'feet
        ' Scales the raw vertical rate to feet per minute: a raw 256 gives 60 × 3.28 = 196.8,
        ' stored as 197. Phase 3 compares its absolute value with 100, and phase 5 keeps its
        ' absolute value as the landing rate.
        Dim playerVerticalSpeed As Long = 60 * 3.28 * playerVSI.Value / 256 'feet per minute

        ' The result is compared with 1, 3 and 5 in the flight rule tests and logged with an SM
        ' suffix.
        Dim wxvis As Double = wxVisibility.Value / 100

        ' Coverage raw values run up to 65535, so these become fractions from 0 to 1; 0.75 or more
        ' counts as a ceiling below.
        Dim upperCoverage As Double = wxUpperCoverage.Value / 65535
        Dim lowerCoverage As Double = wxLowerCoverage.Value / 65535
        ' Multiplying by 3.28084 and then subtracting MSL minus AGL, which is the ground elevation
        ' under the aircraft, turns the layer base into height above ground: a raw base of 1000
        ' over ground at 500 ft gives 3280.84 - 500 = 2780.84 ft.
        Dim upperBase As Double = wxUpperBase.Value * 3.28084 - (playerAltitudeMSL - playerAltitudeAGL)
        Dim lowerBase As Double = wxLowerBase.Value * 3.28084 - (playerAltitudeMSL - playerAltitudeAGL)

        Dim wxWindspd1 As Long = wxWindSpeed1.Value
        ' The raw direction is divided by 182 and rounded into a Long; negative results are
        ' wrapped, so a raw -16380 gives -90 and then 270.
        Dim wxWindDR1 As Long = wxWindDir1.Value / 182
        If wxWindDR1 < 0 Then wxWindDR1 = wxWindDR1 + 360

        ' Calculate cloud base for VFR/IFR 

        Dim cloudbase As Double = 50000.0

        ' cloudbase starts at 50000 to mean no ceiling. The lower layer is tested after the upper
        ' one, so when both reach 0.75 the lower base wins.
        If upperCoverage >= 0.75 Then cloudbase = upperBase
        If lowerCoverage >= 0.75 Then cloudbase = lowerBase

        ' The tests run from least to most restrictive and each can overwrite the last, so the
        ' worst category met by either ceiling or visibility wins: a cloudbase of 800 ft with
        ' visibility 4 first gives MVFR from visibility, then IFR from the ceiling.
        Dim FlightRule As String = "VFR"

        If (cloudbase >= 1000 And cloudbase < 3000) Or (wxvis >= 3 And wxvis < 5) Then FlightRule = "MVFR"
        If (cloudbase >= 500 And cloudbase < 1000) Or (wxvis >= 1 And wxvis < 3) Then FlightRule = "IFR"
        If cloudbase < 500 Or wxvis < 1 Then FlightRule = "LIFR"

        tssETime.ForeColor = Color.White
        If FlightRule = "VFR" Then tssETime.BackColor = Color.Green
        If FlightRule = "MVFR" Then tssETime.BackColor = Color.Blue
        If FlightRule = "IFR" Then tssETime.BackColor = Color.Red
        If FlightRule = "LIFR" Then tssETime.BackColor = Color.Violet

        ' getFuel refreshes Payload Services, sums the tanks and shifts the per-tank text used for
        ' fuel-jump logging, so it must run once per tick before the fuel checks below.
        FuelNow = getFuel() ' Object for tanks

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Check G-force in all phases
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim g As Double = playerG.Value / 624
        ' The raw G value is divided by 624, so 624 reads as 1.0 G; the session extremes are kept
        ' in every phase, including preflight.
        If g > gmax Then gmax = g
        If g < gmin Then gmin = g

        ' Phase 0 occurs only on the first tick of a session, because the start check below either
        ' moves to phase 1 or stops the timer. Above 35 kt this sets the warning text together
        ' with 20; otherwise it clears the text together with 1. The next default-group Process
        ' call writes both.
        If Phase = 0 Then       ' Preflight

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check for speeding and simcrashed in MSFS
            ' These conditions can cause the program to crash
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            playerGS_KTS = groundSpeed.Value / 33712
            If playerGS_KTS > 35 Then
                statusmesg.Value = "#####>>>  CHECK ACARS   <<<#####"
                statuscomd.Value = 20
            Else
                statusmesg.Value = ""
                statuscomd.Value = 1
            End If

        End If


        ' Starting needs the aircraft on the ground and below 50 kt; otherwise the session stops
        ' here and the button returns to START.
        If Phase = 0 Then       ' Preflight

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check for start conditions
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If (onGround.Value = 1) And (groundSpeed.Value / 33712 < 50) Then
                log(":" + aircraftTitle.Value, True)
                log(":" + atcModel.Value + ":" + atcIdentifier.Value + ":" + atcFlightNumber.Value + ":" + atcAirline.Value + ":", True) ' Model/Type

                log("Lat " + PlaneLat.ToString("f3") + ", Lon " + PlaneLon.ToString("f3"), True) ' LOCATION
                PlanePayload = ps.PayloadWeightLbs

                PlaneOEW = playerOEWeight.Value / 256
                ' With no OEW from the simulator, OEW is derived: a total weight of 10000 lb with
                ' 2000 lb of fuel and 1500 lb of payload gives XP_OEW 6500 and XP_ZFW 8000. Both
                ' are Integers, so the results are rounded.
                If PlaneOEW = 0 Then
                    XP_OEW = playerWeight.Value - FuelNow - PlanePayload
                    XP_ZFW = XP_OEW + PlanePayload
                    log("XP Weights (LBS)", True)
                    log("OEW: " & XP_OEW, True)
                    log("TTL: " + PlanePayload.ToString("f0"), True)
                    log("ZFW: " & XP_ZFW, True)
                    log("FOB: " + FuelNow.ToString("f0"), True)
                    log("TOW: " + playerWeight.Value.ToString("f0") + " RAMP", True)
                Else
                    ' Int truncates toward negative infinity, so 6500.7 + 1500 gives 8000.
                    PlaneZFW = Int(PlaneOEW + PlanePayload)
                    log("FS Weights (LBS)", True)
                    log("OEW: " + PlaneOEW.ToString("f0"), True)
                    log("TTL: " & PlanePayload, True)
                    log("ZFW: " & PlaneZFW, True)
                    log("FOB: " + FuelNow.ToString("f0"), True)
                    log("TOW: " + playerWeight.Value.ToString("f0") + " RAMP", True)
                End If

                log("========================================", True)

                bonvoyage()

                log("========================================", True)

                ' The start snapshot. Aircraft is compared with the title on every later tick,
                ' FuelStart feeds the fuel-used figures, and prevLat/prevLon make the first
                ' distance step start from the start position.
                logCount = 0
                Aircraft = aircraftTitle.Value
                FuelStart = FuelNow
                prevFuel = FuelNow
                log("CURR FUEL: " + currfuelStr, False)
                LatStart = PlaneLat  ' Record coordinates at start
                LonStart = PlaneLon
                prevLat = PlaneLat
                prevLon = PlaneLon
                TimeOut = Now
                ' Formatting with "00" pads each part, so 7 and 5 give "0705".
                fsTimeOut = Format(fsHourNow.Value, "00") + Format(fsMinuteNow.Value, "00")
                Phase = 1

            Else
                log("Unable to start: too high or fast", True)

                Timer1.Enabled = False
                butStart.Text = "S T A R T"
                butStart.BackColor = Color.Green
                Exit Sub
            End If

            pxsum = 0
            pxn = 0

        ElseIf Phase = 1 Then ' Taxi Out

            ' Tracks the peak of each rising run of taxi speed. taxi2 follows the speed while it
            ' holds or climbs, and when the speed drops, that last peak is compared with omaxtaxi.
            ' Speeds of 10, 18 and 15 record 18 on the third tick.
            If playerGS_KTS >= taxi1 Then
                taxi2 = playerGS_KTS
            Else
                If taxi2 > omaxtaxi Then omaxtaxi = taxi2
            End If
            taxi1 = playerGS_KTS

            ' The first tick off the ground counts as the takeoff, so speed, flaps, time, weight
            ' and wind are all captured on that tick.
            If onGround.Value = 0 Then   ' takeoff
                taxi1 = CInt(taxi2 = -1)
                log("Max taxi speed: " + omaxtaxi.ToString("f1"), True)

                TakeoffKTS = playerGS_KTS
                ' The flap position divided by the detent value, rounded to an Integer, gives the
                ' flap setting sent as takeoffflaps.
                TakeoffFlaps = playerFlaps.Value / playerFlapsDetent.Value
                log("Takeoff speed : " & TakeoffKTS & " KTS" + " / " + "Flap" + TakeoffFlaps.ToString, True)
                TimeOff = Now
                fsTimeOff = Format(fsHourNow.Value, "00") + Format(fsMinuteNow.Value, "00")
                WeightTakeoff = playerWeight.Value
                ' tenMinTally restarts at takeoff for the airborne check further down.
                tenMinTally = Now ' Reset "every 10 mins" timer for positionreport
                log("Takeoff Weight " + WeightTakeoff.ToString("f0") + " LBS", True)

                windDirStart = wxWindDR1
                windSpeedStart = wxWindspd1
                TakeoffFR = FlightRule
                ' The raw 32-bit heading is scaled by 360 / 2^32 to degrees true, then wrapped
                ' into 0 to 360.
                Dim TC As Double = playerHeading.Value * (360 / 4294967296.0)
                If TC > 360 Then TC = TC - 360
                If TC < 0 Then TC = TC + 360
                ' Subtracting the raw magnetic variation scaled by 360 / 65536 gives the magnetic
                ' course; a raw 1820 removes about 10 degrees.
                Dim MC As Double = TC - (magvarR.Value * 360) / 65536.0

                log("WDIR " & windDirStart & "  WSPD " & windSpeedStart, True)
                log("TC: " + TC.ToString("f0") + "  MC: " + MC.ToString("f0"), True)

                ' Takeoff head and crosswind come from the absolute angle between wind direction
                ' and magnetic course. Wind from 270 at 10 kt on a course of 240 gives a 30 degree
                ' difference, a headwind of 8.66 and a crosswind of 5.00. A negative Hspd means a
                ' tailwind.
                Dim dirdiff As Double = Math.Abs(windDirStart - MC)
                Dim dirdiffrad As Double = dirdiff * Math.PI / 180
                Dim Xspd As Double = Math.Abs(windSpeedStart * Math.Sin(dirdiffrad))
                Dim Hspd As Double = windSpeedStart * Math.Cos(dirdiffrad)
                Dim Cosx As Double = Math.Cos(dirdiffrad)

                log("dirdiff: " & dirdiff, False)
                log("dirdiffrad: " & dirdiffrad, False)
                log("Cos (dirdiffrad): " & Cosx, False)

                log("Takeoff Weather: (" + TakeoffFR + ") WIND " + Format(windDirStart, "000") + Format(windSpeedStart, "00"), True)
                log("Wind Components: H" + Hspd.ToString("f2") + " X" + Xspd.ToString("f2"), True)
                TakeoffHWC = Hspd
                TakeoffXWC = Xspd
                Phase = 2
            End If

        ElseIf Phase = 2 Then   ' After takeoff
            ' Climbing past 500 ft above ground moves on to waiting for level flight.
            If playerAltitudeAGL > 500 Then
                log("Airborne", True)
                Phase = 3
            End If

        ElseIf Phase = 3 Then   ' Waiting for level flight
            ' A vertical rate under 100 fpm either way counts as level and moves the flight into
            ' the en-route phase.
            If Math.Abs(playerVerticalSpeed) < 100 Then
                log("ENROUTE PHASE / LEVEL FLIGHT", True)
                Phase = 4
            End If

        ElseIf Phase = 4 Then   ' Enroute
            pxsum = 0
            pxn = 0

            ' Dropping below 500 ft AGL starts the approach. Day or night, the flight rule and the
            ' starting radio height are recorded for the landing report and lsoReport. The tick
            ' also shortens to 200 ms so touchdown values are sampled five times a second.
            If playerAltitudeAGL < 500 Then

                ' sunalt combines the current UTC date with the simulator's hour and minute; a
                ' negative elevation is reported as Night.
                Dim solarheight As Double = sunalt(PlaneLat, PlaneLon, fsHourNow.Value, fsMinuteNow.Value)

                DayNight = "Day"
                If solarheight < 0 Then DayNight = "Night"

                log(DayNight + "(" + solarheight.ToString("f1") + ") " + FlightRule + " " & playerASI & " kts, " & playerAltitudeMSL & " msl ", True)
                LandingFR = FlightRule
                lso_count = 0
                lsoRAStart = playerAltitudeAGL
                Phase = 5
                ' Set timer1 to faster rate
                LandingFPS = 0
                Timer1.Interval = 200

            Else

                ' Periodic chart log

                Dim HDG1 = playerHeading.Value * (360 / 4294967296.0)
                If HDG1 > 360 Then HDG1 = HDG1 - 360
                If HDG1 < 0 Then HDG1 = HDG1 + 360

                ' Writes a chart line to the visible log whenever logCount is a multiple of 101,
                ' including 0; logCount only advances in the track sampler below, so the same
                ' count can match on several ticks in a row.
                If (logCount Mod 101) = 0 Then
                    log("msl:" & playerAltitudeMSL & " gs:" & playerGS_KTS & " tc:" + Int(HDG1).ToString() + " w:" + wxWindDR1.ToString("000") + wxWindspd1.ToString("00"), True)
                End If

                ' Splits the wind into vector parts with a sign flip so the report can average
                ' direction. Wind from 90 at 10 kt gives u = -10 and v = 0; later, atan2(-10, 0) =
                ' -90 degrees, and adding 180 returns 90.
                Dim wxcompX As Double = -wxWindspd1 * Math.Sin((2 * Math.PI * wxWindDR1) / 360)
                Dim wxcompY As Double = -wxWindspd1 * Math.Cos((2 * Math.PI * wxWindDR1) / 360)

                wind_spd_sum += wxWindspd1
                wind_u_sum += wxcompX
                wind_v_sum += wxcompY
                wind_n += 1

                ' Element 1 of windCompx is the signed headwind part against the true heading; its
                ' sum becomes the average headwind in the report.
                Dim h_x_comp As Array = windCompx(HDG1, wxWindDR1, wxWindspd1)
                wind_htx_sum += h_x_comp(1)

            End If

        ElseIf Phase = 5 Then ' Pattern

            ' Climbing back above 500 ft AGL counts as a go-around: the flight returns to en route
            ' at one-second ticks, and the next descent below 500 ft restarts the approach
            ' samples.
            If playerAltitudeAGL > 500 Then   ' or use vertical speed
                log("Going around", True)
                Phase = 4
                Timer1.Interval = 1000
            ElseIf onGround.Value = 1 Then
                log("Landing: " & LandingFPS & " fpm, " & LandingKTS & " kts", True)
                LatLand = PlaneLat
                LonLand = PlaneLon
                TimeOn = Now
                fsTimeOn = Format(fsHourNow.Value, "00") + Format(fsMinuteNow.Value, "00")
                WeightLanding = playerWeight.Value
                lsoRAStop = playerAltitudeAGL

                If LandingFPS > 1000 Then
                    lsoReport()
                Else
                    log("LSO inhibit", False)
                End If

                windDirStop = wxWindDR1
                windSpeedStop = wxWindspd1


                ' hdg stuff

                Dim TC As Double = playerHeading.Value * (360 / 4294967296.0)
                If TC > 360 Then TC = TC - 360
                If TC < 0 Then TC = TC + 360
                Dim MC As Double = TC - (magvarR.Value * 360) / 65536.0

                log("TC: " + TC.ToString("f1") + "  MC: " + MC.ToString("f1"), True)
                log("WDIR " & windDirStop & "  WSPD " & windSpeedStop, True)

                Dim Wind1 As Array = windCompx(TC, wxWindDR1, wxWindspd1)

                Dim Hspd1 As Double = Wind1(1)
                Dim Xspd1 As Double = Wind1(2)

                log("ON WT " + WeightLanding.ToString("f0") + " LBS", True)
                log(FlightRule + ", WIND " + Format(windDirStop, "000") + Format(windSpeedStop, "00"), True)
                log("HWC" + Hspd1.ToString("f1") + " XWC" + Xspd1.ToString("f1"), True)

                log("......", True)
                log("Flight Rule Audit: " + FlightRule, True)
                log("vis " + wxvis.ToString("f1") + " SM", True)
                log("hi cvg " + upperCoverage.ToString("f3") + ", base " + upperBase.ToString("f1") + " FT", True)
                log("lo cvg " + lowerCoverage.ToString("f3") + ", base " + lowerBase.ToString("f1") + " FT", True)
                ' A cloudbase still at its starting 50000 means neither layer reached 0.75
                ' coverage.
                If cloudbase >= 50000 Then
                    log("cvg != bkn || ovc", True)
                Else
                    log("bkn || ovc == " + cloudbase.ToString("f1") + " FT", True)
                End If

                LandingHWC = Hspd1
                LandingXWC = Xspd1

                Phase = 6

            Else
                ' At or below 30 ft AGL the rate and speed are overwritten on every tick, so the
                ' last tick before touchdown supplies the landing figures. After any touch-and-go,
                ' the figures from the first landing are kept.
                If playerAltitudeAGL <= 30 Then
                    If tag_flag = 0 Then
                        LandingFPS = Math.Abs(playerVerticalSpeed)
                        LandingKTS = playerGS_KTS
                    End If
                    log("kts,fpm:" & playerGS_KTS & "," & playerVerticalSpeed, False)
                End If

                ' Samples start at index 1. When the count passes the upper bound, the three
                ' arrays double with ReDim Preserve: a count of 5001 grows them to 10002.
                lso_count += 1
                If lso_count > UBound(lso_lat) Then
                    ReDim Preserve lso_lat(2 * lso_count)
                    ReDim Preserve lso_lon(2 * lso_count)
                    ReDim Preserve lso_radalt(2 * lso_count)
                End If
                lso_lat(lso_count) = PlaneLat
                lso_lon(lso_count) = PlaneLon
                lso_radalt(lso_count) = playerAltitudeAGL
            End If

        ElseIf Phase = 6 Then           ' Decelerate
            ' On the ground the roll ends at 80 kt or below; a lift-off instead sends the flight
            ' back to the approach as a touch-and-go.
            If onGround.Value = 1 Then
                If playerGS_KTS <= 80 Then
                    LatStop = PlaneLat
                    LonStop = PlaneLon

                    LandingFlaps = playerFlaps.Value / playerFlapsDetent.Value


                    ' CalcDist returns nautical miles, and 6076 converts them to feet: a roll of
                    ' 0.5 NM becomes 3038 ft.
                    Rollout = CalcDist(LatLand, LonLand, LatStop, LonStop) * 6076
                    log("Rollout to 80kts: " + Rollout.ToString("f0") + "ft", True)
                    log("Landing flaps " + LandingFlaps.ToString, True)
                    log("To end flight, press [STOP]", True)

                    ' Great-circle distance from the start position to where the roll ended, sent
                    ' as directNM.
                    DirectNM = CalcDist(PlaneLat, PlaneLon, LatStart, LonStart)

                    ' Returns to one-second ticks after the faster approach rate.
                    Timer1.Interval = 1000

                    Phase = 7
                End If
            Else
                Phase = 5
                tag_flag += 1
                log("touch and go " & tag_flag, True)
            End If

        ElseIf Phase = 7 Then       ' Rollout complete - end flight

            ' Destination taxi tracking arms once speed falls to 5 kt or more than 60 seconds pass
            ' after touchdown; the armed value of 1 then acts as the floor for the highest speed
            ' kept.
            If dmaxtaxi = 0 Then
                If playerGS_KTS <= 5 Or DateDiff(DateInterval.Second, TimeOn, Now) > 60 Then
                    dmaxtaxi = 1
                    log("dest taxi trigger: gskts=" & playerGS_KTS & ", elapsed=" & DateDiff(DateInterval.Second, TimeOn, Now), False)
                End If
            Else
                If playerGS_KTS > dmaxtaxi Then
                    dmaxtaxi = playerGS_KTS
                End If
            End If

            ' Leaving the ground after rollout without a crash counts as a stop-and-go and returns
            ' to the approach at the fast tick rate.
            If onGround.Value = 0 And CrashFlag = 0 Then
                log("stop-and-go? ", True)
                tag_flag += 1
                Timer1.Interval = 200

                Phase = 5
            End If

        ElseIf Phase = 8 Then
            ' Stopping the timer here still lets the rest of this tick run.
            Timer1.Enabled = False
        End If      ' Python does it thisaway


        ' These shared checks run on every tick that reaches them, whatever the phase; each logs
        ' only its first occurrence and counts ticks after that.
        If stalled.Value = 1 Then
            If StallCount = 0 Then log("Aircraft stall", True)
            StallCount += 1
        End If

        If overspeed.Value = 1 Then
            If OverspeedCount = 0 Then log("Aircraft overspeed", True)
            OverspeedCount += 1
        End If

        If pause.Value = 1 Then
            If PauseCount = 0 Then log("Paused flight", True)
            PauseCount += 1
        End If

        If slew.Value = 1 Then
            If SlewCount = 0 Then log("Slewed flight", True)
            SlewCount += 1
        End If

        If simRateNow > 1 Then
            If SimCount = 0 Then log("Unusual sim rate " & simRateNow, True)
            SimCount += 1
        End If

        If playerAltitudeMSL < 10000 And playerASI > 260 Then
            If SpeedCount = 0 Then log(playerASI.ToString("f0") + " kts below 10000 feet", True)
            SpeedCount += 1
        End If

        ' Aircraft was set at the preflight start, so a different title later ends the session and
        ' needs a fresh START.
        If aircraftTitle.Value <> Aircraft Then
            log("Aircraft Difference (!) Requires Restart", True)
            Phase = 0
            Timer1.Enabled = False
            butStart.Text = "S T A R T"
            butStart.BackColor = Color.Green
            Exit Sub
        End If


        ' A rise of more than 1% of the current fuel between two ticks counts as refuelling: 1000
        ' lb rising to 1100 lb gives 100 / 1100 = 0.09. Before phase 2 this is accepted and
        ' becomes the new FuelStart; from phase 2 on it sets RefuelFlag.
        FuelDiff = FuelNow - prevFuel


        If FuelDiff / FuelNow > 0.01 Then
            If Phase < 2 Then
                FuelStart = FuelNow
                log("Refuel (OK): +" + FuelDiff.ToString("f0") + " LBS" & pause.Value, True)
                ZeroFuel = 0
            Else
                log("PREV FUEL: " + prevfuelStr, False)
                log("CURR FUEL: " + currfuelStr, False)
                log("FUEL DIFF: " + FuelDiff.ToString("f0") + "LBS", True)
                RefuelFlag = 1
            End If
        End If

        ' ZeroFuel stays 1 for the rest of the session once the tanks read empty.
        If FuelNow = 0 Then
            If ZeroFuel = 0 Then log("ZERO FUEL", True)
            ZeroFuel = 1
        End If

        ' The distance moved since the last tick is added to ActualNM. A step above 0.5 NM is
        ' logged and kept in warpNM; that is 1800 kt at one tick per second and 9000 kt at 200 ms.
        ' No step is measured while the previous position is exactly 0,0.
        Dim dst As Double = 0.0
        If prevLat <> 0 Or prevLon <> 0 Then
            dst = CalcDist(PlaneLat, PlaneLon, prevLat, prevLon) ' nautical miles
        Else
            log("prevlatlon filter ok", False)
        End If
        ActualNM += dst
        If (dst > 0.5) Then
            log("non-normal movement: " + dst.ToString("f1") + " NM", True)
            If dst > warpNM Then warpNM = dst
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Detect crashes
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If crashed.Value = 1 And CrashFlag = 0 Then

            ' A simulator crash sets phase 8, which stops Timer1 on the next tick and makes STOP
            ' offer to report the flight.
            CrashFlag = 1
            Phase = 8
            log("Crash: " + PlaneLat.ToString("f4") + ", " + PlaneLon.ToString("f4"), True)
        End If
        ' A jump of more than 5 NM after an in-flight refuel also counts as a crash, but this path
        ' only sets CrashFlag and leaves Phase unchanged.
        If (CrashFlag = 0 And dst > 5 And RefuelFlag > 0) Then   ' Catch slew
            CrashFlag = 1
            log("Crash:: " + PlaneLat.ToString("f4") + ", " + PlaneLon.ToString("f4"), True)
        End If

        ' Called on every tick that gets this far; PositionReport itself sends at most once every
        ' 30 seconds.
        PositionReport()  ' track flight

        If (Phase >= 2) And (Phase <= 6) Then   ' Airmiles
            If DateDiff(DateInterval.Minute, tenMinTally, Now) > 15 Then
                If ActualNM.ToString("f0") = "NaN" Then log("debug: ActualNM.ToString() = NaN (!) " + ActualNM.ToString, True)
            End If
            tenMinTally = Now
        End If

        ' A track sample is stored each time latitude crosses a 0.001 degree step, so north-south
        ' legs get denser points than east-west ones; for example, 51.4999 to 51.5001 changes Int
        ' from 51499 to 51500.
        If (Phase > 0) And (Phase <= 7) Then    ' Airborne
            If Int(PlaneLat * 1000) <> Int(prevLat * 1000) Then
                If logCount < 37000 Then
                    loglat(logCount) = PlaneLat
                    loglon(logCount) = PlaneLon
                    logmsl(logCount) = playerAltitudeMSL
                    logkts(logCount) = playerGS_KTS
                    logCount += 1
                End If
            End If

            ' build elapsed time string 
            Dim elapsed As Double = 0.0
            ' Elapsed seconds since the START snapshot are shown in three forms: 3725 s as "1h
            ' 2m", 125 s as "02:05" and 42 s as "42".
            elapsed = DateDiff(DateInterval.Second, TimeOut, Now)

            If elapsed >= 3600 Then

                Dim elapsed_hrs As Long = Int(elapsed / 3600)
                Dim elapsed_min As Long = Int((elapsed - (3600 * elapsed_hrs)) / 60)

                tssETime.Text = elapsed_hrs.ToString + "h " + elapsed_min.ToString + "m"

            ElseIf elapsed >= 60 Then

                Dim elapsed_min As Long = Int(elapsed / 60)
                Dim elapsed_sec As Long = Int(elapsed - (60 * elapsed_min))

                tssETime.Text = elapsed_min.ToString("00") + ":" + elapsed_sec.ToString("00")

            Else

                Dim elapsed_sec As Long = Int(elapsed)

                tssETime.Text = elapsed_sec.ToString("00")

            End If

        End If
        ' Saved last, so the fuel, distance and track comparisons on the next tick work against
        ' this tick's values.
        prevLat = PlaneLat
        prevLon = PlaneLon
        prevFuel = FuelNow
        prevMSL = playerAltitudeMSL
        prevWeight = playerWeight.Value

    End Sub

    ''' <summary>
    ''' Closes the flight at STOP. It records in-block time and fuel, and logs the out/off/on/in
    ''' times in simulator and UTC form, the fuel figures, the block time and the event counters. It
    ''' then appends one line to the pilot logbook that showPilotSummary reads at startup.
    ''' </summary>
    Private Sub FlightReporter()

        TimeIn = Now
        fsTimeIn = Format(fsHourNow.Value, "00") + Format(fsMinuteNow.Value, "00")
        FuelStop = FuelNow

        log(" ", True)
        log("FS   OUT: OFF:  ON:  IN", True)
        log("FS " + " " + fsTimeOut + ":" + fsTimeOff + ":" + fsTimeOn + ":" + fsTimeIn, True)
        log("........................", True)
        log("UTC  OUT: OFF:  ON:  IN", True)
        log("UTC " + TimeOut.ToUniversalTime.ToString("HHmm") + ":" + TimeOff.ToUniversalTime.ToString("HHmm") + ":" + TimeOn.ToUniversalTime.ToString("HHmm") + ":" + TimeIn.ToUniversalTime.ToString("HHmm") + " Z", True)
        log("IN WT " + playerWeight.Value.ToString("f0") + " LBS", True)
        log("Fuel orig: " + FuelStart.ToString("f1"), True)
        log("Fuel dest: " + FuelStop.ToString("f1"), True)
        Dim FuelUsed = FuelStart - FuelStop
        log("Fuel used: " + FuelUsed.ToString("f0") + " lbs", True)
        Dim BlockTime = DateDiff(DateInterval.Minute, TimeOut, TimeIn) / 60
        log("Time enroute: " + BlockTime.ToString("f2") + " hrs", True)
        ' PauseCount is treated as seconds here: 1200 paused ticks subtract 1200 / 3600 = 0.33 h.
        ' The correction applies only when the count exceeds 900.
        If PauseCount > 900 Then
            BlockTime = BlockTime - PauseCount / 3600
            log("Time enroute (corrected): " + BlockTime.ToString("f2") + " hrs", True)
        End If
        log("Max taxi speed: " + dmaxtaxi.ToString("f1"), True)
        log("Landing flaps :  " & LandingFlaps, True)
        If PauseCount > 0 Then log("Pause: " & PauseCount, True)
        If StallCount > 0 Then log("Stalled : " & StallCount, True)
        If OverspeedCount > 0 Then log("Overspeed: " & OverspeedCount, True)
        If SlewCount > 0 Then log("Slew: " & SlewCount, True)
        If SimCount > 0 Then log("SimX: " & SimCount, True)
        If SpeedCount > 0 Then log("spd10k: " & SpeedCount, True)

        ' Appends date|hours|NM; showPilotSummary splits on "|" and adds a line's totals only when
        ' it has at least three fields.
        Dim writer As New System.IO.StreamWriter("mylogbook.txt", True)
        writer.WriteLine(Now.ToShortDateString & "|" & BlockTime.ToString("f2") & "|" & ActualNM)
        writer.Close()

        log("Ready to send flight report", True)

    End Sub

    ''' <summary>
    ''' RefreshData must run first so the tank weights match this tick; the eleven tank weights are
    ''' summed in pounds.
    ''' </summary>
    Private Function getFuel() As Double
        ps.RefreshData()

        Dim fuel_left_main As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Left_Main).WeightLbs
        Dim fuel_right_main As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Right_Main).WeightLbs
        Dim fuel_center_main As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Centre_Main).WeightLbs
        Dim fuel_center2 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Centre_2).WeightLbs
        Dim fuel_center3 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Centre_3).WeightLbs
        '-------
        Dim fuel_left_aux As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Left_Aux).WeightLbs
        Dim fuel_left_tip As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Left_Tip).WeightLbs
        Dim fuel_right_aux As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Right_Aux).WeightLbs
        Dim fuel_right_tip As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Right_Tip).WeightLbs
        Dim fuel_external_1 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.External_1).WeightLbs
        Dim fuel_external_2 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.External_2).WeightLbs

        Dim fuel_total As Double = fuel_left_main + fuel_right_main + fuel_center_main + fuel_center2 + fuel_center3 + fuel_left_aux + fuel_right_aux + fuel_left_tip + fuel_right_tip + fuel_external_1 + fuel_external_2

        ' The old text moves to prevfuelStr before the new one is built, so after this call the
        ' pair describes the previous and the current tick.
        prevfuelStr = currfuelStr
        '!!!!!!!!!!!!!!!!!!!!!! TANK CHECK !!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
        Me.currfuelStr = "lm=" + fuel_left_main.ToString("f0") + " rm=" + fuel_right_main.ToString("f0") + " cm=" + fuel_center_main.ToString("f0") + " c2=" + fuel_center2.ToString("f0") + " c3=" + fuel_center3.ToString("f0") + " la=" + fuel_left_aux.ToString("f0") + " ra=" + fuel_right_aux.ToString("f0") + " lt=" + fuel_left_tip.ToString("f0") + " rt=" + fuel_right_tip.ToString("f0") + " e1=" + fuel_external_1.ToString("f0") + " e2=" + fuel_external_2.ToString("f0")

        Return fuel_total

    End Function

    ''' <summary>
    ''' Refreshes Payload Services and logs the weight of each of the eleven tanks, showing the
    ''' lines to the user only when show2user is True.
    ''' </summary>
    Private Function logFuel(ByVal show2user As Boolean) As Double
        ps.RefreshData()

        Dim FOB As Double
        Dim fuel_left_main As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Left_Main).WeightLbs
        log("FUEL LEFT MAIN: " + fuel_left_main.ToString("f0"), show2user)
        Dim fuel_right_main As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Right_Main).WeightLbs
        log("FUEL RIGHT MAIN: " + fuel_right_main.ToString("f0"), show2user)
        Dim fuel_center_main As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Centre_Main).WeightLbs
        log("FUEL CENTER MAIN: " + fuel_center_main.ToString("f0"), show2user)
        Dim fuel_center2 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Centre_2).WeightLbs
        log("FUEL CENTER2 MAIN: " + fuel_center2.ToString("f0"), show2user)
        Dim fuel_center3 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Centre_3).WeightLbs
        log("FUEL CENTER3 MAIN: " + fuel_center3.ToString("f0"), show2user)
        '-------
        Dim fuel_left_aux As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Left_Aux).WeightLbs
        log("FUEL LEFT AUX: " + fuel_left_aux.ToString("f0"), show2user)
        Dim fuel_left_tip As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Left_Tip).WeightLbs
        log("FUEL LEFT TIP: " + fuel_left_tip.ToString("f0"), show2user)
        Dim fuel_right_aux As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Right_Aux).WeightLbs
        log("FUEL RIGHT AUX: " + fuel_right_aux.ToString("f0"), show2user)
        Dim fuel_right_tip As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.Right_Tip).WeightLbs
        log("FUEL RIGHT TIP: " + fuel_right_tip.ToString("f0"), show2user)
        Dim fuel_external_1 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.External_1).WeightLbs
        log("FUEL EXTERNAL 1: " + fuel_external_1.ToString("f0"), show2user)
        Dim fuel_external_2 As Double = ps.GetFuelTank(FSUIPC.FSFuelTanks.External_2).WeightLbs
        log("FUEL EXTERNAL 2: " + fuel_external_2.ToString("f0"), show2user)


        Return FOB

    End Function

    Private Sub tsStopFlight_Click(sender As Object, e As EventArgs)

        MsgBox("Stopping flight")

    End Sub

    ''' <summary>
    ''' Every entry is appended to sessionlog.txt with a UTC date and time, and the file is opened
    ''' and closed on each call; showUser also adds the entry to the list with a shorter UTC stamp
    ''' and scrolls the list to the newest line.
    ''' </summary>
    Private Sub log(ByVal arg As String, ByVal showUser As Boolean)


        Dim currentDateTime As Date = Now
        Dim LogTimeStamp As String = currentDateTime.ToUniversalTime.ToString("HHmm:ss.ff")

        If showUser = True Then
            ListBox1.Items.Add(LogTimeStamp + " " + arg)
            ListBox1.SelectedIndex = ListBox1.Items.Count - 1
        End If

        Dim writer As New System.IO.StreamWriter("sessionlog.txt", True)

        writer.WriteLine(currentDateTime.ToUniversalTime.ToString("y-M-dd HH:mm:ss") + " :" + arg)

        writer.Close()

    End Sub

    ''' <summary>
    ''' Clears the placeholder text the first time the box is entered; the send handler replaces the
    ''' same placeholder with "none" if the box was never edited.
    ''' </summary>
    Private Sub txtPirep_GotFocus(sender As Object, e As EventArgs) Handles txtPirep.GotFocus

        If txtPirep.Text = "Comments (optional):" Then
            txtPirep.Text = ""
            txtPirep.ForeColor = Color.Black
            txtPirep.TextAlign = HorizontalAlignment.Left
        End If


    End Sub

    ''' <summary>
    ''' Overwrites the file with the user name and with the password, protected for the current
    ''' Windows user through the data protection API and stored as Base64, so ParseUserFile can
    ''' recover it only under that same user account.
    ''' </summary>
    Private Sub SaveUserConfig(ByVal uname As String, ByVal upass As String)
        ' Save username
        '
        Dim writer As New System.IO.StreamWriter("userconfig.txt", False)
        writer.WriteLine(uname)
        writer.WriteLine(Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(upass), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)))
        writer.Close()

    End Sub

    ''' <summary>
    ''' Reads line one as the user name and line two as the password; a missing file is logged and
    ''' leaves both boxes unchanged.
    ''' </summary>
    Private Sub ParseUserFile()
        ' Retrieve username
        ' First line is username
        ' Second line is password, protected for the current user
        Dim cnt As Short = 0
        Dim reader As System.IO.StreamReader


        Try
            reader = New System.IO.StreamReader("userconfig.txt")
        Catch
            log("File missing: userconfig.txt", True)
            Exit Sub
        End Try

        Dim input As String = reader.ReadLine
        Do Until input Is Nothing
            If cnt = 0 Then txtUsername.Text = input
            If cnt = 1 Then
                Try
                    ' If the line is not valid Base64 or cannot be unprotected for this user, the
                    ' catch puts the line into the box as it stands.
                    txtPassword.Text = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(input), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
                Catch
                    txtPassword.Text = input    ' saved in clear text by an earlier version
                End Try
            End If
            input = reader.ReadLine
            cnt += 1
        Loop

        reader.Close()

    End Sub

    ''' <summary>
    ''' Reads up to five lines in fixed order: login query, position report, flight report, report
    ''' viewer and auth value. Missing lines leave those fields as they were, lines after the fifth
    ''' are ignored, and the auth value is masked in the log.
    ''' </summary>
    Private Sub ParseConfigFile()
        Dim cnt As Short = 0
        Dim reader As System.IO.StreamReader

        Try
            reader = New System.IO.StreamReader("serverconfig.txt")
        Catch
            log("File missing: serverconfig.txt", True)
            Exit Sub

        End Try

        Dim input As String = reader.ReadLine
        Do Until input Is Nothing
            If cnt = 0 Then urlUserQuery = input : log("urlUserQuery: " + input, False)
            If cnt = 1 Then urlPosrep = input : log("urlPosrep: " + input, False)
            If cnt = 2 Then urlPirep = input : log("urlPirep: " + input, False)
            If cnt = 3 Then urlReport = input : log("urlReport: " + input, False)
            If cnt = 4 Then urlAuth = input : log("urlAuth: ****", False)
            input = reader.ReadLine
            cnt += 1
        Loop
        reader.Close()

    End Sub

    ''' <summary>
    ''' Line one of org.cfg is skipped; lines two to five give the name, web address, logo file and
    ''' signature. The branding is applied only when the signature matches, so a changed name or
    ''' logo without a matching signature is rejected.
    ''' </summary>
    Private Sub ParseOrgFile()
        ' Custom branding for an organization
        ' 4 lines / read into 4 global variables
        Dim cnt As Short = 0
        Dim reader As System.IO.StreamReader

        Try
            reader = New System.IO.StreamReader("org.cfg")
        Catch
            log("org.cfg...skipped", False)
            Exit Sub

        End Try

        Dim input As String = reader.ReadLine
        Do Until input Is Nothing
            If cnt = 0 Then log("Parsing org file...", False)
            If cnt = 1 Then OrgName = Trim(input)
            If cnt = 2 Then OrgURL = Trim(input)
            If cnt = 3 Then OrgLogo = Trim(input)
            If cnt = 4 Then OrgPass = Trim(input)

            input = reader.ReadLine
            cnt += 1
        Loop
        reader.Close()

        '''''''''''''''''''''''''''
        ' check validity

        Dim hashSource As String
        ' The signature is the first 12 characters of the Base64 SHA-1 hash of the name, web
        ' address and logo file followed by a fixed suffix; SHA-1 gives 20 bytes, which Base64
        ' turns into 28 characters before trimming.
        hashSource = OrgName + OrgURL + OrgLogo + "ORG_SIGNATURE_SALT"
        Dim hash As Byte() = System.Text.Encoding.ASCII.GetBytes(hashSource)
        Dim objSHA1 = New System.Security.Cryptography.SHA1CryptoServiceProvider()
        Dim hashBytes As Byte() = objSHA1.ComputeHash(hash)
        Dim testSignature = Convert.ToBase64String(hashBytes).Substring(0, 12)

        If testSignature = OrgPass Then
            log(" ", True)
            log(OrgName, True)
            log(" ", True)
            If (My.Computer.FileSystem.FileExists(OrgLogo)) Then
                Dim MyImage As System.Drawing.Image = System.Drawing.Image.FromFile(OrgLogo)
                PictureBox1.Image = MyImage
            Else
                log("File " + OrgLogo + " not found", True)
            End If

            Me.Text = OrgName + " ACARS"
            tsLabel2.Text = "Version " + appVersion
        Else
            log("Invalid registration authentication", True)
            ' Setting CREATE as the signature line writes the computed signature to the session
            ' log file only, not to the visible list.
            If OrgPass = "CREATE" Then log(testSignature, False)
        End If

    End Sub

    '''''''''''''''''''''''''''''''
    ' Make Position Report
    '''''''''''''''''''''''''''''''
    Private Sub PositionReport()
        ' sent at most every 30 seconds

        Dim PlaneGS As Long

        ' Reads ground speed, altitude and heading straight from the offsets and builds the query
        ' from the start and current positions. It sends the query through WebBrowser2 if a
        ' position URL is set and 30 seconds have passed since the last send; the server's reply
        ' is not read.
        PlaneGS = groundSpeed.Value / 33712 ' knots

        Dim PlaneAltitude As Long
        PlaneAltitude = playerAltitude.Value / 1309102661 'feet

        ' Hours since takeoff counted in whole minutes, so 90 minutes gives 1.5.
        Dim ET = DateDiff(DateInterval.Minute, TimeOff, Now) / 60

        Dim srcs As String

        Dim PlaneTC As Double
        PlaneTC = playerHeading.Value * (360 / 4294967296.0)
        If PlaneTC > 360 Then PlaneTC = PlaneTC - 360
        If PlaneTC < 0 Then PlaneTC = PlaneTC + 360

        ' Make sure there is a Position Report target!
        If urlPosrep <> "" Then
            ' Skip post to server if there PosRep URL is NULL

            srcs = "?user=" + UserName
            srcs = srcs + "&pass=" + UserPass
            srcs = srcs + "&auth=" + urlAuth
            srcs = srcs + "&lat1=" + LatStart.ToString("f4")
            srcs = srcs + "&lon1=" + LonStart.ToString("f4")
            srcs = srcs + "&lat2=" + PlaneLat.ToString("f4")
            srcs = srcs + "&lon2=" + PlaneLon.ToString("f4")
            srcs = srcs + "&msl=" & PlaneAltitude
            srcs = srcs + "&gskts=" & PlaneGS
            srcs = srcs + "&hdgtrue=" + PlaneTC.ToString("f0")
            srcs = srcs + "&etime=" + ET.ToString("f1")
            srcs = srcs + "&titleline=" + aircraftTitle.Value
            srcs = srcs + "&onground=" & onGround.Value

        Else
            Exit Sub
        End If

        Dim SendString As String
        SendString = urlPosrep + srcs

        ' Throttle check; posrepTime is updated only when a send is attempted.
        If DateDiff(DateInterval.Second, posrepTime, Now) < 30 Then

            Exit Sub
        End If

        posrepTime = Now


        If urlPosrep <> "" Then

            ' Uses the same marker technique as login, but on WebBrowser2, separate from the
            ' WebBrowser1 used by login, update and report; the loop only waits for a reply or six
            ' seconds.
            WebBrowser2.Navigate("about:blank")
            WebBrowser2.Document.OpenNew(False)
            WebBrowser2.Document.Write("NULL")
            WebBrowser2.Refresh()
            Application.DoEvents()

            WebBrowser2.Navigate(SendString)

            Dim TestTimer As Date = Now()

            Do While WebBrowser2.DocumentText = "NULL"
                If DateDiff(DateInterval.Second, TestTimer, Now) > 6 Then
                    Exit Sub
                End If
                Application.DoEvents()
            Loop


        End If

    End Sub ' PositionReport()

    ''' <summary>
    ''' While the connection is down, each tick closes and reopens it. Yellow marks a connection
    ''' recovered by this timer; Timer1_Tick, while running, turns the panel green again on its next
    ''' good read.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick

        ''''''''''''''''''''''''''''''''''''''''''''
        ' FSUIPC connection
        ''''''''''''''''''''''''''''''''''''''''''''
        If Not FSUIPCisOK Then
            Try
                FSUIPC.FSUIPCConnection.Close()
                FSUIPC.FSUIPCConnection.Open()
                FSUIPC.FSUIPCConnection.Process()
                fsuipcStatus.BackColor = Color.Yellow
                FSUIPCisOK = True
                log("t3 not FSUIPCOK Try", True)

            Catch ex As Exception
                fsuipcStatus.BackColor = Color.Red
                FSUIPCisOK = False
                log("t3 not FSUIPCOK ex", True)
                Exit Sub
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Opens the organisation's web address from org.cfg, or the default update page when none is
    ''' set.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

        If OrgURL = "" Then
            Process.Start("http://flightlog.example/check4update.php?version=" + appVersion)
        Else
            Process.Start(OrgURL)
        End If


    End Sub

    ''' <summary>
    ''' Totals the logbook. Each line counts as one flight, but hours and distance come only from
    ''' lines with at least three fields. Val reads leading digits with "." as the decimal
    ''' separator, so "1.25" adds 1.25 hours. A missing logbook skips the summary entirely.
    ''' </summary>
    Private Sub showPilotSummary()
        ' Read summary stats from log book for Logged in User
        '    previous flight date
        '    total flights logged
        '    total logged hours for this pilot
        'Set up read stream
        Dim sreader As System.IO.StreamReader
        Dim prevFlightDate As String = "", ln As String, cellsrc() As String
        Dim totalbh_i As Double
        Dim totalnm_i As Double
        Dim legs As Long

        totalbh_i = 0.0
        totalnm_i = 0.0
        legs = 0

        Try
            sreader = New System.IO.StreamReader("mylogbook.txt")
        Catch
            Exit Sub
        End Try

        ln = sreader.ReadLine

        Do Until ln Is Nothing
            cellsrc = ln.Split("|"c)

            If cellsrc.Length > 2 Then
                prevFlightDate = cellsrc(0)
                totalbh_i += Val(cellsrc(1))
                totalnm_i += Val(cellsrc(2))
            End If

            legs += 1

            ln = sreader.ReadLine
        Loop

        sreader.Close()

        log("Previous flight: " + prevFlightDate, True)
        log(legs & " flights, " + totalbh_i.ToString("f0") + " hours, " + totalnm_i.ToString("f0") + " NM", True)

    End Sub

    Private Sub CheckForSoftwareUpdate()

        log("version check...", True)
        updater()

    End Sub

    ''' <summary>
    ''' Writes the sampled track as a KML line string into the kml folder, with a file name taken
    ''' from the UTC time, and works out the altitude range flown away from both airports.
    ''' </summary>
    Sub XMLFlightTrack()

        Dim startFile As String
        Dim endFile As String
        Dim varfile As String
        Dim startdist As Double
        Dim stopdist As Double

        ' Configure output stream

        If My.Computer.FileSystem.DirectoryExists("kml") = False Then
            My.Computer.FileSystem.CreateDirectory("kml")
        End If

        Dim writer As New System.IO.StreamWriter("kml/fsacars_" + Format(DateTime.UtcNow, "yyyyMMdd_HHmm") + "Z.kml", False)

        startFile = "<?xml version='1.0' encoding='UTF-8'?>" + vbCrLf
        startFile = startFile + "<kml xmlns='http://earth.google.com/kml/2.1'>" + vbCrLf
        startFile = startFile + "<Document>" + vbCrLf
        startFile = startFile + "  <name>fsACARS Flight</name>" + vbCrLf
        startFile = startFile + "  <open>1</open>" + vbCrLf
        startFile = startFile + "  <Placemark>" + vbCrLf
        startFile = startFile + "    <name>My Flight</name>" + vbCrLf
        startFile = startFile + "    <LineString>" + vbCrLf
        startFile = startFile + "      <coordinates>"

        endFile = "     </coordinates>" + vbCrLf
        endFile = endFile + "    </LineString>" + vbCrLf
        endFile = endFile + "  </Placemark>" + vbCrLf
        endFile = endFile + "</Document>" + vbCrLf
        endFile = endFile + "</kml>"

        writer.WriteLine(startFile)

        ' The loop runs to logCount inclusive, one past the last sample written this flight; the
        ' longitude test skips any slot holding exactly 0.
        For l = 0 To logCount

            If loglon(l) <> 0 Then

                varfile = loglon(l).ToString("f4") + "," + loglat(l).ToString("f4") + "," & logmsl(l) & "," & logkts(l)
                writer.WriteLine(varfile)

                startdist = CalcDist(loglat(l), loglon(l), LatStart, LonStart)
                stopdist = CalcDist(loglat(l), loglon(l), LatStop, LonStop)

                ' Only points more than 20 NM from both the start and the stop positions count
                ' toward the altitude range, so climb and descent near the airports do not set
                ' minMSL or maxMSL.
                If startdist > 20 And stopdist > 20 Then
                    If logmsl(l) > maxMSL Then maxMSL = logmsl(l)
                    If logmsl(l) < minMSL Then minMSL = logmsl(l)
                End If

            End If

        Next

        writer.WriteLine(endFile)
        writer.Close()

        If logCount > 60 Then log("KML flight log complete " & logCount, True)
        log("AltRange: " + minMSL.ToString("f0") + "-" + maxMSL.ToString("f0") + " MSL", False)

    End Sub

    ''' <summary>
    ''' Great-circle distance in nautical miles by the spherical law of cosines: the central angle
    ''' in radians times 60 × 180 / π gives minutes of arc, one nautical mile each. Two points one
    ''' degree of latitude apart on the same meridian give 60 NM.
    ''' </summary>
    Function CalcDist(ByVal lat_1 As Double, ByVal lon_1 As Double, ByVal lat_2 As Double, ByVal lon_2 As Double) As Double

        Dim dist As Double
        Dim rlat1 As Double
        Dim rlat2 As Double
        Dim rlon1 As Double
        Dim rlon2 As Double
        Dim rtheta As Double

        rlat1 = lat_1 * Math.PI / 180
        rlon1 = lon_1 * Math.PI / 180
        rlat2 = lat_2 * Math.PI / 180
        rlon2 = lon_2 * Math.PI / 180

        rtheta = Math.Sin(rlat1) * Math.Sin(rlat2) + Math.Cos(rlat1) * Math.Cos(rlat2) * Math.Cos(rlon1 - rlon2)
        dist = Math.Acos(rtheta) * (60 * 180 / Math.PI)

        ' For identical points, rounding can push rtheta slightly above 1, making Acos return NaN;
        ' CompareTo treats NaN as equal to NaN, so that case returns 0.
        If dist.CompareTo(Double.NaN) = 0 Then dist = 0

        Return dist

    End Function    ' CalcDist()

    ''' <summary>
    ''' Shows the report panel without changing its Enabled state.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Enable flag for flight report
        panel_SendFlightReport.Left = 12
        panel_SendFlightReport.Top = 12
        panel_SendFlightReport.Visible = True

    End Sub

    ''' <summary>
    ''' Grades the approach from the phase 5 samples. Each sample's glide angle to the touchdown
    ''' point, using radio height above the touchdown height, is compared with a reference that
    ''' depends on distance. Four checkpoints keep the deviation of the last sample still beyond
    ''' 3750, 2250, 1050 and 550 ft. Each checkpoint is scored against 4.12, and the worst sets the
    ''' grade appended to lso_grade and lso_score.
    ''' </summary>
    Private Sub lsoReport()

        Dim gs_disp_ar As Double
        Dim gs_disp_ic As Double
        Dim gs_disp_im As Double
        Dim gs_disp_x As Double
        Dim counter As Long
        Dim glide_slope As Double
        Dim gs_disp As Double

        Dim BASELINEDIST As Double
        Dim BASELINEHEIGHT As Double

        BASELINEDIST = 6076 * CalcDist(LatStart, LonStart, LatLand, LonLand)
        BASELINEHEIGHT = lsoRAStart - lsoRAStop

        ' G-slope calc

        Dim GSLOPE As Double = BASELINEHEIGHT / BASELINEDIST
        glide_slope = Math.Atan(GSLOPE) * (180 / Math.PI)

        For counter = 1 To lso_count
            BASELINEDIST = 6076 * CalcDist(lso_lat(counter), lso_lon(counter), LatLand, LonLand)
            BASELINEHEIGHT = lso_radalt(counter) - lsoRAStop
            ' Samples at zero distance or below the touchdown height are skipped, and gs_disp then
            ' keeps the previous sample's value. At 3530 ft the reference term is 0.0615 + 1 =
            ' 1.0615 degrees.
            If BASELINEDIST > 0 And BASELINEHEIGHT >= 0 Then

                GSLOPE = BASELINEHEIGHT / BASELINEDIST
                glide_slope = Math.Atan(GSLOPE) * (180 / Math.PI)
                gs_disp = (glide_slope) - (0.0615 + (3530 / BASELINEDIST))

            End If
            ' Samples run toward touchdown, so each threshold keeps being overwritten until the
            ' aircraft passes inside it, leaving the last value from beyond that distance.
            If BASELINEDIST >= 3750 Then gs_disp_x = gs_disp
            If BASELINEDIST >= 2250 Then gs_disp_im = gs_disp
            If BASELINEDIST >= 1050 Then gs_disp_ic = gs_disp
            If BASELINEDIST >= 550 Then gs_disp_ar = gs_disp
        Next

        Dim score_disp As Double
        Dim LSOSummary As String
        Dim summarydisp As Double
        Dim lsoNumber As Integer

        LSOSummary = ""

        ' A score above 0.375 adds a LO code for that checkpoint, and a score below -0.375 adds a
        ' HI code.
        score_disp = 4.12 - gs_disp_x
        If score_disp > 0.375 Then LSOSummary = LSOSummary + "LOX "
        If score_disp < -0.375 Then LSOSummary = LSOSummary + "HIX "

        score_disp = 4.12 - gs_disp_im
        If score_disp > 0.375 Then LSOSummary = LSOSummary + "LOIM "
        If score_disp < -0.375 Then LSOSummary = LSOSummary + "HIIM "

        score_disp = 4.12 - gs_disp_ic
        If score_disp > 0.375 Then LSOSummary = LSOSummary + "LOIC "
        If score_disp < -0.375 Then LSOSummary = LSOSummary + "HIIC "

        score_disp = 4.12 - gs_disp_ar
        If score_disp > 0.375 Then LSOSummary = LSOSummary + "LOAR "
        If score_disp < -0.375 Then LSOSummary = LSOSummary + "HIAR "

        ' calculate worst case deviation

        Dim dev_a As Double = Math.Abs(4.12 - gs_disp_x)
        Dim dev_b As Double = Math.Abs(4.12 - gs_disp_im)
        Dim dev_c As Double = Math.Abs(4.12 - gs_disp_ic)
        Dim dev_d As Double = Math.Abs(4.12 - gs_disp_ar)

        ' summarydisp is the largest absolute gap between any checkpoint and 4.12. Gaps of 0.2,
        ' 0.5, 0.1 and 0.3 give 0.5, which falls in the 0.375 to 0.75 band and grades "(OK)" with
        ' score 3.
        summarydisp = dev_a
        If dev_b > summarydisp Then summarydisp = dev_b
        If dev_c > summarydisp Then summarydisp = dev_c
        If dev_d > summarydisp Then summarydisp = dev_d

        ' Assign quality per Optical ACI sliding scale
        Randomize()
        ' The LSO number starts random; the grade bands below replace it with 1 or 4 for poor
        ' passes, 2 or 3 for good ones, and 2 for the best.
        lsoNumber = Int(Rnd() * 4 + 1)
        ' Return Quality and LSO number
        Dim grd As String = ""
        Dim scr As String = ""

        If summarydisp > 1 Then
            grd = "C"
            scr = "1"
            lsoNumber = 1
            If Rnd() < 0.5 Then lsoNumber = 4
        End If
        If summarydisp > 0.75 And summarydisp <= 1 Then
            grd = "-"
            scr = "2"
            lsoNumber = 1
            If Rnd() < 0.5 Then lsoNumber = 4
        End If
        If summarydisp > 0.375 And summarydisp <= 0.75 Then
            grd = "(OK)"
            scr = "3"
            lsoNumber = 2
            If Rnd() < 0.5 Then lsoNumber = 3
        End If
        If summarydisp > 0.067 And summarydisp <= 0.375 Then
            grd = "OK"
            scr = "4"
            lsoNumber = 2
            If Rnd() < 0.5 Then lsoNumber = 3
        End If
        If summarydisp <= 0.067 Then
            grd = "_OK_"
            scr = "5"
            lsoNumber = 2
        End If

        ' build review strings
        lso_grade = lso_grade + grd + ";"
        ' Each graded landing appends to both strings with a ";" separator, so touch-and-goes
        ' build a list that is sent with the report.
        lso_score = lso_score + scr + ";"

        Dim daynightx As String = "1"
        ' A timeOfDay value of 3 changes the case number in the log line from 1 to 3.
        If timeOfDay.Value = 3 Then daynightx = "3"
        log("CASE " + daynightx + ": " + grd + " /" & lsoNumber & " " + Trim(LSOSummary), True)

    End Sub

    ''' <summary>
    ''' Manual reconnect from the status panel, using the same steps as Timer3_Tick, except that
    ''' success turns the panel green.
    ''' </summary>
    Private Sub fsuipcStatus_Click(sender As Object, e As EventArgs) Handles fsuipcStatus.Click
        If Not FSUIPCisOK Then
            Try
                FSUIPC.FSUIPCConnection.Close()
                FSUIPC.FSUIPCConnection.Open()
                FSUIPC.FSUIPCConnection.Process()
                fsuipcStatus.BackColor = Color.Green
                FSUIPCisOK = True
                log("FSUIPC Connection OK", True)

            Catch ex As Exception
                fsuipcStatus.BackColor = Color.Red
                FSUIPCisOK = False
                log("FSUIPC connection failed", True)
                Exit Sub
            End Try
        Else
            log("FSUIPC connection is okay", True)
        End If
    End Sub

    ''' <summary>
    ''' Checks for a newer version through WebBrowser1 with a marker page, as login does. A reply of
    ''' exactly "OK" means up to date. Any other reply offers the update, which runs a local updater
    ''' if one exists or downloads it first. PictureBox2 moves to 636 on timeout, when up to date,
    ''' and on download or launch errors.
    ''' </summary>
    Private Sub updater()

        WebBrowser1.Navigate("about:blank")
        WebBrowser1.Document.OpenNew(False)
        WebBrowser1.Document.Write("not ready")
        WebBrowser1.Refresh()
        Application.DoEvents()

        ' 12 Jul 2018 version check - 2.98
        ' 18 June 2018 - version increment 2.97


        WebBrowser1.Navigate("http://flightlog.example/update/index.php?v=" + appVersion)

        Dim TestTimer As Date = Now()

        Do While WebBrowser1.DocumentText = "not ready"
            If DateDiff(DateInterval.Second, TestTimer, Now) > 6 Then

                log("checking for update - server timeout", True)
                PictureBox2.Left = 636
                PictureBox2.Refresh()
                Exit Sub
            End If
            Application.DoEvents()
        Loop
        Dim html_output As String = WebBrowser1.DocumentText

        If html_output = "OK" Then
            log("Version " + appVersion + " is up-to-date. ", True)
            PictureBox2.Left = 636
            PictureBox2.Refresh()
        Else
            If MsgBox("An update is available. Update now?", MsgBoxStyle.YesNo, "Install Update?") = MsgBoxResult.No Then
                log(" .... update declined.", True)
            Else

                log(" .... update approved.", True)
                log(" #####################################", True)
                MsgBox("Press OK, then please wait for any updates to download and install. fsACARS will restart automatically.", MsgBoxStyle.Information, "Automatic Update")
                log("::: WAIT FOR UPDATE TO FINISH", True)
                log("::: Allow updater permission to proceed", True)
                log("::: ACARS will restart automatically", True)
                log("::: WAIT FOR UPDATE TO FINISH", True)

                ' A local updater is launched directly; otherwise it is fetched with DownloadFile,
                ' which blocks until the file is saved or throws.
                If (My.Computer.FileSystem.FileExists("fsacarsUpdater.exe")) Then
                    Process.Start("fsacarsUpdater.exe")
                Else


                    MsgBox("Initalizing....PLEASE WAIT", MsgBoxStyle.Exclamation, "Setup")

                    ' First download the updater executable file
                    Dim myWebClient As New System.Net.WebClient()
                    Try
                        myWebClient.Credentials = New System.Net.NetworkCredential("UPDATE_FTP_USER", "UPDATE_FTP_PASSWORD")
                        myWebClient.DownloadFile(New Uri("ftp://ftp.flightlog.example/fsacarsUpdater.exe"), "fsacarsUpdater.exe")
                    Catch ex As Exception
                        log(ex.Message, False)

                        PictureBox2.Left = 636
                        PictureBox2.Refresh()

                        Exit Sub
                    End Try

                    Me.tsLabel2.Text = "downloading updater"

                    Do While myWebClient.IsBusy
                        Me.tsLabel2.Text = Me.tsLabel2.Text + "."
                        Application.DoEvents()
                    Loop

                    Me.WindowState = FormWindowState.Normal

                    Try
                        Process.Start("fsacarsUpdater.exe")
                    Catch ex As Exception
                        log(ex.Message, False)

                        PictureBox2.Left = 636
                        PictureBox2.Refresh()

                        Exit Sub
                    End Try

                End If

            End If
        End If


    End Sub

    ''' <summary>
    ''' A double-click switches between showing the password and masking it with "*".
    ''' </summary>
    Private Sub txtPassword_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles txtPassword.MouseDoubleClick

        If txtPassword.PasswordChar = "*" Then
            txtPassword.PasswordChar = Nothing
        Else
            txtPassword.PasswordChar = "*"
        End If

    End Sub

    ''' <summary>
    ''' Builds and sends the flight report. It warns on a second press and derives the fuel split
    ''' and date values. It assembles the long query, turning decimal commas into points in most
    ''' numeric fields. It then waits for the server reply and for the progress bar to fill, reads a
    ''' "|" separated reply, and resets the START button.
    ''' </summary>
    Private Sub but_SendFlightReport_Click(sender As Object, e As EventArgs) Handles but_SendFlightReport.Click


        If pirepPressFlag = True Then
            Dim response As MsgBoxResult = MsgBox("You may be re-submitting the same flight report. Are you sure you want to do this?.", MsgBoxStyle.YesNo, "Resend Flight Report?")
            If response = vbNo Then Exit Sub
        End If
        panel_SendFlightReport.Enabled = False
        ProgressBar1.Value = 0
        ' Timer2 fills the progress bar in steps of 5; a sent report's reply is read only after
        ' Timer2 stops, so it takes at least 20 Timer2 ticks.
        Timer2.Enabled = True
        pirepPressFlag = True

        Dim BlockTime = DateDiff(DateInterval.Minute, TimeOut, TimeIn) / 60
        Dim FuelUsed As Double
        Dim FuelUsedi As Long
        Dim FuelEnroute As Long
        Dim FuelStartTaxii As Long
        Dim StartDateTime As Date
        Dim EndDateTime As Date
        Dim SpanDateTime As TimeSpan
        Dim miDateTime As Long
        Dim MILdiff As Double

        Dim sim As String

        ' Block fuel is start minus stop. En-route fuel is takeoff weight minus landing weight.
        ' Taxi fuel is the difference, clamped at 0. For example, 5000 to 3000 lb gives 2000
        ' block, and 60000 to 58300 lb gives 1700 en route and 300 taxi.
        FuelUsed = FuelStart - FuelStop
        FuelUsedi = FuelStart - FuelStop
        FuelEnroute = WeightTakeoff - WeightLanding

        FuelStartTaxii = FuelUsedi - FuelEnroute

        If (FuelStartTaxii < 0) Then
            FuelStartTaxii = 0

        End If

        log("Fuel    (taxi lbs): " + FuelStartTaxii.ToString(), True)
        log("Fuel (enroute lbs): " + FuelEnroute.ToString(), True)
        log("Fuel   (block lbs): " + FuelUsedi.ToString(), True)

        ' The datestamp is the number of seconds from the fixed start date built here to the local
        ' Now.
        StartDateTime = New Date(1970, 1, 1)
        EndDateTime = Now
        miDateTime = EndDateTime.Ticks - StartDateTime.Ticks
        SpanDateTime = New TimeSpan(miDateTime)

        If txtPirep.Text = "Comments (optional):" Then Me.txtPirep.Text = "none"

        ' Weight lost that fuel burn does not explain, clamped at 0 before sending: with the
        ' figures above, 60000 - 58300 - 2000 = -300, which is sent as 0.
        MILdiff = WeightTakeoff - WeightLanding - FuelUsed

        Dim StartDate As String
        StartDate = Format(Now.Month, "00").ToString + "/" + Format(Now.Day, "00").ToString + "/" + Now.Year.ToString

        ' The same pause correction as in FlightReporter, applied to the value that is sent.
        If PauseCount > 900 Then BlockTime = BlockTime - PauseCount / 3600

        ' Capture Total Fuel variable
        Dim Total_Fuel_Local = WeightTakeoff - WeightLanding

        Dim datastr As String = "?user=" + UserName
        datastr = datastr + "&pass=" + UserPass
        datastr = datastr + "&aircraft=" + aircraftTitle.Value

        ' Replacing "," with "." keeps decimals readable by the server under cultures that use a
        ' decimal comma.
        datastr = datastr + "&lat1=" + LatStart.ToString("f6").Replace(",", ".")
        datastr = datastr + "&lon1=" + LonStart.ToString("f6").Replace(",", ".")
        datastr = datastr + "&lat2=" + LatStop.ToString("f6").Replace(",", ".")
        datastr = datastr + "&lon2=" + LonStop.ToString("f6").Replace(",", ".")
        datastr = datastr + "&latland=" + LatLand.ToString("f6").Replace(",", ".")
        datastr = datastr + "&lonland=" + LonLand.ToString("f6").Replace(",", ".")

        datastr = datastr + "&dateshort=" + StartDate
        datastr = datastr + "&datestamp=" + SpanDateTime.TotalSeconds.ToString("f0")
        datastr = datastr + "&timeout=" + TimeOut.ToUniversalTime.ToString("HH:mm:ss")
        datastr = datastr + "&timeoff=" + TimeOff.ToUniversalTime.ToString("HH:mm:ss")
        datastr = datastr + "&timeon=" + TimeOn.ToUniversalTime.ToString("HH:mm:ss")
        datastr = datastr + "&timein=" + TimeIn.ToUniversalTime.ToString("HH:mm:ss")
        datastr = datastr + "&blocktime=" + BlockTime.ToString("f2").Replace(",", ".")
        datastr = datastr + "&directNM=" + DirectNM.ToString("f1").Replace(",", ".")
        datastr = datastr + "&actualNM=" + ActualNM.ToString("f1").Replace(",", ".")
        datastr = datastr + "&warpNM=" + warpNM.ToString("f1").Replace(",", ".")

        datastr = datastr + "&fuelstart=" + FuelStart.ToString("f1").Replace(",", ".")
        datastr = datastr + "&fuelstop=" + FuelStop.ToString("f1").Replace(",", ".")
        datastr = datastr + "&fueldiff=" + Total_Fuel_Local.ToString("f1").Replace(",", ".")

        datastr = datastr + "&landingKTS=" + LandingKTS.ToString("f1").Replace(",", ".")
        datastr = datastr + "&landingFPS=" + LandingFPS.ToString("f0").Replace(",", ".")
        datastr = datastr + "&landingFPM=" + LandingFPS.ToString("f0").Replace(",", ".")
        datastr = datastr + "&landingFR=" + LandingFR
        datastr = datastr + "&pause=" & PauseCount
        datastr = datastr + "&slew=" & SlewCount
        datastr = datastr + "&stall=" & StallCount
        datastr = datastr + "&overspeed=" & OverspeedCount
        datastr = datastr + "&speed10K=" & SpeedCount
        datastr = datastr + "&simrate=" & SimCount
        datastr = datastr + "&refuel=" & RefuelFlag
        datastr = datastr + "&nofuel=" & ZeroFuel
        datastr = datastr + "&version=" + appVersion
        ' The comment text is escaped for the query; the ATC fields below only have "?" replaced.
        datastr = datastr + "&pirep=" + Uri.EscapeDataString(txtPirep.Text)
        datastr = datastr + "&auth=" + urlAuth

        datastr = datastr + "&timoday=" + DayNight

        datastr = datastr + "&landingLBS=" + WeightLanding.ToString("f0").Replace(",", ".")
        datastr = datastr + "&payload=" + PlanePayload.ToString("f0").Replace(",", ".")
        datastr = datastr + "&takeoffLBS=" + WeightTakeoff.ToString("f0").Replace(",", ".")

        If MILdiff < 0 Then MILdiff = 0
        datastr = datastr + "&MILdiffLBS=" + MILdiff.ToString("f0").Replace(",", ".")

        Dim atcStr As String
        atcStr = "/" + atcIdentifier.Value + "/" + atcFlightNumber.Value + "/" + atcAirline.Value
        datastr = datastr + "&atcData=" + atcStr.Replace("?", "_")
        datastr = datastr + "&atcModel=" + atcModel.Value.Replace("?", "_")
        ' Every "#" in the query built so far becomes "_"; fields added after this line are not
        ' touched.
        datastr = datastr.Replace("#", "_")
        datastr = datastr + "&fstimeout=" + fsTimeOut
        datastr = datastr + "&fstimeoff=" + fsTimeOff
        datastr = datastr + "&fstimeon=" + fsTimeOn
        datastr = datastr + "&fstimein=" + fsTimeIn
        datastr = datastr + "&crashed=" & CrashFlag
        datastr = datastr + "&takeoffFR=" + TakeoffFR
        datastr = datastr + "&windstart=" + Format(windDirStart, "000") + Format(windSpeedStart, "00")
        datastr = datastr + "&windstop=" + Format(windDirStop, "000") + Format(windSpeedStop, "00")

        ' Sim version
        sim = "UNK"
        ' Maps the simulator version number to a name; an unlisted value is sent as UNK followed
        ' by the number.
        If fsVer.Value = 1 Then sim = "FS98"
        If fsVer.Value = 2 Then sim = "FS2000"
        If fsVer.Value = 3 Then sim = "CFS2"
        If fsVer.Value = 4 Then sim = "CFS1"
        If fsVer.Value = 5 Then sim = "reserved"
        If fsVer.Value = 6 Then sim = "FS2002"
        If fsVer.Value = 7 Then sim = "FS9"
        If fsVer.Value = 8 Then sim = "FSX"
        If fsVer.Value = 9 Then sim = "ESP"
        If fsVer.Value = 10 Then sim = "P3D"

        If sim = "UNK" Then sim &= (fsVer.Value)

        ' Send XP vs default OEW/ZFW
        If PlaneOEW = 0 Then
            ' A zero OEW sends XP as the version, together with the derived weights.
            datastr = datastr + "&fsVersion=XP"
            datastr = datastr + "&oew=" + XP_OEW.ToString
            datastr = datastr + "&zfw=" + XP_ZFW.ToString
        Else
            datastr = datastr + "&fsVersion=" + sim
            datastr = datastr + "&oew=" + PlaneOEW.ToString("f0")
            datastr = datastr + "&zfw=" + PlaneZFW.ToString("f0")
        End If

        datastr = datastr + "&enroutefuel=" + FuelEnroute.ToString
        datastr = datastr + "&taxifuel=" + FuelStartTaxii.ToString
        datastr = datastr + "&blockfuel=" + FuelUsedi.ToString
        datastr = datastr + "&rollout=" + Rollout.ToString("f0")

        ' add gmin
        ' add gmax
        datastr = datastr + "&gmax=" + gmax.ToString("f2")
        datastr = datastr + "&gmin=" + gmin.ToString("f2")
        log("G: " + gmin.ToString("f2") + " to " + gmax.ToString("f2"), True)

        datastr = datastr + "&takeoffHWC=" + TakeoffHWC.ToString("f1")
        datastr = datastr + "&takeoffXWC=" + TakeoffXWC.ToString("f1")
        datastr = datastr + "&landingHWC=" + LandingHWC.ToString("f1")
        datastr = datastr + "&landingXWC=" + LandingXWC.ToString("f1")
        datastr = datastr + "&lsotxt=" + lso_grade
        datastr = datastr + "&lsonum=" + lso_score


        ' Vector average of the en-route wind: atan2 of the mean parts, converted to degrees and
        ' shifted by 180, gives the direction the wind blows from, as in the phase 4 example.
        wind_avgdir = Math.Atan2(wind_u_sum / wind_n, wind_v_sum / wind_n) * 360.0 / 2 / Math.PI + 180
        datastr = datastr + "&wdavg=" + wind_avgdir.ToString("f0")
        wind_avgspd = wind_spd_sum / wind_n
        datastr = datastr + "&wsavg=" + wind_avgspd.ToString("f0")
        wind_avghtx = wind_htx_sum / wind_n
        datastr = datastr + "&hwavg=" + wind_avghtx.ToString("f1")
        log("Avg Wind " + wind_avgdir.ToString("f1") + "/" + wind_avgspd.ToString("f1") + " Avg H/C " + wind_avghtx.ToString("f1"), True)

        datastr = datastr + "&takeoffflaps=" & TakeoffFlaps
        datastr = datastr + "&landingflaps=" & LandingFlaps
        datastr = datastr + "&omaxtaxi=" & omaxtaxi
        datastr = datastr + "&dmaxtaxi=" & dmaxtaxi
        datastr = datastr + "&takeoffKTS=" & TakeoffKTS

        log(datastr.Replace("&pass=" + UserPass, "&pass=****"), False)

        log("Flight data collected", True)


        Dim SendPIREP As String
        SendPIREP = urlPirep + datastr
        ' With no report URL set, nothing is sent, but the button and fields are still reset
        ' below.
        If urlPirep <> "" Then

            WebBrowser1.Navigate("about:blank")
            WebBrowser1.Document.OpenNew(False)
            WebBrowser1.Document.Write("nullpirep")
            WebBrowser1.Refresh()
            Application.DoEvents()

            WebBrowser1.Navigate(SendPIREP)


            Dim TestTimer As Date = Now()

            ' Waits up to six seconds for the reply to replace the marker; a timeout re-enables
            ' the panel so the user can retry.
            Do While WebBrowser1.DocumentText = "nullpirep"
                If DateDiff(DateInterval.Second, TestTimer, Now) > 6 Then
                    MsgBox("Server timeout ")
                    panel_SendFlightReport.Enabled = True
                    Exit Sub
                End If
                Application.DoEvents()
            Loop


            Dim html_output As String = WebBrowser1.DocumentText

            ' Pause until XMLHttp response received
            Do While Timer2.Enabled     ' progress bar running
                Application.DoEvents()
            Loop


            Dim srcstr() As String
            Dim srcsub As String
            Dim c As Integer

            ' Field 0 must be #RXOK# for success. Field 1, when present and not empty, is appended
            ' to the report viewer address and opened if the checkbox is ticked.
            srcstr = html_output.Split("|"c)

            c = 0 ' code status

            If srcstr.Length > 0 Then
                For Each srcsub In srcstr
                    If c = 0 Then
                        If srcsub = "#RXOK#" Then
                            log("Flight report was received.", True)
                        Else
                            MsgBox("Server Response: " + html_output, MsgBoxStyle.Exclamation, "SERVER MSG")
                            log("Server Response: " + html_output, False)
                        End If
                    End If

                    If c = 1 Then
                        viewPirepURL = srcsub
                        If srcsub <> "" Then

                            If chkViewFlightReport.Checked Then
                                Process.Start(urlReport + viewPirepURL)
                            End If
                        End If

                    End If

                    c += 1


                Next


            Else
                ' Response already properly displayed by web browser object
                MsgBox(html_output, MsgBoxStyle.Exclamation, "SERVER ERR")

            End If

        End If


        ' ACARS cleanup which is also done on startup


        butStart.Text = "S T A R T"
        butStart.BackColor = Color.Green
        butStart.Enabled = True
        txtUsername.Enabled = True
        txtPassword.Enabled = True
        panel_SendFlightReport.Visible = False

    End Sub

    ''' <summary>
    ''' Adds 5 per tick and stops once the bar reaches 100, which ends the wait loop in the send
    ''' handler.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        If ProgressBar1.Value >= 100 Then
            Timer2.Enabled = False
        Else
            ProgressBar1.Value += 5
        End If

    End Sub


    ''' <summary>
    ''' Logs the current position, the simulator hour and minute, and the sun elevation from sunalt,
    ''' as a check on the day or night decision.
    ''' </summary>
    Private Sub tsLabel2_Click(sender As Object, e As EventArgs) Handles tsLabel2.Click

        ' sun altitude test
        Dim solarheight As Double = sunalt(PlaneLat, PlaneLon, fsHourNow.Value, fsMinuteNow.Value)

        log("Plane Lat= " & PlaneLat, True)
        log("Plane Lon= " & PlaneLon, True)
        log("HourUT= " & fsHourNow.Value, True)
        log("minuteUT= " & fsMinuteNow.Value, True)
        log("Solar Altitude= " & solarheight, True)

    End Sub

    ''' <summary>
    ''' Counts running processes whose main module's file description equals the literal description
    ''' string. A process whose module cannot be read throws, and it is skipped with a console
    ''' message.
    ''' </summary>
    Private Function MultipleInstances() As Integer

        ' MultipleInstances()
        ' return number of running fsACARS instances (Integer)
        ' 1 instance = 1...just call MultipleInstances() >= 2 to determine 
        '             if more than 1 instance is running

        Dim pl() As System.Diagnostics.Process
        Dim p As System.Diagnostics.Process
        Dim fileDescription As String
        Dim numInstances As Integer

        numInstances = 0

        Try
            pl = System.Diagnostics.Process.GetProcesses()
            For Each p In pl
                If p.ProcessName <> "" Then
                    Try
                        fileDescription = FileVersionInfo.GetVersionInfo(p.MainModule.FileName).FileDescription
                        If fileDescription = "fsACARS" Then numInstances += 1
                    Catch ex As Exception
                        Console.WriteLine(ex.Message)
                    End Try

                End If
            Next


        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        Return numInstances

    End Function


    ''' <summary>
    ''' Returns a three-slot array: slot 0 is unused, slot 1 is the signed headwind (positive for
    ''' headwind, negative for tailwind) and slot 2 is the crosswind magnitude, all from the
    ''' absolute angle between wind and heading. Wind from 300 at 20 kt on a heading of 270 gives
    ''' 17.3 head and 10.0 cross.
    ''' </summary>
    Private Function windCompx(ByVal phdg As Double, ByVal whdg As Double, ByVal wspd As Double) As Array

        Dim wang1 As Double
        Dim w1 As Double
        Dim hx1 As Double
        Dim w_arr(2) As Double

        wang1 = Math.Abs(whdg - phdg)
        w1 = wang1 * Math.PI / 180

        hx1 = Math.Abs(wspd * Math.Sin(w1))
        w_arr(2) = hx1
        ' Assign positive/negative value to headwind component (w_arr(1))
        ' Assign x-wind value to w_arr(2)
        w_arr(1) = wspd * Math.Cos(w1)

        Return w_arr

    End Function

    ''' <summary>
    ''' Logs one greeting picked at random from the table, then a fixed line.
    ''' </summary>
    Private Sub bonvoyage()

        Dim rc As Integer
        Dim words(40) As String


        words(1) = "Bon voyage"
        words(2) = "Have a nice trip"
        words(3) = "Enjoy your flight"
        words(4) = "Voorspoedige reis" 'Afrikaans
        words(5) = "Keni një udhëtim të mirë" 'Albanian
        words(6) = "хорошо провести путешествие" 'Russian
        words(7) = "Blue skies" 'English
        words(8) = "yaxşı bir səyahət var" 'Azerbaijani
        words(9) = "Bidaia ona izan ezazu" 'Basque
        words(10) = "мець добрае падарожжа" 'Belarusian
        words(11) = "Sretan put" 'Bosnian
        words(12) = "Bon viatge" 'Catalan/Valenciano
        words(13) = "Adunay maayo nga panaw" 'Cebuano
        words(14) = "Bon viaghju" 'Corsican
        words(15) = "Dobro putovanje" 'Croatian
        words(16) = "いい旅をして" 'Japanese
        words(17) = "Goede reis" 'Dutch
        words(18) = "Bona vojago" 'Esperanto
        words(19) = "Hea reis" 'Estonian

        Randomize()

        ' Rnd gives a value from 0 up to 1, so this expression runs from 1 up to 20 before
        ' assignment to Integer rounds it.
        rc = Rnd() * 19 + 1

        log(words(rc), True)
        log("Have a good flight!  :)", True)

    End Sub

    ''' <summary>
    ''' Computes the sun's elevation in degrees for a position and a UTC hour and minute on today's
    ''' UTC date. From the days since julianBase it derives the sun's mean longitude, mean anomaly,
    ''' ecliptic longitude and the obliquity. It turns those into right ascension and declination,
    ''' then uses sidereal time plus longitude to get the hour angle and the elevation. Phase 4
    ''' reports Night when the result is below 0.
    ''' </summary>
    Private Function sunalt(ByVal geolat As Double, ByVal geolon As Double, ByVal hourUTC As Integer, ByVal minuteUTC As Integer) As Double

        ' Adaption from AIRPAC3 algorithms
        ' param geolat, geolon: observer's position, in decimal degrees
        ' param hourUTC, minuteUTC: two arguments with observation time, in UTC
        ' return sun's elevation in degrees.
        Dim julianBase As Date = New Date(2000, 1, 1, 12, 0, 0, DateTimeKind.Utc)
        Dim d2r As Double = 1 / (180 / Math.PI)
        Dim r2d As Double = 1 / d2r
        Dim elevation As Double
        Dim timecopy As DateTime
        Dim theday As Integer
        Dim themonth As Integer
        Dim theyear As Integer

        theyear = Now.ToUniversalTime.Year
        themonth = Now.ToUniversalTime.Month
        theday = Now.ToUniversalTime.Day

        timecopy = New Date(theyear, themonth, theday, hourUTC, minuteUTC, 0, DateTimeKind.Utc)

        ' # compute the julian date
        Dim julian As Double = DateDiff(DateInterval.Minute, julianBase, timecopy) / 1440   '# days elapsed since 12:00UTC, Jan 1, 2000

        ' # orbital elements
        Dim m_long As Double = 280.461 + 0.9856474 * julian     '# see wikipedia page for formula
        ' Each angle is wrapped into 0 to 360 by subtracting whole turns, so 725 becomes 5.
        m_long = m_long - Math.Floor(m_long / 360.0) * 360.0
        Dim m_anomaly As Double = 357.529 + 0.98560028 * julian
        m_anomaly = m_anomaly - Math.Floor(m_anomaly / 360.0) * 360.0
        Dim lambda As Double = m_long + 1.915 * Math.Sin(d2r * m_anomaly) + 0.02 * Math.Sin(d2r * 2.0 * m_anomaly)
        lambda = lambda - Math.Floor(lambda / 360.0) * 360.0
        Dim r As Double = (1.00014 - 0.01671 * Math.Cos(d2r * m_anomaly) - 0.00014 * Math.Cos(d2r * 2 * m_anomaly))    '# AU
        Dim epsgn As Double = (23.439 - 0.00000036 * julian)   ' # degrees

        ' # ecliptic to equatorial coordinates
        Dim rr_asn As Double
        Dim rr_acs As Double
        Dim rightasc As Double
        Dim declination As Double
        Dim sidereal_time As Double
        Dim hour_angle As Double

        rr_asn = Math.Cos(d2r * epsgn) * Math.Sin(d2r * lambda)
        rr_acs = Math.Cos(d2r * lambda)
        rightasc = Math.Atan2(d2r * rr_asn, d2r * rr_acs) * r2d
        rightasc = rightasc - Math.Floor(rightasc / 360.0) * 360.0
        rr_asn = Math.Sin(d2r * epsgn)
        rr_acs = Math.Sin(d2r * lambda)
        declination = Math.Asin(rr_asn * rr_acs) * r2d
        declination = declination - Math.Floor(declination / 360.0) * 360.0

        '# greenwich mean sidereal time
        sidereal_time = (280.46061837 + 360.98564736629 * julian) + geolon ' deg
        ' Adding geolon shifts Greenwich sidereal time to the local value, so a positive (east)
        ' longitude advances it; wrapping keeps it within 0 to 360 before the hour angle is taken.
        sidereal_time = sidereal_time - Math.Floor(sidereal_time / 360.0) * 360.0

        '# hour angle
        hour_angle = sidereal_time - rightasc ' degrees

        '# convert horizontal to equatorial coordinates
        rr_asn = Math.Sin(d2r * declination) * Math.Sin(d2r * geolat)
        rr_acs = Math.Cos(d2r * declination) * Math.Cos(d2r * geolat) * Math.Cos(d2r * hour_angle)
        ' Elevation follows from sin(elevation) = sin(dec) × sin(lat) + cos(dec) × cos(lat) ×
        ' cos(hour angle).
        elevation = Math.Asin(rr_asn + rr_acs) * r2d

        log("sunalt(" + elevation.ToString("f1") + "): " + geolat.ToString("f4") + " " + geolon.ToString("f4") + " " & hourUTC & " " & minuteUTC & " ", False)


        Return elevation

    End Function

    Private Sub txtUsername_TextChanged(sender As Object, e As EventArgs) Handles txtUsername.TextChanged

    End Sub
End Class
