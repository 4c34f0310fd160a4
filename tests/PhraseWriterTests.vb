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
End Class
