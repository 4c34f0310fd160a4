''' <summary>
''' The phrase editor: a RichTextBox that reports each turn of the mouse wheel.
''' </summary>
Public Class MyRTFBox
    Inherits RichTextBox

    Public Event MyRTFWheel(ByVal e As MouseEventArgs)

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        RaiseEvent MyRTFWheel(e)
    End Sub

End Class
