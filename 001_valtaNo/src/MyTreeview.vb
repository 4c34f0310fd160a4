Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Collections

Public Class MyTreeViewFunc
    Public Shared Sub ReadTreeView(ByVal Pfad As String, ByVal Tree As TreeView)
        If Not File.Exists(Pfad) Then ' Wenn die Datei noch nicht vorhanden ist
            Dim f As FileStream = File.Create(Pfad) ' erstellen
            f.Close() : Exit Sub
        End If

        Dim S As FileStream = File.Open(Pfad, FileMode.Open)
        Try
            Dim Formatter As BinaryFormatter = New BinaryFormatter()
            Dim Data As ArrayList = CType(Formatter.Deserialize(S), ArrayList) ' Daten auslesen und in ArrayList-Container übergeben

            For Each n As TreeNode In Data ' Die einzelnen Baumteile in den Baum laden
                Tree.Nodes.Add(n) : n.ImageIndex = 0 : n.SelectedImageIndex = 1
            Next
        Catch ex As Exception
            ErrorLog.WriteDLLError = ex.ToString
        Finally ' Verbindung zu der Datei auf jeden Fall kappen
            S.Close()
        End Try
    End Sub

    Public Shared Sub SaveTreeView(ByVal Pfad As String, ByVal Tree As TreeView)
        Try
            Dim g As BinaryFormatter = New BinaryFormatter()
            Dim s As MemoryStream = New MemoryStream() ' erst in den Speicher, so bleibt die alte Datei bei einem Fehler
            Dim Data As ArrayList

            Data = New ArrayList()

            For Each n As TreeNode In Tree.Nodes ' Baumelemente einzeln durchgehen und
                Data.Add(n) ' in ArrayList (Container) einfügen
            Next

            g.Serialize(s, Data) : s.Close() ' Daten komprimieren

            File.WriteAllBytes(Pfad, s.ToArray()) ' und in Datei speichern; eine vorhandene wird überschrieben
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ErrorLog.WriteDLLError = ex.ToString
        End Try
    End Sub

End Class

Public Class TreeNodeComparer
    Implements IComparer

    ' Compares by Text, ascending.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
    Implements IComparer.Compare
        Dim tx As TreeNode = CType(x, TreeNode)
        Dim ty As TreeNode = CType(y, TreeNode)
        Return tx.Text.CompareTo(ty.Text)
    End Function

End Class
