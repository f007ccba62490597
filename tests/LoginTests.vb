' Logging in, the client's window and websocket worlds, with the stand-ins as peers.
Public Class LoginTests
    Private Shared Function LogInAs(webhost As String, ParamArray settings() As String) As SolveRia
        Dim form = Open(Harness.Settings(webhost, settings))
        form.ComboLogins.Text = "player"
        form.TextBoxPW.Text = "secret"
        Return form
    End Function

    Private Shared Sub FakeWorld(exe As String, status As Integer, reply As String)
        Worlds = "Fake|" & Host() & "/login.php" & If(exe Is Nothing, String.Empty, "|" & exe)
        LoginStatus = status
        LoginReply = reply
    End Sub

    <Fact>
    Public Sub LoginStartsTheClientAndRenamesItsWindow()
        Dim form = LogInAs(Peer())
        ' Pressing Enter (char 13) in the password box logs in as the button does.
        Press(form.TextBoxPW, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Contains("UN0=player", File.ReadAllText(IniPath))
        ' The login file gets the world name cut to eight characters, and the client uses that as
        ' its window class. The wait below shows the launcher then gives the window the full name.
        Assert.Contains("worldname=DravoPri", File.ReadAllText(TempIv))
        ' With no window manager, Mono reads WindowState back from X as Normal; the state the launcher set is kept here.
        Assert.Equal(FormWindowState.Minimized, GetType(Form).GetField("window_state", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
        Assert.True(WaitFor(Function() Title("DravoPri") = "DravoVia - DravoPrime"))
        Threading.Thread.Sleep(500)
        Application.DoEvents() ' the renaming worker's completion, as the launcher's message loop takes it
        form.ButtonLogin.PerformClick()
        ' A second login to the same world while the first client runs gets a different short
        ' name, DravoP00, and its window is renamed as well.
        Assert.Contains("worldname=DravoP00", File.ReadAllText(TempIv))
        Assert.True(WaitFor(Function() Title("DravoP00") = "DravoVia - DravoPrime"))
        form.Close()
        EndClients()
    End Sub

    <Theory>
    <InlineData("reno32.exe", 200, "Unable to log in", "Login Error: Invalid Login")>
    <InlineData("reno32.exe", 403, "", "Login Error: Forbidden - possible error with username/password")>
    <InlineData("reno32.exe", 502, "", "Login Error: Server Unavailable")>
    <InlineData("reno32.exe", 500, "", "Login Error: Server failure")>
    <InlineData("reno32.exe", 418, "", "Login Error: Please Report This Error")>
    <InlineData(Nothing, 200, "", "Login Server Problem: The server did not give us proper login information.")>
    <InlineData("../reno32.exe", 200, "", "Login Server Problem: The server did not give us proper login information.")>
    <InlineData("missing.exe", 200, "worldname=FakeWorld", "Application Message: I need to be in the same directory as missing.exe")>
    Public Sub LoginReportsWhatStopsIt(exe As String, status As Integer, reply As String, expected As String)
        FakeWorld(exe, status, reply)
        Dim form = LogInAs(Host())
        Assert.Contains(expected, Boxes(AddressOf form.ButtonLogin.PerformClick))
        form.Close()
    End Sub

    <Fact>
    Public Sub LoginNeedsAnAccountAndForceSbStartsReno32()
        ' The exe does not exist, but with ForceSB the launcher still starts a client, and that
        ' client's window appears under "FakeWorl". Port 1 only makes the client's game connection
        ' fail.
        FakeWorld("missing.exe", 200, "worldname=FakeWorld" & vbLf & "serveraddr=127.0.0.1" & vbLf & "loginport=1")
        Dim form = LogInAs(Host(), "ForceSB=True")
        ' An empty password stops the login with a request for login information.
        form.TextBoxPW.Text = String.Empty
        Assert.Contains("Login Information Needed", Boxes(AddressOf form.ButtonLogin.PerformClick))
        form.TextBoxPW.Text = "secret"
        form.ButtonLogin.PerformClick()
        Assert.True(WaitFor(Function() Title("FakeWorl") = "DravoVia - FakeWorld"))
        form.Close()
        EndClients()
    End Sub

    <Fact>
    Public Sub WebsocketWorldRelaysThroughWstunnelUntilTheLauncherCloses()
        Dim form = LogInAs(Peer(), "Min=False")
        form.ComboBoxWorlds.SelectedIndex = 1
        Assert.Contains("Warning..", Boxes(AddressOf form.ButtonLogin.PerformClick))
        Dim login = File.ReadAllText(TempIv)
        ' The login file now points the client at the local tunnel port on localhost and uses that
        ' port as both loginport and rpcport.
        Dim port = CInt(Text.RegularExpressions.Regex.Match(login, "loginport=(\d+)").Groups(1).Value)
        Assert.Contains("serveraddr=localhost", login)
        Assert.Contains("rpcport=" & port, login)
        Using game As New TcpClient("127.0.0.1", port)
            Dim writer As New StreamWriter(game.GetStream()) With {.AutoFlush = True}
            writer.WriteLine("ping")
            Assert.EndsWith("got: ping", New StreamReader(game.GetStream()).ReadLine())
        End Using
        ' A second login shows no box and keeps the same tunnel port.
        Assert.Equal(String.Empty, Boxes(AddressOf form.ButtonLogin.PerformClick))
        Assert.Contains("loginport=" & port, File.ReadAllText(TempIv))
        form.useLocalProxy.Checked = True
        form.localProxyPort.Text = "40000"
        ' With a local proxy on a fixed port, that port goes into the login file instead.
        Assert.Equal(String.Empty, Boxes(AddressOf form.ButtonLogin.PerformClick))
        Assert.Contains("loginport=40000", File.ReadAllText(TempIv))
        form.Close()
        ' Closing the launcher ends the tunnel, so the port stops accepting connections.
        Assert.True(WaitFor(Function() Not Listening(port)))
        EndClients()
    End Sub

    <Fact>
    Public Sub WebsocketWorldReportsAProxyThatDoesNotRun()
        FakeWorld("reno32.exe|w", 200, "worldname=FakeWorld" & vbLf & "serveraddr=127.0.0.1" & vbLf & "loginport=1" & vbLf & "wsurl=nowhere")
        Dim form = LogInAs(Host())
        form.DontHideProxy.Checked = True
        Dim seen = Boxes(AddressOf form.ButtonLogin.PerformClick)
        ' DontHideProxy shows the proxy arguments, built from serveraddr, loginport and wsurl.
        Assert.Matches("proxy params: -L \d+:127\.0\.0\.1:1 nowhere", seen)
        Assert.Contains("Proxy: Proxy process unexpectedly terminated on launch", seen)
        Dim wstunnel = Path.Combine(Application.StartupPath, "wstunnel")
        ' With wstunnel moved away, starting it fails. Finally puts the file back so later tests
        ' can still find it.
        File.Move(wstunnel, wstunnel & ".away")
        Try
            Assert.Contains("Application Message: Error starting wstunnel; is it in the same folder?", Boxes(AddressOf form.ButtonLogin.PerformClick))
        Finally
            File.Move(wstunnel & ".away", wstunnel)
        End Try
        form.Close()
    End Sub
End Class
