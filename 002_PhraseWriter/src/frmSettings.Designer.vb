Option Explicit On 

Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdTreeFile As System.Windows.Forms.Button
    Friend WithEvents txtTreeFile As System.Windows.Forms.TextBox
    Friend WithEvents txtCodegen As System.Windows.Forms.TextBox
    Friend WithEvents cmdCodegen As System.Windows.Forms.Button
    Private WithEvents txtShortcut As valtaNo.ShortCutTextBox
    Friend WithEvents chkAutostart As System.Windows.Forms.CheckBox
    Friend WithEvents chkTooltip As System.Windows.Forms.CheckBox
    Friend WithEvents cmbLanguage As valtaNo.LanguageComboBox
    Friend WithEvents lbTreefile As System.Windows.Forms.Label
    Friend WithEvents lbCodegen As System.Windows.Forms.Label
    Friend WithEvents lbShortcut As System.Windows.Forms.Label
    Friend WithEvents lbLanguage As System.Windows.Forms.Label
    Friend WithEvents chkAddFormatTxt As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lbTreefile = New System.Windows.Forms.Label()
        Me.txtTreeFile = New System.Windows.Forms.TextBox()
        Me.cmdTreeFile = New System.Windows.Forms.Button()
        Me.txtCodegen = New System.Windows.Forms.TextBox()
        Me.cmdCodegen = New System.Windows.Forms.Button()
        Me.lbCodegen = New System.Windows.Forms.Label()
        Me.txtShortcut = New valtaNo.ShortCutTextBox()
        Me.lbShortcut = New System.Windows.Forms.Label()
        Me.chkAutostart = New System.Windows.Forms.CheckBox()
        Me.chkTooltip = New System.Windows.Forms.CheckBox()
        Me.cmbLanguage = New valtaNo.LanguageComboBox()
        Me.lbLanguage = New System.Windows.Forms.Label()
        Me.chkAddFormatTxt = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(104, 240)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(96, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(232, 240)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Abbrechen"
        '
        'lbTreefile
        '
        Me.lbTreefile.Location = New System.Drawing.Point(0, 19)
        Me.lbTreefile.Name = "lbTreefile"
        Me.lbTreefile.Size = New System.Drawing.Size(136, 16)
        Me.lbTreefile.TabIndex = 2
        Me.lbTreefile.Text = "Datei für Textbausteine:"
        Me.lbTreefile.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'txtTreeFile
        '
        Me.txtTreeFile.Location = New System.Drawing.Point(144, 17)
        Me.txtTreeFile.Name = "txtTreeFile"
        Me.txtTreeFile.Size = New System.Drawing.Size(248, 20)
        Me.txtTreeFile.TabIndex = 3
        Me.txtTreeFile.Text = ""
        '
        'cmdTreeFile
        '
        Me.cmdTreeFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdTreeFile.Location = New System.Drawing.Point(400, 15)
        Me.cmdTreeFile.Name = "cmdTreeFile"
        Me.cmdTreeFile.Size = New System.Drawing.Size(24, 24)
        Me.cmdTreeFile.TabIndex = 4
        Me.cmdTreeFile.Text = "..."
        '
        'txtCodegen
        '
        Me.txtCodegen.Location = New System.Drawing.Point(144, 111)
        Me.txtCodegen.Name = "txtCodegen"
        Me.txtCodegen.Size = New System.Drawing.Size(248, 20)
        Me.txtCodegen.TabIndex = 5
        Me.txtCodegen.Text = ""
        Me.txtCodegen.Visible = False
        '
        'cmdCodegen
        '
        Me.cmdCodegen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCodegen.Location = New System.Drawing.Point(400, 112)
        Me.cmdCodegen.Name = "cmdCodegen"
        Me.cmdCodegen.Size = New System.Drawing.Size(24, 24)
        Me.cmdCodegen.TabIndex = 6
        Me.cmdCodegen.Text = "..."
        Me.cmdCodegen.Visible = False
        '
        'lbCodegen
        '
        Me.lbCodegen.Location = New System.Drawing.Point(8, 112)
        Me.lbCodegen.Name = "lbCodegen"
        Me.lbCodegen.Size = New System.Drawing.Size(128, 16)
        Me.lbCodegen.TabIndex = 7
        Me.lbCodegen.Text = "Codegen.txt:"
        Me.lbCodegen.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbCodegen.Visible = False
        '
        'txtShortcut
        '
        Me.txtShortcut.KeyCode = CType(0, System.Windows.Forms.Keys)
        Me.txtShortcut.Location = New System.Drawing.Point(144, 48)
        Me.txtShortcut.Modifiers = CType(0, System.Windows.Forms.Keys)
        Me.txtShortcut.Name = "txtShortcut"
        Me.txtShortcut.Size = New System.Drawing.Size(248, 20)
        Me.txtShortcut.TabIndex = 8
        Me.txtShortcut.Text = ""
        '
        'lbShortcut
        '
        Me.lbShortcut.Location = New System.Drawing.Point(16, 47)
        Me.lbShortcut.Name = "lbShortcut"
        Me.lbShortcut.Size = New System.Drawing.Size(120, 16)
        Me.lbShortcut.TabIndex = 9
        Me.lbShortcut.Text = "Tastenkürzel:"
        Me.lbShortcut.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAutostart
        '
        Me.chkAutostart.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkAutostart.Location = New System.Drawing.Point(144, 144)
        Me.chkAutostart.Name = "chkAutostart"
        Me.chkAutostart.Size = New System.Drawing.Size(256, 16)
        Me.chkAutostart.TabIndex = 10
        Me.chkAutostart.Text = "Dieses Programm mit Windows starten"
        '
        'chkTooltip
        '
        Me.chkTooltip.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkTooltip.Location = New System.Drawing.Point(144, 176)
        Me.chkTooltip.Name = "chkTooltip"
        Me.chkTooltip.Size = New System.Drawing.Size(256, 16)
        Me.chkTooltip.TabIndex = 11
        Me.chkTooltip.Text = "Tooltip anzeigen"
        '
        'cmbLanguage
        '
        Me.cmbLanguage.DisplayMember = "LangDisplay"
        Me.cmbLanguage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.Location = New System.Drawing.Point(144, 79)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.PreferredUICulture = Nothing
        Me.cmbLanguage.Size = New System.Drawing.Size(248, 21)
        Me.cmbLanguage.TabIndex = 12
        Me.cmbLanguage.UserUICultures = New String() {"de", "en"}
        Me.cmbLanguage.ValueMember = "LangValue"
        '
        'lbLanguage
        '
        Me.lbLanguage.Location = New System.Drawing.Point(8, 80)
        Me.lbLanguage.Name = "lbLanguage"
        Me.lbLanguage.Size = New System.Drawing.Size(128, 16)
        Me.lbLanguage.TabIndex = 13
        Me.lbLanguage.Text = "Sprache:"
        Me.lbLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAddFormatTxt
        '
        Me.chkAddFormatTxt.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkAddFormatTxt.Location = New System.Drawing.Point(144, 208)
        Me.chkAddFormatTxt.Name = "chkAddFormatTxt"
        Me.chkAddFormatTxt.Size = New System.Drawing.Size(256, 16)
        Me.chkAddFormatTxt.TabIndex = 14
        Me.chkAddFormatTxt.Text = "Formatierten Text einfügen"
        '
        'frmSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(434, 272)
        Me.Controls.Add(Me.chkAddFormatTxt)
        Me.Controls.Add(Me.lbLanguage)
        Me.Controls.Add(Me.cmbLanguage)
        Me.Controls.Add(Me.chkTooltip)
        Me.Controls.Add(Me.chkAutostart)
        Me.Controls.Add(Me.lbShortcut)
        Me.Controls.Add(Me.txtShortcut)
        Me.Controls.Add(Me.txtCodegen)
        Me.Controls.Add(Me.txtTreeFile)
        Me.Controls.Add(Me.lbCodegen)
        Me.Controls.Add(Me.cmdCodegen)
        Me.Controls.Add(Me.cmdTreeFile)
        Me.Controls.Add(Me.lbTreefile)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Einstellungen"
        Me.ResumeLayout(False)

    End Sub

End Class
