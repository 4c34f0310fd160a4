' Draws a flat WinForms toolbar entirely by hand and shares a small colour palette for it. The
' constructor turns on user painting, so the base toolbar's own paint pass is followed by OnPaint
' drawing each button over it. OnPaint decides per button whether the cursor is over it and hands
' off to DrawSeparator or DrawButton. DrawButton works out the hover, pressed and drop-down state,
' then calls DrawImage and, for drop-down buttons, DrawArrow.
Namespace PelleLia

''' <summary>
''' Shared colours: BackColor fills a hovered button and BackColorHighlighted fills it while it is
''' pressed.
''' </summary>
Friend Class Style
    Public Shared BackColor As Color = Color.FromArgb(188, 195, 214)
    Public Shared BackColorHighlighted As Color = Color.FromArgb(210, 218, 232)
    Public Shared BorderColor As Color = Color.FromArgb(10, 36, 106)
End Class

Public Class ToolBar
    Inherits System.Windows.Forms.ToolBar

    ''' <summary>
    ''' UserPaint routes drawing through OnPaint. DoubleBuffer with AllPaintingInWmPaint erases and
    ''' paints in one buffered pass, which keeps the hand-drawn buttons from flickering.
    ''' </summary>
    Public Sub New()
        Appearance = ToolBarAppearance.Flat
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            MyBase.Dispose(disposing)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Hover is read from the live cursor position when painting, not from stored mouse state,
        ' so a button only looks hot when a repaint happens while the cursor is over it.
        Dim hotPos As Point = PointToClient(MousePosition)
        For Each button As ToolBarButton In Buttons
            Dim hot As Boolean = button.Rectangle.Contains(hotPos)

            If button.Style = ToolBarButtonStyle.Separator Then
                DrawSeparator(e.Graphics, button)
            Else
                DrawButton(e.Graphics, hot, button.Rectangle, button)
            End If
        Next
    End Sub

    Private Sub DrawButton(ByVal g As Graphics, ByVal hot As Boolean, ByVal rect As Rectangle, ByVal button As ToolBarButton)
        ' Shrinking by one pixel keeps the border inside the button, since DrawRectangle covers
        ' Width+1 by Height+1 pixels.
        rect = New Rectangle(rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
        Dim hotPos As Point = PointToClient(MousePosition)
        Dim inDropDown As Boolean = False
        ' A button counts as pressed only while the left button is held and the cursor is still
        ' inside it.
        Dim pressed As Boolean = Control.MouseButtons = System.Windows.Forms.MouseButtons.Left And button.Rectangle.Contains(hotPos)
        If button.Style = ToolBarButtonStyle.DropDownButton Then
            Dim dropRectangle As Rectangle
            ' The drop-down zone is the rightmost 12 pixels. For a button at X=0 with width 36,
            ' rect is 35 wide and the zone spans X 23 to 34.
            dropRectangle = New Rectangle(rect.X + rect.Width - 12, rect.Y, 12, rect.Height)
            inDropDown = dropRectangle.Contains(hotPos)
        End If

        If hot And button.Enabled Then
            Using brush As New SolidBrush(Style.BackColor)
                g.FillRectangle(brush, rect)
            End Using
            If pressed And Not inDropDown Then
                Using brush As New SolidBrush(Style.BackColorHighlighted)
                    g.FillRectangle(brush, rect.X, rect.Y, ButtonSize.Width, ButtonSize.Height)
                End Using

            End If
            g.DrawRectangle(Pens.Black, rect)
            If button.Style = ToolBarButtonStyle.DropDownButton Then
                If Not inDropDown And pressed Then
                    ' With the same numbers, the divider is drawn at X 22 (35-13), just left of
                    ' the drop-down zone.
                    g.DrawLine(Pens.Black, rect.Right - 13, rect.Top, rect.Right - 13, rect.Bottom)
                End If
            End If
        End If
        DrawImage(g, button.ImageIndex, pressed, Not button.Enabled, rect, button.Style)
        If button.Style = ToolBarButtonStyle.DropDownButton Then
            DrawArrow(g, button)
        End If
    End Sub

    Private Sub DrawImage(ByVal g As Graphics, ByVal index As Integer, ByVal pressed As Boolean, ByVal grayed As Boolean, ByVal rect As Rectangle, ByVal ButtonStyle As ToolBarButtonStyle)
        ' Skips drawing when there is no image, when the index is negative or when it is beyond
        ' the list.
        If index > -1 And Not ImageList Is Nothing AndAlso ImageList.Images.Count > index Then
            Dim buttonImage As Image = ImageList.Images(index)
            Dim imgW As Integer = ImageSize.Width, imgH As Integer = ImageSize.Height
            If ButtonStyle = ToolBarButtonStyle.DropDownButton Then
                ' Drop-down buttons shift the image 6 pixels left of centre to leave room for the
                ' arrow. Width 35 and a 16-pixel image give 0-6+9.5, which CInt rounds to 4.
                rect = New Rectangle(CInt(rect.X - 6 + (rect.Width - imgW) / 2), CInt(rect.Y + (rect.Height - imgH) / 2), rect.Width, rect.Height)
            Else
                rect = New Rectangle(CInt(rect.X + 2 + (rect.Width - imgW) / 2), CInt(rect.Y + (rect.Height - imgH) / 2), rect.Width, rect.Height)
            End If
            If pressed Then
                ' A pressed image is nudged one pixel down and right.
                rect = New Rectangle(rect.X + 1, rect.Y + 1, rect.Width, rect.Height)
            End If
            If grayed Then
                ControlPaint.DrawImageDisabled(g, buttonImage, rect.X, rect.Y, Color.Transparent)
            Else
                g.DrawImageUnscaled(buttonImage, rect)
            End If
        End If
    End Sub

    Private Sub DrawArrow(ByVal g As Graphics, ByVal button As ToolBarButton)
        ' Uses the button's full rectangle. For X=0, width 36 and height 22, the triangle runs
        ' from (27,10) to (32,10) with its tip at (29,13).
        Dim dropDownRect As New Rectangle(button.Rectangle.X + button.Rectangle.Width - 9, button.Rectangle.Y + button.Rectangle.Height - 12, 12, 12)
        If button.Enabled Then
            g.FillPolygon(Brushes.Black, New Point() {New Point(dropDownRect.X, dropDownRect.Y), New Point(dropDownRect.X + 5, dropDownRect.Y), New Point(dropDownRect.X + 2, dropDownRect.Y + 3)})
        Else
            Using brush As New SolidBrush(Color.FromArgb(166, 166, 166))
                g.FillPolygon(brush, New Point() {New Point(dropDownRect.X, dropDownRect.Y), New Point(dropDownRect.X + 5, dropDownRect.Y), New Point(dropDownRect.X + 2, dropDownRect.Y + 3)})
            End Using
        End If
    End Sub

    Private Sub DrawSeparator(ByVal g As Graphics, ByVal button As ToolBarButton)
        Using pen As New Pen(Color.FromArgb(166, 166, 166))
            ' Draws a vertical line one pixel in from the separator's left edge, inset 2 pixels at
            ' the top and 4 at the bottom.
            g.DrawLine(pen, button.Rectangle.X + 1, button.Rectangle.Y + 2, button.Rectangle.X + 1, button.Rectangle.Bottom - 4)
        End Using
    End Sub
End Class
End Namespace
