' Plain stand-in for the game's web host and game server (a game's server is not rebuilt).
' dotnet run --project stubs/DravoViaServer -- <port>: on 127.0.0.1:<port> it serves worlds2.php from worlds.txt
' (Name|worldname|client exe|flags lines), login.php checked against accounts.txt (username=password lines),
' both beside it, and a websocket tunnel at /tunnel?to=<host>:<port>; on <port>+1 a game port answers each
' line it reads with a line naming it.
Module Program
    Private port As Integer
    Private ReadOnly accounts As New Dictionary(Of String, String)
    Private ReadOnly worlds As New List(Of String())

    Sub Main(args As String())
        port = If(args.Length > 0, Integer.Parse(args(0)), 8080)
        For Each line In File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "accounts.txt"))
            If line.Contains("=") Then accounts(line.Substring(0, line.IndexOf("="))) = line.Substring(line.IndexOf("=") + 1)
        Next
        For Each line In File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "worlds.txt"))
            If line.Contains("|") Then worlds.Add((line & "|||").Split("|"c))
        Next
        Dim game As New TcpListener(IPAddress.Loopback, port + 1)
        game.Start()
        Task.Run(Sub() ServeGame(game))
        Dim http As New HttpListener()
        http.Prefixes.Add("http://127.0.0.1:" & port & "/")
        http.Start()
        Console.WriteLine("DravoVia web host on http://127.0.0.1:" & port & ", game port " & (port + 1))
        Do
            Dim context = http.GetContext()
            Task.Run(Function() Answer(context))
        Loop
    End Sub

    Private Sub ServeGame(game As TcpListener)
        Do
            Dim client = game.AcceptTcpClient()
            Task.Run(Sub()
                         Using client
                             Dim reader As New StreamReader(client.GetStream())
                             Dim writer As New StreamWriter(client.GetStream()) With {.AutoFlush = True}
                             Dim line = reader.ReadLine()
                             While line IsNot Nothing
                                 Console.WriteLine("game port " & (port + 1) & " read: " & line)
                                 writer.WriteLine("DravoVia game port " & (port + 1) & " got: " & line)
                                 line = reader.ReadLine()
                             End While
                         End Using
                     End Sub)
        Loop
    End Sub

    Private Async Function Answer(context As HttpListenerContext) As Task
        Dim request = context.Request
        Dim reply As String = String.Empty
        Select Case request.Url.AbsolutePath
            Case "/worlds2.php"
                reply = String.Join(vbLf, worlds.Select(Function(w) w(0) & "|http://127.0.0.1:" & port & "/login.php?world=" & w(1) & "|" & w(2) & "|" & w(3)))
            Case "/login.php"
                Dim form = HttpUtility.ParseQueryString(New StreamReader(request.InputStream).ReadToEnd())
                Dim world = worlds.FirstOrDefault(Function(w) w(1) = request.QueryString("world"))
                Dim password As String = Nothing
                If world Is Nothing Then
                    context.Response.StatusCode = 404
                ElseIf Not accounts.TryGetValue(If(form("username"), String.Empty), password) OrElse password <> form("password") Then
                    reply = "Unable to log in: wrong username or password"
                Else
                    reply = "worldname=" & world(1) & vbLf & "serveraddr=127.0.0.1" & vbLf & "loginport=" & (port + 1) & vbLf & "rpcport=" & (port + 1)
                    If form("ws") = "true" Then reply &= vbLf & "wsurl=ws://127.0.0.1:" & port & "/tunnel"
                End If
            Case "/tunnel"
                If request.IsWebSocketRequest Then
                    Dim target = request.QueryString("to").Split(":"c)
                    Dim game As New TcpClient(target(0), CInt(target(1)))
                    Dim accepted = Await context.AcceptWebSocketAsync(Nothing)
                    Await Relay.Run(accepted.WebSocket, game)
                    Return
                End If
                context.Response.StatusCode = 400
            Case Else
                context.Response.StatusCode = 404
        End Select
        Dim bytes = Text.Encoding.UTF8.GetBytes(reply)
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Function
End Module
