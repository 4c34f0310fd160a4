''' <summary>
''' Watches the application's messages for the requests of the host program, each a window message
''' registered under its name, raises the matching event and swallows the message.
''' </summary>
Public Class MessageQueue
    Implements IMessageFilter

    Public Event ChangeLanguageMsg()
    Public Event AlmebexUpdateMsg()
    Public Event AlmebexShowMenue()

    Private ReadOnly MsgChangeLanguage As Integer = Win32API.Funktionen.RegisterWindowMessage("ALMEBEX_CHANGE_LANGUAGE_MSG")
    Private ReadOnly MsgUpdate As Integer = Win32API.Funktionen.RegisterWindowMessage("ALMEBEX_UPDATE_MSG")
    Private ReadOnly MsgShowMenue As Integer = Win32API.Funktionen.RegisterWindowMessage("ALMEBEX_SHOW_MENUE_MSG")

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Select Case m.Msg
            Case MsgChangeLanguage
                RaiseEvent ChangeLanguageMsg()
            Case MsgUpdate
                RaiseEvent AlmebexUpdateMsg()
            Case MsgShowMenue
                RaiseEvent AlmebexShowMenue()
            Case Else
                Return False
        End Select
        Return True
    End Function

End Class
