' Lists the windows reported by valtaNo.EnumWindows, one row per window with its class name and
' title, so the user can tick class names for the comma-separated "IgnoreWindow" setting. On load,
' the rows must be filled before SetCheckListView ticks the stored names, and then the texts are
' localized. OK saves the ticked names and closes the form, while Cancel closes it without saving.
Imports valtaNo
Imports System.Resources
Imports System.Windows.Forms

Public Class frmWindowList

    Private resources As ResourceManager

    Public Sub New()
        MyBase.New()

        ' These resources are the PhraseWriter files in the startup folder, and ChangeUISettings
        ' uses them later.
        resources = ResourceManager.CreateFileBasedResourceManager("PhraseWriter", Application.StartupPath, Nothing)

        InitializeComponent()

    End Sub

    Private Sub frmWindowList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tmpWindowList() As Integer
        Dim tmpItem As ListViewItem

        With New valtaNo.EnumWindows
            tmpWindowList = .GetWindowList

            Me.ListView1.Columns.Add(DivFunctions.SearchResString("txtClassname", "Klassenname"), 200, HorizontalAlignment.Left)
            Me.ListView1.Columns.Add(DivFunctions.SearchResString("txtWindowTitle", "Fenstertitel"), 330, HorizontalAlignment.Left)
            For Each Th As Integer In tmpWindowList
                ' The item text is the class name, and both SetCheckListView and SaveSettings
                ' match on it.
                tmpItem = New ListViewItem(.ClassName(Th))
                tmpItem.SubItems.Add(.GetCurrentWindowText(Th))
                Me.ListView1.Items.Add(tmpItem)
                tmpItem = Nothing
            Next
        End With

        SetCheckListView()
        ChangeUISettings()
    End Sub

    Private Sub SetCheckListView()
        ' An empty setting splits into one empty string, so it can only tick an item whose class
        ' name is empty.
        Dim tmpIgnoreWindows() As String = Split(AppSettings.GetOption("IgnoreWindow", ""), ",")

        For Each tmpItem As ListViewItem In Me.ListView1.Items
            For Each str As String In tmpIgnoreWindows
                ' The comparison is exact and case-sensitive, and every row sharing a stored class
                ' name gets ticked.
                If tmpItem.Text = str Then
                    tmpItem.Checked = True
                End If
            Next
        Next
    End Sub

    Private Sub SaveSettings()
        Dim tmpIgnoreWindows As String = ""

        For Each tmpItem As ListViewItem In Me.ListView1.Items
            If tmpItem.Checked Then
                tmpIgnoreWindows &= tmpItem.Text & ","
            End If
        Next

        ' With rows A and B ticked, the loop builds "A,B,", and this trims it to "A,B". With none
        ' ticked, an empty string is stored.
        If tmpIgnoreWindows.EndsWith(",") Then tmpIgnoreWindows = tmpIgnoreWindows.Remove(tmpIgnoreWindows.Length - 1, 1)

        AppSettings.SetOption("IgnoreWindow", tmpIgnoreWindows)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        SaveSettings()
        Me.Close()
    End Sub

    Private Sub ChangeUISettings()
        ' Any failure while localizing is swallowed, so the form still opens with its designer
        ' texts.
        Try
            valtaNo.ChangeLanguage.BaseName = "PhraseWriter"
            With New valtaNo.ChangeLanguage(resources, Me)
                .NewLanguage()
            End With
        Catch ex As Exception

        End Try
    End Sub
End Class
