Partial Class frmFileDialog
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Das Windows Form Design verwendet diese Prozedur.
    'Hinweis: Der Code innerhalb der Prozedur kann mit
    'dem Windows Form Designer modifiziert werden. Alle
    'anderen Bearbeitungen sollten Sie vermeiden. 
    'Verwenden Sie nicht den Code-Editor, um die Routine
    'zu modifizieren.
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents cbFilter As System.Windows.Forms.ComboBox
    Friend WithEvents LbFilename As System.Windows.Forms.Label
    Friend WithEvents LbFiletype As System.Windows.Forms.Label
    Friend WithEvents LbFile As System.Windows.Forms.Label
    Friend WithEvents cmdFileOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdFileOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.cbFilter = New System.Windows.Forms.ComboBox
        Me.LbFilename = New System.Windows.Forms.Label
        Me.LbFiletype = New System.Windows.Forms.Label
        Me.LbFile = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdFileOK
        '
        Me.cmdFileOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdFileOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdFileOK.Location = New System.Drawing.Point(320, 272)
        Me.cmdFileOK.Name = "cmdFileOK"
        Me.cmdFileOK.Size = New System.Drawing.Size(112, 24)
        Me.cmdFileOK.TabIndex = 0
        Me.cmdFileOK.Text = "Öffnen"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(320, 304)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(112, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Abbrechen"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(80, 272)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(224, 20)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = ""
        '
        'ListView1
        '
        Me.ListView1.Location = New System.Drawing.Point(16, 24)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(416, 232)
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 3
        Me.ListView1.View = System.Windows.Forms.View.List
        '
        'cbFilter
        '
        Me.cbFilter.ItemHeight = 13
        Me.cbFilter.Location = New System.Drawing.Point(80, 304)
        Me.cbFilter.Name = "cbFilter"
        Me.cbFilter.Size = New System.Drawing.Size(224, 21)
        Me.cbFilter.TabIndex = 4
        '
        'LbFilename
        '
        Me.LbFilename.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LbFilename.Location = New System.Drawing.Point(0, 272)
        Me.LbFilename.Name = "LbFilename"
        Me.LbFilename.Size = New System.Drawing.Size(72, 24)
        Me.LbFilename.TabIndex = 5
        Me.LbFilename.Text = "Dateiname"
        Me.LbFilename.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LbFiletype
        '
        Me.LbFiletype.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LbFiletype.Location = New System.Drawing.Point(8, 304)
        Me.LbFiletype.Name = "LbFiletype"
        Me.LbFiletype.Size = New System.Drawing.Size(64, 24)
        Me.LbFiletype.TabIndex = 6
        Me.LbFiletype.Text = "Dateityp"
        Me.LbFiletype.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LbFile
        '
        Me.LbFile.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LbFile.Location = New System.Drawing.Point(16, 8)
        Me.LbFile.Name = "LbFile"
        Me.LbFile.Size = New System.Drawing.Size(416, 16)
        Me.LbFile.TabIndex = 7
        '
        'FileDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(450, 344)
        Me.Controls.Add(Me.LbFile)
        Me.Controls.Add(Me.LbFiletype)
        Me.Controls.Add(Me.LbFilename)
        Me.Controls.Add(Me.cbFilter)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdFileOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FileDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FileDialog"
        Me.ResumeLayout(False)

    End Sub

End Class
