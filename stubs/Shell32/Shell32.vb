' Stand-in for the Windows shell's COM types (Shell32: Shell, Folder, FolderItem, ShellLinkObject),
' which are not to be had off Windows. Only what valtaNo's Link.CreateLink calls: the link file
' gets its target and arguments as plain "Path=" and "Arguments=" lines.
Namespace Shell32

    Public Class Shell
        Public Function [NameSpace](ByVal dir As Object) As Folder
            Return New Folder(CStr(dir))
        End Function
    End Class

    Public Class Folder
        Private ReadOnly strDir As String
        Public Sub New(ByVal dir As String)
            strDir = dir
        End Sub
        Public Function Items() As FolderItems
            Return New FolderItems(strDir)
        End Function
    End Class

    Public Class FolderItems
        Private ReadOnly strDir As String
        Public Sub New(ByVal dir As String)
            strDir = dir
        End Sub
        Public Function Item(ByVal name As Object) As FolderItem
            Dim strPath As String = System.IO.Path.Combine(strDir, CStr(name))
            If Not System.IO.File.Exists(strPath) Then Return Nothing
            Return New FolderItem(strPath)
        End Function
    End Class

    Public Class FolderItem
        Private ReadOnly strPath As String
        Public Sub New(ByVal path As String)
            strPath = path
        End Sub
        Public ReadOnly Property GetLink() As Object
            Get
                Return New ShellLinkObject(strPath)
            End Get
        End Property
    End Class

    Public Class ShellLinkObject
        Private ReadOnly strLinkFile As String
        Public Property Path As String = ""
        Public Property Arguments As String = ""
        Public Sub New(ByVal linkFile As String)
            strLinkFile = linkFile
        End Sub
        Public Sub Save()
            System.IO.File.WriteAllText(strLinkFile, "Path=" & Path & vbLf & "Arguments=" & Arguments & vbLf)
        End Sub
    End Class

End Namespace
