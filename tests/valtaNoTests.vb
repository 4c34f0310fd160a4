''' <summary>
''' Tests the program's support code: a settings store held in shared state, runtime compilation of
''' Visual Basic source that reports errors through the shared ErrorLog.DllError event, INI lookup,
''' a tree view that saves to XML and moves nodes, a shortcut text box, resource-driven captions,
''' menu shortcut text and global hot keys. Each test writes its own files to a new or temporary
''' folder. Because the settings and the error event are shared, the tests set up the settings in
''' full and detach their handlers after the compile calls.
''' </summary>
Public Class AppSettingsTests
    <Fact>
    Public Sub OptionsAreStoredAndReadBack()
        Dim strFile As String = Path.GetTempFileName()
        ' Starting from a file that does not exist means only the options set below get stored.
        ' Initialize on the stored file then reloads them.
        AppSettings.Initialize(strFile & ".missing")
        AppSettings.SetOption("Language", "en")
        ' A Keys value is read back by its name, F8, not by its number.
        AppSettings.SetOption("kKeyCode", Keys.F8)
        AppSettings.SetOption("AppLocation", New Point(-120, 40))
        AppSettings.Store(strFile)
        AppSettings.Initialize(strFile)
        ' Option names match without regard to case: stored as Language, read back as language.
        Assert.Equal("en", AppSettings.GetOption("language"))
        Assert.Equal("F8", AppSettings.GetOption("kKeyCode", "0"))
        Assert.Equal("none", AppSettings.GetOption("absent", "none"))
        ' A point with a negative coordinate survives the round trip.
        Assert.Equal(New Point(-120, 40), AppSettings.GetOptionPoint("AppLocation", Point.Empty))
    End Sub
End Class

Public Class ScriptingAndIniTests
    <Fact>
    Public Sub ScriptingCompilesAndRunsASnippet()
        Dim errors As New List(Of String)
        Dim handler As ErrorLog.DllErrorEventHandler = Sub(m) errors.Add(m)
        ' DllError is shared, so the handler is attached only around the compile call.
        AddHandler ErrorLog.DllError, handler
        ' The snippet needs both the VisualBasic and the System.Drawing assemblies. UCase of ok
        ' joined with Point(1, 2).X gives OK1.
        Dim asm = Scripting.CreateAssemblyFromCode("Imports Microsoft.VisualBasic" & vbLf & "Public Class C" & vbLf & "Public Function F() As String" & vbLf & "Return UCase(""ok"") & New System.Drawing.Point(1, 2).X" & vbLf & "End Function" & vbLf & "End Class")
        RemoveHandler ErrorLog.DllError, handler
        Assert.Equal("", String.Join(vbLf, errors))
        Assert.Equal("OK1", CallByName(asm.CreateInstance("C"), "F", CallType.Method))
    End Sub

    <Fact>
    Public Sub ScriptingReportsEachErrorAndReturnsNothing()
        Dim errors As New List(Of String)
        Dim handler As ErrorLog.DllErrorEventHandler = Sub(msg) errors.Add(msg)
        AddHandler ErrorLog.DllError, handler
        Try
            Dim strFile As String = Path.Combine(NewFolder(), "broken.vb")
            File.WriteAllText(strFile, "Public Class C" & vbLf & "Sub F()" & vbLf & "Dim x As Undefined1" & vbLf & "Dim y As Undefined2" & vbLf & "End Sub" & vbLf & "End Class")
            ' A failed compile returns Nothing instead of an assembly.
            Assert.Null(Scripting.CreateAssemblyFromFile(strFile))
        Finally
            ' Removing the handler in Finally keeps it off the shared event even when the compile
            ' throws.
            RemoveHandler ErrorLog.DllError, handler
        End Try
        ' Each compile error is raised on its own, in source order, so two undefined types give
        ' two messages and the second names Undefined2.
        Assert.Equal(2, errors.Count)
        Assert.Contains("Undefined2", errors(1))
    End Sub

    <Fact>
    Public Sub IniValueIsReadWithOrWithoutCase()
        Dim strFile As String = Path.Combine(NewFolder(), "lang.ini")
        ' Both sections hold Default. The spaces around the equals sign are trimmed, so the value
        ' read is ger.
        File.WriteAllText(strFile, "; comment" & vbCrLf & "[Other]" & vbCrLf & "Default=eng" & vbCrLf & "[Actual]" & vbCrLf & "Default = ger" & vbCrLf)
        ' With False, section and key match without regard to case. With True they must match
        ' exactly, so actual/DEFAULT finds nothing.
        Assert.Equal("ger", New INI.IniFile(strFile, False).GetKey("actual", "DEFAULT").Value)
        Assert.Null(New INI.IniFile(strFile, True).GetKey("actual", "DEFAULT"))
        Assert.Equal("ger", New INI.IniFile(strFile, True).GetKey("Actual", "Default").Value)
    End Sub
End Class

Public Class TreeAndLanguageTests
    <Fact>
    Public Sub TreeIsSavedLoadedAndNodesMove()
        Dim strFile As String = Path.Combine(NewFolder(), "tree.xml")
        Using tree As New DragDropPersistingTreeView
            tree.Nodes.Add("A").Nodes.Add("A1").Tag = "text of A1"
            tree.Nodes.Add("B") : tree.Nodes.Add("C")
            tree.SaveToXml(strFile)
        End Using
        Using tree As New DragDropPersistingTreeView
            tree.LoadFromXml(strFile)
            Assert.Equal({"A", "B", "C"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal("text of A1", tree.Nodes(0).Nodes(0).Tag)
            tree.SelectedNode = tree.Nodes(2)
            ' MoveNodeUp swaps the selected node with the one above it, so C at index 2 gives A,
            ' C, B.
            tree.MoveNodeUp()
            Assert.Equal({"A", "C", "B"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            tree.SelectedNode = tree.Nodes(0)
            ' At the top the node wraps round: A moves from first to last, giving C, B, A.
            ' MoveNodeDown then takes it from last back to first.
            tree.MoveNodeUp()
            Assert.Equal({"C", "B", "A"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            tree.MoveNodeDown()
            Assert.Equal({"A", "C", "B"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' A Tag the serializer can't write fails the save and leaves the saved file as it was.
            tree.Nodes(0).Tag = New Version(1, 0)
            Dim shown As New List(Of String)
            ' The failed save reports through exactly one message box, which the helper collects.
            ClosingMessageBoxes(Function()
                                    tree.SaveToXml(strFile)
                                    Return 0
                                End Function, shown)
            Assert.Single(shown)
        End Using
        Using tree As New DragDropPersistingTreeView
            ' The file still holds the first save, A, B, C, and not the reordered tree.
            tree.LoadFromXml(strFile)
            Assert.Equal({"A", "B", "C"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        End Using
    End Sub

    <Fact>
    Public Sub DraggingANodeOverItsOwnSubtreeIsRefusedEveryTime()
        Using frm As New Form, tree As New DragDropPersistingTreeView With {.Dock = DockStyle.Fill}
            frm.Controls.Add(tree)
            ' The form is shown so that the nodes have screen bounds for the drag points.
            frm.Show()
            Dim source = tree.Nodes.Add("A")
            Dim child = source.Nodes.Add("A1")
            tree.Nodes.Add("B")
            tree.ExpandAll()
            Dim over = Function(node As TreeNode)
                           ' A point two pixels inside the node's bounds, converted to screen
                           ' coordinates because drag events carry those.
                           Dim pt = tree.PointToScreen(New Point(node.Bounds.X + 2, node.Bounds.Y + 2))
                           Dim e As New DragEventArgs(New DataObject(source), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.None)
                           Invoke(tree, "OnDragOver", e)
                           Return e.Effect
                       End Function
            ' The second event over the same node comes with it already selected.
            Assert.Equal({DragDropEffects.None, DragDropEffects.None, DragDropEffects.Move}, {over(child), over(child), over(tree.Nodes(1))})
        End Using
    End Sub

    <Fact>
    Public Sub ShiftArrowMovesTheSelectedNode()
        Using tree As New DragDropPersistingTreeView
            tree.Nodes.Add("A") : tree.Nodes.Add("B") : tree.Nodes.Add("C")
            tree.SelectedNode = tree.Nodes(2)
            ' Shift with Up moves the node itself. The moved node stays selected, the event is
            ' handled and the tree is marked changed.
            Dim e As New KeyEventArgs(Keys.Up Or Keys.Shift)
            Invoke(tree, "OnKeyDown", e)
            Assert.Equal({"A", "C", "B"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal("C", tree.SelectedNode.Text)
            Assert.True(e.Handled And tree.HasChanges)
        End Using
    End Sub

    <Fact>
    Public Sub ShortcutBoxKeepsOnlyWholeShortcuts()
        Using box As New ShortCutTextBox
            ' A key pressed with a modifier shows as Ctrl+F9 and sets both KeyCode and Modifiers.
            Invoke(box, "OnKeyDown", New KeyEventArgs(Keys.F9 Or Keys.Control))
            Assert.Equal({"Ctrl+F9", "F9", "Control"}, {box.Text, box.KeyCode.ToString(), box.Modifiers.ToString()})
            ' Releasing the keys after a whole shortcut keeps that shortcut.
            Invoke(box, "OnKeyUp", New KeyEventArgs(Keys.F9 Or Keys.Control))
            Assert.Equal("Ctrl+F9", box.Text)
            ' A modifier alone shows as Ctrl+ while it is held. Releasing it without another key
            ' clears the text and resets KeyCode to None.
            Invoke(box, "OnKeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
            Assert.Equal("Ctrl+", box.Text)
            Invoke(box, "OnKeyUp", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
            Assert.Equal({"", "None"}, {box.Text, box.KeyCode.ToString()})
        End Using
    End Sub

    <Fact>
    Public Sub ChangeLanguageAppliesResourcesToCaptions()
        Dim dir As String = NewFolder()
        ' The base name Probe is what the file-based manager is opened with below, and each key is
        ' a control name plus .text.
        Using w As New Resources.ResourceWriter(Path.Combine(dir, "Probe.resources"))
            w.AddResource("frmProbe.text", "Probe form")
            ' The key CMDOK must reach the button named cmdOK, so names are matched without regard
            ' to case.
            w.AddResource("CMDOK.text", "Okay")
            w.AddResource("mnuFile.text", "File")
            ' An empty string is not applied, so cmdEmpty keeps its own caption.
            w.AddResource("cmdEmpty.text", "")
        End Using
        Using frm As New Form With {.Name = "frmProbe", .Text = "Test"}
            Dim panel As New Panel
            ' The buttons sit inside a panel, so captions also reach nested controls.
            panel.Controls.Add(New Button With {.Name = "cmdOK", .Text = "OK"})
            panel.Controls.Add(New Button With {.Name = "cmdEmpty", .Text = "kept"})
            frm.Controls.Add(panel)
            ' The menu item is found by the name given to UltimateMenuItem, here mnuFile.
            frm.Menu = New MainMenu({New UltimateMenuItem("Datei", "mnuFile", Nothing, Nothing, Shortcut.None)})
            Dim cl As New ChangeLanguage(Resources.ResourceManager.CreateFileBasedResourceManager("Probe", dir, Nothing), frm)
            cl.NewLanguage()
            Assert.Equal("Probe form", frm.Text)
            Assert.Equal("Okay", Ctl(Of Button)(frm, "cmdOK").Text)
            Assert.Equal("kept", Ctl(Of Button)(frm, "cmdEmpty").Text)
            Assert.Equal("File", frm.Menu.MenuItems(0).Text)
            ' A name with no resource returns the fallback that was passed in.
            Assert.Equal("fallback", cl.SearchResString("absent", "fallback"))
        End Using
    End Sub

    <Fact>
    Public Sub UltimateMenuItemDrawsItsShortcutAsTheOtherMenuItems()
        Dim item As New UltimateMenuItem("Open", "mnuOpen", Nothing, Nothing, Shortcut.CtrlShiftO)
        ' Shortcut text follows the standard menu form, with modifiers joined by plus signs.
        Assert.Equal("Ctrl+Shift+O", Field(item, "ShortcutText"))
    End Sub
End Class

Public Class HotKeyTests
    <Fact>
    Public Sub HotKeyIsRegisteredOnceOnlyAndClearedFromItsWindow()
        Using frm As New HotKey.HotKeys
            frm.HotKeys.Add(New HotKey.HotKey("first", Keys.F9, HotKey.HotKey.HotKeyModifiers.Control Or HotKey.HotKey.HotKeyModifiers.Alt))
            Assert.Equal(1, frm.HotKeys.Count)
            ' Registering the same key and modifiers a second time throws HotKeyAddException.
            Assert.Throws(Of HotKey.HotKeyAddException)(Sub() frm.HotKeys.Add(New HotKey.HotKey("again", Keys.F9, HotKey.HotKey.HotKeyModifiers.Control Or HotKey.HotKey.HotKeyModifiers.Alt)))
            ' Mono may give the form a new window before the keys are cleared.
            Invoke(frm, "RecreateHandle")
            frm.HotKeys.Clear()
            ' Adding the same key again succeeds only if Clear released it, even though the form's
            ' window was recreated in between.
            frm.HotKeys.Add(New HotKey.HotKey("after clear", Keys.F9, HotKey.HotKey.HotKeyModifiers.Control Or HotKey.HotKey.HotKeyModifiers.Alt))
            frm.HotKeys.Clear()
        End Using
    End Sub
End Class
