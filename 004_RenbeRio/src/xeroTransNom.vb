Option Explicit On

Imports System.Windows.Forms
Imports TelviVex
''' <summary>
''' This class deals ONLY with the Manual Journal and implements the common Posting entry points
''' This pattern should be followed when adding a new type of transaction
''' Note that each Field in the manual journal is represented by a tag
''' </summary>
''' <remarks></remarks>
Public Class xeroTransNom
    Inherits xeroTransCommon

    ''' <summary>
    ''' Holds the header values for one manual journal. They are read once per transaction, and rows
    ''' can override them while lines are imported. Every line in transLines shares this one object,
    ''' so a row-level override also applies to all later rows of the same transaction.
    ''' </summary>
    Public Class transHeaderObj
        Public THDate As Date = Date.MinValue
        Public THNarration As String = ""
        Public THContraAcc As String = ""
        Public TLContraTracking1 As String = ""
        Public TLContraTracking2 As String = ""
        Public THContraDesc As String = ""
        Public THContraTaxCode As String = ""
        Public HasTaxContent As Boolean = False
        ''' <summary>
        ''' This default is replaced by zXeroTransaction.TaxType_Inclusive in ImportHeaderValues. It
        ''' is passed to calculateTax for every line and also decides whether tax codes are posted
        ''' at all.
        ''' </summary>
        Public THTaxType As String = "Inclusive"
        Public THReversalDate As Date = Date.MinValue
        Public THShowOnCash As Boolean = False
        Public THDefNarration As Boolean = False
        Public THTracking1 As String = ""
        Public THTracking2 As String = ""
        Public THTransID As String = ""
        ''' <summary>
        ''' ImportHeaderValues overwrites this with the template cell, which can leave it empty.
        ''' When it is not empty, only zTransHeader.THStatus_DRAFT or THStatus_POSTED is accepted.
        ''' </summary>
        Public THStatus As String = "DRAFT"
        Public Function GetNOMtype() As String
            Return "Manual Journal"
        End Function
    End Class

    ''' <summary>
    ''' Holds one journal line as read from a template row, or the contra line built by
    ''' addContraLine. TLAmount is signed: positive is a debit and negative is a credit. TLDebit and
    ''' TLCredit hold the unsigned sizes used by the summary and the contra totals.
    ''' </summary>
    Public Class transLinesObj
        Public TLDesc As String = ""
        Public TLTaxCode As String = ""
        Public TLTaxCodeToPost As String = ""
        ''' <summary>
        ''' This is the signed value that is posted and summed for the balance check. For example, a
        ''' credit of 50 is stored as -50 here and as 50 in TLCredit.
        ''' </summary>
        Public TLAmount As Double = 0
        Public SP_TAX_AMOUNT As Double = 0
        Public TLTracking1 As String = ""
        Public TLTracking2 As String = ""
        Public TLAccCode As String = ""
        Public TLDisplayGross As Double = 0
        Public TLDisplayNett As Double = 0
        Public TLDisplayTax As Double = 0
        ''' <summary>
        ''' Only one of TLCredit and TLDebit is normally set on a line. addContraLine sums each one
        ''' across all lines to size the balancing entry.
        ''' </summary>
        Public TLCredit As Double = 0
        Public TLDebit As Double = 0
        Public VATAmount As Double = 0
        Public TaxRate As Double = 0
        ''' <summary>
        ''' This is True only for the line built by addContraLine. The summary uses it to label that
        ''' account as CONTRA.
        ''' </summary>
        Public ContraLineFlg As Boolean = False
        Public isVATline As Boolean = False
        Public lineReadFromData As Boolean = True
        ''' <summary>
        ''' This is the worksheet row the line came from, used to write back errors and posted
        ''' status. The contra line keeps 0, so the checks for a row number above zero skip it.
        ''' </summary>
        Public RowNumber As Integer = 0
        ''' <summary>
        ''' This is passed with the row number to transFunctions.lineErrors.Add when a field fails
        ''' validation, and is checked again before posting.
        ''' </summary>
        Public RowErrorText As String = ""
    End Class
    ''' <summary>
    ''' This is created by StartTransaction. Every import, validation and posting method
    ''' dereferences it, so StartTransaction must run first for each transaction.
    ''' </summary>
    Private transHeader As transHeaderObj
    ''' <summary>
    ''' The lines of the current transaction, keyed by transLineCount. StartTransaction clears the
    ''' dictionary but the counter keeps rising, so keys stay unique across transactions without
    ''' being reused.
    ''' </summary>
    Private transLines As New Dictionary(Of Long, transLinesObj)
    Private transLinesAdded As New Dictionary(Of Long, transLinesObj)
    Private transLineCount As Long = 0

    ''' <summary>
    ''' This is set from settings in startByGettingsSettings. validateAndConfirm turns it off when
    ''' the summary window reports "don't show again". It chooses between posting each journal at
    ''' once after confirmation, or queueing journals and posting them in batches.
    ''' </summary>
    Private SW_displaySummary As Boolean = False
    Private SW_silent As Boolean = False
    ''' <summary>
    ''' These are True only when the matching tracking category exists and its must-have setting is
    ''' on. Import_LineLogic then reports an error for lines that have no tracking value after the
    ''' header defaults are applied.
    ''' </summary>
    Private SW_EnforceTracking1 As Boolean = False
    Private SW_EnforceTracking2 As Boolean = False
    ''' <summary>
    ''' This is the template column of the per-row company switch tag. OverideHeaderValues treats
    ''' any value of 0 or less as meaning there is no such column.
    ''' </summary>
    Private Header_THBefSWCompanyCol As Long = 0
    Public SW_TrackingCat1 As String = ""
    Public SW_TrackingCat2 As String = ""
    ''' <summary>
    ''' These make sure the unconfirmed update and add warnings are asked at most once per instance,
    ''' so a long batch run prompts only once for each kind.
    ''' </summary>
    Private flg_shownWarnigUpdateRecords As Boolean = False
    Private flg_shownWarnigAddRecords As Boolean = False

    ''xero caching
    Const maxCacheSize As Integer = 25

    Public PostingTypeToUsage As String = ""
    ''' <summary>
    ''' This is set from outside this file. When it is above 0, each posted row also gets its CRC
    ''' written back by RowExtractCRCWrite.
    ''' </summary>
    Public TLCRCCol As Long = 0

    Public Sub New(_importType As zXeroimportType)
        MyBase.New(_importType)
    End Sub

    ''This gets called when a new transaction needs to be defined
    Public Sub StartTransaction()
        ' Both branches end with a new empty header, so each transaction starts from the class
        ' defaults before ReadTransHeaderValues refreshes the template's header values.
        If IsNothing(transHeader) Then
            transHeader = New transHeaderObj
        Else
            transHeader = Nothing
            transHeader = New transHeaderObj
        End If
        templateStructControl.ReadTransHeaderValues()
        transLines.Clear()
    End Sub

    ''' <summary>
    ''' Must run before importing. It loads the summary, silent and tracking settings, and the
    ''' company column, that the import and posting steps read. isSilent_ is ByRef so the caller
    ''' receives the silent-mode setting.
    ''' </summary>
    Public Sub startByGettingsSettings(ByRef isSilent_ As Boolean)
        SW_displaySummary = a1SheetSettings.GetSettingA1(zA1SheetSettings.SETTINGS._6SHOW_TRANSACTION_SUMMARY,
                                                        zA1SheetSettings.a1DataTypes.a1boolean, False)
        SW_silent = a1SheetSettings.GetSettingA1(zA1SheetSettings.SETTINGS._5SILENT_MODE,
                                                 zA1SheetSettings.a1DataTypes.a1boolean, False)
        isSilent_ = SW_silent
        SW_TrackingCat1 = xeroOnLine.curDB.trackingCategory.getTrackingCatName(1)
        SW_TrackingCat2 = xeroOnLine.curDB.trackingCategory.getTrackingCatName(2)

        ' Tracking enforcement is only read when the category has a name, so a company without
        ' that category never demands tracking values.
        If SW_TrackingCat1 <> "" Then
            SW_EnforceTracking1 = a1SheetSettings.GetSettingA1(zA1SheetSettings.SETTINGS._10MUSTHAVETRACKING1,
                                                        zA1SheetSettings.a1DataTypes.a1boolean, False)
        End If
        If SW_TrackingCat2 <> "" Then
            SW_EnforceTracking2 = a1SheetSettings.GetSettingA1(zA1SheetSettings.SETTINGS._11MUSTHAVETRACKING2,
                            zA1SheetSettings.a1DataTypes.a1boolean, False)
        End If
        Header_THBefSWCompanyCol = templateStructure.tagDefinitions.GetTagColumnByID(zTagBasic.TAGS.THbefSWCompany)

    End Sub

    ''' <summary>
    ''' Fills transHeader from the mapped header cells and validates each value in turn. When
    ''' doHeaderError returns True the method stops at once and returns OK, leaving the later header
    ''' fields at their defaults.
    ''' </summary>
    Public Function ImportHeaderValues(TransactionStaus As zSage200TransactionStatus) As Boolean
        Dim DataErrorText As String = ""
        Dim OK As Boolean = True
        LastErrorPosition2 = "ImportHeaderValues THDate"
        transHeader.THDate = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THDate)
        ' The date is validated only when the read recorded a cell reference. With no cell, the
        ' transaction date falls back to today.
        If transHeaderMappings.LastCellRef <> "" And Not IsNothing(transHeader.THDate) Then
            If Not transFunctions.ValidateDate("Transaction Date", transHeader.THDate) Then

                If doHeaderError(OK, DataErrorText) Then
                    Return OK
                End If
            End If
            Import_ReadOverideHeaderValuesHaveChanged_Set(zTagBasic.TAGS.THDate, transHeader.THDate)
        Else
            transHeader.THDate = Today
        End If
        ' Any date before the company's period lock date is rejected. For example, with a lock
        ' date of 31 Mar, a journal dated 30 Mar fails here, but one dated 31 Mar passes.
        If transHeader.THDate < xeroOnLine.curDB.settings.rec.PeriodLockDate Then
            If doHeaderError(OK, "Cannot post before " & Format(xeroOnLine.curDB.settings.rec.PeriodLockDate) & " periods locked in Xero") Then
                Return OK
            End If
        End If
        ' The tax type is always inclusive for manual journals imported here, so calculateTax
        ' treats each line amount as tax-inclusive.
        transHeader.THTaxType = zXeroTransaction.TaxType_Inclusive
        transHeader.THNarration = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THNarration)
        Import_ReadOverideHeaderValuesHaveChanged_Set(zTagBasic.TAGS.THNarration, transHeader.THNarration)
        LastErrorPosition2 = "ImportHeaderValues THShowOnCash"
        transHeader.THShowOnCash = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THShowOnCash)
        LastErrorPosition2 = "ImportHeaderValues THDefNarration"
        transHeader.THDefNarration = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THDefNarration)
        LastErrorPosition2 = "ImportHeaderValues THTransID"
        transHeader.THTransID = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THTransID)
        LastErrorPosition2 = "ImportHeaderValues THStatus"
        transHeader.THStatus = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THStatus)
        ' An empty status passes without a check. Any other value must exactly match DRAFT or
        ' POSTED, with no case folding at this point.
        If transHeader.THStatus <> "" Then
            If Not transHeader.THStatus = zTransHeader.THStatus_DRAFT And Not transHeader.THStatus = zTransHeader.THStatus_POSTED Then
                If doHeaderError(OK,
                      "THStatus should be either " & zTransHeader.THStatus_DRAFT & " or " & zTransHeader.THStatus_POSTED) Then

                    Return OK
                End If
            End If
        End If

        LastErrorPosition2 = "ImportHeaderValues THTracking1"
        transHeader.THTracking1 = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THTracking1)
        ' Default tracking options are checked against category 1 here and category 2 below.
        ' Import_LineLogic copies them into lines that leave tracking blank.
        If transHeader.THTracking1 <> "" Then
            Dim ErrMess = ""
            If Not xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(transHeader.THTracking1, 1, ErrMess) Then

                If doHeaderError(OK, "Invalid Default Tracking Code (" & SW_TrackingCat1 & ") in THTracking1") Then
                    Return OK
                End If
            End If
        End If
        LastErrorPosition2 = "ImportHeaderValues THTracking2"
        transHeader.THTracking2 = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THTracking2)
        If transHeader.THTracking2 <> "" Then
            Dim ErrMess = ""
            If Not xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(transHeader.THTracking2, 2, ErrMess) Then

                If doHeaderError(OK, "Invalid Default Tracking Code (" & SW_TrackingCat2 & ") in THTracking2") Then
                    Return OK
                End If
            End If
        End If
        LastErrorPosition2 = "ImportHeaderValues THContraAcc"
        transHeader.THContraAcc = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THContraAcc)
        ' The contra account is optional. When it is set, validateAndConfirm calls addContraLine
        ' to append a balancing line to the account.
        If transHeader.THContraAcc <> "" Then
            Dim ErrMess = ""
            If Not xeroOnLine.curDB.account.validate(transHeader.THContraAcc, xeroAccountCached.account_FilterType.all, ErrMess) Then
                If doHeaderError(OK, "Invalid Contra Nominal Account code THContraAcc") Then
                    Return OK
                End If
            End If
        End If
        LastErrorPosition2 = "ImportHeaderValues THContraDesc"
        transHeader.THContraDesc = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THContraDesc)
        LastErrorPosition2 = "ImportHeaderValues THContraTaxCode"
        transHeader.THContraTaxCode = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.THContraTaxCode)
        ' The default rate that validate returns is not used here. Only success or failure matters
        ' for the contra tax code.
        If transHeader.THContraTaxCode <> "" Then
            Dim defaltTaxRate = ""
            If xeroOnLine.curDB.tax.validate(transHeader.THContraTaxCode, xeroTaxCode.tax_FilterType.all, DataErrorText, defaltTaxRate, False) = False Then
                If doHeaderError(OK, "Invalid Contra Tax Code : " & DataErrorText) Then
                    Return OK
                End If
            End If
        End If
        LastErrorPosition2 = "ImportHeaderValues TLContraTracking1"
        ' This tracking applies only to the contra line that addContraLine builds, not to the
        ' normal lines.
        transHeader.TLContraTracking1 = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.Trans_Lines_CONTRA_TRACKING1)
        If transHeader.TLContraTracking1 <> "" Then
            Dim ErrMess = ""
            If Not xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(transHeader.TLContraTracking1, 1, ErrMess) Then
                If doHeaderError(OK, "Invalid Default Tracking Code (" & SW_TrackingCat1 & ") in TLContraTracking1") Then
                    Return OK
                End If
            End If
        End If
        LastErrorPosition2 = "ImportHeaderValues TLContraTracking2"
        transHeader.TLContraTracking2 = transHeaderMappings.GetHeaderCellValueByTagID(zTagBasic.TAGS.Trans_Lines_CONTRA_TRACKING2)
        If transHeader.TLContraTracking2 <> "" Then
            Dim ErrMess = ""
            If Not xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(transHeader.TLContraTracking2, 2, ErrMess) Then
                If doHeaderError(OK, "Invalid Default Tracking Code (" & SW_TrackingCat2 & ") in TLContraTracking2") Then
                    Return OK
                End If
            End If
        End If

        Return OK
    End Function

    ''' <summary>
    ''' Lets a row switch the target company. When the row's company code differs from the current
    ''' one, journals queued so far are posted first with a forced commit, so they go to the company
    ''' they were read for. Returns False to stop the import when the flush fails or the company
    ''' cannot be opened.
    ''' </summary>
    Public Function OverideHeaderValues(ByRef TransactionStaus As zSage200TransactionStatus, ByRef line As transLinesObj) As Boolean

        If Header_THBefSWCompanyCol > 0 Then
            Dim ErrMess As String = ""
            Dim newCompanyCode = excelHelper.ActiveSheetGetCellTextByRef(templateStructure.RowCurrent, Header_THBefSWCompanyCol)
            If newCompanyCode <> "" Then
                ' The code is extracted before the comparison, so a cell such as "CODE, Name" can
                ' be compared with the current code.
                Tools.Text.ExtractCodeIfNeedBe(newCompanyCode, ",")
                If newCompanyCode <> xeroOnLine.getCurrentOLECode() Then
                    If Not cacheProcess(TransactionStaus, ErrMess, True) Then Return False
                End If
                ' This call runs for any non-empty code, including one that matches the current
                ' company.
                If Not xeroOnLine.ChangeOrOpenCompany(newCompanyCode) Then
                    ' The last header cell is selected so the user sees where the import stopped
                    ' before the error message appears.
                    excelHelper.ActiveSheetSelectCellRange(transHeaderMappings.LastCellRef)
                    MsgBox("INVALID Company '" & newCompanyCode & "' or error:" & xeroOnLine.getLastErrorMessage(), MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' reads the values from the Excel file for this line
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Import_Line(ByRef TransactionStaus As zSage200TransactionStatus, ApplEvalToLine As Boolean) As Boolean
        ' Reads one template row into a new line, applies any row-level header overrides, then
        ' runs Import_LineLogic. A field that fails validation is left at its default and its
        ' error is recorded in transFunctions.lineErrors. The line is still added, so errors
        ' surface later in validateAndConfirm rather than stopping the import.
        LastErrorPosition2 = "Import_Line stage 10 "
        Dim OK As Boolean = False
        Dim DataErrorText As String = ""
        Dim line As New transLinesObj
        Dim lTag As KeyValuePair(Of Long, zTag)
        Dim cnt As Long = 0

        line.RowNumber = templateStructure.RowCurrent


        ' The company switch must happen before any field is validated, because account, tax and
        ' tracking lookups go through xeroOnLine.curDB, which belongs to the active company.
        If Not OverideHeaderValues(TransactionStaus, line) Then Return False

        For Each lTag In templateStructure.tagDefinitions.tagList
            Dim exTag = lTag.Value
            ' Tags that are not mapped to a column on the sheet are skipped.
            If exTag.ExcelColumnNo > 0 Then
                LastErrorPosition2 = "Import_Line Reading " & exTag.PostransName
                Dim val = templateStructure.TagRowImportGet(lTag.Value)
                DataErrorText = ""
                Dim val_ok As Boolean = True
                Dim val_wasDate As Boolean = False

                Select Case exTag.TagID
                    Case zTagBasic.TAGS.TL_AccCode
                        ' The code is extracted before the account is validated. An invalid
                        ' account leaves TLAccCode empty and records DataErrorText as a row error.
                        Tools.Text.ExtractCodeIfNeedBe(val)
                        If xeroOnLine.curDB.account.validate(val, xeroAccountCached.account_FilterType.all, DataErrorText) Then
                            line.TLAccCode = val
                        End If
                    Case zTagBasic.TAGS.TL_AccDesc
                        line.TLDesc = val
                    Case zTagBasic.TAGS.TL_Tracking1
                        If val <> "" Then
                            If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(val, 1, DataErrorText) Then
                                line.TLTracking1 = val
                            End If
                        End If
                    Case zTagBasic.TAGS.TL_Tracking2
                        If val <> "" Then
                            If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(val, 2, DataErrorText) Then
                                line.TLTracking2 = val
                            End If
                        End If
                    ' The debit column always sets both the signed amount and the debit size.
                    Case zTagBasic.TAGS.TL_AmountDebit
                        line.TLAmount = val
                        line.TLDebit = val

                    ' A credit is taken only if no amount is set yet. For example, debit 100 and
                    ' credit 40 on one row keep +100 when the debit tag is read first. A credit of
                    ' 40 alone gives TLAmount -40 and TLCredit 40.
                    Case zTagBasic.TAGS.TL_AmountCredit
                        If line.TLAmount = 0 Then
                            line.TLAmount = -val
                            line.TLCredit = val
                        End If
                    ' A single signed column. For example, -25 gives TLAmount -25 and TLCredit 25,
                    ' and 25 gives TLDebit 25. A value of zero falls to the credit branch with
                    ' size 0.
                    Case zTagBasic.TAGS.TL_AmountDebitCredit
                        line.TLAmount = val
                        If line.TLAmount > 0 Then
                            line.TLDebit = Math.Abs(val)
                        Else
                            line.TLCredit = Math.Abs(val)
                        End If
                    Case zTagBasic.TAGS.TL_TaxCode
                        If Not IsNothing(val) Then
                            Tools.Text.ExtractCodeIfNeedBe(val)
                            Dim defaltTaxRate = ""
                            If xeroOnLine.curDB.tax.validate(val, xeroTaxCode.tax_FilterType.all, DataErrorText, defaltTaxRate, False) Then
                                line.TLTaxCode = val
                            End If
                        End If
                    ' A transaction ID on the row marks the journal as an update to an existing
                    ' transaction. It also switches the unconfirmed warning to the update wording.
                    Case zTagBasic.TAGS.Trans_Lines_TransID
                        If val <> "" Then transHeader.THTransID = val
                    ' Row values for narration, date and status overwrite the shared header. They
                    ' stay in force for the following rows of this transaction unless those rows
                    ' set them again.
                    Case zTagBasic.TAGS.THNarration
                        If val <> "" Then
                            transHeader.THNarration = val
                            Import_ReadOverideHeaderValuesHaveChanged_Set(exTag.TagID, transHeader.THNarration)
                        End If
                    Case zTagBasic.TAGS.THDate
                        If Not IsNothing(val) Then
                            transHeader.THDate = val
                            If Not transFunctions.ValidateDate("Transaction Date", transHeader.THDate) Then
                                DataErrorText = "THDate is invalid"
                            Else
                                Import_ReadOverideHeaderValuesHaveChanged_Set(exTag.TagID, transHeader.THDate)
                            End If

                        End If
                    ' The row value is upper-cased before it is compared, so "draft" on a row is
                    ' accepted as DRAFT.
                    Case zTagBasic.TAGS.THStatus
                        If val <> "" Then
                            transHeader.THStatus = UCase(val)
                            If Not transHeader.THStatus = zTransHeader.THStatus_DRAFT And Not transHeader.THStatus = zTransHeader.THStatus_POSTED Then
                                DataErrorText = "THStatus should be either " & zTransHeader.THStatus_DRAFT & " or " & zTransHeader.THStatus_POSTED
                            End If
                        End If
                End Select

                ' Only one error text per tag is recorded. Each tag resets DataErrorText before it
                ' is read.
                If DataErrorText <> "" Then
                    transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, DataErrorText)
                End If
            End If
            cnt += 1
        Next

        ' Import_LineLogic returns True in every path shown. Its problems are recorded as row
        ' errors and do not stop the import.
        If Not Import_LineLogic(line, TransactionStaus, ApplEvalToLine) Then
            OK = False
            Exit Function
        End If

        ' The counter is incremented before the add, so keys start at 1 and follow the order rows
        ' were read.
        transLineCount += 1
        transLines.Add(transLineCount, line)
        OK = True
        LastErrorPosition2 = "Import_Line DONE"
        Return OK

    End Function
    ''' <summary>
    ''' Fills in defaults and derived tax values for one line. It is shared by Import_Line and
    ''' addContraLine. workline refers to the same object as line, so changes through either are the
    ''' same. Tracking defaults come from the header, and enforcement is checked only after those
    ''' defaults are applied.
    ''' </summary>
    Public Function Import_LineLogic(ByRef line As transLinesObj, ByRef TransactionStaus As zSage200TransactionStatus, ApplEvalToLine As Boolean)
        Dim DataErrorText As String = ""
        Dim workline = line
        'product lookup and default price flg
        If transHeader.THDefNarration Then If workline.TLDesc = "" Then line.TLDesc = transHeader.THNarration

        If workline.TLTracking1 = "" Then workline.TLTracking1 = transHeader.THTracking1
        If workline.TLTracking2 = "" Then workline.TLTracking2 = transHeader.THTracking2

        ' This check sees a tracking value that came either from the row or from the header
        ' default.
        If SW_EnforceTracking1 Then
            If workline.TLTracking1 = "" Then
                transFunctions.lineErrors.Add(line.RowNumber, workline.RowErrorText, "Please fill in Tracking:" & SW_TrackingCat1)
            End If
        End If
        If SW_EnforceTracking2 Then
            If line.TLTracking2 = "" Then
                transFunctions.lineErrors.Add(line.RowNumber, workline.RowErrorText, "Please fill in Tracking:" & SW_TrackingCat2)
            End If
        End If

        Dim ProductDesc = ""
        Dim VatCostType = ""
        Dim TaxType As String = ""
        Dim acc = ""
        ' The account's own tax type is passed to calculateTax when the account is found.
        ' Otherwise an empty tax type is passed.
        If xeroOnLine.curDB.account.getRecByCode(workline.TLAccCode) Then
            TaxType = xeroOnLine.curDB.account.rec.TaxType
        End If

        ' calculateTax fills TLTaxCodeToPost and the display gross, nett and tax through its ByRef
        ' arguments. WelneNexactionpostNominalToChache posts TLTaxCodeToPost, not the raw
        ' TLTaxCode.
        xeroOnLine.curDB.tax.calculateTax(workline.TLAmount, 0, 0, transHeader.THTaxType, workline.TLTaxCode, workline.TLTaxCodeToPost, workline.TLDisplayGross, workline.TLDisplayNett, workline.TLDisplayTax, DataErrorText, ProductDesc, TaxType, VatCostType, acc)
        If DataErrorText <> "" Then transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, DataErrorText)
        Return True
    End Function


    ''' <summary>
    ''' Completes the current transaction. It adds the contra line, checks the balance and line
    ''' errors, and optionally shows an HTML summary for confirmation, then queues the journal and
    ''' either posts at once or leaves it for batch posting. Returns False on cancellation,
    ''' validation failure, an unbalanced contra, no lines, or a nonzero total with no summary.
    ''' </summary>
    Public Function validateAndConfirm(ByRef TransactionStaus As zSage200TransactionStatus, EvaluationMsg As String) As Boolean
        ' A "don't show again" choice on the summary window turns the summary off for the rest of
        ' the run. That also switches posting to the batched path.
        If windowManager.frmSummaryDisplayIsDonShowAgain(templateStructControl.GetCurrentAlCell()) Then SW_displaySummary = False
        LastErrorPosition2 = "SaveTransaction stage 1"
        Dim retChoice As String = ""
        Dim SummaryAnswer As String = ""
        Dim ans As Boolean
        Dim cnt = 1
        Dim haveTaxLines As Boolean = False
        ' With no lines, retChoice stays empty and the method skips to the end and returns False.
        If TransactionStaus.Count_line > 0 Then
            If transHeader.THTaxType <> zXeroTransaction.TaxType_NoTax Then haveTaxLines = True

            LastErrorPosition2 = "SaveTransaction stage 2"
            ' addContraLine returns False only when lines mix credits and debits while a contra
            ' account is set.
            If Not addContraLine() Then
                Return False
            End If

            If IsNothing(transHeader.THDate) Then
                MsgBox("Transaction Date has not been specified!", MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If

            LastErrorPosition2 = "SaveTransaction stage 10"
            Dim TotalAmount = 0.0
            Dim TotalAmountAbv = 0.0
            Dim lineErr As String = ""
            Dim summaryITEM As New ImportTransSummaryCrDb("Nominal code", xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)
            Dim summaryITEMtrack1 As New ImportTransSummaryCrDb(SW_TrackingCat1, xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)
            Dim summaryITEMtrack2 As New ImportTransSummaryCrDb(SW_TrackingCat2, xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)
            Dim summaryITEMTAXrate As New ImportTransSummarySingle("Tax code", xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)
            Dim line As transLinesObj
            ' The contra line is already in transLines here, so it is included in the summary and
            ' in the balance total.
            For Each keyVP As KeyValuePair(Of Long, transLinesObj) In transLines
                line = keyVP.Value

                ' The per-account, per-tracking and tax summaries are only built when the summary
                ' window will be shown.
                If SW_displaySummary Then
                    LastErrorPosition2 = "SaveTransaction stage 20 line " & cnt
                    If line.ContraLineFlg Then
                        summaryITEM.AddItem("<b>" & line.TLAccCode & "<small>, CONTRA</b>:" & xeroOnLine.curDB.account.getNameByCode(line.TLAccCode) & "</small>", line.TLDebit, line.TLCredit, line.TLDisplayTax)
                    Else
                        summaryITEM.AddItem(line.TLAccCode & "<small>, " & xeroOnLine.curDB.account.getNameByCode(line.TLAccCode) & "</small>", line.TLDebit, line.TLCredit, line.TLDisplayTax)
                    End If
                    LastErrorPosition2 = "SaveTransaction stage 30 line " & cnt

                    If line.TLTracking1 = "" Then
                        summaryITEMtrack1.AddItem("None", line.TLDebit, line.TLCredit, line.TLDisplayTax)
                    Else
                        summaryITEMtrack1.AddItem(line.TLTracking1, line.TLDebit, line.TLCredit, line.TLDisplayTax)
                    End If
                    If line.TLTracking2 = "" Then
                        summaryITEMtrack2.AddItem("None", line.TLDebit, line.TLCredit, line.TLDisplayTax)
                    Else
                        summaryITEMtrack2.AddItem(line.TLTracking2, line.TLDebit, line.TLCredit, line.TLDisplayTax)
                    End If

                    If transHeader.HasTaxContent Then
                        If Not line.isVATline Then
                            If line.SP_TAX_AMOUNT <> 0 Then
                                summaryITEMTAXrate.AddItem(line.TLTaxCode & "<small>, " & xeroOnLine.curDB.tax.getNameByCode(line.TLTaxCode) & "</small>", line.TLDisplayTax)
                            End If
                        End If
                    End If

                End If
                LastErrorPosition2 = "SaveTransaction stage 40 line " & cnt

                ' Signed amounts are summed to test the balance, and absolute amounts are summed
                ' to detect a journal with nothing in it.
                TotalAmount += line.TLAmount

                TotalAmountAbv += Math.Abs(line.TLAmount)
                cnt += 1
                ' Row errors are marked on the sheet with an "Ovr:" prefix and listed in the
                ' summary. The contra line has RowNumber 0 and is never marked.
                If line.RowErrorText <> "" Then
                    If line.RowNumber > 0 Then
                        postFeedBackHelper.MarkAsError(line.RowNumber, "Ovr:" & line.RowErrorText, 0)
                        lineErr = lineErr & "Line " & line.RowNumber & " : " & line.RowErrorText & "<br>"
                    End If

                End If
                If SummaryAnswer <> "" Then
                    transFunctions.lineErrors.Add(CLng(line.RowErrorText), line.RowErrorText, SummaryAnswer)
                End If

            Next
            ' Rounding to 2 places keeps floating-point residue from failing the balance check.
            ' For example, 0.1 + 0.2 - 0.3 rounds to 0.
            TotalAmount = Math.Round(TotalAmount, 2)

            LastErrorPosition2 = "SaveTransaction stage 50"
            ' All amounts are zero, so there is nothing to post. The method returns False without
            ' a message.
            If TotalAmountAbv = 0 Then
                Return False
            End If
            ' For example, debits of 100 and credits of 99.99 total 0.01, so the journal is
            ' reported as out of balance by 0.01.
            If TotalAmount <> 0 Then
                SummaryAnswer = "Nominal Journal does not balance by " & TotalAmount
            End If
            ' A line error replaces the balance message. Either message blocks posting when the
            ' summary is off and is shown in the window when it is on.
            If transFunctions.lineErrors.GetErrorCount() > 0 Then
                SummaryAnswer = "Lines have Errors shown first column"
            End If

            If SW_displaySummary Then
                Dim SummaryTxtHTML As New HTMLSummary()
                With SummaryTxtHTML
                    LastErrorPosition2 = "SaveTransaction stage 60"
                    .StartSummary()

                    .AppendLine("<b>" & transHeader.GetNOMtype() & "</b> posting into:<b>" & xeroOnLine.getCurrentOLEandCompanyName() & "</b> <small>(Changed in [Setup] window)</small>")

                    If SummaryAnswer <> "" Then
                        .AppendLine("<strong>" & SummaryAnswer & "</strong>")
                    End If
                    .AppendLine("")

                    If transHeader.THTransID <> "" Then .AppendLine("<strong>UPDATE EXISTING TRANSACTION</strong>")
                    .AppendLineWithTitle("Date:", Format(transHeader.THDate, "dd MMM yyyy"))
                    .AppendLineWithTitle("Narration:", transHeader.THNarration)
                    .AppendLineWithTitle("Tax Type:", transHeader.THTaxType)
                    .AppendLineWithTitle("Show On Cash:", transHeader.THShowOnCash)
                    .AppendLine("")

                    ' The evaluation message appears only while evaluation restrictions apply.
                    If registration.ApplyEvalRestrictions() Then
                        .AppendLine("<strong>" & EvaluationMsg & "</strong>")
                    End If

                    summaryITEM.GetSummaryTxt(SummaryTxtHTML, "Nominal Acccount", haveTaxLines, "Debit", "Credit", "TAX")

                    ' A tracking section is added only when the company settings name that
                    ' category.
                    If xeroOnLine.curDB.settings.rec.TrackingName1 <> "" Then
                        LastErrorPosition2 = "SaveTransaction stage 70"
                        .AppendLine("")
                        summaryITEMtrack1.GetSummaryTxt(SummaryTxtHTML, SW_TrackingCat1, haveTaxLines, "Debit", "Credit", "TAX")
                    End If
                    If xeroOnLine.curDB.settings.rec.TrackingName2 <> "" Then
                        LastErrorPosition2 = "SaveTransaction stage 75"
                        .AppendLine("")
                        summaryITEMtrack2.GetSummaryTxt(SummaryTxtHTML, SW_TrackingCat2, haveTaxLines, "Debit", "Credit", "TAX")
                    End If
                    If transHeader.HasTaxContent Then
                        .AppendLine("")
                        summaryITEMTAXrate.GetSummaryTxt(SummaryTxtHTML, "Tax")
                    End If
                    .AppendLine("<br>If this <b>Conformation Window</b> is turned off, in [Setup], or <b>'Don't ask Again'</b> is ticked below then WelneNex will post " & maxCacheSize & " transactions at a time")
                    If lineErr <> "" Then
                        .AppendLine("")
                        .AppendLine("<strong>Errors in lines:</strong>")
                        .AppendLine(lineErr)
                    End If


                    Dim APIusageDetail = xeroOnLine.getAPIusageDetails("HTML_STATUS")
                    If APIusageDetail <> "" Then .AppendLine(APIusageDetail)


                    Dim regTxt = registration.profeaturesList.GetBottomRegText()
                    If regTxt <> "" Then .AppendLine(regTxt)

                    .AppendLine("<small><br><b><strong>WARNING:</strong></b> To ensure efficiency, WelneNex creates a large batch of updates to send to Xero.  If an error is reported, in the batch by Xero, WelneNex will mark failed lines.<br><br>Be careful not to reimport all the batch again, thinking the rest have not been imported, else will result in a large number of unwanted duplicates.<br><b><strong>Please note:</strong></b> Every effort has been made to make sure this software posts the correct data, but due to it’s complexity and combination of uses, please verify the imported transactions for your specific use.<br><b>Also, Xero being an online accounting system, it may take a few seconds for the new data to appear on the ledgers.</b></small>")
                    .EndSummary()
                End With
                LastErrorPosition2 = "SaveTransaction stage 80"
                ' The sheet selection moves to the first data row and the status window is hidden
                ' before the modal summary opens.
                excelHelper.ActiveSheetSelectCellRef(templateStructure.WelneNex_DataStartRow)
                windowManager.frmStatusTempHide()
                Dim SumOptions As New zWindowManager.SummaryDisplayOptionsClass
                SumOptions.ErrorText = SummaryAnswer
                retChoice = windowManager.frmSummaryDisplay(templateStructControl.GetCurrentAlCell(), False, "Post Nominal Journal Summary", SummaryTxtHTML.GetText() & templateStructure.tagDefinitions.GetDevNotesIfNeedBe(), SumOptions)
                ' "CANCELALL" stops the posting. Any other choice restores the status window, but
                ' only "OK" goes on to queue and post below.
                If retChoice = "CANCELALL" Then
                    Return False
                Else
                    windowManager.frmStatusTempShowAgain()
                End If
            Else

                ' With no summary window, a balance or line error cannot be overridden and the
                ' journal is rejected.
                If SummaryAnswer <> "" Then
                    MsgBox(SummaryAnswer, MsgBoxStyle.Critical, "VALIDATION")
                    Return False
                Else
                    retChoice = "OK"
                End If
            End If
        End If

        LastErrorPosition2 = "SaveTransaction stage 90"


        ' Any retChoice other than "OK" reaches the end of the function and returns False.
        If retChoice = "OK" Then
            ans = True

            ' The journal is first added to the nomPosting cache. With the summary on, the cache
            ' is posted at once and that result replaces the queueing result.
            ans = WelneNexactionpostNominalToChache(TransactionStaus)
            If SW_displaySummary Then
                ans = postCacheToXero(TransactionStaus, SummaryAnswer)
            Else

                ' With the summary off, the journal stays in the cache for cacheProcess or a
                ' company switch to flush. Before that, the user is warned once about updates to
                ' existing transactions, or once about new ones, unless silent mode is on.
                If transHeader.THTransID <> "" Then
                    'have an ID so just update
                    If Not flg_shownWarnigUpdateRecords Then
                        If SW_silent = False Then
                            Dim resWarn = MsgBox("You are about to update exisitng transaction without conformation (can be turned on in [Setup])" & vbCrLf & vbCrLf & "Are you sure?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ApplicationName)
                            If resWarn = vbNo Then
                                ' Declining the warning clears the transaction cache, which
                                ' includes the journal just queued, so nothing from this batch is
                                ' sent.
                                xeroOnLine.curDB.transactions.cacheReset()
                                Return False
                            Else
                                flg_shownWarnigUpdateRecords = True
                            End If
                        Else
                            flg_shownWarnigUpdateRecords = True
                        End If

                    Else
                        flg_shownWarnigUpdateRecords = True
                    End If

                Else
                    If Not flg_shownWarnigAddRecords Then
                        If SW_silent = False Then
                            Dim resWarn = MsgBox("You are about to Import New transactions without conformation (can be turned on in [Setup])" & vbCrLf & vbCrLf & "Are you sure?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ApplicationName)
                            If resWarn = vbNo Then
                                xeroOnLine.curDB.transactions.cacheReset()
                                Return False
                            Else
                                flg_shownWarnigAddRecords = True
                            End If
                        Else
                            flg_shownWarnigAddRecords = True
                        End If

                    Else
                        flg_shownWarnigAddRecords = True
                    End If
                End If
            End If
            LastErrorPosition2 = "SaveTransaction Finished"
            Return ans

        Else
        End If
    End Function

    ''' <summary>
    ''' Posts the queued journals when the cache holds more than maxCacheSize (25) or when
    ''' forceCommit is True. For example, 26 queued journals trigger a post, but 25 do not.
    ''' Otherwise it returns True and leaves the cache alone.
    ''' </summary>
    Public Function cacheProcess(TransactionStaus As zSage200TransactionStatus, DataErrorText As String, forceCommit As Boolean)
        If xeroOnLine.curDB.transactions.nomPosting.cacheGetSize > maxCacheSize Or forceCommit = True Then
            Return postCacheToXero(TransactionStaus, DataErrorText)
        Else
            Return True
        End If

    End Function

    Public Sub finishAnthingElse()
        'not needed
    End Sub

    ''' <summary>
    ''' NEW
    ''' take all the re rows and update template seeing if was many to single or single to many
    ''' </summary>
    ''' <param name="TransactionStaus"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function postCacheToXero(ByRef TransactionStaus As zSage200TransactionStatus, ByRef DataErrorText As String) As Boolean
        ' Sends every cached journal in one call, then writes each journal's outcome back to its
        ' worksheet rows. On success the first row of each journal gets the returned ID and every
        ' row is marked posted. On a rejected journal, or a failed batch, rows are marked as
        ' errors. The cache is always reset afterwards.
        Dim DoneFirst As Long = 0
        Dim cacheCnt As Long = xeroOnLine.curDB.transactions.nomPosting.cacheGetSize
        Dim summaryTxt As String = ""
        If cacheCnt > 0 Then
            summaryTxt = "Positng " & cacheCnt & " transactions to Xero"
        End If

        ' A True result means the batch call completed. Individual journals can still carry their
        ' own retErrorDesc.
        If xeroOnLine.curDB.transactions.nomPosting.welneNexaction(DataErrorText, summaryTxt) Then

            For Each ccr In xeroOnLine.curDB.transactions.nomPosting.postingCache
                If ccr.retErrorDesc = "" Then
                    For Each reRow In ccr.rows
                        ' Row numbers of 0 or less are skipped, but they still advance DoneFirst.
                        ' So if the first entry has no row, no ID is written for that journal.
                        If reRow > 0 Then
                            If DoneFirst = 0 Then

                                ' The returned ID goes into the row's TransID column when that tag
                                ' has a column. Otherwise it goes to the mapped header cell, so a
                                ' re-import can update the journal instead of duplicating it.
                                Dim ColTransID = templateStructure.tagDefinitions.GetTagColumnByID(zTagBasic.TAGS.THTransID)
                                If ColTransID > 0 Then
                                    excelHelper.ActiveSheetSetCellTextRef(reRow, ColTransID, ccr.ID)
                                Else
                                    transHeaderMappings.WriteToCellValueByTagID(zTagBasic.TAGS.THTransID, ccr.ID)
                                End If
                            End If

                            postFeedBackHelper.MarkAsPosted(reRow, ccr.retWriteBackRef)
                            ' The CRC is written only for successful rows and only when the caller
                            ' set TLCRCCol.
                            If TLCRCCol > 0 Then
                                templateStructure.RowExtractCRCWrite(reRow)
                            End If

                        End If
                        DoneFirst += 1
                    Next
                    ' Counts are per journal, not per row.
                    TransactionStaus.Count_Add += 1
                Else
                    ' Only the first row of a failed journal carries the error description. Its
                    ' other rows are marked as errors without text.
                    For Each reRow In ccr.rows
                        If reRow > 0 Then
                            If DoneFirst = 0 Then
                                postFeedBackHelper.MarkAsError(reRow, ccr.retErrorDesc)
                            Else
                                postFeedBackHelper.MarkAsError(reRow)
                            End If
                        End If
                        DoneFirst += 1
                    Next
                    TransactionStaus.Count_Error += 1
                End If
                ' This resets the first-row tracking before the next journal's rows.
                DoneFirst = 0

            Next
            ' The cache is cleared after the results are written back, so the same journals are
            ' not sent again by the next flush.
            xeroOnLine.curDB.transactions.nomPosting.ResetAllCache()
            Return True
        Else
            'have an error
            Dim err = "Xero returned:" & DataErrorText
            ' A failure of the whole batch is charged to every queued journal. Each journal's
            ' first row shows the returned message.
            For Each ccr In xeroOnLine.curDB.transactions.nomPosting.postingCache
                DoneFirst = 0
                For Each reRow In ccr.rows
                    If reRow > 0 Then
                        If DoneFirst = 0 Then
                            postFeedBackHelper.MarkAsError(reRow, err)
                        Else
                            postFeedBackHelper.MarkAsError(reRow)
                        End If
                    End If
                    DoneFirst += 1
                Next

                TransactionStaus.Count_Error += 1
            Next
            MsgBox(err, MsgBoxStyle.Critical, ApplicationName)
            xeroOnLine.curDB.transactions.nomPosting.ResetAllCache()
            Return False
        End If

    End Function
    ''' <summary>
    ''' Turns the current header and lines into a nomJournal and adds it to the posting cache.
    ''' Nothing is sent here. Returns False only if adding to the cache throws, and shows the
    ''' exception message.
    ''' </summary>
    Public Function WelneNexactionpostNominalToChache(ByRef TransactionStaus As zSage200TransactionStatus) As Boolean
        LastErrorPosition2 = "WelneNexaction_NormalJournal stage 1"
        Dim OK As Boolean = True
        Dim lineno As Long = 1
        Dim nom As New xeroNomPosting.nomJournal

        With nom
            .THDate = transHeader.THDate
            .THNarration = transHeader.THNarration
            .THTaxType = transHeader.THTaxType
            .THShowOnCash = transHeader.THShowOnCash
            .THStatus = transHeader.THStatus
            .THTransID = transHeader.THTransID
        End With
        For Each keyVP As KeyValuePair(Of Long, transLinesObj) In transLines
            LastErrorPosition2 = "WelneNexaction_NormalJournal stage 10 line " & lineno
            Dim xeroline As New xeroNomPosting.LineClass
            Dim ln = keyVP.Value

            LastErrorPosition2 = "WelneNexaction_NormalJournal stage 10 line " & lineno & " set gl and Desc"
            ' When default narration is on, every line, including the contra line, is described by
            ' the header narration and the row description is ignored.
            If transHeader.THDefNarration Then
                xeroline.TLDesc = transHeader.THNarration
            Else
                xeroline.TLDesc = ln.TLDesc
            End If

            xeroline.TLAccCode = ln.TLAccCode
            xeroline.TLAmount = ln.TLAmount
            ' No tax code is sent when the tax type is NoTax. Otherwise the code chosen by
            ' calculateTax is sent.
            If transHeader.THTaxType <> zXeroTransaction.TaxType_NoTax Then
                xeroline.TLTaxCode = ln.TLTaxCodeToPost
            End If
            xeroline.TLTracking1 = ln.TLTracking1
            xeroline.TLTracking2 = ln.TLTracking2
            ' The row number goes with each line so that postCacheToXero can map the results back
            ' to worksheet rows.
            xeroline.rowNumber = ln.RowNumber
            xeroline.TLTrackingCat1 = SW_TrackingCat1
            xeroline.TLTrackingCat2 = SW_TrackingCat2

            nom.Lines.Add(xeroline)
            lineno += 1
        Next
        Try
            LastErrorPosition2 = "WelneNexaction_NormalJournal Add to Cahche"
            Dim DataErrorText = ""
            xeroOnLine.curDB.transactions.nomPosting.add(nom, DataErrorText)
        Catch ex As Exception
            MsgBox("Manual Journal: Transaction Posting Failed" & vbCrLf & "Error:" & ex.Message, MsgBoxStyle.OkOnly, ApplicationName)
            OK = False
        End Try
        Return OK
    End Function

    ''' <summary>
    ''' When a contra account is set, appends one line that balances the journal against it. Lines
    ''' must be all credits or all debits. A mix shows a message and returns False. Returns True
    ''' when no contra account is set or when the line is added.
    ''' </summary>
    Public Function addContraLine() As Boolean
        Dim OK As Boolean = False
        LastErrorPosition2 = "addContraLine stage 1"
        If transHeader.THContraAcc <> "" Then
            Dim contraTotal As Double = 0
            Dim contraTotaDebit As Double = 0
            ' TLCredit and TLDebit are unsigned sizes, so these are plain totals of each side.
            For Each keyVP As KeyValuePair(Of Long, transLinesObj) In transLines
                With keyVP.Value
                    contraTotal += .TLCredit
                    contraTotaDebit += .TLDebit
                End With
            Next
            LastErrorPosition2 = "addContraLine stage 2"
            Dim line As New transLinesObj
            With line
                Dim t1 = transHeader.TLContraTracking1
                Dim t2 = transHeader.TLContraTracking2
                ' An empty contra description takes the narration. The header value is changed, so
                ' the fallback persists.
                If transHeader.THContraDesc = "" Then transHeader.THContraDesc = transHeader.THNarration
                ' For example, lines with credit 30 and debit 20 trigger the message. Exit
                ' Function then returns the initial OK, which is False.
                If contraTotal > 0 And contraTotaDebit > 0 Then
                    MsgBox("When using the contra line function in the header, you should specify either Credits OR Debits column on the line of the Nominal, but not both", MsgBoxStyle.Critical, ApplicationName)

                    Exit Function
                Else
                    .TLTracking1 = t1
                    .TLTracking2 = t2
                    .TLDesc = transHeader.THContraDesc
                    ' Credits are balanced by a debit. For example, credits of 100 and 50 give a
                    ' contra TLAmount of 150 and TLDebit of 150. Debits of 200 give TLAmount -200
                    ' and TLCredit 200. All-zero lines give a zero credit line.
                    If contraTotal > 0 Then
                        .TLAmount = CDbl(contraTotal)
                        .TLDebit = contraTotal
                    Else
                        .TLAmount = -CDbl(contraTotaDebit)
                        .TLCredit = contraTotaDebit
                    End If
                    .ContraLineFlg = True
                    .TLAccCode = transHeader.THContraAcc
                    .TLTaxCode = transHeader.THContraTaxCode
                End If
            End With

            ' A throwaway status is passed to Import_LineLogic, so the contra line does not affect
            ' the caller's counts.
            Dim TLC = New zSage200TransactionStatus
            If Not Import_LineLogic(line, TLC, False) Then
                Return False
            End If

            ' The contra line is stored under the next key, so it is the last line in the journal.
            transLineCount += 1
            transLines.Add(transLineCount, line)
            line = Nothing
            OK = True
        Else
            OK = True
        End If
        LastErrorPosition2 = "addContraLine stage DONE"
        Return OK
    End Function


End Class
