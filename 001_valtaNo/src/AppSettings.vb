Imports System.Data
Imports System.IO

''' <summary>
''' Shared store of option name/value pairs, kept as text in one table "ConfigValues" of the DataSet
''' "ConfigOpt" and saved as XML. Initialize must run before any other member.
''' </summary>
Public Class AppSettings
    Private Shared DSoptions As DataSet

    Public Shared ReadOnly Property ConfigFileName() As String
        Get
            Return mConfigFileName
        End Get
    End Property

    Private Shared mConfigFileName As String
    Public Shared Sub Initialize(ByVal ConfigFile As String)
        mConfigFileName = ConfigFile
        DSoptions = New DataSet("ConfigOpt")
        Try
            Dim bFileExists As Boolean = False
            Dim oConfig As Object

            'Check if the configuration file exists
            If File.Exists(ConfigFile) Then
                'Create a new instance of the Configuration object
                oConfig = New DataSet("ConfigOpt")
                'Opens the application configuration file
                oConfig.ReadXml(ConfigFile)
                'If you have Configuration Tables and not any then the file exists
                If oConfig.Tables.Count > 0 Then bFileExists = True
                oConfig = Nothing
            End If

            'Dataset exists, just read it
            If bFileExists Then
                ' The file is read a second time, now into DSoptions. The first read only checked
                ' that it yields at least one table. A file whose tables are not named
                ' ConfigValues loads, but every getter then returns its default.
                DSoptions.ReadXml(ConfigFile)
                ' Returning here keeps the empty table below from being added next to the loaded
                ' one, which would throw on the duplicate "ConfigValues" name.
                Return
            End If

            Dim CV As New DataTable("ConfigValues")
            CV.Columns.Add("OptionName", Type.GetType("System.String"))
            CV.Columns.Add("OptionValue", Type.GetType("System.String"))
            DSoptions.Tables.Add(CV)
        Catch ex As Exception
            'EAT IT... if there's no table create an empty one... the app will continue with default values
            Dim newCV As New DataTable("ConfigValues")
            newCV.Columns.Add("OptionName", Type.GetType("System.String"))
            newCV.Columns.Add("OptionValue", Type.GetType("System.String"))
            DSoptions.Tables.Add(newCV)
        End Try
    End Sub

    Public Shared Sub Store()
        Store(mConfigFileName)
    End Sub
    Public Shared Sub Store(ByVal ConfigFile As String)
        ' This also changes the file used by later Store() calls. Write errors propagate to the
        ' caller. WriteXml writes no schema, so on the next load the columns are inferred as
        ' strings.
        mConfigFileName = ConfigFile
        DSoptions.WriteXml(ConfigFile)
    End Sub

    ''' <summary>
    ''' The filter compares names without regard to case, because DataTable.CaseSensitive is False
    ''' by default. Only the first match is read. Every getter and setter reassigns the filter on
    ''' the one shared DefaultView, so calls must not overlap across threads.
    ''' </summary>
    Public Shared Function GetOption(ByVal OptionName As String) As String
        Try
            Dim CV As DataView
            CV = DSoptions.Tables("ConfigValues").DefaultView
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Return CType(CV(0)("OptionValue"), String)
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A stored empty string comes back as "". Only a missing row, a null value or a lookup failure
    ''' gives DefaultValue.
    ''' </summary>
    Public Shared Function GetOption(ByVal OptionName As String, ByVal DefaultValue As String) As String
        Try
            Dim CV As DataView
            CV = DSoptions.Tables("ConfigValues").DefaultView
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Return CType(CV(0)("OptionValue"), String)
                Else
                    Return DefaultValue
                End If
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' CInt parses with the current culture and rounds half to even. "12" gives 12 and "2.5" gives
    ''' 2. "abc" or an overflowing value gives DefaultValue.
    ''' </summary>
    Public Shared Function GetOptionInt(ByVal OptionName As String, ByVal DefaultValue As Integer) As Integer
        Try
            Dim CV As DataView
            CV = DSoptions.Tables("ConfigValues").DefaultView
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Try
                        Return CInt(CStr(CV(0)("OptionValue")))
                    Catch ex As Exception
                        Return DefaultValue
                    End Try
                Else
                    Return DefaultValue
                End If
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' The value is read as "X,Y" and each part is cut to its digits and minus sign by RemoveChar.
    ''' "{X=-120,Y=40}" gives (-120, 40). Fewer than two parts fails the indexing and returns (0, 0).
    ''' </summary>
    Public Shared Function GetOptionPoint(ByVal OptionName As String) As System.Drawing.Point
        Dim MPos As New System.Drawing.Point
        Try
            Dim CV As DataView
            CV = DSoptions.Tables("ConfigValues").DefaultView
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Dim MposString() As String
                    MposString = Split(CV(0)("OptionValue"), ",")
                    MPos.X = CInt(RemoveChar(MposString(0)))
                    MPos.Y = CInt(RemoveChar(MposString(1)))
                    Return MPos
                Else
                    Return New Point
                End If
            Else
                Return New Point
            End If
        Catch ex As Exception
            Return New Point
        End Try
    End Function
    ''' <summary>
    ''' The table lookup sits outside the Try, so this overload throws if Initialize has not run.
    ''' The other getters return their default in that case.
    ''' </summary>
    Public Shared Function GetOptionPoint(ByVal OptionName As String, ByVal DefaultValue As System.Drawing.Point) As System.Drawing.Point
        Dim CV As DataView
        Dim MPos As New System.Drawing.Point
        CV = DSoptions.Tables("ConfigValues").DefaultView
        Try
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Dim MposString() As String
                    MposString = Split(CV(0)("OptionValue"), ",")
                    MPos.X = CInt(RemoveChar(MposString(0)))
                    MPos.Y = CInt(RemoveChar(MposString(1)))
                    Return MPos
                Else
                    Return DefaultValue
                End If
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' The value is read as "Width,Height", for example "800,600" gives 800 x 600. Parsing is the
    ''' same as in GetOptionPoint.
    ''' </summary>
    Public Shared Function GetOptionSize(ByVal OptionName As String) As System.Drawing.Size
        Dim MPos As New System.Drawing.Size
        Try
            Dim CV As DataView
            CV = DSoptions.Tables("ConfigValues").DefaultView
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Dim MposString() As String
                    MposString = Split(CV(0)("OptionValue"), ",")
                    MPos.Width = CInt(RemoveChar(MposString(0)))
                    MPos.Height = CInt(RemoveChar(MposString(1)))
                    Return MPos
                Else
                    Return New Size
                End If
            Else
                Return New Size
            End If
        Catch ex As Exception
            Return New Size
        End Try
    End Function
    Public Shared Function GetOptionSize(ByVal OptionName As String, ByVal DefaultValue As System.Drawing.Size) As System.Drawing.Size
        Dim MPos As New System.Drawing.Size
        Try
            Dim CV As DataView
            CV = DSoptions.Tables("ConfigValues").DefaultView
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Dim MposString() As String
                    MposString = Split(CV(0)("OptionValue"), ",")
                    MPos.Width = CInt(RemoveChar(MposString(0)))
                    MPos.Height = CInt(RemoveChar(MposString(1)))
                    Return MPos
                Else
                    Return DefaultValue
                End If
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Never returns Nothing or an empty array. A missing option gives {""}, and so does a stored
    ''' "", because Split of "" yields one empty element. Items are not trimmed, so "a, b" gives "a"
    ''' and " b".
    ''' </summary>
    Public Shared Function GetOptionArray(ByVal OptionName As String) As String()
        Dim Tmp(0) As String
        Tmp(0) = ""
        Try
            Dim CV As DataView
            CV = DSoptions.Tables("ConfigValues").DefaultView
            'Searchs For OptinText
            CV.RowFilter = "OptionName='" & OptionName & "'"
            'If Exists
            If CV.Count > 0 Then
                'Gets CommandTexT
                If Not IsDBNull(CV(0)("OptionValue")) Then
                    Return Split(CV(0)("OptionValue"), ",")
                Else
                    Return Tmp
                End If
            Else
                Return Tmp
            End If
        Catch ex As Exception
            Return Tmp
        End Try
    End Function

    ''' <summary>
    ''' Keeps only characters for which Char.IsNumber is true and the minus sign, so "{X=-120"
    ''' becomes "-120". When none are found it returns Nothing, which CInt reads as 0.
    ''' </summary>
    Private Shared Function RemoveChar(ByVal myString As String) As String
        Try
            Dim myStr As String
            For Each Chr As Char In myString
                If Char.IsNumber(Chr) Or Chr = "-"c Then myStr &= CStr(Chr)
            Next
            Return myStr
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Updates the first row with this name, or appends a new one. Changes stay in memory until
    ''' Store is called.
    ''' </summary>
    Public Shared Sub SetOption(ByVal OptionName As String, ByVal OptionValue As String)
        Dim CV As DataView
        CV = DSoptions.Tables("ConfigValues").DefaultView
        'See if the record already exists
        CV.RowFilter = "OptionName='" & OptionName & "'"
        'If there's already a reord it's updates the information
        If CV.Count > 0 Then
            CV(0)("OptionValue") = OptionValue
        Else
            'If it does not it creates a new one
            Dim NewRow As DataRow
            NewRow = DSoptions.Tables("ConfigValues").NewRow
            NewRow("OptionName") = OptionName
            NewRow("OptionValue") = OptionValue
            DSoptions.Tables("ConfigValues").Rows.Add(NewRow)
        End If
    End Sub
    ''' <summary>
    ''' The value goes into a String column. DBNull.Value stores a null, which the getters treat
    ''' like a missing option.
    ''' </summary>
    Public Shared Sub SetOption(ByVal OptionName As String, ByVal OptionValue As Object)
        Dim CV As DataView
        CV = DSoptions.Tables("ConfigValues").DefaultView
        'See if the record already exists
        CV.RowFilter = "OptionName='" & OptionName & "'"
        'If there's already a reord it's updates the information
        If CV.Count > 0 Then
            CV(0)("OptionValue") = OptionValue
        Else
            'If it does not it creates a new one
            Dim NewRow As DataRow
            NewRow = DSoptions.Tables("ConfigValues").NewRow
            NewRow("OptionName") = OptionName
            NewRow("OptionValue") = OptionValue
            DSoptions.Tables("ConfigValues").Rows.Add(NewRow)
        End If
    End Sub
    ''' <summary>
    ''' Items are joined with commas, so {"a","b"} is stored as "a,b". An item that contains a comma
    ''' comes back as several items. OptionValue must not be Nothing.
    ''' </summary>
    Public Shared Sub SetOptionArray(ByVal OptionName As String, ByVal OptionValue() As String)
        Dim CV As DataView
        CV = DSoptions.Tables("ConfigValues").DefaultView
        'See if the record already exists
        CV.RowFilter = "OptionName='" & OptionName & "'"
        Dim myString As String = ""
        Dim y As System.Collections.IEnumerator
        y = OptionValue.GetEnumerator
        While y.MoveNext
            myString = myString & y.Current & ","
        End While
        ' The length check covers an empty array. It then stores "", which GetOptionArray reads
        ' back as {""}.
        If myString.Length > 0 Then myString = myString.Remove(myString.Length - 1, 1)
        'If there's already a reord it's updates the information
        If CV.Count > 0 Then
            CV(0)("OptionValue") = myString
        Else
            'If it does not it creates a new one
            Dim NewRow As DataRow
            NewRow = DSoptions.Tables("ConfigValues").NewRow
            NewRow("OptionName") = OptionName
            NewRow("OptionValue") = myString
            DSoptions.Tables("ConfigValues").Rows.Add(NewRow)
        End If
    End Sub

End Class
