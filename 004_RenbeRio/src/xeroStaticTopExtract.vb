Imports TelviVex

''' <summary>
''' Runs one extract of a single record type into template rows. The caller builds it with the four
''' options and then calls extractXeroItem, extractXeroAccount or extractXeroContact. Each of those
''' calls extractStart, passes records one at a time to ExtractLine, and then calls extractEnd.
''' importType is set by the entry method before any row is written, and ExtractLine switches on it
''' to decide how to cast the record, so ExtractLine depends on an entry method having run first.
''' </summary>
Public Class xeroStaticTopExtract
    ''' <summary>
    ''' Set at the top of each entry method and read by ExtractLine for every row; it selects which
    ''' record type oRecord is converted to and which TagID table applies.
    ''' </summary>
    Public importType As zXeroimportType
    ''' <summary>
    ''' When True, extractEnd calls ResizeAllExtractedColumns after the last row has been written;
    ''' when False, column widths are left as they are.
    ''' </summary>
    Private CheckResizeCols As Boolean
    ''' <summary>
    ''' Each entry method passes this field to extractStart: False clears the template rows before
    ''' the run, and True positions the run after the last row in the EOF column so new rows are
    ''' appended.
    ''' </summary>
    Private addToExistingData As Boolean
    ''' <summary>
    ''' This flag and ListNoColumnID are handed to extractCommon.GetCodeList, and its Boolean result
    ''' decides whether a run works through a list of codes or through the whole cached record list.
    ''' </summary>
    Private GetDataFromListFlg As Boolean
    Private ListNoColumnID As Long
    ''' <summary>
    ''' Only stores the options and loads no data, so one instance can run several extracts in a row
    ''' with the same sheet, append and list settings.
    ''' </summary>
    Public Sub New(CheckResizeCols_ As Boolean,
                   addToExistingData_ As Boolean,
                   GetDataFromListFlg_ As Boolean,
                   ListNoColumnID_ As Long)
        '......................................................................
        CheckResizeCols = CheckResizeCols_
        addToExistingData = addToExistingData_
        GetDataFromListFlg = GetDataFromListFlg_
        ListNoColumnID = ListNoColumnID_
        '......................................................................
    End Sub
    '======================================================================================================================
    Public Sub extractStart(TabelName As String, addToExistingData As Boolean)
        ' A fixed label that is used only in the setLastPos position strings below, not the
        ' per-table procname the entry methods build.
        Dim procname = "Extract_RecordsUsedALoop"
        '....................................................
        templateStructure.SuperFast = True
        '....................................................
        setLastPos(procname & " : Initialisation 1 " & TabelName)
        '....................................................
        Dim readCount As Long = 0
        '....................................................
        windowManager.frmStatusShow("Extract Data " & templateStructure.TemplateType_TypeName & " " & Globals.renbeRio.getCurrentCompanyName)
        windowManager.frmStatusUpdate("Opening Data Connection" & TabelName)
        '.....................................................................
        If addToExistingData = False Then
            templateStructure.RowClearAllBeforeExtract()
        Else
            templateStructure.SetCurrentToLastRowInEOFColumn()
        End If
        setLastPos(procname & " : Initialisation 2 " & TabelName)
        ' Runs after the row position has been set by the clear or the move to the last row, so
        ' the extract process starts from the right row in both modes.
        templateStructure.RowExtractStartProcess()
        '.....................................................................
        windowManager.frmStatusUpdate("Reading Data " & TabelName & " to sheet")
    End Sub
    ''' <summary>
    ''' Finishes a run. readCount and WrittenCount are the totals that ExtractLine built up through
    ''' its ByRef parameters, and TableName is recorded as the last extract table for templates that
    ''' do not offer previous codes.
    ''' </summary>
    Public Sub extractEnd(ByVal procname As String,
                          ByVal readCount As Long,
                          ByVal WrittenCount As Long,
                          ByVal TableName As String)
        '....................................................
        setLastPos(procname & " : Done")
        ' The status window is closed before column resizing, end-of-extract processing and the
        ' summary message box, so it is gone when the user is asked to acknowledge the counts.
        windowManager.frmStatusClose()
        '....................................................
        If CheckResizeCols = True Then templateStructure.tagDefinitions.ResizeAllExtractedColumns()
        '.....................................................................
        templateStructure.RowExtractEndProcess()
        ' LastExtractTable is updated only when TemplateType_ExtractOfferPrevCodes is False;
        ' otherwise the previous value is kept.
        If templateStructure.TemplateType_ExtractOfferPrevCodes = False Then templateStructure.LastExtractTable = TableName
        Dim timerInfo As String = ""
        ' Elapsed time from Tools.timer is added to the summary only when runningOnDevMachine is
        ' True, so users see just the two counts.
        If runningOnDevMachine = True Then timerInfo = " Read Tag done:" & Tools.timer.getTimeElapsed()
        ' The two counts can differ by one. For example, if the user stops on the 40th row,
        ' WrittenCount has already been raised to 40 but readCount stays at 39, and the message
        ' reads "Read 39, written 40".
        MsgBox("Read " & readCount & ", written " & WrittenCount & " records " & timerInfo)
        '....................................................
    End Sub
    ''' <summary>
    ''' Extracts product items, either for the codes in the list or for the whole cached list.
    ''' getWhatsChangedInXdays filters only the whole-list path: 0 or less keeps every record, and
    ''' the code-list path ignores it.
    ''' </summary>
    Public Sub extractXeroItem(getWhatsChangedInXdays As Long)
        '....................................................
        importType = zXeroimportType.xeroItem
        '....................................................
        Dim TableName = "Items"
        Dim procname = "DoExtractData " & TableName
        '....................................................
        Globals.xeroOnLine.curDB.product.LoadRecsIfNeedBe() '<< load records for readDirect
        Dim codeList() As String = Nothing
        '....................................................
        '............ timimg....
        Dim readCount As Long = 0
        Dim WrittenCount As Long = 0
        ' extractCommon is used only for GetCodeList here and is released at the end of the
        ' method.
        Dim extractCom As New extractCommon
        ' This counter, like readCount and WrittenCount, is shared ByRef across every ExtractLine
        ' call in the run, so the status refresh and stop check keep one cadence across the whole
        ' run.
        Dim frmStatusCount As Long = 0
        '....................................................
        If extractCom.GetCodeList(ListNoColumnID, GetDataFromListFlg, codeList) Then
            Dim CodeListTotalCount As Long = codeList.Length

            extractStart(TableName, addToExistingData)
            For Each code In codeList
                ' A code that getRecByCode cannot find is skipped without a message, and it is
                ' counted in neither readCount nor WrittenCount.
                If Globals.xeroOnLine.curDB.product.getRecByCode(code) = True Then
                    Dim rec_Code As String = ""
                    Dim rec_Name As String = ""
                    '.....................................................
                    With Globals.xeroOnLine.curDB.product.rec
                        rec_Name = .Name
                        rec_Code = .Code
                        '........................................................
                        setLastPos(procname & " : read " & rec_Code)
                        ' The product.rec object itself is passed as oRecord, so ExtractLine's
                        ' item branch converts it to xeroProductItemRecord.Item.
                        If ExtractLine(TableName, rec_Code, rec_Name, procname, Globals.xeroOnLine.curDB.product.rec,
                                       readCount, WrittenCount, frmStatusCount) = False Then
                            ' ExtractLine returns False only when the user pressed stop; the loop
                            ' ends here, but extractEnd still runs and reports the counts so far.
                            Exit For
                        End If
                    End With '.rec
                End If
            Next code
        Else        'get by updated date
            '.....................................................................
            extractStart(TableName, addToExistingData)
            Dim rowCount As Long = Globals.xeroOnLine.curDB.product.recListID.Count
            Dim rowNumber As Long = 0
            '.....................................................................
            For Each kvp As KeyValuePair(Of String, commonEntity.recordClass) In Globals.xeroOnLine.curDB.product.recListID
                Dim isUpdated As Boolean = True
                If getWhatsChangedInXdays > 0 Then
                    ' DateDiff by day counts the calendar-day boundaries between UpdatedDateUTC
                    ' and Now. With a filter of 7, an item updated 8 days back gives 8 > 7 and is
                    ' skipped, while one updated 7 days back gives 7 and is kept.
                    If DateDiff(DateInterval.Day, kvp.Value.obj.UpdatedDateUTC, Now) > getWhatsChangedInXdays Then
                        isUpdated = False
                    End If
                End If
                If isUpdated = True Then
                    Dim rec_Code As String = ""
                    Dim rec_Name As String = ""
                    '...........................................................
                    rec_Name = kvp.Value.obj.Name
                    rec_Code = kvp.Value.obj.Code
                    '...........................................................
                    setLastPos(procname & " : read " & rec_Code)
                    ' The cached kvp.Value.obj is the record that is written, the same object type
                    ' the code-list path gets from product.rec.
                    If ExtractLine(TableName, rec_Code, rec_Name, procname, kvp.Value.obj,
                                   readCount, WrittenCount, frmStatusCount) = False Then
                        Exit For
                    End If
                End If
                ' rowNumber counts every item visited, including those the date filter skipped, so
                ' the empty message below appears when the cache had nothing to walk, not when the
                ' filter excluded everything.
                rowNumber += 1
            Next
            If rowNumber = 0 Then
                ' The message covers both an empty item list and a lost connection, because the
                ' loop cannot tell the two apart.
                MsgBox("No Items found to extract or App has been disconnected from Xero.", vbInformation, ApplicationName)
            End If
        End If  'get by code or grab all
        '....................................................
        extractEnd(procname, readCount, WrittenCount, TableName)
        ' Drops the extractCommon reference once the summary has been shown.
        extractCom = Nothing
    End Sub
    '........................................................................
    Public Sub extractXeroAccount()
        '....................................................
        importType = zXeroimportType.xeroAccount
        Dim TableName = "Accounts"
        Dim procname = "DoExtractData " & TableName
        Dim rowNumber As Long = 0
        '....................................................
        Globals.xeroOnLine.curDB.account.LoadRecsIfNeedBe() '<< load records for readDirect
        Dim codeList() As String = Nothing
        '............ timimg....
        Dim readCount As Long = 0
        Dim WrittenCount As Long = 0
        Dim extractCom As New extractCommon
        Dim frmStatusCount As Long = 0
        '....................................................
        If extractCom.GetCodeList(ListNoColumnID, GetDataFromListFlg, codeList) Then
            Dim CodeListTotalCount As Long = codeList.Length
            extractStart(TableName, addToExistingData)
            For Each code In codeList
                ' As with items, getRecByCode puts the match in account.rec, and an unknown code
                ' is skipped without being counted.
                If Globals.xeroOnLine.curDB.account.getRecByCode(code) = True Then
                    Dim rec_Code As String = ""
                    Dim rec_Name As String = ""
                    '.....................................................
                    With Globals.xeroOnLine.curDB.account.rec
                        rec_Name = .Name
                        rec_Code = .Code
                        '........................................................
                        setLastPos(procname & " : read " & rec_Code)
                        ' account.rec is passed on and ExtractLine converts it to
                        ' xeroAccountCached.accountClass, so it must be that type.
                        If ExtractLine(TableName, rec_Code, rec_Name, procname, Globals.xeroOnLine.curDB.account.rec,
                                       readCount, WrittenCount, frmStatusCount) = False Then
                            Exit For
                        End If
                    End With '.rec
                End If
            Next code
        Else
            '.....................................................................
            extractStart(TableName, addToExistingData)
            Dim rowCount As Long = Globals.xeroOnLine.curDB.account.recListCode.Count
            '.....................................................................
            For Each kvp As KeyValuePair(Of String, commonEntity.recordClass) In Globals.xeroOnLine.curDB.account.recListCode
                '...........................................................
                Dim rec_Code As String = ""
                Dim rec_Name As String = ""
                '...........................................................
                rec_Name = kvp.Value.obj.Name
                rec_Code = kvp.Value.obj.Code
                '...........................................................
                setLastPos(procname & " : read " & rec_Code)
                If ExtractLine(TableName, rec_Code, rec_Name, procname, kvp.Value.obj,
                               readCount, WrittenCount, frmStatusCount) = False Then
                    Exit For
                End If
                ' Unlike items, every account visited here reaches ExtractLine, so rowNumber
                ' equals the number of records handed over unless the user stopped.
                rowNumber += 1
            Next
            If rowNumber = 0 Then
                MsgBox("No Accounts found to extract or App has been disconnected from Xero.", vbInformation, ApplicationName)
            End If
        End If  'get by code or
        '....................................................
        extractEnd(procname, readCount, WrittenCount, TableName)
        extractCom = Nothing
    End Sub
    '........................................................................
    Public Sub extractXeroContact(getWhatsChangedInXdays As Long)
        '....................................................
        importType = zXeroimportType.xeroContact
        Dim TableName = "Contacts"
        Dim procname = "DoExtractData " & TableName
        Dim rowNumber As Long = 0
        '....................................................
        Globals.xeroOnLine.curDB.contact.LoadRecsIfNeedBe() '<< load records for readDirect
        Dim codeList() As String = Nothing
        '............ timimg....
        Dim readCount As Long = 0
        Dim WrittenCount As Long = 0
        Dim extractCom As New extractCommon
        Dim frmStatusCount As Long = 0
        Dim userStopped As Boolean = False
        '....................................................
        If extractCom.GetCodeList(ListNoColumnID, GetDataFromListFlg, codeList) Then
            Dim CodeListTotalCount As Long = Globals.xeroOnLine.curDB.contact.recListID.Count
            Dim CodeListCount As Long = 0
            ' The batch size: this many IDs are queued before one bulk LoadRecs call is made.
            Dim CodeListBreakCount As Long = 50
            extractStart(TableName, addToExistingData)
            For Each code In codeList
                ' getRecByCode fills contact.rec, and only its ContactID is used here to queue the
                ' full record for fetching.
                If Globals.xeroOnLine.curDB.contact.getRecByCode(code) = True Then
                    With Globals.xeroOnLine.curDB.contact.rec
                        Dim rec_ContactID As String = ""
                        '.....................................................
                        rec_ContactID = .ContactID
                        setLastPos(procname & " : read " & rec_ContactID)
                        ' Queues the ID for the next bulk fetch; nothing is written to the sheet
                        ' until LoadRecs runs.
                        Globals.xeroOnLine.curDB.contactGetPOST.addToGetList(rec_ContactID)
                        CodeListCount += 1
                        ' Triggers a fetch exactly when the queue reaches 50. CodeListCount is
                        ' reset after each successful batch, so the next batch starts counting
                        ' from zero.
                        If CodeListCount = CodeListBreakCount Then
                            If Globals.xeroOnLine.curDB.contactGetPOST.LoadRecs() = True Then
                                For Each rec In Globals.xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts
                                    ' The fetched record's own ContactID and Name are used for the
                                    ' status text, and rec is converted to
                                    ' xeroContactRecord.Contact inside ExtractLine.
                                    If ExtractLine(TableName, rec.ContactID, rec.Name, procname, rec,
                                                   readCount, WrittenCount, frmStatusCount) = False Then
                                        ' This Exit For leaves the loop over the fetched batch;
                                        ' the cache is still reset below and then the loop over
                                        ' the code list ends too.
                                        userStopped = True
                                        Exit For
                                    End If
                                Next
                                ' Clears the fetched data and the ID queue after the batch is
                                ' written, so the next fetch does not repeat these contacts.
                                Globals.xeroOnLine.curDB.contactGetPOST.ResetAllCache()
                                CodeListCount = 0
                                If userStopped Then Exit For
                            Else
                                ' If a bulk fetch fails, the last error from xeroOnLine is shown
                                ' and the code loop ends, but the final LoadRecs after the branch
                                ' still runs.
                                MsgBox("Erorr getting " & TableName & " : " & Globals.xeroOnLine.getLastErrorMessage)
                                Exit For
                            End If
                        End If
                    End With '.rec
                End If
            Next code
        Else
            Dim CodeListTotalCount As Long = Globals.xeroOnLine.curDB.contact.recListID.Count
            Dim CodeListCount As Long = 0
            Dim CodeListBreakCount As Long = 50
            '.....................................................................
            extractStart(TableName, addToExistingData)
            '.....................................................................
            For Each kvp In Globals.xeroOnLine.curDB.contact.recListID

                Dim isUpdated As Boolean = True
                If getWhatsChangedInXdays > 0 Then
                    ' The same day-boundary rule as for items: a filter of 3 skips a contact last
                    ' updated 4 days back and keeps one updated 3 days back.
                    If DateDiff(DateInterval.Day, kvp.Value.obj.UpdatedDateUTC, Now) > getWhatsChangedInXdays Then
                        isUpdated = False
                    End If
                End If
                '............................................................
                If isUpdated = True Then
                    Dim rec_Code As String = ""
                    Dim rec_Name As String = ""
                    '...........................................................
                    rec_Name = kvp.Value.obj.Name
                    ' For contacts, rec_Code holds the ContactID rather than a contact code,
                    ' because the ID is what gets queued.
                    rec_Code = kvp.Value.obj.ContactID
                    Dim rec_ContactID As String = rec_Code
                    '...........................................................
                    setLastPos(procname & " : read " & rec_ContactID)
                    Globals.xeroOnLine.curDB.contactGetPOST.addToGetList(rec_ContactID)

                    CodeListCount += 1
                    ' The same 50-ID batching as in the code-list path, driven by the contacts
                    ' that pass the date filter.
                    If CodeListCount = CodeListBreakCount Then
                        If Globals.xeroOnLine.curDB.contactGetPOST.LoadRecs() = True Then
                            For Each rec In Globals.xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts
                                If ExtractLine(TableName, rec.ContactID, rec.Name, procname, rec,
                                               readCount, WrittenCount, frmStatusCount) = False Then
                                    ' This leaves the loop over the fetched batch; the outer
                                    ' walk over recListID then ends too.
                                    userStopped = True
                                    Exit For
                                End If
                            Next
                            Globals.xeroOnLine.curDB.contactGetPOST.ResetAllCache()
                            CodeListCount = 0
                            If userStopped Then Exit For
                        Else
                            MsgBox("Erorr getting " & TableName & " : " & Globals.xeroOnLine.getLastErrorMessage)
                            ' A failed fetch shows the error and ends the walk over the cache; the
                            ' leftover fetch below still runs.
                            Exit For
                        End If
                    End If

                End If  'get bu update filter
                ' Counts every cached contact visited, filtered or not, so the empty message
                ' appears only when recListID yielded nothing.
                rowNumber += 1
            Next    '.recList
            If rowNumber = 0 Then
                MsgBox("No Contacts found to extract or App has been disconnected from Xero.", vbInformation, ApplicationName)
            End If
        End If  'get by code or whole list
        ' Runs after either path, unless the user stopped, to fetch and write the IDs still queued
        ' below the batch size, which is how the last partial batch reaches the sheet.
        If userStopped Then
            Globals.xeroOnLine.curDB.contactGetPOST.ResetAllCache()
        ElseIf Globals.xeroOnLine.curDB.contactGetPOST.LoadRecs() = True Then
            For Each rec In Globals.xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts
                If ExtractLine(TableName, rec.ContactID, rec.Name, procname, rec,
                               readCount, WrittenCount, frmStatusCount) = False Then
                    ' Leaves only this final batch loop, and the code then goes straight on to
                    ' ResetAllCache and extractEnd.
                    Exit For
                End If
            Next
            ' Clears the queue and fetched data so that a later contact extract does not start
            ' with IDs left over from this run.
            Globals.xeroOnLine.curDB.contactGetPOST.ResetAllCache()
        Else
            ' If the final fetch fails, the error is shown but extractEnd still runs and reports
            ' the counts already written.
            MsgBox("Erorr getting " & TableName & " : " & Globals.xeroOnLine.getLastErrorMessage)
        End If
        '....................................................
        extractEnd(procname, readCount, WrittenCount, TableName)
        extractCom = Nothing
    End Sub '.contact
    ''' <summary>
    ''' Writes one record as one template row: for every mapped tag it takes a value from oRecord
    ''' according to importType and TagID, then sets tag 1, writes either warnings or a CRC, and
    ''' moves to the next row. It returns False only when the status window reports stop, and that
    ''' is checked only on refresh calls.
    ''' </summary>
    Public Function ExtractLine(ByVal TabelName As String,
                           ByVal code As String,
                           ByVal name As String,
                           ByVal procname As String,
                           ByVal oRecord As Object,
                           ByRef readCount As Long,
                           ByRef WrittenCount As Long,
                           ByRef frmStatusCount As Long) As Boolean
        'frmStatusCount will reset and update screen if equal tp frmStatusUpdateEvery
        '.....................................................................
        ExtractLine = True
        ' The status refresh and the stop check both fire when the counter equals
        ' frmStatusUpdateEvery. With a value of 10, the counter runs 0 to 10 and is then reset, so
        ' the refresh and check happen on the 11th, 22nd, 33rd call and so on.
        If frmStatusCount = windowManager.frmStatusUpdateEvery Then windowManager.frmStatusUpdate("", "Writting:" & readCount & " " & code & ", " & name)
        ' Opens the row; it is paired with RowExtractEndRowProcess below, so every row started is
        ' also ended before RowExtractNext.
        templateStructure.RowExtractStartRowProcess()
        '......................................................................
        For Each kvp As KeyValuePair(Of Long, zTag) In templateStructure.tagDefinitions.tagList
            Dim tagData As zTag = kvp.Value
            '---------------------------------------------------------------------------------------
            If tagData.ExcelColumnNo > 0 Then    'Dont Write unless needed
                ' value starts empty for each tag, so a TagID that no Case matches, or a guarded
                ' sub-object that is missing, writes an empty string rather than the previous
                ' tag's value.
                Dim value As String = ""
                Dim WriteToTag As Boolean = True
                '---------------------------------------------------------------------------------------
                setLastPos(procname & " : Reading Manual Tag '" & TabelName & "' '" & tagData.PostransName & "' '" & tagData.SQLName & "'")
                'stop on tag name
                If runningOnDevMachine = True Then
                    ' On a dev machine, a tag marked with STOPcode breaks into the debugger just
                    ' before its value is read, so one tag can be stepped through.
                    If tagData.STOPcode = True Then
                        System.Diagnostics.Debugger.Break()
                    End If
                End If
                '.....................................................
                Select Case importType
                    Case zXeroimportType.xeroAccount
                        '.............................................................ACCOUNT
                        Dim rec As xeroAccountCached.accountClass = oRecord
                        With rec
                            '....................................................................................
                            Select Case kvp.Value.TagID
                                Case 11
                                    value = .AccountID
                                Case 14
                                    value = .Code
                                Case 13
                                    value = .Type
                                Case 15
                                    value = .Name
                                Case 16
                                    value = .Description
                                Case 18
                                    ' Tax types are written as the code-and-name text from the tax
                                    ' cache's GetCodeAndNameByCode, not as the raw code.
                                    value = Globals.xeroOnLine.curDB.tax.GetCodeAndNameByCode(.TaxType)
                                Case 19
                                    ' Boolean fields assigned to the String value become "True" or
                                    ' "False" through the usual Visual Basic conversion.
                                    value = .EnablePaymentsToAccount
                                Case 20
                                    value = .AddToWatchlist
                                Case 21
                                    value = .ShowInExpenseClaims
                                Case 23
                                    ' Currency codes are likewise expanded through the currency
                                    ' cache into a code-and-name text.
                                    value = Globals.xeroOnLine.curDB.currency.GetCodeAndNameByCode(.CurrencyCode)

                                Case 24
                                    ' The tag's own string-pair table translates BankAccountType;
                                    ' a "#INVALID" result is written as an empty cell rather than
                                    ' as the marker text.
                                    Dim accountTypeS As String = kvp.Value.GetStringPairDescription(.BankAccountType, True)
                                    If accountTypeS <> "#INVALID" Then value = accountTypeS Else value = ""
                                Case 25
                                    value = .BankAccountNumber


                            End Select
                        End With
                    Case zXeroimportType.xeroItem
                        Dim rec As xeroProductItemRecord.Item = oRecord
                        With rec
                            '....................................................................................
                            Select Case kvp.Value.TagID
                                Case 9
                                    value = .IsTrackedAsInventory
                                Case 11
                                    value = .ItemID
                                Case 12
                                    value = .Code
                                Case 13
                                    value = .Name
                                Case 15
                                    value = .IsPurchased

                                Case 16
                                    ' The purchase unit price is written only when the item has
                                    ' PurchaseDetails, and the number is converted to text on
                                    ' assignment.
                                    If Not IsNothing(.PurchaseDetails) Then value = .PurchaseDetails.UnitPrice
                                Case 17
                                    If Not IsNothing(.PurchaseDetails) Then
                                        ' Tracked-inventory items show the COGS account from
                                        ' PurchaseDetails and other items show its AccountCode.
                                        ' For example, a tracked item with COGSAccountCode set
                                        ' writes that account's code and name.
                                        If rec.IsTrackedAsInventory = True Then
                                            value = Globals.xeroOnLine.curDB.account.GetCodeAndNameByCode(.PurchaseDetails.COGSAccountCode)
                                        Else
                                            value = Globals.xeroOnLine.curDB.account.GetCodeAndNameByCode(.PurchaseDetails.AccountCode)
                                        End If
                                    End If
                                Case 30
                                    ' The inventory asset account is written only when the code is
                                    ' present, and it is expanded through the account cache.
                                    If Not IsNothing(.InventoryAssetAccountCode) Then value = Globals.xeroOnLine.curDB.account.GetCodeAndNameByCode(.InventoryAssetAccountCode)
                                Case 18
                                    If Not IsNothing(.PurchaseDetails) Then value = Globals.xeroOnLine.curDB.tax.GetCodeAndNameByCode(.PurchaseDetails.TaxType)
                                Case 19
                                    ' The text comes from the item's PurchaseDescription, but it
                                    ' is written only when PurchaseDetails is present.
                                    If Not IsNothing(.PurchaseDetails) Then value = .PurchaseDescription
                                Case 21
                                    value = .IsSold

                                Case 22
                                    ' Every sales tag in this group is guarded by SalesDetails, so
                                    ' an item with no sales details leaves the price, account, tax
                                    ' and description cells empty.
                                    If Not IsNothing(.SalesDetails) Then value = .SalesDetails.UnitPrice
                                Case 23
                                    If Not IsNothing(.SalesDetails) Then value = Globals.xeroOnLine.curDB.account.GetCodeAndNameByCode(.SalesDetails.AccountCode)
                                Case 24
                                    If Not IsNothing(.SalesDetails) Then value = Globals.xeroOnLine.curDB.tax.GetCodeAndNameByCode(.SalesDetails.TaxType)
                                Case 25
                                    ' The item's Description is written under the SalesDetails
                                    ' guard, mirroring how the purchase description is guarded by
                                    ' PurchaseDetails.
                                    If Not IsNothing(.SalesDetails) Then value = .Description

                                Case 26
                                    value = .TotalCostPool.Value
                            End Select
                        End With
                    Case zXeroimportType.xeroContact
                        Dim rec As xeroContactRecord.Contact = oRecord
                        With rec
                            '....................................................................................
                            Select Case kvp.Value.TagID
                                Case 10
                                    value = .ContactID
                                Case 11
                                    ' Optional text fields are null-checked before use, so a
                                    ' missing ContactNumber, AccountNumber, name or e-mail leaves
                                    ' the cell empty.
                                    If Not IsNothing(.ContactNumber) Then value = .ContactNumber
                                Case 13
                                    value = .Name
                                Case 112
                                    value = .ContactStatus
                                Case 14
                                    If Not IsNothing(.AccountNumber) Then value = .AccountNumber
                                Case 15
                                    If Not IsNothing(.FirstName) Then value = .FirstName
                                Case 16
                                    If Not IsNothing(.LastName) Then value = .LastName
                                Case 17
                                    If Not IsNothing(.EmailAddress) Then value = .EmailAddress
                                Case 129
                                    ' The contact-person slots are fixed by position: tags 129-131
                                    ' and 18 use person 0, 20-23 person 1, 25-28 person 2, 30-33
                                    ' person 3 and 35-38 person 4. A contact with 2 persons writes
                                    ' slots 0 and 1 and leaves the other three empty.
                                    If .ContactPersons.Count >= 1 Then
                                        value = .ContactPersons(0).FirstName
                                    End If
                                Case 130
                                    If .ContactPersons.Count >= 1 Then
                                        value = .ContactPersons(0).LastName
                                    End If
                                Case 131
                                    If .ContactPersons.Count >= 1 Then
                                        value = .ContactPersons(0).EmailAddress
                                    End If
                                Case 18
                                    If .ContactPersons.Count >= 1 Then
                                        value = .ContactPersons(0).IncludeInEmails
                                    End If
                                Case 20
                                    If .ContactPersons.Count >= 2 Then
                                        value = .ContactPersons(1).FirstName
                                    End If
                                Case 21
                                    If .ContactPersons.Count >= 2 Then
                                        value = .ContactPersons(1).LastName
                                    End If
                                Case 22
                                    If .ContactPersons.Count >= 2 Then
                                        value = .ContactPersons(1).EmailAddress
                                    End If
                                Case 23
                                    If .ContactPersons.Count >= 2 Then
                                        value = .ContactPersons(1).IncludeInEmails
                                    End If
                                Case 25
                                    If .ContactPersons.Count >= 3 Then
                                        value = .ContactPersons(2).FirstName
                                    End If
                                Case 26
                                    If .ContactPersons.Count >= 3 Then
                                        value = .ContactPersons(2).LastName
                                    End If
                                Case 27
                                    If .ContactPersons.Count >= 3 Then
                                        value = .ContactPersons(2).EmailAddress
                                    End If
                                Case 28
                                    If .ContactPersons.Count >= 3 Then
                                        value = .ContactPersons(2).IncludeInEmails
                                    End If
                                Case 30
                                    If .ContactPersons.Count >= 4 Then
                                        value = .ContactPersons(3).FirstName
                                    End If
                                Case 31
                                    If .ContactPersons.Count >= 4 Then
                                        value = .ContactPersons(3).LastName
                                    End If
                                Case 32
                                    If .ContactPersons.Count >= 4 Then
                                        value = .ContactPersons(3).EmailAddress
                                    End If
                                Case 33
                                    If .ContactPersons.Count >= 4 Then
                                        value = .ContactPersons(3).IncludeInEmails
                                    End If
                                Case 35
                                    If .ContactPersons.Count >= 5 Then
                                        value = .ContactPersons(4).FirstName
                                    End If
                                Case 36
                                    If .ContactPersons.Count >= 5 Then
                                        value = .ContactPersons(4).LastName
                                    End If
                                Case 37
                                    If .ContactPersons.Count >= 5 Then
                                        value = .ContactPersons(4).EmailAddress
                                    End If
                                Case 38
                                    If .ContactPersons.Count >= 5 Then
                                        value = .ContactPersons(4).IncludeInEmails
                                    End If
                                Case 40
                                    ' The phone tags read fixed list positions: 40-42 use
                                    ' Phones(1), 44-46 Phones(0), 48-50 Phones(2) and 52-54
                                    ' Phones(3). Only the element itself is null-checked.
                                    If Not IsNothing(.Phones(1)) Then value = .Phones(1).PhoneCountryCode
                                Case 41
                                    If Not IsNothing(.Phones(1)) Then value = .Phones(1).PhoneAreaCode
                                Case 42
                                    If Not IsNothing(.Phones(1)) Then value = .Phones(1).PhoneNumber
                                Case 44
                                    If Not IsNothing(.Phones(0)) Then value = .Phones(0).PhoneCountryCode
                                Case 45
                                    If Not IsNothing(.Phones(0)) Then value = .Phones(0).PhoneAreaCode
                                Case 46
                                    If Not IsNothing(.Phones(0)) Then value = .Phones(0).PhoneNumber
                                Case 48
                                    If Not IsNothing(.Phones(2)) Then value = .Phones(2).PhoneCountryCode
                                Case 49
                                    If Not IsNothing(.Phones(2)) Then value = .Phones(2).PhoneAreaCode
                                Case 50
                                    If Not IsNothing(.Phones(2)) Then value = .Phones(2).PhoneNumber
                                Case 52
                                    If Not IsNothing(.Phones(3)) Then value = .Phones(3).PhoneCountryCode
                                Case 53
                                    If Not IsNothing(.Phones(3)) Then value = .Phones(3).PhoneAreaCode
                                Case 54
                                    If Not IsNothing(.Phones(3)) Then value = .Phones(3).PhoneNumber
                                Case 56
                                    If Not IsNothing(.SkypeUserName) Then value = .SkypeUserName
                                Case 57
                                    If Not IsNothing(.Website) Then value = .Website
                                ' The address tags also read fixed positions: 59-67 take
                                ' Addresses(1) and 69-77 take Addresses(0), each giving attention,
                                ' four lines, city, region, postcode and country.
                                Case 59
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).AttentionTo
                                Case 60
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).AddressLine1
                                Case 61
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).AddressLine2
                                Case 62
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).AddressLine3
                                Case 63
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).AddressLine4
                                Case 64
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).City
                                Case 65
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).Region
                                Case 66
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).PostalCode
                                Case 67
                                    If Not IsNothing(.Addresses(1)) Then value = .Addresses(1).Country
                                Case 69
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).AttentionTo
                                Case 70
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).AddressLine1
                                Case 71
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).AddressLine2
                                Case 72
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).AddressLine3
                                Case 73
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).AddressLine4
                                Case 74
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).City
                                Case 75
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).Region
                                Case 76
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).PostalCode
                                Case 77
                                    If Not IsNothing(.Addresses(0)) Then value = .Addresses(0).Country
                                Case 79
                                    ' The receivable tax type is expanded through the tax cache,
                                    ' and the sales default account through the account cache, so
                                    ' both show code and name.
                                    If Not IsNothing(.AccountsReceivableTaxType) Then value = Globals.xeroOnLine.curDB.tax.GetCodeAndNameByCode(.AccountsReceivableTaxType)
                                Case 80
                                    If Not IsNothing(.SalesDefaultAccountCode) Then value = Globals.xeroOnLine.curDB.account.GetCodeAndNameByCode(.SalesDefaultAccountCode)
                                Case 81
                                    ' Only the first two sales tracking options are written, and
                                    ' only the option name, each guarded by the list's count.
                                    If .SalesTrackingCategories.Count >= 1 Then
                                        value = .SalesTrackingCategories(0).TrackingOptionName
                                    End If
                                Case 82
                                    If .SalesTrackingCategories.Count >= 2 Then
                                        value = .SalesTrackingCategories(1).TrackingOptionName
                                    End If
                                Case 83
                                    ' The purchase defaults mirror the sales ones: the tax type
                                    ' goes through the tax cache, the account through the account
                                    ' cache, and the first two tracking option names follow.
                                    If Not IsNothing(.AccountsPayableTaxType) Then value = Globals.xeroOnLine.curDB.tax.GetCodeAndNameByCode(.AccountsPayableTaxType)
                                Case 84
                                    If Not IsNothing(.PurchasesDefaultAccountCode) Then value = Globals.xeroOnLine.curDB.account.GetCodeAndNameByCode(.PurchasesDefaultAccountCode)
                                Case 85
                                    If .PurchasesTrackingCategories.Count >= 1 Then
                                        value = .PurchasesTrackingCategories(0).TrackingOptionName
                                    End If
                                Case 86
                                    If .PurchasesTrackingCategories.Count >= 2 Then
                                        value = .PurchasesTrackingCategories(1).TrackingOptionName
                                    End If
                                Case 88
                                    If Not IsNothing(.TaxNumber) Then value = .TaxNumber
                                Case 93
                                    If Not IsNothing(.Discount) Then value = .Discount
                                Case 94
                                    ' The default currency is expanded to code and name through
                                    ' the currency cache, as the account currency is.
                                    If Not IsNothing(.DefaultCurrency) Then value = Globals.xeroOnLine.curDB.currency.GetCodeAndNameByCode(.DefaultCurrency)
                                Case 95
                                    If Not IsNothing(.BatchPayments) Then value = .BatchPayments.BankAccountNumber
                                Case 96
                                    If Not IsNothing(.BatchPayments) Then value = .BatchPayments.BankAccountName
                                Case 99
                                    If Not IsNothing(.BrandingTheme) Then value = .BrandingTheme.Name
                                Case 100
                                    ' PaymentTerms and its Sales or Bills part are both checked
                                    ' before the day or type is read, so a contact without terms
                                    ' leaves tags 100-103 empty.
                                    If Not IsNothing(.PaymentTerms) Then
                                        If Not IsNothing(.PaymentTerms.Sales) Then
                                            value = .PaymentTerms.Sales.Day
                                        End If
                                    End If
                                Case 101
                                    If Not IsNothing(.PaymentTerms) Then
                                        If Not IsNothing(.PaymentTerms.Sales) Then
                                            ' The contact's own PaymentTypeConvertToSimple turns
                                            ' the sales payment type into the value written to the
                                            ' cell.
                                            value = .PaymentTypeConvertToSimple(.PaymentTerms.Sales.Type)
                                        End If
                                    End If
                                Case 102
                                    If Not IsNothing(.PaymentTerms) Then
                                        If Not IsNothing(.PaymentTerms.Bills) Then
                                            value = .PaymentTerms.Bills.Day
                                        End If
                                    End If
                                Case 103
                                    If Not IsNothing(.PaymentTerms) Then
                                        If Not IsNothing(.PaymentTerms.Bills) Then
                                            value = .PaymentTypeConvertToSimple(.PaymentTerms.Bills.Type)
                                        End If
                                    End If

                                Case 113
                                    ' IsCustomer and IsSupplier are null-checked before being
                                    ' written as text.
                                    If Not IsNothing(.IsCustomer) Then value = .IsCustomer
                                Case 114
                                    If Not IsNothing(.IsSupplier) Then value = .IsSupplier

                                Case 115
                                    ' Balances and the receivable or payable part are checked in
                                    ' turn, so each Outstanding or Overdue figure is written only
                                    ' when both exist.
                                    If Not IsNothing(.Balances) Then
                                        If Not IsNothing(.Balances.AccountsReceivable) Then
                                            value = .Balances.AccountsReceivable.Outstanding
                                        End If
                                    End If
                                Case 116
                                    If Not IsNothing(.Balances) Then
                                        If Not IsNothing(.Balances.AccountsReceivable) Then
                                            value = .Balances.AccountsReceivable.Overdue
                                        End If
                                    End If
                                Case 117
                                    If Not IsNothing(.Balances) Then
                                        If Not IsNothing(.Balances.AccountsPayable) Then
                                            value = .Balances.AccountsPayable.Outstanding
                                        End If
                                    End If
                                Case 118
                                    If Not IsNothing(.Balances) Then
                                        If Not IsNothing(.Balances.AccountsPayable) Then
                                            value = .Balances.AccountsPayable.Overdue
                                        End If
                                    End If

                                Case 119
                                    ' The remaining batch-payment fields share the one
                                    ' BatchPayments presence check used by tags 95 and 96.
                                    If Not IsNothing(.BatchPayments) Then value = .BatchPayments.Details
                                Case 120
                                    If Not IsNothing(.BatchPayments) Then value = .BatchPayments.Code
                                Case 121
                                    If Not IsNothing(.BatchPayments) Then value = .BatchPayments.Reference

                                Case 201
                                    ' Groups fill four fixed slots by position, and a name is
                                    ' written only when Status equals "ACTIVE". If the second
                                    ' group is inactive, tag 202 stays empty and the third group
                                    ' stays in tag 203 rather than moving up.
                                    If .ContactGroups.Count >= 1 Then
                                        Dim groupRecord As xeroContactRecord.ContactGroup = .ContactGroups(0)
                                        If groupRecord.Status = "ACTIVE" Then
                                            value = groupRecord.Name
                                        End If
                                    End If
                                Case 202
                                    If .ContactGroups.Count >= 2 Then
                                        Dim groupRecord As xeroContactRecord.ContactGroup = .ContactGroups(1)
                                        If groupRecord.Status = "ACTIVE" Then
                                            value = groupRecord.Name
                                        End If
                                    End If
                                Case 203
                                    If .ContactGroups.Count >= 3 Then
                                        Dim groupRecord As xeroContactRecord.ContactGroup = .ContactGroups(2)
                                        If groupRecord.Status = "ACTIVE" Then
                                            value = groupRecord.Name
                                        End If
                                    End If
                                Case 204
                                    If .ContactGroups.Count >= 4 Then
                                        Dim groupRecord As xeroContactRecord.ContactGroup = .ContactGroups(3)
                                        If groupRecord.Status = "ACTIVE" Then
                                            value = groupRecord.Name
                                        End If
                                    End If

                            End Select
                        End With
                End Select
                '------------------------------------------------------------
                If WriteToTag = True Then
                    ' Hands the finished value, empty or not, to the template for this tag's
                    ' column on the current row.
                    templateStructure.RowExtractTagSet(tagData, value, True)
                End If

                '........................................
            End If
        Next '..tagList
        setLastPos(procname & " : Reading set CRC and stuff" & TabelName)
        '--------------------------------------------------------------------------------------------------------------------------------------
        templateStructure.RowExtractTagSet(1, "", True)

        '----------- check errors
        LastErrorPosition2 = "Write warnings or CRC"
        ' Each row gets either its warnings or a CRC, never both: a row with warnings gets
        ' RowExtractWriteWarning, and a clean row gets RowExtractCRCWrite.
        If templateStructure.RowWarningsExist() = True Then
            templateStructure.RowExtractWriteWarning("")
        Else
            templateStructure.RowExtractCRCWrite(0)
        End If
        ' WrittenCount goes up before the stop check and readCount after it, which is why a
        ' stopped run reports one more written than read.
        WrittenCount += 1
        '------------------------------
        templateStructure.RowExtractEndRowProcess()
        ' Moves the template to the next row so that the following ExtractLine call writes below
        ' this one.
        templateStructure.RowExtractNext()
        '------------------------------
        If frmStatusCount = windowManager.frmStatusUpdateEvery Then
            ' The stop button is polled only on refresh calls, so after a click up to
            ' frmStatusUpdateEvery more rows can be written before the loop ends.
            If windowManager.frmStatusIsStop() = True Then
                Return False
            End If
            ' The counter is reset only after a refresh call that did not stop, which starts the
            ' next cycle of refreshes.
            frmStatusCount = 0
        Else
            frmStatusCount += 1
        End If
        ' Not reached on a stopped row, so readCount counts only the rows that finished without a
        ' stop request.
        readCount += 1
    End Function
End Class
