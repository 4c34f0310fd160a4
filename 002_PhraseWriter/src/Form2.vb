''' <summary>
''' The small hidden form that hosts the phrase menu. It puts the chosen phrase on the clipboard
''' and pastes it into ForegroundWindow, the window that was active before the menu opened.
''' </summary>
Public Class Form2
    Inherits System.Windows.Forms.Form

    Private Const VK_CONTROL As Byte = &H11
    Private Const KEYEVENTF_KEYUP As Integer = &H2

    Public Property ForegroundWindow As Integer

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Size = New Size(1, 1)
    End Sub

    ''' <summary>
    ''' The phrase goes on the clipboard as RTF and plain text when bFormattedTxt is set, else as
    ''' plain text only, and is pasted with Ctrl+V.
    ''' </summary>
    Public Sub InsertText(ByVal strRtf As String)
        Dim rb As New RichTextBox
        Try
            rb.Rtf = strRtf
        Catch ex As ArgumentException
            rb.Text = strRtf
        End Try
        Dim data As New DataObject
        If CBool(AppSettings.GetOption("bFormattedTxt", "True")) Then data.SetData(DataFormats.Rtf, rb.Rtf)
        ' Mono's RichTextBox ends the text of every RTF with a line feed; Windows' does not.
        data.SetData(DataFormats.UnicodeText, If(rb.Text.EndsWith(vbLf), rb.Text.Remove(rb.Text.Length - 1), rb.Text))
        Clipboard.SetDataObject(data, True)
        SendCtrlKey(Keys.V)
    End Sub

    ''' <summary>
    ''' Converts the clipboard's text to "tolower" or "toupper". With selection True the selection
    ''' of ForegroundWindow is copied first and the converted text pasted back over it.
    ''' </summary>
    Public Sub ConvertText(ByVal strMode As String, ByVal bSelection As Boolean)
        If bSelection Then SendCtrlKey(Keys.C)
        Dim strText As String = Clipboard.GetText()
        If strText = "" Then Exit Sub
        If strMode = "toupper" Then
            strText = strText.ToUpper()
        ElseIf strMode = "tolower" Then
            strText = strText.ToLower()
        End If
        Clipboard.SetText(strText)
        If bSelection Then SendCtrlKey(Keys.V)
    End Sub

    ''' <summary>
    ''' Brings ForegroundWindow to the front and presses Ctrl with the key, then gives it time to
    ''' answer.
    ''' </summary>
    Private Sub SendCtrlKey(ByVal key As Keys)
        If ForegroundWindow <> 0 Then Win32API.Funktionen.SetForegroundWindow(ForegroundWindow)
        Wait()
        Win32API.Funktionen.keybd_event(VK_CONTROL, 0, 0, 0)
        Win32API.Funktionen.keybd_event(CByte(key), 0, 0, 0)
        Win32API.Funktionen.keybd_event(CByte(key), 0, KEYEVENTF_KEYUP, 0)
        Win32API.Funktionen.keybd_event(VK_CONTROL, 0, KEYEVENTF_KEYUP, 0)
        Wait()
    End Sub

    Private Sub Wait()
        For i As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(30)
        Next
    End Sub

End Class
