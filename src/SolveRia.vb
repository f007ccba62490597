Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices

Public Class SolveRia

    ''' <summary>
    ''' debug sends temp.iv to the startup folder instead of the temp path; debugmessages gates the
    ''' console output of print_debug.
    ''' </summary>
    Private ReadOnly debug As Boolean = False
    Private ReadOnly debugmessages As Boolean = False

    Private ReadOnly bw As New BackgroundWorker
    ''' <summary>
    ''' LogInAccount sets both fields before the worker starts: worldname is the name the server
    ''' sent, newworldname is the suffixed window class bw_DoWork searches for.
    ''' </summary>
    Private worldname As String = String.Empty
    Private newworldname As String = String.Empty

    Private ReadOnly version As String = "2.5.9"
    Private ReadOnly theINIFile As String = Application.StartupPath & "\aalogin.ini"
    ''' <summary>
    ''' Each entry is a pipe-separated record from the worlds list: display name, login page URL,
    ''' client executable, then optional flags where a "w" marks a websocket world.
    ''' </summary>
    Dim worlds() As String = {}
    Dim theMutex As Threading.Mutex
    ''' <summary>
    ''' Holds at most one tunnel process per world, keyed by the worlds combo text and reused across
    ''' logins; proxyports stores the local port of each one, and both dictionaries gain and lose
    ''' the same key together.
    ''' </summary>
    Dim proxies As New Dictionary(Of String, Process)()
    Dim proxyports As New Dictionary(Of String, Integer)()
    Private ReadOnly proxyExe As String = "wstunnel"
    ''' <summary>
    ''' {1} receives "localport:server:serverport" and {0} the websocket URL from the login reply.
    ''' </summary>
    Private ReadOnly proxyparamfmt As String = "-L {1} {0}"

    Private Sub print_debug(debugmsg As String)
        If debugmessages = True Then Console.WriteLine(debugmsg)
    End Sub

    ''' <summary>
    ''' Uses the first eight characters of the server name as a window class and returns it
    ''' unchanged if no window of that class is open. Otherwise it cuts the base to six characters
    ''' and tries the suffixes 00 to 25 until one has no window. For example, if "ABCDEFGH" is taken
    ''' it tries "ABCDEF00", then "ABCDEF01". If all 26 are taken the result stays "ABCDEF25".
    ''' Substring throws on names shorter than eight characters.
    ''' </summary>
    Private Function GetCurrentWorld(inWorld As String) As String
        Dim result As String = String.Empty
        Dim basename As String = inWorld.Substring(0, 8)
        If FindWindow(basename, vbNullString) <> System.IntPtr.Zero Then
            If (basename.Length > 6) Then basename = basename.Substring(0, 6)
            For i = 0 To 25
                If i < 10 Then
                    result = basename & "0" & i.ToString()
                Else
                    result = basename & i.ToString()
                End If
                If FindWindow(result, vbNullString) = System.IntPtr.Zero Then Exit For
            Next
        Else
            result = basename
        End If

        Return result
    End Function

    Private Function IsInStartupFolder(exeName As String) As Boolean
        Try
            ' Normalising and appending one separator makes the prefix test match whole folder
            ' names. A name such as "..\x.exe" or an absolute path resolves outside the folder and
            ' gives False, and any path error also gives False.
            Dim baseDir As String = Path.GetFullPath(Application.StartupPath).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, exeName))
            Return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub CancelBW()
        If (bw.WorkerSupportsCancellation = True) Then
            bw.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and polls every 500 ms for a window whose class is newworldname,
    ''' for up to 50 tries (about 25 seconds).
    ''' </summary>
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        print_debug("dowork running checking for " + worldname + " " + newworldname)
        Dim wnd As IntPtr = FindWindow(newworldname, vbNullString)
        Dim count As Integer = 0
        ' The loop continues while fewer than 50 tries have been made and no window has been
        ' found.
        While (Not (count = 50 Or Not wnd = System.IntPtr.Zero))
            print_debug("dowork looped")
            System.Threading.Thread.Sleep(500)
            wnd = FindWindow(newworldname, vbNullString)
            count = count + 1
        End While
        If Not wnd = System.IntPtr.Zero Then
            print_debug("bw name change found and done")
            ' Titles longer than the 256-character buffer are truncated before the search.
            Dim sb As New System.Text.StringBuilder(256)
            GetWindowText(wnd, sb, sb.Capacity)
            Dim wn As String = sb.ToString()
            ' The title is expected to contain " - newworldname". Everything before that marker is
            ' kept, and the tail becomes the server's name, so "Client - ABCDEF01" becomes "Client
            ' - ABCDEFGH".
            Dim searchstring As String = " - " + newworldname
            If wn.Contains(searchstring) Then
                Dim ind As Integer = wn.IndexOf(searchstring)
                Dim newtext As String = wn.Substring(0, ind) + " - " + worldname
                SetWindowText(wnd, newtext)
            End If
        End If
        If count >= 10 Then
            print_debug("bw rename counter reached max")
        End If
    End Sub

    ''' <summary>
    ''' Only logs how the rename worker ended; nothing else depends on it.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Cancelled Then
            print_debug("rename bw cancelled")
        ElseIf (e.Error IsNot Nothing) Then
            print_debug("Rename bw error: " + e.Error.Message)
        Else
            print_debug("Rename bw completed")
        End If

    End Sub

    ''' <summary>
    ''' Posts the credentials and turns the reply into the client's temp.iv file. For websocket
    ''' worlds it starts or reuses a local tunnel first. It then launches the client and starts the
    ''' title-rename worker.
    ''' </summary>
    Private Sub LogInAccount()
        Dim fileloc As String
        If debug = False Then
            fileloc = System.IO.Path.GetTempPath
        Else
            fileloc = Application.StartupPath
        End If

        ' Runs before any network call, so a newly typed account is added to the lists and INI
        ' even if the login then fails.
        CheckNewLogin()

        ' When the selected index lies beyond `worlds`, for example the "No Active Worlds"
        ' placeholder with an empty array where UBound is -1, an empty string is split. That gives
        ' one field and fails the count check below.
        Dim wparams() As String = If(ComboBoxWorlds.SelectedIndex <= UBound(worlds), worlds(ComboBoxWorlds.SelectedIndex), String.Empty).Split("|")
        If (wparams.Count < 3) Then
            MsgBox("The server did not give us proper login information.", vbOKOnly Or vbCritical, "Login Server Problem")
            Exit Sub
        End If
        Dim loginpage As String = wparams(1)
        Dim sbexe As String = wparams(2)
        ' A fourth field containing "w" selects websocket mode.
        Dim isws As Boolean = wparams.Count > 3 AndAlso wparams(3).Contains("w")
        If (CheckBoxForceSB.Checked) Then sbexe = "reno32.exe"
        ' The executable name, whether from the server or forced, must resolve inside the startup
        ' folder before anything is sent.
        If (Not IsInStartupFolder(sbexe)) Then
            MsgBox("The server did not give us proper login information.", vbOKOnly Or vbCritical, "Login Server Problem")
            Exit Sub
        End If

        Try
            Dim request As HttpWebRequest = WebRequest.CreateHttp(loginpage)
            request.UserAgent = "DravoVia Login/" & version
            request.Headers("Pragma") = "no-cache"
            request.Headers("cache-control") = "max-age=0"
            request.Method = "POST"
            ' EscapeDataString encodes both values, so an "&" or "=" in a password becomes %26 or
            ' %3D and cannot split the form fields.
            Dim postData As String = "username=" + Uri.EscapeDataString(ComboLogins.Text) + "&password=" + Uri.EscapeDataString(TextBoxPW.Text) + "&action=Login"
            If (isws = True) Then postData = postData & "&ws=true"
            print_debug("URL: " & loginpage)
            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)
            request.ContentType = "application/x-www-form-urlencoded"
            ' The length is the UTF-8 byte count, which differs from the character count for
            ' non-ASCII input.
            request.ContentLength = data.Length

            Dim stream As Stream = request.GetRequestStream()
            stream.Write(data, 0, data.Length)
            stream.Close()

            Dim response = request.GetResponse()
            Dim reader = New StreamReader(response.GetResponseStream())

            Dim responseString As String = reader.ReadToEnd()
            response.Close()
            reader.Close()
            ' Any reply containing "Unable" is treated as a rejected login, and no file or process
            ' is created.
            If (responseString.Contains("Unable")) Then
                MessageBox.Show("Invalid Login", "Login Error")
                Exit Sub
            End If

            ' Becomes True when a new tunnel must be started: either none is registered for this
            ' world, or the registered one has exited and its entries were dropped. It stays False
            ' when the local proxy option is set or the world is not websocket.
            Dim removeproxy As Boolean = False
            Dim proxyHost As String = ComboBoxWorlds.Text
            If (useLocalProxy.Checked = False And isws = True) Then
                If (proxies.ContainsKey(proxyHost)) Then
                    If (proxies(proxyHost).HasExited) Then
                        proxies.Remove(proxyHost)
                        proxyports.Remove(proxyHost)
                        removeproxy = True
                    End If
                Else
                    removeproxy = True
                End If
            End If


            ' CRLF is normalised to LF first, so values never carry a trailing carriage return.
            Dim lines() As String = responseString.Replace(vbCr, "").Split(vbLf)

            Dim newloginfo As String = String.Empty
            Dim proxycmdargs As String = String.Empty
            Dim ProxyPort As Integer = 0
            Dim proxyServer As String = String.Empty
            Dim serverPort As Integer = 0
            Dim wsurl As String = String.Empty

            If (isws = True) Then
                ' Seeds Rnd from the system timer so successive launches pick different ports.
                Call Randomize()
                If (useLocalProxy.Checked = True) Then
                    ' Val returns 0 for non-numeric text, which then becomes the port written into
                    ' the file.
                    ProxyPort = Val(localProxyPort.Text)
                ElseIf (removeproxy = True) Then
                    ' Rnd lies in [0,1), so Int(48126 * Rnd) + 1024 yields a port from 1024 to
                    ' 49149.
                    ProxyPort = CInt(Int((48126 * Rnd())) + 1024)
                Else
                    ' Reuses the port of the tunnel still running for this world.
                    ProxyPort = proxyports(proxyHost)
                End If
            End If

            ' Copies every reply line, replacing the value when valset is set. worldname always
            ' gets the unique window class. In websocket mode serveraddr becomes localhost and
            ' both ports become the tunnel port, while the real address, login port and wsurl are
            ' kept for the tunnel arguments.
            For i As Integer = 0 To lines.Count - 1
                If (lines(i).Contains("=")) Then
                    Dim valset As String = String.Empty
                    ' Splits on the first "=" only, so values that themselves contain "=" survive
                    ' intact.
                    Dim halves() As String = lines(i).Split("=".ToCharArray(), 2)
                    Select Case halves(0)
                        Case "worldname"
                            worldname = halves(1)
                            newworldname = GetCurrentWorld(halves(1))
                            valset = newworldname
                            print_debug("looking for " + newworldname + " to rename to " + worldname)
                        Case "serveraddr"
                            proxyServer = halves(1)
                            If (isws = True) Then
                                valset = "localhost"
                            End If
                        Case "loginport"
                            serverPort = Val(halves(1))
                            If (isws = True) Then
                                valset = ProxyPort.ToString()
                            End If
                        Case "rpcport"
                            If (isws = True) Then
                                valset = ProxyPort.ToString()
                            End If
                        Case "wsurl"
                            wsurl = halves(1)
                    End Select
                    If (Not String.IsNullOrEmpty(valset)) Then
                        ' For example, "loginport=7000" with tunnel port 3000 is written as
                        ' "loginport=3000".
                        newloginfo = newloginfo + halves(0) & "=" & valset & Environment.NewLine
                    Else
                        newloginfo = newloginfo + lines(i) & Environment.NewLine
                    End If
                Else
                    newloginfo = newloginfo & lines(i) & Environment.NewLine
                End If
            Next

            ' A tunnel is started only for websocket replies that carry a wsurl and when no live
            ' tunnel exists; with the local proxy option the user supplies their own.
            If (isws = True And Not String.Equals(wsurl, String.Empty)) Then
                If (removeproxy = True) Then
                    ' With port 3000, server host and port 7000 this yields "3000:host:7000",
                    ' formatted as "-L 3000:host:7000 <wsurl>".
                    proxycmdargs = ProxyPort.ToString() & ":" & proxyServer & ":" & serverPort.ToString()
                    Dim proxyoptions As String = String.Format(proxyparamfmt, wsurl, proxycmdargs)

                    Try
                        MessageBox.Show("This connection uses a background proxy task. If you close this launcher, it will close that too, and you will be disconnected from DravoVia.  Please therefore leave it open whilst you are in-world.", "Warning..")
                        Dim proxyStartInfo As New ProcessStartInfo(Application.StartupPath + "\" + proxyExe, proxyoptions)
                        ' The window is hidden unless the user asked to see it, in which case the
                        ' arguments are shown instead.
                        If (DontHideProxy.Checked = False) Then
                            proxyStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                        Else
                            MessageBox.Show(proxyoptions, "proxy params")
                        End If
                        proxies.Add(proxyHost, Process.Start(proxyStartInfo))
                        ' The process is registered before the wait, so closing the form kills it.
                        ' WaitForExit(2000) returning True means it died within two seconds and
                        ' the login stops. The dead entry stays and is dropped on the next attempt
                        ' through the HasExited check.
                        proxyports.Add(proxyHost, ProxyPort)
                        ' do a little startup wait:
                        If (proxies(proxyHost).WaitForExit(2000)) Then
                            MessageBox.Show("Proxy process unexpectedly terminated on launch", "Proxy")
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ' Reached when the executable cannot be started from the startup folder,
                        ' and the client is not launched.
                        MessageBox.Show("Error starting " + proxyExe + "; is it in the same folder?", "Application Message")
                        Exit Sub
                    End Try

                End If
            End If

            Dim file As System.IO.StreamWriter
            ' Overwrites temp.iv on every login with the rewritten reply.
            file = My.Computer.FileSystem.OpenTextFileWriter(fileloc & "\temp.iv", False)
            file.Write(newloginfo)
            file.Close()

            Try
                ' The temp file path is the client's only argument.
                Process.Start(Application.StartupPath + "\" + sbexe, fileloc & "\temp.iv")
                ' A worker that is already polling is not restarted; it reads the worldname fields
                ' as this login just set them.
                If (bw.IsBusy <> True) Then
                    bw.RunWorkerAsync()
                End If
                If (CheckBoxMin.Checked = True) Then WindowState = FormWindowState.Minimized
            Catch ex As Exception
                MessageBox.Show("I need to be in the same directory as " & sbexe, "Application Message")
            End Try

        Catch e As WebException
            Dim [error] As String
            ' Only protocol errors carry an HTTP response; a few statuses map to short messages,
            ' and everything else shows the full exception text.
            If (e.Status = WebExceptionStatus.ProtocolError) Then
                Dim response = DirectCast(e.Response, HttpWebResponse)
                Console.WriteLine("HTTP Response Code: {0}", response.StatusCode.ToString())
                Select Case response.StatusCode
                    Case HttpStatusCode.Forbidden
                        [error] = "Forbidden - possible error with username/password"
                    Case HttpStatusCode.BadGateway
                        [error] = "Server Unavailable"
                    Case HttpStatusCode.InternalServerError
                        [error] = "Server failure"
                    Case Else
                        [error] = "Please Report This Error: " & vbNewLine & e.ToString
                End Select
                response.Close()
            Else
                [error] = "Please Report This Error: " & vbNewLine & e.ToString
            End If
            MessageBox.Show([error], "Login Error")
        End Try

    End Sub

    Private Sub SolveRia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Starts at the compact height; the advanced toggle enlarges it.
        Me.Size = New Size(351, 217)

        bw.WorkerSupportsCancellation = True
        AddHandler bw.DoWork, AddressOf bw_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted

        ComboBoxWorlds.SelectedIndex = 0
        FixTLS()
        SetVersionTitle()

        ' The first pass only restores the web host, which GetWorlds needs. The second pass loads
        ' accounts after the worlds combo is filled, so each saved world can be matched there.
        INILoad(False)
        GetWorlds()
        INILoad(True)

        If (allowMultiple.Checked = False) Then
            ' A named mutex keyed on the product name allows one instance. If another process owns
            ' it, WaitOne(0) fails at once and this instance exits. The field keeps the mutex
            ' alive for the life of the form.
            theMutex = New Threading.Mutex(False, Application.ProductName)
            If theMutex.WaitOne(0, False) = False Then
                Application.ExitThread()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub FixTLS()
        System.Net.ServicePointManager.Expect100Continue = True
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        ' This second assignment replaces the first, so the final setting enables all four listed
        ' protocols.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12 Or SecurityProtocolType.Ssl3
    End Sub

    Private Sub SetVersionTitle()
        Me.Text = Me.Text & " Version " & version
    End Sub

    ''' <summary>
    ''' Builds a fresh INI and saves it over the file. Accounts are numbered UN0/PW0/World0 upward,
    ''' and empty values are stored as "EMPTY". Min is always written, while ForceSB, AllowMultiple
    ''' and LocalProxy appear only when on, so an absent key reads back as off.
    ''' </summary>
    Private Sub WriteINI()
        Dim MyIni As New IniFile()

        If Not ListBoxUN.Items.Count = 0 Then
            Dim un As String
            Dim pw As String
            Dim ww As String
            For i As Integer = 0 To ListBoxUN.Items.Count - 1
                un = ListBoxUN.Items(i)
                pw = ListBoxPW.Items(i)
                ww = ListBoxWorld.Items(i)
                If (String.Equals(un, String.Empty)) Then un = "EMPTY"
                If (String.Equals(pw, String.Empty)) Then pw = "EMPTY"
                If (String.Equals(ww, String.Empty)) Then ww = "EMPTY"
                MyIni.AddSection("ACCOUNTS").AddKey("UN" & i.ToString()).Value = un
                MyIni.AddSection("ACCOUNTS").AddKey("PW" & i.ToString()).Value = pw
                MyIni.AddSection("ACCOUNTS").AddKey("World" & i.ToString()).Value = ww
            Next
        End If
        If (CheckBoxMin.Checked = True) Then
            MyIni.AddSection("SETTINGS").AddKey("Min").Value = "True"
        Else
            MyIni.AddSection("SETTINGS").AddKey("Min").Value = "False"
        End If
        If (CheckBoxForceSB.Visible = True And CheckBoxForceSB.Checked = True) Then
            MyIni.AddSection("SETTINGS").AddKey("ForceSB").Value = "True"
        End If
        If (allowMultiple.Checked = True) Then
            MyIni.AddSection("SETTINGS").AddKey("AllowMultiple").Value = "True"
        End If
        If (useLocalProxy.Checked = True) Then
            MyIni.AddSection("SETTINGS").AddKey("LocalProxy").Value = "True"
            MyIni.AddSection("SETTINGS").AddKey("LocalProxyPort").Value = Int(Val(localProxyPort.Text))
        End If
        MyIni.AddSection("SETTINGS").AddKey("Webhost").Value = webhost.Text
        MyIni.Save(theINIFile)
    End Sub

    ''' <summary>
    ''' Clears the three list boxes whenever the file exists. With full False it restores only the
    ''' web host. With full True it also reads numbered accounts until a UN key comes back empty,
    ''' keeping an entry only when all three values are non-empty, then restores the checkboxes.
    ''' </summary>
    Private Sub INILoad(full As Boolean)
        Dim MyIni As New IniFile()
        Dim IniReadValue As String
        If System.IO.File.Exists(theINIFile) = True Then
            ListBoxUN.Items.Clear()
            ListBoxPW.Items.Clear()
            ListBoxWorld.Items.Clear()
            MyIni.Load(theINIFile, False)
            If (full) Then
                Dim i As Integer = 0
                Dim un As String
                Do
                    un = MyIni.GetKeyValue("ACCOUNTS", "UN" & i.ToString())
                    Dim pw As String = MyIni.GetKeyValue("ACCOUNTS", "PW" & i.ToString())
                    Dim ww As String = MyIni.GetKeyValue("ACCOUNTS", "World" & i.ToString())
                    If (un.Length > 0 AndAlso pw.Length > 0 AndAlso ww.Length > 0) Then
                        ListBoxUN.Items.Add(un)
                        ListBoxPW.Items.Add(pw)
                        ListBoxWorld.Items.Add(ww)
                    End If
                    i = i + 1
                Loop Until (un Is String.Empty)
                FillComboFromLists()
                If ComboLogins.Items.Count > 0 Then ComboLogins.SelectedIndex = 0
                Dim min As String = MyIni.GetKeyValue("SETTINGS", "Min")
                ' A missing Min key defaults to minimising.
                If (String.Equals(min, "True") Or String.Equals(min, String.Empty)) Then
                    CheckBoxMin.Checked = True
                Else
                    CheckBoxMin.Checked = False
                End If
                If (String.Equals(MyIni.GetKeyValue("SETTINGS", "ForceSB"), "True")) Then
                    CheckBoxForceSB.Checked = True
                    CheckBoxForceSB.Visible = True
                Else
                    CheckBoxForceSB.Checked = False
                End If
                If (String.Equals(MyIni.GetKeyValue("SETTINGS", "AllowMultiple"), "True")) Then
                    allowMultiple.Checked = True
                End If
                If (String.Equals(MyIni.GetKeyValue("SETTINGS", "LocalProxy"), "True")) Then
                    useLocalProxy.Checked = True
                    localProxyPort.Text = MyIni.GetKeyValue("SETTINGS", "LocalProxyPort")
                End If

            End If
            IniReadValue = MyIni.GetKeyValue("SETTINGS", "Webhost")
            If IniReadValue = "" Then
                ' An empty or missing Webhost falls back to the built-in address.
                webhost.Text = "https://dravovia.example/"
            Else
                webhost.Text = IniReadValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the login combo in list order, so combo index i equals list index i, which the
    ''' selection handler relies on. It then shows the first account's password and world, falling
    ''' back to world 0 if that world is not listed.
    ''' </summary>
    Private Sub FillComboFromLists()
        ComboLogins.Items.Clear()
        ComboLogins.Text = String.Empty
        TextBoxPW.Text = String.Empty
        For i As Integer = 0 To ListBoxUN.Items.Count - 1
            ComboLogins.Items.Add(ListBoxUN.Items(i))
        Next i
        If ComboLogins.Items.Count > 0 Then
            TextBoxPW.Text = ListBoxPW.Items(0).ToString()
            Dim showIndex As Integer = ComboBoxWorlds.FindStringExact(ListBoxWorld.Items(0))
            If showIndex > -1 Then
                ComboBoxWorlds.SelectedIndex = showIndex
            Else
                ComboBoxWorlds.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub ButtonLogin_Click(sender As Object, e As EventArgs) Handles ButtonLogin.Click
        ' Both username and password are required here; the world selection is checked later in
        ' LogInAccount.
        If ComboLogins.Text.Length = 0 Or TextBoxPW.Text.Length = 0 Then
            MsgBox("You need to put in login information and pick a world to login to.", vbOKOnly Or vbCritical, "Login Information Needed")
            Exit Sub
        Else
            LogInAccount()
        End If
    End Sub

    Private Sub SolveRia_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter on the form, the login combo or the password box all start a login.
        If (e.KeyChar = ChrW(Keys.Return)) Then
            Call ButtonLogin_Click(Me, System.EventArgs.Empty)
        End If
    End Sub


    ''' <summary>
    ''' Adds the first pipe field of each record in order, so combo index i matches worlds(i) for
    ''' LogInAccount. If no worlds are listed, a placeholder entry is added instead. It then selects
    ''' the first saved account's world, or index 0.
    ''' </summary>
    Private Sub FillWorldCombo()
        ComboBoxWorlds.Items.Clear()
        Dim parts() As String
        Dim i As Integer
        For i = 0 To UBound(worlds)
            parts = worlds(i).Split("|")
            If parts.Count > 0 Then
                ComboBoxWorlds.Items.Add(parts(0))
            End If
        Next
        If ComboBoxWorlds.Items.Count > 0 Then
            ComboBoxWorlds.Enabled = True
        Else
            ComboBoxWorlds.Enabled = True
            ComboBoxWorlds.Items.Add("No Active Worlds")
        End If
        If ListBoxWorld.Items.Count > 0 Then
            Dim showIndex As Integer = ComboBoxWorlds.FindStringExact(ListBoxWorld.Items(0))
            If showIndex > -1 Then
                ComboBoxWorlds.SelectedIndex = showIndex
            Else
                ComboBoxWorlds.SelectedIndex = 0
            End If
        Else
            ComboBoxWorlds.SelectedIndex = 0
        End If
    End Sub

    Private Sub GetWorlds()
        Try
            ' The client version is sent in the query string and in the User-Agent header.
            Dim request As HttpWebRequest = WebRequest.CreateHttp(webhost.Text & "/worlds2.php?v=" & version)
            request.UserAgent = "DravoVia Login/" & version
            request.Headers("Pragma") = "no-cache"
            request.Headers("cache-control") = "max-age=0"
            Dim response = request.GetResponse()
            Dim reader = New StreamReader(response.GetResponseStream())

            Dim result As String = reader.ReadToEnd()
            reader.Close()
            response.Close()

            ' A reply containing "***" is treated as a message to show the user, not as a world
            ' list.
            If result.Contains("***") Then
                MsgBox(result, MsgBoxStyle.Exclamation, "DravoVia Login")
            Else

                ' Both CR and LF split lines, and empty entries are dropped, so CRLF replies give
                ' no blank records.
                Dim newworlds() As String = result.Split(New String() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)

                ' The list is accepted only if the first record contains a pipe; otherwise the
                ' previous `worlds` is kept.
                If (newworlds.Count > 0 AndAlso newworlds(0).Contains("|")) Then
                    worlds = newworlds
                    FillWorldCombo()
                Else
                    MsgBox("There was a problem retrieving available worlds", MsgBoxStyle.Exclamation, "DravoVia Login")
                End If


            End If

        Catch ex As Exception
            ComboBoxWorlds.Enabled = True
            MsgBox("Please Report This Error: " & vbNewLine & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every stored entry whose user, password and world all match the current fields, then
    ''' saves and refreshes.
    ''' </summary>
    Private Sub ButtonDel_Click(sender As Object, e As EventArgs) Handles ButtonDel.Click
        If ComboLogins.Text.Length > 0 Then
            Dim indexes As New List(Of Integer)
            For i As Integer = 0 To ListBoxUN.Items.Count - 1
                If Object.Equals(ListBoxUN.Items(i), ComboLogins.Text) AndAlso Object.Equals(ListBoxPW.Items(i), TextBoxPW.Text) AndAlso Object.Equals(ListBoxWorld.Items(i), ComboBoxWorlds.Text) Then
                    indexes.Add(i)
                    print_debug("Added " & ListBoxUN.Items(i) & " " & ListBoxWorld.Items(i) & " Index " & i)
                End If
            Next
            ' Removal runs from the highest index down, so earlier removals don't shift later
            ' ones; matches at 1 and 3 are removed as 3, then 1.
            For i As Integer = indexes.Count - 1 To 0 Step -1
                ListBoxUN.Items.RemoveAt(indexes(i))
                ListBoxPW.Items.RemoveAt(indexes(i))
                ListBoxWorld.Items.RemoveAt(indexes(i))
            Next
            If indexes.Count > 0 Then
                WriteINI()
                FillComboFromLists()
                If ComboLogins.Items.Count > 0 Then ComboLogins.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub ComboLogins_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboLogins.SelectedIndexChanged
        ' Uses the combo index directly as the list index, relying on FillComboFromLists adding
        ' accounts in list order.
        TextBoxPW.Text = ListBoxPW.Items(ComboLogins.SelectedIndex)
        Dim selWorld As String = ListBoxWorld.Items(ComboLogins.SelectedIndex)
        Dim showIndex As Integer = ComboBoxWorlds.FindStringExact(selWorld)
        If showIndex > -1 Then
            ComboBoxWorlds.SelectedIndex = showIndex
        Else
            ComboBoxWorlds.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Appends the current user, password and world as a new entry only if no exact triple already
    ''' exists. It saves, rebuilds the combo and selects the new last item, which refills the
    ''' password and world through the selection handler.
    ''' </summary>
    Private Sub CheckNewLogin()

        Dim containsit As Boolean = False
        For i As Integer = 0 To ListBoxUN.Items.Count - 1
            If Object.Equals(ListBoxUN.Items(i), ComboLogins.Text) AndAlso Object.Equals(ListBoxPW.Items(i), TextBoxPW.Text) AndAlso Object.Equals(ListBoxWorld.Items(i), ComboBoxWorlds.Text) Then
                containsit = True
            End If
        Next
        If containsit = False Then
            ListBoxUN.Items.Add(ComboLogins.Text)
            ListBoxPW.Items.Add(TextBoxPW.Text)
            ListBoxWorld.Items.Add(ComboBoxWorlds.Text)
            WriteINI()
            FillComboFromLists()
            ComboLogins.SelectedIndex = ComboLogins.Items.Count - 1
        End If
    End Sub

    Private Sub CheckHidePassword_CheckStateChanged(sender As Object, e As EventArgs) Handles CheckHidePassword.CheckStateChanged
        If CheckHidePassword.Checked = False Then
            TextBoxPW.UseSystemPasswordChar = False
            ' ChrW(0) as PasswordChar shows the text unmasked.
            TextBoxPW.PasswordChar = ChrW(0)
        Else
            TextBoxPW.UseSystemPasswordChar = True
            TextBoxPW.PasswordChar = "*"
        End If
    End Sub

    Private Sub ComboLogins_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboLogins.KeyPress
        If (e.KeyChar = ChrW(Keys.Return)) Then
            Call ButtonLogin_Click(Me, System.EventArgs.Empty)
        End If
    End Sub

    Private Sub TextBoxPW_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxPW.KeyPress
        If (e.KeyChar = ChrW(Keys.Return)) Then
            Call ButtonLogin_Click(Me, System.EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Saves settings and kills every tunnel still running, so any connected client loses its
    ''' tunnel when the launcher closes.
    ''' </summary>
    Private Sub SolveRia_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        WriteINI()
        For Each kvp As KeyValuePair(Of String, Process) In proxies
            Dim p As Process = kvp.Value
            If Not p.HasExited Then
                p.Kill()
            End If
        Next
    End Sub

    Private Sub ComboBoxWorlds_KeyDown(sender As Object, e As KeyEventArgs) Handles ComboBoxWorlds.KeyDown
        ' Ctrl+T in the worlds combo reveals the force-executable checkbox and the advanced
        ' toggle.
        If ((e.KeyCode And Keys.KeyCode) = Keys.T AndAlso e.Modifiers = Keys.Control) Then
            CheckBoxForceSB.Visible = True
            ShowAdvanced.Visible = True
        End If
    End Sub

    Private Sub ShowAdvanced_CheckedChanged(sender As Object, e As EventArgs) Handles ShowAdvanced.CheckedChanged
        If (ShowAdvanced.Checked) Then
            ' Advanced mode enlarges the form to expose the extra settings.
            Me.Size = New Size(351, 310)
        Else
            Me.Size = New Size(351, 217)
        End If
    End Sub

    Private Sub useLocalProxy_CheckedChanged(sender As Object, e As EventArgs) Handles useLocalProxy.CheckedChanged
        localProxyPort.Enabled = useLocalProxy.Checked
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        WriteINI()
    End Sub

    ''' <summary>
    ''' Called with a class name and a null title, so windows are matched by class alone.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow")>
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Both title calls use the ANSI entry points, so text is converted through the system code
    ''' page.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowTextA")>
    Private Shared Function SetWindowText(ByVal hwnd As IntPtr, ByVal windowName As String) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="GetWindowTextA")>
    Private Shared Function GetWindowText(ByVal hwnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer
    End Function
End Class
