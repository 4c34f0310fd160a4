' Shows a progress dialog for a single FTP transfer run through a classFTP object that the caller
' supplies, and closes itself when the transfer finishes, reports an error or is cancelled. The
' caller sets FtpConnection, ConnectionType, FTPFile and LocalFile before showing the form. Load
' clears the cancel flag, sets the caption, applies localized texts and starts Timer1. The timer's
' first tick starts the transfer after the form's message loop is running. Progress events from
' the connection update the label and bar, and a complete transfer closes the form with
' DialogResult OK.
#Region "Imports"
#End Region

Public Class frmFTPStatus

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie alle Initialisierungen nach dem Aufruf von InitializeComponent() hinzu
    End Sub

#Region "Form-Variablen"
    ''' <summary>
    ''' Declared WithEvents so the progress and error handlers below are bound to whatever object is
    ''' assigned through FtpConnection. It must be set before Load, because Load and Timer1_Tick use
    ''' it directly.
    ''' </summary>
    Private WithEvents MyFTP As valtaNo.classFTP
    ''' <summary>
    ''' Compared case-insensitively; any value other than "download" is treated as an upload.
    ''' </summary>
    Private strConnectionType As String = "download"
    Private strFTPFile As String
    Private strlocalfile As String
    Private resources As System.Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager(ChangeLanguage.BaseName, Application.StartupPath, Nothing)
#End Region

#Region "Properties"
    Property FtpConnection() As classFTP
        Get
            FtpConnection = MyFTP
        End Get
        Set(ByVal Value As classFTP)
            MyFTP = Value
        End Set
    End Property

    Property ConnectionType() As String
        Get
            ConnectionType = strConnectionType
        End Get
        Set(ByVal Value As String)
            strConnectionType = Value
        End Set
    End Property

    Property FTPFile() As String
        Get
            FTPFile = strFTPFile
        End Get
        Set(ByVal Value As String)
            strFTPFile = Value
        End Set
    End Property

    Property LocalFile() As String
        Get
            LocalFile = strlocalfile
        End Get
        Set(ByVal Value As String)
            strlocalfile = Value
        End Set
    End Property
#End Region

#Region "Form/Eventhandling"
    ''' <summary>
    ''' Example: Filesize 2048000 and BytesReceived 1024000 give "(2000kb)" and "(1000kb) .. 50%".
    ''' DoEvents lets the form repaint and process a Cancel click while the transfer call is still
    ''' running.
    ''' </summary>
    Private Sub MyFTP_DownloadProgress(ByVal Filename As String, ByVal BytesReceived As Integer, ByVal Filesize As Integer) Handles MyFTP.DownloadProgress
        If BytesReceived >= Filesize Then
            ProgressBar1.Value = 0
            lbInfo.Text = ""
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            lbInfo.Text = Filename & " (" & Math.Round(Filesize / 1024) & "kb)" + vbCr + vbLf + "(" & Math.Round(BytesReceived / 1024) & "kb) .. " & Math.Round(BytesReceived / Filesize * 100) & "%"
            ProgressBar1.Maximum = Filesize
            ProgressBar1.Value = BytesReceived
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' The upload path only counts as complete when BytesUploaded equals Filesize exactly;
    ''' otherwise it shows the same progress text as downloads.
    ''' </summary>
    Private Sub MyFTP_UploadProgress(ByVal Filename As String, ByVal BytesUploaded As Integer, ByVal Filesize As Integer) Handles MyFTP.UploadProgress
        If BytesUploaded = Filesize Then
            ProgressBar1.Value = 0
            lbInfo.Text = ""
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            lbInfo.Text = Filename & " (" & Math.Round(Filesize / 1024) & "kb)" + vbCr + vbLf + "(" & Math.Round(BytesUploaded / 1024) & "kb) .. " & Math.Round(BytesUploaded / Filesize * 100) & "%"
            ProgressBar1.Maximum = Filesize
            ProgressBar1.Value = BytesUploaded
            Application.DoEvents()
        End If
    End Sub

    Private Sub FTPStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clears any Cancel left set on the same connection object by an earlier cancelled dialog.
        MyFTP.Cancel = False
        If strConnectionType.ToLower = "download" Then
            Me.Text = "FTP Download"
        Else
            Me.Text = "FTP Upload"
        End If
        ChangeUISettings()
        Timer1.Enabled = True
    End Sub

    Private Sub cmdcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdcancel.Click
        ' DialogResult is not set to OK here, so a modal caller sees Cancel once the form closes.
        MyFTP.Cancel = True
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled before the transfer starts so the tick fires only once, even though the
        ' progress handlers pump messages during the call.
        Timer1.Enabled = False
        If strConnectionType.ToLower = "download" Then
            MyFTP.DownloadFile(strFTPFile, strlocalfile, 10000)
        Else
            MyFTP.UploadFile(strlocalfile)
        End If
    End Sub

    ''' <summary>
    ''' Any error message from the connection closes the dialog without OK; the text itself is not
    ''' shown here.
    ''' </summary>
    Private Sub ConnectError(ByVal ErrorMsg As String) Handles MyFTP.OnErrorMsg
        Me.Close()
    End Sub

    Private Sub ChangeUISettings()
        Dim clc As New ChangeLanguage(resources, Me)
        clc.NewLanguage()
    End Sub
#End Region

End Class
