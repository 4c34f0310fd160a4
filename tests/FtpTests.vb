''' <summary>
''' Tests classFTP and its dialogs against a live local FTP server, checking what reaches the
''' server's folder, the local disk and the OnErrorMsg event. xUnit creates the FtpServer fixture
''' once for the class and passes it to every test's constructor, so all tests share one server,
''' root folder and port. Files one test writes there stay for the next. Connected logs in as the
''' fixture's user, and each test builds its own classFTP. The settings test instead goes through
''' the saved-site dialogs, whose file lives in the startup folder.
''' </summary>
Public Class FtpTests
    Implements IClassFixture(Of FtpServer)
    Private ReadOnly server As FtpServer

    Public Sub New(ByVal server As FtpServer)
        Me.server = server
    End Sub

    ''' <summary>
    ''' The login is asserted rather than returned as a failure, so a test stops here when the
    ''' server cannot be reached.
    ''' </summary>
    Private Function Connected() As classFTP
        Dim ftp As New classFTP
        Assert.True(ftp.Connect("127.0.0.1", "tester", "secret", "", server.Port))
        Return ftp
    End Function

    <Fact>
    Public Sub DownloadThroughStatusDialog()
        ' The array's upper bound is 20000, so it holds 20001 bytes; seed 1 gives the same
        ' contents on every run.
        Dim data(20000) As Byte
        Call New Random(1).NextBytes(data)
        File.WriteAllBytes(Path.Combine(server.Root, "down.bin"), data)
        Dim ftp As classFTP = Connected()
        ' Single requires exactly one listed entry named down.bin, and its Size must equal the
        ' 20001 bytes written.
        Dim listed = ftp.Files.Cast(Of classFTP.classFileAttb)().Single(Function(f) f.Filename = "down.bin")
        Assert.Equal(data.Length, CInt(listed.Size))
        Dim local As String = Path.Combine(NewFolder(), "down.bin")
        ' The status dialog is given the connection, the direction, the remote name and the local
        ' path before it is shown, and it must close with OK.
        Using frm As New frmFTPStatus With {.FtpConnection = ftp, .ConnectionType = "download", .FTPFile = "down.bin", .LocalFile = local}
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
        End Using
        Assert.Equal(data, File.ReadAllBytes(local))
    End Sub

    <Fact>
    Public Sub UploadThroughStatusDialog()
        Dim local As String = Path.Combine(NewFolder(), "up.txt")
        File.WriteAllText(local, New String("x"c, 10000))
        ' "Upload" is capitalised here and "download" is not; both must work. With no remote name
        ' set, the file is expected in the server root as up.txt.
        Using frm As New frmFTPStatus With {.FtpConnection = Connected(), .ConnectionType = "Upload", .LocalFile = local}
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
        End Using
        Assert.Equal(File.ReadAllText(local), File.ReadAllText(Path.Combine(server.Root, "up.txt")))
    End Sub

    <Fact>
    Public Sub WrongPasswordAndMissingFileReachOnErrorMsg()
        Dim errors As New List(Of String)
        Dim ftp As New classFTP
        AddHandler ftp.OnErrorMsg, Sub(msg) errors.Add(msg)
        ' A refused login must return False, leave Connected False and raise OnErrorMsg exactly
        ' once.
        Assert.False(ftp.Connect("127.0.0.1", "tester", "wrong", "", server.Port))
        Assert.False(ftp.Connected)
        Assert.Single(errors)
        Assert.True(ftp.Connect("127.0.0.1", "tester", "secret", "", server.Port))
        ' Asking for a name the server lacks throws nothing here; it only adds a second error
        ' message.
        ftp.DownloadFile("missing.bin", Path.Combine(NewFolder(), "x"), 5000)
        Assert.Equal(2, errors.Count)
    End Sub

    <Fact>
    Public Sub SitesSavedBySettingsAreReadBackByConnectWhichConnectsToTheFirst()
        ' The file is deleted first so the site added below is the only one saved, and therefore
        ' the first.
        Dim favFile As String = Path.Combine(Application.StartupPath, "ftpfav.cfg")
        File.Delete(favFile)
        Using frm As New frmFTPSettings
            frm.Show()
            For Each pair In {({"txtDescription", "Local"}), ({"txtHost", "127.0.0.1"}), ({"txtPort", CStr(server.Port)}), ({"txtUser", "tester"}), ({"txtPassword", "secret"})}
                Dim box As TextBox = Ctl(Of TextBox)(frm, pair(0))
                box.Text = pair(1)
                ' Setting Text in code does not reach the bound source until validation;
                ' WriteValue pushes it now, so cmdAddSite sees the values.
                box.DataBindings(0).WriteValue()
            Next
            Ctl(Of Button)(frm, "cmdAddSite").PerformClick()
            Ctl(Of Button)(frm, "cmdOK").PerformClick()
        End Using
        ' The password must not appear as typed in the file, yet the connect dialog shows it again
        ' below, so it is stored in a form the program can read back.
        Assert.DoesNotContain("secret", File.ReadAllText(favFile))
        Dim ftp As New classFTP
        Using frm As New frmFTPConnect With {.MyFTP = ftp}
            frm.Show()
            Assert.Equal("Local", Ctl(Of ComboBox)(frm, "cboxSite").Text)
            Assert.Equal("tester", Ctl(Of TextBox)(frm, "txtUser").Text)
            Assert.Equal("secret", Ctl(Of TextBox)(frm, "txtPassword").Text)
            ' The click connects the classFTP handed in, which is checked after the form is
            ' disposed.
            Ctl(Of Button)(frm, "cmdConnect").PerformClick()
        End Using
        Assert.True(ftp.Connected)
        ' A site to test that is not among the saved ones selects none; connecting then reports it.
        Using frm As New frmFTPConnect With {.MyFTP = New classFTP, .TestConnection = "Absent"}
            frm.Show()
            Dim shown As New List(Of String)
            ' The failed connect shows one message box, which is closed and its title recorded;
            ' afterwards Connect must be enabled again for another try.
            ClosingMessageBoxes(Function()
                                    Ctl(Of Button)(frm, "cmdConnect").PerformClick()
                                    Return 0
                                End Function, shown)
            Assert.Single(shown)
            Assert.True(Ctl(Of Button)(frm, "cmdConnect").Enabled)
        End Using
    End Sub
End Class
