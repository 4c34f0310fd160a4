Namespace HotKey
    ''' <summary>
    ''' One global hotkey: a key with its modifiers, under a name.
    ''' </summary>
    Public Class HotKey

        ''' <summary>
        ''' The values are the MOD_ALT, MOD_CONTROL and MOD_SHIFT bits that RegisterHotKey takes as
        ''' fsModifiers, so flags combine with Or, e.g. Control Or Shift gives 6.
        ''' </summary>
        <Flags()> Public Enum HotKeyModifiers
            Alt = 1
            Control = 2
            Shift = 4
        End Enum

#Region "Private Data"
        Private m_name As String
        Private m_keyCode As Keys
        Private m_modifiers As HotKeyModifiers
#End Region

        ''' <summary>
        ''' keyCode goes to RegisterHotKey as the virtual-key code with the modifiers passed
        ''' separately; name only appears in the exception message when registration fails.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal keyCode As Keys, ByVal modifiers As HotKeyModifiers)
            m_name = name
            m_keyCode = keyCode
            m_modifiers = modifiers
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property KeyCode() As Keys
            Get
                Return m_keyCode
            End Get
        End Property

        Public ReadOnly Property Modifiers() As HotKeyModifiers
            Get
                Return m_modifiers
            End Get
        End Property

    End Class
End Namespace
