Imports WorkflowManager

''' <summary>
''' Form1 is created but not shown, so Load and its dongle check do not run; the page is driven
''' through its browser stand-in. StartEndsWithoutDongle shows it, as the program starts it.
''' </summary>
Public Class WorkflowManagerTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test drives its own form and its own
    ''' capture buffer.
    ''' </summary>
    Private ReadOnly frm As New WorkflowManager.Form1
    ''' <summary>
    ''' Collects what is written to the console during a test; Page reads the form's replies from
    ''' it.
    ''' </summary>
    Private ReadOnly output As New StringWriter
    Private ReadOnly stdout As TextWriter = Console.Out
    ''' <summary>
    ''' The folder the form reads from. The start page, the folders that GetFiles is asked for by
    ''' name, and the profiles folder all sit under it.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Application.StartupPath, "WorkflowManager")

    Public Sub New()
        ' The console is redirected before any call reaches the form, so no reply escapes the
        ' capture.
        Console.SetOut(output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(stdout)
        frm.Dispose()
    End Sub

    Private Sub Load(ByVal body As String)
        Dim dir As String = NewFolder()
        ' The body argument gives only the opening body tag and its attributes. This helper closes
        ' it and adds one link, so each page is a complete document.
        File.WriteAllText(Path.Combine(dir, "WorkflowManager.html"), "<html><head></head>" & body & "<a>x</a></body></html>")
        Dim browser As AxSHDocVw.AxWebBrowser = CType(Field(frm, "WebBrowser"), AxSHDocVw.AxWebBrowser)
        ' The layout tests check the form straight after this call, so the body attributes take
        ' effect as the page loads.
        browser.Navigate(dir & "\WorkflowManager.html")
    End Sub

    Private Function Page(ByVal request As String) As String
        ' Clearing first leaves only this request's reply in the buffer; otherwise earlier replies
        ' would be compared too.
        output.GetStringBuilder().Clear()
        Dim browser As AxSHDocVw.AxWebBrowser = CType(Field(frm, "WebBrowser"), AxSHDocVw.AxWebBrowser)
        ' Setting the window status text is the request channel, and the reply script is read from
        ' the console right after the assignment.
        CType(browser.Document, mshtml.HTMLDocument).parentWindow.status = request
        ' Trim drops the line ending, so a request with no reply gives an empty string.
        Return output.ToString().Trim()
    End Function

    ''' <summary>
    ''' Calls the page with the pointer at 100,100, where the form shows its menu, and clicks the
    ''' menu's item of that index (20 pixels an item) until the menu has closed.
    ''' </summary>
    Private Function PageWithMenuClick(ByVal request As String, ByVal index As Integer) As String
        ' The menu opens at the pointer, so item 0 spans y 100 to 120. For index 1 the click goes
        ' to y 110 + 1 * 20 = 130, the middle of the second item.
        Process.Start("xdotool", "mousemove 100 100").WaitForExit()
        Return WithUser("mousemove 130 " & (110 + index * 20) & " click 1", Function() Page(request))
    End Function

    <Fact>
    Public Sub StartEndsWithoutDongle()
        Directory.CreateDirectory(root)
        File.WriteAllText(Path.Combine(root, "WorkflowManager.html"), "<html><body setparent=""2""><a>x</a></body></html>")
        frm.Show()
        ' Pumps pending messages so that Load and its check finish before the asserts.
        Application.DoEvents()
        ' Without a dongle the form marks itself for closing and is disposed, although the page
        ' had already loaded and hWin was never set.
        Assert.True(CBool(Field(frm, "bCloseApp")))
        Assert.NotNull(CType(Field(frm, "WebBrowser"), AxSHDocVw.AxWebBrowser).Document)
        Assert.Null(Field(frm, "hWin"))
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub BodyAttributesLayOutTheWindow()
        ' Left 30 and top 20 place the window at 30,20 with size 500 by 300. Opacity is a
        ' percentage, so 80 gives 0.8.
        Load("<body setparent=""2"" width=""500"" height=""300"" top=""20"" left=""30"" opacity=""80"" transbgcolor=""1,2,3"" splitterpos=""40"" skinposition=""1"">")
        Assert.Equal(New Rectangle(30, 20, 500, 300), frm.Bounds)
        Assert.Equal(0.8, frm.Opacity, 2)
        ' transbgcolor is an R,G,B triple that becomes a fully opaque transparency key.
        Assert.Equal(Color.FromArgb(255, 1, 2, 3), frm.TransparencyKey)
        Assert.Equal(DockStyle.Left, CType(Field(frm, "Panel1"), Panel).Dock)
        Assert.NotEqual(FormBorderStyle.None, frm.FormBorderStyle)
    End Sub

    <Fact>
    Public Sub WithoutParentTheWindowHasNoBorderAndNoSkin()
        ' setparent 1 gives a borderless window with the splitter hidden, and the requested
        ' opacity of 50 is not applied.
        Load("<body setparent=""1"" opacity=""50"">")
        Assert.Equal(FormBorderStyle.None, frm.FormBorderStyle)
        Assert.False(CType(Field(frm, "Splitter1"), Splitter).Visible)
        Assert.Equal(1.0, frm.Opacity, 2)
    End Sub

    <Fact>
    Public Sub PageCallsAnswerThroughItsScript()
        Load("<body setparent=""2"">")
        ' Requests have the form callfnct(Name;arguments). The reply calls NameReturn only if the
        ' page defines it, so a page without that function gets no script error.
        Assert.Equal("if ((typeof GetProgramVersionReturn) != 'undefined') GetProgramVersionReturn('" & Application.ProductVersion & "');", Page("callfnct(GetProgramVersion;)"))
        frm.BackColor = Color.FromArgb(10, 20, 30)
        ' The back colour comes back as decimal R,G,B with no alpha.
        Assert.Equal("if ((typeof GetBackColorReturn) != 'undefined') GetBackColorReturn('10,20,30');", Page("callfnct(GetBackColor;)"))
        Page("callfnct(SetOpacity;40)")
        Assert.Equal(0.4, frm.Opacity, 2)
        Page("callfnct(SetSplitterPos;55)")
        Assert.Equal(55, CType(Field(frm, "Splitter1"), Splitter).SplitPosition)
        ' Status text that is not a call gets no reply.
        Assert.Equal("", Page("no call"))
    End Sub

    <Fact>
    Public Sub PageCallsOnlyTheHostsClassesAndTheFormsOwnMethods()
        Load("<body setparent=""2"">")
        ' callcom(ProgId;Method;Arguments) creates a COM object, and a class of the host answers
        ' through ComReturn.
        Assert.Equal("if ((typeof ComReturn) != 'undefined') ComReturn(0);", Page("callcom(EuroCut.EcJob;DoMenuCmd;20)"))
        ' Probe's ProgId is refused before any object is made, so there is no reply and Created
        ' stays False. Created is shared, so no other test may construct a Probe.
        Assert.Equal("", Page("callcom(WorkflowManagerTests.Probe;Touch;x)"))
        Assert.False(Probe.Created)
        Dim title As String = frm.Text
        ' set_Text is a public method of the form but must not be callable. Record.Exception
        ' accepts a refusal that throws as well as one that is silent, and the title check
        ' decides.
        Record.Exception(Function() Page("callfnct(set_Text;changed)"))
        Assert.Equal(title, frm.Text)
    End Sub

    <Fact>
    Public Sub GetFilesListsTheFolderByFilter()
        ' A unique folder under root keeps runs apart. GetFiles receives only the folder name,
        ' relative to root.
        Dim dir As String = Path.Combine(root, "files" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "a.html"), "")
        File.WriteAllText(Path.Combine(dir, "b.html"), "")
        File.WriteAllText(Path.Combine(dir, "c.txt"), "")
        Load("<body>")
        ' The arguments are folder and filter, split by a comma. Matching names come back joined
        ' by a colon, and c.txt is left out.
        Dim script As String = Page("callfnct(GetFiles;" & Path.GetFileName(dir) & ",*.html)")
        ' File order is not fixed, so both orders pass.
        Assert.Matches("GetFilesReturn\('(a\.html:b\.html|b\.html:a\.html)'\);$", script)
        ' A missing folder gives an empty list rather than an error.
        Assert.EndsWith("GetFilesReturn('');", Page("callfnct(GetFiles;missing,*.html)"))
    End Sub

    <Fact>
    Public Sub DrawMenuShowsItemsAndHandsTheTagBack()
        Load("<body>")
        Dim menu As ContextMenu = CType(Field(frm, "ctxWorkflow"), ContextMenu)
        ' Items are split by & and written as Caption:Tag. Index 1 clicks Print.
        Dim script As String = PageWithMenuClick("callfnct(DrawMenu;Cut:cut.html&Print:print.html&Plain)", 1)
        Assert.Equal({"Cut", "Print", "Plain"}, menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
        ' An item without a colon, such as Plain, uses its caption as its tag.
        Assert.Equal({"cut.html", "print.html", "Plain"}, menu.MenuItems.Cast(Of MenuItem).Select(Function(m) CStr(m.Tag)))
        Assert.Equal("if ((typeof DrawMenuReturn) != 'undefined') DrawMenuReturn('print.html');", script)
    End Sub

    <Fact>
    Public Sub ProfilesAndPalettesBecomeMenus()
        Dim profiles As String = Path.Combine(root, "profiles")
        Dim profile As String = Path.Combine(profiles, "Shop")
        Directory.CreateDirectory(Path.Combine(profile, "Colours"))
        File.WriteAllText(Path.Combine(profile, "start.html"), "")
        File.WriteAllText(Path.Combine(profile, "Colours", "red.pal"), "")
        File.WriteAllText(Path.Combine(profile, "plain.pal"), "")
        For Each ico As String In {Path.Combine(profile, "menu.ico"), Path.Combine(profile, "Colours", "menu.ico"), Path.Combine(profile, "plain.ico")}
            Using fs As New FileStream(ico, FileMode.Create)
                ' Each icon is a real icon file, so the menus can load it as an item image.
                SystemIcons.Application.Save(fs)
            End Using
        Next
        Load("<body>")
        ' Index 0 picks Shop. The reply is the profile name plus its start page, and the doubled
        ' backslash is one backslash inside the script string.
        Assert.Equal("if ((typeof GetProfilesReturn) != 'undefined') GetProfilesReturn('Shop\\<start.html>');", PageWithMenuClick("callfnct(GetProfiles;)", 0))
        Assert.NotNull(CType(CType(Field(frm, "ctxProfiles"), ContextMenu).MenuItems(0), UltimateMenuItem).Image)
        Dim pal As ContextMenu = CType(Field(frm, "ctxPal"), ContextMenu)
        Dim script As String = PageWithMenuClick("callfnct(GetPalette;Shop)", 1)
        ' A subfolder becomes a submenu named after it, and a .pal file becomes an item without
        ' its extension. The folder's menu.ico and plain.ico supply the two images.
        Assert.Equal({"Colours", "plain"}, pal.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
        Assert.Equal({True, True}, pal.MenuItems.Cast(Of UltimateMenuItem).Select(Function(m) m.Image IsNot Nothing))
        Assert.Equal({"red"}, pal.MenuItems(0).MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
        ' Submenu items keep their palette's full path as Tag, while the reply names the clicked
        ' palette relative to the profiles folder with a forward slash.
        Assert.Equal(Path.Combine(profile, "Colours", "red.pal"), pal.MenuItems(0).MenuItems(0).Tag)
        Assert.Equal("if ((typeof GetPaletteReturn) != 'undefined') GetPaletteReturn('Shop/plain.pal');", script)
    End Sub
End Class

''' <summary>A COM class that is not the host program's; CreateObject finds it by its ProgId.</summary>
<Runtime.InteropServices.ProgId("WorkflowManagerTests.Probe")> Public Class Probe
    ''' <summary>
    ''' Set by the constructor, so it shows whether anything created a Probe.
    ''' </summary>
    Public Shared Created As Boolean

    Public Sub New()
        Created = True
    End Sub

    ''' <summary>
    ''' Returns a fixed value, so an empty page reply shows that Touch was never reached.
    ''' </summary>
    Public Function Touch(ByVal text As String) As String
        Return "1"
    End Function
End Class
