Option Strict Off
Option Explicit On

Imports TelviVex
Imports TelviVex.xeroTransPay

''' <summary>
''' Holds the state of one receipt or payment import run. startByGettingsSettings runs first and
''' prepares the shared outstanding-items matcher. For each transaction, StartTransaction clears the
''' line buffer, Import_Line reads each sheet row into it, and validateAndConfirm matches the lines,
''' totals them and queues or posts the batch. postCacheToXero sends the queued items and marks each
''' sheet row as posted or failed. ExtractDateIntoSheet writes the outstanding list back to the
''' sheet.
''' </summary>
Public Class xeroImport_TransReceipts

    ''' <summary>
    ''' ONLY USED BY POST RECEIPTS
    ''' </summary>
    ''' <remarks></remarks>
    Public Class transLinesObj

        ''' <summary>
        ''' A unique between transaction referance.
        ''' </summary>
        ''' <remarks></remarks>
        Public TLRcRef As String = ""


        ''' <summary>
        ''' The amount of the of the receipt
        ''' </summary>
        ''' <remarks></remarks>
        Public TLRcPayment As Double = 0.0


        ''' <summary>
        ''' Will have a valid receipt date
        ''' </summary>
        ''' <remarks></remarks>
        Public TLRcPayDate As Date = #1/1/1900#


        ''' <summary>
        ''' the contact name of the transaction
        ''' </summary>
        ''' <remarks></remarks>
        Public TLCoAccNo As String = ""


        ''' <summary>
        ''' whatever the user sent in for the trans to allocate to. Transaction number! or smart code. or invoice ID!
        ''' </summary>
        ''' <remarks></remarks>
        Public TLMatch As String = ""

        ''' <summary>
        ''' always a propper invoice/bill ID
        ''' </summary>
        ''' <remarks></remarks>
        Public InvoiceID As String = ""

        ''' <summary>
        ''' Will appear in the Details, header text
        ''' </summary>
        ''' <remarks></remarks>
        Public TLRcDetails As String = ""


        ''' <summary>
        ''' Will appear in the Code, under header text
        ''' </summary>
        ''' <remarks></remarks>
        Public TLRcCode As String = ""


        ''' <summary>
        ''' Will appear in the Particulars, under header text
        ''' </summary>
        ''' <remarks></remarks>
        Public TLRcParticulars As String = ""


        ''' <summary>
        ''' Note text that is copied to the posted batch payment after it succeeds. Only the last
        ''' non-empty value among the matched lines is used.
        ''' </summary>
        Public TLaddNote As String = ""

        ''' <summary>
        ''' Sheet row this line came from. Posting results and errors are written back to this row,
        ''' and a value of 0 means no row is marked.
        ''' </summary>
        Public RowNumber As Integer = 0

        ''' <summary>
        ''' When this is non-empty before validation, it must equal the currency of the matched
        ''' outstanding item. Validation then overwrites it with that item's currency.
        ''' </summary>
        Public TLCurrencyCode As String = ""
        Public TLExchangeRate As Double = 0.0


        ''' <summary>
        ''' Amount actually applied to the matched item, worked out in validateAndConfirm.
        ''' WelneNexactionToChache posts this value, not TLRcPayment.
        ''' </summary>
        Public allocateAmount As Double = 0.0


        ''' <summary>
        ''' A non-empty value sends the line's allocation to an existing overpayment
        ''' (overPaymentAllocationList) rather than into the batch payment.
        ''' </summary>
        Public TLOverPayID As String = "" ' columnOverPayId
        ''' <summary>
        ''' Display text for the overpayment contact: "AccountNumber, Name", or just Name when the
        ''' account number is blank. It is only shown in the summary.
        ''' </summary>
        Public TLOverPayContact As String = ""
        ''' <summary>
        ''' A non-empty value makes the line a new overpayment posted to this contact. Such a line
        ''' is accepted in validation even when it matches no outstanding item.
        ''' </summary>
        Public TLOverPayContactID As String = ""

    End Class

    ''' <summary>
    ''' Serves two purposes: it is the queued-payment count above which cacheProcess flushes to the
    ''' server, and it is the row interval at which the extract refreshes its status text and checks
    ''' for a stop request.
    ''' </summary>
    Const maxCacheSize As Integer = 50

    ''' <summary>
    ''' When true, validateAndConfirm shows the summary and posts immediately. When false, lines
    ''' only build up in the cache until cacheProcess flushes them.
    ''' </summary>
    Dim SW_displaySummary As Boolean = False
    ''' <summary>
    ''' Set once the user has confirmed posting without a summary, or has chosen not to see the
    ''' summary again, so that the confirmation question is asked only once.
    ''' </summary>
    Dim flg_shownWarnigAddRecords As Boolean = False
    ''' <summary>
    ''' Lines buffered for the current receipt reference. The buffer is replaced in StartTransaction
    ''' and read by both validateAndConfirm and WelneNexactionToChache.
    ''' </summary>
    Dim transLines As New Dictionary(Of Long, transLinesObj)

    Dim transFunctions As New zTransactionFunctions
    ''' <summary>
    ''' Source of the dictionary keys. It is not reset in StartTransaction, so keys keep rising
    ''' across transactions while the dictionary itself starts empty.
    ''' </summary>
    Dim transLineCount As Long = 0
    ''' <summary>
    ''' The reference carried forward to rows whose TLRcRef is "X". It is also compared against each
    ''' new row to detect where a new receipt starts.
    ''' </summary>
    Dim Last_TLRcRef As String = ""

    '*************************************************
    ' HEADER (transaction receipt) VALUES TO SHEET TAG
    '*************************************************
    Dim Last_TLRcRef2 As String = ""

    ''' <summary>
    ''' Sheet columns for the tag 49 overpayment value and the tag 52 overpayment ID. They are
    ''' resolved only when the tolerance allows overpayments, and 0 means the column is not mapped.
    ''' </summary>
    Dim TLOvrPayCol As Long = 0
    Dim TLOverPayIDCol As Long = 0


    ''' <summary>
    ''' Whether outstanding invoices (receipts) or bills (payments) are matched.
    ''' startByGettingsSettings sets it from header tag 48, and the label is used in user messages.
    ''' </summary>
    Dim THProcessType As xeroReceiptsMatcherClass.ProcessType = xeroReceiptsMatcherClass.ProcessType.Receipts
    Dim THProcessTypeAsString As String = "Debtor"


    ''' <summary>
    ''' Sets up the run: it reads the summary switch, decides between receipts and payments, and
    ''' makes sure xeroReceiptsMatcher holds an outstanding list of the right type. It then checks
    ''' that the columns the overpayment tolerance needs are mapped. The result is the criteria read
    ''' result, forced to False when a required column is missing.
    ''' </summary>
    Public Function startByGettingsSettings() As Boolean
        SW_displaySummary = CBool(a1SheetSettings.GetSettingA1(14, zA1SheetSettings.a1DataTypes.a1boolean, False))


        Globals.LastErrorPosition2 = "ImportHeaderValues THProcessType"
        Dim ok As Boolean

        Dim sourceData As String = CStr(Globals.transHeaderMappings.GetHeaderCellValueByTagID(48))
        Const R_ProcessType As String = "R"

        ' Payments is the default. Only a header value of exactly "R" selects receipts, so any
        ' other non-empty value, or an empty cell, gives payments.
        THProcessType = xeroReceiptsMatcherClass.ProcessType.Payments

        If sourceData <> "" Then
            If sourceData = R_ProcessType Then
                THProcessType = xeroReceiptsMatcherClass.ProcessType.Receipts
                THProcessTypeAsString = "Debtor"
            Else
                THProcessType = xeroReceiptsMatcherClass.ProcessType.Payments
                THProcessTypeAsString = "Creditor"
            End If


            ' A cached matcher built for the other process type is discarded, so the code below
            ' builds a new one and re-reads the list for the current type.
            If IsNothing(xeroReceiptsMatcher) = False Then
                If THProcessType <> xeroReceiptsMatcher.lastProcessType Then
                    xeroReceiptsMatcher = Nothing
                End If
            End If

        End If

        ' A new matcher always reads the outstanding list. An existing one keeps its list unless
        ' the user asks to re-read it. The criteria are read from the sheet on every path, so
        ' changes to the sheet settings still apply.
        If IsNothing(xeroReceiptsMatcher) Then
            xeroReceiptsMatcher = New xeroReceiptsMatcherClass
            ok = xeroReceiptsMatcher.outStandingTrans.getCriteriaFromSheet()

            LastErrorPosition2 = "startByGettingsSettings 10"
            xeroReceiptsMatcher.GetOutStandingBills(THProcessType)
        Else
            Dim msgx As String = "To match payments with outstanding invoices, WelneNex reads the " & THProcessTypeAsString & " list and stores it in memory. " _
                      & "If new invoices have been added MANUALLY OR FROM OTHER SOURCES since the last reading, you should re-read this list." & vbCrLf & vbCrLf _
                      & "It was last read " & Format(xeroReceiptsMatcher.outStandingTrans.getDateLastRead(), "Long Time") _
                      & vbCrLf & vbCrLf & "Read " & THProcessTypeAsString & " List?"
            If MsgBox(msgx, vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                ok = xeroReceiptsMatcher.outStandingTrans.getCriteriaFromSheet()

                LastErrorPosition2 = "startByGettingsSettings 11"
                xeroReceiptsMatcher.GetOutStandingBills(THProcessType)
            Else
                ok = xeroReceiptsMatcher.outStandingTrans.getCriteriaFromSheet()
            End If


        End If

        LastErrorPosition2 = "startByGettingsSettings 1"
        ' With the Overpayments tolerance, any unallocated remainder is written to the TLOvrPayCol
        ' column after posting. For this reason that column must be mapped.
        If xeroReceiptsMatcher.outStandingTrans.matchTolerance = xeroReceiptsMatcherClass.outStandingTransClass.matchToleranceEnum.Overpayments Then
            TLOvrPayCol = templateStructure.tagDefinitions.GetTagColumnByID(49)
            TLOverPayIDCol = templateStructure.tagDefinitions.GetTagColumnByID(52)
            LastErrorPosition2 = "startByGettingsSettings 2"
            If TLOvrPayCol = 0 Then
                MsgBox("If THTolerance='3,Allow Overpayments' you must specify a column called TLOvrPayCol (from [Tags] window) to write over allocated values to.  This allows you to filter/sort to list overpayments after posting.", vbCritical, ApplicationName)
                ok = False
            Else

                '' agreeded that any type of extract can be done
                LastErrorPosition2 = "startByGettingsSettings 3"
                ' Only the DebtorsInvoicesOnly extract mode works without the overpayment ID column. Every
                ' other mode needs TLOverPayID so that lines can be allocated to existing
                ' overpayments.
                Select Case xeroReceiptsMatcher.outStandingTrans.extractMode
                    Case xeroReceiptsMatcherClass.ExtractModeType.DebtorsInvoicesOnly
                    Case Else
                        If TLOverPayIDCol = 0 Then
                            MsgBox("If THExtractMode is to allocate to overpayments you need a column for the Overpayments ID called TLOverPayID (from [Tags] window).", vbCritical, ApplicationName)
                            ok = False
                        Else
                        End If
                End Select
            End If
        Else

        End If

        Return ok
    End Function

    ''' <summary>
    ''' Must be called before the first Import_Line of each receipt. It clears the carried-forward
    ''' reference, so a following "X" row is rejected as a first line, re-reads the header values
    ''' and empties the line buffer.
    ''' </summary>
    Public Sub StartTransaction()
        ' just resets any values so that we are ready to add a transaction into cache
        Last_TLRcRef = "" '-- set the Last_TLDcNo to blank so the import code knows that there is no last value at the start of each transaction
        Last_TLRcRef2 = ""


        templateStructControl.ReadTransHeaderValues()


        transLines = Nothing
        transLines = New Dictionary(Of Long, transLinesObj)

    End Sub

    ''' <summary>
    ''' Makes no checks and always returns True. The header values are read in StartTransaction and
    ''' through the matcher instead.
    ''' </summary>
    Public Function ImportHeaderValues(ByVal TransactionStaus As zSage200TransactionStatus) As Boolean
        Dim OK As Boolean = True


        LastErrorPosition2 = "ImportHeaderValues DONE"
        Return OK
    End Function

    ''' <summary>
    ''' A row takes part in the import when it has a non-zero payment (tag 5) or any reference (tag
    ''' 6). Rows with neither are skipped.
    ''' </summary>
    Public Function shouldIncludeLine() As Boolean
        Dim tagImportPayment As Double = templateStructure.TagRowImportGet(5, False)
        Dim tagImportRef As String = templateStructure.TagRowImportGet(6, False)

        If (tagImportPayment <> 0.0) Or (tagImportRef <> "") Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Tells the caller whether this row starts a new receipt, so the buffered lines for the
    ''' previous reference should be validated and posted first. For example, with refs "R1", "X",
    ''' "R1", "R2", the result is True on the first row (Last_TLRcRef is empty), False on the next
    ''' two and True on "R2".
    ''' </summary>
    Public Function Import_ReadOverideHeaderValuesHaveChanged() As Boolean
        LastErrorPosition2 = "Import_ReadOverideHeaderValuesHaveChanged  "

        ' To be called before ant transactions are written to the array vs after..
        ' If change THEN post the last transactions
        Dim valuesHaveChange As Boolean = False

        Dim entryRef As String
        entryRef = CStr(templateStructure.TagRowImportGet(6, False))
        If UCase(entryRef) = "X" Or entryRef = "" Then
            ' if X then this is a continous transaction that belongs to the previous transaction
            valuesHaveChange = False
        ElseIf entryRef = Last_TLRcRef Then
            ' if the 8 Reference is the same as the last_TLDcRef then the customer is the same and hence the followon customer extract does not apply
            valuesHaveChange = False
        Else
            'Reference is different to last reference so have to sent the last transaction
            valuesHaveChange = True
        End If


        Return valuesHaveChange

    End Function


    ''' <summary>
    ''' Reads every mapped, non-manual tag for the current row into a new line object, then checks
    ''' it with Import_LineLogic and adds it to transLines. Any invalid value marks the cell, shows
    ''' a message and returns False before the line is added, so the buffer only ever holds lines
    ''' that passed these checks.
    ''' </summary>
    Public Function Import_Line(ByRef TransactionStaus As zSage200TransactionStatus, ByVal ApplEvalToLine As Boolean) As Boolean
        Dim OK As Boolean = True

        LastErrorPosition2 = "Import_Line stage 10 "
        Dim objLine As New transLinesObj
        Dim ReceiptKeySet As Boolean = False
        Dim kvp As KeyValuePair(Of Long, zTag)

        Dim tagCountX As Long = 0

        For Each kvp In templateStructure.tagDefinitions.tagList


            With kvp.Value
                If .ProcessManuallyImport = False Then

                    If .ExcelColumnNo > 0 Then
                        LastErrorPosition2 = "Import_Line Reading " & .PostransName
                        Dim value As Object
                        ' The value is read once per tag. What each tag ID means comes from the
                        ' cases below, and unlisted tags are read but ignored.
                        value = templateStructure.TagRowImportGet(kvp.Value, False, False, True, False, True)
                        Dim ErrorText As String = ""
                        Dim ValueOk As Boolean = True
                        Dim tagColHasError As Boolean = False

                        Select Case .TagID
                            ' A company code on the row may switch the target company mid-import.
                            ' When it differs from the open company, the queued payments are
                            ' flushed first so they post to the company they were built against.
                            Case -10 'company code
                                Dim companyCode As String = CStr(value)
                                If companyCode <> "" Then
                                    Tools.Text.ExtractCodeIfNeedBe(companyCode, ",")
                                    If companyCode <> xeroOnLine.getCurrentOLECode() Then
                                        If Not cacheProcess(TransactionStaus, ErrorText, True) Then
                                            Return False
                                        End If
                                    End If
                                    ' Runs even when the code equals the current company. A
                                    ' failure marks the row against column -10 and stops the
                                    ' import.
                                    If Not xeroOnLine.ChangeOrOpenCompany(companyCode) Then
                                        postFeedBackHelper.MarkAsError(templateStructure.RowCurrent, "INVALID Company '" & companyCode & "' or error:" & xeroOnLine.getLastErrorMessage, -10)
                                        MsgBox("INVALID Company '" & companyCode & "' or error:" & xeroOnLine.getLastErrorMessage, vbCritical, ApplicationName)
                                        Return False
                                    End If
                                End If
                            Case 8024 'smart ID
                            Case 8022 'smart code
                            ' The default details text is set here. Whichever of tags 5 and 13 is
                            ' read later decides TLRcDetails, because both assign it.
                            Case 5 '"TLRcPayment"
                                objLine.TLRcPayment = CDbl(value)
                                objLine.TLRcDetails = "Sales Recipt"

                                objLine.RowNumber = CType(templateStructure.RowCurrent, Long)
                            ' "X" (any case) continues the previous reference. Any other value
                            ' becomes the new carried-forward reference. An "X" on a first row,
                            ' where nothing has been carried forward yet, is an error.
                            Case 6 '"TLRcRef"
                                If UCase(value) <> "X" Then
                                    Last_TLRcRef = CType(value, String)
                                    ReceiptKeySet = True
                                Else
                                    'last tlrcref is first line and therefore must be ref
                                    If Last_TLRcRef = "" Then
                                        ValueOk = False
                                        ErrorText = "First Line cannot have ref 'X' "
                                    End If
                                End If


                                objLine.TLRcRef = Last_TLRcRef
                            Case 13 ' "TLRcDetails"
                                ' Tag 13 is also the match column the extract fills and the checks
                                ' name (TLRcMatch); it matches unless a TLMatch column gave a value.
                                If objLine.TLMatch = "" Then objLine.TLMatch = CType(value, String)
                                ' On an evaluation licence the details text is always replaced.
                                ' Otherwise a missing cell falls back to the default text.
                                If ApplEvalToLine Then
                                    objLine.TLRcDetails = "WelneNex on Evaluation"
                                Else
                                    If IsNothing(value) Then
                                        objLine.TLRcDetails = "Sales Recipt"
                                    Else
                                        objLine.TLRcDetails = CType(value, String)
                                    End If
                                End If

                            Case 12 '"TLCoAccNo"
                                objLine.TLCoAccNo = CType(value, String)
                            Case 7 '"TLMatch"
                                objLine.TLMatch = CType(value, String)

                            ' An empty date leaves the 1/1/1900 default. WelneNexactionToChache
                            ' replaces a year-1900 date with today for overpayment items.
                            Case 18 '"TLRcPayDate"
                                If IsNothing(value) = False Then
                                    If IsDate(value) AndAlso transFunctions.ValidateDate("Transaction Date", CDate(value)) Then
                                        objLine.TLRcPayDate = CDate(value)
                                    Else
                                        ValueOk = False
                                        ErrorText = CType("Invalid Date '" & value & "'", String)
                                    End If
                                End If

                            Case 43 'TLRcCode
                                objLine.TLRcCode = CType(value, String)
                            Case 44 'TLRcParticulars
                                objLine.TLRcParticulars = CType(value, String)

                            Case 45 'TLaddNote
                                objLine.TLaddNote = CStr(value)

                            Case 52 'TLOverPayID
                                objLine.TLOverPayID = CType(value, String)
                            ' Resolves the overpayment contact by code. Finding it sets
                            ' TLOverPayContactID, which turns the line into a new overpayment. An
                            ' unknown code is an error, while an empty cell leaves the line as a
                            ' normal allocation.
                            Case 53 'TLOvrPayCon
                                If IsNothing(value) = False Then
                                    Dim sourceCode As String = CType(value, String)
                                    If sourceCode <> "" Then
                                        Tools.Text.ExtractCodeIfNeedBe(sourceCode, ",")
                                        If xeroOnLine.curDB.contact.getRecByCode(sourceCode) = True Then
                                            If xeroOnLine.curDB.contact.rec.AccountNumber = "" Then
                                                objLine.TLOverPayContact = xeroOnLine.curDB.contact.rec.Name
                                            Else
                                                objLine.TLOverPayContact = xeroOnLine.curDB.contact.rec.AccountNumber & ", " & xeroOnLine.curDB.contact.rec.Name
                                            End If
                                            objLine.TLOverPayContactID = xeroOnLine.curDB.contact.rec.ContactID
                                        Else
                                            ValueOk = False
                                            ErrorText = CType("Invalid Contact '" & value & "'", String)
                                        End If
                                    End If
                                End If
                            Case Else


                        End Select
                        ' Stops at the first bad value. The cell is marked, its column letter and
                        ' row are shown, and the caller gets False, so the partly built line is
                        ' dropped.
                        If ValueOk = False Then
                            postFeedBackHelper.MarkAsError(templateStructure.RowCurrent, ErrorText, .ExcelColumnNo)
                            Dim fullcellref As String = excelHelper.FuncGetColumnLetterFromNumber(.ExcelColumnNo) & templateStructure.RowCurrent
                            MsgBox(ErrorText & " In cell " & fullcellref, vbCritical, ApplicationName)
                            Return False
                        End If
                    End If
                    tagCountX = tagCountX + 1
                End If
            End With
        Next

        ' Only lines that pass the reference check are counted and stored. transLineCount gives
        ' each one a unique key.
        If Not Import_LineLogic(objLine, TransactionStaus) Then
            Return False
        End If

        transLineCount += 1
        transLines.Add(transLineCount, objLine)

        LastErrorPosition2 = "Import_Line DONE"

        Return OK

    End Function
    ''' <summary>
    ''' Rejects a positive payment with no reference, then moves the selection to the reference cell
    ''' so the user can see it. When an overpayment contact is set, the second condition can only
    ''' fail with an empty contact ID, so such lines pass.
    ''' </summary>
    Public Function Import_LineLogic(ByVal transLine As transLinesObj, ByRef TransactionStaus As zSage200TransactionStatus)

        If transLine.TLOverPayContactID = "" Then
            If transLine.TLRcPayment > 0 And transLine.TLRcRef = "" Then
                templateStructure.RowCurrent_MoveToCellbyTagID(6)
                MsgBox("NO referance for payment. Should be a Ref or 'X' to allocate previos ref.  In cell " & templateStructure.tagDefinitions.GetTagColumnLetterByID(6) & templateStructure.RowCurrent, vbCritical, ApplicationName)
                Return False
            End If
        Else
            If transLine.TLRcPayment > 0 And transLine.TLRcRef = "" And transLine.TLOverPayContactID = "" Then
                templateStructure.RowCurrent_MoveToCellbyTagID(6)
                MsgBox("NO referance for Overpayment.   In cell " & templateStructure.tagDefinitions.GetTagColumnLetterByID(6) & templateStructure.RowCurrent, vbCritical, ApplicationName)
                Return False
            End If
        End If

        Return True
    End Function


    ''' <summary>
    ''' Validates the buffered lines of one receipt as a whole and prepares the summary. It then
    ''' queues the payment, and when the summary switch is on it also posts it. The receipt total is
    ''' spread over the matched items in buffer order, and any remainder becomes an overpayment or
    ''' an error depending on the tolerance. Returns True when there is nothing to post or the batch
    ''' was accepted, and False on any validation failure or cancel.
    ''' </summary>
    Public Function validateAndConfirm(ByRef TransactionStaus As zSage200TransactionStatus, ByVal EvaluationMsg As String) As Boolean

        ' If the user has ticked "don't show again" for this summary, the run continues without
        ' the summary and without the one-time confirmation. Note that SW_displaySummary also
        ' decides whether posting happens now.
        If windowManager.frmSummaryDisplayIsDonShowAgain(templateStructControl.GetCurrentAlCell) = True Then
            SW_displaySummary = False
            flg_shownWarnigAddRecords = True
        End If


        Dim OK As Boolean

        Dim list_of_rows As New List(Of Long)

        LastErrorPosition2 = "SaveTransaction stage 1"
        Dim postAnswer As String = ""
        Dim endUpdatedPosting As Boolean = False

        Dim DataErrorText As String = ""
        OK = False
        Dim Last_TLRcRef2 As String = ""


        Dim Last_TLRcCode As String = ""
        Dim Last_TLRcParticulars As String = ""
        Dim Last_TLaddNote As String = ""

        Dim thisOutsatnding As xeroOutstandingInvoices.outStandingTrans = Nothing
        Dim THTransDate As Date = Date.Now

        Dim THContactName As String = ""
        Dim THContactCurrency As String = ""


        ' Row used to mark errors and overpayment results for the receipt as a whole. After the
        ' totalling loop it holds the row of the last buffered line.
        Dim rowFirstAllocatedTrans As Long = 0 'used to mark as error if other errors happen
        Dim AllocationCount As Long = 0

        Dim forcedToHaveOverpayment As Boolean = False

        Dim totalAmount As Double = 0.0
        Dim totalAmountAllocation As Double = 0.0 'this records any forced overpay
        ' The header pay date is used only when it is later than 1/1/2000. Otherwise the date
        ' stays at now, unless a matched line supplies one.
        If xeroReceiptsMatcher.outStandingTrans.THRcPayDate > New Date(2000, 1, 1) Then
            THTransDate = xeroReceiptsMatcher.outStandingTrans.THRcPayDate
        End If

        ' With the Exact tolerance, partial allocations and unallocated remainders are both
        ' rejected.
        Dim bitExactToleranceSoNoOverpayment As Boolean = (xeroReceiptsMatcher.outStandingTrans.matchTolerance = xeroReceiptsMatcherClass.outStandingTransClass.matchToleranceEnum.Exact)


        '23/01/2011
        'Changes so that this process can post a set od receipts in succesion
        ' allocating to the same invoice
        '
        ' the dictionary will now hold all details of the transactions
        ' call Dim transLines as dictionary (of long, transLinesObj)
        ' send this to the post code -- use transactions.Post(ByRef ProcessName...
        Dim curTransName As String = ""

        ' An empty buffer (for example, at the first reference change of an import) is a success
        ' with nothing to post.
        If transLines.Count = 0 Then
            Return True
        Else
            LastErrorPosition2 = "SaveTransaction stage 2"

            Dim ValidationSummary As New ImportTransSummaryCrDb("Nominal code", xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)

            For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines

                ' totalAmount starts as the sum of the sheet payments. Each allocation below
                ' subtracts from it, so whatever is left at the end is the unallocated remainder.
                totalAmount = totalAmount + kvp.Value.TLRcPayment
                rowFirstAllocatedTrans = kvp.Value.RowNumber

            Next
            totalAmountAllocation = totalAmount
            ' When every line has a zero or blank payment, the receipt is "like for like": each
            ' matched item is paid in full, and the receipt total is built up from those amounts
            ' instead of being consumed.
            If totalAmount = 0.0 Then forcedToHaveOverpayment = True 'like for like if the payment is Zero allocate like for like on invoices.

            Dim ThisIsTheFirstLineWherePriceIsForced As Boolean = True
            For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines
                ' Looks up the outstanding item using the match text, the account and the line's
                ' payment as found before any amount is filled in below.
                thisOutsatnding = xeroReceiptsMatcher.outStandingTrans.findTrans(kvp.Value.TLMatch, kvp.Value.TLCoAccNo, kvp.Value.TLRcPayment)

                ' A line with no match text and no overpayment contact ends validation with False
                ' and shows no message.
                If kvp.Value.TLMatch = "" And kvp.Value.TLOverPayContactID = "" Then
                    Return False
                ElseIf IsNothing(thisOutsatnding) = False Then

                    AllocationCount = AllocationCount + 1
                    kvp.Value.InvoiceID = thisOutsatnding.InvoiceNumberID 'save the Invoice number (passed to the post)

                    list_of_rows.Add(kvp.Value.RowNumber)

                    If kvp.Value.TLRcCode <> "" Then Last_TLRcCode = kvp.Value.TLRcCode
                    If kvp.Value.TLRcParticulars <> "" Then Last_TLRcParticulars = kvp.Value.TLRcParticulars
                    If kvp.Value.TLaddNote <> "" Then Last_TLaddNote = kvp.Value.TLaddNote

                    ' Only the first matched line may override the transaction date, and only with
                    ' a date after 2000. Later lines' dates are ignored for the header.
                    If ThisIsTheFirstLineWherePriceIsForced = True Then 'if this is the first line of the transaction (for over price edit)
                        'assume ok to over write if there is a date that was entered into the transaction
                        If kvp.Value.TLRcPayDate > New Date(2000, 1, 1) Then
                            THTransDate = kvp.Value.TLRcPayDate
                        End If
                        ThisIsTheFirstLineWherePriceIsForced = False
                    End If

                    ' All matched items in one receipt must belong to the same contact. The first
                    ' match fixes the contact and currency shown in the summary, and a different
                    ' contact on a later line rejects the whole receipt.
                    If THContactName = "" Then
                        THContactName = thisOutsatnding.contactName
                        THContactCurrency = thisOutsatnding.CurrencyCode
                    Else
                        If THContactName <> thisOutsatnding.contactName Then
                            postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Account code has changed in same Receipt Allocation", 0)
                            MsgBox("Account code has changed in same Receipt Allocation from '" & THContactName & "' to '" & thisOutsatnding.contactName & "' row " & kvp.Value.RowNumber & vbNewLine & vbNewLine _
                                   & "Under tag TLRcRef make payment ref unique!", vbCritical, ApplicationName)

                            Return False
                        End If
                    End If
                    ' A currency entered on the line must agree with the matched item. Either way,
                    ' the line then takes the item's currency.
                    If kvp.Value.TLCurrencyCode <> "" Then
                        If kvp.Value.TLCurrencyCode <> thisOutsatnding.CurrencyCode Then

                            postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Currency does not match found transaction", 0)
                            MsgBox("Currency does not match found transaction.  In sheet '" & kvp.Value.TLCurrencyCode & "' found '" & thisOutsatnding.CurrencyCode & "' row " & kvp.Value.RowNumber, vbCritical, ApplicationName)
                            Return False
                        End If
                    End If
                    kvp.Value.TLCurrencyCode = thisOutsatnding.CurrencyCode


                    Dim thisAllocationAmount As Double = 0.0
                    Dim determindedToBePartial As Boolean = False
                    ' Allocation amount example: with payments 150 and 0 matched to items
                    ' outstanding 100 and 80, the first line pays 100 in full, leaving 50. The
                    ' second line has no payment, so it takes the remaining 50 as a partial
                    ' payment and totalAmount ends at 0.
                    If kvp.Value.TLRcPayment > 0 Then 'if has a price then assume 'payment'
                        ' A sheet payment equal to or above the outstanding amount is capped at
                        ' the outstanding amount, and the excess stays in totalAmount. A smaller
                        ' payment is partial.
                        If Math.Round(kvp.Value.TLRcPayment, 2) >= Math.Round(thisOutsatnding.OutStandingAmountInCurrency, 2) Then
                            'Full payment
                            thisAllocationAmount = thisOutsatnding.OutStandingAmountInCurrency

                        Else
                            'Partial payment
                            thisAllocationAmount = kvp.Value.TLRcPayment
                            determindedToBePartial = True

                            ' Exact tolerance refuses a partial payment on any line and marks the
                            ' error against the tag 5 column.
                            If bitExactToleranceSoNoOverpayment = True Then
                                ' cannot allow overpayments
                                postFeedBackHelper.MarkAsError(kvp.Value.RowNumber, "Allocation cannot be Partial, Outstanding:" & thisOutsatnding.OutStandingAmountInCurrency, 5)
                                MsgBox("Allocation cannot be Partial, row " & kvp.Value.RowNumber & " Outstanding: " & thisOutsatnding.OutStandingAmountInCurrency, vbCritical, ApplicationName)
                                Return False
                            End If
                        End If
                    Else
                        'No payment value next payment assume full payment
                        If forcedToHaveOverpayment = True Then 'used when predefined payment is empty or zero to clear the payment.
                            ' Like-for-like case: with items outstanding 100 and 80, each is paid
                            ' in full and totalAmountAllocation grows from 0 to 180, while
                            ' totalAmount stays 0, so no remainder is reported.
                            thisAllocationAmount = thisOutsatnding.OutStandingAmountInCurrency
                            totalAmountAllocation += thisAllocationAmount
                        Else
                            ' A line with no payment of its own takes what is left of the receipt
                            ' total: the full outstanding amount if it fits, otherwise the
                            ' remainder as a partial payment.
                            If totalAmount >= thisOutsatnding.OutStandingAmountInCurrency Then
                                'Full payment
                                thisAllocationAmount = thisOutsatnding.OutStandingAmountInCurrency
                            Else
                                'Partial payment
                                thisAllocationAmount = totalAmount
                                determindedToBePartial = True
                            End If
                        End If
                        ' The derived amount is written back to the line, so later steps see the
                        ' payment that was actually allocated.
                        kvp.Value.TLRcPayment = thisAllocationAmount
                    End If

                    If forcedToHaveOverpayment = True Then 'used when predefined payment is empty or zero to clear the payment.
                    Else
                        totalAmount -= thisAllocationAmount
                    End If

                    kvp.Value.allocateAmount = thisAllocationAmount


                    Dim ForceOverPaymentDetail As String = ""
                    ' A line carrying an existing overpayment ID is labelled in the summary.
                    ' WelneNexactionToChache later sends it to the overpayment allocation list
                    ' rather than the batch.
                    If kvp.Value.TLOverPayID <> "" Then
                        ForceOverPaymentDetail = " to OVERPAYMENT"
                    End If

                    If determindedToBePartial = True Then
                        ValidationSummary.AddItem("<b>" & kvp.Value.RowNumber & " '" & kvp.Value.TLMatch & "'</b> <strong>Partial" & ForceOverPaymentDetail & "</strong>", thisOutsatnding.OutStandingAmountInCurrency, thisAllocationAmount, 0)
                    Else
                        ValidationSummary.AddItem("<b>" & kvp.Value.RowNumber & " '" & kvp.Value.TLMatch & "'</b>" & ForceOverPaymentDetail, thisOutsatnding.OutStandingAmountInCurrency, thisAllocationAmount, 0)

                    End If


                Else 'thisOutsatnding is nothing?
                    ' This is potentially an overpayment
                    If kvp.Value.TLOverPayContactID <> "" Then
                        ValidationSummary.AddItem("<b>" & kvp.Value.RowNumber & " '" & kvp.Value.TLOverPayContact & "'</b> Overpayment", 0, kvp.Value.TLRcPayment, 0)
                        totalAmount -= kvp.Value.TLRcPayment
                        AllocationCount = AllocationCount + 1
                    Else

                        ''GOTO TLMatch COLUMN
                        Dim sheetName As String = excelHelper.FuncGetColumnLetterFromNumber(templateStructure.MainColumnEOFNo) & templateStructure.RowCurrent
                        excelHelper.ActiveSheetSelectCellRange(sheetName)
                        If xeroReceiptsMatcher.outStandingTrans.matchTolerance = xeroReceiptsMatcherClass.outStandingTransClass.matchToleranceEnum.Exact Then

                            If kvp.Value.RowNumber > 0 Then postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Cannot match: '" & kvp.Value.TLMatch & "' is it outstanding with matching payment value?", 13)

                        Else
                            If kvp.Value.RowNumber > 0 Then postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Cannot match: '" & kvp.Value.TLMatch & "' is it outstanding with matching payment value?", 13)
                        End If

                        If MsgBox("Cannot match: '" & kvp.Value.TLMatch & "' in row " & templateStructure.RowCurrent & " Is it outstanding?" & vbNewLine & vbNewLine _
                                  & "Open " & THProcessTypeAsString & " list for analysis?", vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                            xeroReceiptsMatcher.writeAndShowDebtors()

                        End If

                        Return False
                    End If
                    Continue For
                End If

            Next

            '***********************************************************
            '*          S H O W    V A L I D D A T I O N    S U M M A R Y
            '***********************************************************
            If SW_displaySummary = True And windowManager.frmSummaryDisplayIsDonShowAgain(templateStructControl.GetCurrentAlCell) = False Then


                Dim GetValidationSummaryTextHTML As New HTMLSummary
                With GetValidationSummaryTextHTML
                    LastErrorPosition2 = "SaveTransaction stage 60"
                    .StartSummary()
                    If xeroReceiptsMatcher.lastProcessType = xeroReceiptsMatcherClass.ProcessType.Receipts Then
                        .AppendLine("<b>Receipt</b> posting into:<b>" & xeroOnLine.getCurrentOLEandCompanyName & "</b>  <small>(Changed in [Setup] window)</small>")
                    Else
                        .AppendLine("<b>Payment</b> posting into:<b>" & xeroOnLine.getCurrentOLEandCompanyName & "</b>  <small>(Changed in [Setup] window)</small>")
                    End If

                    If curTransName <> "" Then .AppendLine("<strong>" & curTransName & "</strong>")

                    .AppendLine("") 'space line
                    .AppendLineWithTitle("Matched by:", xeroReceiptsMatcher.outStandingTrans.matchByValueStr)
                    .AppendLineWithTitle("Payment/Bank Deposit Account:", xeroOnLine.curDB.account.GetCodeAndNameByCode(xeroReceiptsMatcher.outStandingTrans.bankAccountCode))
                    .AppendLineWithTitle("Match Tolerance:'", xeroReceiptsMatcher.outStandingTrans.matchByToleranceStr + "'")

                    .AppendLine("") 'space line
                    'now the receipt payment out
                    .AppendLineWithTitle("Account: ", THContactName)
                    .AppendLineWithTitle("Payment Date:", Format(THTransDate, "dd MMM yyyy"))
                    .AppendLineWithTitle("Pay Amount:", THContactCurrency & " " & totalAmountAllocation)
                    .AppendLineWithTitle("Referance:", Last_TLRcRef)
                    If Last_TLRcRef2 <> "" Then .AppendLineWithTitle("Referance2:", Last_TLRcRef2)


                    .AppendLine("") 'space line

                    ValidationSummary.GetSummaryTxt(GetValidationSummaryTextHTML, "Row + Allocation " & xeroReceiptsMatcher.outStandingTrans.matchByValueStr, False, "Outstanding", "Allocate", "TAX")

                    ' With the Overpayments tolerance, the remainder is only reported here, and it
                    ' is posted after the batch succeeds. Under other tolerances, a positive
                    ' remainder rejects the receipt.
                    If xeroReceiptsMatcher.outStandingTrans.matchTolerance = xeroReceiptsMatcherClass.outStandingTransClass.matchToleranceEnum.Overpayments Then
                        'allow over payment
                        .AppendLine("<strong>OVERPAYMENT " & Format(totalAmount, xeroOnLine.curDB.settings.rec.DP_PriceMask) & "</strong>")
                    ElseIf totalAmount > 0 Then
                        .AppendLine("<strong>NOT ALLOCATED " & Format(totalAmount, xeroOnLine.curDB.settings.rec.DP_PriceMask) & "</strong>")

                        If xeroReceiptsMatcher.outStandingTrans.matchTolerance <> xeroReceiptsMatcherClass.outStandingTransClass.matchToleranceEnum.Overpayments Then

                            postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Cannot over allocate, Outstanding:" & If(thisOutsatnding Is Nothing, 0.0, thisOutsatnding.OutStandingAmountInCurrency), 5)
                            MsgBox("Cannot over allocate, row " & rowFirstAllocatedTrans & ", Outstanding:" & If(thisOutsatnding Is Nothing, 0.0, thisOutsatnding.OutStandingAmountInCurrency), vbCritical, ApplicationName)
                            Return False
                        End If
                        'bit exact so no overpayment allowed
                        If bitExactToleranceSoNoOverpayment = True Then
                            postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Allocation must be Exact amount", 5)
                            MsgBox("Allocation must be Exact amount, row " & rowFirstAllocatedTrans, vbCritical, ApplicationName)
                            Return False
                        End If

                    End If


                    .AppendLine("")
                    If registration.ApplyEvalRestrictions Then
                        .AppendLine("<strong>" & EvaluationMsg & "</strong>")
                    End If
                    Dim AutomationText As String = registration.profeaturesList.GetBottomRegText
                    If AutomationText <> "" Then
                        .AppendLine(AutomationText)
                    End If

                    .AppendLine("<small><br>" & "<b><strong>WARNING:</strong></b> To ensure efficiency, WelneNex creates a large batch of updates to send to Xero.  If an error is reported, in the batch by Xero, WelneNex will mark failed lines." & "<br><br>Be careful not to reimport all the batch again, thinking the rest have not been imported, else will result in a large number of unwanted duplicates." & "<br><b><strong>Please note:</strong></b> Every effort has been made to make sure this software posts the correct data, but due to it’s complexity and combination of uses, please verify the imported transactions for your specific use." & "<br><b>Also, Xero being an online accounting system, it may take a few seconds for the new data to appear on the ledgers.</b></small>")

                    .EndSummary()
                End With
                LastErrorPosition2 = "SaveTransaction stage 80"

                windowManager.frmStatusTempHide()
                Dim displayoptions As New zWindowManager.SummaryDisplayOptionsClass
                displayoptions.ErrorText = postAnswer
                ' The summary window returns the user's answer. "CANCELALL" stops the import, and
                ' any answer other than "OK" skips posting for this receipt while leaving OK
                ' False.
                postAnswer = windowManager.frmSummaryDisplay(templateStructControl.GetCurrentAlCell, False, "Post Receipt Summary", GetValidationSummaryTextHTML.GetText() & templateStructure.tagDefinitions.GetDevNotesIfNeedBe, displayoptions)
                If postAnswer = "CANCELALL" Then
                    Return False
                Else
                    windowManager.frmStatusTempShowAgain()
                End If
            Else
                'this is to add new lines only
                If Math.Round(totalAmount, 2) > 0 And xeroReceiptsMatcher.outStandingTrans.matchTolerance <> xeroReceiptsMatcherClass.outStandingTransClass.matchToleranceEnum.Overpayments Then
                    postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Cannot over allocate, Not allocated:" & totalAmount, 5)
                    MsgBox("Cannot over allocate, row " & rowFirstAllocatedTrans & ", Not allocated:" & totalAmount, vbCritical, ApplicationName)
                    Return False
                End If
                If postAnswer <> "" Then
                    MsgBox(postAnswer, vbCritical, "VALIDATION")
                    Return False
                Else
                    postAnswer = "OK"
                End If
            End If

            LastErrorPosition2 = "SaveTransaction stage 90"
            If postAnswer = "OK" Then
                OK = True
                ' Always queues the batch payment and the overpayment lists first. What happens
                ' next depends on whether the summary is shown.
                endUpdatedPosting = WelneNexactionToChache(TransactionStaus, totalAmountAllocation, THTransDate, THContactName, Last_TLRcRef, list_of_rows, Last_TLRcCode, Last_TLRcParticulars, Last_TLaddNote)
                If endUpdatedPosting = False Then
                    Return False
                End If
                LastErrorPosition2 = "SaveTransaction stage 100"

                ' Posting happens only when the summary switch is on. Otherwise the queued items
                ' wait in the cache until cacheProcess flushes them, either above maxCacheSize
                ' entries or on a company change.
                If SW_displaySummary = True Then

                    ' only post to xero if displaySummary =true
                    endUpdatedPosting = postCacheToXero(TransactionStaus, DataErrorText)
                    If endUpdatedPosting = False Then
                        Return False
                    End If

                    ' A positive remainder is posted as an overpayment to the receipt's contact
                    ' only after the batch succeeds. The amount goes to the TLOvrPayCol cell and
                    ' is noted on the row, and a failure asks the user to record it by hand.
                    If endUpdatedPosting = True And totalAmount > 0 Then

                        Dim overPayErrorText As String = ""
                        If PostOverpayment(TransactionStaus, totalAmount, THTransDate, THContactName, Last_TLRcRef, Last_TLRcCode, Last_TLRcParticulars, Last_TLaddNote, xeroReceiptsMatcher.outStandingTrans.bankAccountCode, overPayErrorText) = True Then
                            excelHelper.ActiveSheetSetCellTextRef(rowFirstAllocatedTrans, TLOvrPayCol, totalAmount)
                            postFeedBackHelper.MarkAsPosted(rowFirstAllocatedTrans, "Ovr:" & totalAmount)

                        Else
                            postFeedBackHelper.MarkAsError(rowFirstAllocatedTrans, "Ovr:" & totalAmount, 0)
                            overPayErrorText = "Failed to post Overpayment in row " & rowFirstAllocatedTrans & " Please account manually for this. Xero Error:" & overPayErrorText
                            MsgBox(overPayErrorText, vbCritical, ApplicationName)
                            Return False
                        End If


                    End If

                Else
                    'these are just errors where no values are posted.
                    If flg_shownWarnigAddRecords = False Then
                        If MsgBox("You are about to Import New transactions without conformation (can be turned on in [Setup])" & vbNewLine _
                                  & vbNewLine & "Are you sure?", vbQuestion + vbYesNo, ApplicationName) = vbNo Then
                            xeroOnLine.curDB.transactions.cacheReset()
                            Return False
                        Else
                            flg_shownWarnigAddRecords = True
                        End If
                    End If
                    If Math.Round(totalAmount, 2) > 0 Then
                        Dim ovrRemain As New TelviVex.xeroTransPay.PostNewOverpayments
                        ovrRemain.Amount = totalAmount
                        ovrRemain.row = rowFirstAllocatedTrans
                        ovrRemain.Referance = Last_TLRcRef
                        ovrRemain.Date = THTransDate
                        ovrRemain.BankAccount = xeroReceiptsMatcher.outStandingTrans.bankAccountCode
                        If xeroOnLine.curDB.contact.getRecByAnyThing(THContactName) = True Then
                            ovrRemain.TLOverPayContactID = xeroOnLine.curDB.contact.rec.ContactID
                        End If
                        excelHelper.ActiveSheetSetCellTextRef(rowFirstAllocatedTrans, TLOvrPayCol, totalAmount)
                        xeroOnLine.curDB.transactions.transPayment.overPaymentNewList.Add(ovrRemain)
                    End If
                End If
            End If
            LastErrorPosition2 = "SaveTransaction DONE"
        End If

        Return OK
    End Function

    ''' <summary>
    ''' Flushes the queued payments when the cache holds more than maxCacheSize entries, or when the
    ''' flush is forced. Otherwise it returns True and leaves the cache unchanged.
    ''' </summary>
    Public Function cacheProcess(ByVal TransactionStaus As zSage200TransactionStatus, ByVal DataErrorText As String, forceCommit As Boolean)
        If xeroOnLine.curDB.transactions.transPayment.cacheGetSize() > maxCacheSize Or forceCommit = True Then
            Return postCacheToXero(TransactionStaus, DataErrorText)
        End If
        Return True

    End Function

    ''' <summary>
    ''' posts the transaction to cache
    ''' </summary>
    ''' <param name="TransactionStaus"></param>
    ''' <param name="amountOverpaid"></param>
    ''' <param name="THTransDate"></param>
    ''' <param name="AccCode"></param>
    ''' <param name="transactionReference"></param>
    ''' <param name="TLRcCode"></param>
    ''' <param name="TLRcParticulars"></param>
    ''' <param name="TLaddNote"></param>
    ''' <param name="BankAccount"></param>
    ''' <param name="DataErrorText">if not empty means that the transaction was failure</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PostOverpayment(ByRef TransactionStaus As zSage200TransactionStatus, ByVal amountOverpaid As Double, ByVal THTransDate As Date, ByVal AccCode As String, ByVal transactionReference As String, ByVal TLRcCode As String, ByVal TLRcParticulars As String, ByVal TLaddNote As String, ByVal BankAccount As String, ByRef DataErrorText As String) As Boolean
        LastErrorPosition2 = "PostOverpayment stage 1"

        Dim ContactID As String = ""
        ' The contact lookup uses getRecByAnyThing because the caller passes a contact name, not
        ' an ID.
        If xeroOnLine.curDB.contact.getRecByAnyThing(AccCode) = True Then
            ContactID = xeroOnLine.curDB.contact.rec.ContactID
        End If

        xeroOnLine.curDB.transactions.transPayment.welneNexactionOverPayments(ContactID, THTransDate, transactionReference, amountOverpaid, BankAccount, DataErrorText)

        PostOverpayment = (DataErrorText = "")

    End Function

    ''' <summary>
    ''' Creates the transaction and adds it to an internal list ready to be posted
    ''' </summary>
    ''' <param name="TransactionStaus"></param>
    ''' <param name="allocateTotal"></param>
    ''' <param name="THTransDate"></param>
    ''' <param name="AccCode"></param>
    ''' <param name="TransactionRef"></param>
    ''' <param name="rows"></param>
    ''' <param name="TLRcCode"></param>
    ''' <param name="TLRcParticulars"></param>
    ''' <param name="TLaddNote"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WelneNexactionToChache(ByRef TransactionStaus As zSage200TransactionStatus, ByVal allocateTotal As Double, ByVal THTransDate As Date, ByVal AccCode As String, ByVal TransactionRef As String, ByVal rows As List(Of Long), ByVal TLRcCode As String, ByVal TLRcParticulars As String, ByVal TLaddNote As String) As Boolean
        LastErrorPosition2 = "WelneNexactionToChache stage 1"
        Dim postedOK As Boolean = True

        Dim transactionLineCount As Long = 1

        Dim trans As New TelviVex.xeroTransPay.transactionHeaderClass '(of possibly many lines)

        With trans
            .THPayDate = THTransDate
            .THBankAccountIDorCode = xeroReceiptsMatcher.outStandingTrans.bankAccountCode
            .THPayRef = TransactionRef
            .THPayAmt = allocateTotal
            ' Reconciled status, bank account and pay date are shared by every allocation in this
            ' batch payment.
            .IsReconciled = xeroReceiptsMatcher.outStandingTrans.THPayIsRec

            .THParticulars = TLRcParticulars
            .THCode = TLRcCode

            .addNote = TLaddNote
        End With
        Dim curTransName As String = "Sales Receipt"

        ' loop through the dictionary to marry up trans numbers for post

        For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines

            LastErrorPosition2 = "WelneNexactionToChache stage 10 line " & transactionLineCount

            ' Lines with an overpayment contact never reach the batch payment. They become
            ' stand-alone overpayments carrying their own row, reference and date.
            If kvp.Value.TLOverPayContactID <> "" Then
                'this is an overpayment posting
                Dim ovrNew As New TelviVex.xeroTransPay.PostNewOverpayments
                ovrNew.Amount = kvp.Value.TLRcPayment
                ovrNew.row = kvp.Value.RowNumber
                ovrNew.TLOverPayContactID = kvp.Value.TLOverPayContactID
                ovrNew.Referance = kvp.Value.TLRcRef
                ovrNew.Date = kvp.Value.TLRcPayDate
                ovrNew.BankAccount = xeroReceiptsMatcher.outStandingTrans.bankAccountCode

                ' Year 1900 is the default date left when the sheet had no date, so today's date
                ' is used instead.
                If ovrNew.Date.Year = 1900 Then
                    ovrNew.Date = Today()
                End If

                xeroOnLine.curDB.transactions.transPayment.overPaymentNewList.Add(ovrNew)
            Else
                'this is an invoice allocation
                If kvp.Value.TLOverPayID = "" Then
                    'this is an allocation
                    Dim invA As New TelviVex.xeroTransPay.Invoices
                    invA.InvoiceID = kvp.Value.InvoiceID
                    invA.Amount = kvp.Value.allocateAmount
                    trans.Invoice.Add(invA)
                    If kvp.Value.TLRcDetails <> "" Then
                        curTransName = kvp.Value.TLRcDetails
                    End If
                Else
                    'this is a overpayment allocation
                    Dim ovr As New Overpayments
                    ovr.OverpaymentID = kvp.Value.TLOverPayID
                    ovr.Amount = kvp.Value.allocateAmount
                    ovr.row = kvp.Value.RowNumber
                    ovr.InvoiceID = kvp.Value.InvoiceID
                    ovr.Date = kvp.Value.TLRcPayDate
                    If ovr.Date.Year = 1900 Then
                        ovr.Date = Today()
                    End If

                    xeroOnLine.curDB.transactions.transPayment.overPaymentAllocationList.Add(ovr)
                    ' THDetails ends up as the last non-empty details text among the invoice and
                    ' overpayment allocation lines, or "Sales Receipt" when there is none.
                    If kvp.Value.TLRcDetails <> "" Then
                        curTransName = kvp.Value.TLRcDetails
                    End If
                End If
            End If

            transactionLineCount += 1
        Next
        trans.THDetails = curTransName

        'Add this to the internal cache array ready to be posted

        Try

            LastErrorPosition2 = "WelneNexactionToChache Add to Cache"
            Dim OK = ""
            ' A batch payment is queued only when it has at least one invoice allocation. The last
            ' argument tells the cache whether these are receipts or payments, and the rows list
            ' is kept so results can be written back per row.
            If trans.Invoice.Count > 0 Then
                If Not xeroOnLine.curDB.transactions.transPayment.Add("BPS", trans, OK, rows, xeroReceiptsMatcher.lastProcessType = xeroReceiptsMatcherClass.ProcessType.Receipts) Then
                    Throw New Exception(OK)
                End If
            End If



        Catch ex As Exception
            ' Any exception while queueing is shown to the user and reported as False, which
            ' ends validateAndConfirm with False.
            MsgBox("Payment: Transaction Posting Failed" & vbNewLine _
                   & "Error:" & ex.Message,, ApplicationName)
            postedOK = False
        End Try
        Return postedOK
    End Function

    ''' <summary>
    ''' Sends everything queued: first overpayment allocations, then new overpayments, then the
    ''' batch payments, whose results are written row by row. The cache is reset on both the success
    ''' and the failure path, so a failed batch has to be re-imported rather than retried from
    ''' memory.
    ''' </summary>
    Private Function postCacheToXero(ByRef TransactionStaus As zSage200TransactionStatus, ByRef DataErrorText As String) As Boolean

        Dim AccountrowX As Long = 0
        Dim lineCount As Long = xeroOnLine.curDB.transactions.transPayment.cacheGetSize
        Dim outText As String = ""
        If lineCount > 0 Then
            outText = "Posting " & lineCount & " transactions to Xero"
        End If
        If welneNexactionAllocateOverpayments(DataErrorText, outText) = True Then

        End If
        If welneNexactionOverpayments(DataErrorText, outText) = True Then

        End If 'to a receipt


        ' True means the batch request went through. Each cache entry still carries its own result
        ' in retErrorDesc, so entries are marked individually.
        If xeroOnLine.curDB.transactions.transPayment.welneNexactionBatchPayments(DataErrorText, outText) = True Then
            For Each kvp As TelviVex.xeroTransPay.postingCacheClass In xeroOnLine.curDB.transactions.transPayment.postingCache
                If kvp.retErrorDesc = "" Then
                    'This has been successfully posted

                    ' get the trans/invoice number and post to transactiom when all loops are done
                    ' there should only be one for any hash key.
                    For Each row As Long In kvp.rows

                        If row > 0 Then
                            ' Only the first row of each entry receives the payment ID, written to
                            ' the tag 8024 column or to the header when that column is not mapped.
                            ' Every row with a number above 0 is marked as posted.
                            If AccountrowX = 0 Then
                                Dim cellx As Long = templateStructure.tagDefinitions.GetTagColumnByID(8024)
                                If cellx > 0 Then
                                    excelHelper.ActiveSheetSetCellTextRef(row, cellx, kvp.ID)
                                Else
                                    transHeaderMappings.WriteToCellValueByTagID(8024, kvp.ID, False)
                                End If

                            End If

                            postFeedBackHelper.MarkAsPosted(row, "")
                        End If


                        AccountrowX = AccountrowX + 1
                    Next

                    TransactionStaus.Count_Add += 1

                    ' The note is added to the payment after it has been created, using the ID it
                    ' received.
                    If kvp.THAddNote <> "" Then
                        xeroOnLine.curDB.transactions.transPayment.addNoteBatchPayment(kvp.ID, kvp.THAddNote)
                    End If
                Else
                    'This has failed

                    For Each row As Long In kvp.rows
                        If row > 0 Then
                            ' The server's error text goes on the first row of a failed entry, and
                            ' the other rows of that entry are only marked as errors.
                            If AccountrowX = 0 Then
                                postFeedBackHelper.MarkAsError(row, kvp.retErrorDesc, 0)

                            Else
                                postFeedBackHelper.MarkAsError(row, "", 0)

                            End If
                        End If
                        AccountrowX = AccountrowX + 1
                    Next

                    TransactionStaus.Count_Error += 1
                End If

                'reset all the counter etc.
                AccountrowX = 0
            Next


            xeroOnLine.curDB.transactions.transPayment.ResetAllCache()

            Return True
        Else
            ' When the whole batch request fails, every row of every entry is marked as failed,
            ' with the message shown on each entry's first row, and each entry counts as one
            ' error.
            Dim msid As String = "Xero returned:" & DataErrorText

            For Each kvp As TelviVex.xeroTransPay.postingCacheClass In xeroOnLine.curDB.transactions.transPayment.postingCache
                AccountrowX = 0

                For Each row As Long In kvp.rows

                    If row > 0 Then
                        If AccountrowX = 0 Then
                            postFeedBackHelper.MarkAsError(row, msid, 0)
                        Else
                            postFeedBackHelper.MarkAsError(row, "", 0)
                        End If
                    End If
                    AccountrowX = AccountrowX + 1
                Next

                TransactionStaus.Count_Error += 1
            Next


            MsgBox(msid, vbCritical, ApplicationName)

            xeroOnLine.curDB.transactions.transPayment.ResetAllCache()

            Return False
        End If
    End Function

    ''' <summary>
    ''' Posts each queued allocation of an existing overpayment to its invoice and marks that item's
    ''' row as posted or failed. An exception stops the loop and returns False with its message in
    ''' DataErrorText. The status window is closed on every path once the loop starts.
    ''' </summary>
    Public Function welneNexactionAllocateOverpayments(ByRef DataErrorText As String, statusToDisplay As String) As Boolean
        Dim reply As List(Of TelviVex.xeroTransPay.Overpayments) = xeroOnLine.curDB.transactions.transPayment.overPaymentAllocationList


        ' With nothing queued, the status window is not shown and True is returned.
        If reply.Count = 0 Then
            Return True
        End If
        Try
            If statusToDisplay <> "" Then
                xeroOnLine.visualFeedback.frmStatusShow(statusToDisplay, "")
            End If


            For Each item In reply
                If xeroOnLine.curDB.transactions.transPayment.PostOverPaymentAllocation(item.Date, item.OverpaymentID, item.InvoiceID, item.Amount, DataErrorText) Then
                    postFeedBackHelper.MarkAsPosted(item.row, "")
                Else
                    postFeedBackHelper.MarkAsError(item.row, DataErrorText, 0)
                End If
            Next

        Catch ex As Exception
            DataErrorText = "welneNexactionAllocateOverpayments:Failed READ reply from post to endpoint Overpayments " & ex.Message
            Return False
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
    End Function

    ''' <summary>
    ''' Posts each queued new overpayment to its contact and bank account. Success adds " Ovr:" and
    ''' the amount to the row, and failure marks the row with the error text and column -1.
    ''' Exceptions are handled as in welneNexactionAllocateOverpayments.
    ''' </summary>
    Public Function welneNexactionOverpayments(ByRef DataErrorText As String, statusToDisplay As String) As Boolean
        Dim reply As List(Of TelviVex.xeroTransPay.PostNewOverpayments) = xeroOnLine.curDB.transactions.transPayment.overPaymentNewList


        If reply.Count = 0 Then
            Return True
        End If
        Try
            If statusToDisplay <> "" Then
                xeroOnLine.visualFeedback.frmStatusShow(statusToDisplay, "")
            End If


            For Each item In reply
                If xeroOnLine.curDB.transactions.transPayment.welneNexactionOverPayments(item.TLOverPayContactID, item.Date, item.Referance, item.Amount, item.BankAccount, DataErrorText) Then
                    postFeedBackHelper.MarkAsPosted(item.row, " Ovr:" & item.Amount)
                Else
                    postFeedBackHelper.MarkAsError(item.row, DataErrorText, -1)
                End If
            Next

        Catch ex As Exception
            DataErrorText = "welneNexactionOverpayments:Failed READ reply from post to endpoint Overpayments " & ex.Message
            Return False
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
    End Function

    Public Sub finishAnthingElse()

    End Sub

    ''' <summary>
    ''' Clears the data rows and writes the outstanding items, in transactionsOrdered order, from
    ''' the first data row down, with screen updating off for speed. In the JustAllocateOverPayments
    ''' mode, only items with a positive AllocationAmount are written.
    ''' </summary>
    Public Sub ExtractDateIntoSheet()

        windowManager.frmStatusShow("Extracting Outstanding Transactions", "Writing data to sheet", "")
        excelHelper.ExcelSpeedScreenUpdating(0)
        templateStructure.RowClearAllBeforeExtract(False, -1)

        Dim RowIndex As Long = templateStructure.WelneNex_DataStartRow
        Dim queue As Long = 0
        If xeroReceiptsMatcher.outStandingTrans.extractMode <> xeroReceiptsMatcherClass.ExtractModeType.JustAllocateOverPayments Then
            For Each kvp As KeyValuePair(Of String, xeroOutstandingInvoices.outStandingTrans) In xeroOnLine.curDB.transactions.outstandingInvoices.transactionsOrdered
                ExtractDateIntoSheetRow(kvp.Value, RowIndex)

                queue = queue + 1
                ' Every maxCacheSize written rows, the status text is refreshed and a stop request
                ' is checked. Stopping leaves the rows already written in place.
                If queue = maxCacheSize Then
                    queue = 0
                    windowManager.frmStatusUpdate("Writing data to sheet row " & RowIndex, "")
                    If windowManager.frmStatusIsStop() Then
                        Exit For
                    End If
                End If
            Next
        Else
            For Each kvp As KeyValuePair(Of String, xeroOutstandingInvoices.outStandingTrans) In xeroOnLine.curDB.transactions.outstandingInvoices.transactionsOrdered

                If kvp.Value.AllocationAmount > 0 Then
                    ExtractDateIntoSheetRow(kvp.Value, RowIndex)

                    queue = queue + 1
                    If queue = maxCacheSize Then
                        queue = 0
                        windowManager.frmStatusUpdate("Writing data to sheet row " & RowIndex, "")
                        If windowManager.frmStatusIsStop() Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        excelHelper.ExcelSpeedScreenUpdating(-1)
    End Sub

    ''' <summary>
    ''' Writes one outstanding item into the row, then advances the caller's row counter through the
    ''' ByRef Row. Dates are rebuilt from year, month and day so no time part reaches the sheet.
    ''' </summary>
    Private Sub ExtractDateIntoSheetRow(ByVal rec As xeroOutstandingInvoices.outStandingTrans, ByRef Row As Long)
        With rec

            templateStructure.RowCurrent = Row

            templateStructure.RowExtractTagSet(13, .InvoiceNumber, False)

            'TLCoAccNo
            templateStructure.RowExtractTagSet(12, .contactAccountNumber, False)

            'TLCoName
            templateStructure.RowExtractTagSet(11, .contactName, False)

            'TLcurAmount
            templateStructure.RowExtractTagSet(28, .OutStandingAmountInCurrency, False)

            'TLDueDate
            templateStructure.RowExtractTagSet(30, New Date(.DueDateDate.Year, .DueDateDate.Month, .DueDateDate.Day), False)

            'TLTrDate
            templateStructure.RowExtractTagSet(29, New Date(.TransDate.Year, .TransDate.Month, .TransDate.Day), False)

            'TLExpDate
            If .expectedDate.Year > 2002 Then
                templateStructure.RowExtractTagSet(47, New Date(.expectedDate.Year, .expectedDate.Month, .expectedDate.Day), False)
            End If

            'TLCurrCode
            templateStructure.RowExtractTagSet(15, .CurrencyCode, False)

            'TLDesc
            templateStructure.RowExtractTagSet(32, .ref2, False)

            'TLInvoiceNumber
            templateStructure.RowExtractTagSet(31, .InvoiceNumber, False)

            'TLTaxAmount
            templateStructure.RowExtractTagSet(39, .DocumentTAXValue, False)

            'TLDocumentAmount
            templateStructure.RowExtractTagSet(38, .AmountCredited, False)

            'TLDiscPerc
            templateStructure.RowExtractTagSet(40, .DocumentGrossValue, False)

            'TLCoOvrPayment
            templateStructure.RowExtractTagSet(49, .TLOvrPay, False)

            ' The overpayment ID, allocation amount and reference are written to the same tags the
            ' import reads back (52, 5 and 6). This lets an extracted sheet be edited and posted
            ' as overpayment allocations.
            templateStructure.RowExtractTagSet(52, .TLOverPayID, False)

            'TLRcPayment
            templateStructure.RowExtractTagSet(5, .AllocationAmount, False)

            'TLRcRef
            templateStructure.RowExtractTagSet(6, .OvrPaymentRef, False)

            Row = Row + 1

        End With
    End Sub

End Class
