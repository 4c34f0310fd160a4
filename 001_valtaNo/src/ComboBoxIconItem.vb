''' <summary>
''' Pairs a display string with an optional Icon so an owner-drawn combo box can show both. ToString
''' returns only the text, so controls that fall back to ToString still show the label. The
''' text-only and parameterless constructors leave the icon Nothing.
''' </summary>
Public Class ComboBoxIconItem
    Private _text As String
    Private _image As Icon
    'Public properties
    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property

	Public Property Image() As Icon
		Get
			Return _image
		End Get
		Set(ByVal Value As Icon)
			_image = Value
		End Set
	End Property

    Public Sub New()
 		_text = ""
    End Sub
    Public Sub New(ByVal text As String)
		_text = text
    End Sub
	Public Sub New(ByVal text As String, ByVal image As Icon)
        MyBase.New()
        _text = text
		_image = image
	End Sub
    Public Overrides Function ToString() As String
        ' This is the UI display
        Return _text
    End Function
End Class
