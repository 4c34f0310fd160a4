Imports System.Windows.Forms

Public Class MyMenuFunc
    ''' <summary>
    ''' Mono clicks a context menu's item inside the menu's pointer grab, where a dialog opened by
    ''' the click gets no input; as on Windows, the click runs once the menu has closed.
    ''' </summary>
    Friend Shared Sub ClickAfterMenu(ByVal item As MenuItem, ByVal click As MethodInvoker)
        ' With no owning context menu or no source control, the click runs at once. Otherwise
        ' BeginInvoke queues it on the source control's thread, so it runs after the current menu
        ' handling returns.
        Dim menu As ContextMenu = item.GetContextMenu()
        If menu Is Nothing OrElse menu.SourceControl Is Nothing Then
            click()
        Else
            menu.SourceControl.BeginInvoke(click)
        End If
    End Sub


    ''' <summary>
    ''' Holds the result of the last search, and the searches never clear it. Set ParentItem to
    ''' Nothing before a new search; otherwise the old match stops recursion and is returned again.
    ''' </summary>
    Private GlParent As Windows.Forms.MenuItem = Nothing

    Public Property ParentItem() As Windows.Forms.MenuItem
        Get
            Return GlParent
        End Get
        Set(ByVal Value As Windows.Forms.MenuItem)
            GlParent = Value
        End Set
    End Property


    ''' <summary>
    ''' Depth-first search by exact menu text. Submenus are entered only while nothing has been
    ''' found, and the recursive return value is ignored because the recursion sets GlParent itself.
    ''' Siblings after a match are still compared, so a later item wins: if A's submenu holds the
    ''' match and sibling B has the same text, B is returned.
    ''' </summary>
    Public Function GetParentItem(ByVal MyItemString As String, ByVal MyMenue As Windows.Forms.Menu.MenuItemCollection) As Windows.Forms.MenuItem
        Dim mui As System.Windows.Forms.MenuItem
        For Each mui In MyMenue
            If MyItemString = mui.Text Then
                GlParent = mui
            End If
            If GlParent Is Nothing Then
                GetParentItem(MyItemString, mui.MenuItems)
            End If
        Next
        Return GlParent
    End Function

    ''' <summary>
    ''' Same search, but by MyMenuItem.ID. Plain MenuItems fail the cast and are skipped silently,
    ''' but their submenus are still searched.
    ''' </summary>
    Public Function GetParentItemByID(ByVal MyItemID As String, ByVal MyMenue As Windows.Forms.Menu.MenuItemCollection) As Windows.Forms.MenuItem
        Dim mui As System.Windows.Forms.MenuItem

        For Each mui In MyMenue
            Try
                If MyItemID = CType(mui, MyMenuItem).ID Then
                    GlParent = mui
                End If
            Catch ex As Exception

            End Try
            If GlParent Is Nothing Then
                GetParentItemByID(MyItemID, mui.MenuItems)
            End If
        Next
        Return GlParent
    End Function

End Class


''' <summary>
''' A menu item that carries its own Tag and ID plus an optional handler run on selection; a
''' constructor's OnClick handler is wired up by the base MenuItem.
''' </summary>
Public Class MyMenuItem
    Inherits System.Windows.Forms.MenuItem
    Private _Tag As Object
    Private _ID As String
    Private _OnSelect As EventHandler

    Public Sub New( _
    ByVal Text As String, ByVal Tag As Object)
        MyBase.Text = Text
        _Tag = Tag
    End Sub

    Public Sub New( _
    ByVal Text As String, ByVal Tag As Object, ByVal OnClick As EventHandler)
        MyBase.New(Text, OnClick)
        _Tag = Tag
    End Sub

    Public Sub New( _
    ByVal Text As String, ByVal Tag As Object, _
    ByVal ID As String, ByVal OnClick As EventHandler)
        MyBase.New(Text, OnClick)
        _Tag = Tag
        _ID = ID
    End Sub

    Public Sub New( _
    ByVal Text As String, ByVal Tag As Object, _
    ByVal OnClick As EventHandler, ByVal OnSelect As EventHandler)
        MyBase.New(Text, OnClick)
        _Tag = Tag
        _OnSelect = OnSelect
    End Sub

    Public Sub New(ByVal Text As String, ByVal Tag As Object, ByVal ID As String, ByVal OnClick As EventHandler, ByVal OnSelect As EventHandler)
        MyBase.New(Text, OnClick)
        _Tag = Tag
        _ID = ID
        _OnSelect = OnSelect
    End Sub

    ' Default constuctor to allow inheritance and 
    ' use with the Windows Form designer.
    Public Sub New()
        ' Do nothing.
    End Sub

    ''' <summary>
    ''' Stored in this class's own field, separate from the base menu's Tag.
    ''' </summary>
    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal Value As Object)
            _Tag = Value
        End Set
    End Property

    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property

    ''' <summary>
    ''' The base click, which raises Click, is routed through ClickAfterMenu so that handlers run
    ''' after the menu has closed.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyMenuFunc.ClickAfterMenu(Me, Sub() MyBase.OnClick(e))
    End Sub

    ''' <summary>
    ''' The handler given to a constructor runs before the base raises Select, so it sees the item
    ''' ahead of Select subscribers.
    ''' </summary>
    Protected Overrides Overloads Sub OnSelect(ByVal e As EventArgs)
        If Not _OnSelect Is Nothing Then
            _OnSelect(Me, e)
        End If
        MyBase.OnSelect(e)
    End Sub

End Class
