Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Security
Imports System.Reflection
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class DivFunctions

#Region "Declarations "

    ''' <summary>
    ''' MAX_PATH sizes GetRelativePath's output buffer; the two attributes tell PathRelativePathTo
    ''' whether each end is a folder or a file.
    ''' </summary>
    Private Const MAX_PATH As Integer = 260
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    ''' <summary>
    ''' Same layout as the Win32 POINT that GetCursorPos fills with screen coordinates.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Declare Function GetCursorPos Lib "user32.dll" (ByRef lpPoint As POINTAPI) As Integer

    'API-Declarations
    Private Declare Function PathRelativePathTo Lib "shlwapi.dll" Alias "PathRelativePathToA" (ByVal pszPath As String, _
        ByVal pszFrom As String, ByVal dwAttrFrom As Integer, ByVal pszTo As String, ByVal dwAttrTo As Integer) As Integer

#End Region


    ''' <summary>
    ''' strName must be the full manifest resource name, as listed by GetListOfEmbeddedResources.
    ''' Any failure shows a message box, writes to the error log and leaves the result as Nothing.
    ''' </summary>
    Public Shared Function GetEmbeddedIcon(ByVal strName As String) As Icon
        Try
            GetEmbeddedIcon = _
               New Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream(strName))
        Catch E As Exception
            MsgBox("Unable to load icon:" & vbCrLf & strName & vbCrLf & _
                  vbCrLf & "Details:" & vbCrLf & E.ToString(), _
                  MsgBoxStyle.Critical, "Error")
            valtaNo.ErrorLog.WriteDLLError = E.ToString
        End Try
    End Function

    ''' <summary>
    ''' Works like GetEmbeddedIcon, but reads the resource from the given assembly instead of the
    ''' executing one.
    ''' </summary>
    Public Shared Function GetEmbeddedIconFromAssembly(ByVal strName As String, ByVal myAss As Assembly) As Icon
        Try
            GetEmbeddedIconFromAssembly = _
               New Icon(myAss.GetManifestResourceStream(strName))
        Catch E As Exception
            MsgBox("Unable to load icon:" & vbCrLf & strName & vbCrLf & _
                  vbCrLf & "Details:" & vbCrLf & E.ToString(), _
                  MsgBoxStyle.Critical, "Error")
            valtaNo.ErrorLog.WriteDLLError = E.ToString
        End Try
    End Function

    ''' <summary>
    ''' Prefixes the icon name with the executing assembly's simple name, which is the text before
    ''' the first comma of its full name: a full name of "App, Version=…" and "x.ico" give
    ''' "App.x.ico". Errors are handled as in GetEmbeddedIcon.
    ''' </summary>
    Public Shared Function GetvaltaNoIcon(ByVal strIconName As String) As Icon
        Dim objEmbeddedIcon() As String
        Try
            objEmbeddedIcon = Assembly.GetExecutingAssembly().FullName.Split(New [Char]() {","c})
            GetvaltaNoIcon = _
               New Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream(objEmbeddedIcon(0) & "." & strIconName))
        Catch E As Exception
            MsgBox("Unable to load icon:" & vbCrLf & strIconName & vbCrLf & _
                  vbCrLf & "Details:" & vbCrLf & E.ToString(), _
                  MsgBoxStyle.Critical, "Error")
            valtaNo.ErrorLog.WriteDLLError = E.ToString
        End Try
    End Function

    ' Returns a list of names (array of strings) for all the embedded 
    ' resources in the given assembly.
    Public Shared Function GetListOfEmbeddedResources(ByVal myAss As Assembly) As Array
        Return myAss.GetManifestResourceNames()
    End Function

    Public Shared Function GetListOfvaltaNoResources() As Array
        Return Assembly.GetExecutingAssembly.GetManifestResourceNames()
    End Function

    ''' <summary>
    ''' Looks the key up case-insensitively in .resources files in the startup folder under
    ''' ChangeLanguage.BaseName, so the current UI culture picks the language file. A missing, empty
    ''' or unreadable entry yields strDefault. Each call builds a new manager and releases its files
    ''' in Finally.
    ''' </summary>
    Public Shared Function SearchResString(ByVal strname As String, Optional ByVal strDefault As String = "") As String
        Dim resManager As System.Resources.ResourceManager
        resManager = System.Resources.ResourceManager.CreateFileBasedResourceManager(ChangeLanguage.BaseName, Application.StartupPath, Nothing)
        Try
            resManager.IgnoreCase = True
            Dim strValue As String
            strValue = resManager.GetString(strname)
            If strValue = "" Then
                strValue = strDefault
            End If
            Return strValue
        Catch ex As Exception
            Return strDefault
        Finally
            resManager.ReleaseAllResources()
        End Try
        resManager = Nothing
    End Function

    ''' <summary>
    ''' The position is in screen coordinates, not relative to any form.
    ''' </summary>
    Public Shared Function GetMousePos() As Point
        Dim udtCoord As POINTAPI
        Dim disCoord As Point
        GetCursorPos(udtCoord)
        disCoord.X = udtCoord.x
        disCoord.Y = udtCoord.y
        Return disCoord
    End Function

#Region " Verschlüsselung "
    ''' <summary>
    ''' The cipher is XOR-based, so passing the result through again with the same password restores
    ''' the original text; an empty text gives "".
    ''' </summary>
    Public Shared Function VernamCode(ByVal sOriginal As String, ByVal sPassword As String) As String
        Dim sEncrypted As String = ""
        Dim i As Long
        Dim j As Long
        Dim c1 As Byte
        Dim c2 As Byte
        ' Extends the password by repeating its own characters until it is as long as the text:
        ' password "ab" with a five-character text gives the key "ababa". Because the password
        ' grows on every pass, i only walks its start and never wraps.
        i = 1
        For j = Len(sPassword) + 1 To Len(sOriginal)
            sPassword = sPassword & Mid(sPassword, i, 1)
            i = i + 1
            If i > Len(sPassword) Then i = 1
        Next

        ' Each character code is XORed with the key character at the same position. A code above
        ' 255 from Asc does not fit into a Byte and raises an overflow.
        For j = 1 To Len(sOriginal)
            c1 = Asc(Mid(sOriginal, j, 1))
            c2 = Asc(Mid(sPassword, j, 1))
            sEncrypted = sEncrypted & Chr(c1 Xor c2)
        Next

        VernamCode = sEncrypted
    End Function

#End Region


    Public Shared Function GetRelativePath(ByVal sBaseFolder As String, ByVal sDirOrPath As String, Optional ByVal bIsFile As Boolean = True) As String

        'Dir to: with file-attr: set bIsFile=False

        'Examples:

        '1:

        'sBaseFolder =  C:\dirA

        '  sDirOrPath =  C:\dirB

        ' → Result=  ..\dirB\

        '2:

        'sBaseFolder =  C:\dirA

        '  sDirOrPath =  C:\dirA\fileB

        ' → Result=  fileB

        '3

        'sBaseFolder =  C:\dirA

        '  sDirOrPath =  C:\dirA\dirB\fileC

        ' → Result=  dirB\fileC

        Dim sPath As String = Space(MAX_PATH)
        ' sPath is the space-filled buffer the API writes into. A zero return, as for paths with
        ' no common root, yields "".
        If PathRelativePathTo(sPath, sBaseFolder, FILE_ATTRIBUTE_DIRECTORY, sDirOrPath, IIf(bIsFile, FILE_ATTRIBUTE_NORMAL, FILE_ATTRIBUTE_DIRECTORY)) Then
            ' The API marks targets inside the base folder with a leading ".\"; it is dropped so
            ' that example 2 reads fileB rather than .\fileB.
            If sPath.IndexOf(".\") = 0 Then
                sPath = sPath.Substring(2)
            End If
            ' Cuts the text at the API's terminating null, which drops the trailing spaces of the
            ' MAX_PATH buffer.
            sPath = sPath.Substring(0, sPath.IndexOf(vbNullChar))
        Else
            sPath = ""
        End If

        Return sPath

    End Function

    ''' <summary>
    ''' Returns the file's MD5 as 32 uppercase hex digits with the dashes removed (bytes 0A FF
    ''' become "0AFF"). Returns "" when the file is missing or cannot be read.
    ''' </summary>
    Public Shared Function GetMD5Hash(ByVal pathName As String) As String

        If Not File.Exists(pathName) Then
            Return ""
        End If

        Dim strResult As String = ""
        Dim strHash As String = ""
        Dim fs As FileStream = Nothing
        Dim md5 As New MD5CryptoServiceProvider()
        Dim arrbHash() As Byte
        Try
            fs = New FileStream(pathName, FileMode.Open, FileAccess.Read)
            arrbHash = md5.ComputeHash(fs)
            strHash = BitConverter.ToString(arrbHash)
            strHash = strHash.Replace("-", "")
            strResult = strHash
        Catch ex As Exception
        Finally
            ' The stream is closed whether or not hashing succeeded.
            If Not fs Is Nothing Then fs.Close()
        End Try
        Return strResult
    End Function

    ''' <summary>
    ''' Encrypts msg with a freshly generated RSA key pair using PKCS#1 v1.5 padding and stores the
    ''' bytes under HKEY_CURRENT_USER as value Benutzername. Key receives the pair as XML including
    ''' private parameters, and Rsa_Decrypt needs exactly that string. Each call makes a new key, so
    ''' earlier Key strings no longer match. The function itself returns Nothing.
    ''' </summary>
    Public Shared Function Rsa_Encrypt(ByVal msg As String, ByRef Key As String)

        ' You must use fewer than 59 characers

        Try
            ' The limit counts characters, not UTF-8 bytes; over it, a message box appears and
            ' nothing is stored.
            If msg.Length > 58 Then
                MsgBox("You must use fewer than 59 characters")
                Exit Function
            End If

            Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider    ' RSA Service Object
            Dim clearData() As Byte = System.Text.Encoding.UTF8.GetBytes(msg)       ' Secret Message
            Dim encryptData As Object = RSA.Encrypt(clearData, False)               ' Encrypt message with RSA-Service

            Key = RSA.ToXmlString(True)                                             ' Get INI-String

            Dim Registry As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SAmAs")
            Registry.SetValue("Benutzername", encryptData)                          ' value in registry
            Registry.Close()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            valtaNo.ErrorLog.WriteDLLError = ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Reads back the value written by Rsa_Encrypt and decrypts it with the XML key from that call.
    ''' An empty key, an empty stored value or any error returns Nothing; the error case also shows
    ''' a message box and writes a log entry.
    ''' </summary>
    Public Shared Function Rsa_Decrypt(ByVal Key As String) As String

        ' Returns proper string

        Try
            If Key = "" Then Exit Function

            Dim Registry As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\SAmAs", False)
            Dim getData() As Byte = Registry.GetValue("Benutzername", "")

            Registry.Close()
            If UBound(getData) < 0 Then Exit Function

            Dim RSA As New System.Security.Cryptography.RSACryptoServiceProvider    ' RSA-Serviceobjekt
            RSA.FromXmlString(Key)                                                  ' Schlüssel einsetzen
            Rsa_Decrypt = System.Text.Encoding.UTF8.GetString(RSA.Decrypt(getData, False)) ' dekodieren

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            valtaNo.ErrorLog.WriteDLLError = ex.ToString
        End Try

    End Function

End Class
