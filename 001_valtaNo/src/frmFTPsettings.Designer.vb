Partial Class frmFTPSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents cmdAddSite As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteSite As System.Windows.Forms.Button
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lbServername As System.Windows.Forms.Label
    Friend WithEvents lbPath As System.Windows.Forms.Label
    Friend WithEvents lbUsername As System.Windows.Forms.Label
    Friend WithEvents lbPort As System.Windows.Forms.Label
    Friend WithEvents lbDescription As System.Windows.Forms.Label
    Friend WithEvents lbPassword As System.Windows.Forms.Label
    Friend WithEvents cmd_Test As System.Windows.Forms.Button

    'Die Dispose-Methode des Formulars überschreibt, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Kann mit dem Windows Form-Designer geändert werden. Verwenden Sie nicht den Code-Editor zur Bearbeitung.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtHost = New System.Windows.Forms.TextBox
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.txtUser = New System.Windows.Forms.TextBox
        Me.lbServername = New System.Windows.Forms.Label
        Me.lbPath = New System.Windows.Forms.Label
        Me.lbUsername = New System.Windows.Forms.Label
        Me.lbPort = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.lbDescription = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.cmdAddSite = New System.Windows.Forms.Button
        Me.cmdDeleteSite = New System.Windows.Forms.Button
        Me.lbPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.cmd_Test = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(16, 16)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(152, 277)
        Me.ListBox1.TabIndex = 1
        '
        'cmdOK
        '
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(40, 344)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(112, 24)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(200, 344)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(112, 24)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Abbrechen"
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(184, 80)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(152, 20)
        Me.txtHost.TabIndex = 3
        Me.txtHost.Text = ""
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(184, 176)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(152, 20)
        Me.txtPath.TabIndex = 5
        Me.txtPath.Text = ""
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(184, 224)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(152, 20)
        Me.txtUser.TabIndex = 6
        Me.txtUser.Text = ""
        '
        'lbServername
        '
        Me.lbServername.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbServername.Location = New System.Drawing.Point(184, 64)
        Me.lbServername.Name = "lbServername"
        Me.lbServername.Size = New System.Drawing.Size(80, 16)
        Me.lbServername.TabIndex = 9
        Me.lbServername.Text = "Servername"
        '
        'lbPath
        '
        Me.lbPath.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbPath.Location = New System.Drawing.Point(184, 160)
        Me.lbPath.Name = "lbPath"
        Me.lbPath.Size = New System.Drawing.Size(80, 16)
        Me.lbPath.TabIndex = 10
        Me.lbPath.Text = "Pfad"
        '
        'lbUsername
        '
        Me.lbUsername.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbUsername.Location = New System.Drawing.Point(184, 208)
        Me.lbUsername.Name = "lbUsername"
        Me.lbUsername.Size = New System.Drawing.Size(80, 16)
        Me.lbUsername.TabIndex = 11
        Me.lbUsername.Text = "Benutzername"
        '
        'lbPort
        '
        Me.lbPort.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbPort.Location = New System.Drawing.Point(184, 112)
        Me.lbPort.Name = "lbPort"
        Me.lbPort.Size = New System.Drawing.Size(80, 16)
        Me.lbPort.TabIndex = 13
        Me.lbPort.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(184, 128)
        Me.txtPort.MaxLength = 10
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(152, 20)
        Me.txtPort.TabIndex = 4
        Me.txtPort.Text = "21"
        '
        'lbDescription
        '
        Me.lbDescription.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbDescription.Location = New System.Drawing.Point(184, 16)
        Me.lbDescription.Name = "lbDescription"
        Me.lbDescription.Size = New System.Drawing.Size(80, 16)
        Me.lbDescription.TabIndex = 15
        Me.lbDescription.Text = "Beschreibung"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(184, 32)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(152, 20)
        Me.txtDescription.TabIndex = 2
        Me.txtDescription.Text = ""
        '
        'cmdAddSite
        '
        Me.cmdAddSite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdAddSite.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdAddSite.Location = New System.Drawing.Point(32, 304)
        Me.cmdAddSite.Name = "cmdAddSite"
        Me.cmdAddSite.Size = New System.Drawing.Size(64, 24)
        Me.cmdAddSite.TabIndex = 16
        Me.cmdAddSite.Text = "Neu"
        '
        'cmdDeleteSite
        '
        Me.cmdDeleteSite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdDeleteSite.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdDeleteSite.Location = New System.Drawing.Point(120, 304)
        Me.cmdDeleteSite.Name = "cmdDeleteSite"
        Me.cmdDeleteSite.Size = New System.Drawing.Size(64, 24)
        Me.cmdDeleteSite.TabIndex = 17
        Me.cmdDeleteSite.Text = "Löschen"
        '
        'lbPassword
        '
        Me.lbPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbPassword.Location = New System.Drawing.Point(184, 256)
        Me.lbPassword.Name = "lbPassword"
        Me.lbPassword.Size = New System.Drawing.Size(80, 16)
        Me.lbPassword.TabIndex = 19
        Me.lbPassword.Text = "Passwort"
        '
        'txtPassword
        '
        Me.txtPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtPassword.Location = New System.Drawing.Point(184, 272)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(152, 20)
        Me.txtPassword.TabIndex = 7
        Me.txtPassword.Text = ""
        '
        'cmd_Test
        '
        Me.cmd_Test.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmd_Test.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmd_Test.Location = New System.Drawing.Point(208, 304)
        Me.cmd_Test.Name = "cmd_Test"
        Me.cmd_Test.Size = New System.Drawing.Size(112, 24)
        Me.cmd_Test.TabIndex = 20
        Me.cmd_Test.Text = "Verbindung testen"
        '
        'frmFTPSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(352, 376)
        Me.Controls.Add(Me.cmd_Test)
        Me.Controls.Add(Me.lbPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.cmdDeleteSite)
        Me.Controls.Add(Me.cmdAddSite)
        Me.Controls.Add(Me.lbDescription)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lbPort)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lbUsername)
        Me.Controls.Add(Me.lbPath)
        Me.Controls.Add(Me.lbServername)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.txtHost)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ListBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFTPSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FTP Einstellungen"
        Me.ResumeLayout(False)

    End Sub
End Class
