' Paints ComboBoxIconItem entries as their icon, scaled to the row height, followed by their text.
' OnDrawItem does the drawing and uses GetImageWidth to keep the icon's proportions. Items of
' other types, or a failed draw, fall back to plain text.
Option Explicit On 

Imports System.Windows.Forms

Public Class ImageComboBox
    Inherits ComboBox

    Public Sub New()
        ' Owner drawing is needed for OnDrawItem to run at all, and fixed mode gives every row the
        ' same height.
        Me.DrawMode = DrawMode.OwnerDrawFixed
    End Sub

    'Override the OnDrawItem method
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim bm As Bitmap
        e.DrawBackground()
        e.DrawFocusRectangle()
        Dim myComboBoxItem As ComboBoxIconItem = New ComboBoxIconItem
        Dim rRectangle As New Rectangle
        rRectangle = e.Bounds
        'Code in Try block in case items collection contains non-ComboBoxIconItem objects
        Try
            myComboBoxItem = DirectCast(Items(e.Index), ComboBoxIconItem)
            If Not myComboBoxItem.Image Is Nothing Then
                Using icon As Bitmap = myComboBoxItem.Image.ToBitmap, brush As New SolidBrush(e.ForeColor)
                    ' The icon is scaled to the row height minus two and drawn one pixel in from
                    ' the corner, and the text starts at the scaled width.
                    bm = New Bitmap(icon, Me.GetImageWidth(myComboBoxItem.Image, e.Bounds.Height - 2), e.Bounds.Height - 2)
                    e.Graphics.DrawImage(bm, (rRectangle.Left + 1), (rRectangle.Top + 1))
                    e.Graphics.DrawString(myComboBoxItem.Text, e.Font, brush, (rRectangle.Left + Me.GetImageWidth(myComboBoxItem.Image, e.Bounds.Height - 2)), rRectangle.Top)
                    bm.Dispose()
                End Using
            Else
                e.Graphics.DrawString(myComboBoxItem.Text, e.Font, New SolidBrush(e.ForeColor), rRectangle.Left, rRectangle.Top)
            End If
        Catch ex As Exception
            If Not e.Index = -1 Then
                e.Graphics.DrawString(Items(e.Index).ToString, e.Font, New SolidBrush(e.ForeColor), rRectangle.Left, rRectangle.Top)
            Else
                e.Graphics.DrawString(Text, e.Font, New SolidBrush(e.ForeColor), rRectangle.Left, rRectangle.Top)
            End If
        End Try
        MyBase.OnDrawItem(e)
    End Sub

    Private Function GetImageWidth(ByVal myIcon As Icon, ByVal iNewHeight As Integer) As Integer
        Dim dModifier As Double
        If myIcon.Height <= iNewHeight Then
            Return myIcon.Width
        End If
        ' For example, a 32x32 icon at a target height of 16 gives a modifier of 2 and a width of
        ' 16. Icons no taller than the target keep their own width.
        dModifier = myIcon.Height / iNewHeight
        Return myIcon.Width / dModifier
    End Function


End Class
