Namespace HotKey
    ''' <summary>
    ''' A form that owns global hotkeys: each one added to HotKeys is registered for the form's
    ''' window, and a press raises HotKeyPressed.
    ''' </summary>
    Public Class HotKeys
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Both return zero on failure; Add checks this, Clear ignores it.
        ''' </summary>
        Private Declare Function RegisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
        Private Declare Function UnregisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer) As Integer

        Private Const WM_HOTKEY As Integer = &H312

        Public Event HotKeyPressed(ByVal sender As Object, ByVal e As HotKeyPressedEventArgs)

        ''' <summary>
        ''' Created with the form itself as owner, whose window handle every registration uses.
        ''' </summary>
        Private m_hotKeys As New HotKeyCollection(Me)

        Public ReadOnly Property HotKeys() As HotKeyCollection
            Get
                Return m_hotKeys
            End Get
        End Property

        ''' <summary>
        ''' WM_HOTKEY carries in WParam the id given to RegisterHotKey, which the collection uses as
        ''' list index; the message is consumed and never reaches the base WndProc.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_HOTKEY Then
                Dim hk As HotKey = m_hotKeys.Item(m.WParam.ToInt32())
                ' An id outside the list gives Nothing and raises no event.
                If Not hk Is Nothing Then RaiseEvent HotKeyPressed(Me, New HotKeyPressedEventArgs(hk))
                Exit Sub
            End If
            MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' The hotkeys of one form; the id of each is its place in the list.
        ''' </summary>
        Public Class HotKeyCollection
            Private m_owner As HotKeys
            Private m_list As New List(Of HotKey)
            ''' <summary>
            ''' The handle used at the last successful registration, kept so Clear unregisters
            ''' against that same window.
            ''' </summary>
            Private m_handle As IntPtr

            Friend Sub New(ByVal owner As HotKeys)
                m_owner = owner
            End Sub

            Public ReadOnly Property Count() As Integer
                Get
                    Return m_list.Count
                End Get
            End Property

            ''' <summary>
            ''' Out-of-range ids return Nothing rather than throwing, since WndProc passes in
            ''' whatever id the message carries.
            ''' </summary>
            Friend ReadOnly Property Item(ByVal id As Integer) As HotKey
                Get
                    If id < 0 OrElse id >= m_list.Count Then Return Nothing
                    Return m_list(id)
                End Get
            End Property

            Public Sub Add(ByVal hk As HotKey)
                ' The id is the current count, so it equals the index the hotkey gets below; on
                ' failure the list stays unchanged and the ids stay contiguous from 0. Reading
                ' Handle creates the window if it does not exist yet.
                If RegisterHotKey(m_owner.Handle, m_list.Count, hk.Modifiers, hk.KeyCode) = 0 Then
                    Throw New HotKeyAddException("The hotkey " & hk.Name & " could not be registered.")
                End If
                m_handle = m_owner.Handle
                m_list.Add(hk)
            End Sub

            Public Sub Clear()
                ' Ids run from 0 to Count-1 because Add assigns them that way, and once the list
                ' is cleared new registrations start again at 0.
                For id As Integer = 0 To m_list.Count - 1
                    UnregisterHotKey(m_handle, id)
                Next
                m_list.Clear()
            End Sub
        End Class

    End Class
End Namespace
