Partial Class frmgethttp
    Inherits System.Windows.Forms.Form

    'Überschreibungen löschen die Form-Liste.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents CBoxUrl As System.Windows.Forms.ComboBox
    Friend WithEvents LbHttpInfo As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdDownload = New System.Windows.Forms.Button
        Me.CBoxUrl = New System.Windows.Forms.ComboBox
        Me.LbHttpInfo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ProgressBar1.Location = New System.Drawing.Point(18, 88)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(256, 16)
        Me.ProgressBar1.TabIndex = 0
        Me.ProgressBar1.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCancel.Location = New System.Drawing.Point(162, 112)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(112, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Abbrechen"
        '
        'cmdDownload
        '
        Me.cmdDownload.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdDownload.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdDownload.Location = New System.Drawing.Point(18, 112)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(120, 24)
        Me.cmdDownload.TabIndex = 3
        Me.cmdDownload.Text = "Download"
        '
        'CBoxUrl
        '
        Me.CBoxUrl.ItemHeight = 13
        Me.CBoxUrl.Location = New System.Drawing.Point(18, 16)
        Me.CBoxUrl.Name = "CBoxUrl"
        Me.CBoxUrl.Size = New System.Drawing.Size(256, 21)
        Me.CBoxUrl.TabIndex = 4
        '
        'LbHttpInfo
        '
        Me.LbHttpInfo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LbHttpInfo.Location = New System.Drawing.Point(18, 48)
        Me.LbHttpInfo.Name = "LbHttpInfo"
        Me.LbHttpInfo.Size = New System.Drawing.Size(256, 32)
        Me.LbHttpInfo.TabIndex = 5
        '
        'frmgethttp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 144)
        Me.Controls.Add(Me.LbHttpInfo)
        Me.Controls.Add(Me.CBoxUrl)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ProgressBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmgethttp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Http Download"
        Me.ResumeLayout(False)

    End Sub

End Class
