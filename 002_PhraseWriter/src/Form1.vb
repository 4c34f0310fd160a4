' Main window of a phrase tool that lives in the system tray. Text snippets are kept as a tree in
' an XML file, edited in TreeView1 and TextBox1, and mirrored into a cascading popup that the
' global hotkey, the tray icon or a registered window message opens. Choosing a leaf in the popup
' either runs an action written into its text (starting programs, shell commands, compiled script
' code, clipboard conversions, copying JPG files) or expands the date, code and salutation
' placeholders and passes the RTF to frm2, whose ForegroundWindow was set just before the popup
' opened. Closing the window only hides it to the tray; the program ends only when bCloseApp is
' set first. Settings, window geometry and the current tree file live in AppSettings, read by the
' constructor and Load and written back in Closing, while unsaved tree edits are tracked by
' TreeView1.HasChanges and go through CloseFile before any file switch.
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Data.OleDb
Imports valtaNo

Imports System.Text
Imports System.IO
Imports System.IO.Directory
Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.Reflection


Public Class Form1

    Public Event OnErrorLog(ByVal ErrorMsg As String)

#Region "Variablen"
    ''' <summary>
    ''' Helper form reused by every popup: ShowMenue shrinks it to one pixel at the screen origin
    ''' and uses it as the owner of ContextMenu1, and chosen entries are passed to it for insertion
    ''' or case conversion.
    ''' </summary>
    Dim frm2 As New Form2
    ''' <summary>
    ''' Full path of the XML tree being edited. MenuNew sets it to empty, which makes MenuSave fall
    ''' through to Save As; it also decides which category ShowMenue checks.
    ''' </summary>
    Dim strTreeFile As String
    ''' <summary>
    ''' Path of the text file that ReadCodegen reads for the %code% placeholder.
    ''' </summary>
    Dim strCodegen As String
    Dim cfgPath As String = Application.StartupPath + "\PhraseWriter.cfg"
    ''' <summary>
    ''' Salutation database; whether the file exists switches the %anrede_...% placeholders on or
    ''' off in ReplaceParameter, in the help label and in the text box menu.
    ''' </summary>
    Dim strDbPath As String = Application.StartupPath + "\namen.mdb"
    ''' <summary>
    ''' Popup item the mouse last rested on; TimerBalloon_Tick shows the balloon for it.
    ''' </summary>
    Dim selContextItem As MyMenuItem
    Dim swErrorLog As New ErrorLog(Application.StartupPath + "\error.log")
    ''' <summary>
    ''' Node that was selected when the text box got focus. LostFocus stores the edited RTF into
    ''' this node rather than into whatever is selected by then.
    ''' </summary>
    Dim nCurrentNode As TreeNode
    ''' <summary>
    ''' Set only on a real exit request; while it is False, WndProc turns WM_CLOSE into a minimize
    ''' to the tray.
    ''' </summary>
    Dim bCloseApp As Boolean = False
    ''' <summary>
    ''' True when the popup was opened by right-clicking the tray icon; ShowBallonTooltip shows no
    ''' balloon in that case.
    ''' </summary>
    Dim bMenuFromNotifyIcon As Boolean = False
    ''' <summary>
    ''' Guard that makes Form1_Load run its body only once.
    ''' </summary>
    Dim bLoaded As Boolean = False
    ''' <summary>
    ''' Id of the registered message PhraseWriter_Activate. Main sends the same message from a
    ''' second instance, and WndProc answers it with ShowWindow. It stays 0 until Load registers it.
    ''' </summary>
    Dim MsgActivate As Integer
    ''' <summary>
    ''' Message filter installed in Load; its three events switch the language, close the program or
    ''' open the popup on outside request.
    ''' </summary>
    Dim MyMessageQueue As New MessageQueue()
    ''' <summary>
    ''' Last location of the window while it was not minimized, which ShowWindow restores after the
    ''' form was hidden to the tray.
    ''' </summary>
    Dim ptLastLocation As Point
    ''' <summary>
    ''' The toolbar buttons are fields so Toolbar_ButtonClick can tell them apart by reference.
    ''' </summary>
    Dim NewButton As New System.Windows.Forms.ToolBarButton
    Dim OpenButton As New System.Windows.Forms.ToolBarButton
    Dim SaveButton As New System.Windows.Forms.ToolBarButton
    Dim MoveUpButton As New System.Windows.Forms.ToolBarButton
    Dim MoveDownButton As New System.Windows.Forms.ToolBarButton
    Dim SettingsButton As New System.Windows.Forms.ToolBarButton

    '*** Menus
    Dim mnuSave As New valtaNo.UltimateMenuItem("", "mnuSave", DivFunctions.GetvaltaNoIcon("save.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None)
    ''' <summary>
    ''' The file and edit items are fields so InitContextMnu can switch their Enabled state.
    ''' MainMenu_Click selects on names such as "mnuSaveAs", and InitMenue sets the captions later.
    ''' </summary>
    Dim mnuSaveAs As New valtaNo.UltimateMenuItem("", "mnuSaveAs", Nothing, AddressOf Me.MainMenu_Click, Shortcut.None)
    Dim mnuImport As New valtaNo.UltimateMenuItem("", "mnuImport", Nothing, AddressOf Me.MainMenu_Click, Shortcut.None)
    Dim mnuRename As New valtaNo.UltimateMenuItem("", "mnuRename", Nothing, AddressOf Me.MainMenu_Click, Shortcut.None)
    Dim mnuDelete As New valtaNo.UltimateMenuItem("", "mnuDelete", DivFunctions.GetvaltaNoIcon("delete.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None)
    Dim mnuNewItem As New valtaNo.UltimateMenuItem("", "mnuNewItem", DivFunctions.GetvaltaNoIcon("addfeed.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None)
    Dim mnuCopyItem As New valtaNo.UltimateMenuItem("", "mnuCopyItem", DivFunctions.GetvaltaNoIcon("copy.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None)
    Dim mnuSortNode As New valtaNo.UltimateMenuItem("", "mnuSortNode", DivFunctions.GetEmbeddedIconFromAssembly("PhraseWriter.sort.ico", System.Reflection.Assembly.GetExecutingAssembly()).ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None)

    '*** Context Menu Textbox
    Dim cmTxtCut As New valtaNo.PelleLia.MenuItem("cmTxtCut", DivFunctions.GetvaltaNoIcon("cut.ico"), AddressOf Me.ContextTextbox_OnClick)
    ''' <summary>
    ''' The text box menu items are fields so ContextTextBox_Popup can enable them from the
    ''' selection and clipboard state; ContextTextbox_OnClick tells them apart by name.
    ''' </summary>
    Dim cmTxtCopy As New valtaNo.PelleLia.MenuItem("cmTxtCopy", DivFunctions.GetvaltaNoIcon("copy.ico"), AddressOf Me.ContextTextbox_OnClick)
    Dim cmTxtPaste As New valtaNo.PelleLia.MenuItem("cmTxtPaste", DivFunctions.GetvaltaNoIcon("paste.ico"), AddressOf Me.ContextTextbox_OnClick)
    Dim cmTxtFont As New valtaNo.PelleLia.MenuItem("cmTxtFont", AddressOf Me.ContextTextbox_OnClick)

    '** Resoucre Manager
    Dim resources As System.Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager("PhraseWriter", Application.StartupPath, Nothing)
#End Region

    ''' <summary>
    ''' Runs before InitializeComponent so that visual styles and the UI culture are already in
    ''' force when the designer controls and their texts are created. Menus and toolbar are built
    ''' afterwards because they add items to controls the designer creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        If OSFeature.Feature.IsPresent(OSFeature.Themes) Then
            Application.EnableVisualStyles()
            Application.DoEvents()
        End If

        AppSettings.Initialize(Application.StartupPath + "\PhraseWriter.cfg")
        ' A stored language takes priority; otherwise the system's two-letter language is saved so
        ' later starts use it.
        If AppSettings.GetOption("Language") <> "" Then
            Try
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(AppSettings.GetOption("Language"))
            Catch ex As Exception
                ' An unknown culture name falls back to the invariant culture instead of stopping
                ' the start.
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("", False)
            End Try
        Else
            AppSettings.SetOption("Language", System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.ToString())
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        InitMenue()
        InitToolbar()
    End Sub

#Region "Main Prog"
    ''' <summary>
    ''' Single-instance entry point. The first process keeps the named mutex alive for its whole
    ''' run; any later start signals that process and ends.
    ''' </summary>
    <STAThread()> Protected Shared Sub Main()
        '**
        '**Hier wird am Programmeintritt "geprüft ob das Main Formular bereits läuft, wenn ja, wird es aktiviert und das frisch hochgefahrene
        '**Progrogam beendet...
        '**
        Dim blnNew As Boolean
        Dim m As New System.Threading.Mutex(True, _
          "{371157DE-088C-46d7-BE6F-0C3E100FC2B3}", blnNew)
        ' Mono's named mutex is not seen by other processes, so a running window counts too.
        If Not blnNew OrElse Win32API.Funktionen.FindWindow(Nothing, "PhraseWriter") <> IntPtr.Zero Then
            ' Index 0 is the program path, so a "minimize" argument at position 1 or later marks a
            ' silent start: the second instance then ends without bringing the first one forward.
            If Array.IndexOf(Environment.GetCommandLineArgs, "minimize") <= 0 Then
                Dim hWndTarget As IntPtr
                Dim MessageKey As Integer
                ' RegisterWindowMessage returns the same id in every process for the same name,
                ' which is how the running instance recognizes this message in WndProc.
                MessageKey = Win32API.Funktionen.RegisterWindowMessage("PhraseWriter_Activate")
                hWndTarget = Win32API.Funktionen.FindWindow(Nothing, "PhraseWriter")
                If Not hWndTarget.Equals(IntPtr.Zero) Then
                    Win32API.Funktionen.SendMessage(hWndTarget, MessageKey, 0, 0)
                    Win32API.Funktionen.SetForegroundWindow(hWndTarget.ToInt32())
                End If
            End If
            Application.Exit()
            Exit Sub
        Else
            ' Ownership is released at once, but handle m stays open until Application.Run
            ' returns, so the named mutex keeps existing and later starts get blnNew False.
            m.ReleaseMutex()
        End If
        Application.Run(New Form1)
        m.Close()
    End Sub
#End Region

#Region "Init  - Main Menu- Textbox- Variablen- Notifyicon- TreeView- Toolbar"

    ''' <summary>
    ''' Mirrors one tree level into ContextMenu1 and recurses into each node's children. Every item
    ''' carries the node's Tag (the RTF) and the node's handle as an id, and a child finds its
    ''' parent's menu item through GetParentItemByID using the parent's handle. Each item is added
    ''' before the recursion so that its children can find it.
    ''' </summary>
    Private Sub CreateContextMenue(ByVal tNodeCol As TreeNodeCollection)
        '**
        '** TreeNodes als Menüeinträge ins Kontextmenü übernehmen
        '**
        Dim MenuFunc As New MyMenuFunc
        Dim NewItem As MyMenuItem
        Dim ParentItem As MyMenuItem
        Dim ParentNode As TreeNode
        Dim tNode As TreeNode

        For Each tNode In tNodeCol
            NewItem = New MyMenuItem(tNode.Text, tNode.Tag, tNode.Handle.ToString(), AddressOf Context_OnClick, AddressOf Context_OnSelect)
            If tNode.Parent Is Nothing Then
                ContextMenu1.MenuItems.Add(NewItem)
            Else
                MenuFunc.ParentItem = Nothing
                ParentItem = CType(MenuFunc.GetParentItemByID(tNode.Parent.Handle.ToString(), ContextMenu1.MenuItems), MyMenuItem)
                If Not ParentItem Is Nothing Then
                    ParentItem.MenuItems.Add(NewItem)
                    ParentNode = tNode.Parent
                End If
            End If
            CreateContextMenue(tNode.Nodes)
        Next

        ' ParentItem is local to this call, so it is the submenu of the node whose children were
        ' just listed. Only a node with at least one child gets this separator and the add-entry
        ' item, which is tagged with that node so AddFromClipboard_OnClick adds beneath it. The
        ' top level never sets ParentItem; ShowMenue adds the root add item itself.
        If Not ParentItem Is Nothing Then
            ParentItem.MenuItems.Add("-")
            NewItem = New MyMenuItem(DivFunctions.SearchResString("txtAddFeed", "Eintrag hinzufügen"), ParentNode, AddressOf AddFromClipboard_OnClick, AddressOf Context_OnSelect)
            NewItem.DefaultItem = True
            ParentItem.MenuItems.Add(NewItem)
        End If
    End Sub

    ''' <summary>
    ''' A minimize, including the one WndProc makes out of WM_CLOSE, sends the window to the tray.
    ''' </summary>
    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If Me.WindowState = FormWindowState.Minimized Then
            HideWindow()
        End If

        If Me.WindowState = FormWindowState.Normal Then
        End If

    End Sub

    ''' <summary>
    ''' A right click on the tray icon opens the phrase popup with balloons suppressed; the hotkey
    ''' path clears the flag again.
    ''' </summary>
    Private Sub NotifyIcon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            'System Notification fix
            bMenuFromNotifyIcon = True

            ShowMenue()
        End If
    End Sub

    Private Sub NotifyIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon.DoubleClick
        ShowWindow()
    End Sub

    ''' <summary>
    ''' Close requests become minimizes unless Exit or UpdateFromEc set bCloseApp. The activation
    ''' message from a second instance is handled here and not passed to the base class.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        '**
        '**WindowMessages fuer Minimize abfangen und weitergeben.
        '**Sowie Nachrichtenhandling unserer eigenen Message
        '**

        'Abfangen von Windows Messages
        Dim iMsg As Integer
        iMsg = &H10 'WM_CLOSE
        If (m.Msg = iMsg) And Not bCloseApp Then
            Me.WindowState = FormWindowState.Minimized
            Exit Sub
        End If

        If m.Msg = MsgActivate Then
            ShowWindow()
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    ''' <summary>
    ''' Reaction to an outside update message: the program closes itself, bypassing the tray, unless
    ''' the bIntern option is true.
    ''' </summary>
    Private Sub UpdateFromEc()
        If Not CBool(AppSettings.GetOption("bIntern", "false")) Then
            bCloseApp = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Takes over the language of another program. The default value of a registry key under
    ''' HKEY_CLASSES_ROOT names a folder whose lang\lang.ini is read through GetKey("Actual",
    ''' "Default"). If the key is missing, RegKey is Nothing and the exception handler leaves. The
    ''' codes map ger to de, cze to cs and anything else to en; the choice is stored and the form's
    ''' texts are reloaded.
    ''' </summary>
    Private Sub ChangeLangFromEC()
        Dim strLangIniPath As String = ""
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey("AlmeBex\\SellaLor\\Home")
            strLangIniPath = CStr(RegKey.GetValue("", "") & "\lang\lang.ini")
            RegKey.Close()
        Catch ex As Exception
            Exit Sub 'kein Pfad in der Registry
        End Try

        If Not System.IO.File.Exists(strLangIniPath) Then Exit Sub
        Dim EcLangIni As New valtaNo.INI.IniFile(strLangIniPath, False)
        Dim KeySourceLangIni As valtaNo.INI.Key = EcLangIni.GetKey("Actual", "Default")

        Try
            If KeySourceLangIni.Value.ToLower = "ger" Then
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("de")
                AppSettings.SetOption("Language", "de")
            ElseIf KeySourceLangIni.Value.ToLower = "cze" Then
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("cs")
                AppSettings.SetOption("Language", "cs")
            Else
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en")
                AppSettings.SetOption("Language", "en")
            End If
        Catch exeption As Exception
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("", False)
        End Try
        ChangeUISettings()
    End Sub

    ''' <summary>
    ''' Order matters here: the position and the config values are read before LoadFile, which needs
    ''' strTreeFile. The activation message is registered near the end, and until then WndProc
    ''' cannot recognize it.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '**************************************************************************
        '** Das "Load" Form Ereignis.
        '**************************************************************************

        ' Mono raises Load again whenever the window is recreated (ShowInTaskbar); it runs once.
        If bLoaded Then Exit Sub
        bLoaded = True
        Dim strArgs As String
        Dim arrArgs As String() = Environment.GetCommandLineArgs()
        ' A "minimize" argument starts the program straight in the tray.
        If arrArgs.Length > 1 Then
            For Each strArgs In arrArgs
                If strArgs.ToLower = "minimize" Then
                    HideWindow()
                    ' Without a compositor Opacity 0 does not hide the form, so it is hidden once shown.
                    Me.BeginInvoke(New MethodInvoker(AddressOf Me.Hide))
                End If
            Next strArgs
        End If

        'Set up the MessageQueue and its events.
        Application.AddMessageFilter(MyMessageQueue)
        AddHandler MyMessageQueue.ChangeLanguageMsg, AddressOf Me.ChangeLangFromEC
        AddHandler MyMessageQueue.AlmebexUpdateMsg, AddressOf Me.UpdateFromEc
        AddHandler MyMessageQueue.AlmebexShowMenue, AddressOf Me.ShowMenueFromEC
        '**
        '**valtaNo Errorlog
        '**

        AddHandler ErrorLog.DllError, AddressOf DllError

        '**
        '**Postion lesen
        '**
        ReadPosition()

        '**
        '**Konfig Werte lesen
        '**--> Aktuelle Treedatei(default.xml)
        ''
        ReadConfigValues()

        '*****************************
        '* Init Tree
        '*****************************
        TreeView1.RaiseDragDropEvent = False
        LoadFile()

        '*****************************
        '* Init Context Menue Textbox
        '*****************************
        InitContextTextbox()

        '*****************************
        '* Init Textbox Font Items
        '*****************************
        InitTextbox()

        '** Show Activate message
        MsgActivate = Win32API.Funktionen.RegisterWindowMessage("PhraseWriter_Activate")
        ChangeUISettings()

        If System.Environment.OSVersion.Platform = PlatformID.Win32Windows Then
            TreeView1.ContextMenu = Nothing
        End If

        ' When the program starts minimized the form stays transparent; otherwise an Opacity above
        ' 1 is taken as fully opaque.
        If Me.WindowState <> FormWindowState.Minimized Then
            Me.Opacity = 100
        End If

        If CBool(AppSettings.GetOption("bIntern", "false")) Then
            Dim MyFileWatcher As New MyFileWatcher
        End If
    End Sub

    ''' <summary>
    ''' Re-reads strTreeFile and strCodegen from AppSettings and rebuilds the placeholder help in
    ''' Label1; it is called in Load and after the settings dialog. A stored tree file that no
    ''' longer exists falls back to default.xml in the program folder.
    ''' </summary>
    Private Sub ReadConfigValues()
        strTreeFile = AppSettings.GetOption("strTreeFile", System.IO.Path.Combine(Application.StartupPath, "default.xml"))

        If Not System.IO.File.Exists(strTreeFile) Then
            strTreeFile = System.IO.Path.Combine(Application.StartupPath, "default.xml")
        End If

        strCodegen = AppSettings.GetOption("strCodegen", "Z:\obtatro\codegen.txt")

        ' With Init True, ReplaceParameter skips the database salutations, which would read the
        ' clipboard; the label shows each date token next to its current value.
        Label1.Text = "%shortdate% = " + ReplaceParameter("%shortdate%", True) + vbNewLine
        Label1.Text += "%longdate% = " + ReplaceParameter("%longdate%", True) + vbNewLine
        Label1.Text += "%datetime% = " + ReplaceParameter("%datetime%", True) + vbNewLine
        Label1.Text += "%longtime% = " + ReplaceParameter("%longtime%", True) + vbNewLine
        Label1.Text += "%shorttime% = " + ReplaceParameter("%shorttime%", True) + vbNewLine
        ' The internal placeholders are listed only when bIntern is true, the same condition
        ' InitContextTextbox uses for its menu items.
        If CBool(AppSettings.GetOption("bIntern", "false")) Then
            Label1.Text += "%code% = Seriennummer wird aus " + strCodegen + " ausgelesen" + vbNewLine + vbNewLine
            Label1.Text += "%tolower% = Text in der Zwischenablage in Kleinbuchstaben konvertieren" + vbNewLine
            Label1.Text += "%toupper% = Text in der Zwischenablage in Großbuchstaben konvertieren" + vbNewLine

            Label1.Text += "%tolowercopyclipboard% = Markierung in Kleinbuchstaben konvertieren" + vbNewLine
            Label1.Text += "%touppercopyclipboard% = Markierung in Großbuchstaben konvertieren" + vbNewLine
            Label1.Text += "%copytoclipboard%="""" = Text in Anführungszeichen in Zwischenablage kopieren" + vbNewLine


            Label1.Text += "%startapp=<Pfad>%" + " = Anwendung <Pfad> wird gestartet" + vbNewLine
            Label1.Text += "%startappminimized=<Pfad>%" + " = Anwendung <Pfad> wird minimiert gestartet" + vbNewLine
            Label1.Text += "%startappandwait=<Pfad>%" + " = Anwendung <Pfad> wird gestartet und gewartet bis Anwendung beendet wurde" + vbNewLine
            Label1.Text += "%CreateAssemblyFromCode%" + " = VB.NET Code ausführen" + vbNewLine

            Label1.Text += "%CreateAssemblyFromFile=<Pfad>% = VB.NET Datei in <Pfad> wird ausgeführt. Dabei wird die Funktion Main aufgerufen" + vbNewLine
            Label1.Text += "%cmd%="""" = DOS Befehl ausführen. Ausgabe wird in cmd.log gespeichert." + vbNewLine
            Label1.Text += "%RenameJpgToExifDate% = Umbennen von JPG Dateien in das Datum, das in den EXIF Informationen gespeichert ist (Aufnahmedatum bei Digitalkameras)." + vbNewLine

            If System.IO.File.Exists(strDbPath) Then
                Label1.Text += "%anrede_deu% = Deutsche Anrede wird aus DB ausgelesen (Vorname muss in der Zwischenablage liegen)" + vbNewLine
                Label1.Text += "%anrede_eng% = Englische Anrede wird aus DB ausgelesen (Vorname muss in der Zwischenablage liegen)" + vbNewLine
            End If
        End If

        ' The status bar shows the hotkey as text built by GetShortCut.
        StatusShortcut.Text = GetShortCut()
    End Sub

    Private Sub ReadPosition()
        '
        ' Fenster Pos + Size
        '
        Try
            Dim ScreenWidth As Integer = 0
            Dim ScreenHeight As Integer = 0


            Splitter2.SplitPosition = CType(AppSettings.GetOption("SplitPosition", CStr(Splitter2.SplitPosition)), Integer)
            Splitter1.SplitPosition = CType(AppSettings.GetOption("SplitPosition1", CStr(Splitter1.SplitPosition)), Integer)
            Me.Location = AppSettings.GetOptionPoint("AppLocation", Me.Location)
            Me.Size = AppSettings.GetOptionSize("AppSize", Me.Size)

            Dim Screen As Screen
            ' The limits are the right and bottom edges of the stored monitor's working area. For
            ' example, a working area at X 1920 with width 1920 gives 3840, so a saved X of 3835
            ' is past 3830 and the window moves to X 10. If no screen name matches, both limits
            ' stay 0 and every coordinate above -10 is reset to 10.
            For Each Screen In Screen.AllScreens
                ' Compares at most the first 12 characters of the device name, the length of
                ' "\\.\DISPLAY1", which is also how WriteconfigValues stores it.
                If Strings.Left(Screen.DeviceName, 12) = AppSettings.GetOption("Monitor", "\\.\DISPLAY1") Then
                    ScreenWidth = Screen.WorkingArea.X + Screen.WorkingArea.Width
                    ScreenHeight = Screen.WorkingArea.Y + Screen.WorkingArea.Height
                End If
            Next

            '** Oben Links Taskleiste -> 10,10 verschieben
            If Me.Location.X > ScreenWidth - 10 Then
                Me.Location = New Point(10, Me.Location.Y)
            End If

            If Me.Location.Y > ScreenHeight - 10 Then
                Me.Location = New Point(Me.Location.X, 10)
            End If

        Catch ex As Exception
            ' A bad stored value ends the restore at that point; whatever was set before it stays.
            swErrorLog.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Geometry is saved only while the window is not minimized, because a minimized form has no
    ''' usable position; the file paths are saved in every case. This only sets options, and Closing
    ''' calls AppSettings.Store afterwards.
    ''' </summary>
    Private Sub WriteconfigValues()
        If Me.WindowState <> FormWindowState.Minimized Then

            AppSettings.SetOption("AppLocation", Me.Location)
            AppSettings.SetOption("AppSize", Me.Size)
            AppSettings.SetOption("Monitor", Strings.Left(Screen.FromControl(Me).DeviceName, 12))
            AppSettings.SetOption("SplitPosition", Splitter2.SplitPosition)
            AppSettings.SetOption("SplitPosition1", Splitter1.SplitPosition)
        End If

        AppSettings.SetOption("strTreeFile", strTreeFile)
        AppSettings.SetOption("strCodegen", strCodegen)

    End Sub

    ''' <summary>
    ''' The hotkeys are unregistered once the form has closed.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Me.RemoveHandle()
    End Sub
#End Region

#Region " Hotkeys registrieren + ausführen "
    ''' <summary>
    ''' Builds the single global hotkey from two options: kKeyCode, parsed by KeysConverter, and
    ''' kModifiers, searched case-insensitively for control, shift and alt. For example, kModifiers
    ''' "Control, Alt" with kKeyCode "P" gives Control plus Alt with key P. Nothing is registered
    ''' when the key or the modifiers are zero, so a hotkey always needs a modifier. Each call adds
    ''' one HotKeyPressed handler, so every call pairs with RemoveHandle.
    ''' </summary>
    Private Sub RegisterHandle()
        '**
        '** Alle Hotkeys registrieren
        '**

        Dim kmcConverter As New KeysConverter
        Dim HotModifiers As valtaNo.HotKey.HotKey.HotKeyModifiers
        Dim HotkeyKeyCode As System.Windows.Forms.Keys
        Try
            HotkeyKeyCode = CType(kmcConverter.ConvertFromString(AppSettings.GetOption("kKeyCode", 0)), Keys)
            Dim strModifiers As String = AppSettings.GetOption("kModifiers", 0)
            If strModifiers.ToLower.IndexOf("control") > -1 Then
                HotModifiers = HotModifiers Or valtaNo.HotKey.HotKey.HotKeyModifiers.Control
            End If

            If strModifiers.ToLower.IndexOf("shift") > -1 Then
                HotModifiers = HotModifiers Or valtaNo.HotKey.HotKey.HotKeyModifiers.Shift
            End If

            If strModifiers.ToLower.IndexOf("alt") > -1 Then
                HotModifiers = HotModifiers Or valtaNo.HotKey.HotKey.HotKeyModifiers.Alt
            End If

            AddHandler HotKeyPressed, AddressOf hotKey_Pressed
            Dim hk As New valtaNo.HotKey.HotKey("PhraseWriterHotKey", HotkeyKeyCode, HotModifiers)
            If Not hk.KeyCode = 0 And Not hk.Modifiers = 0 Then
                HotKeys.Add(hk)
            End If

        Catch exc As Exception
            swErrorLog.WriteLine(exc.ToString)

        Finally
            kmcConverter = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the handler and empties HotKeys; callers run it before RegisterHandle so the key
    ''' and the handler never exist twice.
    ''' </summary>
    Private Sub RemoveHandle()
        RemoveHandler HotKeyPressed, AddressOf hotKey_Pressed
        HotKeys.Clear()
    End Sub

    ''' <summary>
    ''' Hotkey path: unlike the tray icon path, it allows balloons.
    ''' </summary>
    Private Sub hotKey_Pressed(ByVal sender As Object, ByVal e As valtaNo.HotKey.HotKeyPressedEventArgs)
        bMenuFromNotifyIcon = False 'show ballon tooltip
        ShowMenue()
    End Sub

    ''' <summary>
    ''' Outside request to show the popup; FromMessage True leaves out the Exit item.
    ''' </summary>
    Private Sub ShowMenueFromEC()
        bMenuFromNotifyIcon = False
        ShowMenue(True)
    End Sub

#End Region

#Region "Clipboard"
    ''' <summary>
    ''' Rebuilds ContextMenu1 from scratch on every call, so tree edits show at once. The menu holds
    ''' the tree, a root add-entry item, the Categories submenu, Settings and, except for outside
    ''' requests, Exit. The target window is found before frm2 is shown, because showing frm2
    ''' changes which window is in front. frm2 is squeezed to one pixel at the origin and serves as
    ''' the owner; the menu opens at the mouse position, and frm2 is hidden again after the Show
    ''' call.
    ''' </summary>
    Private Sub ShowMenue(Optional ByVal FromMessage As Boolean = False)
        Dim ptMousePosition As Point

        frm2.ForegroundWindow = SearchForegroundWindow()

        frm2.Show()
        ContextMenu1.MenuItems.Clear()
        CreateContextMenue(TreeView1.Nodes)
        ContextMenu1.MenuItems.Add("-")
        ' The root add item has a Nothing tag, so AddFromClipboard_OnClick adds the new entry at
        ' the top level.
        Dim NewItem As New MyMenuItem(DivFunctions.SearchResString("txtAddFeed", "Eintrag hinzufügen"), Nothing, AddressOf AddFromClipboard_OnClick, AddressOf Context_OnSelect)
        NewItem.DefaultItem = True
        ContextMenu1.MenuItems.Add(NewItem)

        '** Categories
        Dim ItemCat As New MyMenuItem(DivFunctions.SearchResString("txtCategories", "Kategorien"), "")
        Dim Categorie As MyMenuItem
        Dim strFile As String
        ' Every XML file in the program folder is a category. The current one is checked by a
        ' case-insensitive full path compare. A file opened from another folder is therefore not
        ' listed and never checked. The pattern is lower case, as the file names are, since it is
        ' case-sensitive under Mono.
        For Each strFile In System.IO.Directory.GetFiles(Application.StartupPath, "*.xml")
            Categorie = New MyMenuItem(System.IO.Path.GetFileNameWithoutExtension(strFile), strFile, AddressOf ChangeXMLFile_OnClick)
            ItemCat.MenuItems.Add(Categorie)

            If strFile.ToLower = strTreeFile.ToLower Then
                Categorie.Checked = True
            End If
        Next
        ContextMenu1.MenuItems.Add(ItemCat)

        '** Settings
        ContextMenu1.MenuItems.Add(New MyMenuItem( _
        DivFunctions.SearchResString("txtSettings", "Einstellungen"), "", AddressOf Context_ShowForm, AddressOf Context_OnSelect))
        If Not FromMessage Then
            ContextMenu1.MenuItems.Add(New MyMenuItem( _
            DivFunctions.SearchResString("txtExit", "Beenden"), "", AddressOf Context_exit, AddressOf Context_OnSelect))
        End If

        ptMousePosition = DivFunctions.GetMousePos()

        'Activate on show will send the creator form to the back.
        frm2.Activate()

        With frm2
            .Width = 1
            .Height = 1
            .Left = 0
            .Top = 0
        End With

        ContextMenu1.Show(frm2, ptMousePosition)
        frm2.Hide()
    End Sub

    ''' <summary>
    ''' Returns the first window from EnumWin.GetWindowList whose class name is not in the
    ''' comma-separated IgnoreWindow option, or 0 when the list is empty or every window is ignored.
    ''' Names must match exactly, with no trimming: "A, B" ignores "A" and " B". An empty option
    ''' splits into one empty name, so in that case only windows with an empty class name are
    ''' skipped.
    ''' </summary>
    Private Function SearchForegroundWindow() As Integer
        Dim zuletztAktiv As Integer
        Dim EnumWin As New EnumWindows
        Dim strClassName As String
        Dim bIgnoreWindow As Boolean = False

        Dim aZuletztAktiv() As Integer = EnumWin.GetWindowList()
        Dim aIgnorierteFenster() As String = Split(AppSettings.GetOption("IgnoreWindow", ""), ",")

        If aZuletztAktiv.Length > 0 Then
            Dim fenster As Integer
            For Each fenster In aZuletztAktiv
                strClassName = EnumWin.ClassName(fenster)
                bIgnoreWindow = False
                Dim str As String
                For Each str In aIgnorierteFenster
                    If str = strClassName Then
                        bIgnoreWindow = True
                    End If
                Next
                If Not bIgnoreWindow Then
                    Return fenster
                End If
                strClassName = ""
            Next
        End If
        Return zuletztAktiv

    End Function

    ''' <summary>
    ''' Moves while minimized are skipped, so ptLastLocation keeps the last visible position.
    ''' </summary>
    Private Sub Form1_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        '**
        '** Save last position
        '**
        If Me.WindowState <> FormWindowState.Minimized Then
            ptLastLocation = Me.Location
        End If
    End Sub

    ''' <summary>
    ''' ShowInTaskbar doubles as the visibility flag: HideWindow clears it, so this body runs only
    ''' for a hidden form. Changing ShowInTaskbar makes WinForms recreate the window handle, which
    ''' is why HandleCreated registers the hotkey again.
    ''' </summary>
    Public Sub ShowWindow()
        '**
        '**show window 
        '**
        If Not Me.ShowInTaskbar Then ' prevent code executing before window has compeleted loading
            ' Mono can drop the hidden form's window after the recreation in Load; Show needs one.
            If Not Me.IsHandleCreated Then Me.CreateHandle()
            Me.ShowInTaskbar = True
            Me.Show()
            Me.WindowState = FormWindowState.Normal
            Me.Location = ptLastLocation
            Me.Opacity = 100
            NotifyIcon.Visible = False
            Me.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of ShowWindow. The tray icon takes over while the form is out of the taskbar and
    ''' hidden, and the same guard makes a second minimize do nothing.
    ''' </summary>
    Public Sub HideWindow()
        If Me.ShowInTaskbar Then
            Me.ShowInTaskbar = False
            NotifyIcon.Icon = DivFunctions.GetvaltaNoIcon("paste.ico")
            NotifyIcon.Visible = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Unregisters the hotkey when the window handle goes away, whether the form is closing or
    ''' being recreated.
    ''' </summary>
    Private Sub Form1_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleDestroyed
        If HotKeys.Count > 0 Then
            RemoveHandle()
            HotKeys.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Runs for the first handle and again on each recreation, for example when ShowInTaskbar
    ''' changes. Old registrations are removed first, so only one hotkey and one handler exist.
    ''' </summary>
    Private Sub Form1_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated
        If HotKeys.Count > 0 Then
            RemoveHandle()
        End If

        RegisterHandle()
    End Sub
#End Region

#Region "Strukturierte Einträge"
    ''' <summary>
    ''' Replaces the tree with the contents of strTreeFile and marks it unchanged. Icons are
    ''' assigned after loading from each node's child count, and the selection and text box are
    ''' cleared first so that no text from the old tree remains on screen.
    ''' </summary>
    Private Sub LoadFile()
        '**
        '**TreeNodes aus Cfg Datei laden und Symbol zúweisen
        '**
        TreeView1.Nodes.Clear()
        TreeView1.SelectedNode = Nothing ' Mono keeps a removed node selected
        TextBox1.Clear()
        TreeView1.LoadFromXml(strTreeFile)

        For Each tnItem As TreeNode In TreeView1.Nodes
            SetNodeImage(tnItem)
        Next

        StatusFilename.Text = strTreeFile
        StatusZoom.Text = "Zoom: 100%"
        TreeView1.HasChanges = False
    End Sub

    ''' <summary>
    ''' Nodes with children get image 1, or 0 while selected; leaves get 2 either way. It recurses
    ''' through the subtree, and callers run it again after every structural change because a node
    ''' turns from leaf to folder or back when it gains or loses children.
    ''' </summary>
    Private Sub SetNodeImage(ByVal n As TreeNode)
        If Not n Is Nothing Then
            If n.Nodes.Count > 0 Then
                n.ImageIndex = 1
                n.SelectedImageIndex = 0
            Else
                n.ImageIndex = 2
                n.SelectedImageIndex = 2
            End If
            For Each nTemp As TreeNode In n.Nodes
                SetNodeImage(nTemp)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Only nodes without descendants hold text in Tag. The RTF setter throws on text that is not
    ''' RTF, so such a tag is shown as plain text, and folders show an empty box. SetTextDefault
    ''' runs first so that text without its own formatting uses the configured default font and
    ''' color.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        '**
        '**Gewählten Treeitem als RTF in Textbox anzeigen
        '**
        TextBox1.ResetText() 'Prevent Formating "Jumps"
        SetTextDefault()
        If TreeView1.SelectedNode.GetNodeCount(True) = 0 Then
            Try
                TextBox1.Rtf = CType(TreeView1.SelectedNode.Tag, String)

            Catch ex As Exception
                TextBox1.Text = CType(TreeView1.SelectedNode.Tag, String)
            End Try

        Else
            TextBox1.Rtf = ""
        End If

        StatusZoom.Text = "Zoom: 100%"
    End Sub

    ''' <summary>
    ''' Handles a click on a tree entry in the popup. The entry's tag is loaded into a scratch
    ''' RichTextBox to get its plain text, with the same RTF fallback as AfterSelect. Keywords are
    ''' tested in the order below, the first match decides, and a matched text is never inserted.
    ''' Only when nothing matches is the RTF passed to frm2.InsertText, with date, code and
    ''' salutation placeholders replaced.
    ''' </summary>
    Public Sub Context_OnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        '**************************************************************************************
        '** Lokale Vars
        '** mnuSelectedItem = Item in clipboard
        '**************************************************************************************

        Dim mnuSelectedItem As MyMenuItem = CType(sender, MyMenuItem)

        HideBallonTooltip() 'delete tooltip

        Dim rb As New RichTextBox
        Try
            rb.Rtf = CType(mnuSelectedItem.Tag, String)
        Catch ex As Exception
            rb.Text = CType(mnuSelectedItem.Tag, String)
        End Try

        If rb.Text = "" Then Exit Sub

        ' Line-based actions: if any of these keywords occurs, every line is scanned, and each
        ' line runs at most one action, tested in the order startapp, startappminimized,
        ' startappandwait, copytoclipboard, cmd. Each copytoclipboard line copies the first quoted
        ' value of the whole text, not of that line.
        If rb.Text.IndexOf("%startapp=") > -1 Or rb.Text.IndexOf("%startappminimized=") > -1 Or _
        rb.Text.IndexOf("%startappandwait=") > -1 Or rb.Text.IndexOf("%copytoclipboard%=") > -1 _
        Or rb.Text.IndexOf("%cmd%=") > -1 Then
            Dim str As String
            For Each str In rb.Lines
                If str.IndexOf("%startapp=") > -1 Then
                    StartApplication(str)
                Else
                    If str.IndexOf("%startappminimized=") > -1 Then
                        StartApplication(str, False, ProcessWindowStyle.Minimized)
                    Else
                        If str.IndexOf("%startappandwait=") > -1 Then
                            StartApplication(str, True)
                        Else
                            If str.IndexOf("%copytoclipboard%=") > -1 Then
                                CopyToClipBoard(rb.Text)
                            Else
                                If str.IndexOf("%cmd%=") > -1 Then
                                    CmdExecute(str)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            Exit Sub
        ElseIf rb.Text.IndexOf("%tolower%") > -1 Then
            frm2.ConvertText("tolower", False)
            Exit Sub

        ElseIf rb.Text.IndexOf("%tolowercopyclipboard%") > -1 Then
            frm2.ConvertText("tolower", True)
            Exit Sub

        ElseIf rb.Text.IndexOf("%touppercopyclipboard%") > -1 Then
            frm2.ConvertText("toupper", True)
            Exit Sub

        ElseIf rb.Text.IndexOf("%toupper%") > -1 Then
            frm2.ConvertText("toupper", False)
            Exit Sub

        ElseIf rb.Text.IndexOf("%CreateAssemblyFromCode%") > -1 Then
            AssemblyFromCode(rb.Text)
        ElseIf rb.Text.IndexOf("%CreateAssemblyFromFile=") > -1 Then
            AssemblyFromFile(rb.Text)
        ElseIf rb.Text.IndexOf("%RenameJpgToExifDate%") > -1 Then
            RenameJpgToExifDate()
        Else
            frm2.InsertText(ReplaceParameter(rb.Rtf))
        End If

        '** dispose
        mnuSelectedItem = Nothing
        rb = Nothing
    End Sub

    ''' <summary>
    ''' Returns the EXIF original date, or Nothing, which for DateTime is its minimum value, when
    ''' any step throws; RenameJpgToExifDate compares the result with Nothing to detect that case.
    ''' </summary>
    Private Function GetExifDate(ByVal strJpgFilename As String) As DateTime
        Dim objImage As Bitmap
        Dim objImgInfo As ExifReader
        Try
            objImage = New Bitmap(strJpgFilename)
            objImgInfo = New ExifReader(objImage)
            Return objImgInfo.DateTimeOriginal
        Catch
            Return Nothing
        Finally
            If Not objImgInfo Is Nothing Then
                objImgInfo.Dispose()
            End If
            objImage = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the chosen JPG files, without moving them, into a chosen folder under names built
    ''' from their EXIF date; files without a date are skipped. Cancelling either dialog or the
    ''' progress window, or choosing no files, throws and ends in the log. lngCounter feeds
    ''' ProgressBar1.Value, whose maximum is the number of files.
    ''' </summary>
    Private Sub RenameJpgToExifDate()
        Dim dlg As New System.Windows.Forms.OpenFileDialog
        Dim dlgFolder As New System.Windows.Forms.FolderBrowserDialog
        Dim CopyProgress As New CopyProgress

        Dim bShowProgress As Boolean = False
        Try
            Dim ExifDate As DateTime
            dlg.Filter = "JPG Datei (*.jpg)|*.jpg"
            dlg.Multiselect = True
            If dlg.ShowDialog = DialogResult.OK Then
                If dlg.FileNames.GetLength(0) < 1 Then
                    Throw New Exception("Keine Dateien vorhanden")
                End If

                Dim Zielverzeichnis As String
                Dim NewFilename As String
                dlgFolder.SelectedPath = System.IO.Path.GetDirectoryName(dlg.FileNames(0))
                If dlgFolder.ShowDialog = DialogResult.OK Then
                    Zielverzeichnis = dlgFolder.SelectedPath
                Else
                    Throw New Exception("Abbruch durch den Benutzer")
                End If

                ' Progress appears only for more than five files; smaller batches are copied
                ' without it and cannot be cancelled midway.
                If dlg.FileNames.GetLength(0) > 5 Then
                    CopyProgress.ProgressBar1.Maximum = dlg.FileNames.GetLength(0)
                    CopyProgress.TopMost = True
                    CopyProgress.Show()
                    bShowProgress = True
                End If

                Dim lngCounter As Integer = 1
                For Each FileName As String In dlg.FileNames
                    NewFilename = Zielverzeichnis
                    ExifDate = GetExifDate(FileName)
                    ' Prüfen ob Exif Information vorhanden sind
                    ' Kopieren der Datei(en)
                    If ExifDate <> Nothing Then
                        ' The name follows the current culture: short date plus long time, with
                        ' dots, colons and slashes replaced by underscores, so dd.MM.yyyy HH:mm:ss
                        ' becomes dd_MM_yyyy HH_mm_ss.jpg. Two photos taken in the same second get
                        ' the same name and trigger the overwrite question.
                        NewFilename = ExifDate.ToShortDateString + " " + ExifDate.ToLongTimeString
                        NewFilename = NewFilename.Replace(".", "_")
                        NewFilename = NewFilename.Replace(":", "_")
                        NewFilename = NewFilename.Replace("/", "_")
                        NewFilename = Zielverzeichnis + "\" + NewFilename + ".jpg"

                        'Progress Anzeigen und abbruchbedingung
                        If bShowProgress Then
                            CopyProgress.Label1.Text = "Kopiere: " + FileName + vbNewLine + "nach: " + NewFilename
                            CopyProgress.ProgressBar1.Value = lngCounter
                            If CopyProgress.Cancel Then
                                Throw New Exception("Abbruch durch den Benutzer")
                            End If
                        End If
                        ' DoEvents lets the progress window redraw and handle input, so Cancel can
                        ' change between files.
                        System.Windows.Forms.Application.DoEvents()

                        If System.IO.File.Exists(NewFilename) Then
                            If MsgBox(NewFilename + " ist bereits vorhanden." + vbNewLine + "Möchten Sie es ersetzen?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                System.IO.File.Copy(FileName, NewFilename, True)
                            End If
                        Else
                            System.IO.File.Copy(FileName, NewFilename, False)
                        End If
                    Else
                        'Progress Anzeigen und abbruchbedingung
                        If bShowProgress Then
                            CopyProgress.Label1.Text = "Keine EXIF Informationen verhanden" + vbNewLine + FileName + " kann nicht kopiert werden."
                            CopyProgress.ProgressBar1.Value = lngCounter
                            If CopyProgress.Cancel Then
                                Throw New Exception("Abbruch durch den Benutzer")
                            End If
                        End If
                        System.Windows.Forms.Application.DoEvents()

                    End If
                    lngCounter += 1

                Next
            End If

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)

        Finally
            CopyProgress.Close()
            CopyProgress = Nothing
            dlg = Nothing
            dlgFolder = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' The placeholder is replaced by the opening lines of namespace MyScript, class MyScriptClass
    ''' and function MyScriptFunction, and the closing lines are appended, so everything after the
    ''' placeholder becomes the function body. For example, "%CreateAssemblyFromCode%MsgBox(1)"
    ''' compiles to a function whose body is MsgBox(1). Text before the placeholder ends up ahead of
    ''' the Imports lines. The result of the call is discarded, and compile or run errors are
    ''' logged.
    ''' </summary>
    Private Sub AssemblyFromCode(ByVal strCode As String)

        Try
            strCode = strCode.Replace("%CreateAssemblyFromCode%", "Imports System.Windows.Forms" & vbCrLf & "Imports Microsoft.VisualBasic" & vbCrLf & "Namespace MyScript" & vbCrLf & _
            "Public Class MyScriptClass" & vbCrLf & "Public Function MyScriptFunction()" & vbCrLf)
            strCode += vbNewLine & "End Function" & vbNewLine & "End Class" & vbNewLine & "End Namespace"
            Dim asm As System.Reflection.Assembly
            asm = valtaNo.Scripting.CreateAssemblyFromCode(strCode)

            If asm Is Nothing Then Exit Sub

            Dim obj As Object
            Dim val As Object

            ' create instance of class
            obj = asm.CreateInstance("MyScript.MyScriptClass")
            ' get method info object of the method to execute
            Dim t As System.Type = obj.GetType()
            Dim mi As System.Reflection.MethodInfo = t.GetMethod("MyScriptFunction")
            ' call the method
            val = mi.Invoke(obj, Nothing)

        Catch ex As Exception
            'Log Error
            swErrorLog.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Example: "%CreateAssemblyFromFile=C:\s\a.vb%" is cut at the first "=" to "=C:\s\a.vb%", then
    ''' taken from index 1 up to the next "%" to give "C:\s\a.vb". The first type of the compiled
    ''' assembly is created with its parameterless constructor, and its public Main is invoked with
    ''' no arguments.
    ''' </summary>
    Private Sub AssemblyFromFile(ByVal strPath As String)
        Try
            '** Extract the filename from text
            strPath = strPath.Substring(strPath.IndexOf("="))
            strPath = strPath.Substring(1, strPath.IndexOf("%") - 1)
            If Not System.IO.File.Exists(strPath) Then
                MsgBox(DivFunctions.SearchResString("msgFileNotFound", "Datei nicht vorhanden") + vbNewLine + strPath, MsgBoxStyle.Critical)
                Exit Sub
            End If

            Dim asm As System.Reflection.Assembly
            asm = valtaNo.Scripting.CreateAssemblyFromFile(strPath)

            If asm Is Nothing Then
                swErrorLog.WriteLine("Error: ASM Is Nothing at AssemblyFromFile")
                Exit Sub
            End If

            Dim obj As Object
            Dim val As Object
            ' create instance of class
            obj = asm.CreateInstance(asm.GetTypes(0).ToString)
            ' get method info object of the method to execute
            Dim t As System.Type = obj.GetType()
            Dim mi As System.Reflection.MethodInfo = t.GetMethod("Main")

            If mi Is Nothing Then
                swErrorLog.WriteLine("Error: MI Is Nothing at AssemblyFromFile")
                Exit Sub
            End If
            ' call the method
            val = mi.Invoke(obj, Nothing)

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Restarts the balloon delay for each hovered item; separators and other item types fail the
    ''' type-name check and are ignored.
    ''' </summary>
    Private Sub Context_OnSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        '** Tooltip Manage
        If sender.GetType().Name = "MyMenuItem" Then
            TimerBalloon.Stop()
            selContextItem = CType(sender, valtaNo.MyMenuItem)
            TimerBalloon.Start()
        End If
    End Sub

    ''' <summary>
    ''' After the first balloon the interval drops to 1 ms, so later hovers in the same popup show
    ''' their balloon at once; ContextMenu1_Popup sets it back to 1000 for the next popup.
    ''' ShowBallonTooltip stops the timer, so each hover gives one balloon.
    ''' </summary>
    Private Sub TimerBalloon_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerBalloon.Tick
        '** Table Tooltip
        Try
            ShowBallonTooltip(selContextItem)
            TimerBalloon.Interval = 1
        Catch
            HideBallonTooltip()
        End Try
    End Sub

    Private Sub ContextMenu1_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup
        TimerBalloon.Interval = 1000 'To enable intervall by StartKey
    End Sub

    ''' <summary>
    ''' Balloons go through the tray icon, so they appear only while the window is hidden to the
    ''' tray, chkTooltip (default True) is on, and the popup did not come from the tray icon. Only
    ''' string tags are shown: the title is the item text and the body is the plain text with
    ''' placeholders replaced.
    ''' </summary>
    Private Sub ShowBallonTooltip(ByVal MnuItem As MyMenuItem)
        Dim rb As New RichTextBox
        Try

            If Not MnuItem.Tag Is Nothing Then
                If MnuItem.Tag.GetType().FullName = "System.String" Then

                    Try
                        rb.Rtf = CType(MnuItem.Tag, String)
                    Catch rtfException As Exception
                        rb.Text = CType(MnuItem.Tag, String)
                    End Try

                    If NotifyIcon.Visible And CBool(AppSettings.GetOption("chkTooltip", "True")) And Not bMenuFromNotifyIcon Then
                        Try
                            valtaNo.BalloonToolTip.NotifyBalloon(NotifyIcon, MnuItem.Text, ReplaceParameter(rb.Text), valtaNo.BalloonToolTip.BalloonMessageType.Info, 1)
                        Catch ex As Exception
                            ' If the balloon call throws, an empty balloon is shown instead.
                            valtaNo.BalloonToolTip.NotifyBalloon(NotifyIcon, "", "", valtaNo.BalloonToolTip.BalloonMessageType.Info, 1)
                        End Try
                    End If
                    If CBool(AppSettings.GetOption("chkTooltip", "True")) Then
                        If rb.Text = "" Then
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        Finally
            rb = Nothing
            TimerBalloon.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Stops any pending delay and replaces a visible balloon with an empty one; it runs when an
    ''' entry is clicked.
    ''' </summary>
    Private Sub HideBallonTooltip()
        TimerBalloon.Stop()

        '** Balloon disable
        valtaNo.BalloonToolTip.NotifyBalloon(NotifyIcon, "", "", valtaNo.BalloonToolTip.BalloonMessageType.Info, 0)
    End Sub

    ''' <summary>
    ''' Example: the line "%startapp=C:\dir\app.exe -x%" splits into an empty part and
    ''' "C:\dir\app.exe -x%", and the cut at "%" leaves "C:\dir\app.exe -x". ".exe" is at index 10,
    ''' and 10 + 5 = 15 is below the length 17, so the arguments are "-x" and the path is the first
    ''' 14 characters; the +5 skips ".exe" and one separator. A part without ".exe" is used whole
    ''' with no arguments, and only existing files are started.
    ''' </summary>
    Private Sub StartApplication(ByVal strText As String, Optional ByVal bWait As Boolean = False, Optional ByVal wStyle As ProcessWindowStyle = ProcessWindowStyle.Normal)
        '**
        '**Anwendung starten
        '**
        Try
            ' Relative paths are checked and started against the program folder.
            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)
            Dim strAppText As String()
            Dim strAppCmd As String
            Dim strAppStr As String
            If bWait Then
                strAppText = Split(strText, "%startappandwait=")
            Else
                If wStyle = ProcessWindowStyle.Normal Then
                    strAppText = Split(strText, "%startapp=")
                Else
                    strAppText = Split(strText, "%startappminimized=")
                End If
            End If

            Dim objProcess As Process
            For Each strAppStr In strAppText
                strAppCmd = ""
                If Not strAppStr = "" Then
                    If strAppStr.IndexOf("%") > -1 Then
                        strAppStr = strAppStr.Substring(0, strAppStr.IndexOf("%"))
                        ' ".exe" is found case-insensitively at its first occurrence, so anything
                        ' after it counts as arguments.
                        If strAppStr.ToLower.IndexOf(".exe") <> -1 Then
                            If strAppStr.ToLower.IndexOf(".exe") + 5 < strAppStr.Length Then
                                strAppCmd = strAppStr.Substring(strAppStr.ToLower.IndexOf(".exe") + 5)
                            End If
                            strAppStr = strAppStr.Substring(0, strAppStr.ToLower.IndexOf(".exe") + 4)
                        End If
                        '** Prüfen ob Datei *.exe vorhanden ist.
                        If System.IO.File.Exists(strAppStr) Then
                            ' löst das Anwendungsprogramm aus
                            objProcess = New Process()
                            objProcess.StartInfo.FileName = strAppStr
                            objProcess.StartInfo.Arguments = strAppCmd
                            objProcess.StartInfo.WindowStyle = wStyle
                            objProcess.StartInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(strAppStr)
                            objProcess.Start()
                            ' Waiting blocks this method but not the UI: the loop pumps messages
                            ' every 200 ms until the process ends, with WAIT shown in the status
                            ' bar.
                            If bWait Then
                                StatusProg.Text = "WAIT"
                                Do
                                    System.Windows.Forms.Application.DoEvents()
                                    System.Threading.Thread.Sleep(200)
                                Loop While Not objProcess.HasExited
                                StatusProg.Text = ""
                            End If

                            '** Prozess dispose
                            objProcess = Nothing
                        End If
                    End If
                End If
            Next strAppStr

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' 19 is the length of %copytoclipboard%=" including the opening quote, and the value ends at
    ''' the next quote. For example, the text %copytoclipboard%="abc" puts abc on the clipboard.
    ''' Text without a closing quote throws and is logged.
    ''' </summary>
    Private Sub CopyToClipBoard(ByVal strText As String)
        Dim dataObj As New System.Windows.Forms.DataObject

        Try
            '** Parameter kopieren
            strText = strText.Substring(strText.IndexOf("%copytoclipboard%=""") + 19)
            strText = strText.Substring(0, strText.IndexOf(""""))
            '** In ClipBoard
            dataObj.SetData(DataFormats.Text, True, strText)
            Clipboard.SetDataObject(dataObj)

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        Finally
            dataObj = Nothing

        End Try
    End Sub
    Private Sub Context_ShowForm(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowWindow()
    End Sub
    ''' <summary>
    ''' Exit from the popup: bCloseApp lets WM_CLOSE through WndProc, and Closing still asks about
    ''' unsaved changes.
    ''' </summary>
    Private Sub Context_exit(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bCloseApp = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Switching category: unsaved changes are offered for saving, and a cancel keeps the current
    ''' file. The new path is stored at once, the tree is loaded, and the popup opens again so the
    ''' user can pick from the new category.
    ''' </summary>
    Private Sub ChangeXMLFile_OnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        '**
        '**Click on Menu Item -> Categorie ändern und RichTextbox laden
        '**
        If TreeView1.HasChanges Then
            If CloseFile() = False Then Exit Sub
        End If

        Dim category As MyMenuItem = CType(sender, MyMenuItem)
        strTreeFile = CType(category.Tag, String)
        AppSettings.SetOption("strTreeFile", strTreeFile)
        LoadFile()
        ShowMenue()
    End Sub

    ''' <summary>
    ''' Expands placeholders in any text, RTF included. Date tokens use the current culture. %code%
    ''' reads the codegen file on every call, even when the token is absent. The salutation tokens
    ''' need the database file and Init False, because GetAnrede reads the clipboard and the
    ''' database; with Init True they stay as written.
    ''' </summary>
    Private Function ReplaceParameter(ByVal strText As String, Optional ByVal Init As Boolean = False) As String
        Dim sText As New StringBuilder(strText)

        sText = sText.Replace("%shortdate%", FormatDateTime(Date.Today, DateFormat.ShortDate))
        sText = sText.Replace("%longdate%", FormatDateTime(Date.Today, DateFormat.LongDate))
        sText = sText.Replace("%longtime%", FormatDateTime(Date.Now, DateFormat.LongTime))
        sText = sText.Replace("%shorttime%", FormatDateTime(Date.Now, DateFormat.ShortTime))
        sText = sText.Replace("%datetime%", CStr(Date.Now))
        sText = sText.Replace("%code%", ReadCodegen())

        If File.Exists(strDbPath) And Init = False Then
            sText = sText.Replace("%anrede_deu%", GetAnrede("deu"))
            sText = sText.Replace("%anrede_eng%", GetAnrede("eng"))
        End If

        Return sText.ToString()
    End Function

    ''' <summary>
    ''' Looks up the first name on the clipboard in table anrede and builds a salutation from column
    ''' geschlecht: "m" gives the male form, any other value the female form, and no matching row
    ''' gives the general greeting. An empty clipboard or a failed open returns Nothing, and
    ''' StringBuilder.Replace then removes the token. OleDb binds the ? marker by position, so the
    ''' parameter name has no effect.
    ''' </summary>
    Private Function GetAnrede(ByVal language As String) As String
        Dim strClipboardText As String = ""
        Dim DbConnection As OleDbConnection
        Dim sqlString As String
        Dim sqlCommand As OleDbCommand
        Dim sqlDataReader As OleDbDataReader
        Dim sqlTransaction As OleDbTransaction
        Dim strAnredeDeu As String = ""
        Dim strAnredeEng As String = ""

        Try
            strClipboardText = CType(Clipboard.GetDataObject.GetData(DataFormats.Text), String)
            If strClipboardText Is Nothing Then Exit Function
            If strClipboardText = "" Then Exit Function
            DbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + strDbPath + "")

            Try
                DbConnection.Open()
            Catch
                Exit Function
            End Try

            sqlString = "SELECT geschlecht FROM anrede where vorname = ?"
            sqlTransaction = DbConnection.BeginTransaction
            sqlCommand = New OleDbCommand(sqlString, DbConnection, sqlTransaction)
            sqlCommand.Parameters.AddWithValue("@vorname", strClipboardText)
            sqlDataReader = sqlCommand.ExecuteReader
            ' Only the first matching row counts.
            If sqlDataReader.HasRows Then
                sqlDataReader.Read()
                If sqlDataReader.GetString(0) = "m" Then
                    strAnredeDeu = "Sehr geehrter Herr "
                    strAnredeEng = "Dear Mr. "
                Else
                    strAnredeDeu = "Sehr geehrte Frau "
                    strAnredeEng = "Dear Mrs. "
                End If
            Else
                strAnredeDeu = "Sehr geehrte Damen und Herren,"
                strAnredeEng = "Dear Sir,"
            End If

            sqlCommand.CommandTimeout = 20

            If language = "deu" Then
                Return strAnredeDeu
            Else
                Return strAnredeEng
            End If

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
            Exit Function
        Finally
            Try
                DbConnection.Close()
                sqlDataReader.Close()

            Catch
            End Try
            DbConnection = Nothing
            sqlCommand = Nothing
            sqlTransaction = Nothing
            sqlDataReader = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the lines of the codegen file whose second character is a digit, each followed by a
    ''' line break; a missing file gives an empty string. For example, lines "A123", "AB12" and "X9"
    ''' keep "A123" and "X9". The loop stops before the last piece of the split, which is empty when
    ''' the file ends with a line break.
    ''' </summary>
    Private Function ReadCodegen() As String
        Dim strSource As String
        Dim i As Integer
        Dim strReturn As String
        If Not File.Exists(strCodegen) Then Return ""

        Dim ioStream As StreamReader
        ioStream = New StreamReader(strCodegen)

        strSource = ioStream.ReadToEnd()
        ioStream.Close()

        Dim strCode() As String = Split(strSource, vbNewLine)
        For i = 0 To UBound(strCode) - 1
            If strCode(i).Length > 1 AndAlso IsNumeric(strCode(i)(1)) Then
                strReturn += strCode(i) + vbNewLine
            End If
        Next

        ReadCodegen = strReturn
    End Function

    ''' <summary>
    ''' 7 is the length of %cmd%=" including the quote, and the command runs up to the next quote
    ''' through cmd /C; for example, %cmd%="dir" runs cmd /C dir. Standard output, then any error
    ''' text, overwrite cmd.log in the program folder on each call, and error text is also shown in
    ''' a message box.
    ''' </summary>
    Private Sub CmdExecute(ByVal strCommand As String)
        Dim p As Process
        Dim psInfo As New ProcessStartInfo
        Dim ioStream As StreamWriter
        Try
            ioStream = New StreamWriter(Application.StartupPath + "\cmd.log")
            strCommand = strCommand.Substring(strCommand.IndexOf("%cmd%=""") + 7)
            strCommand = strCommand.Substring(0, strCommand.IndexOf(""""))

            psInfo.FileName = "cmd"
            psInfo.UseShellExecute = False
            psInfo.RedirectStandardError = True
            psInfo.RedirectStandardOutput = True
            psInfo.Arguments = "/C " + strCommand
            p = Process.Start(psInfo)
            ' Standard error is read alongside, so a command that fills it does not block.
            Dim ErrorOutput As System.Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
            ioStream.Write(p.StandardOutput.ReadToEnd)
            Dim AnyError As String = ErrorOutput.Result
            If Not AnyError = "" Then
                ioStream.Write(AnyError)
                MsgBox(AnyError, MsgBoxStyle.Critical)
            End If

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        Finally
            If Not ioStream Is Nothing Then ioStream.Flush() : ioStream.Close()
            ioStream = Nothing
            psInfo = Nothing
            p = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Add-entry item of the popup: its Tag is the folder node, or Nothing for the root. The window
    ''' is shown and a new leaf is created and filled from the clipboard, RTF first and text
    ''' otherwise. The content passes through TextBox1 so the node's tag holds RTF either way, and
    ''' the new node then opens for renaming.
    ''' </summary>
    Private Sub AddFromClipboard_OnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim node As TreeNode

        Try
            ShowWindow()
            Dim newNode As New TreeNode(DivFunctions.SearchResString("txtNewFeed", "Neuer Eintrag"))
            Dim ActualNode As TreeNode = CType(sender.tag, TreeNode)
            If ActualNode Is Nothing Then
                TreeView1.Nodes.Add(newNode)
            Else
                ActualNode.Nodes.Add(newNode)
                ActualNode.Expand()
            End If

            For Each node In TreeView1.Nodes
                SetNodeImage(node)
            Next

            TreeView1.SelectedNode = newNode
            SetNodeImage(TreeView1.SelectedNode)
            If Clipboard.GetDataObject.GetDataPresent(DataFormats.Rtf, True) Then
                TextBox1.Rtf = CType(Clipboard.GetDataObject.GetData(DataFormats.Rtf), String)
            Else
                TextBox1.Text = CType(Clipboard.GetDataObject.GetData(DataFormats.Text), String)
            End If
            TreeView1.Select()
            TreeView1.SelectedNode.Tag = TextBox1.Rtf
            TreeView1.HasChanges = True
            newNode.BeginEdit()

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

#Region "Dragn Drop + Close"

    ''' <summary>
    ''' Starts a move with the node itself as the data; the handlers below test for the TreeNode
    ''' format.
    ''' </summary>
    Public Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeView1.ItemDrag
        ' Item draggen.
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Public Sub TreeView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragEnter
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Selecting the node under the cursor is how the target reaches DragDrop, which reads
    ''' SelectedNode. The target must be a folder, meaning a node whose Tag equals "" (Nothing
    ''' counts as "" in this comparison), and it must not be the dragged node or one of its
    ''' descendants, which the loop checks by walking up from the target. A child dropped over empty
    ''' space goes to the root, because SelectedNode is Nothing then.
    ''' </summary>
    Public Sub TreeView1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragOver
        ' Prüfen, ob eine TreeNode vorhanden ist
        If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then Exit Sub

        Dim MyTreeView As TreeView = CType(sender, TreeView)
        Dim ClientPoint As Point = MyTreeView.PointToClient(New Point(e.X, e.Y))
        Dim DestinationNode As TreeNode = MyTreeView.GetNodeAt(ClientPoint)
        If Not MyTreeView Is DestinationNode Then
            MyTreeView.SelectedNode = DestinationNode
            Dim SourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            If DestinationNode Is Nothing AndAlso SourceNode.Parent IsNot Nothing Then
                'Childs in Root Ordner
                DestinationNode = TreeView1.Nodes(0)
                e.Effect = DragDropEffects.Move
                Exit Sub
            End If
            ' A top-level node over empty space stays where it is.
            If DestinationNode Is Nothing Then e.Effect = DragDropEffects.None : Exit Sub

            If DestinationNode.Tag = "" Then
                While Not DestinationNode Is Nothing
                    If DestinationNode Is SourceNode Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If
                    DestinationNode = DestinationNode.Parent
                End While
            Else
                e.Effect = DragDropEffects.None
                Exit Sub
            End If
        End If
        e.Effect = DragDropEffects.Move
    End Sub


    ''' <summary>
    ''' Removes the node from its old place before adding it under the target, or at the root when
    ''' nothing is selected. Icons are refreshed because the old parent may have lost its last
    ''' child.
    ''' </summary>
    Public Sub TreeView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragDrop
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            Dim MyTreeView As TreeView = CType(sender, TreeView)
            Dim SourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            Dim DestinationNode As TreeNode = MyTreeView.SelectedNode
            ' Move the node from the current location to the drop location.
            SourceNode.Remove()
            If DestinationNode Is Nothing Then
                'Falls Childs in Root Ordner
                MyTreeView.Nodes.Add(SourceNode)
            Else
                DestinationNode.Nodes.Add(SourceNode)
            End If
            ' Ensure that the node we have dragged is visible.
            SourceNode.EnsureVisible()
            ' Set the resulting drop node as the selected node.
            MyTreeView.SelectedNode = SourceNode
            Dim node As TreeNode
            For Each node In TreeView1.Nodes
                SetNodeImage(node)
            Next

            TreeView1.HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' Runs for every close that WndProc lets through. Cancelling the save question cancels the
    ''' close; otherwise geometry and paths are written and the settings file is stored. Exceptions
    ''' are swallowed, so a failing store does not stop the close.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        '**
        '** Änderungen speichern und Konfiguration schreiben
        '**
        Try
            If TreeView1.HasChanges Then
                If CloseFile() = False Then e.Cancel = True : Exit Sub
            End If

            WriteconfigValues()
            AppSettings.Store()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Asks whether to save. Yes saves to strTreeFile and returns True, No returns True without
    ''' saving, and Cancel returns False; callers go on only after True. The tree takes focus first,
    ''' so the text box's LostFocus stores pending edits into their node before the save.
    ''' </summary>
    Private Function CloseFile() As Object
        Try
            Select Case MsgBox(DivFunctions.SearchResString("txtSaveChanges", "Änderung speichern?"), MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.Yes
                    TreeView1.Select()
                    TreeView1.SaveToXml(strTreeFile)

                    Return True
                Case MsgBoxResult.No
                    Return True

                Case MsgBoxResult.Cancel
                    Return False

                Case MsgBoxResult.Abort
                Case MsgBoxResult.Retry
                Case MsgBoxResult.Ignore
            End Select
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Copies a tree file into the program folder, where every XML file shows up as a category, and
    ''' makes it the current file. An existing file of the same name is replaced only after
    ''' confirmation, and a file already in the program folder is not copied onto itself.
    ''' </summary>
    Private Sub ImportXML(ByVal strPath As String)
        If TreeView1.HasChanges Then
            If CloseFile() = False Then Exit Sub
        End If

        Dim strExportPath As String
        strExportPath = Application.StartupPath + "\" + System.IO.Path.GetFileName(strPath)
        If File.Exists(strExportPath) Then
            If MsgBox(strExportPath + " " + DivFunctions.SearchResString("msgFileExist_1", "ist vorhanden.") + vbNewLine + _
            DivFunctions.SearchResString("msgFileExist_2", "Möchten Sie die Datei ersetzen?"), MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        'XML, unless it already lies in the program folder
        If Not String.Equals(System.IO.Path.GetDirectoryName(strPath), Application.StartupPath, StringComparison.OrdinalIgnoreCase) Then File.Copy(strPath, strExportPath, True)
        strTreeFile = strExportPath
        AppSettings.SetOption("strTreeFile", strTreeFile)
        'Load all entries into TreeView
        LoadFile()

    End Sub

#End Region

#Region " RichTextBox "

    ''' <summary>
    ''' Edits are written back only when the box was modified and GotFocus recorded a node; folders
    ''' never receive text. nCurrentNode is cleared only after a modified box.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        Try
            If Not TextBox1.Modified Or nCurrentNode Is Nothing Then Exit Sub
            If nCurrentNode.Nodes.Count = 0 Then
                nCurrentNode.Tag = TextBox1.Rtf
                TreeView1.HasChanges = True
            End If
            nCurrentNode = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the hotkey text for the status bar from the KeysConverter names of modifier and key,
    ''' with every "None" removed, so unset values give an empty string.
    ''' </summary>
    Private Function GetShortCut() As String
        GetShortCut = ""
        Dim keyString As String, keyKeyCode As Keys, keyModifier As Keys

        Try
            Dim kmcConverter As New KeysConverter
            keyModifier = CType(kmcConverter.ConvertFromString(AppSettings.GetOption("kModifiers", 0)), Keys)
            keyKeyCode = CType(kmcConverter.ConvertFromString(AppSettings.GetOption("kKeyCode", 0)), Keys)

            keyString = kmcConverter.ConvertToString(keyModifier)
            keyString = keyString + kmcConverter.ConvertToString(keyKeyCode)
            keyString = keyString.Replace("None", "")
            GetShortCut = keyString
            kmcConverter = Nothing
        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' When the splitter reaches the status bar, Panel1 is shrunk to end above it, but it is never
    ''' set to 20 pixels or less.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Normal Then
            If Splitter1.Top + Splitter1.Height >= StatusBar1.Top Then
                If StatusBar1.Top - Splitter1.Height > 20 Then
                    Panel1.Height = StatusBar1.Top - Splitter1.Height
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Errors reported by the library's ErrorLog event go to the same log file.
    ''' </summary>
    Private Sub DllError(ByVal strerror As String)
        swErrorLog.WriteLine(strerror)
    End Sub
#End Region

#Region " Toolbar "

    ''' <summary>
    ''' The order of the image list fixes each ImageIndex: new 0, open 1, save 2, down arrow 3, up
    ''' arrow 4, settings 5. The tags name the buttons, but Toolbar_ButtonClick tells them apart by
    ''' reference.
    ''' </summary>
    Private Sub InitToolbar()
        Dim size As New Size

        '**
        '**Initialisierung der Toolbar
        '**

        Try
            '**Größe
            size.Width = 16 : size.Height = 16
            ToolBar.ButtonSize = size

            '**Imagelist
            Dim BibList1 As New System.Windows.Forms.ImageList
            'maincfg 
            BibList1.Images.Add(DivFunctions.GetvaltaNoIcon("new.ico").ToBitmap())
            BibList1.Images.Add(DivFunctions.GetvaltaNoIcon("open.ico").ToBitmap())
            BibList1.Images.Add(DivFunctions.GetvaltaNoIcon("save.ico").ToBitmap())
            BibList1.Images.Add(DivFunctions.GetEmbeddedIconFromAssembly("PhraseWriter.downarrow.ico", System.Reflection.Assembly.GetExecutingAssembly()).ToBitmap())
            BibList1.Images.Add(DivFunctions.GetEmbeddedIconFromAssembly("PhraseWriter.uparrow.ico", System.Reflection.Assembly.GetExecutingAssembly()).ToBitmap())
            BibList1.Images.Add(DivFunctions.GetvaltaNoIcon("settings.ico").ToBitmap())

            '**Toolbarbuttons erstellen
            ToolBar.ImageList = BibList1

            NewButton.ImageIndex = 0 : NewButton.ToolTipText = "Neu"
            ToolBar.Buttons.Add(NewButton) : NewButton.Tag = "NewButton"

            OpenButton.ImageIndex = 1 : OpenButton.ToolTipText = "Öffnen"
            ToolBar.Buttons.Add(OpenButton) : OpenButton.Tag = "OpenButton"

            SaveButton.ImageIndex = 2 : SaveButton.ToolTipText = "Speichern"
            ToolBar.Buttons.Add(SaveButton) : SaveButton.Tag = "SaveButton"

            Dim ToolbarSeparator As New System.Windows.Forms.ToolBarButton
            ToolbarSeparator.Style = ToolBarButtonStyle.Separator
            ToolBar.Buttons.Add(ToolbarSeparator)

            MoveDownButton.ImageIndex = 3 : MoveDownButton.ToolTipText = "Nach unten schieben"
            ToolBar.Buttons.Add(MoveDownButton) : MoveDownButton.Tag = "MoveDownButton"

            MoveUpButton.ImageIndex = 4 : MoveUpButton.ToolTipText = "Nach oben schieben"
            ToolBar.Buttons.Add(MoveUpButton) : MoveUpButton.Tag = "MoveUpButton"

            Dim ToolbarSeparator1 As New System.Windows.Forms.ToolBarButton
            ToolbarSeparator1.Style = ToolBarButtonStyle.Separator
            ToolBar.Buttons.Add(ToolbarSeparator1)

            SettingsButton.ImageIndex = 5 : SettingsButton.ToolTipText = "Einstellungen"
            ToolBar.Buttons.Add(SettingsButton) : SettingsButton.Tag = "SettingsButton"

        Catch ex As Exception
            'Errorlog schreiben
            swErrorLog.WriteLine(ex.ToString)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Each toolbar button calls the same routine as its menu item; the move buttons go straight to
    ''' the tree.
    ''' </summary>
    Private Sub Toolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar.ButtonClick
        Try
            If e.Button Is Me.NewButton Then
                MenuNew()
            ElseIf e.Button Is Me.OpenButton Then
                MenuOpen()

            ElseIf e.Button Is Me.SaveButton Then
                MenuSave()

            ElseIf e.Button Is Me.MoveDownButton Then
                TreeView1.MoveNodeDown()

            ElseIf e.Button Is Me.MoveUpButton Then
                TreeView1.MoveNodeUp()

            ElseIf e.Button Is Me.SettingsButton Then
                MenuBaseSettings()
            End If

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Menue"

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        Try
            Me.Refresh()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the menu bar by position: each item is added and then addressed by index, so
    ''' inserting an item shifts every later index. The order of the Edit submenu (rename, new,
    ''' copy, delete, sort, sort all) is also relied on by InitContextMnu and by the image lines for
    ''' TreeContext below.
    ''' </summary>
    Private Sub InitMenue()
        '**
        '**Init Main Menu
        '**

        Try
            '** Base Menu Items
            '** Main Menue
            '*** File
            MainMenu.MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuFile", Nothing, Nothing, Shortcut.None))
            MainMenu.MenuItems(0).Text = "Datei"

            MainMenu.MenuItems(0).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuNew", DivFunctions.GetvaltaNoIcon("new.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(0).MenuItems(0).Shortcut = System.Windows.Forms.Shortcut.CtrlN
            MainMenu.MenuItems(0).MenuItems(0).Text = "Neu"

            MainMenu.MenuItems(0).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuOpen", DivFunctions.GetvaltaNoIcon("open.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(0).MenuItems(1).Shortcut = System.Windows.Forms.Shortcut.CtrlO
            MainMenu.MenuItems(0).MenuItems(1).Text = "Öffnen"

            MainMenu.MenuItems(0).MenuItems.Add(mnuImport)
            MainMenu.MenuItems(0).MenuItems(2).Shortcut = System.Windows.Forms.Shortcut.CtrlI
            MainMenu.MenuItems(0).MenuItems(2).Text = "Importieren"

            MainMenu.MenuItems(0).MenuItems.Add(mnuSave)
            MainMenu.MenuItems(0).MenuItems(3).Shortcut = System.Windows.Forms.Shortcut.CtrlS
            MainMenu.MenuItems(0).MenuItems(3).Text = "Speichern"

            MainMenu.MenuItems(0).MenuItems.Add(mnuSaveAs)
            MainMenu.MenuItems(0).MenuItems(4).Text = "Speichern unter"

            MainMenu.MenuItems(0).MenuItems.Add(New valtaNo.UltimateMenuItem("-", "", Nothing, Nothing, Shortcut.None))

            ' Index 6, because the separator at index 5 counts as an item.
            MainMenu.MenuItems(0).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuExit", DivFunctions.GetvaltaNoIcon("quit.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(0).MenuItems(6).Shortcut = System.Windows.Forms.Shortcut.AltF4
            MainMenu.MenuItems(0).MenuItems(6).Text = "Beenden"

            '* Change
            MainMenu.MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuChange", Nothing, Nothing, Shortcut.None))
            MainMenu.MenuItems(1).Text = "Bearbeiten"
            ' Mono raises no MenuStart, so the Edit menu updates its items when it opens.
            AddHandler MainMenu.MenuItems(1).Popup, Sub() InitContextMnu()

            MainMenu.MenuItems(1).MenuItems.Add(mnuRename)
            MainMenu.MenuItems(1).MenuItems(0).Text = "Umbenennen"
            MainMenu.MenuItems(1).MenuItems(0).Enabled = False

            MainMenu.MenuItems(1).MenuItems.Add(mnuNewItem)
            MainMenu.MenuItems(1).MenuItems(1).Text = "Neu"
            MainMenu.MenuItems(1).MenuItems(1).Enabled = False

            MainMenu.MenuItems(1).MenuItems.Add(mnuCopyItem)
            MainMenu.MenuItems(1).MenuItems(2).Text = "Kopieren"
            MainMenu.MenuItems(1).MenuItems(2).Enabled = False

            MainMenu.MenuItems(1).MenuItems.Add(mnuDelete)
            MainMenu.MenuItems(1).MenuItems(3).Text = "Löschen"
            MainMenu.MenuItems(1).MenuItems(3).Enabled = False

            MainMenu.MenuItems(1).MenuItems.Add(mnuSortNode)
            MainMenu.MenuItems(1).MenuItems(4).Text = "Sortieren"
            MainMenu.MenuItems(1).MenuItems(4).Enabled = False

            MainMenu.MenuItems(1).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuSortAll", Nothing, AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(1).MenuItems(5).Text = "Alle Einträge sortieren"

            '** Settings
            MainMenu.MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuSettings", Nothing, Nothing, Shortcut.None))
            MainMenu.MenuItems(2).Text = "Einstellungen"

            MainMenu.MenuItems(2).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuBaseSettings", DivFunctions.GetvaltaNoIcon("settings.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(2).MenuItems(0).Text = "Grundeinstellungen"

            MainMenu.MenuItems(2).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuFontSettings", Nothing, AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(2).MenuItems(1).Text = "Standardschriftart"

            MainMenu.MenuItems(2).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuWindowList", Nothing, AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(2).MenuItems(2).Text = "Fensterliste"

            '** Help
            MainMenu.MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuHelp", Nothing, Nothing, Shortcut.None))
            MainMenu.MenuItems(3).Text = "Hilfe"

            MainMenu.MenuItems(3).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuHelpF1", DivFunctions.GetvaltaNoIcon("help.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.F1))
            MainMenu.MenuItems(3).MenuItems(0).Text = "Hilfe"

            MainMenu.MenuItems(3).MenuItems.Add(New valtaNo.UltimateMenuItem("", "mnuAbout", DivFunctions.GetvaltaNoIcon("about.ico").ToBitmap(), AddressOf Me.MainMenu_Click, Shortcut.None))
            MainMenu.MenuItems(3).MenuItems(1).Text = "Über"

            '**
            '** Context Menue TreeView
            '**
            TreeContext.MergeMenu(CType(MainMenu.MenuItems(1), valtaNo.UltimateMenuItem))
            ' MergeMenu puts copies of the Edit items into TreeContext, and images are assigned to
            ' those copies by position; index 0, rename, has no image in either menu.
            CType(TreeContext.MenuItems(1), valtaNo.UltimateMenuItem).Image = DivFunctions.GetvaltaNoIcon("addfeed.ico").ToBitmap
            CType(TreeContext.MenuItems(2), valtaNo.UltimateMenuItem).Image = DivFunctions.GetvaltaNoIcon("copy.ico").ToBitmap
            CType(TreeContext.MenuItems(3), valtaNo.UltimateMenuItem).Image = DivFunctions.GetvaltaNoIcon("delete.ico").ToBitmap
            CType(TreeContext.MenuItems(4), valtaNo.UltimateMenuItem).Image = DivFunctions.GetEmbeddedIconFromAssembly("PhraseWriter.sort.ico", System.Reflection.Assembly.GetExecutingAssembly()).ToBitmap

            ' SetMenuStyle recurses, so submenus are styled as well.
            SetMenuStyle(MainMenu.MenuItems)
            SetMenuStyle(TreeContext.MenuItems)

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Before the menu bar opens, the Edit items are enabled to match the current selection.
    ''' </summary>
    Protected Overrides Sub OnMenuStart(ByVal e As System.EventArgs)
        InitContextMnu()

        MyBase.OnMenuStart(e)
    End Sub

    ''' <summary>
    ''' One handler for all menu bar items. sender.name is read late-bound and must equal one of the
    ''' names below; any other name does nothing.
    ''' </summary>
    Private Sub MainMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuName As String

        Try
            mnuName = CType(sender.name, String)

            Select Case mnuName
                '** File
                Case "mnuNew"
                    MenuNew()
                Case "mnuOpen"
                    MenuOpen()
                Case "mnuImport"
                    MenuImport()
                Case "mnuSave"
                    MenuSave()
                Case "mnuSaveAs"
                    MenuSaveAs()
                Case "mnuExit"
                    MenuExit()

                '** Edit
                Case "mnuRename"
                    MenuRename()
                Case "mnuNewItem"
                    MenuNewItem()
                Case "mnuCopyItem"
                    MenuCopyItem()
                Case "mnuDelete"
                    MenuDelete()
                Case "mnuSortNode"
                    MenuSortNode()
                Case "mnuSortAll"
                    MenuSortAll()

                '** Settings
                Case "mnuBaseSettings"
                    MenuBaseSettings()
                Case "mnuFontSettings"
                    MenuFontSettings()
                Case "mnuWindowList"
                    MenuWindowList()

                    '** Help
                Case "mnuHelpF1"
                    ShowHelp()
                Case "mnuAbout"
                    MenuAbout()

            End Select

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
            Exit Sub
        End Try
    End Sub

#Region "File"
    ''' <summary>
    ''' Clears the tree and the file name, so the next save goes through MenuSaveAs.
    ''' </summary>
    Private Sub MenuNew()
        If TreeView1.HasChanges Then
            If CloseFile() = False Then Exit Sub
        End If

        strTreeFile = ""
        TreeView1.Nodes.Clear()
        TreeView1.SelectedNode = Nothing ' Mono keeps a removed node selected
        TextBox1.Rtf = ""
        StatusFilename.Text = ""
        StatusZoom.Text = "Zoom: 100%"

    End Sub
    ''' <summary>
    ''' The chosen path is stored at once and becomes strTreeFile even outside the program folder,
    ''' where it is not listed as a category.
    ''' </summary>
    Private Sub MenuOpen()
        '** Open File Dialog

        If TreeView1.HasChanges Then
            If CloseFile() = False Then Exit Sub
        End If

        Dim Open As New OpenFileDialog
        Open.Filter = "*.xml|*.xml"
        If System.IO.File.Exists(strTreeFile) Then
            Open.InitialDirectory = System.IO.Path.GetDirectoryName(strTreeFile)
        Else
            Open.InitialDirectory = Application.StartupPath
        End If

        If Open.ShowDialog = DialogResult.OK Then
            strTreeFile = Open.FileName
            AppSettings.SetOption("strTreeFile", strTreeFile)
            LoadFile()
        End If
    End Sub
    Private Sub MenuImport()
        Try
            Dim Open As New OpenFileDialog
            Open.Filter = "XML Datei (*.xml)|*.xml"
            Open.Multiselect = False
            Open.Title = DivFunctions.SearchResString("txtImport", "Importieren")
            Open.InitialDirectory = Application.StartupPath
            If Open.ShowDialog() = DialogResult.OK Then
                ImportXML(Open.FileName)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The tree takes focus first so that the text box stores pending edits before the file is
    ''' written.
    ''' </summary>
    Private Sub MenuSave()
        If File.Exists(strTreeFile) Then
            TreeView1.Select()
            TreeView1.SaveToXml(strTreeFile)
            TreeView1.HasChanges = False
        Else
            MenuSaveAs()
        End If
    End Sub

    ''' <summary>
    ''' strTreeFile changes only on OK. The new path is not written to AppSettings here, but
    ''' WriteconfigValues saves it on close.
    ''' </summary>
    Private Sub MenuSaveAs()
        TreeView1.Select()
        Dim Save As New SaveFileDialog
        Save.Filter = "*.xml|*.xml"
        Save.InitialDirectory = strTreeFile
        Save.FileName = strTreeFile
        If Save.ShowDialog = DialogResult.OK Then
            TreeView1.SaveToXml(Save.FileName)
            strTreeFile = Save.FileName
            StatusFilename.Text = strTreeFile
            TreeView1.HasChanges = False
        End If
    End Sub

    ''' <summary>
    ''' Focus moves to the tree so that pending text edits reach their node before Closing asks
    ''' about saving.
    ''' </summary>
    Private Sub MenuExit()
        TreeView1.Select()
        bCloseApp = True
        Me.Close()
    End Sub

#End Region

#Region "Edit"

    ''' <summary>
    ''' Marks the tree as changed even if no node is selected or the rename is cancelled.
    ''' </summary>
    Private Sub MenuRename()
        If Not TreeView1.SelectedNode Is Nothing Then
            TreeView1.SelectedNode.BeginEdit()
        End If
        TreeView1.HasChanges = True
    End Sub

    ''' <summary>
    ''' Adds the new entry under the selected node, or at the root when nothing is selected.
    ''' InitContextMnu disables the item for leaves, but this method does not check that itself.
    ''' </summary>
    Private Sub MenuNewItem()
        Dim node As TreeNode

        Dim newNode As New TreeNode(DivFunctions.SearchResString("txtNewFeed", "Neuer Eintrag"))
        If TreeView1.SelectedNode Is Nothing Then
            TreeView1.Nodes.Add(newNode)
        Else
            TreeView1.SelectedNode.Nodes.Add(newNode)
            TreeView1.SelectedNode.Expand()
        End If
        For Each node In TreeView1.Nodes
            SetNodeImage(node)
        Next

        TreeView1.SelectedNode = newNode
        SetNodeImage(TreeView1.SelectedNode)
        newNode.BeginEdit()
        TreeView1.HasChanges = True
    End Sub

    ''' <summary>
    ''' Clone copies the whole subtree, and the copy is inserted at the original's index, so it sits
    ''' before the original.
    ''' </summary>
    Private Sub MenuCopyItem()
        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        If TreeView1.SelectedNode.Parent Is Nothing Then
            TreeView1.Nodes.Insert(TreeView1.SelectedNode.Index, CType(TreeView1.SelectedNode.Clone(), TreeNode))
        Else
            TreeView1.SelectedNode.Parent.Nodes.Insert(TreeView1.SelectedNode.Index, CType(TreeView1.SelectedNode.Clone(), TreeNode))
        End If

        TreeView1.HasChanges = True
    End Sub

    ''' <summary>
    ''' Deletes the selection with its subtree only when the tree accepts focus; And evaluates both
    ''' sides, so Focus is called even with no selection.
    ''' </summary>
    Private Sub MenuDelete()
        Dim node As TreeNode

        If Not TreeView1.SelectedNode Is Nothing And TreeView1.Focus Then
            TreeView1.SelectedNode.Remove()

            For Each node In TreeView1.Nodes
                SetNodeImage(node)
            Next

            TreeView1.HasChanges = True
        End If


    End Sub

    ''' <summary>
    ''' Sorts only the direct children of the selected node with valtaNo.TreeNodeComparer;
    ''' grandchildren keep their order.
    ''' </summary>
    Private Sub MenuSortNode()
        '**
        '** Ausgewählten Ordner sortieren
        '**

        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        If TreeView1.SelectedNode.GetNodeCount(True) > 0 Then
            Dim objParent As TreeNode, arNodes As ArrayList
            Dim aryTmp() As TreeNode
            objParent = TreeView1.SelectedNode
            arNodes = New ArrayList
            arNodes.AddRange(objParent.Nodes)
            arNodes.Sort(New valtaNo.TreeNodeComparer)
            objParent.Nodes.Clear()
            aryTmp = CType(System.Array.CreateInstance(GetType(System.Windows.Forms.TreeNode), arNodes.Count), TreeNode())
            arNodes.CopyTo(aryTmp)
            objParent.Nodes.AddRange(aryTmp)
            TreeView1.HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' Setting Sorted to True sorts every level by text; setting it back to False keeps that order
    ''' but stops new nodes from being sorted on insert.
    ''' </summary>
    Private Sub MenuSortAll()
        TreeView1.Sorted = True
        TreeView1.Sorted = False
        TreeView1.HasChanges = True
    End Sub

#End Region

#Region "Settings"

    ''' <summary>
    ''' The hotkey is unregistered while the dialog is open and registered again from the possibly
    ''' changed options afterwards, whatever the result. After OK the config values are re-read and
    ''' a changed tree file is loaded; if the save question for the old tree is cancelled, the old
    ''' path is restored in both strTreeFile and AppSettings. A changed UI culture reloads the
    ''' form's texts.
    ''' </summary>
    Private Sub MenuBaseSettings()
        '**Settings Dialog
        Dim frmSettings As frmSettings
        Dim strdefaultLanguage As String
        Dim strTreeXml As String

        '** Aktuelle Config Values speichern
        strdefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.ToString
        strTreeXml = strTreeFile

        frmSettings = New frmSettings

        '** Hotkey Handle
        RemoveHandle()

        '** Form
        If frmSettings.ShowDialog() = DialogResult.OK Then
            'Config Settings
            ReadConfigValues()

            'TreeNodes neu laden falls sich Einträge verändert haben
            If Not strTreeXml = strTreeFile Then

                'XML Datei exportieren
                If TreeView1.HasChanges Then
                    If Not CloseFile() = False Then
                        LoadFile()
                    Else
                        ' Cancelled: the loaded tree stays, and so does its file.
                        strTreeFile = strTreeXml
                        AppSettings.SetOption("strTreeFile", strTreeFile)
                    End If
                Else
                    'Daten laden
                    LoadFile()
                End If
            End If

            If Not strdefaultLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.ToString Then
                ChangeUISettings()
            End If
        End If
        '** Hotkey Handle
        RegisterHandle()
        frmSettings = Nothing

    End Sub

    ''' <summary>
    ''' Only stores the default font, as a FontConverter string, and its ARGB color; SetTextDefault
    ''' applies them the next time a node is shown.
    ''' </summary>
    Private Sub MenuFontSettings()
        Dim NewFont As New FontDialog
        Dim convFont As New FontConverter
        Try
            NewFont.ShowColor = True
            NewFont.AllowScriptChange = False
            NewFont.Font = CType(convFont.ConvertFromString(AppSettings.GetOption("def_Font", convFont.ConvertToString(New Font("Microsoft Sans Serif", 8.25F)))), Font)
            NewFont.Color = Color.FromArgb(CInt(AppSettings.GetOption("def_Font_Color", "-16777216")))

            If NewFont.ShowDialog = DialogResult.OK Then
                AppSettings.SetOption("def_Font", convFont.ConvertToString(NewFont.Font))
                AppSettings.SetOption("def_Font_Color", NewFont.Color.ToArgb)
            End If

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
            Exit Sub
        Finally
            NewFont = Nothing
            convFont = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same hotkey pattern as MenuBaseSettings: unregistered while the dialog is open and
    ''' registered again afterwards.
    ''' </summary>
    Private Sub MenuWindowList()
        Dim frmWinList As New frmWindowList
        RemoveHandle()
        frmWinList.ShowDialog()
        RegisterHandle()
        frmWinList = Nothing
    End Sub

#End Region

#Region "Help"
    ''' <summary>
    ''' Looks for a help file named after the UI culture, for example PhraseWriter_de.chm for
    ''' culture de, falls back to PhraseWriter_en.chm, and opens it through the shell; nothing
    ''' happens when neither file exists.
    ''' </summary>
    Private Sub ShowHelp()
        Dim strHelpFile As String

        '** Hilfe
        Try
            strHelpFile = "PhraseWriter_" + System.Threading.Thread.CurrentThread.CurrentUICulture.Name + ".chm"
            If Not File.Exists(Application.StartupPath + "\" + strHelpFile) Then
                strHelpFile = "PhraseWriter_en.chm"
            End If
            If File.Exists(Application.StartupPath + "\" + strHelpFile) Then
                Process.Start(System.IO.Path.Combine(Application.StartupPath, strHelpFile))
            End If

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
            Exit Sub
        End Try
    End Sub

    Private Sub MenuAbout()
        Dim frmAb As New frmAbout
        frmAb.ShowDialog()
        frmAb = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Applies one visual scheme to every valtaNo.UltimateMenuItem in the collection and, through
    ''' recursion, in all submenus; items of other types are only descended into.
    ''' </summary>
    Private Sub SetMenuStyle(ByVal MyMenue As Windows.Forms.Menu.MenuItemCollection)
        Dim myEnum As System.Collections.IEnumerator
        myEnum = MyMenue.GetEnumerator()
        Try
            While myEnum.MoveNext()
                If TypeOf myEnum.Current Is valtaNo.UltimateMenuItem Then
                    With CType(myEnum.Current, valtaNo.UltimateMenuItem)
                        .BackColor = Color.White
                        .CheckedMenuItemBackColor = SystemColors.Control
                        .CheckedMenuItemBorderColor = SystemColors.Control
                        .CheckedMenuItemDisabledBackColor = Color.FromArgb(197, 194, 184)
                        .CheckedMenuItemIconShadowColor = Color.Gray
                        .CheckedMenuItemStyle = valtaNo.UltimateMenuItem.CheckedMenuStyles.EtchedEdgeAndThreeDIcon
                        .CheckedMenuItemTickMarkColor = SystemColors.Control
                        .FillMenuBarItem = False
                        .HighLightForeColor = Color.Black
                        .HighLightScheme = valtaNo.UltimateMenuItem.HighLightColorDrawStyle.Preset
                        .HiliteGradientColor1 = Color.WhiteSmoke
                        .HiliteGradientColor2 = Color.CornflowerBlue
                        .HiLiteGradientStyle = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
                        .IconHiLiteStyle = valtaNo.UltimateMenuItem.IconStyle.EtchedEdgeWithYellowFill
                        .IconShadowColor = Color.Gray
                        .MakeCheckedMenuItemIconTransparent = False
                        .MakeTransparentIcon = False
                        .MenuBarItemBorderColor = Color.Black
                        .MenuBarItemFillColor = SystemColors.Menu
                        .MenuBarItemFillingStyle = valtaNo.UltimateMenuItem.MenuBarFillStyles.NoFill
                        .MenuBarItemGradientColor1 = SystemColors.Menu
                        .MenuBarItemGradientColor2 = SystemColors.Menu
                        .MenuBarItemGradientStyle = System.Drawing.Drawing2D.LinearGradientMode.Vertical
                        .PreDefinedHiLiteColors = valtaNo.UltimateMenuItem.PreDefinedHighLightColors.Scene803Color
                        .PreDefinedHiLiteGradientColors = valtaNo.UltimateMenuItem.PreDefinedGrHighLightColors.WinampColors
                        .PreDefinedSideBarGradientColour = valtaNo.UltimateMenuItem.PreDefinedSideBarGradientColors.VsNETColors
                        .ShowBorderAroundMenuBar = False
                        .ShowHiliteOverSideBar = True
                        .ShowShadowUnderMenuBar = True
                        .SideBarGradientStyle = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
                        .SideBarStyle = valtaNo.UltimateMenuItem.SideBarDrawStyle.SingleColor

                    End With
                End If
                SetMenuStyle(myEnum.Current.MenuItems)
            End While

        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        Finally
            myEnum = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' A right click does not select a TreeView node by itself, so the node under the cursor is
    ''' selected here, or Nothing over empty space, before the Edit items are enabled.
    ''' </summary>
    Private Sub TreeContext_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeContext.Popup
        '**
        '**TreeView Item selected on context
        '**
        TreeView1.SelectedNode = TreeView1.GetNodeAt(TreeView1.PointToClient(Control.MousePosition))
        InitContextMnu()
    End Sub

    ''' <summary>
    ''' With no selection, only New is enabled and it adds at the root. With a selection, rename,
    ''' copy and delete are on; New is on only for folders (Tag equal to ""), and Sort only for
    ''' nodes with direct children.
    ''' </summary>
    Private Sub InitContextMnu()
        '**
        '**Set ENA disable for Context Menu
        '**
        If TreeView1.SelectedNode Is Nothing Then
            mnuRename.Enabled = False
            mnuCopyItem.Enabled = False
            mnuDelete.Enabled = False
            mnuSortNode.Enabled = False
            mnuNewItem.Enabled = True
        Else
            mnuRename.Enabled = True
            mnuCopyItem.Enabled = True
            mnuDelete.Enabled = True

            If TreeView1.SelectedNode.Tag = "" Then
                mnuNewItem.Enabled = True
            Else
                mnuNewItem.Enabled = False
            End If

            If TreeView1.SelectedNode.GetNodeCount(False) > 0 Then
                mnuSortNode.Enabled = True
            Else
                mnuSortNode.Enabled = False
            End If
        End If
        ' The tree's menu holds merged copies of the Edit items; under Mono they share neither state
        ' nor (translated) text with them.
        For i As Integer = 0 To TreeContext.MenuItems.Count - 1
            TreeContext.MenuItems(i).Enabled = MainMenu.MenuItems(1).MenuItems(i).Enabled
            TreeContext.MenuItems(i).Text = MainMenu.MenuItems(1).MenuItems(i).Text
        Next
    End Sub
#End Region

#Region "Context Menue Textbox"
    ''' <summary>
    ''' Builds the text box menu once, in Load: the edit commands, then the date placeholders, then
    ''' for bIntern the internal action keywords, with the salutations only if the database exists.
    ''' All items share ContextTextbox_OnClick.
    ''' </summary>
    Private Function InitContextTextbox()
        '**
        '** Kontext Menü Textbox
        '**
        ContextTextBox.MenuItems.Add(cmTxtCut)
        ContextTextBox.MenuItems.Add(cmTxtCopy)
        ContextTextBox.MenuItems.Add(cmTxtPaste)
        ContextTextBox.MenuItems.Add(cmTxtFont)

        ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("-"))
        ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%shortdate%", AddressOf Me.ContextTextbox_OnClick))
        ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%longdate%", AddressOf Me.ContextTextbox_OnClick))
        ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%datetime%", AddressOf Me.ContextTextbox_OnClick))
        ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%longtime%", AddressOf Me.ContextTextbox_OnClick))
        ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%shorttime%", AddressOf Me.ContextTextbox_OnClick))

        If CBool(AppSettings.GetOption("bIntern", "false")) Then
            '** Intern
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("-"))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%code%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%tolower%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%toupper%", AddressOf Me.ContextTextbox_OnClick))

            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%tolowercopyclipboard%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%touppercopyclipboard%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%copytoclipboard%=""""", AddressOf Me.ContextTextbox_OnClick))

            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%startapp=<Pfad>%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%startappminimized=<Pfad>%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%startappandwait=<Pfad>%", AddressOf Me.ContextTextbox_OnClick))

            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%CreateAssemblyFromCode%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%CreateAssemblyFromFile=<Pfad>%", AddressOf Me.ContextTextbox_OnClick))
            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%cmd%=""""", AddressOf Me.ContextTextbox_OnClick))

            ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%RenameJpgToExifDate%", AddressOf Me.ContextTextbox_OnClick))


            If System.IO.File.Exists(strDbPath) Then
                ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%anrede_deu%", AddressOf Me.ContextTextbox_OnClick))
                ContextTextBox.MenuItems.Add(New valtaNo.PelleLia.MenuItem("%anrede_eng%", AddressOf Me.ContextTextbox_OnClick))
            End If
        End If

    End Function

    ''' <summary>
    ''' Paste is enabled when the clipboard holds RTF or text; cut, copy and font need a non-empty
    ''' selection.
    ''' </summary>
    Private Sub ContextTextBox_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextTextBox.Popup
        '** Menü Textbox öffnen
        If TextBox1.CanPaste(DataFormats.GetFormat(DataFormats.Rtf)) = True Then
            cmTxtPaste.Enabled = True
        ElseIf TextBox1.CanPaste(DataFormats.GetFormat(DataFormats.Text)) = True Then
            cmTxtPaste.Enabled = True
        Else
            cmTxtPaste.Enabled = False
        End If

        If TextBox1.SelectedText = "" Then
            cmTxtCopy.Enabled = False
            cmTxtCut.Enabled = False
            cmTxtFont.Enabled = False
        Else
            cmTxtCopy.Enabled = True
            cmTxtCut.Enabled = True
            cmTxtFont.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The named items are edit commands, and every other item is a placeholder handled by
    ''' cmTextbox.
    ''' </summary>
    Public Sub ContextTextbox_OnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case CType(sender.name, String)
            Case "cmTxtCut"
                TextBox1.Cut()
            Case "cmTxtCopy"
                TextBox1.Copy()
            Case "cmTxtPaste"
                TextBox1.Paste()
            Case "cmTxtFont"
                cmChangeFont()
            Case Else
                cmTextbox(sender)
        End Select
    End Sub
    ''' <summary>
    ''' Inserts the item's caption at the caret by putting it on the clipboard and pasting, which
    ''' replaces the clipboard content. For the path templates a file dialog fills in &lt;Pfad&gt;,
    ''' so %startapp=&lt;Pfad&gt;% becomes %startapp=C:\dir\app.exe%; cancelling the dialog inserts
    ''' the template unchanged.
    ''' </summary>
    Private Sub cmTextbox(ByVal sender As Object)
        Dim mnuSender As MenuItem = CType(sender, MenuItem)
        Dim ofd As New OpenFileDialog

        ofd.Multiselect = False
        ofd.InitialDirectory = Application.StartupPath
        If mnuSender.Text = "%startapp=<Pfad>%" Or mnuSender.Text = "%startappandwait=<Pfad>%" Or _
         mnuSender.Text = "%startappminimized=<Pfad>%" Then
            ofd.Filter = "exe Dateien (*.exe)|*.exe|Alle Dateien (*.*)|*.*"
            If ofd.ShowDialog() = DialogResult.OK Then
                Clipboard.SetDataObject(mnuSender.Text.Replace("<Pfad>", ofd.FileName))
            Else
                Clipboard.SetDataObject(mnuSender.Text)
            End If
        ElseIf mnuSender.Text = "%CreateAssemblyFromFile=<Pfad>%" Then
            ofd.Filter = "VB Datei (*.vb)|*.vb"
            If ofd.ShowDialog() = DialogResult.OK Then
                Clipboard.SetDataObject(mnuSender.Text.Replace("<Pfad>", ofd.FileName))
            Else
                Clipboard.SetDataObject(mnuSender.Text)
            End If
        Else
            Clipboard.SetDataObject(mnuSender.Text)
        End If

        ofd = Nothing
        TextBox1.Paste()
        mnuSender = Nothing
    End Sub
#End Region

#Region "ChangeLanguage"

    ''' <summary>
    ''' Reapplies localized texts to the form from the file-based resources named PhraseWriter in
    ''' the program folder; failures are logged and leave the texts as they were.
    ''' </summary>
    Private Sub ChangeUISettings()
        Try
            valtaNo.ChangeLanguage.BaseName = "PhraseWriter"
            Dim myLanguage As New valtaNo.ChangeLanguage(resources, Me)
            myLanguage.NewLanguage()
        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "TextBox + Font"

    ''' <summary>
    ''' Records the node that this round of editing belongs to, for LostFocus.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        If Not TreeView1.SelectedNode Is Nothing Then
            nCurrentNode = TreeView1.SelectedNode
        End If
    End Sub

    Private Sub TextBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MouseDown
        '** Menü Textbox öffnen
        If e.Button = Windows.Forms.MouseButtons.Right Then
            'Leider ist nur mit Win32Api die Rechte Maustaste einer Optionalbox(Code Wizard rum) zu unterdrücken.
            'Bug by WinXp... 
            If Win32API.Funktionen.GetAsyncKeyState(17) = -32767 Then 'VK_CONTROL
                TextBox1.ContextMenu = ContextTextBox
            Else
                TextBox1.ContextMenu = ContextTextBox
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the font combo with every installed family and the size combo with 4 to 40 in steps of
    ''' 4, then selects 12 and the family of the text box's font.
    ''' </summary>
    Public Function InitTextbox()
        Dim FontType As FontFamily

        For Each FontType In FontFamily.Families
            comFontType.Items.Add(FontType.Name)
        Next

        For i As Integer = 1 To 10
            comFontSize.Items.Add(i * 4)
        Next

        comFontSize.SelectedItem = 12
        comFontType.SelectedItem = TextBox1.Font.FontFamily.Name
    End Function

    Private Sub TextBox1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.SelectionChanged
    End Sub

    ''' <summary>
    ''' SelectionFont is Nothing when the selection mixes fonts, so the combos are cleared then.
    ''' </summary>
    Private Sub UpdateFontToolbar()
        '** Fontformat prüfen
        If Not TextBox1.SelectionFont Is Nothing Then
            comFontType.SelectedItem = TextBox1.SelectionFont.FontFamily.Name
            comFontSize.Text = CStr(TextBox1.SelectionFont.Size)

        Else
            comFontType.SelectedItem = Nothing
            comFontSize.Text = ""
        End If
    End Sub

    Private Sub comFontSize_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comFontSize.SelectedValueChanged
        If TextBox1.SelectionLength > 0 Then
        End If
    End Sub

    Private Sub comFontSize_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles comFontSize.KeyDown
        If e.KeyCode = Keys.Enter Then
        End If
    End Sub


    ''' <summary>
    ''' Applies the typed size to the selection, keeping family and style, or to the whole box when
    ''' the selection mixes fonts; non-numeric text throws in CSng.
    ''' </summary>
    Private Sub ChangeFontSize()
        If comFontSize.Text = "" Then Exit Sub
        If Not TextBox1.SelectionFont Is Nothing Then
            TextBox1.SelectionFont = New Font(TextBox1.SelectionFont.FontFamily, CSng(comFontSize.Text), TextBox1.SelectionFont.Style, GraphicsUnit.Point, 1)
        Else
            TextBox1.Font = New Font(TextBox1.Font.FontFamily, CSng(comFontSize.Text), TextBox1.Font.Style, GraphicsUnit.Point, 1)
        End If
        TextBox1.Focus()
    End Sub

    Private Sub comFontType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comFontType.SelectedIndexChanged
    End Sub


    ''' <summary>
    ''' Sets the size one character at a time so that each character keeps its own family and style,
    ''' then restores the original selection.
    ''' </summary>
    Private Function UpdateFontSize(ByVal newSize As Single)
        Dim BeginSelection As Integer = TextBox1.SelectionStart
        Dim LenSelection As Integer = TextBox1.SelectionLength
        For i As Integer = BeginSelection To BeginSelection + LenSelection
            TextBox1.Select(i, 1)
            TextBox1.SelectionFont = New Font(TextBox1.SelectionFont.FontFamily, newSize, TextBox1.SelectionFont.Style, GraphicsUnit.Point, 1)
        Next i
        TextBox1.Select(BeginSelection, LenSelection)

    End Function

    ''' <summary>
    ''' The dialog starts from the selection's font and color, and a confirmed change is applied to
    ''' the selection only.
    ''' </summary>
    Private Sub cmChangeFont()
        Dim NewFont As New FontDialog

        NewFont.ShowColor = True
        NewFont.AllowScriptChange = False

        NewFont.Font = TextBox1.SelectionFont
        NewFont.Color = TextBox1.SelectionColor

        If NewFont.ShowDialog = DialogResult.OK Then
            TextBox1.SelectionFont = NewFont.Font
            TextBox1.SelectionColor = NewFont.Color
            TextBox1.Modified = True ' Mono sets it for typed text only
        End If

        NewFont = Nothing
    End Sub

    ''' <summary>
    ''' Applies the stored default font, or the font coded here when none is stored, and the stored
    ''' default color; it runs each time a node is shown.
    ''' </summary>
    Private Sub SetTextDefault()
        Dim convFont As New FontConverter

        TextBox1.Font = CType(convFont.ConvertFromString(AppSettings.GetOption("def_Font", convFont.ConvertToString(New Font("Microsoft Sans Serif", 8.25F)))), Font)
        TextBox1.ForeColor = Color.FromArgb(CInt(AppSettings.GetOption("def_Font_Color", "-16777216")))
        convFont = Nothing
    End Sub

    ''' <summary>
    ''' Links in entries open through the shell, and errors are logged.
    ''' </summary>
    Private Sub TextBox1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles TextBox1.LinkClicked
        Try
            Process.Start("about:blank")
            Process.Start(e.LinkText)
        Catch ex As Exception
            swErrorLog.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each wheel notch changes the zoom by Delta times the wheel lines over 1440, and the result
    ''' is rounded to a multiple of 0.25. For example, Delta 120 with 3 lines gives 360 / 1440 =
    ''' 0.25, so 1.0 becomes 1.25 and the status shows 125%. Values outside the RichTextBox range,
    ''' between 1/64 and 64 exclusive, are ignored.
    ''' </summary>
    Private Sub TextBox1_MyRTFWheel(ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MyRTFWheel
        Dim ZoomFactor As Double = CDbl(TextBox1.ZoomFactor) + (e.Delta * System.Windows.Forms.SystemInformation.MouseWheelScrollLines / 1440)
        ZoomFactor = Math.Round(ZoomFactor - Math.IEEERemainder(ZoomFactor, 0.25), 2)
        If ZoomFactor > 0.015625 And ZoomFactor < 64 Then
            TextBox1.ZoomFactor = CSng(ZoomFactor)
            StatusZoom.Text = "Zoom: " + CStr(Math.Round(ZoomFactor * 100, 0)) + "%"
        End If
    End Sub
#End Region

End Class
