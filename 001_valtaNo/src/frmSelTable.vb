Public Class frmSelTable

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Private colTable As DataRowCollection

    Public ReadOnly Property strTable() As String
        Get
            Return ComboBox1.Text
        End Get
    End Property

    Public WriteOnly Property tables() As DataRowCollection
        Set(ByVal Value As DataRowCollection)
            colTable = Value
        End Set
    End Property

    Private Sub cmdChancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The Designer also sets DialogResult OK on this button, so setting it here again before Close
    ''' does not change the result.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmSelTable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Drow As DataRow
        Dim tmp As Char() = New Char(0) {"$"c}

        For Each Drow In colTable
            ' The quotes around a name with spaces and all trailing '$' are stripped, e.g. "Sheet1$"
            ' becomes "Sheet1" and "'My Sheet$'" becomes "My Sheet".
            ComboBox1.Items.Add(Drow("TABLE_NAME").ToString().Trim("'"c).TrimEnd(tmp))
        Next
        ' colTable must be set through tables before Load, and must hold at least one row, or this
        ' throws.
        ComboBox1.SelectedIndex = 0
    End Sub
End Class
