Imports PhraseWriter

Public Class PhraseWriterTests
    ''' <summary>
    ''' Returns the form's control named TreeView1, typed as the persisting tree view, so the tests
    ''' can reach its nodes and its HasChanges flag.
    ''' </summary>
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
            ' The menu is built from the root nodes in order, one item per node. The folder's
            ' submenu holds its one phrase, then a separator, then a last item. That makes three
            ' entries for a single child.
            Invoke(frm, "CreateContextMenue", tree.Nodes)
            Dim menu As ContextMenu = CType(Field(frm, "ContextMenu1"), ContextMenu)
            Assert.Equal({"Folder", "Top"}, menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            Dim sub1 = menu.MenuItems(0).MenuItems
            Assert.Equal(3, sub1.Count)
            ' A phrase item carries the node's Tag text unchanged, so placeholders such as
            ' %shortdate% are still unfilled when the menu is built.
            Assert.Equal("Hello %shortdate%", CType(sub1(0), MyMenuItem).Tag)
            Assert.Equal("-", sub1(1).Text)
            ' The last entry of a folder's submenu carries the TreeNode itself rather than text,
            ' the same kind of Tag that AddEntryTakesTheClipboardUnderItsFolder hands to
            ' AddFromClipboard_OnClick as the parent.
            Assert.Same(folder, CType(sub1(2), MyMenuItem).Tag)
            ' A top-level leaf becomes a MyMenuItem directly on the menu, with no submenu around
            ' it.
            Assert.Equal("Top phrase", CType(menu.MenuItems(1), MyMenuItem).Tag)
        End Using
    End Sub

    <Fact>
    Public Sub ReplaceParameterFillsDateTimeAndCode()
        Using frm As New Form1
            Dim codegen As String = Path.Combine(NewFolder(), "codegen.txt")
            ' The code file has three lines, but only the first is expected in the result. It
            ' appears as A1-4711 followed by its line break, and neither Z nor the third line may
            ' appear.
            File.WriteAllText(codegen, "A1-4711" & vbNewLine & "Z" & vbNewLine & "XY skipped" & vbNewLine)
            ' strCodegen is a private instance field, so the test points it at the temporary file
            ' through reflection before the call.
            frm.GetType().GetField("strCodegen", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, codegen)
            ' Unknown placeholders such as %other% must pass through untouched, while the four
            ' known ones are replaced in place between the separators.
            Dim result As String = CStr(Invoke(frm, "ReplaceParameter", "%shortdate%|%longdate%|%shorttime%|%code%|%other%", True))
            ' The expected text is built with the same FormatDateTime calls, so it matches in any
            ' culture. The short time comes from Date.Now, and both dates come from Date.Today.
            Assert.Equal(FormatDateTime(Date.Today, DateFormat.ShortDate) & "|" & FormatDateTime(Date.Today, DateFormat.LongDate) & "|" & FormatDateTime(Date.Now, DateFormat.ShortTime) & "|A1-4711" & vbNewLine & "|%other%", result)
        End Using
    End Sub

    <Fact>
    Public Sub InsertTextPastesThePhraseIntoTheFocusedWindow()
        ' The settings file name lies in a new, empty folder and is never written here, so no
        ' options stored by other tests reach Form2.
        AppSettings.Initialize(Path.Combine(NewFolder(), "none.cfg"))
        Using target As New Form With {.Text = "InsertTarget"}, box As New TextBox With {.Dock = DockStyle.Fill}, frm2 As New Form2
            target.Controls.Add(box)
            target.Show()
            ' Messages are pumped for about half a second (25 × 20 ms) so the target window is
            ' shown and able to take focus before the box is focused.
            For i As Integer = 1 To 25
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            box.Focus()
            ' Form2 inserts into whichever window handle it holds as ForegroundWindow, here the
            ' target form rather than the window it found itself.
            frm2.ForegroundWindow = target.Handle.ToInt32()
            ' InsertText takes RTF, so a RichTextBox turns the plain phrase into RTF first.
            Dim rb As New RichTextBox With {.Text = "Hello phrase"}
            frm2.InsertText(rb.Rtf)
            ' The paste arrives through the message loop, so the test waits up to 3 seconds (150 ×
            ' 20 ms) and stops as soon as the box shows text.
            For i As Integer = 1 To 150
                Application.DoEvents()
                Threading.Thread.Sleep(20)
                If box.Text <> "" Then Exit For
            Next
            Assert.Equal("Hello phrase", box.Text)
            ' The phrase travels through the clipboard as RTF, and the test checks that RTF data
            ' is still there after the paste.
            Assert.True(Clipboard.ContainsData(DataFormats.Rtf))
        End Using
    End Sub

    <Fact>
    Public Sub MessageQueueRaisesItsEventsForTheirMessages()
        Dim queue As New MessageQueue
        Dim raised As New List(Of String)
        ' Each handler appends its own label, so the final list shows both which events were
        ' raised and in what order.
        AddHandler queue.AlmebexShowMenue, Sub() raised.Add("show")
        AddHandler queue.ChangeLanguageMsg, Sub() raised.Add("lang")
        AddHandler queue.AlmebexUpdateMsg, Sub() raised.Add("update")
        ' RegisterWindowMessage returns the same id for the same name within a session, so
        ' registering these names here yields the ids the queue matches against.
        For Each name In {"ALMEBEX_SHOW_MENUE_MSG", "ALMEBEX_CHANGE_LANGUAGE_MSG", "ALMEBEX_UPDATE_MSG"}
            ' Returning True from PreFilterMessage marks a message as handled, which keeps
            ' WinForms from dispatching it any further.
            Assert.True(queue.PreFilterMessage(Message.Create(IntPtr.Zero, Win32API.Funktionen.RegisterWindowMessage(name), IntPtr.Zero, IntPtr.Zero)))
        Next
        ' A message id that is not one of the registered ones is left alone: PreFilterMessage
        ' returns False and raises no event, so the list still ends with three labels.
        Assert.False(queue.PreFilterMessage(Message.Create(IntPtr.Zero, &H10, IntPtr.Zero, IntPtr.Zero)))
        Assert.Equal({"show", "lang", "update"}, raised)
    End Sub

    <Fact>
    Public Sub ExifReaderReadsTheCaptureDateAndThrowsWithoutOne()
        ' A JPEG that has the capture-date tag yields it parsed into a DateTime, down to the
        ' second.
        Using reader As New ExifReader(New Bitmap(Path.Combine("data", "exif.jpg")))
            Assert.Equal(New DateTime(2024, 5, 17, 13, 45, 9), reader.DateTimeOriginal)
        End Using
        Using reader As New ExifReader(New Bitmap(Path.Combine("data", "noexif.jpg")))
            ' Without the tag, reading DateTimeOriginal throws instead of returning a default
            ' value, and any exception type satisfies the assert.
            Assert.ThrowsAny(Of Exception)(Function() reader.DateTimeOriginal)
        End Using
    End Sub

    ''' <summary>A new Form1 whose settings live in a file of a new folder.</summary>
    Private Shared Function NewForm() As Form1
        Dim frm As New Form1
        ' Settings are initialised after the form is built, and they point at a file named inside
        ' the folder returned by NewFolder, so later reads and writes in the test go to that file.
        AppSettings.Initialize(Path.Combine(NewFolder(), "PhraseWriter.cfg"))
        Return frm
    End Function

    <Fact>
    Public Sub ActionPhrasesRunLineByLine()
        Dim dir As String = NewFolder()
        Dim tool As String = Path.Combine(dir, "tool.exe")
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        ' The tool is a copy of the cmd file from the test's bin folder, and chmod makes it
        ' executable so the action line can start it by its full path.
        File.Copy(Path.Combine(bin, "cmd"), tool)
        Process.Start("chmod", "+x " & tool).WaitForExit()
        ' The cmd stand-in is found on PATH, as README's start puts it there.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Using frm = NewForm()
            ' Phrases are stored as RTF, as the editor writes them.
            Dim phrase As New RichTextBox With {.Text = "%startappandwait=" & tool & " /C echo started>" & dir & "/out.txt%" & vbLf & _
                "%copytoclipboard%=""copied text""" & vbLf & "%cmd%=""echo from cmd"""}
            ' The phrase holds three action lines separated by LF, and one click runs them in
            ' order. The first starts the tool and waits, the second puts the quoted text on the
            ' clipboard, and the third runs a cmd line whose output goes to cmd.log in the program
            ' folder.
            frm.Context_OnClick(New MyMenuItem("Actions", phrase.Rtf), EventArgs.Empty)
            ' out.txt is read straight after the click, which works because %startappandwait%
            ' waits for the tool to exit before the next line runs.
            Assert.Equal("started", File.ReadAllText(Path.Combine(dir, "out.txt")).Trim())
            Assert.Equal("copied text", Clipboard.GetText())
            Assert.Equal("from cmd", File.ReadAllText(Path.Combine(Application.StartupPath, "cmd.log")).Trim())
            ' Where cmd.log can't be written, the command's failure goes to the log.
            File.Delete(Path.Combine(Application.StartupPath, "cmd.log"))
            Directory.CreateDirectory(Path.Combine(Application.StartupPath, "cmd.log"))
            Try
                ' This phrase is plain text rather than RTF, so Context_OnClick is expected to
                ' take both forms. The click itself must complete without throwing even though
                ' cmd.log is blocked.
                frm.Context_OnClick(New MyMenuItem("Cmd", "%cmd%=""echo again"""), EventArgs.Empty)
            Finally
                ' The directory is removed in Finally so that later runs can write cmd.log as a
                ' file again.
                Directory.Delete(Path.Combine(Application.StartupPath, "cmd.log"))
            End Try
            ' %toupper% works on whatever text the clipboard holds now, which is the text left
            ' there by %copytoclipboard% above, so the order of these clicks matters.
            frm.Context_OnClick(New MyMenuItem("Upper", "%toupper%"), EventArgs.Empty)
            Assert.Equal("COPIED TEXT", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub ScriptPhrasesRunCodeAndFiles()
        Dim dir As String = NewFolder()
        ' The script file holds a complete class named Script with a Sub Main, and the file action
        ' compiles it and runs Main, which writes file.txt.
        File.WriteAllText(Path.Combine(dir, "script.vb"), "Public Class Script" & vbLf & "Public Sub Main()" & vbLf & _
            "System.IO.File.WriteAllText(""" & dir & "/file.txt"", ""from file"")" & vbLf & "End Sub" & vbLf & "End Class")
        Using frm = NewForm()
            ' In inline code, the lines after the %CreateAssemblyFromCode% marker are bare
            ' statements with no class or method around them.
            Dim code As New RichTextBox With {.Text = "%CreateAssemblyFromCode%" & vbLf & "System.IO.File.WriteAllText(""" & dir & "/code.txt"", ""from code"")"}
            frm.Context_OnClick(New MyMenuItem("Code", code.Rtf), EventArgs.Empty)
            ' For the file action, the script path sits inside the placeholder itself, between the
            ' equals sign and the closing %.
            frm.Context_OnClick(New MyMenuItem("File", "%CreateAssemblyFromFile=" & dir & "/script.vb%"), EventArgs.Empty)
            Assert.Equal("from code", File.ReadAllText(Path.Combine(dir, "code.txt")))
            Assert.Equal("from file", File.ReadAllText(Path.Combine(dir, "file.txt")))
            Dim shown As New List(Of String)
            ' A missing script file must lead to exactly one message box. ClosingMessageBoxes runs
            ' the click and puts each shown box into the list, so the test does not stay blocked
            ' on a modal box.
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
            ' The item's Tag chooses the parent: a folder node puts the new entry under that
            ' folder, while Nothing puts it at the root. The result is one child under the folder
            ' and two root nodes.
            Invoke(frm, "AddFromClipboard_OnClick", New MyMenuItem("Add", folder), EventArgs.Empty)
            Invoke(frm, "AddFromClipboard_OnClick", New MyMenuItem("Add", Nothing), EventArgs.Empty)
            Assert.Equal(1, folder.Nodes.Count)
            Assert.Equal(2, tree.Nodes.Count)
            ' The entry stores the clipboard text as RTF, so it is read back through a
            ' RichTextBox, and TrimEnd allows for a trailing line break in the converted text.
            Dim rb As New RichTextBox With {.Rtf = CStr(folder.Nodes(0).Tag)}
            Assert.Equal("from clipboard", rb.Text.TrimEnd())
            ' Adding an entry sets HasChanges on the tree.
            Assert.True(tree.HasChanges)
        End Using
    End Sub

    <Fact>
    Public Sub CategoryEntrySwitchesTheTreeFile()
        Using frm = NewForm()
            Dim other As String = Path.Combine(NewFolder(), "other.xml")
            Dim source As New DragDropPersistingTreeView
            source.Nodes.Add("From other file").Tag = "text"
            ' A separate tree with a single node is saved as the other file, so after the switch
            ' its node text shows which file was loaded.
            source.SaveToXml(other)
            ' xdotool first moves the pointer to a fixed spot, so the steps given to WithUser
            ' start from the same screen position on each run.
            Process.Start("xdotool", "mousemove 600 400").WaitForExit()
            ' The switch runs inside WithUser, which is given the xdotool steps "mousemove 5 790
            ' click 1" to answer the call while it is in progress.
            WithUser("mousemove 5 790 click 1", Function() Invoke(frm, "ChangeXMLFile_OnClick", New MyMenuItem("other", other), EventArgs.Empty))
            ' The chosen file is stored as the strTreeFile option, and the tree is reloaded from
            ' it.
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
            ' An empty file at this path gives mnuSave a target, and strTreeFile is a private
            ' field, so reflection sets it.
            IO.File.WriteAllText(file, "")
            frm.GetType().GetField("strTreeFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, file)
            ' MainMenu_Click chooses its action from the item's name, so a new UltimateMenuItem
            ' carrying only that name triggers the same action as the real menu entry.
            Dim menu = Sub(name As String) Invoke(frm, "MainMenu_Click", New UltimateMenuItem("", name, Nothing, Nothing, Shortcut.None), EventArgs.Empty)
            tree.SelectedNode = folder
            ' Sorting the selected folder turns its children b, a into a, b.
            menu("mnuSortNode")
            tree.SelectedNode = folder.Nodes(0)
            ' Copy from the tree's right-click menu, whose items are merged copies of the Edit items.
            CType(Field(frm, "TreeContext"), ContextMenu).MenuItems(2).PerformClick()
            menu("mnuSave")
            Dim saved As New DragDropPersistingTreeView
            saved.LoadFromXml(file)
            Assert.Equal({"a", "a", "b"}, saved.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' Saving to the file clears HasChanges.
            Assert.False(tree.HasChanges)
            ' File > New, then Edit > New: the new entry is the new tree's root.
            menu("mnuNew")
            menu("mnuNewItem")
            ' File > New empties the tree, and the following Edit > New adds a single root entry
            ' under its default name.
            Assert.Equal({"Neuer Eintrag"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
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
            ' With no node selected, only New is enabled, because Rename and Sort need a selected
            ' node.
            Invoke(frm, "InitContextMnu")
            Assert.Equal({False, True, False}, enabled())
            tree.SelectedNode = folder
            Invoke(frm, "InitContextMnu")
            ' A selected folder enables all three items: Rename, New and Sort.
            Assert.Equal({True, True, True}, enabled())
            ' The tree's right-click menu, merged from the Edit menu, shows the same state.
            Dim treeMenu = CType(Field(frm, "TreeContext"), ContextMenu).MenuItems
            ' The first five items of the tree menu are all enabled, showing the same state as the
            ' Edit items they are merged from.
            Assert.Equal({True, True, True, True, True}, Enumerable.Range(0, 5).Select(Function(i) treeMenu(i).Enabled))
            tree.SelectedNode = leaf
            Invoke(frm, "InitContextMnu")
            ' A selected leaf can be renamed, but it takes no new entry and has nothing to sort.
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
            ' GotFocus loads the selected node into the box, and LostFocus writes the box back
            ' into the node. The test sets Modified by hand, as typing would.
            Invoke(frm, "TextBox1_GotFocus", box, EventArgs.Empty)
            box.Text = "edited"
            box.Modified = True
            Invoke(frm, "TextBox1_LostFocus", box, EventArgs.Empty)
            ' The node's Tag now holds RTF, so it is read back through a RichTextBox before the
            ' text is compared.
            Dim rb As New RichTextBox With {.Rtf = CStr(node.Tag)}
            Assert.Equal("edited", rb.Text.TrimEnd())
            Assert.True(tree.HasChanges)
        End Using
    End Sub

    <Fact>
    Public Sub FontChosenFromTheTextMenuIsKeptOnLeavingTheBox()
        Using frm = NewForm()
            Dim tree = TreeOf(frm)
            Dim node = tree.Nodes.Add("Phrase")
            ' The node starts with RTF text, so the box has styled content to select once it gets
            ' focus.
            node.Tag = New RichTextBox With {.Text = "styled"}.Rtf
            tree.SelectedNode = node
            Dim box = Ctl(Of RichTextBox)(frm, "TextBox1")
            Invoke(frm, "TextBox1_GotFocus", box, EventArgs.Empty)
            box.SelectAll()
            ' The user types 20 as the size in the font dialog and presses OK.
            Dim timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Text = "Font").ToList()
                                           ' The timer stops as soon as a Font form is found, so
                                           ' the dialog is filled in only once.
                                           timer.Stop()
                                           Dim all = Function(c As Control) c.Controls.Cast(Of Control)
                                           ' Controls are gathered two levels deep, the direct
                                           ' children plus their children, because the size list
                                           ' and the OK button may sit inside a container.
                                           Dim controls = all(f).Concat(all(f).SelectMany(all)).ToList()
                                           ' The size list is the list box whose current text is
                                           ' numeric, and size 20 is then picked by its exact
                                           ' text.
                                           Dim sizes = controls.OfType(Of ListBox).First(Function(l) IsNumeric(l.Text))
                                           sizes.SelectedIndex = sizes.FindStringExact("20")
                                           controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                       Next
                                   End Sub
            timer.Start()
            Invoke(frm, "cmChangeFont")
            timer.Dispose()
            ' Leaving the box writes the restyled RTF back into the node's Tag.
            Invoke(frm, "TextBox1_LostFocus", box, EventArgs.Empty)
            Dim rb As New RichTextBox With {.Rtf = CStr(node.Tag)}
            ' Selecting the first character lets its font size be read from the stored RTF.
            rb.Select(0, 1)
            Assert.Equal(20.0F, rb.SelectionFont.SizeInPoints)
        End Using
    End Sub

    ''' <summary>Runs the call, then puts the thread's UI culture back.</summary>
    Private Shared Sub KeepingCulture(ByVal action As Action)
        ' The culture is captured before the action runs, so the Finally can restore it even when
        ' an assertion inside the action throws.
        Dim culture = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            action()
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    Private Shared Sub SetCulture(ByVal name As String)
        ' Only the UI culture changes, and that is the culture that selects resource texts; the
        ' thread's formatting culture is left as it was.
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(name)
    End Sub

    <Fact>
    Public Sub SettingsOkStoresTheOptionsAndRegistersTheNewHotkey()
        KeepingCulture(Sub()
                           Using frm = NewForm()
                               ' Reading Handle creates the form's window, which the form needs in
                               ' order to register the new hotkey.
                               Dim handle = frm.Handle
                               ' The tree has unsaved changes; another tree file is chosen, and its save prompt cancelled.
                               Dim current As String = Path.Combine(NewFolder(), "current.xml")
                               Dim other As String = Path.Combine(NewFolder(), "other.xml")
                               File.WriteAllText(current, "")
                               File.WriteAllText(other, "")
                               frm.GetType().GetField("strTreeFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, current)
                               TreeOf(frm).HasChanges = True
                               ' The settings dialog is modal, so a timer fills it in and presses
                               ' OK, and then it closes the message box that follows.
                               Dim timer As New Timer With {.Interval = 200}
                               AddHandler timer.Tick, Sub()
                                                          For Each f In Application.OpenForms.OfType(Of frmSettings)().ToList()
                                                              Dim key = Ctl(Of ShortCutTextBox)(f, "txtShortcut")
                                                              ' The new hotkey, Ctrl+F9, is entered directly as a
                                                              ' key code and a modifier rather than by typing.
                                                              key.KeyCode = Keys.F9
                                                              key.Modifiers = Keys.Control
                                                              Ctl(Of CheckBox)(f, "chkTooltip").Checked = False
                                                              Ctl(Of TextBox)(f, "txtTreeFile").Text = other
                                                              Ctl(Of Button)(f, "cmdOK").PerformClick()
                                                          Next
                                                          ' Message boxes are found by their type name. The
                                                          ' timer stops only once it has closed one, so it
                                                          ' keeps ticking until the save prompt appears.
                                                          For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name.Contains("MessageBox")).ToList()
                                                              timer.Stop()
                                                              f.Close()
                                                          Next
                                                      End Sub
                               timer.Start()
                               Invoke(frm, "MenuBaseSettings")
                               timer.Dispose()
                               ' Options are stored as strings: the key name, the modifier name
                               ' and the checkbox state.
                               Assert.Equal({"F9", "Control", "False"}, {"kKeyCode", "kModifiers", "chkTooltip"}.Select(Function(name) AppSettings.GetOption(name)))
                               ' After OK, exactly one hotkey is registered.
                               Assert.Equal(1, frm.HotKeys.Count)
                               ' After the cancelled prompt, both the private field and the stored
                               ' option still name the current file.
                               Assert.Equal({current, current}, {Field(frm, "strTreeFile"), AppSettings.GetOption("strTreeFile")})
                           End Using
                       End Sub)
    End Sub

    <Fact>
    Public Sub DraggingATopLevelNodeOverEmptySpaceMovesNothing()
        Using frm = NewForm()
            Dim tree = TreeOf(frm)
            Dim node = tree.Nodes.Add("Top")
            ' A point 5 px above the bottom of the client area lies below the only node. It is
            ' converted to screen coordinates, which is how DragEventArgs carries positions.
            Dim pt = tree.PointToScreen(New Point(5, tree.ClientSize.Height - 5))
            ' The data object holds the TreeNode itself, the form a drag within the tree carries.
            Dim e As New DragEventArgs(New DataObject(node), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.Move)
            frm.TreeView1_DragOver(tree, e)
            ' Over empty space a top-level node gets no new parent, so DragOver sets the effect to
            ' None.
            Assert.Equal(DragDropEffects.None, e.Effect)
        End Using
    End Sub

    ''' <summary>
    ''' The language files lie next to the program (Application.StartupPath); they are copied there
    ''' for the call, which runs in another current folder, as after a start from elsewhere.
    ''' </summary>
    Private Shared Sub WithLanguageFiles(ByVal action As Action)
        ' Every copied path is collected, so the Finally deletes exactly the files that were
        ' added.
        Dim copies As New List(Of String)
        ' The satellite files named PhraseWriter.*.resources are copied from the test's bin folder
        ' into the program folder, overwriting copies left by earlier runs.
        For Each source In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "PhraseWriter.*.resources")
            copies.Add(Path.Combine(Application.StartupPath, Path.GetFileName(source)))
            File.Copy(source, copies.Last(), True)
        Next
        Dim folder As String = Directory.GetCurrentDirectory()
        ' The current folder moves to a new, empty folder, so the resources can only be found
        ' through the program folder.
        Directory.SetCurrentDirectory(NewFolder())
        Try
            KeepingCulture(action)
        Finally
            Directory.SetCurrentDirectory(folder)
            copies.ForEach(AddressOf File.Delete)
        End Try
    End Sub

    <Fact>
    Public Sub TextsFollowTheUICulture()
        WithLanguageFiles(Sub()
                              Using frm = NewForm()
                                  Dim main = CType(Field(frm, "MainMenu"), MainMenu)
                                  ' The text box's context menu is built first, so that items such
                                  ' as cmTxtCut exist when the texts change.
                                  Invoke(frm, "InitContextTextbox")
                                  SetCulture("en")
                                  ' ChangeUISettings rereads the menu texts for the thread's
                                  ' current UI culture.
                                  Invoke(frm, "ChangeUISettings")
                                  Assert.Equal({"File", "Edit"}, {main.MenuItems(0).Text, main.MenuItems(1).Text})
                                  ' The tree menu is rebuilt after the change so that it picks up
                                  ' the English texts.
                                  Invoke(frm, "InitContextMnu")
                                  Assert.Equal("Rename", CType(Field(frm, "TreeContext"), ContextMenu).MenuItems(0).Text)
                                  ' SearchResString receives the key and a German text, and under
                                  ' en it returns the English resource text.
                                  Assert.Equal("Add entry", DivFunctions.SearchResString("txtAddFeed", "Eintrag hinzufügen"))
                                  ' Back to German: the designer's and the code's texts return.
                                  SetCulture("de")
                                  Invoke(frm, "ChangeUISettings")
                                  Assert.Equal({"Datei", "Ausschneiden"}, {main.MenuItems(0).Text, CType(Field(frm, "cmTxtCut"), MenuItem).Text})
                              End Using
                          End Sub)
    End Sub

    <Fact>
    Public Sub SettingsListTheLanguagesAndCancelRestoresTheOne()
        WithLanguageFiles(Sub()
                              AppSettings.Initialize(Path.Combine(NewFolder(), "PhraseWriter.cfg"))
                              AppSettings.SetOption("Language", "en")
                              ' The base name is set to PhraseWriter, matching the file name
                              ' prefix of the resource files copied above.
                              valtaNo.ChangeLanguage.BaseName = "PhraseWriter"
                              Using f As New frmSettings
                                  f.Show()
                                  Dim combo = Ctl(Of LanguageComboBox)(f, "cmbLanguage")
                                  ' The combo offers one culture per language found, here de and
                                  ' en, and the test sorts them before comparing.
                                  Assert.Equal({"de", "en"}, combo.UserUICultures.OrderBy(Function(c) c))
                                  Assert.Equal("Cancel", Ctl(Of Button)(f, "cmdCancel").Text)
                                  ' Setting the preferred culture switches the thread's UI culture
                                  ' at once and retranslates the open dialog, so Cancel turns into
                                  ' Abbrechen.
                                  combo.PreferredUICulture = "de"
                                  Assert.Equal("de", Threading.Thread.CurrentThread.CurrentUICulture.Name)
                                  Assert.Equal("Abbrechen", Ctl(Of Button)(f, "cmdCancel").Text)
                                  ' Cancel restores the culture stored in the Language option, en,
                                  ' and leaves that option unchanged.
                                  Ctl(Of Button)(f, "cmdCancel").PerformClick()
                                  Assert.Equal("en", Threading.Thread.CurrentThread.CurrentUICulture.Name)
                                  Assert.Equal("en", AppSettings.GetOption("Language"))
                              End Using
                          End Sub)
    End Sub

    <Fact>
    Public Sub IgnoredWindowsAreSkippedForInserting()
        ' A second xmessage window is started at a separate screen position, apart from the test's
        ' own forms.
        Dim other As Process = StartXmessage("-geometry +700+500 other")
        Dim windows As New EnumWindows
        ' The window on top comes first; xmessage is raised there before each search.
        Dim foreground = Function(frm As Form1)
                             Process.Start("xdotool", "search --class Xmessage windowraise").WaitForExit()
                             ' SearchForegroundWindow returns a window handle, and its class name
                             ' shows which window the search chose.
                             Return windows.ClassName(CInt(Invoke(frm, "SearchForegroundWindow")))
                         End Function
        Try
            Using frm = NewForm(), list As New PhraseWriter.frmWindowList
                ' With nothing ignored yet, the raised xmessage window is the one chosen.
                Assert.Equal("Xmessage", foreground(frm))
                list.Show()
                For Each item As ListViewItem In Ctl(Of ListView)(list, "ListView1").Items
                    ' Only the Xmessage entry is checked, so pressing OK stores that single class
                    ' name as the IgnoreWindow option.
                    item.Checked = (item.Text = "Xmessage")
                Next
                Ctl(Of Button)(list, "cmdOK").PerformClick()
                Assert.Equal("Xmessage", AppSettings.GetOption("IgnoreWindow"))
                ' Once its class is ignored, the search skips the xmessage window and picks
                ' another one.
                Assert.NotEqual("Xmessage", foreground(frm))
                ' Entries are compared untrimmed: " Xmessage" is another name.
                AppSettings.SetOption("IgnoreWindow", "Other, Xmessage")
                Assert.Equal("Xmessage", foreground(frm))
            End Using
        Finally
            ' Kill sits in Finally, so the extra window is closed even when an assertion fails.
            other.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub HostMessagesChangeTheLanguageAndCloseUnlessIntern()
        Dim home As String = NewFolder()
        Dim ini As String = Path.Combine(home, "lang", "lang.ini")
        Directory.CreateDirectory(Path.GetDirectoryName(ini))
        ' The default value of this registry key names the home folder, and the language is then
        ' read from lang\lang.ini below it.
        Using key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("AlmeBex\SellaLor\Home")
            key.SetValue("", home)
        End Using
        KeepingCulture(Sub()
                           Try
                               Using frm = NewForm()
                                   ' Each pair is the three-letter code written into the ini and
                                   ' the culture expected from it. cze gives cs and ger gives de,
                                   ' while fra gives en.
                                   For Each pair In {({"cze", "cs"}), ({"ger", "de"}), ({"fra", "en"})}
                                       ' The ini holds an [Actual] section, and its Default key
                                       ' carries the code.
                                       File.WriteAllText(ini, "[Actual]" & vbCrLf & "Default=" & pair(0) & vbCrLf)
                                       Invoke(frm, "ChangeLangFromEC")
                                       Assert.Equal(pair(1), AppSettings.GetOption("Language"))
                                       Assert.Equal(pair(1), Threading.Thread.CurrentThread.CurrentUICulture.Name)
                                   Next
                                   frm.Show()
                                   ' With bIntern true the update message leaves the form open.
                                   ' With false the same message closes the form, and the form is
                                   ' disposed.
                                   AppSettings.SetOption("bIntern", "true")
                                   Invoke(frm, "UpdateFromEc")
                                   Assert.False(frm.IsDisposed)
                                   AppSettings.SetOption("bIntern", "false")
                                   Invoke(frm, "UpdateFromEc")
                                   Assert.True(frm.IsDisposed)
                               End Using
                           Finally
                               ' The Finally deletes the whole key tree created above, whether or
                               ' not the assertions pass.
                               Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("AlmeBex")
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub HelpOpensTheCultureFileElseTheEnglishOne()
        Dim opened As String = Path.Combine(NewFolder(), "opened.txt")
        ' Only English and French help files are provided, so the Italian culture has no help file
        ' of its own.
        Dim files = {"PhraseWriter_en.chm", "PhraseWriter_fr.chm"}.Select(Function(name) Path.Combine(Application.StartupPath, name)).ToList()
        ' Mono opens a file by running it; each help file here notes its own name.
        For Each file In files
            IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo " & Path.GetFileName(file) & " >> " & opened & vbLf)
            Process.Start("chmod", "+x " & file).WaitForExit()
        Next
        Dim folder As String = Directory.GetCurrentDirectory()
        ' The help calls run with the program folder as the current folder.
        Directory.SetCurrentDirectory(Application.StartupPath)
        Try
            KeepingCulture(Sub()
                               Using frm = NewForm()
                                   ' Under fr the French file is opened; under it there is no
                                   ' Italian file, so the English one is opened.
                                   SetCulture("fr")
                                   Invoke(frm, "ShowHelp")
                                   SetCulture("it")
                                   Invoke(frm, "ShowHelp")
                               End Using
                           End Sub)
            ' The scripts run as separate processes, so the test polls for up to 5 seconds (100 ×
            ' 50 ms) until both lines are written.
            For i As Integer = 1 To 100
                If File.Exists(opened) AndAlso File.ReadAllLines(opened).Length = 2 Then Exit For
                Threading.Thread.Sleep(50)
            Next
            ' The two appends can land in either order, so the lines are sorted with the English
            ' one last before they are compared.
            Assert.Equal({"PhraseWriter_fr.chm", "PhraseWriter_en.chm"}, File.ReadAllLines(opened).OrderBy(Function(l) l.Contains("en")))
        Finally
            Directory.SetCurrentDirectory(folder)
            ' The help files are deleted in Finally, together with restoring the current folder.
            files.ForEach(AddressOf File.Delete)
        End Try
    End Sub

    <Fact>
    Public Sub BalloonTimerRunsForPhraseItemsOnly()
        Using frm = NewForm()
            Dim timer = CType(Field(frm, "TimerBalloon"), Timer)
            ' A plain MenuItem carries no phrase, so selecting it leaves the balloon timer off.
            Invoke(frm, "Context_OnSelect", New MenuItem("plain"), EventArgs.Empty)
            Assert.False(timer.Enabled)
            ' Selecting a MyMenuItem that carries a phrase starts the timer.
            Invoke(frm, "Context_OnSelect", New MyMenuItem("Phrase", "Hello"), EventArgs.Empty)
            Assert.True(timer.Enabled)
            ' A tick stops the timer and leaves its Interval at 1.
            Invoke(frm, "TimerBalloon_Tick", timer, EventArgs.Empty)
            Assert.False(timer.Enabled)
            Assert.Equal(1, timer.Interval)
        End Using
    End Sub

    <Fact>
    Public Sub FileWatcherReportsAnEurocutFile()
        ' The watched folder is created two levels below the root of the drive that holds the
        ' program.
        Dim folder As String = Path.Combine(Path.GetPathRoot(Application.StartupPath), "programme", "eurosystems")
        Directory.CreateDirectory(folder)
        Try
            ' Constructing the watcher is all the setup the test does; no start call follows it.
            Dim watcher As New MyFileWatcher
            Dim shown As New List(Of String)
            ClosingMessageBoxes(Function()
                                    ' Writing the expected file should produce one message box.
                                    ' The loop pumps messages for up to 5 seconds and stops once a
                                    ' box is recorded.
                                    File.WriteAllText(Path.Combine(folder, "eurocut"), "")
                                    For i As Integer = 1 To 100
                                        Application.DoEvents()
                                        Threading.Thread.Sleep(50)
                                        If shown.Count > 0 Then Exit For
                                    Next
                                    Return 0
                                End Function, shown)
            Assert.Single(shown)
        Finally
            ' Deleting the parent folder recursively removes both folder levels created above.
            Directory.Delete(Path.GetDirectoryName(folder), True)
        End Try
    End Sub
End Class
