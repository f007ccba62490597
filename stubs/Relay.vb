' Relays bytes both ways between a websocket and a TCP connection until either side closes
' (used by the wstunnel replacement and by the web host stand-in's tunnel endpoint).
Public Module Relay
    Public Async Function Run(ws As WebSocket, tcp As TcpClient) As Task
        Dim stream = tcp.GetStream()
        Dim upstream = Task.Run(Async Function()
                                    Dim buffer(8191) As Byte
                                    Dim count = Await stream.ReadAsync(buffer, 0, buffer.Length)
                                    While count > 0
                                        Await ws.SendAsync(New ArraySegment(Of Byte)(buffer, 0, count), WebSocketMessageType.Binary, True, CancellationToken.None)
                                        count = Await stream.ReadAsync(buffer, 0, buffer.Length)
                                    End While
                                End Function)
        Dim downstream = Task.Run(Async Function()
                                      Dim buffer(8191) As Byte
                                      Dim result = Await ws.ReceiveAsync(New ArraySegment(Of Byte)(buffer), CancellationToken.None)
                                      While result.MessageType <> WebSocketMessageType.Close
                                          Await stream.WriteAsync(buffer, 0, result.Count)
                                          result = Await ws.ReceiveAsync(New ArraySegment(Of Byte)(buffer), CancellationToken.None)
                                      End While
                                  End Function)
        Await Task.WhenAny(upstream, downstream)
        tcp.Close()
        ws.Abort()
    End Function
End Module
