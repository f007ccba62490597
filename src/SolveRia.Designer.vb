<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SolveRia
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SolveRia))
        Me.ComboBoxWorlds = New System.Windows.Forms.ComboBox()
        Me.ButtonLogin = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboLogins = New System.Windows.Forms.ComboBox()
        Me.TextBoxPW = New System.Windows.Forms.TextBox()
        Me.ButtonDel = New System.Windows.Forms.Button()
        Me.ListBoxUN = New System.Windows.Forms.ListBox()
        Me.ListBoxPW = New System.Windows.Forms.ListBox()
        Me.CheckHidePassword = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMin = New System.Windows.Forms.CheckBox()
        Me.CheckBoxForceSB = New System.Windows.Forms.CheckBox()
        Me.ListBoxWorld = New System.Windows.Forms.ListBox()
        Me.ShowAdvanced = New System.Windows.Forms.CheckBox()
        Me.DontHideProxy = New System.Windows.Forms.CheckBox()
        Me.useLocalProxy = New System.Windows.Forms.CheckBox()
        Me.localProxyPort = New System.Windows.Forms.TextBox()
        Me.allowMultiple = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.webhost = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ComboBoxWorlds
        '
        Me.ComboBoxWorlds.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxWorlds.Enabled = False
        Me.ComboBoxWorlds.FormattingEnabled = True
        Me.ComboBoxWorlds.Items.AddRange(New Object() {"No Active Worlds"})
        Me.ComboBoxWorlds.Location = New System.Drawing.Point(97, 92)
        Me.ComboBoxWorlds.Margin = New System.Windows.Forms.Padding(4)
        Me.ComboBoxWorlds.Name = "ComboBoxWorlds"
        Me.ComboBoxWorlds.Size = New System.Drawing.Size(264, 24)
        Me.ComboBoxWorlds.TabIndex = 3
        '
        'ButtonLogin
        '
        Me.ButtonLogin.Location = New System.Drawing.Point(16, 129)
        Me.ButtonLogin.Margin = New System.Windows.Forms.Padding(4)
        Me.ButtonLogin.Name = "ButtonLogin"
        Me.ButtonLogin.Size = New System.Drawing.Size(407, 50)
        Me.ButtonLogin.TabIndex = 4
        Me.ButtonLogin.Text = "DravoVia Login"
        Me.ButtonLogin.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 64)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Password"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 32)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 17)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Username"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 96)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 17)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "World"
        '
        'ComboLogins
        '
        Me.ComboLogins.FormattingEnabled = True
        Me.ComboLogins.Location = New System.Drawing.Point(97, 28)
        Me.ComboLogins.Margin = New System.Windows.Forms.Padding(4)
        Me.ComboLogins.Name = "ComboLogins"
        Me.ComboLogins.Size = New System.Drawing.Size(264, 24)
        Me.ComboLogins.TabIndex = 0
        '
        'TextBoxPW
        '
        Me.TextBoxPW.Location = New System.Drawing.Point(97, 60)
        Me.TextBoxPW.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBoxPW.Name = "TextBoxPW"
        Me.TextBoxPW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPW.Size = New System.Drawing.Size(188, 22)
        Me.TextBoxPW.TabIndex = 1
        Me.TextBoxPW.UseSystemPasswordChar = True
        '
        'ButtonDel
        '
        Me.ButtonDel.Location = New System.Drawing.Point(371, 26)
        Me.ButtonDel.Margin = New System.Windows.Forms.Padding(4)
        Me.ButtonDel.Name = "ButtonDel"
        Me.ButtonDel.Size = New System.Drawing.Size(52, 92)
        Me.ButtonDel.TabIndex = 5
        Me.ButtonDel.Text = "DEL"
        Me.ToolTip1.SetToolTip(Me.ButtonDel, "Delete current username/password combination")
        Me.ButtonDel.UseVisualStyleBackColor = True
        '
        'ListBoxUN
        '
        Me.ListBoxUN.FormattingEnabled = True
        Me.ListBoxUN.ItemHeight = 16
        Me.ListBoxUN.Location = New System.Drawing.Point(567, 26)
        Me.ListBoxUN.Margin = New System.Windows.Forms.Padding(4)
        Me.ListBoxUN.Name = "ListBoxUN"
        Me.ListBoxUN.Size = New System.Drawing.Size(159, 116)
        Me.ListBoxUN.TabIndex = 30
        '
        'ListBoxPW
        '
        Me.ListBoxPW.FormattingEnabled = True
        Me.ListBoxPW.ItemHeight = 16
        Me.ListBoxPW.Location = New System.Drawing.Point(735, 26)
        Me.ListBoxPW.Margin = New System.Windows.Forms.Padding(4)
        Me.ListBoxPW.Name = "ListBoxPW"
        Me.ListBoxPW.Size = New System.Drawing.Size(159, 116)
        Me.ListBoxPW.TabIndex = 31
        '
        'CheckHidePassword
        '
        Me.CheckHidePassword.AutoSize = True
        Me.CheckHidePassword.Checked = True
        Me.CheckHidePassword.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckHidePassword.Location = New System.Drawing.Point(295, 63)
        Me.CheckHidePassword.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckHidePassword.Name = "CheckHidePassword"
        Me.CheckHidePassword.Size = New System.Drawing.Size(59, 21)
        Me.CheckHidePassword.TabIndex = 2
        Me.CheckHidePassword.Text = "Hide"
        Me.CheckHidePassword.UseVisualStyleBackColor = True
        '
        'CheckBoxMin
        '
        Me.CheckBoxMin.AutoSize = True
        Me.CheckBoxMin.Checked = True
        Me.CheckBoxMin.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxMin.Location = New System.Drawing.Point(293, 187)
        Me.CheckBoxMin.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBoxMin.Name = "CheckBoxMin"
        Me.CheckBoxMin.Size = New System.Drawing.Size(146, 21)
        Me.CheckBoxMin.TabIndex = 32
        Me.CheckBoxMin.Text = "Minimize On Login"
        Me.CheckBoxMin.UseVisualStyleBackColor = True
        '
        'CheckBoxForceSB
        '
        Me.CheckBoxForceSB.AutoSize = True
        Me.CheckBoxForceSB.Location = New System.Drawing.Point(161, 187)
        Me.CheckBoxForceSB.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBoxForceSB.Name = "CheckBoxForceSB"
        Me.CheckBoxForceSB.Size = New System.Drawing.Size(88, 21)
        Me.CheckBoxForceSB.TabIndex = 33
        Me.CheckBoxForceSB.Text = "Force SB"
        Me.CheckBoxForceSB.UseVisualStyleBackColor = True
        Me.CheckBoxForceSB.Visible = False
        '
        'ListBoxWorld
        '
        Me.ListBoxWorld.FormattingEnabled = True
        Me.ListBoxWorld.ItemHeight = 16
        Me.ListBoxWorld.Location = New System.Drawing.Point(903, 26)
        Me.ListBoxWorld.Margin = New System.Windows.Forms.Padding(4)
        Me.ListBoxWorld.Name = "ListBoxWorld"
        Me.ListBoxWorld.Size = New System.Drawing.Size(159, 116)
        Me.ListBoxWorld.TabIndex = 34
        '
        'ShowAdvanced
        '
        Me.ShowAdvanced.AutoSize = True
        Me.ShowAdvanced.Location = New System.Drawing.Point(19, 187)
        Me.ShowAdvanced.Name = "ShowAdvanced"
        Me.ShowAdvanced.Size = New System.Drawing.Size(93, 21)
        Me.ShowAdvanced.TabIndex = 35
        Me.ShowAdvanced.Text = "Advanced"
        Me.ShowAdvanced.UseVisualStyleBackColor = True
        Me.ShowAdvanced.Visible = False
        '
        'DontHideProxy
        '
        Me.DontHideProxy.AutoSize = True
        Me.DontHideProxy.Location = New System.Drawing.Point(19, 238)
        Me.DontHideProxy.Name = "DontHideProxy"
        Me.DontHideProxy.Size = New System.Drawing.Size(138, 21)
        Me.DontHideProxy.TabIndex = 36
        Me.DontHideProxy.Text = "DoNotHide Proxy"
        Me.DontHideProxy.UseVisualStyleBackColor = True
        '
        'useLocalProxy
        '
        Me.useLocalProxy.AutoSize = True
        Me.useLocalProxy.Location = New System.Drawing.Point(19, 266)
        Me.useLocalProxy.Name = "useLocalProxy"
        Me.useLocalProxy.Size = New System.Drawing.Size(163, 21)
        Me.useLocalProxy.TabIndex = 37
        Me.useLocalProxy.Text = "Use local proxy, port:"
        Me.useLocalProxy.UseVisualStyleBackColor = True
        '
        'localProxyPort
        '
        Me.localProxyPort.Enabled = False
        Me.localProxyPort.Location = New System.Drawing.Point(189, 266)
        Me.localProxyPort.Name = "localProxyPort"
        Me.localProxyPort.Size = New System.Drawing.Size(100, 22)
        Me.localProxyPort.TabIndex = 38
        Me.localProxyPort.Text = "40000"
        '
        'allowMultiple
        '
        Me.allowMultiple.AutoSize = True
        Me.allowMultiple.Location = New System.Drawing.Point(189, 238)
        Me.allowMultiple.Name = "allowMultiple"
        Me.allowMultiple.Size = New System.Drawing.Size(185, 21)
        Me.allowMultiple.TabIndex = 39
        Me.allowMultiple.Text = "Allow Multiple Launchers"
        Me.allowMultiple.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(308, 266)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(115, 23)
        Me.ButtonSave.TabIndex = 40
        Me.ButtonSave.Text = "Save Changes"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'webhost
        '
        Me.webhost.Location = New System.Drawing.Point(86, 300)
        Me.webhost.Name = "webhost"
        Me.webhost.Size = New System.Drawing.Size(336, 22)
        Me.webhost.TabIndex = 41
        Me.webhost.Text = "https://dravovia.example"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 300)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 17)
        Me.Label4.TabIndex = 42
        Me.Label4.Text = "Webhost"
        '
        'SolveRia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(457, 332)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.webhost)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.allowMultiple)
        Me.Controls.Add(Me.localProxyPort)
        Me.Controls.Add(Me.useLocalProxy)
        Me.Controls.Add(Me.DontHideProxy)
        Me.Controls.Add(Me.ShowAdvanced)
        Me.Controls.Add(Me.ListBoxWorld)
        Me.Controls.Add(Me.CheckBoxForceSB)
        Me.Controls.Add(Me.CheckBoxMin)
        Me.Controls.Add(Me.CheckHidePassword)
        Me.Controls.Add(Me.ListBoxPW)
        Me.Controls.Add(Me.ListBoxUN)
        Me.Controls.Add(Me.ButtonDel)
        Me.Controls.Add(Me.TextBoxPW)
        Me.Controls.Add(Me.ComboLogins)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonLogin)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ComboBoxWorlds)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "SolveRia"
        Me.Text = "DravoVia Login"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboBoxWorlds As ComboBox
    Friend WithEvents ButtonLogin As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ComboLogins As ComboBox
    Friend WithEvents TextBoxPW As TextBox
    Friend WithEvents ButtonDel As Button
    Friend WithEvents ListBoxUN As ListBox
    Friend WithEvents ListBoxPW As ListBox
    Friend WithEvents CheckHidePassword As CheckBox
    Friend WithEvents CheckBoxMin As CheckBox
    Friend WithEvents CheckBoxForceSB As CheckBox
    Friend WithEvents ListBoxWorld As ListBox
    Friend WithEvents ShowAdvanced As CheckBox
    Friend WithEvents DontHideProxy As CheckBox
    Friend WithEvents useLocalProxy As CheckBox
    Friend WithEvents localProxyPort As TextBox
    Friend WithEvents allowMultiple As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ButtonSave As Button
    Friend WithEvents webhost As TextBox
    Friend WithEvents Label4 As Label
End Class
