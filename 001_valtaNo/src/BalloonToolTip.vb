Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class BalloonToolTip

#Region "Declarations"
    ''' <summary>
    ''' Flag, message and version values for the Shell_NotifyIconA call and its NOTIFYICONDATA
    ''' structure declared below.
    ''' </summary>
    Public Const NIF_MESSAGE As Integer = &H1                  'lngflags values
    Public Const NIF_ICON As Integer = &H2
    Public Const NIF_STATE As Integer = &H8
    Public Const NIF_INFO As Integer = &H10
    Public Const NIF_TIP As Integer = &H4

    Public Const NIM_ADD As Integer = &H0                      'lngMessage values
    Public Const NIM_MODIFY As Integer = &H1
    Public Const NIM_DELETE As Integer = &H2
    Public Const NIM_SETVERSION As Integer = 4

    Public Const NOTIFYICON_VERSION As Integer = 5

    ''' <summary>
    ''' The numbers match ToolTipIcon's None, Info and Error (0, 1, 3), which lets NotifyBalloon
    ''' cast straight across; the NIIF_ constants carry the same numbers.
    ''' </summary>
    Public Enum BalloonMessageType
        None = &H0                                             'dwInfoFlags values
        Info = &H1
        [Error] = &H3
    End Enum

    Public Const NIIF_ERROR As Integer = 3
    Public Const NIIF_INFO As Integer = &H1
    Public Const NIIF_NONE As Integer = 0

    Public Const NIM_SETFOCUS As Integer = 3

    Private Declare Function Shell_NotifyIconA Lib "shell32" _
           (ByVal dwMessage As Integer, _
           ByRef pnid As NOTIFYICONDATA) As Integer

    ''' <summary>
    ''' Sequential layout keeps the fields in declared order for the API. The three text fields are
    ''' marshaled as fixed inline buffers of 128, 256 and 64 characters. cbSize must hold the
    ''' structure's marshaled size before a call.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure NOTIFYICONDATA
        Public cbSize As Integer
        Public hwnd As IntPtr
        Public uID As Integer
        Public uFlags As Integer
        Public uCallbackMessage As IntPtr
        Public hIcon As IntPtr
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> _
            Public szTip As String
        Public dwState As Integer
        Public dwStateMask As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)> _
            Public szInfo As String
        Public uTimeout As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> _
            Public szInfoTitle As String
        Public dwInfoFlags As Integer
    End Structure

#End Region

    ''' <summary>
    ''' Timeout is in seconds and is raised to at least 5 before it is turned into milliseconds: 2
    ''' gives 5000 and 10 gives 10000. The hide-and-reshow only happens while the icon is visible,
    ''' so a hidden icon stays hidden.
    ''' </summary>
    Public Shared Sub NotifyBalloon(ByRef ntfyIcon As NotifyIcon, ByVal Title As String, ByVal Info As String, ByVal Type As BalloonToolTip.BalloonMessageType, ByVal Timeout As Integer)
        ' NotifyIcon shows the balloon itself (BalloonMessageType's values are ToolTipIcon's); empty
        ' texts take it away by showing the icon anew.
        If Title = "" AndAlso Info = "" Then
            If ntfyIcon.Visible Then ntfyIcon.Visible = False : ntfyIcon.Visible = True
        Else
            ntfyIcon.ShowBalloonTip(Math.Max(Timeout, 5) * 1000, Title, Info, CType(Type, ToolTipIcon))
        End If
    End Sub

End Class
