' Settings dialog that fills its controls from stored options when it loads, lets the user edit
' them, and writes them back only when OK is pressed. LoadSettings reads each value through
' GetOption with a default, and SaveSettings writes them through SetOption. The autostart checkbox
' is handled differently: it is backed by a value under the current user's Windows Run registry
' key. Picking a language switches the thread's UI culture at once and relabels the form through
' ChangeLanguage. Cancel restores the culture that LoadSettings remembered in strCurrentLang.
Option Explicit On 

Imports System.IO
Imports Microsoft.Win32
Imports System.Windows.Forms

Imports valtaNo.ErrorLog
Imports valtaNo.AppSettings
Imports valtaNo.ChangeLanguage

Public Class frmSettings

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu

    End Sub

    Private strTreeFile As String
    ''' <summary>
    ''' Culture code recorded at load; Cancel compares it with the combo's current culture to decide
    ''' whether a live language switch must be undone.
    ''' </summary>
    Private strCurrentLang As String
    ''' <summary>
    ''' Reads .resources files from the startup folder under the base name given by ChangeLanguage;
    ''' handed to ChangeLanguage on every language switch.
    ''' </summary>
    Private resources As System.Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager(valtaNo.ChangeLanguage.BaseName, Application.StartupPath, Nothing)

    ''' <summary>
    ''' Paths are saved only when the file exists, so a mistyped path leaves the previously stored
    ''' value in place.
    ''' </summary>
    Private Sub SaveSettings()
        If IO.File.Exists(Me.txtTreeFile.Text) Then
            SetOption("strTreeFile", Me.txtTreeFile.Text)
        End If

        If IO.File.Exists(Me.txtCodegen.Text) Then
            SetOption("strCodegen", Me.txtCodegen.Text)
        End If

        SetAutoRun(Me.chkAutostart.Checked)
        SetOption("chkTooltip", Me.chkTooltip.Checked)

        SetOption("kKeyCode", Me.txtShortcut.KeyCode)
        SetOption("kModifiers", Me.txtShortcut.Modifiers)

        ' bIntern is written back with its current stored value (default "false"), so this form
        ' never changes it, but the key ends up present in storage.
        SetOption("bIntern", GetOption("bIntern", "false"))
        SetOption("bFormattedTxt", Me.chkAddFormatTxt.Checked)
        SetOption("Language", cmbLanguage.PreferredUICulture)
    End Sub

    Private Sub LoadSettings()
        Dim convKey As New KeysConverter
        Me.txtTreeFile.Text = GetOption("strTreeFile", System.IO.Path.Combine(Application.StartupPath, "default.xml"))
        Me.strTreeFile = Me.txtTreeFile.Text
        Me.txtCodegen.Text = GetOption("strCodegen", "Z:\jdoe\codegen.txt")
        Me.chkTooltip.Checked = CBool(GetOption("chkTooltip", "True"))
        ' The key code and modifiers are stored as text and parsed back into Keys values with
        ' KeysConverter.
        Me.txtShortcut.KeyCode = CType(convKey.ConvertFromString(GetOption("kKeyCode", CStr(0))), Keys)
        Me.txtShortcut.Modifiers = CType(convKey.ConvertFromString(GetOption("kModifiers", CStr(0))), Keys)
        convKey = Nothing

        ' The checkbox reflects the registry rather than the stored options, so it also shows
        ' entries changed outside this form.
        Me.chkAutostart.Checked = RegKeyExists()
        Me.chkAddFormatTxt.Checked = CBool(GetOption("bFormattedTxt", "True"))

        ' The codegen path label, box and button become visible only when the bIntern option is
        ' true.
        If CType(GetOption("bIntern", "false"), Boolean) = True Then
            Me.lbCodegen.Visible = True
            Me.txtCodegen.Visible = True
            Me.cmdCodegen.Visible = True
        End If

        ' The offered cultures come from the resource files actually present, so the list matches
        ' the translations that exist.
        Me.cmbLanguage.UserUICultures = GetAvailableResFiles()
        Me.cmbLanguage.PreferredUICulture = GetOption("Language", "en")
        Me.strCurrentLang = Me.cmbLanguage.PreferredUICulture
        Me.txtShortcut.ShowShortcut()
    End Sub

    ''' <summary>
    ''' Each match is reduced to its culture part in place; for example, "PhraseWriter.de.resources"
    ''' becomes "PhraseWriter.de" and then "de" after cutting through the first dot. An empty folder
    ''' yields an empty array, and any exception yields "de" and "en".
    ''' </summary>
    Private Function GetAvailableResFiles() As String()
        Try
            Dim applicationresfiles() As String = Directory.GetFiles(Application.StartupPath, "PhraseWriter.*.resources")
            Dim i As Integer = 0
            Dim FileName, Item As String
            For Each Item In applicationresfiles
                FileName = Path.GetFileNameWithoutExtension(Item)
                applicationresfiles(i) = FileName.Remove(0, FileName.IndexOf(".") + 1)
                i += 1
            Next
            Return applicationresfiles
        Catch ex As Exception
            Return New String() {"de", "en"}
        End Try
    End Function

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' A culture name that cannot be created falls back to the invariant culture; nothing is
        ' saved either way.
        If Me.strCurrentLang <> Me.cmbLanguage.PreferredUICulture Then
            Try
                System.Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(strCurrentLang)
            Catch
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(String.Empty, False)
            End Try
        End If
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Saving happens only here; closing by Cancel keeps the stored options untouched.
        Me.SaveSettings()
        Me.Close()
    End Sub

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.LoadSettings()
        Try
            ' The saved language is applied after LoadSettings has filled the combo, with the
            ' invariant culture as fallback.
            System.Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(Me.cmbLanguage.PreferredUICulture)
        Catch
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(String.Empty, False)
        End Try
    End Sub

    Private Sub cmdTreeFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTreeFile.Click
        Dim ofd As New OpenFileDialog

        ' An empty box starts the dialog in the startup folder; otherwise it starts from the
        ' current text.
        If Me.txtTreeFile.Text = "" Then
            ofd.InitialDirectory = Application.StartupPath
        Else
            ofd.InitialDirectory = Me.txtTreeFile.Text
        End If
        ofd.Multiselect = False
        ofd.Filter = "XML Datei (*.xml)|*.xml"
        ofd.RestoreDirectory = True

        If ofd.ShowDialog = DialogResult.OK Then
            Me.txtTreeFile.Text = ofd.FileName
        End If

        ofd = Nothing
    End Sub

    Private Sub cmdCodegen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCodegen.Click
        Dim ofd As New OpenFileDialog

        If Me.txtCodegen.Text = "" Then
            ofd.InitialDirectory = Application.StartupPath
        Else
            ofd.InitialDirectory = Me.txtCodegen.Text
        End If
        ofd.Multiselect = False
        ofd.Filter = "Textdatei (*.txt)|*.txt"
        ofd.RestoreDirectory = True

        If ofd.ShowDialog = DialogResult.OK Then
            Me.txtCodegen.Text = ofd.FileName
        End If
        ofd = Nothing
    End Sub

    Private Function SetAutoRun(ByVal blnYesNo As Boolean)
        Try
            ' CreateSubKey opens the Run key for writing, or creates it if missing. The value
            ' named PhraseWriter holds the quoted executable path plus a "minimize" argument, and
            ' any error is passed to WriteDLLError.
            Dim rkApp As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Run")

            If blnYesNo Then
                rkApp.SetValue("PhraseWriter", """" & Application.ExecutablePath & """ minimize")
            Else
                ' The delete is guarded by the existence check because DeleteValue throws when the
                ' value is missing.
                If RegKeyExists() Then
                    rkApp.DeleteValue("PhraseWriter")
                End If
            End If
            rkApp.Close()
        Catch ex As Exception
            WriteDLLError() = ex.ToString()
        End Try
    End Function

    Private Function RegKeyExists() As Boolean
        Try
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Run")
            ' GetValue returns the -1 default when the value is absent, which this comparison
            ' detects; any exception is logged and also counts as absent.
            If rkApp.GetValue("PhraseWriter", -1) = "-1" Then
                rkApp.Close()
                Return False
            End If
            rkApp.Close()
            Return True
        Catch ex As Exception
            WriteDLLError() = ex.ToString()
            Return False
        End Try
    End Function

    Private Sub cmbLanguage_LanguageChanged(ByVal PreferredUICulture As String) Handles cmbLanguage.LanguageChanged
        Try
            System.Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(PreferredUICulture)
        Catch
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(String.Empty, False)
        End Try
        ' Relabels this form from the resource files for the new culture, then redraws the
        ' shortcut text.
        Dim PhraseWriterLang As New valtaNo.ChangeLanguage(resources, Me)
        PhraseWriterLang.NewLanguage()

        Me.txtShortcut.ShowShortcut()
    End Sub

End Class
