Imports System.Globalization

''' <summary>
''' Reads the capture date from an image's EXIF data. DateTimeOriginal throws when the image has
''' none. Dispose releases the image.
''' </summary>
Public Class ExifReader
    Implements IDisposable

    Private Const PropertyTagDateTimeOriginal As Integer = &H9003
    Private m_image As Bitmap

    Public Sub New(ByVal image As Bitmap)
        m_image = image
    End Sub

    Public ReadOnly Property DateTimeOriginal() As DateTime
        Get
            Dim strValue As String = System.Text.Encoding.ASCII.GetString(m_image.GetPropertyItem(PropertyTagDateTimeOriginal).Value).TrimEnd(Chr(0))
            Return DateTime.ParseExact(strValue, "yyyy:MM:dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_image Is Nothing Then m_image.Dispose()
        m_image = Nothing
    End Sub

End Class
