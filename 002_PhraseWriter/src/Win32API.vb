Imports System.Runtime.InteropServices

Namespace Win32API
    ''' <summary>
    ''' Funktionen gathers the user32 imports as shared members; the A aliases pick the ANSI entry
    ''' points, so strings cross as single-byte text.
    ''' </summary>
    Public Class Funktionen
        Public Declare Function RegisterWindowMessage Lib "user32.dll" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer

        Public Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr

        ''' <summary>
        ''' wParam and lParam are declared as 32-bit Integer, so only values that fit in an Integer
        ''' can be sent.
        ''' </summary>
        Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

        ''' <summary>
        ''' The handle is taken as Integer, so an IntPtr such as FindWindow returns has to be
        ''' converted before it is passed.
        ''' </summary>
        Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As Integer) As Integer

        Public Declare Function GetAsyncKeyState Lib "user32.dll" (ByVal vKey As Integer) As Short

        Public Declare Sub keybd_event Lib "user32.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    End Class
End Namespace
