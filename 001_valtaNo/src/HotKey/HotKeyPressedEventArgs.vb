' Event data that carries a HotKey instance. Only code in the same assembly can create it, and the
' property returns the stored instance typed as Object, so callers must cast it.
Imports System.Security.Permissions

Namespace HotKey
    Public Class HotKeyPressedEventArgs
        Inherits EventArgs

#Region "Private Data"
        Private m_hotKey As HotKey
#End Region

#Region "Public Properties"
        Public ReadOnly Property HotKey() As Object
            Get
                Return m_hotKey
            End Get
        End Property
#End Region

#Region "Internal Stuff"
        Friend Sub New(ByVal hotKey As HotKey)
            m_hotKey = hotKey
        End Sub
#End Region

    End Class
End Namespace
