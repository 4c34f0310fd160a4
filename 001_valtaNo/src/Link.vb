Imports System.IO
Imports Shell32

Public Class Link
    ''' <summary>
    ''' Writes an empty file at LinkFile so the Shell folder lists it as an item, then turns that
    ''' item into a shortcut to TargetFile with optional arguments and saves it. Any exception, such
    ''' as a missing folder, gives False.
    ''' </summary>
    Public Shared Function CreateLink(ByVal TargetFile As String, ByVal LinkFile As String, Optional ByVal Parameter As String = "") As Boolean
        Try
            Dim dstOrdner As Shell32.Folder
            Dim Link As Shell32.ShellLinkObject
            Dim shell As Shell32.Shell

            shell = New Shell32.Shell
            Dim s As StreamWriter = New StreamWriter(LinkFile)
            Dim Pfad As String = Path.GetDirectoryName(LinkFile)
            Dim Name As String = Path.GetFileName(LinkFile)
            s.Close()
            dstOrdner = shell.NameSpace(Pfad)
            Link = CType(dstOrdner.Items.Item(Name).GetLink, ShellLinkObject)
            With Link
                If Parameter <> "" Then .Arguments = Parameter
                .Path = TargetFile
                .Save()
            End With
            Link = Nothing
            dstOrdner = Nothing
            shell = Nothing

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

End Class
