''' <summary>
''' One small form that opens valtaNo's dialogs and calls that neither program uses; results are
''' shown in the box at the bottom.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' One classFTP serves every FTP button: Connect opens it through the connect dialog, and the
    ''' file and status dialogs reuse the same instance; its error event is wired once in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly ftp As New classFTP
    Private ReadOnly output As New TextBox With {.Multiline = True, .Dock = DockStyle.Bottom, .Height = 120, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly buttons As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
    Private ReadOnly tree As New TreeView With {.Width = 150, .Height = 60}

    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "valtaNo example"
        ClientSize = New Size(640, 360)
        ' Settings must be initialised before the window-list button runs, because that button
        ' reads IgnoreWindow and stores the settings through AppSettings.
        AppSettings.Initialize(IO.Path.Combine(Application.StartupPath, "example.cfg"))
        AddHandler ErrorLog.DllError, Sub(msg) Report("Error: " & msg)
        AddHandler ftp.OnErrorMsg, Sub(msg) Report("FTP: " & msg)
        ' Call New ... calls a method on a new object without keeping it in a variable.
        Add("FTP sites", Sub() Call New frmFTPSettings().ShowDialog())
        Add("FTP download", AddressOf FtpDownload)
        Add("FTP upload", AddressOf FtpUpload)
        Add("HTTP favourites", Sub() Call New frmhttpfav().ShowDialog())
        Add("HTTP download", Sub()
                                 Dim frm As New frmgethttp
                                 If frm.ShowDialog() = DialogResult.OK Then Report("Downloaded " & frm.DownloadedFile)
                             End Sub)
        Add("Open file", Sub() LocalFile("open"))
        Add("Save file", Sub() LocalFile("save"))
        Add("Window list", Sub()
                               Call New frmWindowList().ShowDialog()
                               ' Once the window list closes, the current IgnoreWindow value is
                               ' reported and AppSettings.Store writes the settings to
                               ' example.cfg.
                               Report("IgnoreWindow=" & AppSettings.GetOption("IgnoreWindow", "")) : AppSettings.Store()
                           End Sub)
        Add("Helpers", AddressOf Helpers)
        Dim combo As New ImageComboBox With {.Width = 150}
        combo.Items.Add(New ComboBoxIconItem("Open", DivFunctions.GetvaltaNoIcon("open.ico")))
        combo.Items.Add(New ComboBoxIconItem("Save", DivFunctions.GetvaltaNoIcon("save.ico")))
        Dim shortcut As New ShortCutTextBox With {.Width = 150}
        ' Each change to the shortcut box's text is reported as it happens.
        AddHandler shortcut.TextChanged, Sub() Report("Shortcut: " & shortcut.Text)
        buttons.Controls.AddRange(New Control() {combo, shortcut, tree})
        ' The tree gets one root with one child; Helpers saves it to a file and reads it back.
        tree.Nodes.Add("Root").Nodes.Add("Child")
        Controls.Add(buttons)
        Controls.Add(output)
    End Sub

    Private Sub Add(ByVal text As String, ByVal click As Action)
        Dim b As New Button With {.Text = text, .Width = 120}
        ' The lambda adapts the parameterless Action to the Click event's signature.
        AddHandler b.Click, Sub() click()
        buttons.Controls.Add(b)
    End Sub

    Private Sub Report(ByVal text As String)
        output.AppendText(text & vbCrLf)
    End Sub

    ''' <summary>
    ''' Success is read from ftp.Connected after the dialog closes, not from the dialog's result.
    ''' </summary>
    Private Function Connect(ByVal type As String) As Boolean
        Call New frmFTPConnect With {.MyFTP = ftp, .ConnectionType = type}.ShowDialog()
        Return ftp.Connected
    End Function

    Private Sub FtpDownload()
        If Not Connect("download") Then Exit Sub
        ' Filter holds patterns separated by "|", and FilterName is the label shown for them; a
        ' typed name without an extension gets the first pattern's extension.
        Dim pick As New frmFileDialog With {.FtpConnection = ftp, .DialogType = "ftp", .Filter = "*.txt|*.bin", .FilterName = "*.txt, *.bin", .DialogName = "Download"}
        If pick.ShowDialog() = DialogResult.OK Then
            ' The download lands in the startup folder under the remote file's name.
            Dim local As String = IO.Path.Combine(Application.StartupPath, pick.FileName)
            Dim status As New frmFTPStatus With {.FtpConnection = ftp, .ConnectionType = "download", .FTPFile = pick.FileName, .LocalFile = local}
            ' The status dialog's result is reported in front of the path, for example "OK: "
            ' followed by the local path.
            Report(status.ShowDialog().ToString() & ": " & local)
        End If
    End Sub

    Private Sub FtpUpload()
        Dim dlg As New OpenFileDialog
        ' The local file is chosen first; because of OrElse, cancelling that choice skips the
        ' connect dialog.
        If dlg.ShowDialog() <> DialogResult.OK OrElse Not Connect("upload") Then Exit Sub
        ' No remote name is set for an upload; the tests show the file arriving in the server
        ' folder under its local name.
        Dim status As New frmFTPStatus With {.FtpConnection = ftp, .ConnectionType = "upload", .LocalFile = dlg.FileName}
        Report(status.ShowDialog().ToString() & ": uploaded " & dlg.FileName)
    End Sub

    Private Sub LocalFile(ByVal type As String)
        ' The same word, "open" or "save", serves as both the dialog type and its title.
        Dim dlg As New frmFileDialog With {.DialogType = type, .Path = Application.StartupPath, .Filter = "*.cfg|*.xml", .FilterName = "Settings", .DialogName = type}
        If dlg.ShowDialog() = DialogResult.OK Then Report(type & ": " & dlg.FileName)
    End Sub

    Private Sub Helpers()
        Dim exe As String = Application.ExecutablePath
        Dim dir As String = Application.StartupPath
        Report("MD5 " & DivFunctions.GetMD5Hash(exe))
        ' Here the base folder contains the target, two levels down.
        Report("Relative: " & DivFunctions.GetRelativePath("C:\dirA", "C:\dirA\dirB\fileC"))
        ' The report shows whether applying the same key a second time gives back the text.
        Dim secret As String = DivFunctions.VernamCode("geheim", "zfnshdvm")
        Report("Vernam back: " & DivFunctions.VernamCode(secret, "zfnshdvm"))
        Dim key As String = ""
        ' The key starts empty and is filled by Rsa_Encrypt through its second argument;
        ' Rsa_Decrypt is then given only that key.
        DivFunctions.Rsa_Encrypt("user name", key)
        Report("RSA back: " & DivFunctions.Rsa_Decrypt(key))
        ' The link file is read back as text, and its line feeds become spaces so the result fits
        ' on one report line.
        Report("Link: " & Link.CreateLink(exe, IO.Path.Combine(dir, "example.lnk"), "minimize") & " " & IO.File.ReadAllText(IO.Path.Combine(dir, "example.lnk")).Replace(vbLf, " "))
        ' The saved tree is read into a fresh TreeView, so Nodes(0) is the "Root" node written
        ' here.
        MyTreeViewFunc.SaveTreeView(IO.Path.Combine(dir, "tree.bin"), tree)
        Dim copy As New TreeView
        MyTreeViewFunc.ReadTreeView(IO.Path.Combine(dir, "tree.bin"), copy)
        Report("Tree read back: " & copy.Nodes.Count & " node(s), first " & copy.Nodes(0).Text)
    End Sub
End Class
