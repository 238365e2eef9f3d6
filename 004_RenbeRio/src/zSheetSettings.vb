''' <summary>
''' Workbook settings kept in the hidden sheet settings.settingsSheetName (range A1:C200). Each
''' setting is addressed by its own cell in column A of that sheet ("A7" is the contact search
''' mode); column B of the same row holds its description and column C its data type name, e.g.
'''   A7  "2-Search by Name match" | B7 "Contact Search" | C7 "Text"
'''   A23 "TRUE"                   | B23 "Write Company name into Name" | C23 "CheckBox"
''' Check boxes are stored as TRUE/FALSE. The whole range is read into a cache on first use and
''' after ClearCache; writes go to the sheet and the cache together.
''' </summary>
Public Class zSheetSettings
    Enum dataType
        Text
        Number
        Money
        CheckBox
        ComboBox
    End Enum

    Private Class settingCell
        Public Value As String = ""
        Public Desc As String = ""
        Public Type As String = ""
    End Class

    Private CacheLoaded As Boolean = False
    Private Cache As New Dictionary(Of String, settingCell)
    Private LastWorkbookName As String = ""

    ''' <summary>
    ''' Settings-sheet cell that records whether [Unlock] has released the setup button.
    ''' </summary>
    Public ReadOnly Property WelneNex_SetupButtonLockedCell As String
        Get
            Return "A2"
        End Get
    End Property

    ''' <summary>
    ''' The settings sheet of the active workbook, or Nothing when it has none.
    ''' </summary>
    Private Function GetSettingsSheet() As Excel._Worksheet
        Try
            Dim app As Excel._Application = excelHelper.Excel
            Return DirectCast(app.Sheets(settings.settingsSheetName), Excel._Worksheet)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function testDoesSettingsSheetExist() As Boolean
        Return Not IsNothing(GetSettingsSheet())
    End Function

    ''' <summary>
    ''' Returns 0 when the workbook already has its settings sheet, 1 when one was added (hidden,
    ''' the active sheet stays selected) and 2 when askUser is set and the user declined.
    ''' </summary>
    Public Function testIfSettingSheetExistsAndCreate(ByVal askUser As Boolean) As Long
        If testDoesSettingsSheetExist() Then Return 0

        If askUser Then
            If MsgBox("This workbook is not set up for " & ApplicationName & " yet." & vbCrLf & vbCrLf &
                      "Add the (hidden) settings sheet " & settings.settingsSheetName & " to it?",
                      MsgBoxStyle.Question + MsgBoxStyle.YesNo, ApplicationName) = MsgBoxResult.No Then
                Return 2
            End If
        End If

        LastErrorPosition2 = "testIfSettingSheetExistsAndCreate create"
        Dim InhibitIsOnAlready As Boolean = IsInhibitEvent()
        SetInhibitEvent(True)
        Try
            Dim returnToSheet As String = excelHelper.ActiveSheetGetName()
            Dim app As Excel._Application = excelHelper.Excel
            Dim ws As Excel._Worksheet = DirectCast(app.Sheets.Add(), Excel._Worksheet)
            ws.Name = settings.settingsSheetName
            ws.Visible = Excel.XlSheetVisibility.xlSheetHidden
            excelHelper.WorkbookSelectSheet(returnToSheet)
        Finally
            If Not InhibitIsOnAlready Then SetInhibitEvent(False)
        End Try
        ClearCache()
        Return 1
    End Function

    Public Sub ClearCache()
        CacheLoaded = False
    End Sub

    ''' <summary>
    ''' Reads every row of the settings range (columns A to C) into the cache. A workbook without
    ''' the settings sheet gives an empty cache.
    ''' </summary>
    Public Sub CacheLoad()
        LastErrorPosition2 = "zSheetSettings.CacheLoad"
        Cache.Clear()
        Dim ws As Excel._Worksheet = GetSettingsSheet()
        If Not IsNothing(ws) Then
            Dim lastRow As Long = 0
            Dim lastCol As Long = 0
            ' "A1:C200" -> the row of its bottom-right cell, 200.
            Dim range As String = settings.settingsSheetRange
            excelHelper.FuncGetColRowFromRange(Mid(range, InStrRev(range, ":") + 1), lastRow, lastCol)
            For r As Long = 1 To lastRow
                Dim value As String = NullToBlank(ws.Range("A" & r).Text, "")
                Dim desc As String = NullToBlank(ws.Range("B" & r).Text, "")
                Dim type As String = NullToBlank(ws.Range("C" & r).Text, "")
                If value <> "" Or desc <> "" Or type <> "" Then
                    Cache("A" & r) = New settingCell With {.Value = value, .Desc = desc, .Type = type}
                End If
            Next
        End If
        CacheLoaded = True
    End Sub

    Private Sub CacheLoadIfNeedBe()
        If Not CacheLoaded Then CacheLoad()
    End Sub

    ''' <summary>
    ''' The stored text of a setting, "" when it was never set.
    ''' </summary>
    Public Function GetSettingByRangeNoConversion(ByVal Ref As String) As String
        CacheLoadIfNeedBe()
        Ref = UCase(Ref.Replace("$", ""))
        If Cache.ContainsKey(Ref) Then Return Cache(Ref).Value
        Return ""
    End Function

    ''' <summary>
    ''' The setting converted by its stored type: CheckBox gives a Boolean (a leading T is True),
    ''' Number and Money a Double, others the text. A setting never stored gives DefaultValue; for
    ''' example A50, which no window writes, read with False gives False.
    ''' </summary>
    Public Function GetSettingByRangeWithConversion(ByVal Ref As String, Optional ByVal DefaultValue As Object = "") As Object
        CacheLoadIfNeedBe()
        Ref = UCase(Ref.Replace("$", ""))
        If Not Cache.ContainsKey(Ref) Then Return DefaultValue

        Dim cell As settingCell = Cache(Ref)
        Select Case cell.Type
            Case dataType.CheckBox.ToString
                Return UCase(Left(cell.Value, 1)) = "T"
            Case dataType.Number.ToString, dataType.Money.ToString
                Return ConvertStringToDouble(cell.Value)
        End Select
        Return cell.Value
    End Function

    ''' <summary>
    ''' Writes the value into Ref on the settings sheet (creating the sheet if it is missing), with
    ''' the description in column B when one is given and the data type name in column C.
    ''' </summary>
    Public Sub SettingSaveToSheet(ByVal Ref As String, ByVal value As Object, Optional ByVal Desc As String = "", Optional ByVal type As dataType = dataType.Text)
        LastErrorPosition2 = "SettingSaveToSheet " & Ref
        CacheLoadIfNeedBe()
        Ref = UCase(Ref.Replace("$", ""))

        Dim text As String
        If type = dataType.CheckBox Then
            If TypeOf value Is Boolean Then
                text = IIf(value, "TRUE", "FALSE")
            Else
                text = IIf(UCase(Left(NullToBlank(value, ""), 1)) = "T", "TRUE", "FALSE")
            End If
        Else
            text = NullToBlank(value, "")
        End If

        If testIfSettingSheetExistsAndCreate(False) = 1 Then CacheLoad()
        Dim ws As Excel._Worksheet = GetSettingsSheet()
        Dim row As Long = 0
        Dim col As Long = 0
        excelHelper.FuncGetColRowFromRange(Ref, row, col)

        Dim InhibitIsOnAlready As Boolean = IsInhibitEvent()
        SetInhibitEvent(True)
        Try
            ' Text goes in behind an apostrophe, as typed text, so Excel keeps it as it is (a code
            ' such as 00123 does not become the number 123).
            Select Case type
                Case dataType.Text, dataType.ComboBox
                    ws.Range(Ref).Value = IIf(text = "", "", "'" & text)
                Case Else
                    ws.Range(Ref).Value = text
            End Select
            If Desc <> "" Then ws.Range("B" & row).Value = Desc
            ws.Range("C" & row).Value = type.ToString
        Finally
            If Not InhibitIsOnAlready Then SetInhibitEvent(False)
        End Try

        If Not Cache.ContainsKey(Ref) Then Cache(Ref) = New settingCell
        Cache(Ref).Value = text
        If Desc <> "" Then Cache(Ref).Desc = Desc
        Cache(Ref).Type = type.ToString
    End Sub

    ''' <summary>
    ''' True when the active workbook is not the one the cache was read from; the cache is then
    ''' dropped and the structure is told to reload.
    ''' </summary>
    Public Function CheckIfWorkbookHasChanged() As Boolean
        Dim WorkbookName As String = ""
        Try
            Dim app As Excel._Application = excelHelper.Excel
            WorkbookName = app.ActiveWorkbook.Name
        Catch ex As Exception
        End Try
        If WorkbookName = LastWorkbookName Then Return False

        LastWorkbookName = WorkbookName
        ClearCache()
        templateStructControl.ChgWorkbookHasChanged(True)
        Return True
    End Function

    ''' <summary>
    ''' Keeps "Data starts at row" (A26) with the data when whole rows are inserted or deleted at or
    ''' above the tag line. Whether rows came or went is seen from where the tag line now is: with
    ''' the tag line at row 28 and rows 5:6 changed, finding it at row 30 means two rows were
    ''' inserted, at row 26 that two were deleted. Column changes and lower rows leave A26 alone.
    ''' </summary>
    Public Sub processAnInsertInTransactionStructure(ByVal rangeAddress As String)
        LastErrorPosition2 = "processAnInsertInTransactionStructure " & rangeAddress
        ' "$5:$6," gives rows 5 to 6; a column address such as "$C:$C," has no row numbers.
        Dim rows() As String = rangeAddress.Replace("$", "").Split(","c)(0).Split(":"c)
        If rows.Length <> 2 OrElse Not IsNumeric(rows(0)) OrElse Not IsNumeric(rows(1)) Then Exit Sub

        Dim firstRow As Long = CLng(rows(0))
        Dim rowCount As Long = CLng(rows(1)) - firstRow + 1
        Dim tagRow As Long = templateStructure.WelneNex_TagRow
        If tagRow = 0 Or firstRow > tagRow Then Exit Sub

        Dim tag As zTag = templateStructure.tagDefinitions.GetTagByID(TagIDs.TAGONE)
        If IsNothing(tag) Then Exit Sub
        If tag.ExcelColumnNo = 0 Then Exit Sub

        Dim shift As Long = 0
        If TagNameInRow(tagRow + rowCount, tag.ExcelColumnNo) = tag.PostransName Then
            shift = rowCount
        ElseIf tagRow - rowCount > 0 AndAlso TagNameInRow(tagRow - rowCount, tag.ExcelColumnNo) = tag.PostransName Then
            shift = -rowCount
        End If

        If shift <> 0 Then
            Dim dataStartRow As Long = ConvertStringToDouble(GetSettingByRangeNoConversion("A26"))
            If dataStartRow = 0 Then dataStartRow = templateStructure.WelneNex_DataStartRow
            SettingSaveToSheet("A26", dataStartRow + shift, "Data starts at row", dataType.Number)
        End If
    End Sub

    Private Function TagNameInRow(ByVal row As Long, ByVal col As Long) As String
        Dim opt As New zTagNameOption
        Return opt.getTagName(excelHelper.ActiveSheetGetCellTextByRef(row, col), 0)
    End Function
End Class
