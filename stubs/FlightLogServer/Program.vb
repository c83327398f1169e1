' Stand-in for the airline's web server: log-in, position reports, flight reports, the update check.
' Usage: FlightLogServer PORT [HOST ...]  listens on 127.0.0.1:PORT (and HOST:PORT, for a name
' that the machine's hosts file points at 127.0.0.1). Its data files are in the working folder:
' users.txt ("user password" lines), key.txt (the airline's key, urlAuth), version.txt (the
' current version); it writes posreps.txt and reports/N.txt.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net

Module Program

    Sub Main(args As String())
        Dim listener As New HttpListener()
        For Each host In {"127.0.0.1"}.Concat(args.Skip(1))
            listener.Prefixes.Add("http://" + host + ":" + args(0) + "/")
        Next
        listener.Start()
        Console.WriteLine("FlightLogServer listening on port " + args(0))
        Do
            Dim context = listener.GetContext()
            Dim status = 200
            Dim reply As String
            Try
                reply = Answer(context.Request.Url.AbsolutePath, context.Request.QueryString, status)
            Catch ex As Exception
                status = 500
                reply = ex.Message
            End Try
            Console.WriteLine(status & " " + context.Request.Url.AbsolutePath)
            Dim body = Text.Encoding.UTF8.GetBytes(reply)
            context.Response.StatusCode = status
            context.Response.ContentType = "text/plain; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    Function Answer(page As String, query As NameValueCollection, ByRef status As Integer) As String
        Select Case page
            Case "/userquery.php"
                Return If(KnownUser(query), "USEROK", "NOUSR")
            Case "/posrep.php"
                File.AppendAllText("posreps.txt", Fields(query) + Environment.NewLine)
                Return "OK"
            Case "/pirep.php"
                If Not KnownUser(query) Then
                    status = 403
                    Return "Flight report refused: unknown user or password."
                End If
                Directory.CreateDirectory("reports")
                Dim number = Directory.GetFiles("reports").Length + 1
                File.WriteAllText(Path.Combine("reports", number & ".txt"), Fields(query))
                Return "#RXOK#|" & number
            Case "/report.php"
                Dim report = Path.Combine("reports", CInt(Val(query("id"))) & ".txt")
                If File.Exists(report) Then Return File.ReadAllText(report)
            Case "/update/index.php"
                Dim current = File.ReadAllText("version.txt").Trim()
                Return If(query("v") = current, "OK", current)
        End Select
        status = 404
        Return "Not found."
    End Function

    Function KnownUser(query As NameValueCollection) As Boolean
        Return query("auth") = File.ReadAllText("key.txt").Trim() AndAlso
            File.ReadAllLines("users.txt").Contains(query("user") + " " + query("pass"))
    End Function

    ' The query's fields, one "name=value" line each, the password left out.
    Function Fields(query As NameValueCollection) As String
        Return String.Join(Environment.NewLine, query.AllKeys.Where(Function(k) k <> "pass").Select(Function(k) k + "=" + query(k)))
    End Function
End Module
