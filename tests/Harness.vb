Imports System.Reflection

' Runs Form1 as the program does, in a working folder of its own, with the simulator file,
' the airline's server and the message boxes under the test's control.
Public Class App
    Implements IDisposable

    Public Shared ReadOnly Bin As String = Path.GetDirectoryName(GetType(App).Assembly.Location)
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "fsacars-" + Guid.NewGuid().ToString("N"))
    Public ReadOnly Form As Form1

    ' Files is what the working folder holds at start: name, then text (Nothing copies the shipped file).
    Public Sub New(ParamArray files As String())
        Directory.CreateDirectory(Dir)
        Environment.CurrentDirectory = Dir
        For i = 0 To files.Length - 1 Step 2
            If files(i + 1) Is Nothing Then File.Copy(Path.Combine(Bin, files(i)), files(i)) Else File.WriteAllText(files(i), files(i + 1))
        Next
        Form = New Form1()
        Form.Show()
    End Sub

    Public Shared Function Sim(ParamArray lines As String()) As String
        Return File.ReadAllText(Path.Combine(Bin, "simulator.txt")) + String.Join(vbLf, lines) + vbLf
    End Function

    ' Later lines of the simulator file win over the earlier ones.
    Public Sub SetSim(ParamArray lines As String())
        File.AppendAllText(Path.Combine(Dir, "simulator.txt"), String.Join(vbLf, lines) + vbLf)
    End Sub

    Public ReadOnly Property Log As String
        Get
            Return String.Join(vbLf, Form.ListBox1.Items.Cast(Of String)())
        End Get
    End Property

    Public ReadOnly Property SessionLog As String
        Get
            Return File.ReadAllText(Path.Combine(Dir, "sessionlog.txt"))
        End Get
    End Property

    Public Function Field(name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    ' Raises a control's event as the window system would.
    Public Shared Sub Raise(target As Object, onEvent As String, args As EventArgs)
        target.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
    End Sub

    Public Sub Tick(Optional times As Integer = 1)
        For i = 1 To times
            Raise(Form.Timer1, "OnTick", EventArgs.Empty)
        Next
    End Sub

    Public Sub Login(Optional user As String = "pilot1", Optional pass As String = "secret1")
        Form.txtUsername.Text = user
        Form.txtPassword.Text = pass
        Form.butStart.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Environment.CurrentDirectory = Path.GetTempPath()
    End Sub
End Class

' Answers the message boxes the program shows, in order, and keeps their texts.
Public Class Dialogs
    Public Shared ReadOnly Answers As New Queue(Of String)
    Public Shared ReadOnly Shown As New List(Of String)
    Private Shared WithEvents Watch As New Timer() With {.Interval = 50, .Enabled = True}

    Private Shared Sub Watch_Tick(sender As Object, e As EventArgs) Handles Watch.Tick
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToArray()
            Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Shown.Add(If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog))))
            Dim answer = If(Answers.Count > 0, Answers.Dequeue(), "OK")
            Dim button = Buttons(dialog).FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
            If button Is Nothing Then dialog.DialogResult = CType([Enum].Parse(GetType(DialogResult), answer), DialogResult) Else button.PerformClick()
        Next
    End Sub

    Private Shared Function Buttons(parent As Control) As IEnumerable(Of Button)
        Return parent.Controls.OfType(Of Button)().Concat(parent.Controls.Cast(Of Control)().SelectMany(AddressOf Buttons))
    End Function

    Public Shared Sub Reset(ParamArray answers As String())
        Shown.Clear()
        Dialogs.Answers.Clear()
        For Each a In answers
            Dialogs.Answers.Enqueue(a)
        Next
        Watch.Enabled = True
    End Sub
End Class

' The airline's server stand-in, started from a copy of its data in a folder of its own, and beside
' it the maker's FTP server (Debian's pyftpdlib) serving the updater stand-in with updater()'s login.
Public Class Server
    Public Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "flightlog-" + Guid.NewGuid().ToString("N"))
    Private Shared running As Process
    Private Shared ftp As Process

    Public Shared Sub Start(Optional version As String = "2.97")
        Directory.CreateDirectory(Dir)
        For Each name In {"FlightLogServer.exe", "users.txt", "key.txt"}
            File.Copy(Path.Combine(App.Bin, name), Path.Combine(Dir, name), True)
        Next
        File.WriteAllText(Path.Combine(Dir, "version.txt"), version)
        File.Delete(Path.Combine(Dir, "posreps.txt"))
        If Directory.Exists(Path.Combine(Dir, "reports")) Then Directory.Delete(Path.Combine(Dir, "reports"), True)
        If ftp Is Nothing Then
            Dim folder = Directory.CreateDirectory(Path.Combine(Dir, "ftp")).FullName
            File.Copy(Path.Combine(App.Bin, "fsacarsUpdater.exe"), Path.Combine(folder, "fsacarsUpdater.exe"), True)
            ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p 21 -u UPDATE_FTP_USER -P UPDATE_FTP_PASSWORD -d " + folder) With {.UseShellExecute = False, .RedirectStandardError = True})
            Do Until ftp.StandardError.ReadLine().Contains("starting FTP server")
            Loop
        End If
        If running IsNot Nothing Then Return
        running = Process.Start(New ProcessStartInfo("mono", "FlightLogServer.exe 80 flightlog.example") With {.WorkingDirectory = Dir, .UseShellExecute = False, .RedirectStandardOutput = True})
        running.StandardOutput.ReadLine()
    End Sub

    Public Shared Sub [Stop]()
        Halt(running)
        StopFtp()
    End Sub

    Public Shared Sub StopFtp()
        Halt(ftp)
    End Sub

    Private Shared Sub Halt(ByRef server As Process)
        If server Is Nothing Then Return
        server.Kill()
        server.WaitForExit()
        server = Nothing
    End Sub
End Class

' Each test starts with the server up and no answers queued.
Public MustInherit Class WithServer
    <SetUp>
    Public Sub StartServer()
        Dialogs.Reset()
        Server.Start()
    End Sub
End Class

<SetUpFixture>
Public Class Session
    ' Windows holds the browser's navigation sound that Form1 reads and puts back; Mono's registry
    ' starts empty, so it is given the value Windows sets when it is missing.
    <OneTimeSetUp>
    Public Sub BrowserSound()
        Const sound = "HKEY_CURRENT_USER\AppEvents\Schemes\Apps\Explorer\Navigating\.Current"
        If Microsoft.Win32.Registry.GetValue(sound, "", Nothing) Is Nothing Then Microsoft.Win32.Registry.SetValue(sound, "", "C:\Windows\media\Windows Navigation Start.wav")
    End Sub

    <OneTimeTearDown>
    Public Sub StopServer()
        Server.Stop()
    End Sub
End Class
