''' <summary>
''' Captures a keyboard shortcut typed into a text box. OnKeyDown stores the modifiers and key code
''' and shows the combination as KeysConverter text. OnKeyPress blocks typed characters from being
''' inserted, and OnKeyUp clears anything that is not a full modifier-plus-key combination.
''' </summary>
Public Class ShortCutTextBox
    Inherits TextBox
    Private kModifiers As Keys
    Private kKeyCode As Keys

    Public Property Modifiers() As System.Windows.Forms.Keys
        Get
            Return kModifiers
        End Get


        Set(ByVal Value As System.Windows.Forms.Keys)
            kModifiers = Value
        End Set
    End Property
    Public Property KeyCode() As System.Windows.Forms.Keys
        Get
            Return kKeyCode
        End Get
        Set(ByVal Value As System.Windows.Forms.Keys)
            kKeyCode = Value
        End Set
    End Property

    Sub ShowShortcut()
        Dim keycon As KeysConverter = New KeysConverter
        Text = keycon.ConvertToString(kModifiers)
        Text += keycon.ConvertToString(kKeyCode)
        ' Removes "None", so an unset part shows as nothing.
        Text = Text.Replace("None", "")
        keycon = Nothing

    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim keynum As Keys
        Dim keycon As KeysConverter = New KeysConverter
        ' While only Shift, Ctrl or Alt is held, just the modifiers are shown. KeyCode, since Mono's
        ' KeyValue also holds the modifiers.
        If e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.Menu Then
            keynum = e.Modifiers
        Else
            ' Modifier flags sit above the key-code bits, so adding them combines them. Control
            ' plus S converts to "Ctrl+S".
            keynum = CType(e.Modifiers + e.KeyCode, Keys)
        End If

        kKeyCode = e.KeyCode
        Modifiers = e.Modifiers
        Text = keycon.ConvertToString(keynum).Replace("None", "")
        keycon = Nothing

    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = True
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal kevent As System.Windows.Forms.KeyEventArgs)
        ' Text such as "Ctrl+" (modifier only) or "S" (no modifier) is reset. "Ctrl+S" is kept.
        If Text.EndsWith("+") Or Text.IndexOf("+") < 0 Then
            Text = ""
            kKeyCode = 0
            kModifiers = 0

        End If
    End Sub


End Class
