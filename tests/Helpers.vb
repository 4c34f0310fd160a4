Imports System.Net
Imports System.Net.Sockets

Module Helpers
    ''' <summary>The control of that name on the form, at any depth.</summary>
    Function Ctl(Of T As Control)(ByVal frm As Control, ByVal name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Runs the call while another thread runs xdotool with the arguments every 400 ms, as a user
    ''' answers the dialog or menu that the call opens, until the call returns.
    ''' </summary>
    Function WithUser(Of T)(ByVal xdotool As String, ByVal action As Func(Of T)) As T
        Dim done As Boolean = False
        Dim user As New Threading.Thread(Sub()
                                             For i As Integer = 1 To 30
                                                 Threading.Thread.Sleep(400)
                                                 If done Then Exit For
                                                 Process.Start("xdotool", xdotool).WaitForExit()
                                             Next
                                         End Sub)
        user.Start()
        Try
            Return action()
        Finally
            done = True
            user.Join()
        End Try
    End Function

    ''' <summary>Runs the call and closes each message box it shows, as a user pressing OK.</summary>
    Function ClosingMessageBoxes(Of T)(ByVal action As Func(Of T)) As T
        Return ClosingMessageBoxes(action, Nothing)
    End Function

    ''' <summary>As above, and counts the message boxes in shown.</summary>
    Function ClosingMessageBoxes(Of T)(ByVal action As Func(Of T), ByVal shown As List(Of String)) As T
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           If shown IsNot Nothing Then shown.Add(f.Text)
                                           f.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Return action()
        Finally
            timer.Dispose()
        End Try
    End Function

    ''' <summary>Starts xmessage, a window of another program (class Xmessage), and waits until it is listed.</summary>
    Function StartXmessage(ByVal args As String) As Process
        Dim other As Process = Process.Start("xmessage", args)
        Dim windows As New EnumWindows
        For i As Integer = 1 To 100
            If windows.GetWindowList().Any(Function(w) windows.ClassName(w) = "Xmessage") Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return other
    End Function

    ''' <summary>Starts a server process and waits until it takes connections on the port.</summary>
    Function StartServer(ByVal file As String, ByVal args As String, ByVal port As Integer) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        p.BeginErrorReadLine() : p.BeginOutputReadLine()
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return p
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException(file & " " & args)
    End Function
End Module

''' <summary>A local FTP server (pyftpdlib) on 127.0.0.1 with user "tester", password "secret".</summary>
Public Class FtpServer
    Implements IDisposable
    Public ReadOnly Root As String = NewFolder()
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly server As Process

    Public Sub New()
        server = StartServer("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -d " & Root & " -u tester -P secret -w", Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
    End Sub
End Class

Module Reflect
    ''' <summary>Calls a private method of the program's own class, as its event handlers do.</summary>
    Function Invoke(ByVal target As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>A private field, or a WithEvents field (a property in VB).</summary>
    Function Field(ByVal target As Object, ByVal name As String) As Object
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
        Dim f = target.GetType().GetField(name, flags)
        If f IsNot Nothing Then Return f.GetValue(target)
        Return target.GetType().GetProperty(name, flags).GetValue(target, Nothing)
    End Function
End Module
