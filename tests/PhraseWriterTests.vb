Imports PhraseWriter

Public Class PhraseWriterTests
    Private Shared Function TreeOf(ByVal frm As Form1) As DragDropPersistingTreeView
        Return Ctl(Of DragDropPersistingTreeView)(frm, "TreeView1")
    End Function

    <Fact>
    Public Sub MenuMirrorsTheTreeWithAnAddEntryPerFolder()
        Using frm As New Form1
            Dim tree = TreeOf(frm)
            Dim folder = tree.Nodes.Add("Folder")
            folder.Nodes.Add("Greeting").Tag = "Hello %shortdate%"
            tree.Nodes.Add("Top").Tag = "Top phrase"
            Invoke(frm, "CreateContextMenue", tree.Nodes)
            Dim menu As ContextMenu = CType(Field(frm, "ContextMenu1"), ContextMenu)
            Assert.Equal({"Folder", "Top"}, menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            Dim sub1 = menu.MenuItems(0).MenuItems
            Assert.Equal(3, sub1.Count)
            Assert.Equal("Hello %shortdate%", CType(sub1(0), MyMenuItem).Tag)
            Assert.Equal("-", sub1(1).Text)
            Assert.Same(folder, CType(sub1(2), MyMenuItem).Tag)
            Assert.Equal("Top phrase", CType(menu.MenuItems(1), MyMenuItem).Tag)
        End Using
    End Sub

    <Fact>
    Public Sub ReplaceParameterFillsDateTimeAndCode()
        Using frm As New Form1
            Dim codegen As String = Path.Combine(NewFolder(), "codegen.txt")
            File.WriteAllText(codegen, "A1-4711" & vbNewLine & "XY skipped" & vbNewLine)
            frm.GetType().GetField("strCodegen", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, codegen)
            Dim result As String = CStr(Invoke(frm, "ReplaceParameter", "%shortdate%|%longdate%|%shorttime%|%code%|%other%", True))
            Assert.Equal(FormatDateTime(Date.Today, DateFormat.ShortDate) & "|" & FormatDateTime(Date.Today, DateFormat.LongDate) & "|" & FormatDateTime(Date.Now, DateFormat.ShortTime) & "|A1-4711" & vbNewLine & "|%other%", result)
        End Using
    End Sub

    <Fact>
    Public Sub InsertTextPastesThePhraseIntoTheFocusedWindow()
        AppSettings.Initialize(Path.Combine(NewFolder(), "none.cfg"))
        Using target As New Form With {.Text = "InsertTarget"}, box As New TextBox With {.Dock = DockStyle.Fill}, frm2 As New Form2
            target.Controls.Add(box)
            target.Show()
            For i As Integer = 1 To 25
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            box.Focus()
            frm2.ForegroundWindow = target.Handle.ToInt32()
            Dim rb As New RichTextBox With {.Text = "Hello phrase"}
            frm2.InsertText(rb.Rtf)
            For i As Integer = 1 To 150
                Application.DoEvents()
                Threading.Thread.Sleep(20)
                If box.Text <> "" Then Exit For
            Next
            Assert.Equal("Hello phrase", box.Text)
            Assert.True(Clipboard.ContainsData(DataFormats.Rtf))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertTextChangesTheClipboardCase()
        Using frm2 As New Form2
            Clipboard.SetText("Mixed Case")
            frm2.ConvertText("toupper", False)
            Assert.Equal("MIXED CASE", Clipboard.GetText())
            frm2.ConvertText("tolower", False)
            Assert.Equal("mixed case", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub MessageQueueRaisesItsEventsForTheirMessages()
        Dim queue As New MessageQueue
        Dim raised As New List(Of String)
        AddHandler queue.AlmebexShowMenue, Sub() raised.Add("show")
        AddHandler queue.ChangeLanguageMsg, Sub() raised.Add("lang")
        AddHandler queue.AlmebexUpdateMsg, Sub() raised.Add("update")
        For Each name In {"ALMEBEX_SHOW_MENUE_MSG", "ALMEBEX_CHANGE_LANGUAGE_MSG", "ALMEBEX_UPDATE_MSG"}
            Assert.True(queue.PreFilterMessage(Message.Create(IntPtr.Zero, Win32API.Funktionen.RegisterWindowMessage(name), IntPtr.Zero, IntPtr.Zero)))
        Next
        Assert.False(queue.PreFilterMessage(Message.Create(IntPtr.Zero, &H10, IntPtr.Zero, IntPtr.Zero)))
        Assert.Equal({"show", "lang", "update"}, raised)
    End Sub

    <Fact>
    Public Sub ExifReaderReadsTheCaptureDateAndThrowsWithoutOne()
        Using reader As New ExifReader(New Bitmap(Path.Combine("data", "exif.jpg")))
            Assert.Equal(New DateTime(2024, 5, 17, 13, 45, 9), reader.DateTimeOriginal)
        End Using
        Using reader As New ExifReader(New Bitmap(Path.Combine("data", "noexif.jpg")))
            Assert.ThrowsAny(Of Exception)(Function() reader.DateTimeOriginal)
        End Using
    End Sub

    ''' <summary>A new Form1 whose settings live in a file of a new folder.</summary>
    Private Shared Function NewForm() As Form1
        Dim frm As New Form1
        AppSettings.Initialize(Path.Combine(NewFolder(), "PhraseWriter.cfg"))
        Return frm
    End Function

    <Fact>
    Public Sub ActionPhrasesRunLineByLine()
        Dim dir As String = NewFolder()
        Dim tool As String = Path.Combine(dir, "tool.exe")
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        File.Copy(Path.Combine(bin, "cmd"), tool)
        Process.Start("chmod", "+x " & tool).WaitForExit()
        ' The cmd stand-in is found on PATH, as README's start puts it there.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Using frm = NewForm()
            ' Phrases are stored as RTF, as the editor writes them.
            Dim phrase As New RichTextBox With {.Text = "%startappandwait=" & tool & " /C echo started>" & dir & "/out.txt%" & vbLf & _
                "%copytoclipboard%=""copied text""" & vbLf & "%cmd%=""echo from cmd"""}
            frm.Context_OnClick(New MyMenuItem("Actions", phrase.Rtf), EventArgs.Empty)
            Assert.Equal("started", File.ReadAllText(Path.Combine(dir, "out.txt")).Trim())
            Assert.Equal("copied text", Clipboard.GetText())
            Assert.Equal("from cmd", File.ReadAllText(Path.Combine(Application.StartupPath, "cmd.log")).Trim())
            frm.Context_OnClick(New MyMenuItem("Upper", "%toupper%"), EventArgs.Empty)
            Assert.Equal("COPIED TEXT", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub ScriptPhrasesRunCodeAndFiles()
        Dim dir As String = NewFolder()
        File.WriteAllText(Path.Combine(dir, "script.vb"), "Public Class Script" & vbLf & "Public Sub Main()" & vbLf & _
            "System.IO.File.WriteAllText(""" & dir & "/file.txt"", ""from file"")" & vbLf & "End Sub" & vbLf & "End Class")
        Using frm = NewForm()
            Dim code As New RichTextBox With {.Text = "%CreateAssemblyFromCode%" & vbLf & "System.IO.File.WriteAllText(""" & dir & "/code.txt"", ""from code"")"}
            frm.Context_OnClick(New MyMenuItem("Code", code.Rtf), EventArgs.Empty)
            frm.Context_OnClick(New MyMenuItem("File", "%CreateAssemblyFromFile=" & dir & "/script.vb%"), EventArgs.Empty)
            Assert.Equal("from code", File.ReadAllText(Path.Combine(dir, "code.txt")))
            Assert.Equal("from file", File.ReadAllText(Path.Combine(dir, "file.txt")))
            Dim shown As New List(Of String)
            ClosingMessageBoxes(Function()
                                    frm.Context_OnClick(New MyMenuItem("Missing", "%CreateAssemblyFromFile=" & dir & "/missing.vb%"), EventArgs.Empty)
                                    Return 0
                                End Function, shown)
            Assert.Single(shown)
        End Using
    End Sub

    <Fact>
    Public Sub AddEntryTakesTheClipboardUnderItsFolder()
        Using frm = NewForm()
            Dim tree = TreeOf(frm)
            Dim folder = tree.Nodes.Add("Folder")
            Clipboard.SetText("from clipboard")
            Invoke(frm, "AddFromClipboard_OnClick", New MyMenuItem("Add", folder), EventArgs.Empty)
            Invoke(frm, "AddFromClipboard_OnClick", New MyMenuItem("Add", Nothing), EventArgs.Empty)
            Assert.Equal(1, folder.Nodes.Count)
            Assert.Equal(2, tree.Nodes.Count)
            Dim rb As New RichTextBox With {.Rtf = CStr(folder.Nodes(0).Tag)}
            Assert.Equal("from clipboard", rb.Text.TrimEnd())
            Assert.True(tree.HasChanges)
        End Using
    End Sub

    <Fact>
    Public Sub CategoryEntrySwitchesTheTreeFile()
        Using frm = NewForm()
            Dim other As String = Path.Combine(NewFolder(), "other.xml")
            Dim source As New DragDropPersistingTreeView
            source.Nodes.Add("From other file").Tag = "text"
            source.SaveToXml(other)
            Process.Start("xdotool", "mousemove 600 400").WaitForExit()
            WithUser("mousemove 5 790 click 1", Function() Invoke(frm, "ChangeXMLFile_OnClick", New MyMenuItem("other", other), EventArgs.Empty))
            Assert.Equal(other, AppSettings.GetOption("strTreeFile"))
            Assert.Equal("From other file", TreeOf(frm).Nodes(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub EditMenuSortsCopiesAndSavesTheTree()
        Using frm = NewForm()
            Dim tree = TreeOf(frm)
            Dim folder = tree.Nodes.Add("Folder")
            folder.Nodes.Add("b").Tag = "2"
            folder.Nodes.Add("a").Tag = "1"
            Dim file As String = Path.Combine(NewFolder(), "tree.xml")
            IO.File.WriteAllText(file, "")
            frm.GetType().GetField("strTreeFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, file)
            Dim menu = Sub(name As String) Invoke(frm, "MainMenu_Click", New UltimateMenuItem("", name, Nothing, Nothing, Shortcut.None), EventArgs.Empty)
            tree.SelectedNode = folder
            menu("mnuSortNode")
            tree.SelectedNode = folder.Nodes(0)
            menu("mnuCopyItem")
            menu("mnuSave")
            Dim saved As New DragDropPersistingTreeView
            saved.LoadFromXml(file)
            Assert.Equal({"a", "a", "b"}, saved.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.False(tree.HasChanges)
        End Using
    End Sub

    <Fact>
    Public Sub EditMenuItemsFollowTheSelection()
        Using frm = NewForm()
            Dim tree = TreeOf(frm)
            Dim folder = tree.Nodes.Add("Folder")
            Dim leaf = folder.Nodes.Add("Leaf")
            leaf.Tag = "text"
            Dim enabled = Function() {"mnuRename", "mnuNewItem", "mnuSortNode"}.Select(Function(name) CType(Field(frm, name), MenuItem).Enabled).ToArray()
            Invoke(frm, "InitContextMnu")
            Assert.Equal({False, True, False}, enabled())
            tree.SelectedNode = folder
            Invoke(frm, "InitContextMnu")
            Assert.Equal({True, True, True}, enabled())
            tree.SelectedNode = leaf
            Invoke(frm, "InitContextMnu")
            Assert.Equal({True, False, False}, enabled())
        End Using
    End Sub

    <Fact>
    Public Sub EditedTextIsKeptOnLeavingTheBox()
        Using frm = NewForm()
            Dim tree = TreeOf(frm)
            Dim node = tree.Nodes.Add("Phrase")
            tree.SelectedNode = node
            Dim box = Ctl(Of RichTextBox)(frm, "TextBox1")
            Invoke(frm, "TextBox1_GotFocus", box, EventArgs.Empty)
            box.Text = "edited"
            box.Modified = True
            Invoke(frm, "TextBox1_LostFocus", box, EventArgs.Empty)
            Dim rb As New RichTextBox With {.Rtf = CStr(node.Tag)}
            Assert.Equal("edited", rb.Text.TrimEnd())
            Assert.True(tree.HasChanges)
        End Using
    End Sub
End Class
