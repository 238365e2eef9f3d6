Option Explicit On


''' <summary>
''' Runs one import pass over the active sheet for the import type fixed at construction. It
''' hands each row to the receipt, nominal or sales helper that matches that type and reads
''' their results through a shared zSage200TransactionStatus. The checks that drive the row loop
''' come from the separate transFunctions instance rather than from the inherited members.
''' </summary>
Public Class xero_Top : Inherits zTransactionFunctions


    ''' <summary>
    ''' Chosen once in the constructor; every Select Case in Import_Transaction branches on it,
    ''' so one instance only ever imports one kind of transaction.
    ''' </summary>
    Private importType As zXeroimportType
    ''' <summary>
    ''' Column of tag 2, or 0 when the tag line lacks it; a value above 0 turns on the
    ''' posted-block search before the main loop and is copied into the nom and sap helpers.
    ''' </summary>
    Private TLCRCCol As Long = 0
    Private transFunctions As New zTransactionFunctions

    Sub New(ByVal _importType As zXeroimportType)
        importType = _importType
    End Sub

    ''' <summary>
    ''' Validates the tag line, sets per-type limits, finds the first row to post, walks rows
    ''' building transactions, then posts the pending one and flushes caches at
    ''' Import_EndOfSheet and Import_Final; EvaluationMsg is handed to every validateAndConfirm
    ''' call.
    ''' </summary>
    Public Sub Import_Transaction(EvaluationMsg As String)




        ' Passed to startByGettingsSettings only for the nominal and sales/pay types and stays
        ' False otherwise; when it ends up True the closing message and the usage post are
        ' skipped.
        Dim Complete_Ok As Boolean
        Call setLastPos("Import_Transaction : Initialisation " & templateStructure.TemplateType_TypeName, "x")
        Call windowManager.frmStatusShow("Import Transaction " & templateStructure.TemplateType_TypeName, "", "")
        Call windowManager.frmStatusUpdate("Opening Data Connection", "")


        ' When set, every EvaluationMaxCount-th processed row is flagged to the helper's
        ' Import_Line as an evaluation row.
        Dim EvaluationOn As Boolean = registration.ApplyEvalRestrictions 'must be true for evaluation version
        ' Starts at 1 so the very first processed row is already flagged; see the countdown in
        ' the row loop.
        Dim EvaluationCount As Long = 1
        ' Overwritten in each import-type branch below: 3 for receipts and nominal, 5 for
        ' sales and pay.
        Dim EvaluationMaxCount As Integer = 3 'this sets the number of lines imported based on the Evaluation
        ' Shared by every cacheProcess call, both the mid-sheet ones with False and the final
        ' one with True.
        Dim cacheEvaluationMsg As String = ""

        ' Header values are read before any helper is built or any tag check runs.
        Call templateStructControl.ReadTransHeaderValues()

        ' All helpers are created whatever the type; only the one matching importType is
        ' driven in the row loop, and pmt is used only in the closing validate and cache
        ' steps.
        Dim xeroIR As New xeroImport_TransReceipts

        Dim pmt As New xeroTransPay(importType)
        Dim nom As New xeroTransNom(importType)
        Dim sap As New xeroTrans(importType)
        ' Single status object passed to every helper call; its counters feed the status bar,
        ' the closing message and the usage post.
        Dim procesStats As New zSage200TransactionStatus

        '****************************************
        'Obtain the settings to use this time
        '****************************************
        Dim StartHeader As Integer = 0
        ' Stays True on any jump straight to Import_Final (a helper failure or an evaluation
        ' stop), which later blocks the save and next-sheet step; only the normal end-of-sheet
        ' path clears it.
        Dim importAborted As Boolean = True

        ' Passed to ShouldCarryOnProcessing as the row-loop limit along with the current EOF
        ' text.
        Dim EndDetail As Integer = 0

        Dim startNavText As String = "TransHeader"
        Dim eofTransId As Long = templateStructure.tagDefinitions.EOFTagNumberID
        Dim LineCount As Long = 0
        ' Tag ID whose value decides whether a row carries an amount: 5 for receipts, 12 for
        ' sales and pay, left 0 for nominal, which reads its own amount tags instead.
        Dim ConfirmDetail As Long = 0

        LastErrorPosition2 = "Import_Transaction stage 10"
        Dim AllowGoodsAmountToEqualZero As Boolean = False
        ' True only when A1 sheet setting 7 is on and tag 12 is in the tag line; the receipt
        ' and nominal branches then force it True. When True, rows with no amount are skipped
        ' rather than posted.
        AllowGoodsAmountToEqualZero = CBool(A1SheetSettings.GetSettingA1(7, zA1SheetSettings.a1DataTypes.a1boolean, False) And templateStructure.TagIsUsed(12))

        ' Both validation failures return before any posting, caching or company change is
        ' done.
        If Not transFunctions.CheckSheetValidation() Then windowManager.frmStatusClose() : Exit Sub

        Dim glDateColPos As Long = 0
        Dim glAccColPos As Long = 0
        Dim glAmountColPos As Long = 0
        Dim ConfirmHeader As Integer = 0
        LastErrorPosition2 = "Import_Transaction stage 15"
        If Not transHeaderMappings.validateHeaderTags() Then windowManager.frmStatusClose() : Exit Sub

        LastErrorPosition2 = "Import_Transaction stage 20"
        ' A 0 result means no posted-status column, which skips the block search further down.
        TLCRCCol = templateStructure.tagDefinitions.GetTagColumnByID(2) 'TranPostedStatusCode

        ' Cleared before any lookups so nothing cached by an earlier run on another sheet is
        ' reused.
        xeroOnLine.transactionsAllDbCacheReset()

        ' Each branch sets the header tag, detail limit, confirm tags and end-of-sheet columns
        ' for its type; any tag-line error jumps to Import_EndOfSheet, where Count_line is
        ' still 0, so only the nothing-to-import message follows.
        Select Case importType

            Case zXeroimportType.xeroTransReceipt
                windowManager.frmStatusUpdate("Reading data from Xero", "")

                ' Receipts need the PRO registration; without it the sub returns before any
                ' row is read.
                If Not registration.isProVersion("Receipts Import", True) Then
                    MsgBox("PRO version is needed for importing Receipts.", MsgBoxStyle.Critical, ApplicationName)
                    Exit Sub
                End If

                StartHeader = 3
                EndDetail = 4

                ' If the receipt helper cannot load its settings, the import goes straight to
                ' the end-of-sheet handling.
                If Not xeroIR.startByGettingsSettings Then GoTo Import_EndOfSheet
                startNavText = "Receipt Transaction"
                AllowGoodsAmountToEqualZero = True
                ConfirmDetail = 5

                EvaluationMaxCount = 3

                ' A receipt row must be matched either by tag 13 or by tag 53, as the message
                ' names them.
                If Not (templateStructure.TagIsUsed(13) Or templateStructure.TagIsUsed(53)) Then
                    MsgBox("Tag line must include either TLRcMatch or TLOverPayContact.", MsgBoxStyle.Critical, ApplicationName)
                    GoTo Import_EndOfSheet
                End If

                ' End-of-sheet column choice: tag 13 alone leaves the columns untouched, tag
                ' 53 alone becomes the main column, and with both present tag 53 becomes the
                ' secondary column.
                If templateStructure.TagIsUsed(53) Then

                    If Not templateStructure.TagIsUsed(13) Then 'tag 13 not used so 53 is the main matching column
                        templateStructure.MainColumnEOFNo = templateStructure.tagDefinitions.GetTagByID(53).ExcelColumnNo
                    Else
                        templateStructure.SecondaryColumnEOFNo = templateStructure.tagDefinitions.GetTagByID(53).ExcelColumnNo
                    End If
                End If

            Case zXeroimportType.xeroTransNom
                StartHeader = 30
                EndDetail = 8023
                ConfirmHeader = 39
                nom.TLCRCCol = TLCRCCol
                ' Complete_Ok is passed here; its value steers the closing summary at the end
                ' of the sub.
                nom.startByGettingsSettings(Complete_Ok)
                startNavText = "Nominal Transaction"
                AllowGoodsAmountToEqualZero = True
                ' The nominal posting cache is cleared before the first transaction is built.
                xeroOnLine.curDB.transactions.nomPosting.ResetAllCache()

                ' Columns for tags 14, 15 and 16, which the messages below call TLDebit,
                ' TLCredit and TLAmount; each is 0 when its tag is not in the tag line.
                glDateColPos = templateStructure.tagDefinitions.GetTagByID(14).ExcelColumnNo
                glAccColPos = templateStructure.tagDefinitions.GetTagByID(15).ExcelColumnNo
                glAmountColPos = templateStructure.tagDefinitions.GetTagByID(16).ExcelColumnNo
                ' All three columns absent means there is no way to read an amount.
                If glDateColPos = 0 And glAccColPos = 0 And glAmountColPos = 0 Then

                    MsgBox("Tag line must include either TLDebit and TLCredit, or a TLAmount tag to specify the credits/Debits.", MsgBoxStyle.Critical, ApplicationName)
                    GoTo Import_EndOfSheet
                End If
                ' Exactly one of tags 14 and 15 present is rejected; they must come as a pair.
                If (glDateColPos <> 0 And glAccColPos = 0) Or (glDateColPos = 0 And glAccColPos <> 0) Then
                    MsgBox("Tag line must include both TLDebit and TLCredit, if one of them is specified.", MsgBoxStyle.Critical, ApplicationName)
                    GoTo Import_EndOfSheet
                End If

                ' Rejects the amount tag when tags 14 and 15 are also both present. Example:
                ' 14 in C, 15 in D and 16 in E gives glAmountColPos <> 0 and neither position
                ' 0, so the message shows.
                If glAmountColPos <> 0 And Not (glDateColPos = 0 Or glAccColPos = 0) Then
                    MsgBox("if you specify TLAmountCol Tag in Rag line you should not include TLDebit or TLCredit.", MsgBoxStyle.Critical, ApplicationName)
                    GoTo Import_EndOfSheet
                End If

                'gettings for line reading headers...
                EvaluationMaxCount = 3

            ' Sales branch: header tag 38, confirm tags 12 and 39, five processed rows per
            ' evaluation flag.
            Case zXeroimportType.xeroTrans

                StartHeader = 38
                EndDetail = 8023

                ' The sales settings are loaded before the end-of-sheet tags are checked.
                sap.startByGettingsSettings(Complete_Ok)
                startNavText = "Sales Transaction"
                ConfirmDetail = 12
                EvaluationMaxCount = 5
                ConfirmHeader = 39
                sap.TLCRCCol = TLCRCCol
                ' The sales posting cache is cleared so every transaction starts from an empty
                ' cache.
                xeroOnLine.curDB.transactions.transactionPosting.ResetAllCache()


                'lookfor end of file mark.

                If Not templateStructure.TagIsUsed(11) Then
                    ' With tag 11 absent, tag 10 is required and becomes the main end-of-sheet
                    ' column; with tag 11 present, tag 10 when used only becomes the secondary
                    ' column.
                    If Not templateStructure.TagIsUsed(10) Then
                        MsgBox("You must specify tag TLDesc OR TLItem in order to import.  These are then used to detect the end of the sheet.", MsgBoxStyle.Critical, ApplicationName)
                        GoTo Import_EndOfSheet
                    End If
                    templateStructure.MainColumnEOFNo = templateStructure.tagDefinitions.GetTagByID(10).ExcelColumnNo
                Else
                    If templateStructure.TagIsUsed(10) Then
                        templateStructure.SecondaryColumnEOFNo = templateStructure.tagDefinitions.GetTagByID(10).ExcelColumnNo
                    End If
                End If

            ' The pay branch configures the sap helper exactly as the sales branch does; pmt
            ' appears only in the closing validate and cache steps.
            Case zXeroimportType.xeroTransPay
                StartHeader = 38
                EndDetail = 8023

                sap.startByGettingsSettings(Complete_Ok)
                startNavText = "Sales Transaction"
                ConfirmDetail = 12
                EvaluationMaxCount = 5
                ConfirmHeader = 39
                sap.TLCRCCol = TLCRCCol
                ' Same cache reset as the sales branch, since rows in this path go through
                ' sap's settings.
                xeroOnLine.curDB.transactions.transactionPosting.ResetAllCache()


                'lookfor end of file mark.

                If Not templateStructure.TagIsUsed(11) Then
                    If Not templateStructure.TagIsUsed(10) Then
                        MsgBox("You must specify tag TLDesc OR TLItem in order to import.  These are then used to detect the end of the sheet.", MsgBoxStyle.Critical, ApplicationName)
                        GoTo Import_EndOfSheet
                    End If
                    templateStructure.MainColumnEOFNo = templateStructure.tagDefinitions.GetTagByID(10).ExcelColumnNo
                Else
                    If templateStructure.TagIsUsed(10) Then
                        templateStructure.SecondaryColumnEOFNo = templateStructure.tagDefinitions.GetTagByID(10).ExcelColumnNo
                    End If
                End If


        End Select

        LastErrorPosition2 = "Import_Transaction stage 30"

        '************************************************
        'Loop for each line of the sheet
        '************************************************

        'Search for the first row that is relevent to this board for posting
        LastErrorPosition2 = "RowGetEOFText "
        ' Row processing is started before either start-row search moves RowCurrent.
        Call templateStructure.RowImportStartProcess()

        Dim LineEOFText As String = ""
        Dim foundStartRow As Boolean = False

        ' The posted-block search runs only when the tag 2 column exists.
        If TLCRCCol > 0 Then

            'search text "and find a contious block.

            'store start
            Dim firstLineCell As Long = 0
            Dim lastCell As Long = 0
            Dim hasFoundBlockWithUnPosted As Boolean = False
            ' First row of the earliest block that held a row needing posting; 0 when none was
            ' found.
            Dim firstLineOfUnPostedBlock As Long = 0

            ' A non-blank cell in this tag's column starts a new block of rows that belong
            ' together.
            Dim searchCells As Long = templateStructure.tagDefinitions.GetTagColumnByID(8024)


            If searchCells > 0 Then 'we have searched on StatusCode
                LineEOFText = templateStructure.RowGetEOFText


                ' Each non-blank search cell closes the block before it; if any row of that
                ' block passed RowCRCCheck, the POSTED and CRC columns are cleared across the
                ' whole block so it is posted again as a unit. Example: marks on rows 10 and
                ' 14 with row 12 flagged clears rows 10 to 13 and records 10.
                Do While transFunctions.ShouldCarryOnProcessing(LineEOFText, EndDetail)

                    If excelHelper.ActiveSheetGetCellTextByRef(templateStructure.RowCurrent, searchCells) <> "" Then

                        If firstLineCell > 0 Then 'we appily the line count
                            lastCell = templateStructure.RowCurrent - 1

                            If hasFoundBlockWithUnPosted Then 'only clear out if we have found one.

                                excelHelper.ActiveSheetClearCellsContentsRef(firstLineCell, templateStructure.MainColumnPOSTEDNo, lastCell, templateStructure.MainColumnPOSTEDNo, True)
                                excelHelper.ActiveSheetClearCellsContentsRef(firstLineCell, templateStructure.MainColumnCRCNo, lastCell, templateStructure.MainColumnCRCNo, True)

                                If firstLineOfUnPostedBlock = 0 Then firstLineOfUnPostedBlock = firstLineCell
                            End If
                            ' Reset for every closed block so one flagged block does not clear
                            ' the next.
                            hasFoundBlockWithUnPosted = False
                        End If
                        firstLineCell = templateStructure.RowCurrent
                    End If

                    ' Any row where RowCRCCheck returns True marks its whole block for
                    ' clearing.
                    If templateStructure.RowCRCCheck Then 'search if this line is marked as a duplicate
                        hasFoundBlockWithUnPosted = True
                    End If

                    ' Ends the scan when there are no more rows.
                    If Not templateStructure.RowImportNext Then Exit Do
                    LineEOFText = templateStructure.RowGetEOFText
                Loop
                'process the last one
                If hasFoundBlockWithUnPosted Then
                    ' The block still open when the scan stopped ends one row above the row
                    ' where it stopped.
                    If firstLineCell > 0 Then
                        lastCell = templateStructure.RowCurrent - 1
                        excelHelper.ActiveSheetClearCellsContentsRef(firstLineCell, templateStructure.MainColumnPOSTEDNo, lastCell, templateStructure.MainColumnPOSTEDNo, True)
                        excelHelper.ActiveSheetClearCellsContentsRef(firstLineCell, templateStructure.MainColumnCRCNo, lastCell, templateStructure.MainColumnCRCNo, True)

                        If firstLineOfUnPostedBlock = 0 Then firstLineOfUnPostedBlock = firstLineCell
                    End If
                End If

                ' Resumes posting at the first cleared block and reloads the sheet contents so
                ' the cleared cells are seen.
                If firstLineOfUnPostedBlock > 0 Then 'we have found one we should skip to.
                    templateStructure.RowCurrent = firstLineOfUnPostedBlock
                    foundStartRow = True
                    Call templateStructure.ActiveSheetContentsLoad(0)
                End If
            End If
        End If


        ' Fallback start: from the data start row, skip every row whose tag 1 text begins with
        ' POSTED, e.g. "POSTED_1"; if the sheet runs out first, there is nothing left to post.
        If Not foundStartRow Then
            templateStructure.RowCurrent = templateStructure.WelneNex_DataStartRow
            Dim A01value As String = CStr(templateStructure.TagRowImportGet(1, False))
            Do While Left(A01value, 6) = "POSTED" 'do we hve a row marked as POSTED
                If Not templateStructure.RowImportNext Then GoTo Import_EndOfSheet 'no more rows to examine, then exit as no more rows marged POSTED
                A01value = CStr(templateStructure.TagRowImportGet(1, False))
            Loop
        End If

        ' The EOF text of the start row primes the main loop condition.
        LineEOFText = templateStructure.RowGetEOFText
        LastErrorPosition2 = "Import_Transaction stage 40"
        'while we have not reached the end of transactions
        Do While transFunctions.ShouldCarryOnProcessing(LineEOFText, EndDetail)
            LastErrorPosition2 = "Import_Transaction stage 100 line " & LineCount
            ' Status line shows the running add, update, warning and error counts.
            windowManager.frmStatusUpdate("Reading Line:" & LineCount & " " & LineEOFText,
                    "Add:" & procesStats.Count_Add & " , Update:" & procesStats.Count_Update &
                    ", Warnings:" & templateStructure.WarningCount & " Errors:" & procesStats.Count_Error)

            'check if we should import this line or ignore it...
            If transFunctions.ShouldProcessLine And LineEOFText <> "" Then
                ' A row is handled only when ShouldProcessLine allows it and its EOF text is
                ' not blank.
                LastErrorPosition2 = "Import_Transaction stage 110 line " & LineCount


                'Check if any rows marked as to be POSTED

                Call templateStructure.RowImportStartProcess()

                ' Count_line 0 means this row opens a new transaction, so errors are cleared
                ' and the header values are read; only the receipt, nominal and sales types
                ' start a transaction here.
                If procesStats.Count_line = 0 Then
                    procesStats.resetCauseNewTransaction()

                    Call templateStructure.RowImportWELNENEXResetTransaction()
                    Call transFunctions.lineErrors.clear()

                    Select Case importType

                        Case zXeroimportType.xeroTransReceipt
                            Call xeroIR.StartTransaction()
                            If Not xeroIR.ImportHeaderValues(procesStats) Then GoTo Import_Final
                        Case zXeroimportType.xeroTransNom
                            Call nom.StartTransaction()
                            If Not nom.ImportHeaderValues(procesStats) Then GoTo Import_Final
                            ' Stored for the usage post key built at the end of the sub.
                            PostingTypeToUsage = nom.PostingTypeToUsage

                        Case zXeroimportType.xeroTrans
                            Call sap.StartTransaction()
                            If Not sap.ImportHeaderValues(procesStats) Then GoTo Import_Final
                            PostingTypeToUsage = sap.PostingTypeToUsage

                    End Select

                End If

                LastErrorPosition2 = "Import_Transaction stage 120 line " & LineCount

                ' Decides whether this row becomes a detail line of the open transaction.
                Dim lookForDetail As Boolean = False
                Select Case importType
                    Case zXeroimportType.xeroTransReceipt
                        lookForDetail = xeroIR.shouldIncludeLine()

                    Case zXeroimportType.xeroTransNom
                        ' Nominal rows count when the amount tag is non-zero or, without it,
                        ' when tag 14 or else tag 15 is non-zero; e.g. 14 = 0 and 15 = 25
                        ' gives True.
                        If glAmountColPos > 0 Then 'checkt the glAmountCol
                            Dim glamount As Double
                            glamount = CDbl(templateStructure.TagRowImportGet(16, False))
                            If glamount <> 0 Then lookForDetail = True
                        Else
                            Dim glDebitamount As Double
                            glDebitamount = CDbl(templateStructure.TagRowImportGet(14, False))
                            If glDebitamount <> 0 Then
                                lookForDetail = True
                            Else
                                glDebitamount = CDbl(templateStructure.TagRowImportGet(15, False))
                                If glDebitamount <> 0 Then lookForDetail = True
                            End If
                        End If
                    Case Else
                        ' Sales and pay rows need a ConfirmDetail value that is neither 0 nor
                        ' -9999 when zero amounts are filtered; otherwise every row is a
                        ' detail line.
                        If AllowGoodsAmountToEqualZero Then

                            Dim checkAmount As Double
                            checkAmount = CDbl(templateStructure.TagRowImportGet(ConfirmDetail, False))
                            'probably should tweek for only 1 line for POPTRANS import, but leave for now as probably just one line anyway in most cases
                            If checkAmount <> 0 And checkAmount <> -9999 Then lookForDetail = True
                        Else
                            lookForDetail = True
                        End If

                End Select

                LastErrorPosition2 = "Import_Transaction stage 120 line " & LineCount
                '*****************************************************************************
                'Set Values ready to evaluate
                '*****************************************************************************
                Dim EvaluationInThisTransaction As Boolean = False

                ' The countdown runs on every handled row, included or not. With a maximum of
                ' 3 the counter goes 1 (flag, reset to 3), 2, 1 (flag), so rows 1, 4 and 7 are
                ' flagged.
                If EvaluationOn Then
                    If EvaluationCount = 1 Then
                        EvaluationInThisTransaction = True
                        EvaluationCount = EvaluationMaxCount
                    Else
                        EvaluationCount -= 1
                    End If
                End If

                LastErrorPosition2 = "Import_Transaction stage 130 line " & LineCount
                If lookForDetail Then

                    Select Case importType

                        Case zXeroimportType.xeroTransReceipt
                            ' For receipts a flagged row shows the evaluation message and ends
                            ' the import via Import_Final, so the last transaction is not
                            ' confirmed and the save step is skipped.
                            If Not xeroIR.Import_Line(procesStats, EvaluationInThisTransaction) Then GoTo Import_Final
                            If EvaluationInThisTransaction Then
                                MsgBox("On Evaluation...", MsgBoxStyle.Critical, ApplicationName)

                                GoTo Import_Final

                            End If

                        Case zXeroimportType.xeroTransNom

                            If Not nom.Import_Line(procesStats, EvaluationInThisTransaction) Then GoTo Import_Final

                        Case zXeroimportType.xeroTrans

                            If Not sap.Import_Line(procesStats, EvaluationInThisTransaction) Then GoTo Import_Final

                    End Select

                    ' Numbers the detail lines of the current transaction; the third line
                    ' passes the suffix "_3" to the end-of-row step.
                    procesStats.Count_line += 1
                    Dim lineImportType As zXeroimportType = importType

                    templateStructure.RowImportWELNENEXEndRowProcess("_" & CStr(procesStats.Count_line))

                End If

            End If

            'check aborted
            LastErrorPosition2 = "Import_Transaction stage 140 line " & LineCount
            ' The status form's stop button ends the loop, falling through to normal
            ' end-of-sheet handling.
            If windowManager.frmStatusIsStop Then Exit Do

            'get next line
            If Not templateStructure.RowImportNext() Then Exit Do

            '***************************************************************************************************************
            'START LOOP 1 Get new transaction values
            '***************************************************************************************************************
            LastErrorPosition2 = "Import_Transaction stage 150 line. " & LineCount

            ' Once on the next row, a change in the header values closes the open transaction;
            ' nominal and sales also close it when shouldForceNewTransaction is True for
            ' ConfirmHeader.
            Select Case importType

                Case zXeroimportType.xeroTransReceipt

                    'check the overide values if they have changed or not
                    If xeroIR.Import_ReadOverideHeaderValuesHaveChanged Then

                        ' Receipts confirm the finished transaction and start another without
                        ' resetting Count_line.
                        If Not xeroIR.validateAndConfirm(procesStats, EvaluationMsg) Then GoTo Import_Final
                        Call xeroIR.StartTransaction()
                    End If

                Case zXeroimportType.xeroTransNom
                    If nom.Import_ReadOverideHeaderValuesHaveChanged Or transFunctions.shouldForceNewTransaction(ConfirmHeader) Then

                        ' The mid-sheet cache pass runs with False before the transaction is
                        ' confirmed; then Count_line is reset so the next detail row reads the
                        ' new header.
                        If Not nom.cacheProcess(procesStats, cacheEvaluationMsg, False) Then GoTo Import_Final
                        If Not nom.validateAndConfirm(procesStats, EvaluationMsg) Then GoTo Import_Final

                        'complete the previous transaction
                        Call nom.StartTransaction()

                        'reset for the new transaction header
                        procesStats.resetCauseNewTransaction()

                    End If
                Case zXeroimportType.xeroTrans

                    If sap.Import_ReadOverideHeaderValuesHaveChanged Or transFunctions.shouldForceNewTransaction(ConfirmHeader) Then

                        ' Same close-and-restart order as the nominal branch, using the sap
                        ' helper.
                        If Not sap.cacheProcess(procesStats, cacheEvaluationMsg, False) Then GoTo Import_Final
                        If Not sap.validateAndConfirm(procesStats, EvaluationMsg) Then GoTo Import_Final

                        'complete the previous transaction
                        Call sap.StartTransaction()

                        'reset for the new transaction header
                        procesStats.resetCauseNewTransaction()

                    End If

            End Select

            ' The loops below move RowCurrent forward over header rows and zero-amount rows
            ' before the next pass.
            LastErrorPosition2 = "Import_Transaction stage 160 line " & LineCount


            '****************************************
            'Look for headers 1 row at a time,
            '****************************************
            Do While True

                'if we are using A3 tag, keep scanning for header lines (either A2 or A3) until we have found one or more
                If templateStructure.TagIsUsed(StartHeader) Then
                    ' Skips over a run of rows flagged by the StartHeader tag: each flagged
                    ' row advances one row and rechecks, so the cursor stops on the first
                    ' unflagged row; reaching the sheet end finishes the import.
                    If templateStructure.TagRowImportGet(StartHeader, False) Then
                        If Not templateStructure.RowImportNext() Then GoTo Import_EndOfSheet
                        If templateStructure.TagRowImportGet(StartHeader, False) Then
                            Continue Do
                        End If
                    End If
                End If
                Exit Do
            Loop

            Do While True
                ' Runs only when zero amounts are filtered, stepping past rows that carry no
                ' amount.
                LastErrorPosition2 = "Import_Transaction stage 170 line " & LineCount

                'Get the text name and program name for this line

                If AllowGoodsAmountToEqualZero Then

                    LastErrorPosition2 = "Import_Transaction stage 180 row " & templateStructure.RowCurrent
                    Select Case importType

                        Case zXeroimportType.xeroTransNom

                            ' A nominal row with all amounts at zero is skipped; if the header
                            ' changes on the next row, the inner loop is left so the outer
                            ' loop handles that row, otherwise the check repeats.
                            If glAmountColPos > 0 Then 'checkt the glAmountCol
                                Dim glamount As Double
                                glamount = CDbl(templateStructure.TagRowImportGet(16, False))
                                If glamount = 0 Then
                                    If Not templateStructure.RowImportNext Then GoTo Import_EndOfSheet
                                    If nom.Import_ReadOverideHeaderValuesHaveChanged Then
                                        ' The label only exits the inner loop, leaving
                                        ' RowCurrent on the row whose header changed.
                                        GoTo Loop1_LowerTransText
                                    Else
                                        Continue Do
                                    End If
                                End If
                            Else

                                Dim glDebitamount As Double
                                Dim glcreditamount As Double
                                glDebitamount = CDbl(templateStructure.TagRowImportGet(14, False))
                                glcreditamount = CDbl(templateStructure.TagRowImportGet(15, False))

                                If glDebitamount = 0 And glcreditamount = 0 Then
                                    If Not templateStructure.RowImportNext Then GoTo Import_EndOfSheet
                                    If nom.Import_ReadOverideHeaderValuesHaveChanged Then
                                        GoTo Loop1_LowerTransText
                                    Else
                                        Continue Do
                                    End If
                                End If

                            End If


                        ' Receipt, sales and pay rows are checked against ConfirmDetail; a
                        ' zero value moves on, and sales and pay keep skipping until the
                        ' header changes.
                        Case Else


                            Dim checkAmount As Double
                            checkAmount = CDbl(templateStructure.TagRowImportGet(ConfirmDetail, False))

                            If checkAmount = 0 Then
                                If Not templateStructure.RowImportNext() Then GoTo Import_EndOfSheet

                                Select Case importType

                                    Case zXeroimportType.xeroTransPay
                                        If Not transFunctions.Import_ReadOverideHeaderValuesHaveChanged Then 'does the header change
                                            Continue Do
                                        End If

                                    Case zXeroimportType.xeroTransNom


                                    Case zXeroimportType.xeroTrans
                                        If Not transFunctions.Import_ReadOverideHeaderValuesHaveChanged Then 'does the header change
                                            Continue Do
                                        End If

                                End Select


                                ' Steps back to the zero row so the outer loop's own
                                ' RowImportNext lands again on the changed-header row and runs
                                ' the header-change check there.
                                templateStructure.RowCurrent -= 1 'we do not want to go to new row, as we going to process the new row last time

                            End If
                    End Select

                End If

Loop1_LowerTransText:
                Exit Do
            Loop

            'Get New line if avaliable
            LastErrorPosition2 = "Import_Transaction stage 190"
            ' The refreshed EOF text decides whether the outer loop goes on; LineCount only
            ' numbers passes for the status and error-position text.
            LineEOFText = templateStructure.RowGetEOFText()

            LineCount += 1
        Loop

' Reached at sheet end, on stop, or by GoTo from a tag-line or settings failure; closes the status
' form and ends row processing.
Import_EndOfSheet:
        LastErrorPosition2 = "Import_Transaction stage 200"
        Call windowManager.frmStatusClose()
        Call templateStructure.RowImportEndProcess()

        LastErrorPosition2 = "Import_Transaction stage 210"
        Dim posanOk As Boolean = False

        ' A Count_line above 0 means one transaction is still open and must be confirmed; the
        ' pay type confirms through pmt here.
        If procesStats.Count_line > 0 Then
            'save the last details
            Select Case importType

                Case zXeroimportType.xeroTransReceipt
                    posanOk = xeroIR.validateAndConfirm(procesStats, EvaluationMsg)


                Case zXeroimportType.xeroTransPay
                    posanOk = pmt.validateAndConfirm(procesStats, EvaluationMsg)

                Case zXeroimportType.xeroTransNom

                    posanOk = nom.validateAndConfirm(procesStats, EvaluationMsg)


                Case zXeroimportType.xeroTrans

                    posanOk = sap.validateAndConfirm(procesStats, EvaluationMsg)

            End Select

        Else
            ' The message names the end-of-sheet tag and its column letter so the user can see
            ' which column was read.
            MsgBox("Nothing to Import... All POSTED or nothing in " & templateStructure.tagDefinitions.GetTagByID(templateStructure.tagDefinitions.EOFTagNumberID).PostransName & " column " & templateStructure.tagDefinitions.GetTagByID(templateStructure.tagDefinitions.EOFTagNumberID).ExcelColumnLetter, vbInformation, ApplicationName)

            postFeedBackHelper.GoToStartRow()
        End If

        ' Reached only through Import_EndOfSheet, so a helper failure or evaluation stop
        ' leaves importAborted True.
        importAborted = False

' Every path, successful or not, reaches this label, so the final cache pass always runs for the
' chosen type.
Import_Final:


        LastErrorPosition2 = "Import_Transaction stage 220"



        Dim cacheProcesok As Boolean = False

        ' The final cacheProcess is called with True, and each helper's finishAnthingElse runs
        ' after it.
        Select Case importType

            Case zXeroimportType.xeroTransReceipt
                cacheProcesok = xeroIR.cacheProcess(procesStats, cacheEvaluationMsg, True)
                xeroIR.finishAnthingElse()

            Case zXeroimportType.xeroTransPay
                cacheProcesok = pmt.cacheProcess(procesStats, cacheEvaluationMsg, True)
                pmt.finishAnthingElse()

            Case zXeroimportType.xeroTransNom
                cacheProcesok = nom.cacheProcess(procesStats, cacheEvaluationMsg, True)
                nom.finishAnthingElse()

            Case zXeroimportType.xeroTrans

                cacheProcesok = sap.cacheProcess(procesStats, cacheEvaluationMsg, True)

                sap.finishAnthingElse()

        End Select

        Dim completeCommmand As String = "Posted " & CStr(procesStats.Count_Add) & " Transactions"
        ' Singular wording when exactly one transaction was added, e.g. "Posted 1
        ' Transaction".
        If procesStats.Count_Add = 1 Then completeCommmand = "Posted " & CStr(procesStats.Count_Add) & " Transaction"

        postFeedBackHelper.PostionToLastCell()

        ' The summary and usage post need a successful confirm or cache pass and Complete_Ok
        ' still False; errors give a critical message with both counts.
        If (posanOk Or cacheProcesok) And Not Complete_Ok Then
            LastErrorPosition2 = "Import_Transaction stage 230"
            If procesStats.Count_Error > 0 Then
                MsgBox(completeCommmand & " and " & CStr(procesStats.Count_Error) & " errors.", MsgBoxStyle.Critical, "Import " & startNavText)
            Else

                ' The information message is skipped when posting silently or when nothing was
                ' added.
                If Not SW_PostAllSilently And procesStats.Count_Add > 0 Then
                    MsgBox(completeCommmand, MsgBoxStyle.Information, "Import " & startNavText)
                End If

                Dim CashPostNotDone As String
                ' A non-empty cell reference for header tag 1038 triggers the follow-up step
                ' of zfileImport.
                CashPostNotDone = transHeaderMappings.GetHeaderCellRefByTagID(1038)
                If CashPostNotDone <> "" Then
                    Dim postFileI As New zfileImport
                    Call postFileI.anyThingToDoAfterImport()
                    postFileI = Nothing
                End If

            End If

            LastErrorPosition2 = "Import_Transaction stage 240"
            ' Usage is posted under the upper-cased current A1 cell plus "_" and
            ' PostingTypeToUsage, with the update count.
            Dim usestats As New zUseStats(settings.NetWorkDirectory, registrationV2.LicenseID)

            Call usestats.postUseage(UCase(templateStructControl.GetCurrentAlCell() & "_" & PostingTypeToUsage) _
                                            , procesStats.Count_Update, 0, 0)
            usestats = Nothing

        End If



        nom = Nothing
        xeroIR = Nothing

        ' Saving or moving to the next sheet happens only after an error-free run that was not
        ' aborted; when PostNextSheetIfNeedBe returns True the save is skipped.
        If procesStats.Count_Error = 0 And Not importAborted Then
            'if we are doing to post the next sheet then no need to save the workbook
            If PostNextSheetIfNeedBe() Then
            Else
                'see if need to save the transacction
                Call TransactionSaveIfNeedBe()
            End If

        End If
        LastErrorPosition2 = "Import_Transaction stage 260"
        ' Runs on every path that reaches Import_Final, including aborted ones.
        renbeRio.UnchangeComany()
        LastErrorPosition2 = "Import_Transaction DONE"
    End Sub


End Class

''' <summary>
''' Counters and flags shared by this routine and the helpers it calls; one instance lives for a
''' whole import run.
''' </summary>
Public Class zSage200TransactionStatus
    ''' <summary>
    ''' Count_Add feeds the summary text, Count_Update the usage post, and Count_Error the
    ''' message style and the save decision.
    ''' </summary>
    Public Count_Add As Long = 0
    Public Count_Update As Long = 0
    Public Count_Error As Long = 0

    Public frmStatusCount As Long = 0
    ''' <summary>
    ''' Detail lines in the open transaction; 0 makes the next included row read fresh header
    ''' values.
    ''' </summary>
    Public Count_line As Long = 0

    Public transRef As String = ""

    ''' <summary>
    ''' Warning-suppression flags that resetNewProcess clears together.
    ''' </summary>
    Public A31_WarningSupressed As Boolean = False
    Public A33_WarningSupressed As Boolean = False
    Public A15_WarningSupressed As Boolean = False

    Public Sub resetNewProcess()
        A31_WarningSupressed = False
        A33_WarningSupressed = False
        A15_WarningSupressed = False
    End Sub

    ''' <summary>
    ''' Clears only the line count; the add, update and error totals carry across transactions
    ''' for the whole run.
    ''' </summary>
    Public Sub resetCauseNewTransaction()
        Count_line = 0
    End Sub

End Class
