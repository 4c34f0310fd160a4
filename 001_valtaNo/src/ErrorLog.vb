''' <summary>
''' Reports errors in two ways: the shared WriteDLLError setter raises DllError with the message for
''' any subscriber, and an instance writes timestamped lines to one log file through WriteLine.
''' </summary>
Public Class ErrorLog
#Region " Klasse ErrorLog "
    Public Shared Event DllError(ByVal strError As String)
    Private strLogFile As String

    Public Shared WriteOnly Property WriteDLLError() As String
        Set(ByVal value As String)
            RaiseEvent DllError(value)
        End Set
    End Property

    Public Sub New(ByVal LogFile As String)
        strLogFile = LogFile
        ' Opened without append, so each new instance empties the file and starts it with a start
        ' line.
        Dim sw As New System.IO.StreamWriter(strLogFile)
        sw.WriteLine(Date.Now + ": Anwendung gestartet" + sw.NewLine())
        sw.Flush()
        sw.Close()
        sw = Nothing
    End Sub

    Public Sub WriteLine(ByVal ErrorMsg As String)
        Dim sw As New System.IO.StreamWriter(strLogFile, True)
        sw.WriteLine(Date.Now + ": " + ErrorMsg + sw.NewLine())
        sw.Flush()
        sw.Close()
        sw = Nothing
    End Sub
#End Region
End Class
