Imports System.Drawing.Drawing2D

''' <summary>
''' An owner-drawn menu item with a name, an image and style properties: back colour, a side bar
''' behind the image, the highlight of the selected item (the system's, a preset colour, or a
''' preset gradient) and the fill of a menu bar item.
''' </summary>
Public Class UltimateMenuItem
    Inherits System.Windows.Forms.MenuItem

    Public Enum CheckedMenuStyles
        CheckedItemDefault
        EtchedEdgeAndThreeDIcon
    End Enum
    Public Enum HighLightColorDrawStyle
        DefaultScheme
        Preset
    End Enum
    Public Enum IconStyle
        IconNone
        EtchedEdgeWithYellowFill
    End Enum
    Public Enum MenuBarFillStyles
        NoFill
        FillColor
    End Enum
    Public Enum PreDefinedHighLightColors
        Khaki
        Scene803Color
    End Enum
    Public Enum PreDefinedGrHighLightColors
        BrownWhite
        WinampColors
    End Enum
    Public Enum PreDefinedSideBarGradientColors
        ShineyBlueYellow
        VsNETColors
    End Enum
    Public Enum SideBarDrawStyle
        Standard
        SingleColor
    End Enum

    ''' <summary>
    ''' Width in pixels of the strip on the left of drop-down items that holds the image or check
    ''' mark; measuring, the separator and the text position are all offset by it.
    ''' </summary>
    Private Const SIDEBAR As Integer = 22

    Public Property Image As Image
    ''' <summary>
    ''' Fill of the whole drop-down item, drawn before the side bar and the highlight go on top.
    ''' </summary>
    Public Property BackColor As Color = SystemColors.Menu
    Public Property CheckedMenuItemBackColor As Color = SystemColors.Control
    Public Property CheckedMenuItemBorderColor As Color = SystemColors.ControlDark
    Public Property CheckedMenuItemDisabledBackColor As Color = SystemColors.Control
    Public Property CheckedMenuItemIconShadowColor As Color = Color.Gray
    Public Property CheckedMenuItemStyle As CheckedMenuStyles
    Public Property CheckedMenuItemTickMarkColor As Color = SystemColors.MenuText
    Public Property FillMenuBarItem As Boolean
    Public Property HighLightForeColor As Color = SystemColors.HighlightText
    Public Property HighLightScheme As HighLightColorDrawStyle
    Public Property HiliteGradientColor1 As Color = Color.WhiteSmoke
    Public Property HiliteGradientColor2 As Color = Color.CornflowerBlue
    ''' <summary>
    ''' Direction of the gradient used when HighLightScheme is Preset and PreDefinedHiLiteColors is
    ''' not Khaki.
    ''' </summary>
    Public Property HiLiteGradientStyle As LinearGradientMode
    Public Property IconHiLiteStyle As IconStyle
    Public Property IconShadowColor As Color = Color.Gray
    Public Property MakeCheckedMenuItemIconTransparent As Boolean
    Public Property MakeTransparentIcon As Boolean
    Public Property MenuBarItemBorderColor As Color = Color.Black
    Public Property MenuBarItemFillColor As Color = SystemColors.Menu
    Public Property MenuBarItemFillingStyle As MenuBarFillStyles
    Public Property MenuBarItemGradientColor1 As Color = SystemColors.Menu
    Public Property MenuBarItemGradientColor2 As Color = SystemColors.Menu
    Public Property MenuBarItemGradientStyle As LinearGradientMode
    Public Property PreDefinedHiLiteColors As PreDefinedHighLightColors
    Public Property PreDefinedHiLiteGradientColors As PreDefinedGrHighLightColors
    Public Property PreDefinedSideBarGradientColour As PreDefinedSideBarGradientColors
    Public Property ShowBorderAroundMenuBar As Boolean
    Public Property ShowHiliteOverSideBar As Boolean
    Public Property ShowShadowUnderMenuBar As Boolean
    ''' <summary>
    ''' Direction of the side bar gradient; read only when SideBarStyle is Standard.
    ''' </summary>
    Public Property SideBarGradientStyle As LinearGradientMode
    Public Property SideBarStyle As SideBarDrawStyle

    Public Sub New(ByVal text As String, ByVal name As String, ByVal image As Image, ByVal onClick As EventHandler, ByVal shortcut As Shortcut)
        MyBase.New(text, onClick, shortcut)
        Me.Name = name
        Me.Image = image
        Me.OwnerDraw = True
        ' Mono measures an owner-drawn item through OnMeasureItem only while MeasureItem has a handler.
        AddHandler MeasureItem, Sub(sender As Object, e As MeasureItemEventArgs) Return
    End Sub

    ''' <summary>
    ''' MergeMenu merges clones, so a clone keeps its type, name and image.
    ''' </summary>
    Public Overrides Function CloneMenu() As MenuItem
        ' The click handler is passed as Nothing here; CloneMenu(Me) then copies this item's
        ' MenuItem properties and submenu into the new one, and Name is set again after that.
        Dim item As New UltimateMenuItem(Me.Text, Me.Name, Me.Image, Nothing, Me.Shortcut)
        item.CloneMenu(Me)
        item.Name = Me.Name
        Return item
    End Function

    Private ReadOnly Property IsTopLevel() As Boolean
        Get
            ' Items directly on a MainMenu form the menu bar; items of drop-downs and context
            ' menus are drawn with the side bar.
            Return TypeOf Me.Parent Is MainMenu
        End Get
    End Property

    Private ReadOnly Property ShortcutText() As String
        Get
            If Me.Shortcut = Shortcut.None OrElse Not Me.ShowShortcut Then Return ""
            ' Shortcut values are Keys combinations, so the Keys converter gives text such as
            ' "Ctrl+S".
            Return System.ComponentModel.TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(Me.Shortcut, Keys))
        End Get
    End Property

    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        ' Separators get a small fixed size; their line is drawn in OnDrawItem.
        If Me.Text = "-" Then
            e.ItemHeight = 6
            e.ItemWidth = 4
            Exit Sub
        End If
        ' Four spaces keep a gap between caption and shortcut, measured together. Example: a 60 by
        ' 15 pixel measure gives height Max(20, 19) = 20, and width 60 + 22 + 20 = 102 in a
        ' drop-down or 70 on the menu bar.
        Dim sz As SizeF = e.Graphics.MeasureString(Me.Text & "    " & ShortcutText, SystemInformation.MenuFont)
        e.ItemHeight = Math.Max(20, CInt(sz.Height) + 4)
        e.ItemWidth = If(IsTopLevel, CInt(sz.Width) + 10, CInt(sz.Width) + SIDEBAR + 20)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim g As Graphics = e.Graphics
        Dim r As Rectangle = e.Bounds
        ' HotLight is the state of a menu bar item under the mouse, so bar items count as selected
        ' on hover too.
        Dim selected As Boolean = (e.State And DrawItemState.Selected) > 0 OrElse (e.State And DrawItemState.HotLight) > 0
        Dim fore As Color = If(Me.Enabled, SystemColors.MenuText, SystemColors.GrayText)

        If IsTopLevel Then
            ' Either the fill style or FillMenuBarItem switches to MenuBarItemFillColor; otherwise
            ' the system menu colour is used.
            Using b As Brush = If(MenuBarItemFillingStyle = MenuBarFillStyles.FillColor OrElse FillMenuBarItem, New SolidBrush(MenuBarItemFillColor), New SolidBrush(SystemColors.Menu))
                g.FillRectangle(b, r)
            End Using
            If selected Then
                Using p As New Pen(MenuBarItemBorderColor)
                    ' DrawRectangle covers Width+1 by Height+1 pixels, so one is subtracted to
                    ' keep the border inside the bounds.
                    g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
                End Using
            End If
            TextRenderer.DrawText(g, Me.Text, SystemInformation.MenuFont, r, fore, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            ' Menu bar items end here: no side bar, image, check mark or shortcut.
            Exit Sub
        End If

        Using b As New SolidBrush(BackColor)
            g.FillRectangle(b, r)
        End Using
        Dim side As New Rectangle(r.X, r.Y, SIDEBAR, r.Height)
        ' SingleColor, the only other style, fills the strip with the system control colour.
        If SideBarStyle = SideBarDrawStyle.Standard Then
            Dim c As Color() = SideBarColors()
            Using b As New LinearGradientBrush(side, c(0), c(1), SideBarGradientStyle)
                g.FillRectangle(b, side)
            End Using
        Else
            g.FillRectangle(SystemBrushes.Control, side)
        End If

        If Me.Text = "-" Then
            ' The line starts past the side bar and sits at the vertical middle, e.g. 3 pixels
            ' down in a 6-pixel separator.
            g.DrawLine(SystemPens.ControlDark, r.X + SIDEBAR + 2, r.Y + r.Height \ 2, r.Right - 2, r.Y + r.Height \ 2)
            Exit Sub
        End If

        ' Disabled items get no highlight and keep the gray text even under the mouse.
        If selected AndAlso Me.Enabled Then
            Dim hi As Rectangle = If(ShowHiliteOverSideBar, r, New Rectangle(r.X + SIDEBAR, r.Y, r.Width - SIDEBAR, r.Height))
            ' Shrunk by one pixel so the outline drawn below stays within the bounds.
            hi.Width -= 1 : hi.Height -= 1
            ' HighLightBrush creates a new brush on each call, so it is disposed here.
            Using b As Brush = HighLightBrush(hi)
                g.FillRectangle(b, hi)
            End Using
            g.DrawRectangle(SystemPens.Highlight, hi)
            fore = HighLightForeColor
        End If

        ' 16 by 16 pixels, 3 pixels from the left and vertically centred, e.g. 2 pixels down in a
        ' 20-pixel item.
        Dim icon As New Rectangle(r.X + 3, r.Y + (r.Height - 16) \ 2, 16, 16)
        ' An image takes the place of the check mark, so a checked item with an image shows only
        ' the image.
        If Not Me.Image Is Nothing Then
            If selected AndAlso IconHiLiteStyle = IconStyle.EtchedEdgeWithYellowFill Then
                ' The yellow fill is one pixel larger than the icon and the etched frame two, so
                ' the frame sits around the fill.
                g.FillRectangle(Brushes.LightYellow, Rectangle.Inflate(icon, 1, 1))
                ControlPaint.DrawBorder3D(g, Rectangle.Inflate(icon, 2, 2), Border3DStyle.Etched)
            End If
            g.DrawImage(Me.Image, icon)
        ElseIf Me.Checked Then
            If CheckedMenuItemStyle = CheckedMenuStyles.EtchedEdgeAndThreeDIcon Then
                Using b As New SolidBrush(CheckedMenuItemBackColor)
                    g.FillRectangle(b, icon)
                End Using
                ControlPaint.DrawBorder3D(g, Rectangle.Inflate(icon, 1, 1), Border3DStyle.Etched)
            End If
            ControlPaint.DrawMenuGlyph(g, icon, MenuGlyph.Checkmark)
        End If

        ' Caption and shortcut share one rectangle, starting 6 pixels past the side bar and ending
        ' 6 from the right edge; the caption is aligned left, the shortcut right.
        Dim textRect As New Rectangle(r.X + SIDEBAR + 6, r.Y, r.Width - SIDEBAR - 12, r.Height)
        TextRenderer.DrawText(g, Me.Text, SystemInformation.MenuFont, textRect, fore, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
        TextRenderer.DrawText(g, ShortcutText, SystemInformation.MenuFont, textRect, fore, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
    End Sub

    Private Function HighLightBrush(ByVal r As Rectangle) As Brush
        ' DefaultScheme uses the system highlight colour; with Preset, Khaki is a solid fill and
        ' every other preset the gradient between HiliteGradientColor1 and HiliteGradientColor2.
        If HighLightScheme = HighLightColorDrawStyle.DefaultScheme Then Return New SolidBrush(SystemColors.Highlight)
        Select Case PreDefinedHiLiteColors
            Case PreDefinedHighLightColors.Khaki
                Return New SolidBrush(Color.Khaki)
            Case Else
                Return New LinearGradientBrush(r, HiliteGradientColor1, HiliteGradientColor2, HiLiteGradientStyle)
        End Select
    End Function

    Private Function SideBarColors() As Color()
        ' VsNETColors runs from white to a light gray; any other choice, i.e. ShineyBlueYellow,
        ' from light sky blue to light yellow.
        If PreDefinedSideBarGradientColour = PreDefinedSideBarGradientColors.VsNETColors Then
            Return New Color() {Color.White, Color.FromArgb(212, 208, 200)}
        End If
        Return New Color() {Color.LightSkyBlue, Color.LightYellow}
    End Function

End Class
