' Plain stand-in for the game client: reno32.exe <login file>. It opens its window through the user32 stand-in
' (a file in $USER32_WINDOWS, default /tmp/user32-windows, named by the window class and holding this process's
' id and the title), connects to serveraddr:loginport from the login file, sends a line, prints the reply and
' stays running until ended.
Module Program
    Sub Main(args As String())
        Dim login As New Dictionary(Of String, String)
        For Each line In File.ReadAllLines(args(0))
            If line.Contains("=") Then login(line.Substring(0, line.IndexOf("="))) = line.Substring(line.IndexOf("=") + 1)
        Next
        Dim windows As String = If(Environment.GetEnvironmentVariable("USER32_WINDOWS"), "/tmp/user32-windows")
        Directory.CreateDirectory(windows)
        File.WriteAllText(Path.Combine(windows, login("worldname")), Process.GetCurrentProcess().Id & vbLf & "DravoVia - " & login("worldname") & vbLf)
        Try
            Dim game As New TcpClient(login("serveraddr"), CInt(login("loginport")))
            Dim writer As New StreamWriter(game.GetStream()) With {.AutoFlush = True}
            writer.WriteLine("hello from " & login("worldname"))
            Console.WriteLine(New StreamReader(game.GetStream()).ReadLine())
        Catch ex As Exception
            Console.WriteLine("reno32: cannot reach the game: " & ex.Message)
        End Try
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
