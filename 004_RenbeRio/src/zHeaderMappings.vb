''' <summary>
''' Maps the header tags of a transaction template to their cells and reads and writes their
''' values. A header tag sits above the tag line: its cell holds the header value and the first
''' line of the cell's comment names the tag (with any option markers, e.g. "THDate!"); the label
''' to its left ("Date:") is plain text. Header tags placed in the tag line instead are recorded as
''' mapped without a header cell, so rows supply their values (see OverideHeaderValue).
''' </summary>
Public Class zHeaderMappings

    ''' <summary>
    ''' One mapped header tag. Row and Col are 0 for a header tag that sits in the tag line.
    ''' </summary>
    Public Class headerCell
        Public TagID As Long = 0
        Public Row As Long = 0
        Public Col As Long = 0
        Public DontClear As Boolean = False
        Public DoNotTrim As Boolean = False
        ''' <summary>
        ''' Value read by the last load with values, or set by OverideHeaderValue / a write.
        ''' </summary>
        Public Value As Object = Nothing
        Public ValueLoaded As Boolean = False

        Public ReadOnly Property InHeader As Boolean
            Get
                Return Row > 0
            End Get
        End Property

        Public ReadOnly Property CellRef As String
            Get
                If Row = 0 Then Return ""
                Return excelHelper.FuncGetColumnLetterFromNumber(Col) & Row
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Header cells by tag ID, filled by ActiveSheetLoadHeaderx and emptied by reset.
    ''' </summary>
    Public headerCells As New Dictionary(Of Long, headerCell)

    ''' <summary>
    ''' Cell of the last header value read, "" when that tag has no header cell; doHeaderError
    ''' selects it to show the user where the problem is.
    ''' </summary>
    Public LastCellRef As String = ""

    ''' <summary>
    ''' Tags found in more than one header cell at the last scan, reported by validateHeaderTags.
    ''' </summary>
    Private duplicateCells As New List(Of String)

    Public Sub reset()
        headerCells.Clear()
        duplicateCells.Clear()
        LastCellRef = ""
    End Sub

    ''' <summary>
    ''' Scans the rows above the tag line for tagged cells (rescanCells), adds the header tags of
    ''' the tag line unless aboveTagLineOnly, and reads the header values when readValues is set.
    ''' Without rescanCells only the values of the cells already mapped are read again.
    ''' </summary>
    Public Sub ActiveSheetLoadHeaderx(Optional ByVal readValues As Boolean = True, Optional ByVal rescanCells As Boolean = True, Optional ByVal aboveTagLineOnly As Boolean = False)
        LastErrorPosition2 = "ActiveSheetLoadHeaderx stage 1"
        Dim tagRow As Long = templateStructure.WelneNex_TagRow

        If rescanCells Then
            reset()
            If tagRow > 1 Then
                Dim lastCol As Long = excelHelper.FuncGetColNoFromLetter(excelHelper.ActiveSheetGetLastCol(True))
                For r As Long = 1 To tagRow - 1
                    For c As Long = 1 To lastCol
                        ' A1's comment holds the template's settings, not a tag.
                        If r = 1 And c = 1 Then Continue For
                        Dim comment As String = ActiveSheetGetCommentFromCell(r, c)
                        If comment <> "" Then
                            Dim opt As New zTagNameOption
                            Dim tag As zTag = templateStructure.tagDefinitions.GetTagByName(opt.getTagName(comment, 0), True)
                            If Not IsNothing(tag) Then
                                If headerCells.ContainsKey(tag.TagID) Then
                                    duplicateCells.Add(tag.PostransName & " (" & headerCells(tag.TagID).CellRef & " and " & excelHelper.FuncGetColumnLetterFromNumber(c) & r & ")")
                                Else
                                    headerCells.Add(tag.TagID, New headerCell With {.TagID = tag.TagID, .Row = r, .Col = c,
                                                                                    .DontClear = opt.headerCellDontClearEnabled,
                                                                                    .DoNotTrim = opt.doNotTrim})
                                End If
                            End If
                        End If
                    Next
                Next
            End If

            LastErrorPosition2 = "ActiveSheetLoadHeaderx stage 2"
            If Not aboveTagLineOnly Then
                For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
                    If kvp.Value.ExcelColumnNo > 0 And kvp.Value.HeaderTab Then
                        If Not headerCells.ContainsKey(kvp.Key) Then headerCells.Add(kvp.Key, New headerCell With {.TagID = kvp.Key})
                    End If
                Next
            End If
        End If

        If readValues Then
            LastErrorPosition2 = "ActiveSheetLoadHeaderx stage 3"
            For Each hc As headerCell In headerCells.Values
                If hc.InHeader Then
                    hc.Value = ReadCellValue(hc)
                    hc.ValueLoaded = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The first line of the cell's comment, which for a tagged cell is the tag name with its
    ''' option markers; "" for a cell without a comment.
    ''' </summary>
    Public Function ActiveSheetGetCommentFromCell(ByVal row As Long, ByVal col As Long) As String
        Dim comment As String = NullToBlank(excelHelper.ActiveSheetGetCellCommentRef(row, col), "")
        If comment = "" Then Return ""
        Return Trim(comment.Replace(vbCr, "").Split(CChar(vbLf))(0))
    End Function

    ''' <summary>
    ''' Reads a header cell and converts it by the tag's data type: a Date for dates, a Double for
    ''' numbers and amounts, a Boolean for yes/no tags (Y, YES, T, TRUE, 1 count as yes), trimmed
    ''' text for the rest unless the tag is marked don't-trim. A blank cell gives Nothing.
    ''' </summary>
    Private Function ReadCellValue(ByVal hc As headerCell) As Object
        Return ConvertValue(hc.TagID, excelHelper.ActiveSheetGetCellTextByRef(hc.Row, hc.Col), hc.DoNotTrim)
    End Function

    Private Function ConvertValue(ByVal TagID As Long, ByVal text As String, ByVal DoNotTrim As Boolean) As Object
        text = NullToBlank(text, "")
        If Trim(text) = "" Then Return Nothing

        Dim tag As zTag = templateStructure.tagDefinitions.GetTagByID(TagID)
        Dim type As dataType = dataType.tText
        If Not IsNothing(tag) Then type = tag.DataTypeID

        Select Case type
            Case dataType.tDate, dataType.tDateBlank
                If IsDate(text) Then Return CDate(text)
                Return Trim(text)
            Case dataType.tDouble, dataType.tCurrency, dataType.tInteger
                Return ConvertStringToDouble(text)
            Case dataType.tYesNo10, dataType.tYesNoTF, dataType.tYesNo_10
                Select Case UCase(Trim(text))
                    Case "Y", "YES", "T", "TRUE", "1", "-1"
                        Return True
                End Select
                Return False
        End Select
        If DoNotTrim Then Return text
        Return Trim(text)
    End Function

    ''' <summary>
    ''' The header value of a tag, converted by its data type (see ReadCellValue), or Nothing when
    ''' the tag has no value. LastCellRef is left on the tag's header cell ("" when it has none).
    ''' </summary>
    Public Function GetHeaderCellValueByTagID(ByVal TagID As Long) As Object
        LastCellRef = ""
        If Not headerCells.ContainsKey(TagID) Then Return Nothing

        Dim hc As headerCell = headerCells(TagID)
        LastCellRef = hc.CellRef
        If hc.ValueLoaded Or Not hc.InHeader Then Return hc.Value
        Return ReadCellValue(hc)
    End Function

    ''' <summary>
    ''' The text of the tag's header cell read straight from the sheet, "" when the tag has no
    ''' header cell. With setLastCellRef the cell also becomes LastCellRef.
    ''' </summary>
    Public Function GetHeaderCellValueStringDirectByTagID(ByVal TagID As Long, Optional ByVal setLastCellRef As Boolean = False) As String
        Dim r As Long = 0
        Dim c As Long = 0
        GetHeaderCell_RC_ByTagID(TagID, r, c)
        If setLastCellRef Then LastCellRef = GetHeaderCellRefByTagID(TagID)
        If r = 0 Then Return ""
        Return NullToBlank(excelHelper.ActiveSheetGetCellTextByRef(r, c), "")
    End Function

    ''' <summary>
    ''' True when the tag is in the header or, as a header tag, in the tag line.
    ''' </summary>
    Public Function IsHeaderTagIDMapped(ByVal TagID As Long) As Boolean
        Return headerCells.ContainsKey(TagID)
    End Function

    ''' <summary>
    ''' True only when the tag has its own cell above the tag line.
    ''' </summary>
    Public Function IsHeaderTagIDinHeader(ByVal TagID As Long) As Boolean
        If Not headerCells.ContainsKey(TagID) Then Return False
        Return headerCells(TagID).InHeader
    End Function

    Public Function GetHeaderCellRefByTagID(ByVal TagID As Long) As String
        If Not headerCells.ContainsKey(TagID) Then Return ""
        Return headerCells(TagID).CellRef
    End Function

    ''' <summary>
    ''' Row and column of the tag's header cell, both 0 when it has none.
    ''' </summary>
    Public Sub GetHeaderCell_RC_ByTagID(ByVal TagID As Long, ByRef row As Long, ByRef col As Long)
        row = 0
        col = 0
        If headerCells.ContainsKey(TagID) Then
            row = headerCells(TagID).Row
            col = headerCells(TagID).Col
        End If
    End Sub

    ''' <summary>
    ''' The tag whose header cell is at row, col, or Nothing.
    ''' </summary>
    Public Function findTagByRC(ByVal row As Long, ByVal col As Long) As zTag
        For Each hc As headerCell In headerCells.Values
            If hc.Row = row And hc.Col = col Then
                Return templateStructure.tagDefinitions.GetTagByID(hc.TagID)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes a value into the tag's header cell and keeps it as the tag's header value. A tag
    ''' without a header cell is left alone. Events stay inhibited during the write, so the new
    ''' value does not start a lookup, unless triggerLookup is set.
    ''' </summary>
    Public Sub WriteToCellValueByTagID(ByVal TagID As Long, ByVal value As String, Optional ByVal triggerLookup As Boolean = False)
        If Not IsHeaderTagIDinHeader(TagID) Then Exit Sub
        Dim hc As headerCell = headerCells(TagID)

        Dim InhibitIsOnAlready As Boolean = IsInhibitEvent()
        If Not triggerLookup Then SetInhibitEvent(True)
        Try
            excelHelper.ActiveSheetSetCellTextRef(hc.Row, hc.Col, value)
        Finally
            If Not InhibitIsOnAlready Then SetInhibitEvent(False)
        End Try
        hc.Value = ConvertValue(TagID, value, hc.DoNotTrim)
        hc.ValueLoaded = True
    End Sub

    ''' <summary>
    ''' Replaces a tag's header value with one taken from a row, without touching the sheet; with
    ''' addToExisting the two are added as numbers (e.g. payment amounts over several lines). A
    ''' header tag not mapped yet is mapped without a cell.
    ''' </summary>
    Public Sub OverideHeaderValue(ByVal value As String, ByVal TagID As Long, ByVal addToExisting As Boolean)
        If Not headerCells.ContainsKey(TagID) Then headerCells.Add(TagID, New headerCell With {.TagID = TagID})
        Dim hc As headerCell = headerCells(TagID)

        If addToExisting And Not IsNothing(hc.Value) Then
            hc.Value = ConvertStringToDouble(CStr(hc.Value)) + ConvertStringToDouble(value)
        Else
            hc.Value = ConvertValue(TagID, value, hc.DoNotTrim)
        End If
        hc.ValueLoaded = True
    End Sub

    ''' <summary>
    ''' Checks the header before an import: every tag above the tag line must be one allowed in the
    ''' header, and no tag may be there twice. The first problem is shown, its cell selected, and
    ''' False returned.
    ''' </summary>
    Public Function validateHeaderTags() As Boolean
        LastErrorPosition2 = "validateHeaderTags"
        If headerCells.Count = 0 Then ActiveSheetLoadHeaderx(False, True, False)

        If duplicateCells.Count > 0 Then
            MsgBox("Tag " & duplicateCells(0) & " is in the header more than once.", MsgBoxStyle.Critical, ApplicationName)
            Return False
        End If

        For Each hc As headerCell In headerCells.Values
            If hc.InHeader Then
                Dim tag As zTag = templateStructure.tagDefinitions.GetTagByID(hc.TagID)
                If Not IsNothing(tag) Then
                    If Not (tag.HeaderTab Or tag.HeaderOnly) Then
                        LastCellRef = hc.CellRef
                        excelHelper.ActiveSheetSelectCellRange(LastCellRef)
                        MsgBox("Tag " & tag.PostransName & " in cell " & LastCellRef & " can only be used in row " & templateStructure.WelneNex_TagRow & ".", MsgBoxStyle.Critical, ApplicationName)
                        Return False
                    End If
                End If
            End If
        Next
        Return True
    End Function
End Class
