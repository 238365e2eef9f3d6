Imports Mono.Data.Sqlite

''' <summary>
''' The "DB" back end of PTTAGS templates: the sheet's rows are kept in a file database (SQLite,
''' through the ADO.NET provider Mono ships). The file is the one named in settings-sheet cell A1
''' (changeDataFile picks it). The table is named after the template type in cell A1 of the sheet
''' and holds one column per tag that has a SQL name; the tag marked SQLPrimaryKey keys the rows.
''' Inserts and updates are built by zTestDatabaseSundryItems.
''' </summary>
Public Class zTestDatabase

    Private sundry As New zTestDatabaseSundryItems
    ''' <summary>
    ''' Opened by OpenData and disposed by CloseData, so it holds a live connection only between
    ''' those two calls; every query helper below runs on it.
    ''' </summary>
    Private conn As SqliteConnection
    ''' <summary>
    ''' Filled by OpenData from the template type in upper case, and kept after the connection
    ''' closes so ExtractData can record it in LastExtractTable.
    ''' </summary>
    Private tableName As String = ""
    ''' <summary>
    ''' Nothing until OpenData finds the first tag, in tagList order, that is both marked
    ''' SQLPrimaryKey and has a SQL name.
    ''' </summary>
    Private primaryKeyTag As zTag

    ''' <summary>
    ''' Asks for the data file; a new name creates the file on first use. "" when cancelled.
    ''' </summary>
    Public Function changeDataFile() As String
        Using fd As New SaveFileDialog
            fd.Title = "Select or name the data file"
            fd.Filter = "Database files (*.db)|*.db|All files (*.*)|*.*"
            ' With OverwritePrompt off, an existing file can be picked without a replace warning;
            ' the dialog never writes the file, and SQLite creates it when OpenData first opens
            ' the connection.
            fd.OverwritePrompt = False
            fd.FileName = sheetSettings.GetSettingByRangeNoConversion("A1")
            ' Only the path is returned; storing it in the settings cell is up to the caller.
            If fd.ShowDialog() = DialogResult.OK Then Return fd.FileName
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Writes every changed row (CRC check) of the sheet to the table: new keys are inserted,
    ''' existing ones updated and rows marked for deletion deleted. Status and CRC go back to the
    ''' sheet as with the other back ends.
    ''' </summary>
    Public Sub ImportData()
        ' OpenData shows its own message on failure, and the Try starts after it, so nothing needs
        ' closing on that path.
        If Not OpenData() Then Exit Sub
        ' A deletion whose key is not found is counted as an error, not as a delete.
        Dim Count_Add As Long = 0, Count_Update As Long = 0, Count_Delete As Long = 0, Count_Error As Long = 0
        Try
            windowManager.frmStatusShow("Import Data " & tableName, "", "")
            templateStructure.RowImportStartProcess()
            Dim EOFJustText As String = templateStructure.RowGetEOFText()
            ' The pass runs while the end-of-file text is non-empty; an empty value ends the
            ' import.
            Do While EOFJustText <> ""
                LastErrorPosition2 = "zTestDatabase.ImportData row " & templateStructure.RowCurrent
                ' A row is processed only when the first call returns False and the CRC check then
                ' reports a change; AndAlso skips the CRC check otherwise, and skipped rows go
                ' straight to the stop check.
                If Not templateStructure.RowClearPOSTEDifNeedBeAndSelect() AndAlso templateStructure.RowCRCCheck Then
                    templateStructure.RowImportStartProcess()
                    ' The key is read in the same form UpdateRow uses, while the blank test below
                    ' reads the third-argument form and trims it, so a key of only spaces is
                    ' rejected.
                    Dim key As Object = templateStructure.TagRowImportGet(primaryKeyTag, False)
                    Dim DataErrorText As String = ""
                    If Trim(templateStructure.TagRowImportGet(primaryKeyTag, False, True)) = "" Then
                        DataErrorText = primaryKeyTag.PostransName & " must be filled in"
                    ElseIf templateStructure.RowGetShouldDelete Then
                        ' Declining the deletion warning ends the whole import, not just this row;
                        ' the Finally block still closes everything.
                        If Not templateStructure.warnAboutDeletion(0) Then Exit Do
                        ' The key is bound as a parameter, and an affected-row count of zero means
                        ' no record had that key.
                        If ExecuteWithKey("DELETE FROM [" & tableName & "] WHERE [" & primaryKeyTag.SQLName & "]=@key", key) > 0 Then
                            Count_Delete += 1
                            templateStructure.RowExtractTagSet(1, CELL_DELETE_DELETED, True)
                        Else
                            Count_Error += 1
                            templateStructure.RowExtractTagSet(1, CELL_DELETE_CANNOT_FIND, True)
                        End If
                        ' Deleted rows skip the error, CRC and end-of-row steps and land on the
                        ' stop check.
                        GoTo NextLine
                    ElseIf RecordExists(key) Then
                        DataErrorText = UpdateRow(key)
                        If DataErrorText = "" Then Count_Update += 1
                    Else
                        DataErrorText = InsertRow()
                        If DataErrorText = "" Then Count_Add += 1
                    End If

                    ' A non-empty text means the statement failed; it goes to the row warning and
                    ' to the status cell after CELL_POSTED_ERROR and a colon.
                    If DataErrorText <> "" Then
                        Count_Error += 1
                        templateStructure.RowExtractWriteWarning(DataErrorText)
                        templateStructure.RowExtractTagSet(1, CELL_POSTED_ERROR & ":" & DataErrorText, True)
                    Else
                        ' The CRC is written only on success, so a failed row still reads as
                        ' changed and is retried on the next import.
                        templateStructure.RowExtractCRCWrite(0)
                        ' A blank previous CRC means the row had never been posted, so it is
                        ' marked posted rather than updated.
                        If templateStructure.CRClastCRCwasBlank Then
                            templateStructure.RowExtractTagSet(1, CELL_POSTED, True)
                        Else
                            templateStructure.RowExtractTagSet(1, CELL_UPDATED, True)
                        End If
                    End If
                    templateStructure.RowImportEndRowProcess()
                End If
NextLine:
                ' The stop request is checked after every row, including rows that were skipped or
                ' deleted.
                If windowManager.frmStatusIsStop Then Exit Do
                If Not templateStructure.RowImportNext() Then Exit Do
                EOFJustText = templateStructure.RowGetEOFText()
            Loop
        Finally
            windowManager.frmStatusClose()
            templateStructure.RowImportEndProcess()
            CloseData()
        End Try
        If Not SW_PostAllSilently Then MsgBox("Imported " & Count_Add & " new, " & Count_Update & " updated, " & Count_Delete & " deleted records, with " & Count_Error & " errors.", MsgBoxStyle.Information, ApplicationName)
    End Sub

    ''' <summary>
    ''' Writes every record of the table onto the sheet in key order, after the sheet's data rows
    ''' are cleared.
    ''' </summary>
    Public Sub ExtractData()
        If Not OpenData() Then Exit Sub
        Dim WrittenCount As Long = 0
        Try
            windowManager.frmStatusShow("Extract Data " & tableName, "", "")
            ' Clearing first means the extract replaces the sheet's rows rather than adding to
            ' them.
            templateStructure.RowClearAllBeforeExtract()
            templateStructure.RowExtractStartProcess()
            Using cmd As New SqliteCommand("SELECT * FROM [" & tableName & "] ORDER BY [" & primaryKeyTag.SQLName & "]", conn)
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    Do While rdr.Read()
                        templateStructure.RowExtractStartRowProcess()
                        For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
                            Dim tag As zTag = kvp.Value
                            ' Columns are read by SQL name, so each one must exist, which OpenData
                            ' ensures; NULL values become empty text.
                            If tag.ExcelColumnNo > 0 And tag.SQLName <> "" Then
                                templateStructure.RowExtractTagSet(tag, If(IsDBNull(rdr(tag.SQLName)), "", rdr(tag.SQLName)), True)
                            End If
                        Next
                        ' Column 1 is the status cell that ImportData writes into, cleared here
                        ' for fresh rows.
                        templateStructure.RowExtractTagSet(1, "", True)
                        ' Writing the CRC right away makes extracted rows read as unchanged until
                        ' they are edited.
                        templateStructure.RowExtractCRCWrite(0)
                        templateStructure.RowExtractEndRowProcess()
                        templateStructure.RowExtractNext()
                        WrittenCount += 1
                        ' The row just written is already counted when the user stops.
                        If windowManager.frmStatusIsStop Then Exit Do
                    Loop
                End Using
            End Using
        Finally
            windowManager.frmStatusClose()
            templateStructure.RowExtractEndProcess()
            CloseData()
        End Try
        ' Reached only when extraction ends without an exception, since an error leaves the Sub
        ' after Finally.
        templateStructure.LastExtractTable = tableName
        MsgBox("Written " & WrittenCount & " records", MsgBoxStyle.Information, ApplicationName)
    End Sub

    ''' <summary>
    ''' Opens the data file and makes sure the table has a column for every tag with a SQL name.
    ''' </summary>
    Private Function OpenData() As Boolean
        Dim dataFile As String = sheetSettings.GetSettingByRangeNoConversion("A1")
        If dataFile = "" Then
            MsgBox("Choose the data file in the [Setup] window first.", MsgBoxStyle.Critical, ApplicationName)
            Return False
        End If
        ' The upper-cased template type in cell A1 becomes the table name.
        tableName = UCase(templateStructControl.GetCurrentAlCell())
        primaryKeyTag = Nothing
        For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
            If kvp.Value.SQLPrimaryKey And kvp.Value.SQLName <> "" Then
                primaryKeyTag = kvp.Value
                Exit For
            End If
        Next
        If primaryKeyTag Is Nothing Then
            MsgBox("No tag of " & tableName & " is marked as the primary key.", MsgBoxStyle.Critical, ApplicationName)
            Return False
        End If
        ' SQLite creates the file on Open if it does not exist yet.
        conn = New SqliteConnection("Data Source=" & dataFile)
        conn.Open()

        Dim existing As New List(Of String)
        Using cmd As New SqliteCommand("PRAGMA table_info([" & tableName & "])", conn)
            Using rdr As SqliteDataReader = cmd.ExecuteReader()
                Do While rdr.Read()
                    ' Names are upper-cased so the checks below ignore case, as SQLite does for
                    ' column names.
                    existing.Add(UCase(CStr(rdr("name"))))
                Loop
            End Using
        End Using
        If existing.Count = 0 Then
            ' A new table starts with only the key column; the loop below adds the others.
            Execute("CREATE TABLE [" & tableName & "] ([" & primaryKeyTag.SQLName & "] " & ColumnType(primaryKeyTag) & " PRIMARY KEY)")
            existing.Add(UCase(primaryKeyTag.SQLName))
        End If
        ' Every tag with a SQL name gets a column, even one without a sheet column, unlike
        ' StoredTags; existing columns are never removed or retyped.
        For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
            Dim tag As zTag = kvp.Value
            If tag.SQLName <> "" AndAlso Not existing.Contains(UCase(tag.SQLName)) Then
                Execute("ALTER TABLE [" & tableName & "] ADD COLUMN [" & tag.SQLName & "] " & ColumnType(tag))
                existing.Add(UCase(tag.SQLName))
            End If
        Next
        Return True
    End Function

    Private Sub CloseData()
        ' Covers the case where OpenData returned before a connection was made.
        If conn IsNot Nothing Then conn.Dispose()
        conn = Nothing
    End Sub

    Private Function ColumnType(tag As zTag) As String
        ' Doubles and currency map to REAL, integers and the three yes/no kinds to INTEGER, and
        ' every other type, dates included, to TEXT.
        Select Case tag.DataTypeID
            Case dataType.tDouble, dataType.tCurrency
                Return "REAL"
            Case dataType.tInteger, dataType.tYesNo10, dataType.tYesNo_10, dataType.tYesNoTF
                Return "INTEGER"
            Case Else
                Return "TEXT"
        End Select
    End Function

    ''' <summary>
    ''' The sheet's tags that are stored: on the sheet and with a SQL name.
    ''' </summary>
    Private Function StoredTags() As List(Of zTag)
        Dim tags As New List(Of zTag)
        For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
            ' Both conditions are evaluated, since And does not short-circuit.
            If kvp.Value.ExcelColumnNo > 0 And kvp.Value.SQLName <> "" Then tags.Add(kvp.Value)
        Next
        Return tags
    End Function

    ''' <summary>
    ''' The sundry items write dates as Access literals (#yyyy-MM-dd#); SQLite takes them quoted.
    ''' </summary>
    Private Function ForSqlite(fragment As String, tag As zTag) As String
        ' Every # in the fragment is replaced, so #yyyy-MM-dd# becomes 'yyyy-MM-dd'; non-date
        ' fragments pass through unchanged.
        If tag.DataTypeID = dataType.tDate Or tag.DataTypeID = dataType.tDateBlank Then Return fragment.Replace("#", "'")
        Return fragment
    End Function

    Private Function InsertRow() As String
        Dim names As String = ""
        Dim values As String = ""
        Dim FieldCount As Long = 0
        ' FieldCount counts the fragments kept and is passed to each AddSQLfield call; commas are
        ' added here to the names, while value fragments are appended as returned.
        For Each tag As zTag In StoredTags()
            Dim fragment As String = sundry.AddSQLfield(templateStructure.TagRowImportGet(tag, True), tag, FieldCount)
            ' An empty fragment leaves that tag out of both the column list and the values.
            If fragment <> "" Then
                If FieldCount > 0 Then names &= ","
                names &= "[" & tag.SQLName & "]"
                values &= ForSqlite(fragment, tag)
                FieldCount += 1
            End If
        Next
        ' The values are already inline in the fragments, so no key parameter is bound.
        Return TryExecute("INSERT INTO [" & tableName & "] (" & names & ") VALUES (" & values & ")", Nothing)
    End Function

    Private Function UpdateRow(key As Object) As String
        Dim sets As String = ""
        Dim FieldCount As Long = 0
        For Each tag As zTag In StoredTags()
            ' The empty argument and FieldCount go to UpdateSQLfield; only non-empty fragments
            ' become SET items.
            Dim fragment As String = sundry.UpdateSQLfield("[" & tag.SQLName & "]", templateStructure.TagRowImportGet(tag, False), tag, "", FieldCount)
            If fragment <> "" Then
                sets &= ForSqlite(fragment, tag)
                FieldCount += 1
            End If
        Next
        ' With nothing to set, no statement runs and "" is returned, which ImportData counts as a
        ' successful update.
        If sets = "" Then Return ""
        Return TryExecute("UPDATE [" & tableName & "] SET " & sets & " WHERE [" & primaryKeyTag.SQLName & "]=@key", key)
    End Function

    Private Function RecordExists(key As Object) As Boolean
        Using cmd As New SqliteCommand("SELECT COUNT(*) FROM [" & tableName & "] WHERE [" & primaryKeyTag.SQLName & "]=@key", conn)
            cmd.Parameters.AddWithValue("@key", key)
            ' COUNT(*) is converted to Long; any count above zero means the key is present.
            Return CLng(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    Private Sub Execute(sql As String)
        Using cmd As New SqliteCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function ExecuteWithKey(sql As String, key As Object) As Integer
        Using cmd As New SqliteCommand(sql, conn)
            cmd.Parameters.AddWithValue("@key", key)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' "" when the statement ran, else the database's message.
    ''' </summary>
    Private Function TryExecute(sql As String, key As Object) As String
        Try
            ' With a key, the affected-row count is discarded, so an UPDATE that matches no row
            ' still returns "".
            If key Is Nothing Then Execute(sql) Else ExecuteWithKey(sql, key)
            Return ""
        Catch ex As SqliteException
            Return ex.Message
        End Try
    End Function

End Class
