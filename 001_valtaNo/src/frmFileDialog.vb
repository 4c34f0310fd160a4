' Provides a modal file chooser that works either on a local folder or on the file list of an FTP
' connection. The caller sets the properties (filter, filter name, caption, start name, folder,
' dialog type and, for FTP, the connection) before showing the form; Load then fills ListView1
' from the folder through FileIcons or from the connection's file list. Clicking an entry copies
' its name into TextBox1, and a double-click or the OK button passes that name to SelectFile.
' SelectFile builds the final name, checks it on disk and closes the form with OK according to the
' dialog type, and the caller reads the chosen name back from FileName.
Option Explicit On
Imports System.IO

Public Class frmFileDialog

    Private strFileExt As String = "*.xml"
    Private strFileExtension() As String = {"*.xml"}
    Private strFilterName As String = ""
    Private strDialogName As String = "Öffnen"
    Private strFileName As String = ""
    Private strPath As String = "c:\"
    Private strDialogType As String = "Open"
    ''' <summary>
    ''' Must be assigned before the form loads in "ftp" mode; otherwise FillListView fails on
    ''' MyFTP.Connected, and its Try block only logs the error, leaving the list empty.
    ''' </summary>
    Private MyFTP As classFTP
    ''' <summary>
    ''' Built from files in the application's startup folder and handed to ChangeLanguage in
    ''' ChangeUISettings to relabel the form.
    ''' </summary>
    Private resources As System.Resources.ResourceManager = _
  System.Resources.ResourceManager.CreateFileBasedResourceManager( _
  ChangeLanguage.BaseName, Application.StartupPath, Nothing)

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Public Property FtpConnection() As classFTP
        Get
            FtpConnection = MyFTP
        End Get
        Set(ByVal Value As classFTP)
            MyFTP = Value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Filter = strFileExt
        End Get
        Set(ByVal Value As String)
            strFileExt = Value
            ' Each entry is expected as a wildcard such as "*.xml"; later code drops its first
            ' character to get ".xml". Until this is set, the default filter "*.xml" applies.
            strFileExtension = Value.Split("|"c)
        End Set
    End Property

    Public Property FilterName() As String
        Get
            FilterName = strFilterName
        End Get
        Set(ByVal Value As String)
            strFilterName = Value
        End Set
    End Property

    Public Property DialogName() As String
        Get
            DialogName = strDialogName
        End Get
        Set(ByVal Value As String)
            strDialogName = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            FileName = strFileName
        End Get
        Set(ByVal Value As String)
            strFileName = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Path = strPath
        End Get
        Set(ByVal Value As String)
            strPath = Value
        End Set
    End Property

    Public Property DialogType() As String
        Get
            DialogType = strDialogType
        End Get
        Set(ByVal Value As String)
            strDialogType = Value
        End Set
    End Property

    Private Sub FileDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The combo box holds just one entry, the filter name, so the selected index 0 always
        ' exists.
        cbFilter.Items.Add(strFilterName)
        cbFilter.SelectedIndex = 0

        ' The dialog name is used for the window title, the confirm button and the title of every
        ' message box in SelectFile.
        Me.Text = strDialogName
        cmdFileOK.Text = strDialogName

        ' Compared in lower case, so "FTP" and "ftp" both list the connection's files instead of
        ' the local folder in strPath.
        If DialogType.ToLower = "ftp" Then
            FillListView()
        Else
            LbFile.Text = strPath

            With New FileIcons
                .GetFileIcons(strPath, ListView1, FileIcons.IconSize.Small, strFileExtension)
            End With
        End If

        ListView1.Sort()

        TextBox1.Text = strFileName

        ChangeUISettings()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count > 0 Then
            ' Copies the name so that the OK button can act on it; the user may also type a name
            ' directly.
            TextBox1.Text = ListView1.SelectedItems.Item(0).Text
        End If
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        If ListView1.SelectedItems.Count > 0 Then
            SelectFile(ListView1.SelectedItems.Item(0).Text)
        End If
    End Sub

    Private Function SelectFile(ByVal strFile As String)

        Dim IsFileExist As Boolean = False


        If DialogType.ToLower = "ftp" Then

            ' In FTP mode the bare name is kept with no folder. Because strDialogType is then
            ' "ftp", neither the "open" nor the "save" branch below applies, and the form closes
            ' with OK at once.
            strFileName = strFile
            If strFileExtension.Length > 0 Then
                ' Appends the first filter's extension unless the name ends with one of the filter's
                ' extensions, e.g. "data" becomes "data.xml" for "*.xml|*.txt", "data.txt" stays.
                If Not Array.Exists(strFileExtension, Function(ext) FileName.EndsWith(ext.Substring(1))) Then
                    FileName &= strFileExtension(0).Substring(1)
                End If
            End If

        Else
            ' Joins the folder and the name with exactly one backslash, e.g. "c:\data" and "a.xml"
            ' give "c:\data\a.xml", as does "c:\data\".
            strFileName = CStr(IIf(strPath.EndsWith("\"), strPath, strPath & "\") & strFile)
        End If


        ' FileExist may replace strFileName with the name plus a matching extension, e.g.
        ' "c:\data\a" becomes "c:\data\a.xml" when only that file exists.
        IsFileExist = FileExist(strFileName)

        If strDialogType.ToLower = "open" Then
            If IsFileExist = True Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MsgBox(strFileName & " " & _
                SearchResString("msgFileNotExist_1", "ist nicht vorhanden.") & Chr(13) & Chr(10) & _
                 SearchResString("msgFileNotExist_2", "Überprüfen Sie, ob der richtige Dateiname angegeben wurde"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, strDialogName)
            End If
        ElseIf strDialogType.ToLower = "save" Then
            ' The extension is added after the existence check, so the overwrite prompt depends on
            ' the name as it stood when FileExist ran.
            If strFileExtension.Length > 0 Then
                If Not Array.Exists(strFileExtension, Function(ext) FileName.EndsWith(ext.Substring(1))) Then
                    FileName &= strFileExtension(0).Substring(1)
                End If
            End If
            If IsFileExist = True Then
                If (MsgBox(strFileName & " " & _
                   SearchResString("msgFileExist_1", "ist vorhanden.") & Chr(13) & Chr(10) & _
                    SearchResString("msgFileExist_2", "Möchten Sie die Datei ersetzen?"), _
                    MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, strDialogName) = MsgBoxResult.Yes) Then
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                End If
            Else
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If

        ' The result has no meaning, and no caller uses it.
        Return Nothing
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFileOK.Click
        ' An empty text box is ignored, so the dialog stays open.
        If TextBox1.Text <> "" Then
            SelectFile(TextBox1.Text)
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closing without setting DialogResult makes ShowDialog return Cancel.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Declared without a type, so it returns Object. When nothing is found, it falls off the end
    ''' and returns Nothing, which becomes False in SelectFile.
    ''' </summary>
    Private Function FileExist(ByVal strFileName As String)

        If File.Exists(strFileName) = True Then
            Return True
        Else
            If Not strFileExtension Is Nothing Then
                Dim strExt As String
                For Each strExt In strFileExtension
                    ' Each filter entry loses its leading "*" and is appended to the name. On the
                    ' first match, the form's field (shadowed here by the parameter, hence Me.)
                    ' takes the extended name.
                    If File.Exists(strFileName & strExt.Substring(1)) = True Then

                        Me.strFileName = strFileName & strExt.Substring(1)
                        Return True
                    End If

                Next
            End If
        End If

    End Function

    Private Sub FillListView()
        Try
            Dim ItemFound As Boolean
            Dim Item As ListViewItem
            Dim File As classFTP.classFileAttb
            Dim Extension As String

            ListView1.Items.Clear()

            ' With no connection, the list stays empty after the Clear above.
            If Not MyFTP.Connected Then Exit Sub

            For Each File In MyFTP.Files

                ItemFound = False

                If Not strFileExtension Is Nothing Then
                    For Each Extension In strFileExtension
                        ' Requires the extension to occur after the first character, e.g. "a.xml"
                        ' matches ".xml" at index 1, but ".xml" alone gives 0 and is skipped. The
                        ' extension may also occur mid-name, as in "a.xml.bak".
                        If File.Filename.LastIndexOf(Extension.Substring(1)) > 0 Then
                            ItemFound = True
                            Exit For
                        End If
                    Next
                Else
                    ItemFound = True
                End If

                If ItemFound Then
                    Item = New ListViewItem(File.Filename, -1)
                    Item.Tag = "FILE"
                    ' Sizes are shown in whole kilobytes. Math.Round rounds halves to even, so
                    ' 1536 bytes show "2 kb" and 2560 bytes also show "2 kb".
                    Item.SubItems.Add(CStr(Math.Round(File.Size / 1024)) & " kb")


                    ListView1.Items.Add(Item)
                End If
            Next
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            ErrorLog.WriteDLLError = ex.ToString()
        End Try

    End Sub

    Private Sub ChangeUISettings()
        'Kalibriert die Größe des Dialogs
        Dim myChangeLanguage As New ChangeLanguage(Me.resources, Me)

        myChangeLanguage.NewLanguage()
    End Sub
End Class
