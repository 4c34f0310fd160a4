''' <summary>
''' Lets the user pick a saved FTP site from a favourites file next to the executable, adjust user
''' name and password, and connect through the classFTP object the caller assigns to MyFTP before
''' showing the form. On load, the title is set from ConnectionType and LoadFav reads the XML
''' favourites into a DataSet. The site list and the user and password boxes are bound to the "fav"
''' table. Changing the selected site moves the binding position, so the text boxes follow the
''' chosen row. Connect reads host, port and path from that row, runs the progress timer and closes
''' the form once MyFTP reports success.
''' </summary>
Public Class frmFTPConnect

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Deklarationen"

    Private dsFtpFav As New System.Data.DataSet("FtpFav")
    Private strFavPath = System.Windows.Forms.Application.StartupPath & "\ftpfav.cfg"
    ''' <summary>
    ''' Compared case-insensitively with "download"; any other value gives the form the Upload
    ''' title.
    ''' </summary>
    Private strConnectionType As String = "download"
    ''' <summary>
    ''' When not empty, LoadFav selects the site whose description matches this text exactly.
    ''' </summary>
    Private strTestConnection As String = ""
    Public MyFTP As classFTP
    Private resources As Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager(ChangeLanguage.BaseName, System.Windows.Forms.Application.StartupPath, Nothing)

#End Region

#Region "Methoden"

    Public Property ConnectionType() As String
        Get
            Return strConnectionType
        End Get
        Set(ByVal Value As String)
            strConnectionType = Value
        End Set
    End Property
    Public Property TestConnection() As String
        Get
            Return strTestConnection
        End Get
        Set(ByVal Value As String)
            strTestConnection = Value
        End Set
    End Property

    Private Sub cmdConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        Dim strHost, strPort, strPath As String

        Try
            ' Host, port and path come from the favourites row at the combo index. User and
            ' password come from the text boxes, so edits there are used. With no selection the
            ' index is -1, the lookup throws and the Catch below shows the message.
            strHost = dsFtpFav.Tables("fav").Rows(cboxSite.SelectedIndex).Item("host")
            strPort = dsFtpFav.Tables("fav").Rows(cboxSite.SelectedIndex).Item("port")
            strPath = dsFtpFav.Tables("fav").Rows(cboxSite.SelectedIndex).Item("path")

            MyFTP.Cancel = False
            DisableDisplay()
            LbStatus.Text = DivFunctions.SearchResString("strConnectToServer", "Verbindung wird aufgebaut ...")
            Timer1.Enabled = True
            ProgressBar1.Visible = True

            ' Any existing session is dropped before the new connect attempt.
            If MyFTP.Connected = True Then MyFTP.Disconnect()

            ' A blank host skips the attempt; the controls are simply restored below.
            If Len(Trim(strHost)) > 0 Then
                ' CInt throws on a non-numeric port, which the Catch reports.
                If MyFTP.Connect(strHost, txtUser.Text, txtPassword.Text, strPath, CInt(strPort)) = True Then
                    Me.Close()
                Else
                    LbStatus.Text = ""
                    Timer1.Enabled = False
                    MsgBox(DivFunctions.SearchResString("strErrorConnectToServer", "Verbindung konnte nicht hergestellt werden ...") & " " & strHost, MsgBoxStyle.Exclamation, DivFunctions.SearchResString("msgError", "Fehler:"))
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, DivFunctions.SearchResString("msgError", "Fehler:"))
        End Try

        ' Runs after success, failure or exception, re-enabling the controls and stopping the
        ' timer.
        EnableDisplay()
        LbStatus.Text = ""
        Timer1.Enabled = False
        ProgressBar1.Visible = False
    End Sub

    Private Function LoadFav()
        Dim dRow As System.Data.DataRow
        Try
            ' Clearing first keeps a repeated load from appending duplicate rows.
            dsFtpFav.Clear()
            If System.IO.File.Exists(strFavPath) = True Then
                dsFtpFav.ReadXml(strFavPath)
                dsFtpFav.AcceptChanges()
                If dsFtpFav.Tables.Count > 0 Then
                    cboxSite.DataSource = dsFtpFav.Tables("fav")
                    cboxSite.DisplayMember = "Description"
                    'Bookmarks lesen
                    If dsFtpFav.Tables("fav").Columns.Contains("password") = True Then
                        For Each dRow In dsFtpFav.Tables("fav").Rows
                            Try
                                ' Each stored password is run through DivFunctions.VernamCode in
                                ' place; if that throws, the password is blanked instead.
                                dRow.Item("password") = DivFunctions.VernamCode(dRow.Item("password"), "zfnshdvm")
                            Catch ex As Exception
                                dRow.Item("password") = ""
                            End Try
                        Next
                    End If
                    ' Accepting again keeps the decoded passwords from counting as pending edits.
                    dsFtpFav.AcceptChanges()

                    ' Bindings are added only when none exist, so reloading does not bind the
                    ' boxes twice.
                    If txtUser.DataBindings.Count = 0 Then
                        If dsFtpFav.Tables("fav").Columns.Contains("user") = True Then
                            txtUser.DataBindings.Add(New System.Windows.Forms.Binding("text", dsFtpFav, "fav.user"))
                        End If
                        If dsFtpFav.Tables("fav").Columns.Contains("password") = True Then
                            txtPassword.DataBindings.Add(New System.Windows.Forms.Binding("text", dsFtpFav, "fav.password"))
                        End If
                    End If
                    ' Selecting row 0 also raises SelectedIndexChanged, which syncs the bound text
                    ' boxes.
                    cboxSite.SelectedIndex = 0
                End If
            End If

            ' With no favourites there is nothing to connect to, so the button is disabled.
            If cboxSite.Items.Count < 1 Then cmdConnect.Enabled = False
            If strTestConnection <> "" Then
                ' If no description matches, FindStringExact gives -1 and no site is selected.
                cboxSite.SelectedIndex = cboxSite.FindStringExact(strTestConnection)
            End If
        Catch ex As Exception
            ' Load errors are only logged, not shown to the user.
            ErrorLog.WriteDLLError = ex.ToString
        End Try
    End Function
    Private Sub FTPConnect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ChangeUISettings()
        If strConnectionType.ToLower = "download" Then
            Me.Text = "FTP Download"
        Else
            Me.Text = "FTP Upload"
        End If
        LoadFav()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Advances one step per tick and stops the timer when the value reaches exactly 600.
        ProgressBar1.Value += 1
        If ProgressBar1.Value = 600 Then Timer1.Enabled = False
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Sets the cancel flag on the shared FTP object; cmdConnect resets it to False before each
        ' attempt.
        MyFTP.Cancel = True
        Me.Close()
    End Sub

    Private Sub cboxSite_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxSite.SelectedIndexChanged
        ' Moving the position makes the bound user and password boxes show the selected row. The
        ' count check skips this when the table is empty.
        If Me.BindingContext.Item(dsFtpFav, "fav").Count > 0 Then
            Me.BindingContext.Item(dsFtpFav, "fav").Position = cboxSite.SelectedIndex
        End If
    End Sub

#Region "UI Settings"

    Private Sub EnableDisplay()
        cboxSite.Enabled = True
        cmdConnect.Enabled = True
        txtUser.Enabled = True
        txtPassword.Enabled = True
    End Sub
    ''' <summary>
    ''' Locks input while a connect attempt is running; EnableDisplay undoes this.
    ''' </summary>
    Private Sub DisableDisplay()
        cboxSite.Enabled = False
        cmdConnect.Enabled = False
        txtUser.Enabled = False
        txtPassword.Enabled = False
    End Sub

    Private Sub ChangeUISettings()
        ' Applies the language resources loaded from the startup folder to this form's controls.
        Dim dChange As New ChangeLanguage(resources, Me)
        dChange.NewLanguage()
    End Sub

#End Region

#End Region

End Class
