''' <summary>
''' Tests the download, favourites, file and window-list dialogs, and several helper routines,
''' against real local servers, files and windows. The class shares one FtpServer fixture of its own
''' with every test in it; the HTTP test starts and kills its own server. Private methods are
''' reached through Reflect.Invoke, and message boxes are closed through ClosingMessageBoxes so that
''' no call blocks. TypeAndPressOk types a name into frmFileDialog, presses OK and returns the
''' titles of the boxes shown, so their number tells how many warnings the dialog gave.
''' </summary>
Public Class LibraryDialogTests
    Implements IClassFixture(Of FtpServer)
    Private ReadOnly server As FtpServer

    Public Sub New(ByVal server As FtpServer)
        Me.server = server
    End Sub

    <Fact>
    Public Sub HttpDownloadSavesTheUrlToTheFile()
        ' A fresh folder holds feed.xml, which is 5000 x characters between two tags, for the HTTP
        ' server to serve.
        Dim served As String = NewFolder()
        File.WriteAllText(Path.Combine(served, "feed.xml"), "<feed>" & New String("x"c, 5000) & "</feed>")
        Dim port As Integer = FreePort()
        ' StartServer returns only once the port accepts connections, so the download below cannot
        ' run ahead of the server; Finally kills the server even when an assertion fails.
        Dim http As Process = StartServer("/usr/bin/python3", "-m http.server " & port & " --bind 127.0.0.1 --directory " & served, port)
        Try
            Dim target As String = Path.Combine(NewFolder(), "saved.xml")
            Using frm As New frmgethttp
                frm.Show()
                ' Typing a URL into the combo's text must be enough to enable cmdDownload.
                Ctl(Of ComboBox)(frm, "CBoxUrl").Text = "http://127.0.0.1:" & port & "/feed.xml"
                Assert.True(Ctl(Of Button)(frm, "cmdDownload").Enabled)
                ' The save dialog of HttpDownload is answered by hand (see the issue); its download runs here.
                Assert.True(CBool(Invoke(frm, "DownloadItem", "http://127.0.0.1:" & port & "/feed.xml", "saved.xml", Path.GetDirectoryName(target))))
                ' Python's http.server answers a missing path with 404, and DownloadItem must then
                ' return False; any box it shows is closed.
                Assert.False(ClosingMessageBoxes(Function() CBool(Invoke(frm, "DownloadItem", "http://127.0.0.1:" & port & "/missing.xml", "x.xml", Path.GetDirectoryName(target)))))
            End Using
            ' The saved file must match the served one character for character.
            Assert.Equal(File.ReadAllText(Path.Combine(served, "feed.xml")), File.ReadAllText(target))
        Finally
            http.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub HttpFavouritesAreSavedOnOk()
        ' The file is deleted first so the row added below is the only favourite.
        Dim favFile As String = Path.Combine(Application.StartupPath, "httpfav.cfg")
        File.Delete(favFile)
        Using frm As New frmhttpfav
            frm.Show()
            ' The grid's DataSource is a DataTable, and adding a row of description and URL stands
            ' in for typing them.
            Dim table As DataTable = CType(Ctl(Of DataGrid)(frm, "DataGrid1").DataSource, DataTable)
            table.Rows.Add("Local feed", "http://127.0.0.1/feed.xml")
            Ctl(Of Button)(frm, "cmdOK").PerformClick()
        End Using
        Dim ds As New DataSet
        ds.ReadXml(favFile)
        ' OK writes the favourites as XML, with the rows in table "fav" and the address in column
        ' "URL".
        Assert.Equal("http://127.0.0.1/feed.xml", ds.Tables("fav").Rows(0)("URL"))
        Using frm As New frmgethttp
            frm.Show()
            ' A new download form loads the same file and shows the description, not the URL, as
            ' the combo's text.
            Assert.Equal("Local feed", Ctl(Of ComboBox)(frm, "CBoxUrl").Text)
        End Using
    End Sub

    <Fact>
    Public Sub FtpFileDialogListsTheConnectedFolderByFilter()
        ' Only list.xml and list.bin match the filter, so list.txt must stay out of the listing;
        ' this class's own server root holds no other files that match.
        File.WriteAllText(Path.Combine(server.Root, "list.xml"), "<a/>")
        File.WriteAllText(Path.Combine(server.Root, "list.txt"), "text")
        File.WriteAllText(Path.Combine(server.Root, "list.bin"), "data")
        Dim ftp As New classFTP
        Assert.True(ftp.Connect("127.0.0.1", "tester", "secret", "", server.Port))
        ' A name without an extension gets the first filter's; one of the second filter keeps its own.
        For Each pick In {"list", "list.bin"}
            ' A new dialog is opened for each name, and all of them share one connection.
            Using frm As New frmFileDialog With {.FtpConnection = ftp, .DialogType = "ftp", .Filter = "*.xml|*.bin", .FilterName = "XML"}
                frm.Show()
                Dim names = Ctl(Of ListView)(frm, "ListView1").Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
                ' Both lists are sorted before comparing, so listing order does not matter.
                Assert.Equal({"list.bin", "list.xml"}, names.OrderBy(Function(n) n))
                Ctl(Of TextBox)(frm, "TextBox1").Text = pick
                Ctl(Of Button)(frm, "cmdFileOK").PerformClick()
                ' Worked example: "list" becomes "list.xml", while "list.bin" stays as typed.
                Assert.Equal(If(pick = "list", "list.xml", pick), frm.FileName)
                Assert.Equal(DialogResult.OK, frm.DialogResult)
            End Using
        Next
    End Sub

    ''' <summary>Types the name and presses OK; gives the message boxes shown, each closed.</summary>
    Private Shared Function TypeAndPressOk(ByVal frm As frmFileDialog, ByVal name As String) As List(Of String)
        Dim shown As New List(Of String)
        Ctl(Of TextBox)(frm, "TextBox1").Text = name
        ' The click runs inside ClosingMessageBoxes, so a warning or question the dialog shows is
        ' closed and its title recorded instead of blocking.
        ClosingMessageBoxes(Function()
                                Ctl(Of Button)(frm, "cmdFileOK").PerformClick()
                                Return True
                            End Function, shown)
        Return shown
    End Function

    <Fact>
    Public Sub LocalOpenAndSaveCheckTheTypedNameWithTheFilterExtension()
        Dim dir As String = NewFolder()
        File.WriteAllText(Path.Combine(dir, "here.xml"), "<a/>")
        File.WriteAllText(Path.Combine(dir, "other.txt"), "")
        ' Only here.xml matches "*.xml", so other.txt is left out, and the list's image list holds
        ' the one icon it needs.
        Using frm As New frmFileDialog With {.DialogType = "open", .Path = dir, .Filter = "*.xml", .FilterName = "XML"}
            frm.Show()
            Dim list As ListView = Ctl(Of ListView)(frm, "ListView1")
            Assert.Equal({"here.xml"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            Assert.Equal(1, list.SmallImageList.Images.Count)
            ' Opening a name that does not exist shows one box and keeps the dialog open.
            Assert.Single(TypeAndPressOk(frm, "missing.xml"))
            Assert.True(frm.Visible)
            ' "here" is completed to here.xml, which exists, so no box appears and the result is
            ' OK. Replace normalises separators so the comparison holds whichever one the dialog
            ' joins with.
            Assert.Empty(TypeAndPressOk(frm, "here"))
            Assert.Equal(DialogResult.OK, frm.DialogResult)
            Assert.Equal(Path.Combine(dir, "here.xml"), frm.FileName.Replace("\", "/"))
        End Using
        ' Saving under the same name, typed without its extension, asks before replacing the file.
        Using frm As New frmFileDialog With {.DialogType = "save", .Path = dir, .Filter = "*.xml|*.txt", .FilterName = "XML"}
            frm.Show()
            ' here.xml exists, so one box appears; closing it gives no Yes, and the dialog stays
            ' open with FileName already set.
            Assert.Single(TypeAndPressOk(frm, "here"))
            Assert.True(frm.Visible)
            Assert.Equal(Path.Combine(dir, "here.xml"), frm.FileName.Replace("\", "/"))
            ' A name with the second filter's extension keeps it.
            Assert.Single(TypeAndPressOk(frm, "other.txt"))
            Assert.Equal(Path.Combine(dir, "other.txt"), frm.FileName.Replace("\", "/"))
        End Using
        ' Without a filter set, the default "*.xml" applies.
        Using frm As New frmFileDialog With {.DialogType = "save", .Path = dir}
            frm.Show()
            ' new.xml does not exist, so saving asks nothing.
            Assert.Empty(TypeAndPressOk(frm, "new"))
            Assert.Equal(Path.Combine(dir, "new.xml"), frm.FileName.Replace("\", "/"))
        End Using
    End Sub

    <Fact>
    Public Sub WindowListSavesTheCheckedClassesAsIgnoreWindow()
        ' A fresh config file keeps this option from mixing with other tests. IgnoreWindow starts
        ' as "Other,Xmessage".
        AppSettings.Initialize(Path.Combine(NewFolder(), "list.cfg"))
        AppSettings.SetOption("IgnoreWindow", "Other,Xmessage")
        ' StartXmessage returns once a window of class Xmessage is listed, so the form below
        ' includes the probe titled ListProbe.
        Dim other As Process = StartXmessage("-title ListProbe probe")
        Try
            Using frm As New frmWindowList
                frm.Show()
                Dim items = Ctl(Of ListView)(frm, "ListView1").Items.Cast(Of ListViewItem)().ToList()
                ' The second column holds the window title; the probe is checked from the start
                ' because its class is in IgnoreWindow.
                Dim probeItem = items.First(Function(i) i.SubItems(1).Text = "ListProbe")
                Assert.True(probeItem.Checked)
                ' Unchecking everything but the probe leaves only its class to save, so "Other" is
                ' not kept.
                For Each item In items
                    item.Checked = False
                Next
                probeItem.Checked = True
                Ctl(Of Button)(frm, "cmdOK").PerformClick()
            End Using
        Finally
            ' xmessage is killed in Finally whether or not the assertions pass.
            other.Kill()
        End Try
        Assert.Equal("Xmessage", AppSettings.GetOption("IgnoreWindow"))
    End Sub
End Class

''' <summary>
''' Tests helper routines that need no server, so this class takes no fixture.
''' </summary>
Public Class HelperTests
    <Fact>
    Public Sub TreeViewRoundTripsThroughAFile()
        Dim strFile As String = Path.Combine(NewFolder(), "tree.bin")
        Using tree As New TreeView
            tree.Nodes.Add("A").Nodes.Add("A1")
            tree.Nodes.Add("B")
            ' Saved here are two roots, A with child A1 and B; read back into a new view, the
            ' roots come out as A then B.
            MyTreeViewFunc.SaveTreeView(strFile, tree)
        End Using
        Using tree As New TreeView
            MyTreeViewFunc.ReadTreeView(strFile, tree)
            Assert.Equal({"A", "B"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' A Tag that can't be serialized fails the save and leaves the saved file as it was.
            tree.Nodes(0).Tag = New Control
            Dim shown As New List(Of String)
            ClosingMessageBoxes(Function()
                                    MyTreeViewFunc.SaveTreeView(strFile, tree)
                                    Return 0
                                End Function, shown)
            ' Exactly one box reports the failed save, and the reread below still gives A and B,
            ' so the earlier file was kept.
            Assert.Single(shown)
        End Using
        Using tree As New TreeView
            MyTreeViewFunc.ReadTreeView(strFile, tree)
            Assert.Equal({"A", "B"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        End Using
        Dim missing As String = Path.Combine(NewFolder(), "new.bin")
        Using tree As New TreeView
            ' Reading a file that does not exist leaves the tree empty and creates the file, as
            ' checked after the Using block.
            MyTreeViewFunc.ReadTreeView(missing, tree)
            Assert.Empty(tree.Nodes)
        End Using
        Assert.True(File.Exists(missing))
    End Sub

    <Fact>
    Public Sub RsaEncryptAndDecryptRoundTrip()
        Dim key As String = ""
        DivFunctions.Rsa_Encrypt("user name", key)
        ' The key comes back through the second argument as XML containing an RSAKeyValue element.
        Assert.Contains("<RSAKeyValue>", key)
        Assert.Equal("user name", DivFunctions.Rsa_Decrypt(key))
        ' An empty key gives Nothing.
        Assert.Null(DivFunctions.Rsa_Decrypt(""))
        ' Without the stored value the error is shown and Nothing returned.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKey("SOFTWARE\\SAmAs")
        Dim shown As New List(Of String)
        Assert.Null(ClosingMessageBoxes(Function() DivFunctions.Rsa_Decrypt(key), shown))
        Assert.Single(shown)
    End Sub

    <Fact>
    Public Sub EmbeddedResourcesAreListedForTheGivenAssembly()
        Dim asm As Reflection.Assembly = GetType(PhraseWriter.Form1).Assembly
        ' The names must equal the assembly's manifest resource names, in the same order.
        Assert.Equal(asm.GetManifestResourceNames(), DivFunctions.GetListOfEmbeddedResources(asm))
    End Sub

    <Fact>
    Public Sub FileIconsGiveEachTypeItsOwnIconAlsoInAFolderWithAComma()
        ' The folder name holds a comma and is never created, so icons are found from the paths
        ' alone.
        Dim dir As String = Path.Combine(NewFolder(), "a,b")
        Using list As New ListView
            For Each name In {"a.txt", "b.exe", "c.txt"}
                list.Items.Add(name).Tag = Path.Combine(dir, name)
            Next
            Call New FileIcons().GetFileIcons(list)
            Dim index = list.Items.Cast(Of ListViewItem).Select(Function(i) i.ImageIndex).ToArray()
            ' The executable is looked up by its whole path; the text files share their type's icon.
            Assert.Equal(2, list.SmallImageList.Images.Count)
            ' The two .txt files share index 1 and the .exe has index 0, which gives two images
            ' for three items.
            Assert.Equal({1, 0, 1}, index)
        End Using
    End Sub

    <Fact>
    Public Sub LinkAndHashDescribeTheirFiles()
        Dim dir As String = NewFolder()
        Dim target As String = Path.Combine(dir, "prog.exe")
        File.WriteAllText(target, "abc")
        ' The digest is 32 uppercase hex characters with no separators, and a missing file gives
        ' an empty string.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", DivFunctions.GetMD5Hash(target))
        Assert.Equal("", DivFunctions.GetMD5Hash(Path.Combine(dir, "none")))
        Dim lnk As String = Path.Combine(dir, "prog.lnk")
        ' CreateLink must return True and write the target and arguments as the "Path=" and
        ' "Arguments=" lines read back here.
        Assert.True(Link.CreateLink(target, lnk, "minimize"))
        Assert.Equal({"Path=" & target, "Arguments=minimize"}, File.ReadAllLines(lnk))
    End Sub
End Class
