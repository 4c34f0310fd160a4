''' <summary>
''' Lists the class name and title for each value returned by EnumWindows.GetWindowList and lets the
''' user tick the ones to ignore. On load the list is filled first and only then checked against the
''' comma-separated IgnoreWindow option, because ticks can only be set on rows that already exist. A
''' row is ticked when its class name equals any entry. OK saves the ticked class names as one
''' comma-separated string, so ticked rows A and B save as "A,B" once the trailing comma is removed.
''' Cancel closes without saving.
''' </summary>
Public Class frmWindowList

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub frmWindowList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mEnum As New EnumWindows
        Dim arrWin() As Integer = mEnum.GetWindowList

        Dim iwin As Integer
        Dim lvItem As System.Windows.Forms.ListViewItem

        ListView1.Columns.Add("Klassenname", 200, HorizontalAlignment.Left)
        ListView1.Columns.Add("Fenstertitel", 330, HorizontalAlignment.Left)

        For Each iwin In arrWin
            lvItem = New ListViewItem(mEnum.ClassName(iwin))
            lvItem.SubItems.Add(mEnum.GetCurrentWindowText(iwin))
            ListView1.Items.Add(lvItem)
            lvItem = Nothing
        Next

        SetCheckListView()
    End Sub

    Private Sub SetCheckListView()
        Dim arrOption() As String = Split(AppSettings.GetOption("IgnoreWindow", ""), ",")
        Dim oItem As ListViewItem
        Dim strOption As String
        For Each oItem In ListView1.Items
            For Each strOption In arrOption
                If oItem.Text = strOption Then oItem.Checked = True
            Next
        Next
    End Sub

    Private Sub SaveSettings()
        Dim strOption As String = ""
        Dim oItem As ListViewItem

        For Each oItem In ListView1.Items
            If oItem.Checked = True Then
                strOption = strOption & oItem.Text & ","
            End If
        Next

        If strOption.EndsWith(",") Then strOption = strOption.Remove(strOption.Length - 1, 1)
        AppSettings.SetOption("IgnoreWindow", strOption)
    End Sub

    Private Sub cmdChancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChancel.Click
        Me.Close()
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        SaveSettings()
        Me.Close()
    End Sub
End Class
