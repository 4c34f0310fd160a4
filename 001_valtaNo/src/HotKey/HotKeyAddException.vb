' Defines an exception type in the HotKey namespace with the three usual constructors, each
' passing its message and inner exception unchanged to Exception.
Imports System.Security.Permissions

Namespace HotKey
    Public Class HotKeyAddException
        Inherits Exception
#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

#End Region

    End Class
End Namespace
