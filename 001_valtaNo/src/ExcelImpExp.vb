' Reads one sheet of an Excel workbook into a DataSet through the Jet OLE DB provider. ExcelImp
' lists the workbook's tables with GetTables and lets the user pick one when there are several. If
' listing fails, it asks for a name instead, then fills the DataSet with every row of that sheet.
' OLE DB errors are gathered and passed to ErrorLog.WriteDLLError, and the result tells whether
' the fill happened.
Imports System.Data.OleDb

Public Class ExcelImpExp
    ' Excel Import
    Public Shared Function ExcelImp(ByVal xlsFile As String, _
                             ByVal myDataSet As System.Data.DataSet) As Boolean
        Dim allMsg As String
        ' Only OleDbException is caught here; any other exception from the fill reaches the
        ' caller.
        Try
            Dim strTable As String
            Dim myOleAdapter As OleDbDataAdapter

            Dim strConn As String = "provider=Microsoft.Jet.OLEDB.4.0; data source=" + xlsFile + "; Extended Properties=Excel 8.0;"
            Dim conn As OleDbConnection = New OleDbConnection(strConn)
            Try

                Dim dbTables As DataTable = GetTables(conn)
                ' With several sheets the user picks one, and with one its schema name is used
                ' minus the quotes around a name with spaces and the trailing "$". An empty list
                ' throws on Rows(0) and falls through to the prompt below.
                If dbTables.Rows.Count > 1 Then
                    Dim frmSelect As New frmSelTable()
                    frmSelect.tables = dbTables.Rows
                    If frmSelect.ShowDialog() = DialogResult.OK Then
                        strTable = frmSelect.strTable
                    Else
                        Return False
                    End If
                Else
                    strTable = dbTables.Rows(0)("TABLE_NAME").ToString.Trim("'"c).TrimEnd(CType("$", Char()))
                End If

            Catch ex As Exception
                strTable = InputBox("Bitte geben Sie den Tabellennamen ein!")
            End Try

            ' Closing brackets are removed so the name cannot end the bracketed identifier early,
            ' and "$" is added back, so Sales becomes [Sales$].
            myOleAdapter = New OleDbDataAdapter("select * from [" + Replace(strTable, "]", "") + "$]", conn)
            myOleAdapter.Fill(myDataSet)
            conn.Close()
            Return True

        Catch myOleDbException As OleDbException
            Dim i As Integer
            ' Each provider error adds a block of index, message, native code, source and SQL
            ' state, separated by carriage returns.
            For i = 0 To myOleDbException.Errors.Count - 1
                allMsg += "Index #" & i.ToString() & ControlChars.Cr & _
                          "Message: " & myOleDbException.Errors(i).Message & _
                          ControlChars.Cr & "NativeError: " & _
                          myOleDbException.Errors(i).NativeError & ControlChars.Cr & _
                          "Source: " & myOleDbException.Errors(i).Source & _
                          ControlChars.Cr & "SQLState: " & _
                          myOleDbException.Errors(i).SQLState & ControlChars.Cr
            Next i

            ErrorLog.WriteDLLError = allMsg
            Return False

        End Try

    End Function

    ' Excel Export
    Sub btnExportToExcel_Click()
    End Sub

    Private Shared Function GetTables(ByVal conn As OleDbConnection) As DataTable
        With conn
            ' Opens the connection only if it is closed, and closes it again before returning; the
            ' restriction array filters only on table type TABLE, leaving catalog, schema and name
            ' open.
            If .State = ConnectionState.Closed Then .Open()
            Dim schemaTable As DataTable
            schemaTable = .GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            conn.Close()
            Return schemaTable
        End With
    End Function

End Class
