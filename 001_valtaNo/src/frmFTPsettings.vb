Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Imports System.Xml
Imports System.Text

Public Class frmFTPSettings
#Region "Deklarationen"
    ''' <summary>
    ''' Shared with the connect dialog opened by cmd_Test_Click, which checks its Connected state
    ''' after that dialog closes and disconnects it.
    ''' </summary>
    Private WithEvents MyFTP As classFTP
#End Region

#Region "New"
    ''' <summary>
    ''' Holds every FTP favourite in a table named "fav". SaveFav, LoadFav and the data bindings all
    ''' work on this one DataSet.
    ''' </summary>
    Dim dsFtpFav As New DataSet("FtpFav")
    Dim strFavPath = Application.StartupPath & "\ftpfav.cfg"

    ''' <summary>
    ''' File-based resources read from the startup folder. ChangeUISettings uses them to relabel the
    ''' form when it loads.
    ''' </summary>
    Dim resources As System.Resources.ResourceManager

    Public Sub New()
        MyBase.New()

        MyFTP = New classFTP
        resources = System.Resources.ResourceManager.CreateFileBasedResourceManager(valtaNo.ChangeLanguage.BaseName, Application.StartupPath, Nothing)

        '''' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Codes each password with VernamCode, then writes the set as Unicode XML, replacing the file.
    ''' The rows in memory keep the coded values afterwards, so callers that keep editing reload
    ''' with LoadFav.
    ''' </summary>
    Private Function SaveFav()
        Dim fsXML As New FileStream(strFavPath, FileMode.Create)
        Dim objXMLDok As New XmlTextWriter(fsXML, Encoding.Unicode)

        ' Accepting before and after the rewrite leaves HasChanges false, so OnClosing does not
        ' ask again once a save has run.
        dsFtpFav.AcceptChanges()
        For Each RowTemp As DataRow In dsFtpFav.Tables("fav").Rows
            Try
                ' If VernamCode throws for a row, that row is saved with an empty password instead
                ' of stopping the save.
                RowTemp.Item("password") = VernamCode(RowTemp.Item("password"), "zfnshdvm")
            Catch ex As Exception
                RowTemp.Item("password") = ""
            End Try
        Next

        dsFtpFav.AcceptChanges()
        dsFtpFav.WriteXml(objXMLDok)
        objXMLDok.Close()
    End Function

    ''' <summary>
    ''' Fills dsFtpFav from the favourites file if checkfile accepts it, otherwise from an embedded
    ''' template. It then binds the controls and runs the stored passwords back through VernamCode
    ''' with the same key used by SaveFav. Any exception is stored in WriteDLLError and the form
    ''' stays open.
    ''' </summary>
    Private Function LoadFav()
        Try

            dsFtpFav.Clear()
            Dim strAssemblyname() As String
            Dim strstream As Stream
            ' checkfile reads the whole file once just to confirm it has a "fav" table. Only then
            ' is the file read into dsFtpFav.
            If checkfile(strFavPath) And File.Exists(strFavPath) Then
                dsFtpFav.ReadXml(strFavPath)
            Else
                ' The resource name is built from the assembly's simple name. For example, a
                ' FullName of "valtaNo, Version=..." splits to "valtaNo", giving
                ' "valtaNo.dummyftpfav.cfg".
                strAssemblyname = Assembly.GetExecutingAssembly.FullName.Split(",")
                strstream = Assembly.GetExecutingAssembly.GetManifestResourceStream(strAssemblyname(0) & ".dummyftpfav.cfg")
                dsFtpFav.ReadXml(strstream)
                strstream.Close()
                strstream = Nothing
                ' Assumes the template holds at least one row. Its description is replaced with
                ' the localized "new site" text.
                dsFtpFav.Tables("Fav").Rows(0).Item("description") = SearchResString("strNewSite", "Neue Seite")
            End If
            dsFtpFav.AcceptChanges()
            SetBinding()
            ' A favourites file with no password column skips decoding. SetBinding has already
            ' added any missing columns, so the column can be empty here.
            If dsFtpFav.Tables("fav").Columns.Contains("password") Then
                For Each RowTemp As DataRow In dsFtpFav.Tables("fav").Rows
                    Try
                        RowTemp.Item("password") = VernamCode(RowTemp.Item("password"), "zfnshdvm")
                    Catch ex As Exception
                        RowTemp.Item("password") = ""
                    End Try
                Next
            End If
            dsFtpFav.AcceptChanges()
        Catch ex As Exception
            WriteDLLError = ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the file parses as XML and contains a table named "fav". Parse errors
    ''' and missing files return False rather than throwing.
    ''' </summary>
    Private Function checkfile(ByVal strxmlfilename As String)
        Dim dsTemp As New DataSet("fav")
        Try
            dsTemp.ReadXml(strxmlfilename)
            If dsTemp.Tables.Contains("fav") Then
                checkfile = True
            Else
                checkfile = False
            End If
        Catch
            checkfile = False
        End Try
        dsTemp = Nothing
    End Function

    ''' <summary>
    ''' LoadFav can run many times, such as after each connection test. The Count = 0 checks keep
    ''' each text box from getting a second binding.
    ''' </summary>
    Private Sub SetBinding()
        ListBox1.DataSource = dsFtpFav.Tables("fav")
        ListBox1.DisplayMember = "Description"

        ' Adding missing columns lets the bindings below resolve even when the loaded XML lacks
        ' some fields.
        If Not dsFtpFav.Tables("fav").Columns.Contains("Description") Then dsFtpFav.Tables("fav").Columns.Add("Description")
        If Not dsFtpFav.Tables("fav").Columns.Contains("Host") Then dsFtpFav.Tables("fav").Columns.Add("Host")
        If Not dsFtpFav.Tables("fav").Columns.Contains("Port") Then dsFtpFav.Tables("fav").Columns.Add("Port")
        If Not dsFtpFav.Tables("fav").Columns.Contains("Path") Then dsFtpFav.Tables("fav").Columns.Add("Path")
        If Not dsFtpFav.Tables("fav").Columns.Contains("User") Then dsFtpFav.Tables("fav").Columns.Add("User")
        If Not dsFtpFav.Tables("fav").Columns.Contains("Password") Then dsFtpFav.Tables("fav").Columns.Add("Password")
        If txtDescription.DataBindings.Count = 0 Then
            txtDescription.DataBindings.Add(New Binding("text", dsFtpFav, "fav.description"))
        End If
        If txtHost.DataBindings.Count = 0 Then
            txtHost.DataBindings.Add(New Binding("text", dsFtpFav, "fav.host"))
        End If
        If txtPort.DataBindings.Count = 0 Then
            txtPort.DataBindings.Add(New Binding("text", dsFtpFav, "fav.port"))
        End If
        If txtPath.DataBindings.Count = 0 Then
            txtPath.DataBindings.Add(New Binding("text", dsFtpFav, "fav.path"))
        End If
        If txtUser.DataBindings.Count = 0 Then
            txtUser.DataBindings.Add(New Binding("text", dsFtpFav, "fav.user"))
        End If

        If txtPassword.DataBindings.Count = 0 Then
            txtPassword.DataBindings.Add(New Binding("text", dsFtpFav, "fav.password"))
        End If

    End Sub
#End Region

#Region "Events"

    Private Sub txtPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        Const cIntStZiffer As Integer = 48
        Const cIntEndZiffer As Integer = 57

        Dim intkey As Integer = Asc(e.KeyChar)

        ' Only ASCII digits '0' to '9' (48 to 57) and control keys get through. For example, '5'
        ' (53) and Backspace pass, while 'a' (97) is dropped.
        If Not (intkey >= cIntStZiffer And intkey <= cIntEndZiffer) And Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)

        ' After a save, AcceptChanges leaves nothing pending, so closing through cmdOK shows no
        ' prompt. Choosing No closes without saving, and Cancel keeps the form open.
        If dsFtpFav.HasChanges Then
            Select Case MsgBox(SearchResString("msgSaveChange", "Änderung speichern?"), MsgBoxStyle.YesNoCancel)
                Case MsgBoxResult.Yes
                    SaveFav()
                Case MsgBoxResult.Cancel
                    e.Cancel = True
            End Select
        End If
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Mono validates every box on Close, which would write the plain password back over the saved one.
        Me.BindingContext(dsFtpFav, "fav").SuspendBinding()
        SaveFav()
        Me.Close()
    End Sub

    Private Sub FTPSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ChangeUISettings()
        LoadFav()
    End Sub

    ''' <summary>
    ''' A new site gets the default port 21 and empty connection fields. It is appended last, and
    ''' the selection moves to it so the text boxes edit the new row.
    ''' </summary>
    Private Sub cmdAddSite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddSite.Click
        Dim RowTemp As DataRow = dsFtpFav.Tables("fav").NewRow

        RowTemp.Item("description") = SearchResString("strNewSite", "Neue Seite")
        RowTemp.Item("Host") = ""
        RowTemp.Item("port") = "21"
        RowTemp.Item("path") = ""
        RowTemp.Item("User") = ""
        RowTemp.Item("Password") = ""
        dsFtpFav.Tables("fav").Rows.Add(RowTemp)
        ListBox1.SelectedIndex = ListBox1.Items.Count - 1
        Me.BindingContext(dsFtpFav, "fav").Position = ListBox1.Items.Count + 1
    End Sub

    Private Sub cmdDeleteSite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteSite.Click
        If dsFtpFav.Tables.Count > 0 AndAlso ListBox1.SelectedIndex > -1 Then
            If MsgBox(SearchResString("msgDelFeed", _
                "Soll der ausgewählte Eintrag gelöscht werden?") & " " & vbLf & _
                vbCr & _
                ListBox1.GetItemText(ListBox1.SelectedItem), _
                MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Uses the list index as the row index. This works because ListBox1 is bound
                ' directly to the same table in the same row order.
                dsFtpFav.Tables("fav").Rows.RemoveAt(ListBox1.SelectedIndex)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves the binding position to the selected row so the text boxes show it. The Count check
    ''' skips this when the table has no rows.
    ''' </summary>
    Private Sub listbox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If Me.BindingContext(dsFtpFav, "fav").Count > 0 Then
            Me.BindingContext(dsFtpFav, "fav").Position = ListBox1.SelectedIndex
        End If
    End Sub

    Private Sub ChangeUISettings()
        Dim myLang As New ChangeLanguage(resources, Me)
        myLang.NewLanguage()
    End Sub

    ''' <summary>
    ''' Saves so the file on disk holds the current edits, then opens the connect dialog for the
    ''' selected description. A success message appears only if MyFTP ends up connected.
    ''' </summary>
    Private Sub cmd_Test_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Test.Click
        Dim intPos As Integer = ListBox1.SelectedIndex
        Dim FTPConnect As frmFTPConnect
        SaveFav()
        FTPConnect = New frmFTPConnect
        Try
            FTPConnect.MyFTP = MyFTP
            FTPConnect.TestConnection = txtDescription.Text
            FTPConnect.ShowDialog()
            If MyFTP.Connected Then
                MsgBox(SearchResString("msgFTPConnectOK", "Verbindung konnte hergestellt werden."), , "FTP")
                MyFTP.Disconnect()
            End If
        Catch ex As Exception
            WriteDLLError = ex.ToString
        Finally
            FTPConnect = Nothing
            ' SaveFav left coded passwords in memory. Reloading restores them for editing, and the
            ' selection captured before the test is put back.
            LoadFav()
            ListBox1.SelectedIndex = intPos
        End Try
    End Sub
#End Region
End Class
