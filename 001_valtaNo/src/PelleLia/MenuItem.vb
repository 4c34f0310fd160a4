' Owner-drawn Windows Forms menu item that paints its own background, icon or check mark, caption
' and shortcut text. Every constructor sets OwnerDraw, so the framework calls OnMeasureItem to
' size the item and then OnDrawItem to paint it. OnMeasureItem refreshes _shortcuttext from the
' Shortcut key, and OnDrawItem later paints that same text. Both methods treat a caption of "-" as
' a separator. Both also check whether Parent is the main menu to choose between the top-level bar
' layout and the drop-down layout.
Imports System.ComponentModel
Imports System.Drawing.Text

Namespace PelleLia
	Public Class MenuItem
		Inherits System.Windows.Forms.MenuItem
		''' <summary>
		''' Fills the caption area of drop-down items, to the right of the 21-pixel gutter painted
		''' in DrawBackground.
		''' </summary>
		Private bgcolor As System.Drawing.Color = SystemColors.ControlLightLight
		''' <summary>
		''' Fills the left gutter of drop-down items and the background of a selected top-level
		''' item.
		''' </summary>
		Private ibgcolor As System.Drawing.Color = SystemColors.ControlLight
		''' <summary>
		''' Horizontal offset of caption text from the left edge in drop-down items, just past the
		''' 21-pixel gutter.
		''' </summary>
		Const TEXTSTART As Integer = 24
		Private _shortcuttext As String = ""
		Private stringformat As New StringFormat
		Private _icon As System.Drawing.Bitmap = Nothing
		''' <summary>
		''' Kept separately from the base Text; every constructor that takes a caption copies it
		''' here.
		''' </summary>
		Private _Name As String

		Public Property Name() As String
			Get
				Return _Name
			End Get
			Set(ByVal Value As String)
				_Name = Value
			End Set
		End Property

		Public Sub New()
			MyBase.new()
			Me.OwnerDraw = True
		End Sub

		Public Sub New(ByVal name As String, ByVal handler As System.EventHandler, ByVal Shortcut As System.Windows.Forms.Shortcut)
			MyBase.new(name, handler)
			Me.OwnerDraw = True
			Me.Shortcut = Shortcut
			_Name = name
		End Sub

		Public Sub New(ByVal name As String, ByVal Icon As System.Drawing.Icon)
			MyBase.new(name)
			' The icon is turned into a bitmap once at construction, because the Icon property and
			' DrawIcon work with images.
			_icon = Icon.ToBitmap
			Me.OwnerDraw = True
			_Name = name
		End Sub

		Public Sub New(ByVal name As String, ByVal Icon As System.Drawing.Icon, ByVal handler As System.EventHandler)
			MyBase.new(name, handler)
			_icon = Icon.ToBitmap
			Me.OwnerDraw = True
			_Name = name
		End Sub

		Public Sub New(ByVal name As String, ByVal icon As System.Drawing.Bitmap, ByVal handler As System.EventHandler)
			MyBase.new(name, handler)
			_icon = icon
			Me.OwnerDraw = True
			_Name = name
		End Sub

		Public Sub New(ByVal name As String, ByVal handler As System.EventHandler)
			MyBase.new(name, handler)
			Me.OwnerDraw = True
			_Name = name
		End Sub

		Public Sub New(ByVal name As String)
			MyBase.new(name)
			Me.OwnerDraw = True
			_Name = name
		End Sub

		Public Sub New(ByVal name As String, ByVal icon As System.Drawing.Bitmap)
			MyBase.new(name)
			_icon = icon
			Me.OwnerDraw = True
			_Name = name
		End Sub

		Public Sub New(ByVal name As String, ByVal items() As MenuItem)
			MyBase.new(name, items)
			Me.OwnerDraw = True
			_Name = name
		End Sub

		Public Property ShortcutText() As String
			Get
				Return _shortcuttext
			End Get
			Set(ByVal Value As String)
				_shortcuttext = Value
			End Set
		End Property

		Public Property Icon() As System.Drawing.Bitmap
			Get
				Return _icon
			End Get
			Set(ByVal Value As System.Drawing.Bitmap)
				_icon = Value
			End Set
		End Property

		Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
			MyBase.OnMeasureItem(e)
			Dim width As Integer

			' Shortcut is an enum, so Nothing means Shortcut.None; an explicit key combination
			' overrides any text assigned through ShortcutText.
			If Shortcut <> Nothing Then
				Dim sc As Keys = Shortcut
				' The Keys type converter formats the combination for display, e.g. Shortcut.CtrlS
				' becomes "Ctrl+S".
				_shortcuttext = TypeDescriptor.GetConverter(sc.GetType).ConvertToString(sc)
			End If

			' Separators get a fixed 8-pixel height and skip text measurement; DrawSeparator draws
			' its line at their vertical middle.
			If Me.Text = "-" Then
				e.ItemHeight = 8
				e.ItemWidth = 4
				Exit Sub
			End If

			' Caption and shortcut widths are added together so that both fit on one row.
			width = e.Graphics.MeasureString(Me.Text, SystemInformation.MenuFont).Width
			shortcuttextwidth = e.Graphics.MeasureString(_shortcuttext, SystemInformation.MenuFont).Width
			width += shortcuttextwidth
			e.ItemHeight = 22

			' Items on a context menu have no main menu, so GetMainMenu gives Nothing and they
			' take the drop-down branch.
			If Me.Parent Is Me.Parent.GetMainMenu Then
				e.ItemWidth = width - 5
			Else
				' Drop-down items are at least 160 pixels wide: a 60-pixel caption plus a 40-pixel
				' shortcut gives max(160, 115) = 160.
				e.ItemWidth = Math.Max(160, width + 15)
			End If
		End Sub

		Protected Overrides Sub OnSelect(ByVal e As System.EventArgs)
			MyBase.OnSelect(e)
		End Sub

		Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
			' The base handler, which raises Click, runs only when ClickAfterMenu invokes the
			' lambda passed here.
			MyMenuFunc.ClickAfterMenu(Me, Sub() MyBase.OnClick(e))
		End Sub

		Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
			MyBase.OnDrawItem(e)

			Dim g As Graphics = e.Graphics
			Dim r As Rectangle = e.Bounds
			' The state is a flags value, so the selected bit is masked out instead of being
			' compared for equality.
			Dim selected As Boolean = (e.State And DrawItemState.Selected) > 0
			Dim toplevel As Boolean = (Me.Parent Is Me.Parent.GetMainMenu)
			Dim hasicon As Boolean = (Not Me.Icon Is Nothing)

			' The background must be painted first, because the icon, check mark and text are
			' drawn over it.
			DrawBackground(g, r, e.State, toplevel, hasicon)
			If hasicon Then
				Me.DrawIcon(g, Me.Icon, r, selected, Me.Enabled, Me.Checked)
			Else
				If Me.Checked Then Me.DrawCheckmark(g, r, selected)
			End If

			If Me.Text = "-" Then
				Me.DrawSeparator(g, r)
			Else
				Me.DrawMenuText(g, r, Me.Text, _shortcuttext, Me.Enabled, toplevel, e.State)
			End If
		End Sub

		Private Sub DrawCheckmark(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal selected As Boolean)
			ControlPaint.DrawMenuGlyph(g, New Rectangle(bounds.X + 2, bounds.Y + 2, 14, 14), MenuGlyph.Checkmark)
			g.DrawRectangle(New Pen(Style.BorderColor), bounds.X + 1, bounds.Y + 1, 15, 15)
		End Sub

		Private Sub DrawIcon(ByVal g As Graphics, ByVal icon As Image, ByVal bounds As Rectangle, ByVal selected As Boolean, ByVal enabled As Boolean, ByVal ischecked As Boolean)
			If enabled Then
				If selected Then
					' When the item is selected, a black greyed copy is drawn first and the real
					' image is drawn two pixels right and one down, so the icon looks raised.
					ControlPaint.DrawImageDisabled(g, icon, bounds.Left + 2, bounds.Top + 2, Color.Black)
					g.DrawImage(icon, bounds.Left + 4, bounds.Top + 3, icon.Width, icon.Height)
				Else
					g.DrawImage(icon, bounds.Left + 3, bounds.Top + 2, icon.Width, icon.Height)
				End If
			Else
				ControlPaint.DrawImageDisabled(g, icon, bounds.Left + 2, bounds.Top + 2, SystemColors.HighlightText)
			End If
		End Sub

		Private Sub DrawSeparator(ByVal g As Graphics, ByVal bounds As Rectangle)
			Dim y As Integer
			' With bounds.Height at 8, as set for separators, y is bounds.Y + 4. The "/" operator
			' gives a Double that is rounded back to Integer.
			y = bounds.Y + (bounds.Height / 2)
			' The line starts past the small-icon width plus 7 pixels, so it stays clear of the
			' icon gutter.
			g.DrawLine(New Pen(SystemColors.ControlDark), bounds.X + SystemInformation.SmallIconSize.Width + 7, y, bounds.X + bounds.Width - 2, y)
		End Sub

		Private shortcuttextwidth As Integer


		Private Sub DrawBackground(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal state As DrawItemState, ByVal toplevel As Boolean, ByVal hasicon As Boolean)
			Dim selected As Boolean = (state And DrawItemState.Selected) > 0
			' Hot-lit and selected items share one highlight path, but only a selected top-level
			' item gets the flat raised border open at the bottom.
			If selected Or (state And DrawItemState.HotLight) > 0 Then
				If toplevel And selected Then
					g.FillRectangle(New SolidBrush(Me.ibgcolor), bounds)
					ControlPaint.DrawBorder3D(g, bounds.Left, bounds.Top, bounds.Width, bounds.Height, Border3DStyle.Flat, Border3DSide.Right Or Border3DSide.Top Or Border3DSide.Left)
				Else
					g.FillRectangle(New SolidBrush(Style.BackColor), bounds)
					g.DrawRectangle(New Pen(Style.BorderColor), bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1)
				End If
			Else
				If Not toplevel Then
					g.FillRectangle(New SolidBrush(Me.ibgcolor), bounds)
					' Rectangle is a structure passed ByVal, so narrowing it here leaves the
					' 21-pixel gutter in ibgcolor without changing the caller's bounds.
					bounds.X += 21
					bounds.Width -= 21

					g.FillRectangle(New SolidBrush(bgcolor), bounds)
				Else
					g.FillRectangle(SystemBrushes.Control, bounds)
				End If
			End If
		End Sub

		Private Sub DrawMenuText(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal shortcut As String, ByVal enabled As Boolean, ByVal toplevel As Boolean, ByVal state As DrawItemState)

			Dim brush As Brush
			Dim ix As Integer, iy As Integer
			Dim width As Integer, shortcutwidth As Integer
			Dim stringformat As New StringFormat

			' The mnemonic underline is shown only when no state flag is set; any flag, such as
			' Selected or NoAccelerator, hides it.
			If state <> DrawItemState.None Then
				stringformat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Hide
			Else
				stringformat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
			End If

			width = g.MeasureString(text, SystemInformation.MenuFont).Width
			shortcutwidth = g.MeasureString(shortcut, SystemInformation.MenuFont).Width

			If toplevel Then
				' Top-level captions are centred: bounds 50 wide with text 30 wide gives ix = Left
				' + 10.
				ix = bounds.Left + (bounds.Width - width) / 2
			Else
				ix = bounds.Left + MenuItem.TEXTSTART
			End If

			iy = bounds.Top + 2

			If toplevel = False Then
				iy += 2
			End If

			brush = Nothing
			If enabled = False Then
				brush = New SolidBrush(Color.FromArgb(120, SystemColors.MenuText))
			Else
				brush = New SolidBrush(SystemColors.MenuText)
			End If

			g.DrawString(text, SystemInformation.MenuFont, brush, ix, iy, stringformat)
			' The shortcut is right-aligned 10 pixels in from the item's right edge.
			g.DrawString(shortcut, SystemInformation.MenuFont, brush, bounds.Right - shortcutwidth - 10, bounds.Top + 2, stringformat)
			brush.Dispose()
		End Sub
	End Class
End Namespace
