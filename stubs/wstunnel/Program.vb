' Replacement for wstunnel (outside code not to be had here), for the launcher's call only:
' wstunnel -L <local port>:<host>:<port> <ws url> listens on 127.0.0.1:<local port> and carries each connection
' over a websocket to <ws url>?to=<host>:<port>, relaying bytes both ways until either side closes.
Module Program
    Function Main(args As String()) As Integer
        Dim forward() As String = If(args.Length = 3 AndAlso args(0) = "-L", args(1).Split(":"c), {})
        Dim port As Integer
        If forward.Length <> 3 OrElse Not Integer.TryParse(forward(0), port) OrElse Not args(2).StartsWith("ws") Then
            Console.Error.WriteLine("usage: wstunnel -L <local port>:<host>:<port> <ws url>")
            Return 2
        End If
        Dim listener As TcpListener
        Try
            listener = New TcpListener(IPAddress.Loopback, port)
            listener.Start()
        Catch ex As Exception
            Console.Error.WriteLine("wstunnel: cannot listen on port " & port & ": " & ex.Message)
            Return 1
        End Try
        Dim target As New Uri(args(2) & "?to=" & forward(1) & ":" & forward(2))
        Do
            Dim client = listener.AcceptTcpClient()
            Task.Run(Async Function()
                         Try
                             Dim ws As New ClientWebSocket()
                             Await ws.ConnectAsync(target, CancellationToken.None)
                             Await Relay.Run(ws, client)
                         Catch ex As Exception
                             Console.Error.WriteLine("wstunnel: " & ex.Message)
                             client.Close()
                         End Try
                     End Function)
        Loop
    End Function
End Module
