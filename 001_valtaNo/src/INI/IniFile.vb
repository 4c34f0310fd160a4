Imports System.IO

Namespace INI
    ''' <summary>
    ''' A Windows INI file read into sections of keys. With caseSensitive False, section and key
    ''' names match whatever their letter case, as Windows reads them.
    ''' </summary>
    Public Class IniFile
        Private m_keys As New List(Of Key)
        Private m_caseSensitive As Boolean

        Public Sub New(ByVal path As String, ByVal caseSensitive As Boolean)
            m_caseSensitive = caseSensitive
            Dim strSection As String = ""
            For Each strLine As String In File.ReadAllLines(path, System.Text.Encoding.Default)
                strLine = strLine.Trim()
                If strLine.StartsWith("[") AndAlso strLine.EndsWith("]") Then
                    strSection = strLine.Substring(1, strLine.Length - 2).Trim()
                ElseIf strLine.IndexOf("=") > 0 AndAlso Not strLine.StartsWith(";") Then
                    m_keys.Add(New Key(strSection, strLine.Substring(0, strLine.IndexOf("=")).Trim(), strLine.Substring(strLine.IndexOf("=") + 1).Trim()))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing when the section holds no such key.
        ''' </summary>
        Public Function GetKey(ByVal section As String, ByVal name As String) As Key
            For Each k As Key In m_keys
                If String.Compare(k.Section, section, Not m_caseSensitive) = 0 AndAlso String.Compare(k.Name, name, Not m_caseSensitive) = 0 Then Return k
            Next
            Return Nothing
        End Function
    End Class

    Public Class Key
        Public ReadOnly Section As String
        Public ReadOnly Name As String
        Public Value As String

        Public Sub New(ByVal section As String, ByVal name As String, ByVal value As String)
            Me.Section = section
            Me.Name = name
            Me.Value = value
        End Sub
    End Class
End Namespace
