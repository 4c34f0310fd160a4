Imports System.Globalization

''' <summary>
''' An owner-drawn list of UI languages, one item per culture name in UserUICultures, each shown
''' under its native name. LanguageChanged is raised whenever the selected language changes, also
''' when PreferredUICulture selects it.
''' </summary>
Public Class LanguageComboBox
    Inherits ComboBox

    Public Event LanguageChanged(ByVal PreferredUICulture As String)

    ''' <summary>
    ''' Bound item: LangValue is the culture name used as the combo's value, LangDisplay the text
    ''' shown for it.
    ''' </summary>
    Public Class LanguageItem
        Private strValue As String
        Public Sub New(ByVal cultureName As String)
            strValue = cultureName
        End Sub
        Public ReadOnly Property LangValue() As String
            Get
                Return strValue
            End Get
        End Property
        Public ReadOnly Property LangDisplay() As String
            Get
                Try
                    ' A name no culture matches throws CultureNotFoundException, which is an
                    ' ArgumentException, and the raw name is shown instead.
                    Return New CultureInfo(strValue).NativeName
                Catch ex As ArgumentException
                    Return strValue
                End Try
            End Get
        End Property
    End Class

    Private strCultures As String() = New String() {}
    Private strPreferred As String

    Public Property UserUICultures() As String()
        Get
            Return strCultures
        End Get
        Set(ByVal Value As String())
            ' DisplayMember and ValueMember are set before DataSource so the binding picks them up
            ' at once; rebinding resets the selection, so the stored preferred culture is applied
            ' again afterwards.
            strCultures = Value
            Dim items As New List(Of LanguageItem)
            For Each strName As String In Value
                items.Add(New LanguageItem(strName))
            Next
            Me.DisplayMember = "LangDisplay"
            Me.ValueMember = "LangValue"
            Me.DataSource = items
            Me.PreferredUICulture = strPreferred
        End Set
    End Property

    ''' <summary>
    ''' Before the list is bound, or while nothing is selected, the getter returns the last value
    ''' set, so a preference given early survives until UserUICultures is filled.
    ''' </summary>
    Public Property PreferredUICulture() As String
        Get
            If Me.SelectedIndex > -1 Then Return CStr(Me.SelectedValue)
            Return strPreferred
        End Get
        Set(ByVal Value As String)
            strPreferred = Value
            If Value Is Nothing OrElse Me.DataSource Is Nothing Then Exit Property
            For i As Integer = 0 To Me.Items.Count - 1
                ' Matching ignores case, so "de-de" selects an item "de-DE"; a value with no match
                ' leaves the selection as it was.
                If String.Compare(CType(Me.Items(i), LanguageItem).LangValue, Value, True) = 0 Then
                    Me.SelectedIndex = i
                    Exit Property
                End If
            Next
        End Set
    End Property

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        ' Skipped for index -1, so an emptied or reset selection raises nothing.
        If Me.SelectedIndex > -1 Then RaiseEvent LanguageChanged(Me.PreferredUICulture)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        ' Index is -1 when the edit area is drawn with nothing selected; only background and focus
        ' rectangle are drawn then. GetItemText follows DisplayMember, so the native name is what
        ' appears.
        If e.Index > -1 Then
            TextRenderer.DrawText(e.Graphics, Me.GetItemText(Me.Items(e.Index)), e.Font, e.Bounds, e.ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
        End If
        e.DrawFocusRectangle()
        MyBase.OnDrawItem(e)
    End Sub

End Class
