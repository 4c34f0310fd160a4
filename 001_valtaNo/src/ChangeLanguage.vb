' Applies localized text from a resource set to a form and everything inside it. The constructor
' loads the resource set for the current UI culture, falling back to the "en" culture, and keeps
' the form it was given. NewLanguage then sets the form's caption and walks its controls
' recursively, their context menus, toolbar buttons and the main menu. Each item looks up
' "<Name>.text", or "<Tag>.tooltipText" for buttons, through SearchResString, and an empty result
' leaves the existing text in place.
Imports System.Resources
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Public Class ChangeLanguage

    ''' <summary>
    ''' Stays Nothing when neither culture could be loaded; every lookup then returns its default
    ''' and NewLanguage does nothing.
    ''' </summary>
    Private rr As Resources.ResourceSet
    Private MyForm As Form


    Public Shared Property BaseName() As String
        Set(ByVal Value As String)
            strBaseName = Value
        End Set
        Get
            Return strBaseName
        End Get
    End Property

    Private Shared strBaseName As String = "valtaNo"


    Sub New(ByVal resources As ResourceManager, Optional ByRef frm As Form = Nothing)

        Try
            ' A failure here moves on to the neutral "en" culture, and a second failure leaves rr
            ' as Nothing.
            rr = resources.GetResourceSet(Thread.CurrentThread.CurrentUICulture, True, True)

        Catch ex As Exception

            Try
                rr = resources.GetResourceSet(New System.Globalization.CultureInfo("en"), True, True)
            Catch ex2 As Exception
                rr = Nothing
            End Try

        End Try
        If Not frm Is Nothing Then MyForm = frm
    End Sub

    ''' <summary>
    ''' Walks every entry and compares keys case-insensitively, so "btnOk.Text" matches a key
    ''' "btnok.text". It returns the first match, or strDefault when nothing matches.
    ''' </summary>
    Public Function SearchResString(ByVal strname As String, _
                                    Optional ByVal strDefault As String = "") As String
        If rr Is Nothing Then
            Return strDefault
        End If
        Dim myRes As Collections.DictionaryEntry
        Dim keyName As String = ""
        Dim myEnum As Collections.IDictionaryEnumerator = rr.GetEnumerator()
        While myEnum.MoveNext
            myRes = myEnum.Current
            keyName = myRes.Key
            If keyName.ToLower = strname.ToLower Then
                Return myRes.Value
            End If
        End While
        Return strDefault
    End Function

    Private Sub EnumControls(ByVal MyControls As Control.ControlCollection)
        Dim c As Control
        Dim nt As String 'new Text
        For Each c In MyControls

            ' Passing "" as the default means a missing key leaves the control's current text
            ' unchanged.
            nt = SearchResString(c.Name & ".text", "")
            If Not nt = "" Then c.Text = nt
            If Not c.ContextMenu Is Nothing Then EnumMenue(c.ContextMenu.MenuItems)
            ' Look for an Object, Not For a specific instance.
            If TypeOf c Is PelleLia.ToolBar Then EnumToolbar(CType(c, PelleLia.ToolBar).Buttons)
            ' The recursion reaches controls inside panels and other containers at any depth.
            EnumControls(c.Controls)
        Next
    End Sub

    Private Sub EnumMenue(ByVal MyMenue As Menu.MenuItemCollection)
        Dim m As PelleLia.MenuItem
        Dim nt As String
        Dim myEnumerator As IEnumerator = MyMenue.GetEnumerator
        Do While myEnumerator.MoveNext
            If TypeOf myEnumerator.Current Is PelleLia.MenuItem Then
                m = CType(myEnumerator.Current, PelleLia.MenuItem)
                If Not m.Name Is Nothing Then
                    nt = SearchResString(m.Name & ".text", "")
                    ' On a single-line If, all three colon-separated statements run only when a
                    ' translation was found.
                    If Not nt = "" Then m.Text = nt : m.OwnerDraw = False : m.OwnerDraw = True
                End If
                EnumMenue(m.MenuItems)
            ElseIf TypeOf myEnumerator.Current Is UltimateMenuItem Then
                Dim tmpMenu As UltimateMenuItem = CType(myEnumerator.Current, UltimateMenuItem)
                If Not tmpMenu.Name Is Nothing Then
                    nt = SearchResString(tmpMenu.Name & ".text", "")
                    If Not nt = "" Then tmpMenu.Text = nt : tmpMenu.OwnerDraw = False : tmpMenu.OwnerDraw = True
                End If
                EnumMenue(tmpMenu.MenuItems)
            End If
        Loop
        myEnumerator = Nothing
    End Sub

    Private Sub EnumToolbar(ByVal MyToolbar As System.Windows.Forms.ToolBar.ToolBarButtonCollection)
        Dim b As ToolBarButton
        Dim nt As String
        For Each b In MyToolbar
            ' Buttons are matched by Tag rather than Name, so a button without a Tag keeps its
            ' tooltip and its drop-down menu is skipped.
            If Not b.Tag Is Nothing Then
                nt = SearchResString(b.Tag & ".tooltipText", "")
                If Not nt = "" Then b.ToolTipText = nt
                If Not b.DropDownMenu Is Nothing Then
                    EnumMenue(b.DropDownMenu.MenuItems)
                End If
            End If
        Next
    End Sub

    Public Sub NewLanguage()
        If rr Is Nothing Then Exit Sub
        Dim myStr As String = SearchResString(MyForm.Name & ".text", "")
        If Not myStr = "" Then MyForm.Text = myStr
        EnumControls(MyForm.Controls)
        If Not MyForm.Menu Is Nothing Then EnumMenue(MyForm.Menu.MenuItems)
    End Sub

End Class
