Imports System.IO
Imports System.Net

''' <summary>
''' FTP connection of the FTP dialogs: logs in, lists one folder and moves files between it and the
''' local disk, reporting progress as bytes move. Every failure raises OnErrorMsg.
''' </summary>
Public Class classFTP

    Public Event DownloadProgress(ByVal Filename As String, ByVal BytesReceived As Integer, ByVal Filesize As Integer)
    Public Event UploadProgress(ByVal Filename As String, ByVal BytesUploaded As Integer, ByVal Filesize As Integer)
    Public Event OnErrorMsg(ByVal ErrorMsg As String)

    Public Class classFileAttb
        Public Filename As String
        Public Size As Long
    End Class

    ''' <summary>
    ''' Folder URI ending in "/", set by Connect; every request appends a file name to it.
    ''' </summary>
    Private strBaseUri As String = ""
    Private myCredentials As NetworkCredential
    Private bConnected As Boolean = False
    ''' <summary>
    ''' Listing of the folder as classFileAttb items, filled by Connect and emptied by Disconnect;
    ''' DownloadFile takes file sizes from it.
    ''' </summary>
    Private colFiles As New Collection

    ''' <summary>
    ''' Read by Copy between blocks; it is not cleared there, so once set it also stops later
    ''' transfers until the caller resets it.
    ''' </summary>
    Public Property Cancel() As Boolean

    Public ReadOnly Property Connected() As Boolean
        Get
            Return bConnected
        End Get
    End Property

    Public ReadOnly Property Files() As Collection
        Get
            Return colFiles
        End Get
    End Property

    Public Function Connect(ByVal strHost As String, ByVal strUser As String, ByVal strPassword As String, _
                            ByVal strPath As String, ByVal intPort As Integer) As Boolean
        Try
            strBaseUri = "ftp://" & strHost & ":" & intPort & "/" & strPath.Trim("/"c, "\"c).Replace("\", "/")
            If Not strBaseUri.EndsWith("/") Then strBaseUri &= "/"
            myCredentials = New NetworkCredential(strUser, strPassword)
            ' Listing the folder serves as the login check: any failure, including a size that
            ' CLng cannot read, lands in the Catch, and Connect returns False.
            colFiles = New Collection
            Dim strLines As String()
            Using response As FtpWebResponse = CType(CreateRequest("", WebRequestMethods.Ftp.ListDirectoryDetails).GetResponse(), FtpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream())
                    strLines = reader.ReadToEnd().Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                End Using
            End Using
            For Each strLine As String In strLines
                ' Unix listing: "-rw-r--r-- 1 user group 6 Dec 15 07:10 a.txt", DOS listing:
                ' "12-15-26 07:10AM 6 a.txt"; folders ("d...", "<DIR>") are left out.
                Dim strFields As String() = strLine.Split(New Char() {" "c}, If(Char.IsDigit(strLine(0)), 4, 9), StringSplitOptions.RemoveEmptyEntries)
                ' The split caps the fields at 9 for Unix and 4 for DOS lines, so a file name with
                ' spaces stays whole in the last field; short lines such as "total 8" match
                ' neither case and are skipped.
                If strFields.Length = 9 AndAlso strLine.StartsWith("-") Then
                    colFiles.Add(New classFileAttb With {.Filename = strFields(8), .Size = CLng(strFields(4))})
                ElseIf strFields.Length = 4 AndAlso IsNumeric(strFields(2)) Then
                    colFiles.Add(New classFileAttb With {.Filename = strFields(3), .Size = CLng(strFields(2))})
                End If
            Next
            bConnected = True
        Catch ex As Exception
            bConnected = False
            RaiseEvent OnErrorMsg(ex.Message)
        End Try
        Return bConnected
    End Function

    Public Sub Disconnect()
        ' Only local state is reset: with KeepAlive off, no connection stays open between
        ' requests.
        bConnected = False
        colFiles = New Collection
    End Sub

    Public Sub DownloadFile(ByVal strRemoteFile As String, ByVal strLocalFile As String, ByVal intTimeout As Integer)
        Try
            Dim intSize As Integer = -1
            For Each f As classFileAttb In colFiles
                ' Takes the size of the last listed entry with exactly that name; a file not
                ' listed keeps -1, and a size beyond Integer range makes CInt throw, which ends in
                ' OnErrorMsg.
                If f.Filename = strRemoteFile Then intSize = CInt(f.Size)
            Next
            Dim request As FtpWebRequest = CreateRequest(strRemoteFile, WebRequestMethods.Ftp.DownloadFile)
            ' FtpWebRequest.Timeout is in milliseconds.
            request.Timeout = intTimeout
            ' FileMode.Create overwrites an existing local file.
            Using response As WebResponse = request.GetResponse(), source As Stream = response.GetResponseStream(), target As New FileStream(strLocalFile, FileMode.Create)
                Copy(source, target, strRemoteFile, intSize, True)
            End Using
        Catch ex As Exception
            RaiseEvent OnErrorMsg(ex.Message)
        End Try
    End Sub

    Public Sub UploadFile(ByVal strLocalFile As String)
        Try
            Dim strName As String = Path.GetFileName(strLocalFile)
            Using source As New FileStream(strLocalFile, FileMode.Open, FileAccess.Read)
                ' The file goes into the connected folder under its local name.
                Using target As Stream = CreateRequest(strName, WebRequestMethods.Ftp.UploadFile).GetRequestStream()
                    Copy(source, target, strName, CInt(source.Length), False)
                End Using
            End Using
        Catch ex As Exception
            RaiseEvent OnErrorMsg(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the bytes in blocks and reports each; the last report holds the whole size. A size
    ''' that is not known (-1) is reported at the end only. A set Cancel stops before the next block.
    ''' </summary>
    Private Sub Copy(ByVal source As Stream, ByVal target As Stream, ByVal strName As String, ByVal intSize As Integer, ByVal bDownload As Boolean)
        Dim buffer(8191) As Byte
        Dim intDone As Integer = 0
        Dim intRead As Integer = source.Read(buffer, 0, buffer.Length)
        While intRead > 0 AndAlso Not Cancel
            target.Write(buffer, 0, intRead)
            intDone += intRead
            ' Reports during the loop stop one byte short of the size, so only the final report
            ' shows completion. Example: 20000 bytes in 8192-byte blocks reports 8192, 16384,
            ' 19999, then 20000 of 20000.
            If intSize > 0 Then Report(strName, Math.Min(intDone, intSize - 1), intSize, bDownload)
            intRead = source.Read(buffer, 0, buffer.Length)
        End While
        ' On cancel the method leaves without closing the target or making a final report; the
        ' callers' Using blocks still dispose the streams.
        If Not Cancel Then
            target.Close()
            ' The final report uses the bytes actually moved for both counts, and comes only after
            ' the file or request stream is closed.
            Report(strName, intDone, intDone, bDownload)
        End If
    End Sub

    Private Sub Report(ByVal strName As String, ByVal intDone As Integer, ByVal intSize As Integer, ByVal bDownload As Boolean)
        If bDownload Then
            RaiseEvent DownloadProgress(strName, intDone, intSize)
        Else
            RaiseEvent UploadProgress(strName, intDone, intSize)
        End If
    End Sub

    Private Function CreateRequest(ByVal strName As String, ByVal strMethod As String) As FtpWebRequest
        Dim request As FtpWebRequest = CType(WebRequest.Create(strBaseUri & strName), FtpWebRequest)
        request.Method = strMethod
        request.Credentials = myCredentials
        request.UseBinary = True
        request.UsePassive = True
        ' KeepAlive off closes the control connection after each request; UseBinary moves bytes
        ' without line-end conversion.
        request.KeepAlive = False
        Return request
    End Function

End Class
