' Lets the user edit a favorites list held in a DataSet, shown in DataGrid1 through its "fav"
' table and stored as XML in httpfav.cfg beside the executable. On load the UI text is localized,
' the file is read, and an embedded default list fills in when the file yields no tables. OK
' writes the list and closes, while any other close asks to save only while the DataSet holds
' unaccepted edits.
#Region "Namespaces"
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Resources
Imports System.Reflection
#End Region

Public Class frmhttpfav
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.

    End Sub

    'Variables
    Private dsHttpFav As New DataSet("HttpFav")
    Private strFavPath = Application.StartupPath & "\httpfav.cfg"
    Private resources As ResourceManager = ResourceManager.CreateFileBasedResourceManager(ChangeLanguage.BaseName, Application.StartupPath, Nothing)

    'User defined functions
    Private Function SaveFav() As Object
        ' FileMode.Create overwrites any existing file, so the whole list is rewritten on each
        ' save.
        Dim file As FileStream = New FileStream(strFavPath, FileMode.Create)
        Dim writer As XmlTextWriter = New XmlTextWriter(file, System.Text.Encoding.Unicode)
        ' Accepting before writing clears HasChanges, so the OnClosing prompt stays silent after
        ' OK.
        dsHttpFav.AcceptChanges()
        dsHttpFav.WriteXml(writer)
        writer.Close()
    End Function
    Private Function LoadFav() As Object
        On Error GoTo MsgErr
        'Rename ComponentText
        ChangeUISettings()
        dsHttpFav.Clear()
        If File.Exists(strFavPath) Then dsHttpFav.ReadXml(strFavPath)
        ' Zero tables means there was no file or none of it was read as a table, so the built-in
        ' list is used instead.
        If dsHttpFav.Tables.Count = 0 Then
            Dim str As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("valtaNo.dummyhttpfav.cfg")
            dsHttpFav.ReadXml(str)
            str.Close()
            str = Nothing
        End If
        ' Marks the loaded rows as unchanged; otherwise HasChanges would be true at once and
        ' closing would always ask to save.
        dsHttpFav.AcceptChanges()
        If dsHttpFav.Tables.Count > 0 Then DataGrid1.DataSource = dsHttpFav.Tables("fav")

        Exit Function
MsgErr:
        MsgBox(SearchResString("msgError", "Fehler:") & " " & Err.Number & vbCrLf & vbCr & Err.Description)
    End Function

    'Eventhandlers
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        SaveFav()
        Me.Close()
    End Sub
    Private Sub frmhttpfav_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadFav()
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If dsHttpFav.HasChanges Then
            Dim result As MsgBoxResult = MsgBox(SearchResString("msgSaveChange", "Änderung speichern?"), MsgBoxStyle.YesNoCancel)
            Select Case result
                Case MsgBoxResult.Yes : SaveFav()
                ' Cancel keeps the form open; No closes and drops the edits.
                Case MsgBoxResult.Cancel : e.Cancel = True
            End Select
        End If
    End Sub
    Private Sub frmhttpfav_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        dsHttpFav = Nothing : strFavPath = Nothing
    End Sub
    Private Sub ChangeUISettings()
        Dim cl As ChangeLanguage = New ChangeLanguage(Me.resources, Me)
        cl.NewLanguage()
    End Sub
End Class
