''' <summary>
''' The About dialog: program name and version, and a button that closes it.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lbProduct As New Label With {.Name = "lbProduct", .Location = New Point(12, 12), .AutoSize = True}
    ''' <summary>
    ''' With DialogResult set to OK, a click closes the dialog and ShowDialog returns OK; no Click
    ''' handler is needed.
    ''' </summary>
    Friend WithEvents cmdOK As New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(197, 50), .DialogResult = DialogResult.OK}

    Public Sub New()
        MyBase.New()
        Me.Name = "frmAbout"
        Me.Text = "PhraseWriter"
        Me.ClientSize = New Size(284, 85)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        ' Name and version are read from the running application's assembly and joined with one
        ' space.
        lbProduct.Text = Application.ProductName & " " & Application.ProductVersion
        Me.Controls.AddRange(New Control() {lbProduct, cmdOK})
        ' Pressing Enter presses OK.
        Me.AcceptButton = cmdOK
    End Sub

End Class
