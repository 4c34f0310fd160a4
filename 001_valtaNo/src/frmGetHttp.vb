' Downloads a file over HTTP to a location the user picks. The URL is either typed into the combo
' box or taken from a favourites list read from httpfav.cfg in the startup folder. Load applies
' localized texts and then binds the combo to the "fav" table. The Download button calls
' HttpDownload, which resolves the URL, asks for a save path and hands off to DownloadItem.
' DownloadItem streams the response to disk in 1024-byte chunks and updates the bar and label. On
' success the full path is exposed through DownloadedFile and the form closes with OK.
Imports System
Imports System.IO
Imports System.Data
Imports System.Net

Public Class frmgethttp

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie alle Initialisierungen nach dem Aufruf von InitializeComponent() hinzu
    End Sub

#Region "Variablen"
    ''' <summary>
    ''' Filled by LoadFav; HttpDownload reads the row at the combo's SelectedIndex from table "fav",
    ''' which relies on the combo being bound to that table in row order.
    ''' </summary>
    Private dsHttpFav As New DataSet("HttpFav")
    ''' <summary>
    ''' Set by the Cancel button and checked between chunks in DownloadItem, which runs on the UI
    ''' thread but calls DoEvents so the click can be processed.
    ''' </summary>
    Private bCancel As Boolean
    Private strFavPath As Object = Application.StartupPath & "\httpfav.cfg"
    Private strDownloadedFile As String

    Private resources As System.Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager(ChangeLanguage.BaseName, Application.StartupPath, Nothing)
#End Region


#Region "Func"

    ''' <summary>
    ''' Set only after a successful download; otherwise stays Nothing.
    ''' </summary>
    ReadOnly Property DownloadedFile() As String
        Get
            Return strDownloadedFile
        End Get
    End Property

    Public Sub HttpDownload()
        Dim sSaveFileName As String
        Dim sDlg As New SaveFileDialog
        Dim FirstName As String
        Dim Folder As String
        Dim Url As String
        Dim bReturn As Boolean

        Try
            ' Typed text is used as the URL only if it is longer than four characters and begins
            ' with "http" in any case, so http and https addresses pass. Anything else falls back
            ' to the selected favourite's URL column.
            If CBoxUrl.Text.Length > 4 Then
                If CBoxUrl.Text.ToLower.Substring(0, 4) = "http" Then
                    Url = CBoxUrl.Text
                Else
                    Url = ""
                End If
            Else
                Url = ""
            End If

            ' When a favourite is picked, Text holds its Beschreibung display value, which
            ' normally fails the prefix test, so the URL comes from the bound row.
            If Url = "" And CBoxUrl.SelectedIndex >= 0 Then
                Url = dsHttpFav.Tables("fav").Rows(CBoxUrl.SelectedIndex).Item("URL")
            End If

        Catch
            ' Any failure while resolving, such as a missing table, leaves Url empty, and the
            ' method then returns without a message.
            Url = ""
        End Try


        If Url = "" Then Exit Sub
        With sDlg
            .Filter = "*.xml" & "|*.xml"
        End With
        Select Case sDlg.ShowDialog
            Case DialogResult.OK
                sSaveFileName = sDlg.FileName
                FirstName = Path.GetFileName(sSaveFileName)
                Folder = Path.GetDirectoryName(sSaveFileName)
                System.Windows.Forms.Application.DoEvents()
                ' Disabled so the DoEvents calls during the download cannot start a second
                ' download.
                Me.cmdDownload.Enabled = False
                bCancel = False
                bReturn = DownloadItem(Url, FirstName, Folder)
                If bReturn = True Then
                    strDownloadedFile = Folder & "\" & FirstName
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                Else
                    Me.DialogResult = DialogResult.Cancel
                    Me.ProgressBar1.Visible = False
                End If
                Me.cmdDownload.Enabled = True
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns an Object. It is True only when the stream is
    ''' read to its end without cancel, and False after a cancel or a caught exception.
    ''' </summary>
    Private Function DownloadItem(ByVal sURL As String, ByVal strFile As String, ByVal strFolder As String)
        Dim webreq As HttpWebRequest
        Dim webrsp As HttpWebResponse
        Dim sData(1024) As Byte
        Dim LTotread As Long
        Dim Fs As FileStream
        Dim binReader As BinaryReader
        Dim binWriter As BinaryWriter
        Dim intBytesCount As Integer

        Me.ProgressBar1.Value = 0

        Try
            Me.ProgressBar1.Visible = True

            webreq = HttpWebRequest.Create(sURL)
            webrsp = webreq.GetResponse

            ' ContentLength is -1 when the server gives no length; the bar is then hidden, and the
            ' progress text and the cancel check inside the loop are skipped.
            If webrsp.ContentLength > 0 Then
                Me.ProgressBar1.Maximum = webrsp.ContentLength
            Else
                Me.ProgressBar1.Visible = False
            End If

            ' FileMode.Create overwrites an existing file of the same name.
            Fs = New FileStream(strFolder & "\" & strFile, FileMode.Create)

            binReader = New BinaryReader(webrsp.GetResponseStream)
            binWriter = New BinaryWriter(Fs)

            ' Ends when Read returns 0 at end of stream. For a 2500-byte body read in full chunks,
            ' the total goes 1024, 2048, 2500 and the label shows 41%, 82%, 100%.
            Do
                intBytesCount = binReader.Read(sData, 0, 1024)
                binWriter.Write(sData, 0, intBytesCount)
                If Me.ProgressBar1.Visible = True Then
                    LTotread = LTotread + intBytesCount
                    System.Windows.Forms.Application.DoEvents()
                    Me.LbHttpInfo.Text = strFile & " (" & Math.Round(webrsp.ContentLength / 1024) & "kb)" + vbCr + vbLf + "(" & Math.Round(LTotread / 1024) & "kb) .. " & Math.Round(LTotread / webrsp.ContentLength * 100) & "%"
                    ProgressBar1.Value += intBytesCount
                    System.Windows.Forms.Application.DoEvents()
                    If bCancel Then Exit Do
                End If
            Loop While Not intBytesCount = 0

            binWriter.Close()
            binReader.Close()
            Fs.Close()

            ' After a cancel the partly written file stays on disk; only the return value differs.
            If Not bCancel Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            If Not Fs Is Nothing Then Fs.Close()
            If Not webrsp Is Nothing Then webrsp.Close()

            ' The full exception text goes to ErrorLog.WriteDLLError after the user sees the short
            ' message.
            MessageBox.Show(DivFunctions.SearchResString("msgError", "Fehler:") & " " + Chr(10) + Chr(13) + ex.Message, DivFunctions.SearchResString("msgError", "Fehler:"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            ErrorLog.WriteDLLError = (ex.ToString)
            Return False

        End Try
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.bCancel = True
        Me.Close()
    End Sub

    Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
        HttpDownload()
    End Sub

    ''' <summary>
    ''' Any error while reading or binding the favourites jumps to err, which shows its number and
    ''' description and leaves the combo as it was.
    ''' </summary>
    Private Function LoadFav()
        On Error GoTo err
        If File.Exists(strFavPath) Then
            dsHttpFav.Clear()
            dsHttpFav.ReadXml(strFavPath)
            dsHttpFav.AcceptChanges()

            If dsHttpFav.Tables.Count > 0 Then
                CBoxUrl.DataSource = dsHttpFav.Tables("fav")
                CBoxUrl.DisplayMember = "Beschreibung"
            End If
        End If
        ' With no favourites the button starts disabled; typing more than four characters enables
        ' it through CBoxUrl_TextChanged.
        If CBoxUrl.Items.Count < 1 Then Me.cmdDownload.Enabled = False
        Exit Function
err:
        MsgBox(DivFunctions.SearchResString("msgError", "Fehler:") & " " & Err.Number & Chr(10) & Chr(13) & Err.Description)
        Exit Function
    End Function

    Private Sub CBoxUrl_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBoxUrl.TextChanged
        ' Uses the same length threshold as HttpDownload, but does not check the http prefix; that
        ' check happens when Download is clicked.
        If CBoxUrl.Text.Length > 4 Then
            Me.cmdDownload.Enabled = True
        Else
            Me.cmdDownload.Enabled = False
        End If
    End Sub

    Private Sub CBoxUrl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBoxUrl.SelectedIndexChanged
        Me.cmdDownload.Enabled = True
    End Sub

    Private Sub frmgethttp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ChangeUISettings()
        LoadFav()
    End Sub

    Private Sub frmgethttp_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        dsHttpFav = Nothing
    End Sub

    Private Sub ChangeUISettings()
        Dim clc As New ChangeLanguage(resources, Me)
        clc.NewLanguage()
    End Sub

#End Region

End Class
