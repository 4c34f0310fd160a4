Option Explicit On 

Imports System.Windows
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.ComponentModel


''' <summary>
''' Form that loads WorkflowManager.html into an embedded browser and reads its layout settings from
''' the page's body tag. It then serves the page's requests, which arrive as status-text changes, by
''' calling the host program's COM objects or its own public methods. Results go back to the page
''' through execScript calls to JScript functions, each called only if the page defines it.
''' Depending on the setparent value, it places itself inside the host program's main window or
''' places that window inside PictureBox1.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Visual styles are enabled before InitializeComponent, so the controls created there are
    ''' drawn with them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Check if XP Themes can be used
        If (Windows.Forms.OSFeature.Feature.IsPresent(Windows.Forms.OSFeature.Themes)) Then
            Windows.Forms.Application.EnableVisualStyles()
            Windows.Forms.Application.DoEvents()
            ' Turn on XP Themes support by calling the EnableVisualStyles method.
            ' From this point forward, XP Themes will be supported
            ' in your application.

        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'API - Declaration
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    ''' <summary>
    ''' Posted to the embedded host window when this form closes in Parent mode.
    ''' </summary>
    Private Const WM_CLOSE As Integer = &H10
    ''' <summary>
    ''' Combined with WM_NCLBUTTONDOWN in MoveWindow, this makes a click count as a press on the
    ''' title bar.
    ''' </summary>
    Private Const HTCAPTION As Integer = &H2
    Private Const SWP_NOACTIVATE As Integer = &H10
    ''' <summary>
    ''' Used with WS_THICKFRAME and WS_BORDER by SetChildRectangle to strip the sizing frame from
    ''' the embedded host window.
    ''' </summary>
    Private Const GWL_STYLE As Integer = (-16)
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_THICKFRAME As Integer = &H40000
    ''' <summary>
    ''' The z-order target SetChildRectangle passes to SetWindowPos.
    ''' </summary>
    Private Const HWND_TOP As Integer = 0
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    Private Const SWP_NOMOVE As Integer = 2
    Private Const SWP_NOSIZE As Integer = 1
    Private Const WS_CHILD As Integer = &H40000000

    ''' <summary>
    ''' Callback signature for EnumChildWindows; returning False stops the enumeration at the
    ''' current window.
    ''' </summary>
    Private Delegate Function EnumChildProcDelegate( _
     ByVal hWnd As IntPtr, _
     ByVal lParam As Int32 _
    ) As Boolean

    ''' <summary>
    ''' Walks all descendant windows of a parent, so a window nested inside PictureBox1 is still
    ''' reached when enumerating from the form.
    ''' </summary>
    Private Declare Function EnumChildWindows Lib "user32.dll" _
      (ByVal hWndParent As IntPtr, _
     ByVal lpEnumFunc As EnumChildProcDelegate, _
     ByVal lParam As Integer) As Boolean
    Private Declare Function RegisterWindowMessage Lib "user32.dll" _
     Alias "RegisterWindowMessageA" _
     (ByVal lpString As String) _
     As Integer
    Private Declare Function BringWindowToTop Lib "user32.dll" _
      (ByVal hwnd As IntPtr) As Integer
    Private Declare Function SendMessage Lib "user32.dll" _
      Alias "SendMessageA" _
      (ByVal hWnd As IntPtr, _
      ByVal msg As Integer, _
      ByVal wParam As Integer, _
      ByVal lParam As Integer) _
      As IntPtr
    Private Declare Function PostMessage Lib "user32.dll" _
     Alias "PostMessageA" _
     (ByVal hWnd As IntPtr, _
      ByVal msg As Integer, _
      ByVal wParam As Integer, _
      ByVal lParam As Integer) _
      As IntPtr
    Private Declare Function SetParent Lib "user32.dll" _
      (ByVal hWndChild As IntPtr, _
      ByVal hWndNewParent As IntPtr) _
      As IntPtr
    Private Declare Function FindWindow Lib "user32.dll" _
    Alias "FindWindowA" _
    (ByVal lpClassName As String, _
    ByVal lpWindowName As String) _
    As IntPtr
    Private Declare Function SetWindowPos Lib "user32.dll" _
      (ByVal hWnd As IntPtr, _
      ByVal hWndInsertAfter As Integer, _
      ByVal X As Integer, _
      ByVal Y As Integer, _
      ByVal cx As Integer, _
      ByVal cy As Integer, _
      ByVal uFlags As Integer) _
      As Boolean
    Private Declare Function SetWindowLong Lib "User32.Dll" _
      Alias "SetWindowLongA" _
      (ByVal hWnd As IntPtr, _
      ByVal nIndex As Integer, _
      ByVal dwNewLong As Integer) _
      As Integer
    Private Declare Function GetWindowLong Lib "User32.Dll" _
      Alias "GetWindowLongA" _
      (ByVal hWnd As IntPtr, _
      ByVal nIndex As Integer) _
      As Integer
    Private Declare Sub ReleaseCapture Lib "user32.dll" ()

    ''' <summary>
    ''' Handle of the host program's main window; zero means not yet known. It is set from the
    ''' "parenthwnd" command-line argument or by GetEc6Window, and every method that touches that
    ''' window checks it first.
    ''' </summary>
    Private ParentHwnd As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' The loaded page's document and window are set in DocumentComplete, and every call back into
    ''' page script goes through hWin.
    ''' </summary>
    Dim hDoc As mshtml.HTMLDocument
    Dim hWin As mshtml.HTMLWindow2
    ''' <summary>
    ''' Layout mode from the page's setparent attribute: None keeps a borderless top-level form,
    ''' Child puts this form inside the host window, and Parent puts the host window inside
    ''' PictureBox1.
    ''' </summary>
    Dim CurrentDisplayType As DisplayType = DisplayType.None
    ''' <summary>
    ''' Side on which the skin area sits in Parent mode; UpdateSkinPos applies it.
    ''' </summary>
    Dim CurrentSkinPos As SkinPosition = SkinPosition.Top
    ''' <summary>
    ''' When True, DocumentComplete closes the form instead of wiring up the page, and GetState
    ''' skips its COM queries.
    ''' </summary>
    Dim bCloseApp As Boolean = False
    ''' <summary>
    ''' COM application object cached by GetState; WndProc releases and clears it when the close
    ''' message arrives.
    ''' </summary>
    Dim objEcApp As Object
    ''' <summary>
    ''' Kept in a field so the same delegate instance, referenced by the form, is the one passed to
    ''' EnumChildWindows on every call.
    ''' </summary>
    Dim EnumChild As New EnumChildProcDelegate(AddressOf EnumChildProc)
    ''' <summary>
    ''' Written by EnumChildProc; True means the last enumeration found no window equal to
    ''' ParentHwnd.
    ''' </summary>
    Dim bEc6IsClosed As Boolean = False

    ''' <summary>
    ''' Registered when the form is constructed; WndProc compares each incoming message id with it
    ''' to detect the host program's close notification.
    ''' </summary>
    Dim MsgAlmebexClosed As Integer = RegisterWindowMessage("ALMEBEX_CLOSE_MSG")
    ''' <summary>
    ''' Executables tried in list order by StartAlmebexApp; filled in Form1_Load.
    ''' </summary>
    Dim AlmebexFiles As New System.Collections.ArrayList
    ''' <summary>
    ''' Root folder of the profile subfolders; the menu click handlers strip this prefix plus one
    ''' separator from item tags.
    ''' </summary>
    Private strProfilesPath As String = System.IO.Path.Combine(Application.StartupPath, "WorkflowManager", "profiles")

    ''' <summary>
    ''' The numeric values match the numbers written in the page's setparent attribute.
    ''' </summary>
    Private Enum DisplayType
        None = 0
        Child = 1
        Parent = 2
    End Enum
    Private Enum SkinPosition
        Top = 0
        Left = 1
        Bottom = 2
        Right = 3
    End Enum

    ''' <summary>
    ''' Entry point; any exception that escapes the message loop is shown in a message box.
    ''' </summary>
    <STAThread()> _
    Protected Shared Sub Main()
        Try
            Windows.Forms.Application.Run(New Form1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub 'Main

    ''' <summary>
    ''' Load order matters: the flag from the COM check must be set before navigation, because
    ''' DocumentComplete acts on bCloseApp.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AlmebexFiles.Add("eurocut6.exe")
        AlmebexFiles.Add("cocutp.exe")
        AlmebexFiles.Add("ec6dsgn.exe")
        AlmebexFiles.Add("ec6basic.exe")
        AlmebexFiles.Add("ec6multi.exe")
        AlmebexFiles.Add("cosign.exe")
        AlmebexFiles.Add("ec6demo.exe")

        Text = Text & " " & Application.ProductVersion

        ' An exception from the first check, such as the COM class not being creatable, is treated
        ' as the host program not running, so one is started before checking again.
        Try
            CheckDongle()
        Catch
            StartAlmebexApp()
        End Try

        ' A False result on this second check marks the form to close as soon as the page finishes
        ' loading.
        If Not CheckDongle() Then bCloseApp = True

        ' Navigation runs asynchronously; the rest of the setup waits for DocumentComplete.
        WebBrowser.Navigate(Application.StartupPath & "\WorkflowManager\WorkflowManager.html")

    End Sub

    ''' <summary>
    ''' Starts the first listed executable that exists, with the name resolved against the current
    ''' directory, and waits up to 10 seconds for it to become idle for input. If none exists,
    ''' nothing happens.
    ''' </summary>
    Private Sub StartAlmebexApp()
        Dim sName As String
        Dim AlmebexEnum As IEnumerator = AlmebexFiles.GetEnumerator
        sName = ""
        While AlmebexEnum.MoveNext
            sName = AlmebexEnum.Current
            If System.IO.File.Exists(sName) Then
                Dim MyProc As Process = System.Diagnostics.Process.Start(sName)
                MyProc.WaitForInputIdle(10000)
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' Fires for every completed document, including frames; only a document named
    ''' workflowmanager.html passes the filter.
    ''' </summary>
    Private Sub WebBrowser_DocumentComplete(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent) Handles WebBrowser.DocumentComplete
        If Not System.IO.Path.GetFileName(e.uRL).ToLower = "workflowmanager.html" Then Exit Sub
        If bCloseApp = True Then Me.Close() : Exit Sub

        hDoc = WebBrowser.Document
        hWin = hDoc.parentWindow
        ParseBodyTag(hDoc.body.outerHTML)

        Dim sArguments As String() = System.Environment.GetCommandLineArgs()
        Dim i As Integer
        For i = 0 To sArguments.Length - 1
            ' The handle is the token after "parenthwnd", in decimal; for example, "parenthwnd
            ' 1234" gives handle 1234, and the COM lookup in GetEc6Window is then skipped.
            If sArguments(i).ToLower = "parenthwnd" Then ParentHwnd = New IntPtr(CType(sArguments(i + 1), Integer))
        Next

        ' Pending messages are processed so that layout changes from ParseBodyTag take effect
        ' before any window is reparented.
        Application.DoEvents()
        GetEc6Window()

    End Sub

    ''' <summary>
    ''' The text between the first "&lt;" and the first "&gt;" is split on single spaces, so
    ''' attribute values must not contain spaces. For example, &lt;body setparent="2"
    ''' width="800"&gt; gives the tokens setparent="2" and width="800".
    ''' </summary>
    Private Sub ParseBodyTag(ByVal body As String)
        Dim sBody As String = body.Substring(body.IndexOf("<") + 1, body.IndexOf(">") - body.IndexOf("<") - 1)
        Dim sParam As String() = sBody.Split(" ")
        Dim strTemp As String = ""

        ' setparent is read in its own first pass, because the later settings (transparency,
        ' opacity, TopMost) depend on the display type.
        For Each s As String In sParam
            If s.ToLower.IndexOf("setparent=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                ' The quoted number becomes the enum value; for example, "1" gives Child.
                CurrentDisplayType = CType(strTemp, DisplayType)
                GoTo Continue1
            End If
        Next
Continue1:
        If CurrentDisplayType <> DisplayType.None Then Me.TopMost = False
        ' Each token is matched by lowercase substring, the first matching test wins, and the GoTo
        ' skips the remaining tests for that token.
        For Each s As String In sParam
            If s.ToLower.IndexOf("transbgcolor=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                Dim strSplit As String() = strTemp.Split(",")
                ' The value must hold three comma-separated numbers, for example "255,0,255".
                SetTransparentColor(strSplit(0), strSplit(1), strSplit(2))
                GoTo Continue2
            End If
            If s.ToLower.IndexOf("opacity=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                SetOpacity(strTemp)
                GoTo Continue2
            End If
            If s.ToLower.IndexOf("width=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                Me.Width = CType(strTemp, Integer)
                GoTo Continue2
            End If
            If s.ToLower.IndexOf("height=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                Me.Height = CType(strTemp, Integer)
                GoTo Continue2
            End If
            If s.ToLower.IndexOf("top=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                Me.Top = CType(strTemp, Integer)
                GoTo Continue2
            End If
            If s.ToLower.IndexOf("left=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                Me.Left = CType(strTemp, Integer)
                GoTo Continue2
            End If
            If s.ToLower.IndexOf("skinposition=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                CurrentSkinPos = CType(strTemp, SkinPosition)
                GoTo Continue2
            End If
            ' parentclassname is recognised and ignored here.
            If s.ToLower.IndexOf("parentclassname=""") >= 0 Then GoTo Continue2
            If s.ToLower.IndexOf("splitterpos=""") >= 0 Then
                strTemp = ExtractBodyParam(s)
                Splitter1.SplitPosition = CType(strTemp, Integer)
                GoTo Continue2
            End If
Continue2:
        Next

        ' Outside Parent mode the splitter is pushed past the form's height and hidden, so the
        ' browser fills the form and PictureBox1 is not shown.
        If CurrentDisplayType <> DisplayType.Parent Then
            Me.FormBorderStyle = FormBorderStyle.None
            Splitter1.SplitPosition = Me.Height + Splitter1.Height
            Splitter1.Visible = False
            PictureBox1.Visible = False
        End If

        If CurrentDisplayType = DisplayType.Parent Then
            UpdateSkinPos()
        End If

    End Sub

    ''' <summary>
    ''' Returns the text between the first and last double quote; for example, width="800" gives
    ''' 800. A token with fewer than two quotes gives a negative length, and Substring throws.
    ''' </summary>
    Private Function ExtractBodyParam(ByVal param As String) As String
        Return param.Substring(param.IndexOf(""""c) + 1, param.LastIndexOf(""""c) - param.IndexOf(""""c) - 1)
    End Function

    ''' <summary>
    ''' Top leaves the layout unchanged. Left docks Panel1 and the splitter to the left. Bottom
    ''' swaps the two panels' padding and contents. Right does both the left docking and the swap.
    ''' </summary>
    Private Sub UpdateSkinPos()
        Select Case CurrentSkinPos
            Case SkinPosition.Top
            Case SkinPosition.Bottom
                Splitter1.Cursor = Cursors.HSplit
                ' The Rectangle only holds the four padding values during the swap: X is Left,
                ' Width is Right, Y is Top and Height is Bottom.
                Dim rec As New Rectangle
                rec.X = Panel1.DockPadding.Left
                rec.Width = Panel1.DockPadding.Right
                rec.Y = Panel1.DockPadding.Top
                rec.Height = Panel1.DockPadding.Bottom

                Panel1.DockPadding.Left = Panel2.DockPadding.Left
                Panel1.DockPadding.Right = Panel2.DockPadding.Right
                Panel1.DockPadding.Top = Panel2.DockPadding.Top
                Panel1.DockPadding.Bottom = Panel2.DockPadding.Bottom

                Panel2.DockPadding.Left = rec.X
                Panel2.DockPadding.Right = rec.Width
                Panel2.DockPadding.Top = rec.Y
                Panel2.DockPadding.Bottom = rec.Height

                ' Each control is removed from its panel before being added to the other, which
                ' moves PictureBox1 to Panel1 and the browser to Panel2.
                Panel1.Controls.Remove(WebBrowser)
                Panel2.Controls.Remove(PictureBox1)
                Panel1.Controls.Add(PictureBox1)
                Panel2.Controls.Add(WebBrowser)

            Case SkinPosition.Left
                Splitter1.Cursor = Cursors.VSplit
                Panel1.Dock = DockStyle.Left
                Splitter1.Dock = DockStyle.Left

            Case SkinPosition.Right
                Splitter1.Cursor = Cursors.VSplit
                Panel1.Dock = DockStyle.Left
                Splitter1.Dock = DockStyle.Left

                Dim rec As New Rectangle
                rec.X = Panel1.DockPadding.Left
                rec.Width = Panel1.DockPadding.Right
                rec.Y = Panel1.DockPadding.Top
                rec.Height = Panel1.DockPadding.Bottom

                Panel1.DockPadding.Left = Panel2.DockPadding.Left
                Panel1.DockPadding.Right = Panel2.DockPadding.Right
                Panel1.DockPadding.Top = Panel2.DockPadding.Top
                Panel1.DockPadding.Bottom = Panel2.DockPadding.Bottom

                Panel2.DockPadding.Left = rec.X
                Panel2.DockPadding.Right = rec.Width
                Panel2.DockPadding.Top = rec.Y
                Panel2.DockPadding.Bottom = rec.Height

                Panel1.Controls.Remove(WebBrowser)
                Panel2.Controls.Remove(PictureBox1)
                Panel1.Controls.Add(PictureBox1)
                Panel2.Controls.Add(WebBrowser)

        End Select
    End Sub

    ''' <summary>
    ''' DispId 0 makes this empty method the default member when the form is reached through COM
    ''' automation.
    ''' </summary>
    <DispId(0)> _
    Public Sub DefaultMethod()
    End Sub

    ''' <summary>
    ''' The page sends requests by setting window.status to callcom(...), getstate(...) or
    ''' callfnct(...). Clearing the status removes the command text, and the empty-status event that
    ''' follows matches none of the prefixes.
    ''' </summary>
    Private Sub WebBrowser_StatusTextChange(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_StatusTextChangeEvent) Handles WebBrowser.StatusTextChange
        Dim myText As String = e.text
        Dim strSplit As String()

        If myText.ToLower.IndexOf("callcom(") >= 0 Then
            hWin.status = ""
            ' Assumes the prefix starts the text. For example, "callcom(A;B;C)" becomes "A;B;C)"
            ' and then "A;B;C".
            myText = myText.Substring(8)
            myText = myText.Remove(myText.Length - 1, 1)
            Application.DoEvents()
            CallCom(myText)
            Exit Sub
        End If
        If myText.ToLower.IndexOf("getstate(") >= 0 Then
            hWin.status = ""
            ' Two comma-separated values are expected; for example, "getstate(1,5;7)" gives fnct
            ' "1" and ID "5;7".
            myText = myText.Substring(9)
            myText = myText.Remove(myText.Length - 1, 1)
            strSplit = myText.Split(",")
            Application.DoEvents()
            GetState(strSplit(0), strSplit(1))
            Exit Sub
        End If
        If myText.ToLower.IndexOf("callfnct(") >= 0 Then
            hWin.status = ""
            myText = myText.Substring(9)
            myText = myText.Remove(myText.Length - 1, 1)
            Application.DoEvents()
            CallFnct(myText)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Creates the host job COM object, calls DoMenuCmd with "10" and releases the object. It
    ''' returns True only when the reply is exactly "1", and lets COM errors propagate to the
    ''' caller.
    ''' </summary>
    Private Function CheckDongle() As Boolean
        Dim testObj As Object
        Dim myString As String = ""
        testObj = CreateObject("EuroCut.EcJob")
        myString = CallByName(testObj, "DoMenuCmd", CallType.Method, "10")
        If System.Runtime.InteropServices.Marshal.IsComObject(testObj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(testObj)
        If myString = "1" Then Return True
        Return False

    End Function

    ''' <summary>
    ''' The request format is "ProgID;Method;arg1,arg2". For example, "eurocut.X;Run;1,2" calls
    ''' Run("1","2") on a new object, so every argument is passed as a string. A request with fewer
    ''' than two semicolons fails on strFnctSplit(2).
    ''' </summary>
    Private Sub CallCom(ByVal fnct As String)
        ' Only the host program's own COM classes (EuroCut.*) can be called from the page.
        If Not fnct.ToLower.StartsWith("eurocut.") Then Exit Sub
        ' In None mode the form leaves the top-most layer during the call and regains TopMost and
        ' focus afterwards, so the host window brought to the top can appear above it.
        If CurrentDisplayType = DisplayType.None Then Me.TopMost = False : Me.SendToBack()

        Dim strFnctSplit As String() = fnct.Split(";")
        Dim strParamSplit As String() = strFnctSplit(2).Split(",")
        Dim objCom As Object
        Dim myString As String = ""
        objCom = CreateObject(strFnctSplit(0))

        GetEc6Window()
        BringWindowToTop(ParentHwnd)
        System.Threading.Thread.Sleep(100)
        myString = CallByName(objCom, strFnctSplit(1), CallType.Method, strParamSplit)
        ' The result is inserted into the script without quotes, so it must be a valid JScript
        ' expression, such as a number.
        hWin.execScript("if ((typeof ComReturn) != 'undefined') ComReturn(" & myString & ");", "JScript")
        If System.Runtime.InteropServices.Marshal.IsComObject(objCom) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objCom)
        If CurrentDisplayType = DisplayType.None Then Me.TopMost = True : Me.Focus()
    End Sub

    ''' <summary>
    ''' When fnct is "1", ID may list several ids separated by ";". Each id is queried on its own,
    ''' and the results are joined with commas and sent as one quoted string to SetMenuState. Other
    ''' fnct values pass the single result unquoted to SetState. With no host window, or when
    ''' closing, "0" is sent.
    ''' </summary>
    Private Sub GetState(ByVal fnct As String, ByVal ID As String)
        Dim myString As String = "0"
        Dim myIdSplit As String()

        If Not ParentHwnd.Equals(IntPtr.Zero) And bCloseApp = False Then
            ' The COM application object is created on first use and reused until the close
            ' message releases it.
            If objEcApp Is Nothing Then objEcApp = CreateObject("EuroCut.EcApp")
            If fnct = "1" Then
                myString = ""
                myIdSplit = ID.Split(";")
                For Each sID As String In myIdSplit
                    myString = myString & CallByName(objEcApp, "GetState", CallType.Method, fnct, sID) & ","
                Next
                ' Drops the trailing comma; for example, "2,0," becomes "2,0".
                If myString.Length > 1 Then myString = myString.Remove(myString.Length - 1, 1)
            Else
                myString = CallByName(objEcApp, "GetState", CallType.Method, fnct, ID)
            End If
        End If

        If fnct = "1" Then
            hWin.execScript("if ((typeof SetMenuState) != 'undefined') SetMenuState(" & Chr(34) & myString & Chr(34) & ");", "JScript")
        Else
            hWin.execScript("if ((typeof SetState) != 'undefined') SetState(" & myString & ");", "JScript")
        End If
    End Sub

    ''' <summary>
    ''' Acts only while ParentHwnd is zero. The handle comes from DoMenuCmd "11", and the window
    ''' embedding runs once, on the call that finds the handle; later calls do nothing.
    ''' </summary>
    Private Sub GetEc6Window()
        If ParentHwnd.Equals(IntPtr.Zero) Then
            Dim testObj As Object

            testObj = CreateObject("EuroCut.EcJob")
            ParentHwnd = New IntPtr(CInt(CallByName(testObj, "DoMenuCmd", CallType.Method, "11")))
            If System.Runtime.InteropServices.Marshal.IsComObject(testObj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(testObj)

            If Not ParentHwnd.Equals(IntPtr.Zero) Then
                If CurrentDisplayType = DisplayType.Child Then
                    SetParent(Me.Handle, ParentHwnd)
                ElseIf CurrentDisplayType = DisplayType.Parent Then
                    ' The host window is first placed at the origin with PictureBox1's size and
                    ' then moved inside PictureBox1.
                    SetChildRectangle(New Rectangle(0, 0, PictureBox1.Width, PictureBox1.Height))
                    SetParent(ParentHwnd, PictureBox1.Handle)
                End If
            End If
            Application.DoEvents()
        End If
    End Sub


    ''' <summary>
    ''' The request format is "Method;a,b", and the request must contain a semicolon. "Method;"
    ''' gives one empty string, which becomes Nothing so parameterless methods match. Only public
    ''' instance methods declared on Form1 are found, every argument is a string, and an unknown
    ''' name makes GetMethod return Nothing, so Invoke then throws.
    ''' </summary>
    Private Sub CallFnct(ByVal fnct As String)
        Dim myFctSplit As String() = fnct.Split(";")
        Dim strParamSplit As String() = myFctSplit(1).Split(",")
        If strParamSplit.Length = 1 And strParamSplit(0) = "" Then strParamSplit = Nothing
        ' Only the public methods that Form1 declares itself are the page's to call.
        Me.GetType.GetMethod(myFctSplit(0), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly).Invoke(Me, strParamSplit)
    End Sub

    ''' <summary>
    ''' Keeps the embedded host window matched to PictureBox1's size whenever the form is resized.
    ''' </summary>
    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If CurrentDisplayType = DisplayType.Parent Then
            SetChildRectangle(New Rectangle(0, 0, PictureBox1.Width, PictureBox1.Height))
        End If
    End Sub

    ''' <summary>
    ''' Splitter moves change PictureBox1's size, so the embedded window is fitted again.
    ''' </summary>
    Private Sub Splitter1_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles Splitter1.SplitterMoved
        If CurrentDisplayType = DisplayType.Parent Then
            SetChildRectangle(New Rectangle(0, 0, PictureBox1.Width, PictureBox1.Height))
        End If
    End Sub

    ''' <summary>
    ''' Positions and sizes the host window without activating it, and removes its sizing frame and
    ''' border when it has a thick frame.
    ''' </summary>
    Private Sub SetChildRectangle(ByVal nRec As Rectangle)
        Dim style As Integer
        If Not ParentHwnd.Equals(IntPtr.Zero) Then
            SetWindowPos(ParentHwnd, HWND_TOP, nRec.X, nRec.Y, nRec.Width, nRec.Height, SWP_NOACTIVATE)
            style = GetWindowLong(ParentHwnd, GWL_STYLE)
            If (style And WS_THICKFRAME) Then
                ' Clears only those two bits and keeps the other style bits.
                SetWindowLong(ParentHwnd, GWL_STYLE, (style And Not (WS_THICKFRAME Or WS_BORDER)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' In Parent mode, WM_CLOSE is posted to the host window and the form's descendants are
    ''' checked. While the host window is still found, the close is cancelled, and the shutdown
    ''' finishes later through the registered close message and CloseApplication.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not ParentHwnd.Equals(IntPtr.Zero) And CurrentDisplayType = DisplayType.Parent Then
            PostMessage(ParentHwnd, WM_CLOSE, 0, 0)
            EnumChildWindows(Me.Handle, EnumChild, 0)
            If bEc6IsClosed = False Then e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' In Parent mode with a known host window, it polls every 500 ms, processing messages, until
    ''' the enumeration no longer finds the host window, and then exits. In other modes it returns
    ''' without exiting, only setting bCloseApp.
    ''' </summary>
    Private Sub CloseApplication()
        bCloseApp = True
        If Not ParentHwnd.Equals(IntPtr.Zero) And CurrentDisplayType = DisplayType.Parent Then
            Do
                Application.DoEvents()
                System.Threading.Thread.Sleep(500)
                EnumChildWindows(Me.Handle, EnumChild, 0)
            Loop Until bEc6IsClosed = True
            Application.Exit()
        End If
    End Sub

    'Call back function for child window enumeration
    Private Function EnumChildProc( _
        ByVal hWnd As IntPtr, _
        ByVal lParam As Int32) As Boolean
        ' Reset to True on each callback and set to False when the host window is found. If the
        ' form has no descendants at all, the callback never runs and the previous value remains.
        bEc6IsClosed = True
        If hWnd.Equals(ParentHwnd) Then
            bEc6IsClosed = False
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The registered close message releases the cached COM object and starts CloseApplication; it
    ''' is not passed on to the base handler.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = MsgAlmebexClosed Then
            If Not objEcApp Is Nothing Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objEcApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objEcApp)
                objEcApp = Nothing
            End If
            CloseApplication()
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    ''' <summary>
    ''' Builds one menu item per profile subfolder, with menu.ico as the icon when present. The tag
    ''' is the folder path plus "\&lt;" and the folder's .html file names joined with ":" and a
    ''' closing "&gt;". For example, a.html and b.html give "&lt;a.html:b.html:", then
    ''' "&lt;a.html:b.html", then "&lt;a.html:b.html&gt;:", then "&lt;a.html:b.html&gt;". An empty
    ''' folder gives "&lt;&gt;".
    ''' </summary>
    Private Sub InitProfilesMenue()
        If System.IO.Directory.Exists(strProfilesPath) Then
            ctxProfiles.MenuItems.Clear()

            Dim f As IEnumerator = New System.IO.DirectoryInfo(strProfilesPath).GetDirectories.GetEnumerator
            While f.MoveNext
                Dim g As IEnumerator
                Dim objIcon As System.Drawing.Image = Nothing
                Dim uItem As UltimateMenuItem
                If System.IO.File.Exists(System.IO.Path.Combine(CType(f.Current, System.IO.DirectoryInfo).FullName, "menu.ico")) Then _
                        objIcon = New System.Drawing.Bitmap(System.IO.Path.Combine(CType(f.Current, System.IO.DirectoryInfo).FullName, "menu.ico"))
                uItem = New UltimateMenuItem(CType(f.Current, System.IO.DirectoryInfo).Name, CType(f.Current, System.IO.DirectoryInfo).Name, objIcon, AddressOf ctxProfiles_Click, Shortcut.None)
                uItem.Tag = CType(f.Current, System.IO.DirectoryInfo).FullName
                Dim strHtml As String = "<"
                g = New System.IO.DirectoryInfo(CType(f.Current, System.IO.DirectoryInfo).FullName).GetFiles("*.html").GetEnumerator
                While g.MoveNext
                    strHtml &= CType(g.Current, System.IO.FileInfo).Name & ":"
                End While
                If strHtml.LastIndexOf(":") = strHtml.Length - 1 Then strHtml = strHtml.Substring(0, strHtml.Length - 1)
                strHtml &= ">:"
                If strHtml.Length > 0 Then strHtml = strHtml.Substring(0, strHtml.Length - 1)
                uItem.Tag &= "\" & strHtml
                ctxProfiles.MenuItems.Add(uItem)
            End While
        End If
        ' Runs even when the profiles folder is missing, and then styles an empty collection.
        SetMenuStyle(ctxProfiles.MenuItems)
    End Sub

    ''' <summary>
    ''' At each level, subfolders are added first as submenus and the .pal files of that level
    ''' follow.
    ''' </summary>
    Private Sub InitPalMenue(ByVal Path As String)
        ctxPal.MenuItems.Clear()

        If Not System.IO.Directory.Exists(Path) Then
            Exit Sub
        End If
        InsertPalSubMenues(ctxPal.MenuItems, Path)
        InsertPalFiles(ctxPal.MenuItems, Path)
        SetMenuStyle(ctxPal.MenuItems)
    End Sub

    ''' <summary>
    ''' Recurses depth-first through the subfolders. Submenu items have no click handler, so only
    ''' palette files answer clicks.
    ''' </summary>
    Private Sub InsertPalSubMenues(ByVal Item As Windows.Forms.Menu.MenuItemCollection, ByVal Path As String)
        If Not System.IO.Directory.Exists(Path) Then
            Exit Sub
        End If

        Dim g As IEnumerator = New System.IO.DirectoryInfo(Path).GetDirectories.GetEnumerator
        While g.MoveNext
            Dim objIcon As System.Drawing.Image = Nothing
            Dim uItem As UltimateMenuItem

            If System.IO.File.Exists(System.IO.Path.Combine(CType(g.Current, System.IO.DirectoryInfo).FullName, "menu.ico")) Then _
                    objIcon = New System.Drawing.Bitmap(System.IO.Path.Combine(CType(g.Current, System.IO.DirectoryInfo).FullName, "menu.ico"))
            uItem = New UltimateMenuItem(CType(g.Current, System.IO.DirectoryInfo).Name, CType(g.Current, System.IO.DirectoryInfo).Name, objIcon, Nothing, Shortcut.None)
            InsertPalSubMenues(uItem.MenuItems, CType(g.Current, System.IO.DirectoryInfo).FullName)
            InsertPalFiles(uItem.MenuItems, CType(g.Current, System.IO.DirectoryInfo).FullName)
            Item.Add(uItem)
        End While
    End Sub

    ''' <summary>
    ''' Each .pal file shows its name without the extension, uses the .ico file of the same name
    ''' beside it as the icon, and keeps its full path in the tag.
    ''' </summary>
    Private Function InsertPalFiles(ByVal item As System.Windows.Forms.Menu.MenuItemCollection, ByVal path As String) As Boolean
        If Not System.IO.Directory.Exists(path) Then Return False

        Dim g As IEnumerator = New System.IO.DirectoryInfo(path).GetFiles("*.pal").GetEnumerator
        Dim objIcon As System.Drawing.Image
        Dim uItem As UltimateMenuItem

        While g.MoveNext
            objIcon = Nothing

            If System.IO.File.Exists(System.IO.Path.Combine(path, System.IO.Path.GetFileNameWithoutExtension(CType(g.Current, System.IO.FileInfo).Name) & ".ico")) Then
                objIcon = New System.Drawing.Bitmap(System.IO.Path.Combine(path, System.IO.Path.GetFileNameWithoutExtension(CType(g.Current, System.IO.FileInfo).Name) & ".ico"))
            End If

            uItem = New UltimateMenuItem(CType(g.Current, System.IO.FileInfo).Name, CType(g.Current, System.IO.FileInfo).Name, objIcon, AddressOf ctxPal_Click, Shortcut.None)
            uItem.Text = System.IO.Path.GetFileNameWithoutExtension(uItem.Text)
            uItem.Tag = CType(g.Current, System.IO.FileInfo).FullName

            item.Add(uItem)
        End While

    End Function

    ''' <summary>
    ''' Strips the profiles root and its separator, then escapes the result for a single-quoted
    ''' JScript literal. For example, root\Wood\&lt;a.html&gt; becomes "Wood\&lt;a.html&gt;" and
    ''' then "Wood\\&lt;a.html&gt;".
    ''' </summary>
    Private Sub ctxProfiles_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myPath As String = CType(sender, UltimateMenuItem).Tag.ToString
        If myPath.Length > strProfilesPath.Length Then
            myPath = myPath.Remove(0, strProfilesPath.Length + 1)
        End If
        myPath = myPath.Replace("\", "\\").Replace("'", "\'")
        hWin.execScript("if ((typeof GetProfilesReturn) != 'undefined') GetProfilesReturn('" & myPath & "');", "JScript")

    End Sub
    ''' <summary>
    ''' Same tag handling as for profiles: the path is made relative to the profiles root and
    ''' escaped for the literal.
    ''' </summary>
    Private Sub ctxPal_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myPath As String = CType(sender, UltimateMenuItem).Tag.ToString
        If myPath.Length > strProfilesPath.Length Then
            myPath = myPath.Remove(0, strProfilesPath.Length + 1)
        End If
        myPath = myPath.Replace("\", "\\").Replace("'", "\'")

        hWin.execScript("if ((typeof GetPaletteReturn) != 'undefined') GetPaletteReturn('" & myPath & "');", "JScript")
    End Sub

    ''' <summary>
    ''' The tag goes into the literal without escaping.
    ''' </summary>
    Private Sub ctxWorkflow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myPath As String = CType(sender, UltimateMenuItem).Tag.ToString

        hWin.execScript("if ((typeof DrawMenuReturn) != 'undefined') DrawMenuReturn('" & myPath & "');", "JScript")
    End Sub

    ''' <summary>
    ''' Applies one fixed look to every UltimateMenuItem and recurses into the submenus of every
    ''' item.
    ''' </summary>
    Private Sub SetMenuStyle(ByVal MyMenue As Windows.Forms.Menu.MenuItemCollection)
        Dim myEnum As IEnumerator = MyMenue.GetEnumerator
        While myEnum.MoveNext
            If TypeOf myEnum.Current Is UltimateMenuItem Then
                With CType(myEnum.Current, UltimateMenuItem)
                    .BackColor = Color.White
                    .CheckedMenuItemBackColor = SystemColors.Control
                    .CheckedMenuItemBorderColor = SystemColors.Control
                    .CheckedMenuItemDisabledBackColor = Color.FromArgb(197, 194, 184)
                    .CheckedMenuItemIconShadowColor = Color.Gray
                    .CheckedMenuItemStyle = UltimateMenuItem.CheckedMenuStyles.CheckedItemDefault
                    .CheckedMenuItemTickMarkColor = SystemColors.Control
                    .FillMenuBarItem = False
                    .HighLightForeColor = Color.Black
                    .HighLightScheme = UltimateMenuItem.HighLightColorDrawStyle.DefaultScheme
                    .HiliteGradientColor1 = Color.WhiteSmoke
                    .HiliteGradientColor2 = Color.CornflowerBlue
                    .HiLiteGradientStyle = Drawing.Drawing2D.LinearGradientMode.Horizontal
                    .IconHiLiteStyle = UltimateMenuItem.IconStyle.IconNone
                    .IconShadowColor = Color.Gray
                    .MakeCheckedMenuItemIconTransparent = False
                    .MakeTransparentIcon = False
                    .MenuBarItemBorderColor = Color.Black
                    .MenuBarItemFillColor = SystemColors.Menu
                    .MenuBarItemFillingStyle = UltimateMenuItem.MenuBarFillStyles.FillColor
                    .MenuBarItemGradientColor1 = SystemColors.Menu
                    .MenuBarItemGradientColor2 = SystemColors.Menu
                    .MenuBarItemGradientStyle = Drawing.Drawing2D.LinearGradientMode.Vertical
                    .PreDefinedHiLiteColors = UltimateMenuItem.PreDefinedHighLightColors.Khaki
                    .PreDefinedHiLiteGradientColors = UltimateMenuItem.PreDefinedGrHighLightColors.BrownWhite
                    .PreDefinedSideBarGradientColour = UltimateMenuItem.PreDefinedSideBarGradientColors.ShineyBlueYellow
                    .ShowBorderAroundMenuBar = False
                    .ShowHiliteOverSideBar = True
                    .ShowShadowUnderMenuBar = True
                    .SideBarGradientStyle = Drawing.Drawing2D.LinearGradientMode.Horizontal
                    .SideBarStyle = UltimateMenuItem.SideBarDrawStyle.Standard
                End With
            End If
            ' Current is typed Object, so this call is resolved at run time.
            SetMenuStyle(myEnum.Current.MenuItems)
        End While
    End Sub

    ''' <summary>
    ''' Input such as "Open:open.wf&amp;Save" gives the item Open with the tag open.wf and the item
    ''' Save with the tag Save. A click sends the tag to DrawMenuReturn.
    ''' </summary>
    Public Sub DrawMenu(ByVal MenuItems As String)
        ctxWorkflow.MenuItems.Clear()
        Dim strItems As String() = MenuItems.Split("&")
        Dim uFile As UltimateMenuItem
        For Each menu As String In strItems
            Dim strItem As String() = menu.Split(":")
            uFile = New UltimateMenuItem(strItem(0), strItem(0), Nothing, AddressOf ctxWorkflow_Click, Shortcut.None)
            If strItem.Length = 1 Then
                uFile.Tag = strItem(0)
            Else
                uFile.Tag = strItem(1)
            End If
            ctxWorkflow.MenuItems.Add(uFile)
        Next

        SetMenuStyle(ctxWorkflow.MenuItems)
        ' The mouse position is converted to client coordinates, because the menu is placed
        ' relative to the form.
        ctxWorkflow.Show(Me, PointToClient(Form1.MousePosition))
    End Sub

    Public Sub MaxWindow()
        Me.WindowState = FormWindowState.Maximized
        Application.DoEvents()
    End Sub

    Public Sub ShowWindow()
        Me.WindowState = FormWindowState.Normal
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Releases mouse capture and feeds a title-bar press to the form's own WndProc, which starts a
    ''' window move as dragging the caption would.
    ''' </summary>
    Public Sub MoveWindow()
        ReleaseCapture()
        Me.WndProc(Message.Create(Me.Handle, WM_NCLBUTTONDOWN, New IntPtr(HTCAPTION), New IntPtr(0)))
    End Sub

    ''' <summary>
    ''' CloseApplication exits only in Parent mode with a host window; this Application.Exit covers
    ''' the other cases.
    ''' </summary>
    Public Sub CloseApp()
        CloseApplication()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Ignored in Child mode. The numbers arrive as strings such as "255","0","255", and pixels of
    ''' that colour are drawn transparent.
    ''' </summary>
    Public Sub SetTransparentColor(ByVal R As String, ByVal G As String, ByVal B As String)
        If CurrentDisplayType <> DisplayType.Child Then
            Me.AllowTransparency = True
            Me.TransparencyKey = Color.FromArgb(255, CType(R, Integer), CType(G, Integer), CType(B, Integer))
        End If
    End Sub
    ''' <summary>
    ''' The value is a percentage; for example, "80" gives an opacity of 0.8.
    ''' </summary>
    Public Sub SetOpacity(ByVal value As String)
        If CurrentDisplayType <> DisplayType.Child Then
            Me.Opacity = CType(value, Double) / 100
        End If
    End Sub

    ''' <summary>
    ''' Sends the form's colour as "R,G,B", for example "240,240,240".
    ''' </summary>
    Public Sub GetBackColor()
        Dim strTemp As String
        strTemp = Me.BackColor.R & "," & Me.BackColor.G & "," & Me.BackColor.B

        hWin.execScript("if ((typeof GetBackColorReturn) != 'undefined') GetBackColorReturn('" & strTemp & "');", "JScript")

    End Sub
    Public Sub SetSplitterPos(ByVal value As String)
        Me.Splitter1.SplitPosition = CType(value, Integer)
    End Sub

    Public Sub GetProfiles()
        InitProfilesMenue()
        ctxProfiles.Show(Me, PointToClient(Form1.MousePosition))
    End Sub

    ''' <summary>
    ''' Path is relative to the WorkflowManager folder. Matching file names are joined with ":", as
    ''' in "a.txt:b.txt", and the result is empty when the folder is missing or nothing matches.
    ''' Single quotes are escaped; backslashes are not.
    ''' </summary>
    Public Sub GetFiles(ByVal Path As String, ByVal Filter As String)
        Dim myFiles As String = ""
        Dim myPath As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "WorkflowManager", Path)

        If System.IO.Directory.Exists(myPath) Then
            Dim myEnum As IEnumerator = New IO.DirectoryInfo(myPath).GetFiles(Filter).GetEnumerator()
            Dim fsInfo As System.IO.FileInfo
            While myEnum.MoveNext
                fsInfo = myEnum.Current
                myFiles = myFiles & fsInfo.Name & ":"
            End While

            If myFiles.Length > 0 Then
                myFiles = myFiles.Substring(0, myFiles.Length - 1)
            End If
        End If

        hWin.execScript("if ((typeof GetFilesReturn) != 'undefined') GetFilesReturn('" & myFiles.Replace("'", "\'") & "');", "JScript")
    End Sub
    ''' <summary>
    ''' Adds every subfolder depth-first, each folder before its own descendants.
    ''' </summary>
    Private Sub EnumDirectories(ByVal dir As String, ByRef Directories As System.Collections.ArrayList)
        Dim dirs As New System.IO.DirectoryInfo(dir)
        Dim d As System.IO.DirectoryInfo
        For Each d In dirs.GetDirectories
            Directories.Add(d)
            EnumDirectories(d.FullName, Directories)
        Next
    End Sub

    ''' <summary>
    ''' Profile is a folder name relative to the profiles root.
    ''' </summary>
    Public Sub GetPalette(ByVal Profile As String)
        Dim sPath As String = System.IO.Path.Combine(strProfilesPath, Profile)
        InitPalMenue(sPath)
        ctxPal.Show(Me, PointToClient(Form1.MousePosition))
    End Sub

    ''' <summary>
    ''' Reports the same version string that Form1_Load appends to the title.
    ''' </summary>
    Public Sub GetProgramVersion()
        Dim strVersion As String = Application.ProductVersion
        hWin.execScript("if ((typeof GetProgramVersionReturn) != 'undefined') GetProgramVersionReturn('" & strVersion & "');", "JScript")
    End Sub
End Class
