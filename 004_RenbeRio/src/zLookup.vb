Imports Mono.Data.Sqlite

''' <summary>
''' In-cell lookups of the "DB" back end (Globals.Lookup), the counterpart of xeroLookupClass's
''' DoLookupOnTag/DoLookupOnHeader. Pair and simple lists come from the tag's conversion list; a
''' Lookup list ("Caption,COLUMN") offers the values already stored in that column of the data
''' file's table for this template type. The chosen value is queued for the PASTE command.
''' </summary>
Public Class zLookup
    Inherits zLookupCommonCode

    ''' <summary>
    ''' True when a value was queued for the cell.
    ''' </summary>
    Public Function DoLookupOnTags(ByVal row As Long, ByVal col As Long, ByVal TagNameCellTxt As String) As Boolean
        LastErrorPosition2 = "zLookup.DoLookupOnTags"
        Dim optionName As New zTagNameOption
        Dim tagObj As zTag = templateStructure.tagDefinitions.GetTagByName(optionName.getTagName(TagNameCellTxt, 0), True)
        If tagObj Is Nothing Then Return False

        Dim strTextTyped As String = excelHelper.ActiveSheetGetCellTextByRef(row, col)
        If Left(excelHelper.ActiveSheetGetCellFormulaByRef(row, col), 1) = "=" Or strTextTyped = "" Then Return False
        If tagObj.ConversionList = "" Then Return False

        Dim toreturn As String = ""
        Select Case tagObj.ConID
            Case zTag.conversionType.Lookup, zTag.conversionType.LookupBlank
                Dim ConversionList As String = tagObj.ConversionList & ","
                Tools.Text.ExtractCode(ConversionList, True, ",")
                Dim columnName As String = Trim(Tools.Text.ExtractCode(ConversionList, True, ","))
                toreturn = DisplaySimpleList(StoredValues(columnName), strTextTyped)
            Case zTag.conversionType.StringPairList, zTag.conversionType.StringPairListBlank
                toreturn = DisplayList(tagObj.ConversionList & ",", strTextTyped, True, False)
            Case zTag.conversionType.StrParListBLANKnoDesc, zTag.conversionType.StringPairListnoDesc
                toreturn = DisplayList(tagObj.ConversionList & ",", strTextTyped, False, False)
            Case zTag.conversionType.SimpleList, zTag.conversionType.SimpleListBLANK, zTag.conversionType.SimpleListBLANKboolean
                toreturn = DisplaySimpleList(tagObj.ConversionList & ",", strTextTyped)
        End Select

        If toreturn = "" Then Return False
        updateCellsAfterLookup.AddCellToWriteTo(row, col, toreturn)
        Return True
    End Function

    ''' <summary>
    ''' Header cells carry their tag name in the cell comment; a cell without one holds a fixed
    ''' value and is not looked up.
    ''' </summary>
    Public Function DoLookupOnHeader(ByVal row As Long, ByVal col As Long, ByVal TagCellTxt As String) As Boolean
        Dim NameOfLookup As String = transHeaderMappings.ActiveSheetGetCommentFromCell(row, col)
        If NameOfLookup = "" Then Return False
        Return DoLookupOnTags(row, col, NameOfLookup)
    End Function

    ''' <summary>
    ''' The distinct values of the column as "value,value,", or "" when there is no data file,
    ''' table or column yet.
    ''' </summary>
    Private Function StoredValues(columnName As String) As String
        Dim dataFile As String = sheetSettings.GetSettingByRangeNoConversion("A1")
        If dataFile = "" Or columnName = "" Or Not My.Computer.FileSystem.FileExists(dataFile) Then Return ""
        Dim tableName As String = UCase(templateStructControl.GetCurrentAlCell())
        Dim values As New System.Text.StringBuilder
        Try
            Using conn As New SqliteConnection("Data Source=" & dataFile)
                conn.Open()
                Using cmd As New SqliteCommand("SELECT DISTINCT [" & columnName & "] FROM [" & tableName & "] ORDER BY 1", conn)
                    Using rdr As SqliteDataReader = cmd.ExecuteReader()
                        Do While rdr.Read()
                            Dim value As String = If(IsDBNull(rdr(0)), "", CStr(rdr(0)))
                            If value <> "" Then values.Append(value.Replace(",", " ") & ",")
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As SqliteException
            Return ""
        End Try
        Return values.ToString
    End Function

End Class
