' Start, saved accounts and settings (the launcher on its own, with the test's web host).
Public Class LauncherTests
    ''' <summary>
    ''' Each line reads "name|login url|exe|flags". Nothing here logs in through port 1, and
    ''' LoginTests treats the flag "w" as a websocket world.
    ''' </summary>
    Private Shared ReadOnly TwoWorlds As String = "Alpha|http://127.0.0.1:1/login.php|reno32.exe|" & vbLf & "Beta|http://127.0.0.1:1/login.php|reno32.exe|w"
    ''' <summary>
    ''' Accounts are numbered from 0, with UNn, PWn and Worldn kept together per account.
    ''' </summary>
    Private Shared ReadOnly TwoAccounts() As String = {"[ACCOUNTS]", "UN0=anna", "PW0=pw-anna", "World0=Beta", "UN1=bob", "PW1=pw-bob", "World1=Alpha"}

    <Fact>
    Public Sub StartListsWorldsAndRestoresAccountsAndSettings()
        Worlds = TwoWorlds
        ' The settings and account lines together make one ini, with [SETTINGS] followed by
        ' [ACCOUNTS].
        Dim form = Open(Settings(Host(), {"Min=False", "ForceSB=True", "LocalProxy=True", "LocalProxyPort=41234"}.Concat(TwoAccounts).ToArray()))
        Assert.Equal("DravoVia Login Version 2.5.9", form.Text)
        ' The launcher adds its version as the v query value when it asks for the world list.
        Assert.Equal("/worlds2.php?v=2.5.9", LastUrl)
        Assert.Equal({"Alpha", "Beta"}, form.ComboBoxWorlds.Items.Cast(Of String)())
        Assert.Equal({"anna", "bob"}, form.ComboLogins.Items.Cast(Of String)())
        ' The first saved account is chosen at start, so anna's password and her world, Beta, are
        ' filled in.
        Assert.Equal("pw-anna", form.TextBoxPW.Text)
        Assert.Equal("Beta", form.ComboBoxWorlds.Text)
        Assert.False(form.CheckBoxMin.Checked)
        ' ForceSB set in the ini shows the box at once; otherwise it stays hidden until Ctrl+T is
        ' pressed.
        Assert.True(form.CheckBoxForceSB.Checked AndAlso form.CheckBoxForceSB.Visible)
        Assert.True(form.allowMultiple.Checked)
        Assert.True(form.useLocalProxy.Checked)
        Assert.Equal("41234", form.localProxyPort.Text)
        form.Close()
    End Sub

    <Theory>
    <InlineData(Nothing, "Please Report This Error")>
    <InlineData("*** Down for maintenance ***", "DravoVia Login: *** Down for maintenance ***")>
    <InlineData("no worlds today", "DravoVia Login: There was a problem retrieving available worlds")>
    Public Sub StartReportsWorldListProblems(reply As String, expected As String)
        Worlds = reply
        Dim form As SolveRia = Nothing
        ' The form is assigned inside the action, so boxes shown while it is built are caught. A
        ' null reply uses a free port with no listener, which makes the world list request fail.
        Assert.Contains(expected, Boxes(Sub() form = Open(Settings(If(reply Is Nothing, "http://127.0.0.1:" & FreePort(), Host())))))
        form.ComboLogins.Text = "player"
        form.TextBoxPW.Text = "secret"
        ' With no worlds loaded, logging in fails before any request is sent.
        Assert.Contains("The server did not give us proper login information.", Boxes(AddressOf form.ButtonLogin.PerformClick))
        form.Close()
    End Sub

    <Fact>
    Public Sub SavedAccountsFillOnPickAndDelRemovesThem()
        Worlds = TwoWorlds
        Dim form = Open(Settings(Host(), TwoAccounts))
        ' Picking bob fills his password and his saved world, Alpha.
        form.ComboLogins.SelectedIndex = 1
        Assert.Equal("pw-bob", form.TextBoxPW.Text)
        Assert.Equal("Alpha", form.ComboBoxWorlds.Text)
        form.ButtonDel.PerformClick()
        Assert.Equal({"anna"}, form.ComboLogins.Items.Cast(Of String)())
        Assert.Contains("UN0=anna", File.ReadAllText(IniPath))
        ' After Del, no line for bob remains in the rewritten ini; anna's lines stay.
        Assert.DoesNotContain("bob", File.ReadAllText(IniPath))
        form.Close()
    End Sub

    <Fact>
    Public Sub HideMasksAndUnmasksThePassword()
        Worlds = TwoWorlds
        Dim form = Open(Settings(Host()))
        Press(form.CheckHidePassword, "OnClick", EventArgs.Empty)
        Assert.False(form.TextBoxPW.UseSystemPasswordChar)
        ' ChrW(0) as PasswordChar means no mask character at all.
        Assert.Equal(ChrW(0), form.TextBoxPW.PasswordChar)
        Press(form.CheckHidePassword, "OnClick", EventArgs.Empty)
        Assert.True(form.TextBoxPW.UseSystemPasswordChar)
        form.Close()
    End Sub

    <Fact>
    Public Sub HiddenAndAdvancedOptionsAreSavedAndRestored()
        Worlds = TwoWorlds
        Dim form = Open(Settings(Host()))
        ' Ctrl+T on the worlds list reveals the hidden ForceSB box and the advanced options.
        Press(form.ComboBoxWorlds, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.T))
        Assert.True(form.CheckBoxForceSB.Visible AndAlso form.ShowAdvanced.Visible)
        form.ShowAdvanced.Checked = True
        Assert.Equal(310, form.Height)
        form.useLocalProxy.Checked = True
        Assert.True(form.localProxyPort.Enabled)
        form.CheckBoxMin.Checked = False
        form.CheckBoxForceSB.Checked = True
        form.localProxyPort.Text = "41000"
        form.ButtonSave.PerformClick()
        ' The equality is exact, so Save writes only the SETTINGS section, in this key order, with
        ' Webhost last.
        Assert.Equal({"[SETTINGS]", "Min=False", "ForceSB=True", "AllowMultiple=True", "LocalProxy=True", "LocalProxyPort=41000", "Webhost=" & Host()}, File.ReadAllLines(IniPath))
        ' The port is changed after Save; reopening shows 41001, so closing the form saves the
        ' setting too.
        form.localProxyPort.Text = "41001"
        form.Close()
        Dim again = Open(Nothing)
        Assert.False(again.CheckBoxMin.Checked)
        Assert.True(again.CheckBoxForceSB.Checked)
        Assert.Equal("41001", again.localProxyPort.Text)
        again.Close()
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub AllowMultipleKeepsASecondLauncherOpen(allow As Boolean)
        Worlds = TwoWorlds
        Dim held As New Threading.ManualResetEvent(False)
        Dim done As New Threading.ManualResetEvent(False)
        Dim other As New Threading.Thread(
            Sub()
                ' Another thread holds a mutex named after the product before the form starts, as
                ' a running launcher would. The mutex is released on the same thread because only
                ' its owner may release it.
                Dim mutex As New Threading.Mutex(False, Application.ProductName)
                mutex.WaitOne()
                held.Set()
                done.WaitOne()
                mutex.ReleaseMutex()
            End Sub)
        other.Start()
        ' Waiting here makes sure the mutex is held before the form is created.
        held.WaitOne()
        File.WriteAllText(IniPath, Settings(Host()).Replace("AllowMultiple=True", "AllowMultiple=" & allow.ToString()))
        Dim form As New SolveRia()
        Dim stayedOpen As Boolean = False
        ' Application.Run gives the form its own message loop. After 1.5 s the timer records
        ' whether the form is still shown and closes it, which ends Run.
        Using timer As New Timer With {.Interval = 1500}
            AddHandler timer.Tick, Sub()
                                       stayedOpen = form.Visible
                                       form.Close()
                                   End Sub
            timer.Start()
            Application.Run(form)
        End Using
        done.Set()
        ' With AllowMultiple off, the second launcher does not stay visible while the mutex is
        ' held.
        Assert.Equal(allow, stayedOpen)
    End Sub
End Class
