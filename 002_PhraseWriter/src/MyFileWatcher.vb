Imports System.IO

Public Class MyFileWatcher
    ' \programme\eurosystems on the program's drive, C: as a rule; Mono maps no drive letters.
    Private ReadOnly strFolder As String = Path.Combine(Path.GetPathRoot(Application.StartupPath), "programme", "eurosystems")

    Public Sub New()
        ' If the directory does not exist, do nothing.
        If Not System.IO.Directory.Exists(strFolder) Then
            Return
        End If

        ' Create a new FileSystemWatcher and set its properties.
        Dim watcher As New FileSystemWatcher
        ' With the FileName filter, only exactly "eurocut" being created or renamed raises an
        ' event. Content changes do not.
        watcher.Path = strFolder
        ' Es soll auf die Namensänderung geachtet werden
        watcher.NotifyFilter = NotifyFilters.FileName

        ' Es soll nur eine bestimmmte Datei beobachtet werden
        watcher.Filter = "eurocut"

        ' Die Eventhandler zufügen
        AddHandler watcher.Created, AddressOf OnChanged
        ' The rename handler shows the same text as creation, so the user cannot tell the two
        ' apart.
        AddHandler watcher.Renamed, AddressOf OnRenamed

        ' Beobachtung einschalten
        watcher.EnableRaisingEvents = True
    End Sub

    ''' <summary>
    ''' Sobald eine Datei erstellt wird, soll diese Methode ausgeführt werden
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        ' Specify what is done when a file is created.
        MsgBox("Im Verzeichnis C:\programme\eurosystems wurde eine Datei mit dem Namen eurocut erstellt", MsgBoxStyle.SystemModal)
    End Sub

    ''' <summary>
    ''' Sobald eine Umbenennung erkannt wird, soll diese Methode ausgeführt werden
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnRenamed(ByVal source As Object, ByVal e As RenamedEventArgs)
        ' Specify what is done when a file is renamed.
        MsgBox("Im Verzeichnis C:\programme\eurosystems wurde eine Datei mit dem Namen eurocut erstellt", MsgBoxStyle.SystemModal)
    End Sub
End Class
