' Fills a ListView with file names and gives each item the shell icon of its file. The
' GetFileIcons overloads first add items, either from a folder by patterns, from all files in a
' folder, or by using the items already in the view. GetUniqueFileTypes then rebuilds the shared
' FileTypes array with one sample path per extension, and one per .exe, .ico or .lnk file. Each
' entry gets an image from GetIcon through SHGetFileInfo at position c - 1. ShowAllIcons attaches
' the image lists and sets each item's ImageIndex through FileTypeImageIndex, so it must run after
' those indexes are written. Each item's Tag carries its full path, which both the type scan and
' the per-file lookup read.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

Public Class FileIcons
#Region "Structures and Enums"
    ''' <summary>
    ''' Mirrors the native shell file info record; the two strings are fixed-length inline buffers,
    ''' and Marshal.SizeOf of this layout is passed as the buffer size, so field order and sizes
    ''' must match the native structure.
    ''' </summary>
    Private Structure SHFileInfo
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public szTypeName As String
    End Structure

    Private Enum ItemType
        Directory = 1
        File = 2
    End Enum

    ''' <summary>
    ''' One icon slot: Ext is the lower-case extension with its dot, Filename the lower-case full
    ''' path used to fetch the icon and to match .exe, .ico and .lnk items by path, and ImageIndex
    ''' is the position of its image in the image lists.
    ''' </summary>
    Private Structure typFileType
        Dim Ext As String
        Dim Filename As String
        Dim ImageIndex As Integer
    End Structure

    ''' <summary>
    ''' Shared by the methods below and rebuilt by each GetUniqueFileTypes call; slot 0 is a
    ''' placeholder, real entries start at 1, and entry c gets image c - 1.
    ''' </summary>
    Private FileTypes() As typFileType

    Public Enum IconSize As Integer
        'Size of shell icon.
        Large = 1
        Small = 2
    End Enum
#End Region

#Region "Constants"
    ' Enter the SHGFI_ flags you want in shellinfo call
    Private Const SHGFI_ICON As Int32 = &H100
    Private Const SHGFI_SMALLICON As Int32 = &H1
    ''' <summary>
    ''' Zero, so a large-icon request is SHGFI_ICON alone.
    ''' </summary>
    Private Const SHGFI_LARGEICON As Int32 = &H0
#End Region

#Region "Win Api stuff to collect the icons"
    Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" Alias "SHGetFileInfo" _
    (ByVal pszPath As String, _
     ByVal dwFileAttributes As Integer, _
     ByRef psfi As SHFileInfo, _
     ByVal cbFileInfo As Integer, _
     ByVal uFlags As Integer) As IntPtr

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

#End Region

#Region "Methods"
    Public Function GetFileIcon(ByVal Filename As String, _
                            ByVal ISize As IconSize) As System.Drawing.Icon

        Return GetIcon(Filename, ISize)
    End Function

    ''' <summary>
    ''' Appends items without clearing the view, for files matching each pattern, e.g. {"*.txt",
    ''' "*.exe"}; a file matched by two patterns is added twice. Only the image list for ISize is
    ''' filled and attached.
    ''' </summary>
    Public Sub GetFileIcons(ByVal strPath As String, _
                        ByRef lvwFiles As ListView, _
                        ByVal ISize As IconSize, _
                        ByVal strFileExtensions() As String)

        Dim strPattern As String

        Dim strSearch As String

        Dim iml As New ImageList
        Dim lvi As ListViewItem

        Dim fName As String
        Dim a As Integer
        Dim c As Long

        Dim sizeImage As New Drawing.Size

        ' Scratch list for GetUniqueFileTypes, left unsorted here. Example: a.txt, b.exe, c.txt
        ' give entries 1 .txt (a), 2 .exe (b), 3 .txt (c) and images 0, 1, 2; c.txt still shows
        ' image 0, because the extension lookup returns the first match.
        Dim lbx As New ListBox

        If ISize = IconSize.Small Then
            sizeImage = New Size(16, 16)
            iml.ImageSize = sizeImage
            iml.ColorDepth = ColorDepth.Depth32Bit
        ElseIf ISize = IconSize.Large Then
            sizeImage = New Size(32, 32)
            iml.ImageSize = sizeImage
            iml.ColorDepth = ColorDepth.Depth32Bit
        End If

        For Each strPattern In strFileExtensions

            Dim strFiles() As String = Directory.GetFiles(strPath, strPattern)

            For Each fName In strFiles
                lvi = lvwFiles.Items.Add(Path.GetFileName(fName))
                lvi.Tag = fName
            Next
        Next

        GetUniqueFileTypes(lvwFiles, lbx)

        ' Counts real entries only, since slot 0 is a placeholder; zero means the view has no
        ' items, and then no image list is attached.
        a = UBound(FileTypes)

        If a Then
            'Create icons for each type of files
            For c = 1 To a
                strSearch = FileTypes(c).Filename
                ' Images are added in entry order, so each image's position equals c - 1.
                iml.Images.Add(GetIcon(strSearch, ISize))
                FileTypes(c).ImageIndex = c - 1
            Next
            ShowAllIcons(lvwFiles, iml, ISize)
        End If
    End Sub

    ''' <summary>
    ''' Behaves like the pattern overload with the fixed patterns *.xml and then *.rss.
    ''' </summary>
    Public Sub GetFileIcons(ByVal strPath As String, _
                            ByRef lvwFiles As ListView, _
                            ByVal ISize As IconSize)

        Dim strSearch As String

        Dim iml As New ImageList
        Dim lvi As ListViewItem

        Dim fName As String
        Dim a As Integer
        Dim c As Long

        Dim sizeImage As New Drawing.Size

        Dim lbx As New ListBox

        If ISize = IconSize.Small Then
            sizeImage = New Size(16, 16)
            iml.ImageSize = sizeImage
            iml.ColorDepth = ColorDepth.Depth32Bit
        ElseIf ISize = IconSize.Large Then
            sizeImage = New Size(32, 32)
            iml.ImageSize = sizeImage
            iml.ColorDepth = ColorDepth.Depth32Bit
        End If

        Dim strFiles As String() = Directory.GetFiles(strPath, "*.xml")

        For Each fName In strFiles
            lvi = lvwFiles.Items.Add(Path.GetFileName(fName))
            lvi.Tag = fName
        Next

        Dim rssFiles As String() = Directory.GetFiles(strPath, "*.rss")

        For Each fName In rssFiles
            lvi = lvwFiles.Items.Add(Path.GetFileName(fName))
            lvi.Tag = fName
        Next

        GetUniqueFileTypes(lvwFiles, lbx)

        a = UBound(FileTypes)

        If a Then
            'Create icons for each type of files
            For c = 1 To a
                strSearch = FileTypes(c).Filename
                iml.Images.Add(GetIcon(strSearch, ISize))
                FileTypes(c).ImageIndex = c - 1
            Next
            ShowAllIcons(lvwFiles, iml, ISize)
        End If
    End Sub

    ''' <summary>
    ''' Lists every file in the folder and builds small and large image lists in step, so one
    ''' ImageIndex is valid in every view mode.
    ''' </summary>
    Public Sub GetFileIcons(ByVal strPath As String, _
                            ByRef lvwFiles As ListView)

        Dim strSearch As String

        ' I use two image lists. 
        'One for small icons and one for big icons.
        Dim imlS As New ImageList
        Dim imlL As New ImageList
        Dim lvi As ListViewItem

        Dim lbx As New ListBox
        ' Sorting groups the "ext,path" entries by extension. Example: a.txt, b.exe, c.txt sort to
        ' .exe (b), .txt (a), .txt (c), so FileTypes gets 1 .exe with image 0 and 2 .txt with
        ' image 1, and c.txt is merged into the .txt entry.
        lbx.Sorted = True

        Dim fName As String
        Dim a As Integer
        Dim c As Long

        With imlS
            .ImageSize = New Size(16, 16)
            imlL.ImageSize = New Size(32, 32)
            imlS.ColorDepth = ColorDepth.Depth32Bit
            imlL.ColorDepth = ColorDepth.Depth32Bit
        End With

        Dim strFiles As String() = Directory.GetFiles(strPath)

        For Each fName In strFiles
            lvi = lvwFiles.Items.Add(Path.GetFileName(fName))
            lvi.Tag = fName
        Next

        GetUniqueFileTypes(lvwFiles, lbx)

        a = UBound(FileTypes)

        If Not a = 0 Then
            'Create icons for each type of files
            For c = 1 To a
                strSearch = FileTypes(c).Filename
                imlS.Images.Add(GetIcon(strSearch, IconSize.Small))
                imlL.Images.Add(GetIcon(strSearch, IconSize.Large))
                FileTypes(c).ImageIndex = c - 1
            Next
            ShowAllIcons(lvwFiles, imlS, imlL)
        End If
    End Sub

    ''' <summary>
    ''' Works on the items already in the view, so each Tag must hold that item's full path; it is
    ''' lower-cased into FileTypes, given through Filename to SHGetFileInfo, and compared by
    ''' FileTypeImageIndex.
    ''' </summary>
    Public Sub GetFileIcons(ByRef lvwFiles As ListView)

        Dim strSearch As String

        ' I use two image lists. 
        'One for small icons and one for big icons.
        Dim imlS As New ImageList
        Dim imlL As New ImageList
        Dim lbx As New ListBox

        Dim a As Integer
        Dim c As Long

        lbx.Sorted = True

        With imlS
            .ImageSize = New Size(16, 16)
            imlL.ImageSize = New Size(32, 32)
            imlS.ColorDepth = ColorDepth.Depth32Bit
            imlL.ColorDepth = ColorDepth.Depth32Bit
        End With

        GetUniqueFileTypes(lvwFiles, lbx)

        a = UBound(FileTypes)

        If Not a = 0 Then
            'Create icons for each type of files
            For c = 1 To a
                strSearch = FileTypes(c).Filename
                imlS.Images.Add(GetIcon(strSearch, IconSize.Small))
                imlL.Images.Add(GetIcon(strSearch, IconSize.Large))
                FileTypes(c).ImageIndex = c - 1
            Next
            ShowAllIcons(lvwFiles, imlS, imlL)
        End If
    End Sub

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Each list box entry reads "ext,path" in lower case, split at its first comma, so a path
    ''' may hold commas. Only neighbouring entries with the same extension are merged. Without
    ''' sorting, one extension can end up with several entries.
    ''' </summary>
    Private Sub GetUniqueFileTypes(ByRef lvw As ListView, ByRef lst As ListBox)

        Dim i As Integer, j As Integer
        Dim a As Object
        Dim strLast As String = "***"

        lst.Items.Clear()
        ' Resets the shared array to the lone placeholder slot, dropping the entries of earlier
        ' calls.
        ReDim FileTypes(0)

        For Each lvi As ListViewItem In lvw.Items
            ' The item text supplies the extension and the Tag supplies the path.
            lst.Items.Add(LCase(Path.GetExtension(lvi.Text)) & "," & LCase(lvi.Tag))
        Next

        With lst
            For i = 0 To .Items.Count - 1

                a = Split(LCase(.Items(i)), ",", 2)

                ' These types get one entry per file, since each such file can carry its own icon
                ' rather than one shared by its type.
                If a(0) = ".exe" Or a(0) = ".ico" Or a(0) = ".lnk" Then
                    j = UBound(FileTypes) + 1
                    ReDim Preserve FileTypes(j)

                    FileTypes(j).Ext = CStr(a(0))
                    FileTypes(j).Filename = CStr(a(1))
                    strLast = CStr(a(0))
                Else
                    ' Same extension as the previous entry, so nothing is added and the earlier
                    ' path stands for the whole run.
                    If a(0) = strLast Then

                    Else
                        j = UBound(FileTypes) + 1
                        ReDim Preserve FileTypes(j)

                        FileTypes(j).Ext = CStr(a(0))
                        FileTypes(j).Filename = CStr(a(1))
                        strLast = CStr(a(0))
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Attaches iml only as the list for ISize, then sets each item's ImageIndex, which refers into
    ''' that list.
    ''' </summary>
    Private Sub ShowAllIcons(ByRef lvw As ListView, ByVal iml As ImageList, _
                             ByVal ISize As IconSize)

        Dim strExt, strLast As String, imgIndex As Integer

        With lvw
            If ISize = IconSize.Large Then
                .LargeImageList = iml
            ElseIf ISize = IconSize.Small Then
                .SmallImageList = iml
            End If

            For Each lvi As ListViewItem In .Items
                strExt = Path.GetExtension(LCase(lvi.Text))
                If strExt = ".exe" Or strExt = ".ico" Or strExt = ".lnk" Then
                    ' Looked up by the Tag path, which equals the lower-cased Filename stored for
                    ' this file.
                    imgIndex = FileTypeImageIndex(CStr(lvi.Tag), "file")
                    lvi.ImageIndex = imgIndex
                    ' The next item of another type looks its index up again.
                    strLast = strExt
                Else

                    ' Consecutive items with the same extension reuse the previous index without a
                    ' new search.
                    If strExt = strLast Then
                        lvi.ImageIndex = imgIndex
                    Else
                        imgIndex = FileTypeImageIndex(strExt, "ext")
                        lvi.ImageIndex = imgIndex
                    End If
                    strLast = strExt
                End If
            Next
        End With
    End Sub

    Private Sub ShowAllIcons(ByRef lvw As ListView, ByVal imlS As ImageList, _
                             ByVal imlL As ImageList)

        ' A statement that raises an error is skipped, and execution continues with the next one.
        On Error Resume Next

        Dim strExt, strLast As String, imgIndex As Integer

        With lvw
            .LargeImageList = imlL
            .SmallImageList = imlS
            For Each lvi As ListViewItem In .Items
                strExt = Path.GetExtension(LCase(lvi.Text))
                If strExt = ".exe" Or strExt = ".ico" Or strExt = ".lnk" Then
                    imgIndex = FileTypeImageIndex(CStr(lvi.Tag), "file")
                    lvi.ImageIndex = imgIndex
                    ' The next item of another type looks its index up again.
                    strLast = strExt
                Else
                    If strExt = strLast Then
                        lvi.ImageIndex = imgIndex
                    Else
                        imgIndex = FileTypeImageIndex(strExt, "ext")
                        lvi.ImageIndex = imgIndex
                    End If
                    strLast = strExt
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Scans FileTypes in order and returns the first match's ImageIndex, comparing
    ''' case-insensitively; "file" matches the full path and "ext" matches the extension.
    ''' </summary>
    Private Function FileTypeImageIndex(ByVal strSearch As String, _
                                        ByVal SearchType As String) As Integer

        Dim i As Integer

        If SearchType = "file" Then
            For i = LBound(FileTypes, 1) To UBound(FileTypes, 1)
                If LCase(strSearch) = LCase(FileTypes(i).Filename) Then
                    FileTypeImageIndex = FileTypes(i).ImageIndex
                    Exit Function
                End If
            Next
        ElseIf SearchType = "ext" Then
            ' Slot 0 is skipped: its empty Ext would match a file without an extension.
            For i = LBound(FileTypes, 1) + 1 To UBound(FileTypes, 1)
                If LCase(strSearch) = LCase(FileTypes(i).Ext) Then
                    FileTypeImageIndex = FileTypes(i).ImageIndex
                    Exit Function
                End If
            Next
        End If

        ' Reached when nothing matches or SearchType is neither value; -1 leaves the item without
        ' an image.
        FileTypeImageIndex = -1
    End Function

    ''' <summary>
    ''' The returned Icon is a copy; the handle that SHGetFileInfo put in hIcon is destroyed.
    ''' </summary>
    Private Function GetIcon(ByVal Filename As String, ByVal iSize As IconSize) As System.Drawing.Icon
        Dim ico As System.Drawing.Icon
        Dim hImg As IntPtr
        Dim shfi As New SHFileInfo

        ' With zero attributes and no flag to use them, the shell reads the given path itself, so
        ' Filename should name an existing file.
        If iSize = IconSize.Small Then
            hImg = SHGetFileInfo(Filename, 0, shfi, _
                                 Marshal.SizeOf(shfi), _
                                 SHGFI_ICON Or SHGFI_SMALLICON)
        ElseIf iSize = IconSize.Large Then
            ' Large request; SHGFI_LARGEICON is zero, so it is left out of the flags.
            hImg = SHGetFileInfo(Filename, 0, shfi, _
                                 Marshal.SizeOf(shfi), _
                                 SHGFI_ICON)
        End If

        ' The icon comes from shfi.hIcon, which the call above fills.
        ico = CType(System.Drawing.Icon.FromHandle(shfi.hIcon).Clone(), System.Drawing.Icon)
        DestroyIcon(shfi.hIcon)

        Return (ico)
    End Function
#End Region

End Class
