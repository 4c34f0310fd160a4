''' <summary>
''' Shows RTF text in a window whose extended styles, applied outside the designer, keep it topmost
''' and tool-window styled and stop it from taking focus when it appears.
''' </summary>
Public Class RtfTooltip

    Public Sub ShowRtfTooltip(ByVal RtfText As String)
        RichTextBox.Rtf = RtfText
        Me.Visible = True

        ' The size is fixed at 100 by 100 whatever the RTF content is.
        Me.Width = 100
        Me.Height = 100
    End Sub

    Const WS_EX_NOACTIVATE As Integer = &H8000000
    Const WS_EX_TOOLWINDOW As Integer = 128
    Const WS_EX_TOPMOST As Integer = 8

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams

            If Not Me.DesignMode Then
                cp.ExStyle = cp.ExStyle Or WS_EX_NOACTIVATE Or WS_EX_TOPMOST Or WS_EX_TOOLWINDOW
            End If

            Return cp
        End Get
    End Property
End Class
