<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the launcher's form as a user does, with a small web host of the test's own and the stand-ins as peers.
Public Module Harness
    ''' <summary>
    ''' Open writes the launcher's ini here before it creates the form, and the tests read the file
    ''' back after Save or Del.
    ''' </summary>
    Public ReadOnly IniPath As String = Path.Combine(Application.StartupPath, "aalogin.ini")
    ''' <summary>
    ''' Login tests read the login file here, checking the worldname, serveraddr, loginport and
    ''' rpcport lines the launcher wrote.
    ''' </summary>
    Public ReadOnly TempIv As String = Path.Combine(Path.GetTempPath(), "temp.iv")
    Public ReadOnly Windows As String = Path.Combine(Application.StartupPath, "windows")

    ' The test's own web host: worlds2.php answers Worlds, any other page LoginStatus and LoginReply.
    Public Worlds As String
    ''' <summary>
    ''' These module fields are shared by all tests. The assembly attribute turns off parallel runs,
    ''' so one test's values do not reach another test running at the same time.
    ''' </summary>
    Public LoginStatus As Integer = 200
    Public LoginReply As String
    ''' <summary>
    ''' Holds the raw path and query of the last request, e.g. "/worlds2.php?v=2.5.9".
    ''' </summary>
    Public LastUrl As String
    Private hostUrl As String
    Private peerUrl As String

    ''' <summary>
    ''' Port 0 lets the system pick a free port. The listener is stopped so the caller can bind that
    ''' port, or can use it as a port where nothing listens.
    ''' </summary>
    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Function Host() As String
        ' The host starts on the first call only; every later call returns the same URL.
        If hostUrl Is Nothing Then
            hostUrl = "http://127.0.0.1:" & FreePort()
            Dim listener As New HttpListener()
            listener.Prefixes.Add(hostUrl & "/")
            listener.Start()
            ' A background thread does not keep the test process alive. It answers one request at
            ' a time.
            Dim serve As New Threading.Thread(
                Sub()
                    Do
                        Dim context = listener.GetContext()
                        LastUrl = context.Request.RawUrl
                        Dim isWorlds = context.Request.Url.AbsolutePath = "/worlds2.php"
                        ' Every page other than worlds2.php, e.g. login.php, gets LoginStatus, so
                        ' a test can make login answer 403 or 502.
                        context.Response.StatusCode = If(isWorlds, 200, LoginStatus)
                        Dim body = Text.Encoding.UTF8.GetBytes(If(isWorlds, Worlds, LoginReply))
                        context.Response.OutputStream.Write(body, 0, body.Length)
                        context.Response.Close()
                    Loop
                End Sub) With {.IsBackground = True}
            serve.Start()
        End If
        Return hostUrl
    End Function

    ' The web host stand-in (stubs/DravoViaServer), started once for the tests that log in through it.
    Public Function Peer() As String
        If peerUrl Is Nothing Then
            Dim port = FreePort()
            Dim dll = Path.Combine(Application.StartupPath, "../../../../stubs/DravoViaServer/bin/Debug/net10.0/DravoViaServer.dll")
            Dim server = Process.Start(New ProcessStartInfo("dotnet", """" & dll & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The server process is killed when the test process exits.
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() server.Kill()
            server.StandardOutput.ReadLine()
            peerUrl = "http://127.0.0.1:" & port
        End If
        Return peerUrl
    End Function

    Public Function Settings(webhost As String, ParamArray more() As String) As String
        Return "[SETTINGS]" & vbLf & "AllowMultiple=True" & vbLf & "Webhost=" & webhost & vbLf & String.Join(vbLf, more) & vbLf
    End Function

    Public Function Open(ini As String) As SolveRia
        ' This is set before the form exists, so clients the launcher starts inherit the variable.
        Environment.SetEnvironmentVariable("USER32_WINDOWS", Windows)
        ' Nothing keeps the ini already on disk, so a form can be reopened with what an earlier
        ' one saved.
        If ini IsNot Nothing Then File.WriteAllText(IniPath, ini)
        Dim form As New SolveRia()
        form.Show()
        Return form
    End Function

    ' Runs the action, closing each message box it shows; returns "caption: text" of each.
    Public Function Boxes(action As Action) As String
        Dim seen As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread while messages are pumped, which includes
        ' the loop of a modal message box, so each box the action shows is closed within about 200
        ' ms.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    ' The box type is found by name and its text is read from a private field by
                    ' reflection. ToList copies OpenForms first, so closing a box does not change
                    ' the collection while it is being enumerated.
                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                        seen.Add(box.Text & ": " & box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box).ToString())
                        box.Close()
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        ' An empty string means the action showed no box; several tests assert exactly that.
        Return String.Join(vbLf, seen)
    End Function

    Public Sub Press(control As Control, handler As String, args As EventArgs)
        ' The protected On* method is found on Control but called on the control, so the control's
        ' own override runs; "OnClick" on a CheckBox toggles it as a user's click would.
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {args})
    End Sub

    Public Function WaitFor(condition As Func(Of Boolean)) As Boolean
        ' This makes up to 200 tries 100 ms apart, about 20 seconds, and pumps messages between
        ' tries so the form's workers can finish.
        For i = 1 To 200
            If condition() Then Return True
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Next
        Return condition()
    End Function

    ' The title of the client window of a class, as the user32 stand-in keeps it.
    Public Function Title(windowClass As String) As String
        Dim file = Path.Combine(Windows, windowClass)
        Return If(IO.File.Exists(file), IO.File.ReadAllLines(file).Last(), String.Empty)
    End Function

    Public Function Listening(port As Integer) As Boolean
        Try
            ' The connection succeeds only when something accepts on the port. A refused
            ' connection throws SocketException and gives False.
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Sub EndClients()
        For Each file In Directory.GetFiles(Windows)
            Try
                ' The first line is the client's process id. ArgumentException means that process
                ' has already exited. The file is deleted either way, so the next test starts with
                ' no windows.
                Process.GetProcessById(CInt(IO.File.ReadAllLines(file)(0))).Kill()
            Catch ex As ArgumentException
            End Try
            IO.File.Delete(file)
        Next
    End Sub
End Module
