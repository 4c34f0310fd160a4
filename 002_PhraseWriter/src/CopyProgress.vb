''' <summary>
''' Progress of RenameJpgToExifDate; the cancel button sets Cancel, which the copy loop reads.
''' </summary>
Public Class CopyProgress
    Inherits System.Windows.Forms.Form

    Friend WithEvents ProgressBar1 As New ProgressBar With {.Location = New Point(12, 60), .Size = New Size(360, 20)}
    Friend WithEvents Label1 As New Label With {.Location = New Point(12, 9), .Size = New Size(360, 45)}
    Friend WithEvents cmdCancel As New Button With {.Location = New Point(297, 90), .Text = "Abbrechen", .Name = "cmdCancel"}
    ''' <summary>
    ''' Set only by the cancel button and never reset on this form, so once clicked it stays True
    ''' for the rest of the form's life.
    ''' </summary>
    Public Cancel As Boolean = False

    Public Sub New()
        MyBase.New()
        Me.Text = "PhraseWriter"
        Me.ClientSize = New Size(384, 125)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        ' The controls have fixed positions inside the fixed 384 by 125 client area, and the
        ' dialog border keeps it from being resized.
        Me.Controls.AddRange(New Control() {Label1, ProgressBar1, cmdCancel})
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Cancel = True
    End Sub

End Class
