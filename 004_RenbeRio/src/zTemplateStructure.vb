Imports System.Xml

''' <summary>
''' The in-memory model of the active template sheet (Globals.templateStructure): the tag
''' definitions of the template type named in A1, the tag row and data rows, a row cursor for the
''' import and extract loops, the override-header bookkeeping and the filter line.
''' Layout: a static template has its tags in row 1 (A1's comment holds the type and settings),
''' the filter line in row 2, the column headings in row 3 and data from row 4. A transaction
''' template has header cells at the top, the [Clear] defaults row above the tag row, the tag row,
''' the headings row and the data, which starts at settings-sheet A26 (default 30).
''' Tag 1 is the status column (POSTED, UPDATED, ERROR:..., DELETE), tag 2 the change-tracking
''' column: the CRC of the row when it was last posted or extracted, "_n" while a transaction line
''' is pending.
''' </summary>
Public Class zTemplateStructure

    Private Const StaticTagRow As Long = 1
    Private Const StaticDataStartRow As Long = 4
    Private Const TransDataStartRowDefault As Long = 30
    Private Const DeleteRequest As String = "DELETE"
    Private Const NotSetNumber As Double = -9999
    Private Const ExcelLastRow As Long = 1048576

    Public WelneNex_TagRow As Long = 0
    Public WelneNex_DataStartRow As Long = 0
    ''' <summary>
    ''' Last used row of the sheet when its contents were last loaded.
    ''' </summary>
    Public WelneNex_DataEndRow As Long = 0
    ''' <summary>
    ''' Columns read by RowGetEOFText; 0 uses the column of the template's EOF tag. The secondary
    ''' column is read when the main one is blank.
    ''' </summary>
    Public MainColumnEOFNo As Long = 0
    Public SecondaryColumnEOFNo As Long = 0

    ''' <summary>
    ''' Captions of the Tags window lists; an empty caption hides its list.
    ''' </summary>
    Public Tab1 As String = "Tags"
    Public Tab2 As String = ""
    Public Tab3 As String = ""
    Public TemplateType_TypeName As String = ""
    Public TemplateType_NoFilter As Boolean = False
    Public TemplateType_ExtractOfferPrevCodes As Boolean = False
    ''' <summary>
    ''' Licence product the template type needs, "" for the main product.
    ''' </summary>
    Public overideProductCode As String = ""
    Public LastExtractTable As String = ""
    Public SuperFast As Boolean = False
    ''' <summary>
    ''' Set to skip the next MoveCursorToFirstCell.
    ''' </summary>
    Public donMoveToFirstCell As Boolean = False

    Public RowCurrent As Long = 0
    ''' <summary>
    ''' Set by RowCRCCheck: the row had no stored CRC, so it has never been posted.
    ''' </summary>
    Public CRClastCRCwasBlank As Boolean = False
    ''' <summary>
    ''' Warnings gathered while the current row was read or written, each starting with ":".
    ''' </summary>
    Public RowWarning As New System.Text.StringBuilder

    ''' <summary>
    ''' Header tags placed on the tag row whose value the imports record as the transaction's
    ''' (OverideHeaderTags): a row value that differs from HeaderValue starts a new transaction.
    ''' </summary>
    Public PointerToTagsOverideHeader As New Dictionary(Of Long, zTagOverideHeader)
    ''' <summary>
    ''' The header tags the imports record with Import_ReadOverideHeaderValuesHaveChanged_Set: type,
    ''' contact, date and references; a journal's narration and date. Other header tags on the tag
    ''' row only override the header's value for their row.
    ''' </summary>
    Private Shared ReadOnly OverideHeaderTags As String() = {"THTransType", "THContact", "THTransDate", "THTransRef", "THRef", "CoID", "CoName", "CoAccountNum", "CoContactNum", "THNarration", "THDate"}

    Public tagDefinitions As New zTagDefinitions
    Public filterDefinitions As New zFilterDefinitions

    Private LoadedTypeCode As String = ""
    Private IsTransaction As Boolean = False
    Private TagLineRead As Boolean = False
    ''' <summary>
    ''' Tags whose tag-row cell carries the don't-trim marker.
    ''' </summary>
    Private DoNotTrimTags As New HashSet(Of Long)
    Private LastRowCRC As Long = 0
    Private WarningTotal As Long = 0
    Private RowWarningsCounted As Boolean = False
    Private DeletionAsked As Boolean = False
    Private DeletionAllowed As Boolean = False
    ''' <summary>
    ''' Rows of the transaction being built, marked pending in the CRC column.
    ''' </summary>
    Private TransactionRows As New List(Of Long)

    Public ReadOnly Property MainColumnPOSTEDNo As Long
        Get
            Return tagDefinitions.GetTagColumnByID(TagIDs.TAGONE)
        End Get
    End Property

    Public ReadOnly Property MainColumnCRCNo As Long
        Get
            Return tagDefinitions.GetTagColumnByID(TagIDs.TAGCRC)
        End Get
    End Property

#Region "Layout"
    Public Function GetDefaultRowNumberForData() As Long
        Return WelneNex_DataStartRow
    End Function

    ''' <summary>
    ''' 0 when no template is loaded.
    ''' </summary>
    Public Function GetDefaultRowNumberForTags() As Long
        Return WelneNex_TagRow
    End Function

    Public Function GetDefaultRowNumberForTypeName() As String
        Return TemplateType_TypeName & " tag row " & WelneNex_TagRow & ", data from row " & WelneNex_DataStartRow
    End Function

    ''' <summary>
    ''' Sets the tag and data rows for a static or a transaction template; a transaction template
    ''' takes its data start row from settings-sheet A26 and has its tag row two rows above it.
    ''' </summary>
    Public Sub SetWelneNexRowNumbers(ByVal isTransaction As Boolean)
        If isTransaction Then
            Dim dataRow As Long = CLng(ConvertStringToDouble(sheetSettings.GetSettingByRangeNoConversion("A26")))
            If dataRow <= 2 Then dataRow = TransDataStartRowDefault
            WelneNex_DataStartRow = dataRow
            WelneNex_TagRow = dataRow - 2
        Else
            WelneNex_TagRow = StaticTagRow
            WelneNex_DataStartRow = StaticDataStartRow
        End If
        templateStructControl.SetIsTransaction(isTransaction, WelneNex_DataStartRow)
    End Sub

    ''' <summary>
    ''' Puts the cursor on the first header cell of the cursor path (transaction templates) or on
    ''' the first data cell, unless donMoveToFirstCell asked to skip this once.
    ''' </summary>
    Public Sub MoveCursorToFirstCell(ByVal headerFirst As Boolean)
        If donMoveToFirstCell Then
            donMoveToFirstCell = False
            Exit Sub
        End If
        If WelneNex_DataStartRow = 0 Then Exit Sub
        Dim firstCell As String = ""
        If headerFirst And IsTransaction Then
            firstCell = Trim(Tools.Text.ExtractCode(a1SheetSettings.HeaderCursorPath & ",", False, ","))
        End If
        If firstCell = "" Then
            Dim col As String = Trim(Tools.Text.ExtractCode(a1SheetSettings.LineCursorPath & ",", False, ","))
            If col = "" Then col = "A"
            firstCell = col & WelneNex_DataStartRow
        End If
        excelHelper.ActiveSheetSelectCellRange(firstCell)
    End Sub

    ''' <summary>
    ''' The first blank cell in the EOF column ends a static import, so rows left after a gap are
    ''' sorted up on the EOF column first. A sheet without gaps is left in its order.
    ''' </summary>
    Public Sub sortSheetBeforeImport()
        If IsTransaction Or WelneNex_DataStartRow = 0 Then Exit Sub
        Dim eofCol As Long = EOFColumn()
        If eofCol = 0 Then Exit Sub
        Dim lastRow As Long = CLng(Val(excelHelper.ActiveSheetGetLastRow()))
        Dim gapFound As Boolean = False
        For r As Long = WelneNex_DataStartRow To lastRow
            If Trim(excelHelper.ActiveSheetGetCellTextByRef(r, eofCol)) = "" Then
                gapFound = True
            ElseIf gapFound Then
                Dim rangeRef As String = "A" & WelneNex_DataStartRow & ":" & excelHelper.ActiveSheetGetLastCol(True) & lastRow
                Dim key As String = excelHelper.FuncGetColumnLetterFromNumber(eofCol) & WelneNex_DataStartRow
                excelHelper.ActiveSheetSortRange(rangeRef, key, zExcel.xlSortOrder.xlAscending, "", zExcel.xlSortOrder.xlAscending, "", zExcel.xlSortOrder.xlAscending)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Notes the last used row; cells are read from the sheet as they are needed.
    ''' </summary>
    Public Sub ActiveSheetContentsLoad(ByVal toRow As Long)
        WelneNex_DataEndRow = CLng(Val(excelHelper.ActiveSheetGetLastRow()))
    End Sub

    Public Sub ActiveSheetContentsRelease()
        SuperFast = False
    End Sub
#End Region

#Region "Loading the tags"
    ''' <summary>
    ''' Loads the tag definitions of a template type from LocalTagsDirectory\&lt;type&gt;.xml.
    ''' Returns "True" when loaded (or already loaded), "False" when the type has no definitions,
    ''' and "STARTNEW" when A1 names no type, so the caller can offer a new template.
    ''' </summary>
    Public Function loadTagsFromDB(ByVal templateID As String, ByVal changeNumberFormat As Boolean) As String
        templateID = UCase(Trim(NullToBlank(templateID)))
        LastErrorPosition2 = "loadTagsFromDB " & templateID
        If templateID = "" Then
            ClearTemplate()
            Return "STARTNEW"
        End If
        If templateID = LoadedTypeCode And tagDefinitions.tagList.Count > 0 Then
            ' Another sheet of the same type has its own columns: its tag row is read again.
            TagLineRead = False
            SetWelneNexRowNumbers(IsTransaction)
            templateStructControl.SetCellA1(templateID)
            If changeNumberFormat Then SetTagColumnNumberFormats()
            Return "True"
        End If

        Dim fileName As String = settings.LocalTagsDirectory & "\" & templateID & ".xml"
        If Not My.Computer.FileSystem.FileExists(fileName) Then
            ClearTemplate()
            MsgBox("No tag definitions for template type '" & templateID & "' (" & fileName & ").", MsgBoxStyle.Critical, ApplicationName)
            Return "False"
        End If

        ClearTemplate()
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(fileName)

        Dim typeNode As XmlNode = doc.DocumentElement.SelectSingleNode("/dataroot/zzzExportTemplateType")
        If Not IsNothing(typeNode) Then
            TemplateType_TypeName = NodeText(typeNode, "TypeName")
            IsTransaction = NodeFlag(typeNode, "IsTransaction")
            Tab1 = NodeText(typeNode, "Tab1")
            Tab2 = NodeText(typeNode, "Tab2")
            Tab3 = NodeText(typeNode, "Tab3")
            TemplateType_NoFilter = NodeFlag(typeNode, "NoFilter")
            TemplateType_ExtractOfferPrevCodes = NodeFlag(typeNode, "ExtractOfferPrevCodes")
            overideProductCode = NodeText(typeNode, "ProductCode")
        End If
        If TemplateType_TypeName = "" Then TemplateType_TypeName = templateID

        For Each node As XmlNode In doc.DocumentElement.SelectNodes("/dataroot/zzzExportTags")
            Dim tag As New zTag
            With tag
                .TagID = CLng(Val(NodeText(node, "TagID")))
                .PostransName = NodeText(node, "TagName")
                .ShortName = NodeText(node, "ShortName")
                .Description = NodeText(node, "Description")
                .DataTypeID = CLng(Val(NodeText(node, "DataType")))
                .TextLength = CLng(Val(NodeText(node, "TextLength")))
                .SQLName = NodeText(node, "SQLName")
                .ConID = CLng(Val(NodeText(node, "ConID")))
                .ConversionList = NodeText(node, "ConversionList")
                .LookupAssociated = NodeText(node, "LookupAssociated")
                .ModuleCode = NodeText(node, "ModuleCode")
                .DevNote = NodeText(node, "DevNote")
                .CellCommentWebSite = NodeText(node, "CellCommentWebSite")
                .EOF = NodeFlag(node, "EOF")
                .SQLPrimaryKey = NodeFlag(node, "PrimaryKey")
                .HeaderOnly = NodeFlag(node, "HeaderOnly")
                .HeaderTab = NodeFlag(node, "HeaderTab")
                .ReadOnlyValue = NodeFlag(node, "ReadOnly")
                .ProVersion = NodeFlag(node, "ProVersion")
                .ProcessManuallyImport = NodeFlag(node, "ManualImport")
                .Hide = NodeFlag(node, "Hide")
                .TabNo = CLng(Val(NodeText(node, "Tab")))
                If .DataTypeID = 0 Then .DataTypeID = dataType.tText
            End With
            If tag.TagID <> 0 And tag.PostransName <> "" And Not tagDefinitions.tagList.ContainsKey(tag.TagID) Then
                tagDefinitions.tagList.Add(tag.TagID, tag)
            End If
        Next

        LoadedTypeCode = templateID
        SetWelneNexRowNumbers(IsTransaction)
        templateStructControl.SetCellA1(templateID)

        ' Customised fields from the network ServerSettings.txt edit or copy these tags.
        Dim serverSettings As New zServerSettings
        serverSettings.processUserDefineFields(templateID)
        If changeNumberFormat Then SetTagColumnNumberFormats()
        Return "True"
    End Function

    ''' <summary>
    ''' Gives each tag column on the sheet's tag row, from the first data row down, the number format
    ''' of its tag's data type: text as text (so a code such as 090 keeps its zero), dates in the
    ''' format a new template's date cell gets, numbers as General (rows are imported from the cells'
    ''' text, which a fixed-decimals format would round). Yes/no and other columns are left.
    ''' </summary>
    Private Sub SetTagColumnNumberFormats()
        If WelneNex_TagRow <= 0 Then Exit Sub
        Dim lastCol As Long = excelHelper.FuncGetColNoFromLetter(excelHelper.ActiveSheetGetLastCol(True))
        Dim opt As New zTagNameOption
        For c As Long = 1 To lastCol
            Dim tag As zTag = tagDefinitions.GetTagByName(opt.getTagName(excelHelper.ActiveSheetGetCellTextByRef(WelneNex_TagRow, c), 0), True)
            If IsNothing(tag) Then Continue For
            Dim numberFormat As String
            Select Case tag.DataTypeID
                Case dataType.tText, dataType.tMemo : numberFormat = "@"
                Case dataType.tDate, dataType.tDateBlank : numberFormat = "dd MMM yyyy"
                Case dataType.tDouble, dataType.tInteger, dataType.tCurrency : numberFormat = "General"
                Case Else : Continue For
            End Select
            Dim col As String = excelHelper.FuncGetColumnLetterFromNumber(c)
            excelHelper.ActiveSheetCellFormatNumber(col & WelneNex_DataStartRow & ":" & col & ExcelLastRow, numberFormat)
        Next
    End Sub

    ''' <summary>
    ''' Loads the tags of the type a new sheet is made for.
    ''' </summary>
    Public Function GetTypeOfTemplateAndLoadTagsFromDB(ByVal templateID As String) As Boolean
        Return loadTagsFromDB(templateID, False) = "True"
    End Function

    Private Sub ClearTemplate()
        tagDefinitions.tagList.Clear()
        PointerToTagsOverideHeader.Clear()
        DoNotTrimTags.Clear()
        LoadedTypeCode = ""
        TagLineRead = False
        IsTransaction = False
        TemplateType_TypeName = ""
        TemplateType_NoFilter = False
        TemplateType_ExtractOfferPrevCodes = False
        overideProductCode = ""
        Tab1 = "Tags" : Tab2 = "" : Tab3 = ""
        WelneNex_TagRow = 0
        WelneNex_DataStartRow = 0
        MainColumnEOFNo = 0
        SecondaryColumnEOFNo = 0
    End Sub

    Private Shared Function NodeText(ByVal node As XmlNode, ByVal name As String) As String
        Dim child As XmlNode = node.SelectSingleNode(name)
        If IsNothing(child) Then Return ""
        Return Trim(child.InnerText)
    End Function

    ''' <summary>
    ''' Access exports yes/no fields as 1/0 (or -1); True/Yes are accepted too.
    ''' </summary>
    Private Shared Function NodeFlag(ByVal node As XmlNode, ByVal name As String) As Boolean
        Select Case UCase(NodeText(node, name))
            Case "1", "-1", "TRUE", "YES"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Maps each tag named on the tag row to its column, then sets the EOF column. On transaction
    ''' templates the header structure above the tag row is read too, and with includeTagLine the
    ''' OverideHeaderTags found on the tag row become override headers.
    ''' </summary>
    Public Function ReadTagLineFromRow(ByVal isStatic As Boolean, ByVal includeTagLine As Boolean, ByVal fromScratch As Boolean) As Boolean
        LastErrorPosition2 = "ReadTagLineFromRow"
        If tagDefinitions.tagList.Count = 0 Then Return False
        ' The sheet's own data start row (settings-sheet A26) places the tag row.
        SetWelneNexRowNumbers(IsTransaction)

        For Each kvp As KeyValuePair(Of Long, zTag) In tagDefinitions.tagList
            kvp.Value.ExcelColumnNo = 0
        Next
        DoNotTrimTags.Clear()
        PointerToTagsOverideHeader.Clear()

        Dim lastCol As Long = excelHelper.FuncGetColNoFromLetter(excelHelper.ActiveSheetGetLastCol(True))
        Dim opt As New zTagNameOption
        For c As Long = 1 To lastCol
            Dim tag As zTag = tagDefinitions.GetTagByName(opt.getTagName(excelHelper.ActiveSheetGetCellTextByRef(WelneNex_TagRow, c), 0), True)
            If Not IsNothing(tag) Then
                ' The first column holding a tag wins.
                If tag.ExcelColumnNo = 0 Then
                    tag.ExcelColumnNo = c
                    If opt.doNotTrim Then DoNotTrimTags.Add(tag.TagID)
                    If includeTagLine And Not isStatic And OverideHeaderTags.Contains(tag.PostransName) Then
                        PointerToTagsOverideHeader.Add(tag.TagID, New zTagOverideHeader)
                    End If
                End If
            End If
        Next

        MainColumnEOFNo = tagDefinitions.GetTagColumnByID(tagDefinitions.EOFTagNumberID)
        SecondaryColumnEOFNo = 0
        TagLineRead = True
        If Not isStatic Then templateStructControl.ReadTransHeaderStructureAboveTagLine()
        Return True
    End Function

    ''' <summary>
    ''' Loads the tags and reads the tag row when they are not loaded for the sheet's type yet.
    ''' </summary>
    Public Sub ReadTagLineFromRowIfNeedBe()
        Dim typeCode As String = UCase(templateStructControl.getLastA1CellRef())
        If typeCode = "" Then typeCode = UCase(a1SheetSettings.GetTemplateTypeInCellA1())
        If typeCode <> LoadedTypeCode Then
            If loadTagsFromDB(typeCode, False) <> "True" Then Exit Sub
        End If
        If Not TagLineRead Then ReadTagLineFromRow(Not IsTransaction, False, False)
    End Sub

    Public Function TagIsUsed(ByVal tagID As Long) As Boolean
        Return tagDefinitions.GetTagColumnByID(tagID) > 0
    End Function

    ''' <summary>
    ''' Shows the tags on the sheet (or, with allTags, every tag of the type) with their columns.
    ''' </summary>
    Public Sub TagsList(ByVal allTags As Boolean)
        Dim html As New HTMLSummary
        With html
            .StartSummary()
            .AppendLine("<b>" & TemplateType_TypeName & "</b> (" & LoadedTypeCode & ")")
            .TableStart()
            .TableHeader("Column", "Tag", "ID", "Name", "Description", "", "", "", "", "")
            For Each kvp As KeyValuePair(Of Long, zTag) In tagDefinitions.tagList
                With kvp.Value
                    If allTags Or .ExcelColumnNo > 0 Then
                        html.TableRow(.ExcelColumnLetter, .PostransName, CStr(.TagID), .ShortName, .Description, "", "", "", "", "", False)
                    End If
                End With
            Next
            .TableEnd()
            .EndSummary()
        End With
        Dim opts As New zWindowManager.SummaryDisplayOptionsClass
        opts.HideCancelALLBut = True
        windowManager.frmSummaryDisplay("", True, "Tags used", html.GetText, opts)
    End Sub

    ''' <summary>
    ''' Rewrites the comment of every tag cell on the active sheet from the current definitions:
    ''' the tag name with its option markers, then the description.
    ''' </summary>
    Public Sub TagsUpdate()
        If WelneNex_TagRow <= 0 Then Exit Sub
        Dim lastCol As Long = excelHelper.FuncGetColNoFromLetter(excelHelper.ActiveSheetGetLastCol(True))
        Dim opt As New zTagNameOption
        For r As Long = 1 To WelneNex_TagRow
            For c As Long = 1 To lastCol
                ' A1's comment holds the template's settings.
                If r = 1 And c = 1 Then Continue For
                Dim firstLine As String
                If r = WelneNex_TagRow Then
                    firstLine = excelHelper.ActiveSheetGetCellTextByRef(r, c)
                Else
                    firstLine = transHeaderMappings.ActiveSheetGetCommentFromCell(r, c)
                End If
                Dim tag As zTag = tagDefinitions.GetTagByName(opt.getTagName(firstLine, 0), True)
                If Not IsNothing(tag) Then
                    excelHelper.ActiveSheetSetCellCommentRef(r, c, tag.PostransName & opt.getTagName(firstLine, 1) & vbLf & tag.Description, False)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs TagsUpdate on every template sheet of the active workbook.
    ''' </summary>
    Public Sub TagsUpdateWorkbook()
        Dim book As Object = excelHelper.Excel.ActiveWorkbook
        Dim startSheet As String = excelHelper.ActiveSheetGetName()
        For Each sheet As Object In book.Worksheets
            excelHelper.WorkbookSelectSheet(sheet.Name)
            If loadTagsFromDB(a1SheetSettings.GetTemplateTypeInCellA1(), False) = "True" Then
                ReadTagLineFromRow(Not IsTransaction, False, True)
                TagsUpdate()
            End If
        Next
        excelHelper.WorkbookSelectSheet(startSheet)
        templateStructControl.ChgSheetDesignContentsHasChanged()
    End Sub

    ''' <summary>
    ''' Opens each example workbook, updates its tag comments and saves it.
    ''' </summary>
    Public Sub TagsUpdateAllExamples()
        For Each fileName As String In My.Computer.FileSystem.GetFiles(settings.NetWorkDirectory_Examples, FileIO.SearchOption.SearchTopLevelOnly, "*.xls*")
            windowManager.frmStatusShow("Updating tags", fileName, "")
            excelHelper.WorkBookOpenExisting(fileName, False)
            TagsUpdateWorkbook()
            excelHelper.Excel.ActiveWorkbook.Close(True)
        Next
        windowManager.frmStatusClose()
    End Sub
#End Region

#Region "Import row cursor"
    ''' <summary>
    ''' Starts an import on the first data row with the warnings and the delete question reset.
    ''' </summary>
    Public Sub RowCurrentSetDefaultForImport()
        RowCurrent = WelneNex_DataStartRow
        WarningTotal = 0
        RowWarning.Clear()
        RowWarningsCounted = False
        TransactionRows.Clear()
        ActiveSheetContentsLoad(0)
    End Sub

    ''' <summary>
    ''' Starts reading a row: its warnings start empty.
    ''' </summary>
    Public Sub RowImportStartProcess()
        If RowCurrent < WelneNex_DataStartRow Then RowCurrent = WelneNex_DataStartRow
        RowWarning.Clear()
        RowWarningsCounted = False
    End Sub

    ''' <summary>
    ''' Moves to the next row; False once past the last used row of the sheet.
    ''' </summary>
    Public Function RowImportNext() As Boolean
        RowCurrent += 1
        If WelneNex_DataEndRow < WelneNex_DataStartRow Then ActiveSheetContentsLoad(0)
        Return RowCurrent <= WelneNex_DataEndRow
    End Function

    ''' <summary>
    ''' Ends a processed row: its warnings are counted and the row is remembered for the cursor.
    ''' </summary>
    Public Sub RowImportEndRowProcess()
        CountRowWarnings()
        postFeedBackHelper.SetLastRow(RowCurrent)
    End Sub

    ''' <summary>
    ''' Ends reading: the warnings of the last row read are counted.
    ''' </summary>
    Public Sub RowImportEndProcess()
        CountRowWarnings()
    End Sub

    ''' <summary>
    ''' Marks a line taken into the open transaction as pending ("_1", "_2"... in the CRC column)
    ''' until its transaction is posted and its CRC written.
    ''' </summary>
    Public Sub RowImportWELNENEXEndRowProcess(ByVal pendingMark As String)
        Dim crcCol As Long = MainColumnCRCNo
        If crcCol > 0 Then excelHelper.ActiveSheetSetCellTextRef(RowCurrent, crcCol, pendingMark)
        TransactionRows.Add(RowCurrent)
        multiPost.import_RowOK(RowCurrent)
        CountRowWarnings()
    End Sub

    Public Sub RowImportWELNENEXResetTransaction()
        TransactionRows.Clear()
    End Sub

    ''' <summary>
    ''' Text of the EOF column on the current row; blank marks the end of the data.
    ''' </summary>
    Public Function RowGetEOFText() As String
        Dim col As Long = EOFColumn()
        If col = 0 Or RowCurrent <= 0 Then Return ""
        Dim txt As String = Trim(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, col))
        If txt = "" And SecondaryColumnEOFNo > 0 Then txt = Trim(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, SecondaryColumnEOFNo))
        Return txt
    End Function

    Private Function EOFColumn() As Long
        If MainColumnEOFNo > 0 Then Return MainColumnEOFNo
        Return tagDefinitions.GetTagColumnByID(tagDefinitions.EOFTagNumberID)
    End Function

    ''' <summary>
    ''' Text of the primary-key column on the current row, "" when the sheet has no key tag.
    ''' </summary>
    Public Function RowGetPrimaryKeyText() As String
        For Each kvp As KeyValuePair(Of Long, zTag) In tagDefinitions.tagList
            If kvp.Value.SQLPrimaryKey And kvp.Value.ExcelColumnNo > 0 Then
                Return Trim(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, kvp.Value.ExcelColumnNo))
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' True when the current row has changed since its CRC was stored: its stored CRC is blank,
    ''' pending or different, or the row asks to be deleted. A sheet without the CRC column treats
    ''' every row as changed.
    ''' </summary>
    Public Function RowCRCCheck() As Boolean
        LastRowCRC = CalcRowCRC(RowCurrent)
        Dim crcCol As Long = MainColumnCRCNo
        If crcCol = 0 Then
            CRClastCRCwasBlank = True
            Return True
        End If
        Dim stored As String = Trim(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, crcCol))
        CRClastCRCwasBlank = (stored = "")
        If RowGetShouldDelete() Then Return True
        Return stored <> CStr(LastRowCRC)
    End Function

    ''' <summary>
    ''' CRC-16 (CCITT polynomial, start value InitialCrcValue.NonZero1) of the texts of every tag
    ''' column on the row except the status and CRC columns, in column order.
    ''' </summary>
    Private Function CalcRowCRC(ByVal row As Long) As Long
        Dim cols As New SortedSet(Of Long)
        For Each kvp As KeyValuePair(Of Long, zTag) In tagDefinitions.tagList
            If kvp.Value.ExcelColumnNo > 0 And kvp.Key <> TagIDs.TAGONE And kvp.Key <> TagIDs.TAGCRC Then cols.Add(kvp.Value.ExcelColumnNo)
        Next
        Dim rowText As New System.Text.StringBuilder
        For Each c As Long In cols
            rowText.Append(excelHelper.ActiveSheetGetCellTextByRef(row, c)).Append(vbTab)
        Next
        Dim crc As Integer = InitialCrcValue.NonZero1
        For Each b As Byte In System.Text.Encoding.UTF8.GetBytes(rowText.ToString)
            crc = crc Xor (CInt(b) << 8)
            For i As Integer = 1 To 8
                If (crc And &H8000) <> 0 Then
                    crc = ((crc << 1) Xor &H1021) And &HFFFF
                Else
                    crc = (crc << 1) And &HFFFF
                End If
            Next
        Next
        Return crc
    End Function

    ''' <summary>
    ''' Selects the current row. A status left from an earlier run is cleared when the row has
    ''' changed since. Returns True for a row to skip: one already DELETED.
    ''' </summary>
    Public Function RowClearPOSTEDifNeedBeAndSelect() As Boolean
        Dim statusCol As Long = MainColumnPOSTEDNo
        If Not SuperFast Then excelHelper.ActiveSheetSelectCellRef(RowCurrent, If(statusCol > 0, statusCol, 1))
        If statusCol = 0 Then Return False
        Dim status As String = UCase(Trim(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, statusCol)))
        If status = "" Or status = DeleteRequest Then Return False
        If status = CELL_DELETE_DELETED Then Return True
        If RowCRCCheck() Then
            excelHelper.ActiveSheetSetCellTextRef(RowCurrent, statusCol, "")
            excelHelper.ActiveSheetClearCellCommentRef(RowCurrent, statusCol)
        End If
        Return False
    End Function

    ''' <summary>
    ''' The user asks for a record to be deleted by typing DELETE in the status column.
    ''' </summary>
    Public Function RowGetShouldDelete() As Boolean
        Dim statusCol As Long = MainColumnPOSTEDNo
        If statusCol = 0 Then Return False
        Return UCase(Trim(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, statusCol))) = DeleteRequest
    End Function

    Public Function TagRowImportGet(ByVal tagID As Long, Optional ByVal newRecord As Boolean = False, Optional ByVal rawText As Boolean = False, Optional ByVal trimIfAllowed As Boolean = True, Optional ByVal lookAboveIfBlank As Boolean = False, Optional ByVal blankNumberAsNotSet As Boolean = False) As Object
        Return TagRowImportGet(tagDefinitions.GetTagByID(tagID), newRecord, rawText, trimIfAllowed, lookAboveIfBlank, blankNumberAsNotSet)
    End Function

    ''' <summary>
    ''' The value of a tag on the current row, converted by the tag's data type: a Double for
    ''' numbers (blank is 0, or -9999 for a Number/Whole number tag when blankNumberAsNotSet), a
    ''' Boolean for yes/no tags, a Date or Nothing for dates, and text for the rest (trimmed unless
    ''' the tag carries the don't-trim marker, cut to the tag's length). A value that cannot be
    ''' converted adds a row warning. A tag not on the sheet reads as blank.
    ''' </summary>
    Public Function TagRowImportGet(ByVal tag As zTag, Optional ByVal newRecord As Boolean = False, Optional ByVal rawText As Boolean = False, Optional ByVal trimIfAllowed As Boolean = True, Optional ByVal lookAboveIfBlank As Boolean = False, Optional ByVal blankNumberAsNotSet As Boolean = False) As Object
        Dim txt As String = ""
        If Not IsNothing(tag) Then
            If tag.ExcelColumnNo > 0 And RowCurrent > 0 Then
                txt = NullToBlank(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, tag.ExcelColumnNo))
                If lookAboveIfBlank And Trim(txt) = "" Then
                    excelHelper.ActiveSheetGetValueFromColumnAndLookAbove(tag.ExcelColumnNo, txt, RowCurrent, WelneNex_DataStartRow, True)
                End If
            End If
        End If
        If rawText Then Return txt
        If trimIfAllowed AndAlso (IsNothing(tag) OrElse Not DoNotTrimTags.Contains(tag.TagID)) Then txt = Trim(txt)
        If IsNothing(tag) Then Return txt

        Select Case tag.DataTypeID
            Case dataType.tDouble, dataType.tInteger, dataType.tCurrency
                If Trim(txt) = "" Then
                    If blankNumberAsNotSet And tag.DataTypeID <> dataType.tCurrency Then Return NotSetNumber
                    Return 0.0
                End If
                Dim numberTxt As String = Trim(txt).Replace(",", "").Replace("£", "").Replace("$", "").Replace("€", "")
                If Not IsNumeric(numberTxt) Then
                    AddRowWarning(tag, "'" & Trim(txt) & "' is not a number")
                    Return 0.0
                End If
                If tag.DataTypeID = dataType.tInteger Then Return CDbl(CLng(numberTxt))
                Return CDbl(numberTxt)
            Case dataType.tYesNo10, dataType.tYesNoTF, dataType.tYesNo_10
                Select Case UCase(Trim(txt))
                    Case "Y", "YES", "T", "TRUE", "1", "-1", "X"
                        Return True
                End Select
                Return False
            Case dataType.tDate, dataType.tDateBlank
                If Trim(txt) = "" Then Return Nothing
                If IsDate(txt) Then Return CDate(txt)
                If IsNumeric(txt) Then Return Date.FromOADate(CDbl(txt))
                AddRowWarning(tag, "'" & Trim(txt) & "' is not a date")
                Return Nothing
            Case Else
                If tag.TextLength > 0 And Len(txt) > tag.TextLength Then
                    AddRowWarning(tag, "cut to " & tag.TextLength & " characters")
                    txt = Left(txt, CInt(tag.TextLength))
                End If
                Return txt
        End Select
    End Function

    Private Sub AddRowWarning(ByVal tag As zTag, ByVal text As String)
        RowWarning.Append(":" & tag.PostransName & " " & text)
    End Sub

    Public Sub RowCurrent_MoveToCellbyTagID(ByVal tagID As Long)
        Dim col As Long = tagDefinitions.GetTagColumnByID(tagID)
        If col > 0 Then excelHelper.ActiveSheetSelectCellRef(RowCurrent, col)
    End Sub

    Public Function RowCurrentHasWarnings() As Boolean
        Return RowWarning.Length > 0
    End Function

    ''' <summary>
    ''' Number of rows with warnings since the import or extract started.
    ''' </summary>
    Public Function WarningCount() As String
        Return CStr(WarningTotal)
    End Function

    Private Sub CountRowWarnings()
        If RowWarning.Length > 0 And Not RowWarningsCounted Then
            WarningTotal += 1
            RowWarningsCounted = True
        End If
    End Sub

    ''' <summary>
    ''' Asks once per import whether the rows marked DELETE may be deleted; the answer holds for
    ''' the rest of the import. Posting silently deletes without asking.
    ''' </summary>
    Public Function warnAboutDeletion(ByVal row As Long) As Boolean
        If Not DeletionAsked Then
            If SW_PostAllSilently Then
                DeletionAllowed = True
            Else
                If row = 0 Then row = RowCurrent
                DeletionAllowed = (MsgBox("Row " & row & " is marked " & DeleteRequest & "." & vbCrLf & vbCrLf &
                                          "Delete the records of all rows marked " & DeleteRequest & " from " & renbeRio.getCurrentCompanyName() & "?",
                                          MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ApplicationName & " : Import " & TemplateType_TypeName) = MsgBoxResult.Yes)
            End If
            DeletionAsked = True
        End If
        Return DeletionAllowed
    End Function

    Public Sub warnAboutDeletionReset()
        DeletionAsked = False
        DeletionAllowed = False
    End Sub
#End Region

#Region "Extract writer"
    Public Sub RowExtractStartProcess()
        If RowCurrent < WelneNex_DataStartRow Then RowCurrent = WelneNex_DataStartRow
        WarningTotal = 0
    End Sub

    Public Sub RowExtractStartRowProcess()
        RowWarning.Clear()
        RowWarningsCounted = False
    End Sub

    Public Sub RowExtractNext()
        RowCurrent += 1
    End Sub

    Public Sub RowExtractEndRowProcess()
        CountRowWarnings()
    End Sub

    ''' <summary>
    ''' Ends an extract: the data now ends on the row above the cursor.
    ''' </summary>
    Public Sub RowExtractEndProcess()
        SuperFast = False
        WelneNex_DataEndRow = RowCurrent - 1
    End Sub

    Public Sub RowExtractTagSet(ByVal tagID As Long, ByVal value As Object, ByVal writeBlank As Boolean)
        RowExtractTagSet(tagDefinitions.GetTagByID(tagID), value, writeBlank)
    End Sub

    ''' <summary>
    ''' Writes a value into the tag's column of the current row. A blank value is written only
    ''' with writeBlank, so it can clear the cell. Values of the key tag are kept as the codes of
    ''' the last extract.
    ''' </summary>
    Public Sub RowExtractTagSet(ByVal tag As zTag, ByVal value As Object, ByVal writeBlank As Boolean)
        If IsNothing(tag) Then Exit Sub
        If tag.ExcelColumnNo <= 0 Or RowCurrent <= 0 Then Exit Sub
        If IsNothing(value) Then value = ""
        If TypeOf value Is String Then
            If CStr(value) = "" And Not writeBlank Then Exit Sub
        End If
        excelHelper.ActiveSheetSetCellTextRef(RowCurrent, tag.ExcelColumnNo, value)
        ' A status written (TAGONE) is where the import leaves the cursor afterwards.
        If tag.TagID = TagIDs.TAGONE Then postFeedBackHelper.SetLastRow(RowCurrent)
        If tag.SQLPrimaryKey Then filterDefinitions.PrimaryKeyAdd(CStr(value))
    End Sub

    ''' <summary>
    ''' Puts the warning, followed by the row's own warnings, in the comment of the status cell.
    ''' </summary>
    Public Sub RowExtractWriteWarning(ByVal warning As String)
        Dim txt As String = NullToBlank(warning) & RowWarning.ToString
        If txt = "" Then Exit Sub
        Dim statusCol As Long = MainColumnPOSTEDNo
        If statusCol = 0 Then Exit Sub
        excelHelper.ActiveSheetSetCellCommentRef(RowCurrent, statusCol, txt, False)
    End Sub

    ''' <summary>
    ''' Stores the CRC of a row (0 = the current row) in the CRC column, so the next import skips
    ''' it until it is changed.
    ''' </summary>
    Public Sub RowExtractCRCWrite(ByVal row As Long)
        If row <= 0 Then row = RowCurrent
        Dim crcCol As Long = MainColumnCRCNo
        If crcCol = 0 Then Exit Sub
        excelHelper.ActiveSheetSetCellTextRef(row, crcCol, CalcRowCRC(row))
    End Sub

    Public Function RowWarningsExist() As Boolean
        Return RowWarning.Length > 0
    End Function

    ''' <summary>
    ''' Empties the data rows, from the first data row to toRow (-1 = the last used row), and
    ''' puts the cursor on the first data row.
    ''' </summary>
    Public Sub RowClearAllBeforeExtract(Optional ByVal selectFirstCell As Boolean = False, Optional ByVal toRow As Long = -1)
        If WelneNex_DataStartRow = 0 Then Exit Sub
        Dim lastRow As Long = toRow
        If lastRow < 0 Then lastRow = CLng(Val(excelHelper.ActiveSheetGetLastRow()))
        Dim lastCol As Long = excelHelper.FuncGetColNoFromLetter(excelHelper.ActiveSheetGetLastCol(True))
        If lastRow >= WelneNex_DataStartRow Then
            excelHelper.ActiveSheetClearCellsContentsRef(WelneNex_DataStartRow, 1, lastRow, lastCol, True)
            Dim statusCol As Long = MainColumnPOSTEDNo
            If statusCol > 0 Then
                For r As Long = WelneNex_DataStartRow To lastRow
                    excelHelper.ActiveSheetClearCellCommentRef(r, statusCol)
                Next
            End If
        End If
        RowCurrent = WelneNex_DataStartRow
        If selectFirstCell Then MoveCursorToFirstCell(False)
    End Sub

    ''' <summary>
    ''' Puts the cursor on the first row after the data in the EOF column, to add rows there.
    ''' </summary>
    Public Sub SetCurrentToLastRowInEOFColumn()
        RowCurrent = WelneNex_DataStartRow
        Dim col As Long = EOFColumn()
        If col = 0 Then Exit Sub
        Do While Trim(excelHelper.ActiveSheetGetCellTextByRef(RowCurrent, col)) <> ""
            RowCurrent += 1
        Loop
    End Sub
#End Region

    ''' <summary>
    ''' Reports an error of a button job: it is logged, sent to the support server and shown.
    ''' </summary>
    Public Sub displayAndSendError(ByVal ex As Exception, ByVal stage As String, ByVal errNo As Long)
        Dim info As String = "ErrorMessage " & ex.Message & vbCrLf & vbCrLf & "At Position " & LastErrorPosition & LastErrorPosition2
        Dim timetaken As String = Tools.timer.getTimeElapsed()
        Tools.logs.LogErrorMessage("ErrorMessage:   " & ex.Message & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
        Tools.logs.LogErrorMessage("StopWatch:   " & timetaken)
        Tools.logs.LogErrorMessage(ex.StackTrace)
        If Not IsNothing(registrationV2) Then
            Dim timeStamp As String = Format(Now, "yyyyMMddhhmmss")
            Dim a1Cell As String = UCase(templateStructControl.GetCurrentAlCell())
            registrationV2.sendError(stage, timeStamp, "1Display", a1Cell, errNo, info, False)
            registrationV2.sendError(stage, timeStamp, "2StopWatch", a1Cell, errNo, timetaken, False)
            If windowManager.frmStatusGetTxt() <> "" Then registrationV2.sendError(stage, timeStamp, "3Progress", a1Cell, errNo, windowManager.frmStatusGetTxt(), False)
            registrationV2.sendError(stage, timeStamp, "6StackTrace", a1Cell, errNo, ex.StackTrace, True)
        End If
        windowManager.frmStatusClose()
        MsgBox(info, MsgBoxStyle.Critical, ApplicationName & " : " & stage)
    End Sub

    ''' <summary>
    ''' The tags of the loaded template type, keyed by TagID in file order (the import loops rely
    ''' on that order).
    ''' </summary>
    Public Class zTagDefinitions
        Public tagList As New Dictionary(Of Long, zTag)

        Public Function GetTagByID(ByVal tagID As Long) As zTag
            Dim tag As zTag = Nothing
            tagList.TryGetValue(tagID, tag)
            Return tag
        End Function

        Public Function GetTagByName(ByVal name As String, ByVal ignoreCase As Boolean) As zTag
            name = Trim(NullToBlank(name))
            If name = "" Then Return Nothing
            For Each kvp As KeyValuePair(Of Long, zTag) In tagList
                If String.Compare(kvp.Value.PostransName, name, ignoreCase) = 0 Then Return kvp.Value
            Next
            Return Nothing
        End Function

        Public Function GetTagByColumnNumber(ByVal col As Long) As zTag
            If col <= 0 Then Return Nothing
            For Each kvp As KeyValuePair(Of Long, zTag) In tagList
                If kvp.Value.ExcelColumnNo = col Then Return kvp.Value
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' 0 when the tag is not on the sheet.
        ''' </summary>
        Public Function GetTagColumnByID(ByVal tagID As Long) As Long
            Dim tag As zTag = GetTagByID(tagID)
            If IsNothing(tag) Then Return 0
            Return tag.ExcelColumnNo
        End Function

        Public Function GetTagColumnLetterByID(ByVal tagID As Long) As String
            Dim tag As zTag = GetTagByID(tagID)
            If IsNothing(tag) Then Return ""
            Return tag.ExcelColumnLetter
        End Function

        ''' <summary>
        ''' foundText with "_x_" replaced by the tag's column letter, or notFoundText when the tag
        ''' is not on the sheet.
        ''' </summary>
        Public Function getTagExcelColumnTextByWelneNexName(ByVal name As String, ByVal foundText As String, ByVal notFoundText As String) As String
            Dim tag As zTag = GetTagByName(name, True)
            If IsNothing(tag) OrElse tag.ExcelColumnNo = 0 Then Return notFoundText
            Return foundText.Replace("_x_", tag.ExcelColumnLetter)
        End Function

        ''' <summary>
        ''' The first EOF tag on the sheet, in file order (so a type with two lists its preferred one
        ''' first), else the first EOF tag of the type; 0 when there is none.
        ''' </summary>
        Public Function EOFTagNumberID() As Long
            Dim firstEOF As Long = 0
            For Each kvp As KeyValuePair(Of Long, zTag) In tagList
                If kvp.Value.EOF Then
                    If kvp.Value.ExcelColumnNo > 0 Then Return kvp.Key
                    If firstEOF = 0 Then firstEOF = kvp.Key
                End If
            Next
            Return firstEOF
        End Function

        ''' <summary>
        ''' The first free ID after tagID, for a copied tag.
        ''' </summary>
        Public Function GetNextTagIDinRun(ByVal tagID As Long) As Long
            Dim newID As Long = tagID + 1
            Do While tagList.ContainsKey(newID)
                newID += 1
            Loop
            Return newID
        End Function

        ''' <summary>
        ''' On a development machine, the developer notes of the tags on the sheet, for the posting
        ''' summaries.
        ''' </summary>
        Public Function GetDevNotesIfNeedBe() As String
            If Not runningOnDevMachine Then Return ""
            Dim txt As String = ""
            For Each kvp As KeyValuePair(Of Long, zTag) In tagList
                If kvp.Value.ExcelColumnNo > 0 And kvp.Value.DevNote <> "" Then txt = txt & "<br><small>" & kvp.Value.PostransName & ": " & kvp.Value.DevNote & "</small>"
            Next
            Return txt
        End Function

        Public Sub ResizeAllExtractedColumns()
            For Each kvp As KeyValuePair(Of Long, zTag) In tagList
                If kvp.Value.ExcelColumnNo > 0 Then excelHelper.ActiveSheetColsAutoFit(kvp.Value.ExcelColumnNo, kvp.Value.ExcelColumnNo)
            Next
        End Sub

        ''' <summary>
        ''' Fills the Tags window lists by the tags' TabNo: list1 is Tab1, list3 Tab2 and list2 Tab3
        ''' (header tags by default). A search puts every match in list1. Hidden
        ''' tags are listed only with showHidden. Items read "Name : short name ... |TagID".
        ''' </summary>
        Public Sub DesignWindowPopulateList(ByVal showHidden As Boolean, ByVal list1 As ListBox, ByVal list2 As ListBox, ByVal list3 As ListBox, ByVal searchText As String)
            list1.Items.Clear()
            list2.Items.Clear()
            list3.Items.Clear()
            searchText = UCase(Trim(NullToBlank(searchText)))
            For Each kvp As KeyValuePair(Of Long, zTag) In tagList
                With kvp.Value
                    If .Hide And Not showHidden Then Continue For
                    Dim item As String = .PostransName & " : " & .ShortName & Space(100) & "|" & .TagID
                    If searchText <> "" Then
                        If InStr(UCase(.PostransName & " " & .ShortName & " " & .Description), searchText) > 0 Then list1.Items.Add(item)
                    ElseIf .TabNo = 2 Then
                        list3.Items.Add(item)
                    ElseIf .TabNo = 3 Or (.TabNo = 0 And (.HeaderOnly Or (.HeaderTab And templateStructControl.IsTransactionTemplate()))) Then
                        list2.Items.Add(item)
                    Else
                        list1.Items.Add(item)
                    End If
                End With
            Next
        End Sub

        Private Function TagFromListItem(ByVal item As Object) As zTag
            Dim txt As String = NullToBlank(item)
            If InStr(txt, "|") = 0 Then Return Nothing
            Return GetTagByID(CLng(Val(Tools.Text.ExtractLastWord(txt, "|"))))
        End Function

        ''' <summary>
        ''' Describes the tag selected in a list under the lists of the Tags window.
        ''' </summary>
        Public Sub DesignWindowLookupComment(ByVal showDev As Boolean, ByVal list As ListBox, ByVal line1 As Label, ByVal line2 As Label, ByVal extraInfo As Label, ByRef extraInfoLink As String)
            Dim tag As zTag = TagFromListItem(list.SelectedItem)
            If IsNothing(tag) Then Exit Sub
            Dim title As String = ""
            Dim link As String = ""
            tag.GetWebSiteCommentTxt(title, link)
            line1.Text = tag.PostransName & " (" & tag.GetDataTypeNameExtendedTxt(True) & ")"
            line2.Text = tag.Description
            If showDev Then line2.Text = line2.Text & vbCrLf & tag.GetOptionsTxt(True, False) & " " & tag.DevNote
            extraInfo.Text = title
            extraInfoLink = link
        End Sub

        ''' <summary>
        ''' Puts tags (a comma list of TagIDs) on the sheet. On the tag row each tag gets its name
        ''' in the tag row, its description in the cell comment and its short name in the headings
        ''' row, one column after another from the active column (from column A without
        ''' atActiveCell). Above the tag row of a transaction template a header tag is put in the
        ''' active cell's comment instead. Tags that do not belong where they are put are refused,
        ''' with a message when interactive. True when a tag was placed.
        ''' </summary>
        Public Function DesignWindowInsertTagsSelected(ByVal typeName As String, ByVal tagIDList As String, ByVal interactive As Boolean, ByVal atActiveCell As Boolean) As Boolean
            Dim tagRow As Long = templateStructure.WelneNex_TagRow
            If tagRow <= 0 Then Return False
            Dim row As Long = 0
            Dim col As Long = 0
            excelHelper.ActiveGetCellAddressRef(row, col)
            Dim startRow As Long = row
            Dim startCol As Long = col
            If Not atActiveCell Then
                row = tagRow
                col = 1
            End If
            Dim inHeader As Boolean = templateStructControl.IsTransactionTemplate() And row < tagRow
            Dim headingRow As Long = templateStructure.WelneNex_DataStartRow - 1
            Dim placed As Boolean = False

            Dim ids As String = NullToBlank(tagIDList) & ","
            Do While Replace(ids, ",", "") <> ""
                Dim tag As zTag = GetTagByID(CLng(Val(Tools.Text.ExtractCode(ids, True, ","))))
                If IsNothing(tag) Then Continue Do
                Dim comment As String = tag.PostransName & vbLf & tag.Description
                If inHeader Then
                    If Not (tag.HeaderTab Or tag.HeaderOnly) Then
                        If interactive Then MsgBox("Tag " & tag.PostransName & " can only be used in row " & tagRow & ".", MsgBoxStyle.Information, ApplicationName)
                        Continue Do
                    End If
                    excelHelper.ActiveSheetSetCellCommentRef(row, col, comment, False)
                    row += 1
                Else
                    If tag.HeaderOnly And templateStructControl.IsTransactionTemplate() Then
                        If interactive Then MsgBox("Tag " & tag.PostransName & " can only be used in the header section. (Above row " & tagRow & ")", MsgBoxStyle.Information, ApplicationName)
                        Continue Do
                    End If
                    excelHelper.ActiveSheetSetCellTextRef(tagRow, col, tag.PostransName)
                    ' A1's comment holds the template's type and settings.
                    If Not (tagRow = 1 And col = 1) Then excelHelper.ActiveSheetSetCellCommentRef(tagRow, col, comment, False)
                    If headingRow > tagRow Then excelHelper.ActiveSheetSetCellTextRef(headingRow, col, tag.ShortName)
                    col += 1
                End If
                placed = True
            Loop
            If interactive Then excelHelper.ActiveSheetSelectCellRef(startRow, startCol)
            Return placed
        End Function
    End Class

    ''' <summary>
    ''' The filter line of a static template, the row under the tag row: a value typed above a
    ''' column limits the extract to records matching it. The comment of its first cell records
    ''' the tag columns at the last extract, so a tag added to a sheet holding extracted data can be
    ''' warned about before an import. The key values written by the last extract are kept too.
    ''' </summary>
    Public Class zFilterDefinitions
        Private Const LayoutPrefix As String = "Tags:"
        Private PrimaryKeyList As New List(Of String)

        Private ReadOnly Property FilterRow As Long
            Get
                If templateStructControl.IsTransactionTemplate() Or templateStructure.WelneNex_TagRow <= 0 Then Return 0
                Return templateStructure.WelneNex_TagRow + 1
            End Get
        End Property

        ''' <summary>
        ''' The tag IDs on the sheet in column order, e.g. "1,2,12,13".
        ''' </summary>
        Private Function CurrentLayout() As String
            Dim byCol As New SortedList(Of Long, Long)
            For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
                If kvp.Value.ExcelColumnNo > 0 And Not byCol.ContainsKey(kvp.Value.ExcelColumnNo) Then byCol.Add(kvp.Value.ExcelColumnNo, kvp.Key)
            Next
            Return String.Join(",", byCol.Values)
        End Function

        Private Function StoredLayout() As String
            Dim comment As String = NullToBlank(excelHelper.ActiveSheetGetCellCommentRef(FilterRow, 1)).Replace(vbCr, "")
            For Each line As String In comment.Split(CChar(vbLf))
                If line.StartsWith(LayoutPrefix) Then Return Mid(line, Len(LayoutPrefix) + 1)
            Next
            Return ""
        End Function

        Private Function SheetHasData() As Boolean
            Dim cur As Long = templateStructure.RowCurrent
            templateStructure.RowCurrent = templateStructure.WelneNex_DataStartRow
            SheetHasData = (templateStructure.RowGetEOFText() <> "")
            templateStructure.RowCurrent = cur
        End Function

        ''' <summary>
        ''' Records the tag columns of the sheet. After tags were added (tagsAdded) to a sheet that
        ''' holds extracted data, the record of the extract is kept, so WriteFilterLine_HasChanged
        ''' reports the change; onlyIfChanged leaves an unchanged record alone.
        ''' </summary>
        Public Sub WriteFilterLine(ByVal tagsAdded As Boolean, ByVal onlyIfChanged As Boolean)
            If FilterRow = 0 Then Exit Sub
            Dim stored As String = StoredLayout()
            Dim current As String = CurrentLayout()
            If tagsAdded And stored <> "" And SheetHasData() Then Exit Sub
            If onlyIfChanged And stored = current Then Exit Sub
            excelHelper.ActiveSheetSetCellCommentRef(FilterRow, 1, "Filter line: a value typed in this row limits the extract to matching records." & vbLf & LayoutPrefix & current, False)
        End Sub

        Public Function WriteFilterLine_HasChanged() As Boolean
            If FilterRow = 0 Then Return False
            Dim stored As String = StoredLayout()
            Return stored <> "" And stored <> CurrentLayout() And SheetHasData()
        End Function

        Public Sub PrimaryKeyListClear()
            PrimaryKeyList.Clear()
        End Sub

        Public Sub PrimaryKeyAdd(ByVal code As String)
            If code <> "" Then PrimaryKeyList.Add(code)
        End Sub

        Public Function PrimaryKeyDoesExist() As Boolean
            Return PrimaryKeyList.Count > 0
        End Function

        ''' <summary>
        ''' The filter criteria typed in the filter line, as text for the extract question.
        ''' </summary>
        Public Function GetWhereText() As String
            If FilterRow = 0 Then Return ""
            Dim whereTxt As String = ""
            For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
                If kvp.Value.ExcelColumnNo > 0 And kvp.Key <> TagIDs.TAGONE And kvp.Key <> TagIDs.TAGCRC Then
                    Dim criteria As String = Trim(excelHelper.ActiveSheetGetCellTextByRef(FilterRow, kvp.Value.ExcelColumnNo))
                    If criteria <> "" Then Tools.Text.addToList(whereTxt, kvp.Value.PostransName & " = " & criteria, ", ")
                End If
            Next
            If whereTxt = "" Then Return "Extract all records (no filter criteria in row " & FilterRow & ")"
            Return "Extract data based on filter criteria in row " & FilterRow & ": " & whereTxt
        End Function
    End Class

End Class
