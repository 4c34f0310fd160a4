Imports System.Text

Public Class EnumWindows

    Private Declare Function GetWindow Lib "user32" (ByVal hWnd As Integer, ByVal wCmd As Integer) As Integer

    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Integer, ByVal wIndx As Integer) As Integer

    Private Declare Function GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As StringBuilder, ByVal cch As Integer) As Integer

    Public Declare Function GetForegroundWindow Lib "user32.dll" () As Integer

    Private Declare Function IsWindow Lib "user32" (ByVal hWnd As Integer) As Integer

    Private Declare Function GetClassName Lib "user32.dll" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer

    ''' <summary>
    ''' The GW_ and GWL_ values select the Z-order step and the style index for the user32 calls. A
    ''' window counts only when both WS_VISIBLE and WS_BORDER are set.
    ''' </summary>
    Const GW_HWNDFIRST = 0
    Const GWL_STYLE = (-16)
    Const WS_VISIBLE = &H10000000
    Const WS_BORDER = &H800000

    Const GW_HWNDNEXT = 2
    ''' <summary>
    ''' One 256-character buffer is shared by GetCurrentWindowText and ClassName. Each call clears
    ''' it first, so concurrent calls on one instance overwrite each other.
    ''' </summary>
    Dim buff As New StringBuilder(chars)
    Const chars As Integer = 256

    ''' <summary>
    ''' Walks the Z-order from the first sibling of the foreground window to the end and returns the
    ''' handles of titled windows with both style bits. Style &amp;H10C00000 masks to &amp;H10800000
    ''' and is kept; &amp;H10000000 alone is skipped. The array grows by one per hit.
    ''' </summary>
    Public Function GetWindowList() As Integer()
        Dim hwnd As Integer
        Dim hwnd2 As Integer
        Dim Style As Integer
5:
        ' If a window vanishes mid-walk, GoTo 5 comes back here and the walk restarts from the
        ' first window with COLL declared empty again.
        Dim Visible As Boolean = True

        Dim COLL(-1) As Integer

10:     hwnd = GetWindow(GetForegroundWindow, GW_HWNDFIRST)

20:     Do
30:
            Style = GetWindowLong(hwnd, GWL_STYLE) ' TEST IF VISIBLE OR BORDER

40:         Style = Style And (WS_VISIBLE Or WS_BORDER)

50:         If ((Style = (WS_VISIBLE Or WS_BORDER)) = Visible) AndAlso GetCurrentWindowText(hwnd) <> "" Then
60:                 ReDim Preserve COLL(0 To COLL.Length)
61:                 COLL.SetValue(hwnd, COLL.Length - 1)
            End If

70:         hwnd2 = hwnd
80:         hwnd = GetWindow(hwnd, GW_HWNDNEXT)
90:         If hwnd2 <> 0 And IsWindow(hwnd2) = 0 Then GoTo 5
100:    Loop Until hwnd = 0
110:    Return COLL
    End Function

    ''' <summary>
    ''' Titles are capped at 255 characters. An untitled window gives "", which keeps it out of
    ''' GetWindowList.
    ''' </summary>
    Public Function GetCurrentWindowText(ByVal hwnd As Integer) As String
        buff.Remove(0, buff.Length)
        GetWindowText(hwnd, buff, chars)
        Return buff.ToString
    End Function

    Public Function ClassName(ByVal hwnd As Integer) As String
        buff.Remove(0, buff.Length)

        GetClassName(hwnd, buff, chars)
        Return buff.ToString
    End Function

End Class
