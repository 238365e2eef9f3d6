Imports GenericParsing

Imports TelviVex
''' <summary>
''' Builds one sales or purchase transaction at a time from the active sheet and hands it to the
''' posting cache. startByGettingsSettings must run first, because it loads the switches and tagged
''' column numbers that every later step reads. StartTransaction then creates a fresh header and
''' contact lookup, and ImportHeaderValues reads the header cells. Import_Line runs once per data
''' row. validateAndConfirm applies the header rules, shows the summary, then caches or posts.
''' Between these steps, the current contact and product records on xeroOnLine.curDB are shared
''' state that several methods read.
''' </summary>
Public Class xeroTrans
    Inherits xeroTransCommon
    ''' <summary>
    ''' Header of the transaction being built. StartTransaction replaces it. ImportHeaderValues
    ''' fills it from the header cells, and header tags found on each row then override it. Because
    ''' all rows write to this one object, a later row's value wins over an earlier one.
    ''' </summary>
    Public transHeader As transHeaderObj
    ''' <summary>
    ''' Lines of the current transaction, keyed by transLineCount. StartTransaction clears them.
    ''' validateAndConfirm reads them in key order for the summary and row errors, and
    ''' WelneNexactionToCache reads them in the same order to build the posted lines.
    ''' </summary>
    Private transLines As New Dictionary(Of Long, transLinesObj)
    Private transLinesAdded As New Dictionary(Of Long, transLinesObj)
    ''' <summary>
    ''' Running key for transLines. StartTransaction clears the dictionary but never resets this
    ''' counter, so keys keep rising across transactions on this instance and Add can never meet a
    ''' duplicate key.
    ''' </summary>
    Private transLineCount As Long = 0

    ''' <summary>
    ''' The SW_ switches below are loaded by startByGettingsSettings. Until it runs they keep these
    ''' False, zero or blank values, which turns off the summary, zero-price acceptance, tracking
    ''' enforcement and the summary sections.
    ''' </summary>
    Private SW_displaySummary As Boolean = False
    Private SW_silent As Boolean = False
    Private SW_EnforceTracking1 As Boolean = False
    Private SW_EnforceTracking2 As Boolean = False
    ''' <summary>
    ''' Numeric contact search mode read from settings cell A7. It is copied to xeroOnLine and later
    ''' passed to UpdateOrCreateContact when a contact is updated or created.
    ''' </summary>
    Private SW_ContactSearchMode As Long = 0
    Private SW_includeMarginAndCost As Boolean = False
    Private SW_ReadProductDescriptionFromSpreadsheet As Boolean = False
    Private SW_AllowZeroSalesPrice As Boolean = False
    Private SW_AllowZeroSalesPriceWithWarning As Boolean = False
    Private SW_ShowNominal As Boolean = False
    Private SW_ShowTracking As Boolean = False
    Private SW_ShowProject As Boolean = False
    Private SW_ShowProductItem As Boolean = False
    ''' <summary>
    ''' Names of tracking categories 1 and 2 in the open company. A blank name leaves the matching
    ''' enforce switch False, so no "Please fill in Tracking" error can be raised for that category.
    ''' The names are also copied onto every posted line.
    ''' </summary>
    Public SW_TrackingCat1 As String = ""
    Public SW_TrackingCat2 As String = ""
    ''' <summary>
    ''' Each flag is set once the user has accepted posting without confirmation, for updates and
    ''' for new transactions respectively. The question is then asked at most once per instance for
    ''' each kind.
    ''' </summary>
    Private flg_shownWarnigUpdateRecords As Boolean = False
    Private flg_shownWarnigAddRecords As Boolean = False
    ''' <summary>
    ''' True only when a TLTaxManAmount column is tagged. Import_LineLogic applies a manual tax
    ''' amount only while this is set.
    ''' </summary>
    Private flg_TLTaxManAmt_IsMapped As Boolean = False
    Private Header_THTaxType As String = ""
    ''' <summary>
    ''' Contact update mode: 1 by default, 2 for "Update", 3 for "Create/Update".
    ''' WelneNexactionToCache updates the contact only when the mode is above 1 and allows creation
    ''' only at 3. Import_HeaderLogic demands a contact ID below 3.
    ''' </summary>
    Private Header_THContactUpdateMode As Long = 0
    ''' <summary>
    ''' Column numbers of tags in the template. A value of 0 means the tag is not mapped, and every
    ''' test on these columns checks for a value greater than 0.
    ''' </summary>
    Private Header_THTransTypeCol As Long = 0
    Private Header_THContactCol As Long = 0
    Private Header_CoIDCol As Long = 0
    Private Header_CoNameCol As Long = 0
    Private Header_CoAccountNumCol As Long = 0
    Private Header_CoContactNumCol As Long = 0
    Private Header_THBefSWCompanyCol As Long = 0
    ''' <summary>
    ''' True when any contact column is tagged on the rows, so each row can carry its own contact.
    ''' Import_HeaderLogic then skips the single-contact check, and the flag is also passed to the
    ''' contact lookup.
    ''' </summary>
    Private isMultipleTransactions As Boolean = False

    ''' <summary>
    ''' When greater than 0, postCacheToXero writes the returned transaction ID into this column of
    ''' the first posted row. Otherwise the ID goes to a header cell through transHeaderMappings.
    ''' </summary>
    Private Header_THTransIDCol As Long = 0
    ''' <summary>
    ''' When greater than 0, the returned invoice number is written into this column of the first
    ''' posted row. When 0, postCacheToXero writes it to the THTransRef header cell instead, if that
    ''' tag is mapped.
    ''' </summary>
    Private Header_THTransRefColumnNo As Long = 0
    Private Header_TLTotIncluOfTaxCol As Long = 0
    ''' <summary>
    ''' While this is 0 and the header gives no amount, Import_LineLogic adds each line's gross to
    ''' THPayAmt for any transaction that has a payment.
    ''' </summary>
    Private Header_THPayAmtCol As Long = 0
    ''' <summary>
    ''' When True, payment amounts found on rows are added to THPayAmt instead of replacing it.
    ''' </summary>
    Private SW_AddUp_THPayAmt As Boolean = False

    ''' <summary>
    ''' Cache threshold used by cacheProcess. Posting happens only when the cache size is more than
    ''' this value, so with 25 the batch goes out once 26 are waiting. The summary text also quotes
    ''' this number.
    ''' </summary>
    Const maxCacheSize As Integer = 25
    Public PostingTypeToUsage As String = ""
    ''' <summary>
    ''' When greater than 0, each successfully posted row has its CRC written back through
    ''' RowExtractCRCWrite.
    ''' </summary>
    Public TLCRCCol As Long = 0
    Public Sub New(_importType As zXeroimportType)
        MyBase.New(_importType)
    End Sub
    ''' <summary>
    ''' Resets all per-transaction state before a new header is read. THContactLookup must exist
    ''' before ImportHeaderValues runs, because ImportHeaderValues calls init and
    ''' ImportHeaderValues_A on it.
    ''' </summary>
    Public Sub StartTransaction()
        ' Both branches end with a new header object. Every TH field and flag therefore returns to
        ' its declared default, including THStatus "DRAFT", THTaxType "Exclusive" and the 1/1/1900
        ' dates.
        If IsNothing(transHeader) Then
            transHeader = New xeroTrans.transHeaderObj
        Else
            transHeader = Nothing
            transHeader = New xeroTrans.transHeaderObj
        End If

        transHeader.THContactLookup = New xeroTransContactUpdateCreate(Me.importType)

        templateStructControl.ReadTransHeaderValues()

        transLines.Clear()
        ' Clearing the current contact stops the previous transaction's contact from supplying
        ' account, tax type, tracking, currency or due-date defaults to this one until the new
        ' contact is found.
        xeroOnLine.curDB.contact.rec = Nothing

    End Sub
    ''' <summary>
    ''' Reads every switch and tagged column once per run and returns the silent setting to the
    ''' caller through isSilent_. All the other methods read the fields set here, so it has to run
    ''' before them.
    ''' </summary>
    Public Sub startByGettingsSettings(ByRef isSilent_ As Boolean)
        ' The A7 text goes through ExtractCode with a "-" separator and then Val. Val gives 0 for
        ' text that does not start with a number, so an unreadable cell yields search mode 0.
        SW_ContactSearchMode = Val(Tools.Text.ExtractCode(sheetSettings.GetSettingByRangeNoConversion("A7"), False, "-"))
        xeroOnLine.SW_ContactSearchMode = SW_ContactSearchMode
        SW_displaySummary = CBool(a1SheetSettings.GetSettingA1(14, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_silent = CBool(a1SheetSettings.GetSettingA1(settingsUI.a13_overrideSettingSilentMode, zA1SheetSettings.a1DataTypes.a1boolean, False))
        isSilent_ = SW_silent
        SW_AddUp_THPayAmt = CBool(a1SheetSettings.GetSettingA1(settingsUI.a6_overrideSettingImportAddsToExistingTransactionPaymentAmount, zA1SheetSettings.a1DataTypes.a1boolean, False))

        SW_includeMarginAndCost = CBool(a1SheetSettings.GetSettingA1(settingsUI.a34_overrideSettingParseCSVwithIncludeMargin, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_ReadProductDescriptionFromSpreadsheet = CBool(a1SheetSettings.GetSettingA1(settingsUI.a4_overrideSettingNominalCodeDeriviedFromStockItem, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_AllowZeroSalesPrice = CBool(a1SheetSettings.GetSettingA1(settingsUI.a10_overrideSettingValidationAcceptZeroValueItems, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_AllowZeroSalesPriceWithWarning = CBool(a1SheetSettings.GetSettingA1(settingsUI.a11_overrideSettingValidationIsZeroValueItemsAcceptedWithErrors, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_ShowNominal = CBool(a1SheetSettings.GetSettingA1(settingsUI.a15_overrideSettingShowNominal, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_ShowTracking = CBool(a1SheetSettings.GetSettingA1(settingsUI.a16_overrideSettingShowTracking, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_ShowProject = CBool(a1SheetSettings.GetSettingA1(settingsUI.a17_overrideSettingShowProject, zA1SheetSettings.a1DataTypes.a1boolean, False))
        SW_ShowProductItem = CBool(a1SheetSettings.GetSettingA1(settingsUI.a18_overrideSettingShowProductItem, zA1SheetSettings.a1DataTypes.a1boolean, False))

        SW_TrackingCat1 = xeroOnLine.curDB.trackingCategory.getTrackingCatName(1)
        SW_TrackingCat2 = xeroOnLine.curDB.trackingCategory.getTrackingCatName(2)
        ' The required-tracking setting is read only when the category exists. With no category
        ' name, the switch stays False whatever the setting says.
        If SW_TrackingCat1 <> "" Then SW_EnforceTracking1 = CBool(a1SheetSettings.GetSettingA1(settingsUI.a8_overrideSettingTrackingCode1IsRequired, zA1SheetSettings.a1DataTypes.a1boolean, False))
        If SW_TrackingCat2 <> "" Then SW_EnforceTracking2 = CBool(a1SheetSettings.GetSettingA1(settingsUI.a9_overrideSettingTrackingCode2IsRequired, zA1SheetSettings.a1DataTypes.a1boolean, False))

        ' Any tagged column number above 0 counts as mapped. The flag gates manual tax handling in
        ' Import_LineLogic.
        flg_TLTaxManAmt_IsMapped = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionLine.tagID.TLTaxManAmount) > 0

        ' The default tax type comes from settings, not the sheet. ImportHeaderValues copies it
        ' into each new header and substitutes "Exclusive" when it is blank.
        Header_THTaxType = a1SheetSettings.GetSettingA1(settingsUI.a63_overrideSettingTaxDefault, zA1SheetSettings.a1DataTypes.a1String, False)
        Dim tmpUpdateMode As String = a1SheetSettings.GetSettingA1(settingsUI.a64_overrideSettingContactInformationUpdateMode, zA1SheetSettings.a1DataTypes.a1String, False)
        ' Select Case compares strings case-sensitively here. Only the exact texts "Update" and
        ' "Create/Update" select modes 2 and 3; "update", a blank or any other text gives mode 1.
        Select Case tmpUpdateMode
            Case "Update"
                Header_THContactUpdateMode = 2
            Case "Create/Update"
                Header_THContactUpdateMode = 3
            Case Else
                Header_THContactUpdateMode = 1
        End Select

        Header_THTransTypeCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.THTransaction)
        Header_THContactCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.THContact)
        Header_CoIDCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.CoID)
        Header_CoNameCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.CoName)
        Header_CoAccountNumCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.CoAccountNum)
        Header_CoContactNumCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.CoContactNum)
        Header_THBefSWCompanyCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.THXeroCompany)

        ' If any one of the five contact columns is tagged, the sheet is treated as holding
        ' several transactions with their own contacts. Otherwise a single header contact is
        ' expected.
        If Header_THContactCol > 0 Or Header_CoIDCol > 0 Or Header_CoNameCol > 0 Or Header_CoAccountNumCol > 0 Or Header_CoContactNumCol > 0 Then isMultipleTransactions = True

        Header_THTransIDCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.THTransID)
        Header_THTransRefColumnNo = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.THTransRef)
        ' When TLTotIncluOfTax is tagged, WelneNexactionToCache posts that column's value for
        ' inclusive-tax lines. Otherwise it posts the computed line amount.
        Header_TLTotIncluOfTaxCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionLine.tagID.TLTotIncluOfTax)
        Header_THPayAmtCol = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionHeader.tagID.THPayAmt)

    End Sub
    ''' <summary>
    ''' Reads each header tag into transHeader in a fixed order, validating where needed, and
    ''' returns False to stop the transaction. Each LastErrorPosition2 names the step being read.
    ''' doHeaderError receives this function's own result; when it returns True the method exits at
    ''' that point, otherwise reading continues with later fields. Type is read before the contact,
    ''' default tax code and status because those checks depend on the type flags.
    ''' </summary>
    Public Function ImportHeaderValues(TransactionStaus As zSage200TransactionStatus) As Boolean

        Dim DataErrorText As String = ""
        ImportHeaderValues = True

        LastErrorPosition2 = "ImportHeaderValues THTransDate"
        transHeader.THTransType = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTransaction)

        ' The type is validated only when the tag has a cell reference and a value. validateType
        ' sets THTransType_IsSales and the other type flags that the tax code filter, the status
        ' rules and the later line logic all rely on.
        If transHeaderMappings.LastCellRef <> "" And Not IsNothing(transHeader.THTransType) Then

            If Not transHeader.validateType(DataErrorText) Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function

            Import_ReadOverideHeaderValuesHaveChanged_Set(tagDefinitionHeader.tagID.THTransaction, transHeader.THTransType)

        End If

        LastErrorPosition2 = "ImportHeaderValues THContactID"
        transHeader.THContactID = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.CoID)

        LastErrorPosition2 = "ImportHeaderValues THContact"
        transHeader.THContact = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THContact)

        ' The lookup is given the update mode, the contact column numbers and the silent and
        ' multiple-transaction switches before ImportHeaderValues_A uses them.
        transHeader.THContactLookup.init(Header_THContactUpdateMode, Header_THContactCol, Header_CoIDCol, Header_CoNameCol, Header_CoAccountNumCol, Header_CoContactNumCol, SW_silent, isMultipleTransactions)

        ' ImportHeaderValues_A also receives this function's result. If it returns False the
        ' header read stops here, before any date or tax value is read.
        If Not transHeader.THContactLookup.ImportHeaderValues_A(transHeader, ImportHeaderValues) Then
            ImportHeaderValues = False
            Exit Function
        End If


        LastErrorPosition2 = "ImportHeaderValues THTransDate"
        transHeader.THTransDate = CDate(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTransDate))
        ' Only a year after 2000 counts as a real date. Any earlier value is treated as not given,
        ' and the transaction date falls back to today.
        If transHeader.THTransDate.Year > 2000 Then
            If Not transFunctions.ValidateDate("Transaction Date", transHeader.THTransDate) Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function
            Import_ReadOverideHeaderValuesHaveChanged_Set(tagDefinitionHeader.tagID.THTransDate, transHeader.THTransDate)
        Else
            transHeader.THTransDate = Today
        End If

        LastErrorPosition2 = "ImportHeaderValues THDueDate"

        Dim tmp_THDueDate As Date = CDate(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THDueDate))
        ' The due date is kept only when it falls after 2000. Otherwise THDueDate keeps its
        ' 1/1/1900 default, which Import_HeaderLogic later fills from the contact's terms for
        ' types that are not orders.
        If tmp_THDueDate.Year > 2000 Then
            transHeader.THDueDate = tmp_THDueDate
            If Not transFunctions.ValidateDate("Due Date", transHeader.THDueDate) Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function
        End If

        LastErrorPosition2 = "ImportHeaderValues THExpctDate"

        Dim tmp_THExpctDate As Date = CDate(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THExpDate))
        If tmp_THExpctDate.Year > 2000 Then
            transHeader.THExpctDate = tmp_THExpctDate
            If Not transFunctions.ValidateDate("Expected Date", transHeader.THExpctDate) Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function

        End If

        LastErrorPosition2 = "ImportHeaderValues THTaxType"
        transHeader.THTaxType = Header_THTaxType  'this was get from SW at start
        If transHeader.THTaxType = "" Then transHeader.THTaxType = "Exclusive"

        ' Only INCLUSIVE may run without a TLUnitPrice column. For Exclusive, NoTax or any other
        ' value, a missing TLUnitPrice tag stops the import with a message, because those types
        ' take line amounts from the unit price.
        Select Case transHeader.THTaxType.ToUpper()
            Case "INCLUSIVE"
            Case Else
                Dim TH_TLTotIncluOfTax As Long = templateStructure.tagDefinitions.GetTagColumnByID(tagDefinitionLine.tagID.TLUnitPrice)

                If TH_TLTotIncluOfTax = 0 Then
                    MsgBox("The sheet is set to EXCLUSIVE of TAX or No Tax ([Setup] >> 'Defaults' tab).   Line amounts should be in TLUnitPrice column, please add the column using the [Tags] button.", MsgBoxStyle.Critical, ApplicationName)
                    ImportHeaderValues = False
                    Exit Function
                End If
        End Select


        LastErrorPosition2 = "ImportHeaderValues THDefTaxCode"
        transHeader.THDefTaxCode = Trim(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THDefTaxCode))

        ' The default tax code is checked against sales-only or purchase-only codes, depending on
        ' the type flags set by validateType. On success, the value handed back in tmp2 replaces
        ' the typed text, so later lines use the validated code.
        If transHeader.THDefTaxCode <> "" Then
            Dim tmp2 As String = ""
            If transHeader.THTransType_IsSales Then
                If Not xeroOnLine.curDB.tax.validate(transHeader.THDefTaxCode, xeroTaxCode.tax_FilterType.SalesOnly, DataErrorText, tmp2, True) Then
                    If doHeaderError(ImportHeaderValues, "In Header cell " & transHeaderMappings.LastCellRef & " " & DataErrorText) = True Then Exit Function
                Else
                    transHeader.THDefTaxCode = tmp2
                End If

            Else
                If Not xeroOnLine.curDB.tax.validate(transHeader.THDefTaxCode, xeroTaxCode.tax_FilterType.PurchasesOnly, DataErrorText, tmp2, True) Then
                    If doHeaderError(ImportHeaderValues, "In Header cell " & transHeaderMappings.LastCellRef & " " & DataErrorText) = True Then Exit Function
                Else
                    transHeader.THDefTaxCode = tmp2
                End If

            End If
        End If
        LastErrorPosition2 = "ImportHeaderValues THTransRef"
        transHeader.THTransRef = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTransRef)
        ' Reference values are passed to Import_ReadOverideHeaderValuesHaveChanged_Set straight
        ' after reading, as are the type and transaction date above.
        Import_ReadOverideHeaderValuesHaveChanged_Set(tagDefinitionHeader.tagID.THTransRef, transHeader.THTransRef)

        LastErrorPosition2 = "ImportHeaderValues THRef"
        transHeader.THRef = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THRef)
        Import_ReadOverideHeaderValuesHaveChanged_Set(tagDefinitionHeader.tagID.THRef, transHeader.THRef)


        LastErrorPosition2 = "ImportHeaderValues THTransID"
        ' A non-blank THTransID makes the summary report an update of an existing transaction and
        ' triggers the separate unconfirmed-update question.
        transHeader.THTransID = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTransID)


        LastErrorPosition2 = "ImportHeaderValues THStatus"
        transHeader.THStatus = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THStatus)
        ' A blank status keeps the header default "DRAFT". The value is upper-cased before
        ' checking, so "authorised" passes as "AUTHORISED". A bad status always stops with a
        ' message box; it does not go through doHeaderError.
        If transHeader.THStatus <> "" Then
            transHeader.THStatus = UCase(transHeader.THStatus)
            If Not transHeader.validateStatus(DataErrorText) Then
                MsgBox(DataErrorText, MsgBoxStyle.Critical, ApplicationName)
                ImportHeaderValues = False
                Exit Function
            End If
        End If

        LastErrorPosition2 = "ImportHeaderValues THCurCode"
        transHeader.THCurCode = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THCurCode)
        If transHeader.THCurCode <> "" Then
            If Not xeroOnLine.curDB.currency.validate(transHeader.THCurCode, DataErrorText, False) Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function
        End If

        LastErrorPosition2 = "ImportHeaderValues THDefSalAcc"
        transHeader.THDefSalAcc = NullToBlank(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THDefSalAcc))
        If transHeader.THDefSalAcc <> "" Then
            ' The default sales and purchase accounts are used only when the line, the contact and
            ' the product give no account (see Import_LineLogic). When validation fails, a fixed
            ' message replaces the validator's text.
            If Not xeroOnLine.curDB.account.validate(transHeader.THDefSalAcc, 2, DataErrorText, False, "") Then If doHeaderError(ImportHeaderValues, "Default Sales Nominal Account should be valid, this is only used if not specified in Transaction or Contact defaults.") = True Then Exit Function
        End If

        LastErrorPosition2 = "ImportHeaderValues THDefPurAcc"
        transHeader.THDefPurAcc = NullToBlank(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THDefPurAcc))
        If transHeader.THDefPurAcc <> "" Then
            If Not xeroOnLine.curDB.account.validate(transHeader.THDefPurAcc, 2, DataErrorText, False, "") Then If doHeaderError(ImportHeaderValues, "Default Purcahse Nominal Account should be valid, this is only used if not specified in Transaction or Contact defaults.") = True Then Exit Function
        End If
        LastErrorPosition2 = "ImportHeaderValues THExchRate"
        ' Exchange rate and net discount are converted with CDbl and copied to the posted header
        ' unchanged. Rows may override them only with non-zero values.
        transHeader.THExchRate = CDbl(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THExchRate))

        LastErrorPosition2 = "ImportHeaderValues THNetDiscount"
        transHeader.THNetDiscount = CDbl(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THNetDiscount))

        LastErrorPosition2 = "ImportHeaderValues THDocTheme"
        transHeader.THDocTheme = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THDocTheme)
        If transHeader.THDocTheme <> "" Then
            Dim tmpID As String = ""
            If Not xeroOnLine.curDB.docTheme.validate(transHeader.THDocTheme, tmpID, DataErrorText, -1, False) Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function
        End If
        LastErrorPosition2 = "ImportHeaderValues THPoInst"
        transHeader.THPoInst = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPoInst)


        LastErrorPosition2 = "ImportHeaderValues THPoPhone"
        transHeader.THPoPhone = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPoPhone)

        LastErrorPosition2 = "ImportHeaderValues THPoAdd"
        transHeader.THPoAdd = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPoAdd)

        LastErrorPosition2 = "ImportHeaderValues THPoAttenTo"
        transHeader.THPoAttenTo = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPoAttenTo)

        LastErrorPosition2 = "ImportHeaderValues THPayAmt"
        transHeader.THPayAmt = CDbl(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPayAmt))
        ' A non-zero amount or a non-blank payment reference marks the transaction as having a
        ' payment. That turns on the bank and status checks in Import_HeaderLogic and the gross
        ' accumulation in Import_LineLogic.
        If transHeader.THPayAmt <> 0 Then
            transHeader.SW_hasAPayment = True
        End If
        LastErrorPosition2 = "ImportHeaderValues THPayRef"
        transHeader.THPayRef = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPayRef)
        If transHeader.THPayRef <> "" Then transHeader.SW_hasAPayment = True

        LastErrorPosition2 = "ImportHeaderValues THPayIsRec"
        ' Boolean header tags are read with CBool. Rows can later switch them on but never back
        ' off.
        transHeader.THPayIsRec = CBool(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPayIsRec))

        LastErrorPosition2 = "ImportHeaderValues THQuTitle"
        transHeader.THQuTitle = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THQuTitle)

        LastErrorPosition2 = "ImportHeaderValues THQuSummary"
        transHeader.THQuSummary = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THQuSummary)

        LastErrorPosition2 = "ImportHeaderValues THQuTerms"
        transHeader.THQuTerms = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THQuTerms)

        LastErrorPosition2 = "ImportHeaderValues THAttch1"
        transHeader.THAttch1 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THAttch1)

        LastErrorPosition2 = "ImportHeaderValues THAttch2"
        transHeader.THAttch2 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THAttch2)

        LastErrorPosition2 = "ImportHeaderValues THAttch3"
        transHeader.THAttch3 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THAttch3)

        LastErrorPosition2 = "ImportHeaderValues THAttch4"
        transHeader.THAttch4 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THAttch4)

        LastErrorPosition2 = "ImportHeaderValues THSendEmail"
        transHeader.THSendEmail = CBool(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THSendEmail))

        LastErrorPosition2 = "ImportHeaderValues THSent"
        transHeader.THSent = CBool(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THSent))

        LastErrorPosition2 = "ImportHeaderValues THAddNote"
        transHeader.THAddNote = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THAddNote)

        LastErrorPosition2 = "ImportHeaderValues THMessTop"
        transHeader.THMessTop = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THMessTop)

        LastErrorPosition2 = "ImportHeaderValues THMessBot1"
        transHeader.THMessBot1 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THMessBot1)

        LastErrorPosition2 = "ImportHeaderValues THMessBot2"
        transHeader.THMessBot2 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THMessBot2)

        LastErrorPosition2 = "ImportHeaderValues THTracking1"
        transHeader.THTracking1 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTracking1)
        ' Header tracking values become defaults for lines that leave tracking blank. Each is
        ' validated against category 1 or 2, and the error text names the category from
        ' SW_TrackingCat1 or SW_TrackingCat2.
        If transHeader.THTracking1 <> "" Then If Not xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(transHeader.THTracking1, 1, DataErrorText, False) Then If doHeaderError(ImportHeaderValues, "Invalid Default Tracking Code (" & SW_TrackingCat1 & ") in THTracking1") Then Exit Function

        LastErrorPosition2 = "ImportHeaderValues THTracking2"
        transHeader.THTracking2 = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTracking2)
        If transHeader.THTracking2 <> "" Then If Not xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(transHeader.THTracking2, 2, DataErrorText, False) Then If doHeaderError(ImportHeaderValues, "Invalid Default Tracking Code (" & SW_TrackingCat2 & ") in THTracking2") Then Exit Function

        LastErrorPosition2 = "ImportHeaderValues THCurCode"
        ' THCurCode is read again here and validated with the last flag set to True. This second
        ' value is the one the header keeps.
        transHeader.THCurCode = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THCurCode)
        If transHeader.THCurCode <> "" Then
            If Not xeroOnLine.curDB.currency.validate(transHeader.THCurCode, DataErrorText, True) Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function
        End If

        LastErrorPosition2 = "ImportHeaderValues THPayBank"
        transHeader.THPayBank = transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPayBank)
        If transHeader.THPayBank <> "" Then
            ' The payment bank is validated with "BANK" passed to the account check.
            ' Import_HeaderLogic later refuses a payment amount when this stays blank.
            If Not xeroOnLine.curDB.account.validate(transHeader.THPayBank, 0, DataErrorText, True, "BANK") Then If doHeaderError(ImportHeaderValues, DataErrorText) = True Then Exit Function
        End If

        LastErrorPosition2 = "ImportHeaderValues THContactLookup"
        ' The contact lookup finishes only after every other header value has been read.
        transHeader.THContactLookup.ImportHeaderValues_B()

    End Function
    ''' <summary>
    ''' Runs at the start of each row, before the row's columns are read. When the row names a
    ''' different company, the pending cache is posted first with forceCommit, so cached
    ''' transactions go to the company they were read for. It returns False only when that flush or
    ''' the company change fails. Type and contact problems on the row are added to lineErrors, and
    ''' the method still returns True.
    ''' </summary>
    Public Function OverideHeaderValues(ByRef TransactionStaus As zSage200TransactionStatus, ByRef line As transLinesObj) As Boolean
        Dim DataErrorText As String = ""

        If Header_THBefSWCompanyCol > 0 Then
            Dim tmp_Header_THSrefCol As String = ""
            Dim tmpClientCode_From_TransSheet As String = excelHelper.ActiveSheetGetCellTextByRef(templateStructure.RowCurrent, Header_THBefSWCompanyCol)
            If tmpClientCode_From_TransSheet <> "" Then
                ' The company text goes through ExtractCodeIfNeedBe with a comma separator before
                ' it is compared with the current company code.
                Call Tools.Text.ExtractCodeIfNeedBe(tmpClientCode_From_TransSheet, ",")
                If tmpClientCode_From_TransSheet <> xeroOnLine.getCurrentOLECode() Then
                    If Not cacheProcess(TransactionStaus, DataErrorText, True) Then
                        OverideHeaderValues = False
                        Exit Function
                    End If
                End If

                ' ChangeOrOpenCompany is called for every row that names a company, including the
                ' company already open. Only the cache flush above depends on the company being
                ' different.
                If Not xeroOnLine.ChangeOrOpenCompany(tmpClientCode_From_TransSheet) Then
                    excelHelper.ActiveSheetSelectCellRange(transHeaderMappings.LastCellRef)
                    MsgBox("INVALID Company '" & tmpClientCode_From_TransSheet & "' or error:" & xeroOnLine.getLastErrorMessage(), MsgBoxStyle.Critical, ApplicationName)
                    OverideHeaderValues = False
                    Exit Function
                End If
            End If
        End If

        If Header_THTransTypeCol > 0 Then
            Dim tmpTag As zTag = templateStructure.tagDefinitions.GetTagByID(tagDefinitionHeader.tagID.THTransaction)

            Dim RangeValue As Object = templateStructure.TagRowImportGet(tmpTag, False, False, True, False, True) 'range valued 
            ' A blank type cell on the row keeps the header's type. A non-blank one replaces it
            ' and sets the type flags again through validateType.
            If RangeValue <> "" Then
                transHeader.THTransType = RangeValue
                Import_ReadOverideHeaderValuesHaveChanged_Set(tagDefinitionHeader.tagID.THTransaction, transHeader.THTransType)

                If Not transHeader.validateType(DataErrorText) Then
                    transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, DataErrorText)
                    DataErrorText = ""
                End If
            End If
        End If
        If Not transHeader.THContactLookup.OverideHeaderValues(transHeader, DataErrorText) Then transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, DataErrorText) : DataErrorText = ""

        Return True
    End Function
    ''' <summary>
    ''' Reads the current sheet row into a new line. It walks every tag: mapped line tags fill
    ''' transLineTmp, header tags override transHeader when the row has a value, and contact tags go
    ''' to the contact lookup. Each tag's error is recorded against this row. Import_LineLogic then
    ''' fills defaults and amounts, and only then is the line stored. Returns False when
    ''' OverideHeaderValues or Import_LineLogic fails.
    ''' </summary>
    Public Function Import_Line(ByRef TransactionStaus As zSage200TransactionStatus, ApplEvalToLine As Boolean) As Boolean
        LastErrorPosition2 = "Import_Line stage 10 "
        Dim doesUseTLTaxManAmt As Boolean = False

        Dim RowTitlescheck As Boolean = False

        Dim DataErrorText As String = ""
        Dim TranRowErrorText As String = ""

        Dim transLineTmp As New transLinesObj
        Dim kvp As KeyValuePair(Of Long, zTag)
        Dim i As Long = 0
        ' The row number is set first, so every error added below and the posting feedback point
        ' at this sheet row.
        transLineTmp.RowNumber = templateStructure.RowCurrent

        If Not OverideHeaderValues(TransactionStaus, transLineTmp) Then Return False

        For Each kvp In templateStructure.tagDefinitions.tagList
            With kvp.Value
                If .ExcelColumnNo > 0 Then      ' most times will just try to import eachcolumn => a value

                    LastErrorPosition2 = "Import_Line Reading " & .PostransName
                    ' RangeValue is an Object. The comparisons below with "", 0 or False rely on
                    ' VB's late-bound conversion of whatever the cell returns.
                    Dim RangeValue As Object = templateStructure.TagRowImportGet(kvp.Value, False, False, True, False, True) 'range valued 

                    DataErrorText = ""
                    Dim doReadValue As Boolean = True


                    Dim resetImportOverideHeaderValues As Boolean = False

                    Select Case .TagID
                        Case tagDefinitionLine.tagID.TLItem
                            If RangeValue <> "" Then
                                Call Tools.Text.ExtractCodeIfNeedBe(RangeValue, ",")
                                ' The product is looked up here. Import_LineLogic later reads
                                ' xeroOnLine.curDB.product.rec for price, account, tax and
                                ' description instead of looking the item up again. An invalid
                                ' item records an error and leaves TLItem blank, so the line is
                                ' handled as having no item.
                                If xeroOnLine.curDB.product.getRecByCode(RangeValue) Then
                                    transLineTmp.TLItem = RangeValue
                                Else
                                    DataErrorText = "Product Item '" & RangeValue & "' Is invalid"

                                End If
                            End If
                        Case tagDefinitionLine.tagID.TLDesc
                            transLineTmp.TLDesc = RangeValue
                        Case tagDefinitionLine.tagID.TLQty
                            transLineTmp.TLQty = RangeValue
                        Case tagDefinitionLine.tagID.TLUnitPrice
                            transLineTmp.TLUnitPrice = RangeValue

                        Case tagDefinitionLine.tagID.TLTaxCode
                            ' Line tax codes are checked against both sales and purchase codes.
                            ' Only on success is the validated code stored. On failure TLTaxCode
                            ' stays blank and the message stays in DataErrorText, to be recorded
                            ' below.
                            If Not IsNothing(RangeValue) Then
                                Call Tools.Text.ExtractCodeIfNeedBe(RangeValue, ",")

                                Dim ValidatedTaxCode As String = ""
                                If xeroOnLine.curDB.tax.validate(RangeValue, xeroTaxCode.tax_FilterType.BothPurchasesAndSales, DataErrorText, ValidatedTaxCode, True) Then
                                    transLineTmp.TLTaxCode = ValidatedTaxCode
                                End If


                            End If

                        Case tagDefinitionLine.tagID.TLTaxManAmount
                            transLineTmp.TLTaxManAmt = RangeValue

                        Case tagDefinitionLine.tagID.TLTotIncluOfTax
                            transLineTmp.TLTotIncluOfTax = RangeValue

                        Case tagDefinitionLine.tagID.TLAcc

                            ' A blank account cell leaves TLAccCode blank, so Import_LineLogic
                            ' fills it from the contact, the product or the header default.
                            Call Tools.Text.ExtractCodeIfNeedBe(RangeValue, ",")

                            If RangeValue <> "" Then
                                If xeroOnLine.curDB.account.validate(RangeValue, 0, DataErrorText, False, "") Then
                                    transLineTmp.TLAccCode = RangeValue
                                End If
                            End If
                        Case tagDefinitionLine.tagID.TLTracking1
                            ' Line tracking values are validated against their category. A blank
                            ' value lets Import_LineLogic take the header or contact default.
                            If RangeValue <> "" Then
                                If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(RangeValue, 1, DataErrorText, False) Then
                                    transLineTmp.TLTracking1 = RangeValue
                                End If
                            End If
                        Case tagDefinitionLine.tagID.TLTracking2
                            If RangeValue <> "" Then
                                If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(RangeValue, 2, DataErrorText, False) Then
                                    transLineTmp.TLTracking2 = RangeValue
                                End If
                            End If

                        Case tagDefinitionLine.tagID.TLDiscValue
                            transLineTmp.TLDiscValue = RangeValue


                        Case tagDefinitionLine.tagID.TLDiscPercent
                            transLineTmp.TLDiscPerc = RangeValue

                        Case tagDefinitionHeader.tagID.THTransID

                            ' A blank THTransID on the row keeps any ID already on the header. A
                            ' filled one turns the posting into an update of that transaction.
                            If RangeValue <> "" Then
                                transHeader.THTransID = RangeValue
                            End If

                        Case tagDefinitionHeader.tagID.THTransDate
                            ' Row dates go through CDate and ValidateDate. If validation fails,
                            ' the header date already held stays in place.
                            If Not IsNothing(RangeValue) Then
                                If transFunctions.ValidateDate("Transaction Date", CDate(RangeValue)) Then
                                    transHeader.THTransDate = RangeValue
                                    Import_ReadOverideHeaderValuesHaveChanged_Set(.TagID, transHeader.THTransDate)
                                End If
                            End If
                        Case tagDefinitionHeader.tagID.THDueDate
                            If Not IsNothing(RangeValue) Then
                                If transFunctions.ValidateDate("Due Date", CDate(RangeValue)) Then
                                    transHeader.THDueDate = RangeValue
                                End If
                            End If

                        Case tagDefinitionHeader.tagID.THExpDate
                            If Not IsNothing(RangeValue) Then
                                If transFunctions.ValidateDate("Expected Date", CDate(RangeValue)) Then
                                    transHeader.THExpctDate = RangeValue
                                End If
                            End If
                        Case tagDefinitionHeader.tagID.THTransRef
                            ' ShouldUseValue decides whether the row's text replaces the header
                            ' value. Accepted references are also passed to
                            ' Import_ReadOverideHeaderValuesHaveChanged_Set.
                            If ShouldUseValue(RangeValue) Then
                                transHeader.THTransRef = RangeValue
                                Import_ReadOverideHeaderValuesHaveChanged_Set(.TagID, transHeader.THTransRef)
                            End If
                        Case tagDefinitionHeader.tagID.THRef
                            If ShouldUseValue(RangeValue) Then
                                transHeader.THRef = RangeValue
                                Import_ReadOverideHeaderValuesHaveChanged_Set(.TagID, transHeader.THRef)
                            End If
                        Case tagDefinitionHeader.tagID.THStatus
                            If ShouldUseValue(RangeValue) Then
                                transHeader.THStatus = UCase(RangeValue)
                                ' Status and currency problems on a row fill DataErrorText and
                                ' become row errors. The upper-cased or new value stays on the
                                ' header in either case.
                                If Not transHeader.validateStatus(DataErrorText) Then
                                End If
                            End If

                        Case tagDefinitionHeader.tagID.THCurCode
                            If ShouldUseValue(RangeValue) Then
                                transHeader.THCurCode = RangeValue
                                If Not xeroOnLine.curDB.currency.validate(transHeader.THCurCode, DataErrorText, False) Then
                                End If
                            End If
                        Case tagDefinitionHeader.tagID.THExchRate
                            ' A zero exchange rate or net discount on a row does not override the
                            ' header.
                            If RangeValue <> 0 Then
                                transHeader.THExchRate = RangeValue
                            End If

                        Case tagDefinitionHeader.tagID.THNetDiscount
                            If RangeValue <> 0 Then
                                transHeader.THNetDiscount = RangeValue
                            End If
                        Case tagDefinitionHeader.tagID.THDocTheme
                            If ShouldUseValue(RangeValue) Then
                                transHeader.THDocTheme = RangeValue
                                Dim DataErrorTextTmp2 As String = ""
                                If Not xeroOnLine.curDB.docTheme.validate(transHeader.THDocTheme, DataErrorTextTmp2, DataErrorText, 0, False) Then
                                End If
                            End If
                        Case tagDefinitionHeader.tagID.THPoInst
                            If ShouldUseValue(RangeValue) Then transHeader.THPoInst = RangeValue

                        Case tagDefinitionHeader.tagID.THPoPhone
                            If ShouldUseValue(RangeValue) Then transHeader.THPoPhone = RangeValue

                        Case tagDefinitionHeader.tagID.THPoAdd
                            If ShouldUseValue(RangeValue) Then transHeader.THPoAdd = RangeValue

                        Case tagDefinitionHeader.tagID.THPayAmt

                            ' With the header at 0 and rows holding 100 and then 50, add-up mode
                            ' ends with THPayAmt at 150; otherwise the last row wins and it ends
                            ' at 50. Zero cells change nothing, and any non-zero one marks a
                            ' payment.
                            If RangeValue <> 0 Then
                                If SW_AddUp_THPayAmt Then
                                    transHeader.THPayAmt += RangeValue
                                Else
                                    transHeader.THPayAmt = RangeValue
                                End If
                                transHeader.SW_hasAPayment = True
                            End If
                        Case tagDefinitionHeader.tagID.THPayRef
                            If RangeValue <> "" Then
                                transHeader.THPayRef = RangeValue
                                transHeader.SW_hasAPayment = True
                            End If
                        Case tagDefinitionHeader.tagID.THPayIsRec
                            ' These Boolean tags override only when the row is True, so a False
                            ' row never clears a True set by the header or an earlier row.
                            If RangeValue <> False Then transHeader.THPayIsRec = RangeValue

                        Case tagDefinitionHeader.tagID.THQuTitle
                            If ShouldUseValue(RangeValue) Then transHeader.THQuTitle = RangeValue

                        Case tagDefinitionHeader.tagID.THQuSummary
                            If ShouldUseValue(RangeValue) Then transHeader.THQuSummary = RangeValue

                        Case tagDefinitionHeader.tagID.THQuTerms
                            If ShouldUseValue(RangeValue) Then transHeader.THQuTerms = RangeValue

                        Case tagDefinitionHeader.tagID.THAttch1
                            If ShouldUseValue(RangeValue) Then transHeader.THAttch1 = RangeValue

                        Case tagDefinitionHeader.tagID.THAttch2
                            If ShouldUseValue(RangeValue) Then transHeader.THAttch2 = RangeValue

                        Case tagDefinitionHeader.tagID.THAttch3
                            If ShouldUseValue(RangeValue) Then transHeader.THAttch3 = RangeValue

                        Case tagDefinitionHeader.tagID.THAttch4
                            If ShouldUseValue(RangeValue) Then transHeader.THAttch4 = RangeValue

                        Case tagDefinitionHeader.tagID.THSendEmail
                            If RangeValue <> False Then transHeader.THSendEmail = RangeValue

                        Case tagDefinitionHeader.tagID.THSent
                            If RangeValue <> False Then transHeader.THSent = RangeValue

                        Case tagDefinitionHeader.tagID.THPayBank
                            If ShouldUseValue(RangeValue) Then
                                transHeader.THPayBank = RangeValue
                                If transHeader.THPayBank <> "" Then
                                    ' The bank account check only feeds DataErrorText. The value
                                    ' stays on the header either way.
                                    xeroOnLine.curDB.account.validate(transHeader.THPayBank, 0, DataErrorText, True, "BANK")
                                End If
                            End If
                        ' This range depends on the contact tag IDs CoID to CoContactNum being
                        ' consecutive. Each matching tag and its value go to the contact lookup.
                        Case tagDefinitionHeader.tagID.CoID To tagDefinitionHeader.tagID.CoContactNum

                            transHeader.THContactLookup.Import_Line(.TagID, RangeValue)

                    End Select
                    ' A row can collect several errors, one per tag, each added to lineErrors
                    ' separately.
                    If DataErrorText <> "" Then
                        transFunctions.lineErrors.Add(transLineTmp.RowNumber, transLineTmp.RowErrorText, DataErrorText)
                    End If
                End If
            End With

        Next

        LastErrorPosition2 = "Import_Line stage 50 "
        If Not Import_LineLogic(transLineTmp, TransactionStaus, ApplEvalToLine, True) Then
            Import_Line = False
            Exit Function
        Else

            ' The key is taken from the running counter, so lines keep sheet order when they are
            ' read back.
            transLineCount += 1
            transLines.Add(transLineCount, transLineTmp)

            Import_Line = True

        End If

        LastErrorPosition2 = "Import_Line DONE"

    End Function
    ''' <summary>
    ''' Applies the transaction-level rules before the summary, showing a message and returning
    ''' False to stop. The contact lookup runs first: it sets the contact record that the due date
    ''' uses, and it hands back the create-or-update text shown in the summary.
    ''' </summary>
    Public Function Import_HeaderLogic(ByRef TransactionStaus As zSage200TransactionStatus, ByRef createOrUpdatetxt As String, ByRef createOrUpdatetxtTitle As String) As Boolean
        With transHeader

            If Not .THContactLookup.Import_HeaderLogic(createOrUpdatetxt, createOrUpdatetxtTitle, transHeader) Then
                Import_HeaderLogic = False
                Exit Function
            End If

            If Not .THTransType_IsOrder Then

                ' A due date before 2000 means it was never given, and it is calculated from the
                ' contact's terms using the type and transaction date. Orders keep the 1/1/1900
                ' marker.
                If .THDueDate < DateSerial(2000, 1, 1) Then
                    If Not IsNothing(xeroOnLine.curDB.contact.rec) Then
                        .THDueDate = xeroOnLine.curDB.contact.rec.calculateDueDate(.THTransType_IsSales, .THTransType_IsQuote, .THTransDate)
                    Else
                        ' With no contact, an empty Contact is put in place only for this call, so
                        ' calculateDueDate runs on a blank record. It is then cleared, so later
                        ' steps still see no contact.
                        xeroOnLine.curDB.contact.rec = New xeroContactRecord.Contact
                        .THDueDate = xeroOnLine.curDB.contact.rec.calculateDueDate(.THTransType_IsSales, .THTransType_IsQuote, .THTransDate)
                        xeroOnLine.curDB.contact.rec = Nothing
                    End If
                End If

            End If
            ' Zero-price transactions pass when either zero-price setting is on. A flagged
            ' transaction with both switches off stops here.
            If .TH_HasZeroSalesPrice Then
                If Not SW_AllowZeroSalesPrice And Not SW_AllowZeroSalesPriceWithWarning Then
                    MsgBox("Transaction Zero Sales Price which is not allowed in system settings", MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If
            End If

            ' Sending email is allowed only for sales types whose status is SUBMITTED, AUTHORISED
            ' or PAID. Any other combination stops the transaction.
            If .THSendEmail Then
                Select Case .THStatus
                    Case "SUBMITTED", "AUTHORISED", "PAID"
                    Case Else
                        MsgBox("THSendEmail is YES but status must be SUMBITTED,AUTHORISED or PAID", MsgBoxStyle.Critical, ApplicationName)
                        Return False
                End Select
                If Not transHeader.THTransType_IsSales Then
                    MsgBox("THSendEmail is YES but can only be used on Sales Transactions", MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If
            End If


            ' A single-contact sheet in mode 1 or 2 needs a contact ID. Mode 3 may create the
            ' contact at posting time, so a blank ID is accepted there.
            If Not isMultipleTransactions Then
                If Header_THContactUpdateMode < 3 Then
                    If .THContactID = "" Then
                        MsgBox("Transaction must have a valide Contact", MsgBoxStyle.Critical, ApplicationName)
                        Return False
                    End If
                End If
            End If

            ' A payment needs a bank account and a status other than DRAFT or SUBMITTED. For
            ' example, 50 paid on an AUTHORISED transaction with THPayBank set passes.
            If .THPayAmt <> 0 Then
                If .THPayBank = "" Then
                    MsgBox("Transaction with Payment Amount must have a Bank Account set in tagged cell THPayBank.   Add one to the Header and set Bank Account Code", MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If
                If .THStatus = "DRAFT" Or .THStatus = "SUBMITTED" Then
                    MsgBox("Transaction with Payment Amount must have status AUTHORISED", MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Fills a line's defaults and derives its amounts, tax, margin and tracking, and also changes
    ''' header flags and THPayAmt. Running it twice on one line would add that line's gross to a
    ''' payment twice. When duringAnImport is False, the manual-tax type error and the
    ''' required-tracking errors are not recorded.
    ''' </summary>
    Public Function Import_LineLogic(ByRef line As transLinesObj, ByRef TransactionStaus As zSage200TransactionStatus, ApplEvalToLine As Boolean, ByVal duringAnImport As Boolean)  'FOR vaildation of new line 
        Dim DataErrorText As String = ""
        Dim tmpErr, tmpErr2 As String
        'Import line Logic
        With line
            Dim stockItemCoBuyingAccount As String = ""
            Dim stockItemCoBuyingTax As String = ""


            ' A blank inclusive total becomes 0 here, so the quantity rule and calculateTax below
            ' see a number.
            If line.TLTotIncluOfTax = -9999 Then
                line.TLTotIncluOfTax = 0
            End If

            '*****************************FIND PRODUCT ITEM



            If line.TLUnitPrice = -9999 Then
                ' A blank unit price on a sales line with an item takes the product's sales unit
                ' price. Purchase lines are not priced from the product, so their blank price
                ' becomes 0 below.
                If line.TLItem <> "" Then
                    If transHeader.THTransType_IsSales Then
                        With xeroOnLine.curDB.product.rec
                            If Not IsNothing(.SalesDetails) Then
                                line.TLUnitPrice = .SalesDetails.UnitPrice

                            End If
                        End With
                    End If
                End If


            End If

            ' Item defaults come from product.rec, found in Import_Line. Sales lines take their
            ' account and tax from SalesDetails. Both sides copy cost pool and stock on hand for
            ' the margin and summary.
            If line.TLItem <> "" Then
                If transHeader.THTransType_IsSales Then
                    With xeroOnLine.curDB.product.rec
                        If Not IsNothing(.SalesDetails) Then
                            stockItemCoBuyingAccount = NullToBlank(.SalesDetails.AccountCode, "")
                            stockItemCoBuyingTax = NullToBlank(.SalesDetails.TaxType, "")
                        End If

                        If Not IsNothing(.TotalCostPool) Then line.TL_CostPrice = .TotalCostPool.Value
                        If Not IsNothing(.QuantityOnHand) Then line.TL_QtyInStock = .QuantityOnHand.Value

                        ' Unless the sheet-description setting is on, the product description
                        ' replaces the sheet text. A product with no description leaves the sheet
                        ' text as it was.
                        If Not SW_ReadProductDescriptionFromSpreadsheet Then If Not IsNothing(.Description) Then line.TLDesc = .Description
                    End With
                Else

                    With xeroOnLine.curDB.product.rec
                        If Not IsNothing(.PurchaseDetails) Then
                            ' Purchases of inventory-tracked items default to the inventory asset
                            ' account. Other items use the purchase account.
                            If .IsTrackedAsInventory Then

                                stockItemCoBuyingAccount = NullToBlank(.InventoryAssetAccountCode, "")

                            Else

                                stockItemCoBuyingAccount = NullToBlank(.PurchaseDetails.AccountCode, "")

                            End If
                            stockItemCoBuyingTax = .PurchaseDetails.TaxType
                        End If

                        If Not IsNothing(.TotalCostPool) Then line.TL_CostPrice = .TotalCostPool.Value
                        If Not IsNothing(.QuantityOnHand) Then line.TL_QtyInStock = .QuantityOnHand.Value

                        If Not SW_ReadProductDescriptionFromSpreadsheet Then
                            If Not IsNothing(.PurchaseDescription) Then
                                line.TLDesc = .PurchaseDescription
                            End If

                            ' For purchases the purchase description comes first. The general
                            ' description is used when that leaves the text blank or only spaces.
                            If Trim(line.TLDesc) = "" Then If Not IsNothing(.Description) Then line.TLDesc = .Description
                        End If

                    End With
                End If
            End If


            '*******************************SET UNIT PRICE TO ZERO IF RAN OF THE END
            'Mapped items are blank int he array ( default = -9999)

            If line.TLUnitPrice = -9999 Then line.TLUnitPrice = 0
            ' For a blank quantity, a price above 0 gives quantity 1 and anything else gives 0.
            ' For example, price 12.50 gives 1, while price -5 gives 0 and then becomes 1 in the
            ' next step because the price is not zero.
            If line.TLQty = -9999 Then
                If line.TLUnitPrice > 0 Then
                    line.TLQty = 1
                Else
                    line.TLQty = 0
                End If
            End If

            ' A line with a non-zero inclusive total or price never keeps quantity 0. For example,
            ' an inclusive total of 120 with price 0 and a blank quantity ends with quantity 1, so
            ' the amount is not multiplied away.
            If line.TLTotIncluOfTax <> 0 Or line.TLUnitPrice <> 0 Then
                If line.TLQty = 0 Then line.TLQty = 1
            End If
            '*******************************SET NOMINAL CODE
            'Mapped items are blank int he array ( default = -9999)
            '(Purchases account may not be shifted by Contact but in Header all sales transactions will have the same Nominal COdes)

            Dim contactPriorityNominalisSetting As String = ""

            If Not IsNothing(xeroOnLine.curDB.contact.rec) Then
                If transHeader.THTransType_IsSales Then
                    contactPriorityNominalisSetting = NullToBlank(xeroOnLine.curDB.contact.rec.SalesDefaultAccountCode, "")
                Else
                    contactPriorityNominalisSetting = NullToBlank(xeroOnLine.curDB.contact.rec.PurchasesDefaultAccountCode, "")
                End If
            End If
            ' Account priority is: the line's own account, then the contact's default for the
            ' transaction side, then the product's account, then the header default below. A
            ' contact default therefore wins over the product's account.
            If .TLAccCode = "" Then
                If contactPriorityNominalisSetting <> "" Then
                    .TLAccCode = contactPriorityNominalisSetting
                Else
                    .TLAccCode = stockItemCoBuyingAccount
                End If
            End If

            ''*********** STILL NO NOMINAL THEN SET TO NOMINAL DEFAULT

            If .TLAccCode = "" Then
                If transHeader.THTransType_IsSales Then
                    .TLAccCode = transHeader.THDefSalAcc
                Else
                    .TLAccCode = transHeader.THDefPurAcc
                End If
            End If

            Dim acTaxType As String = ""

            ' The account record's own tax type is passed to calculateTax as one of the candidate
            ' tax codes.
            If xeroOnLine.curDB.account.getRecByCode(.TLAccCode) Then
                acTaxType = NullToBlank(xeroOnLine.curDB.account.rec.TaxType, "")
            End If

            '*******************************SET TAX CODE
            Dim ContactTaxTypeStr As String = ""
            If Not IsNothing(xeroOnLine.curDB.contact.rec) Then
                If transHeader.THTransType_IsSales Then
                    ContactTaxTypeStr = NullToBlank(xeroOnLine.curDB.contact.rec.AccountsReceivableTaxType, "")
                Else
                    ContactTaxTypeStr = NullToBlank(xeroOnLine.curDB.contact.rec.AccountsPayableTaxType, "")
                End If
            End If
            ' The header's default tax code stands in for the contact tax type only when the
            ' contact has none, or when there is no contact.
            If transHeader.THDefTaxCode <> "" And ContactTaxTypeStr = "" Then
                ContactTaxTypeStr = transHeader.THDefTaxCode
            End If


            ' For types that support discounts, percent wins over value. For example, quantity 3
            ' at 10 with 10% gives 27; with a per-unit discount of 2 it gives 24. SC, PO, PI and
            ' PC ignore discounts, so the same line gives 30.
            If transHeader.THTransType_doesSupportDiscount Then
                If line.TLDiscPerc <> 0 Then
                    line.TL_LineAmount = line.TLQty * line.TLUnitPrice * ((100 - line.TLDiscPerc) / 100)
                Else
                    If line.TLDiscValue <> 0 Then
                        line.TL_LineAmount = line.TLQty * (line.TLUnitPrice - line.TLDiscValue)
                    Else
                        line.TL_LineAmount = line.TLQty * (line.TLUnitPrice)
                    End If
                End If
            Else
                line.TL_LineAmount = line.TLQty * (line.TLUnitPrice)
            End If

            ' The margin is worked out against the unit price and only when a cost is known. For
            ' example, price 10 with cost 6 gives 40.
            If line.TL_CostPrice <> 0 Then
                line.TL_Margin = ((line.TLUnitPrice - line.TL_CostPrice) / line.TLUnitPrice) * 100
            End If
            ' This suffix is added to calculateTax messages. It names the contact when there is
            ' one, otherwise it asks for the value in the template.
            Dim tmpMsg As String = " for NEW CONTACT please specify in import template"
            If Not IsNothing(xeroOnLine.curDB.contact.rec) Then
                tmpMsg = " for Contact " & xeroOnLine.curDB.contact.rec.getCodeAndName() & " set Contact defaults in Xero, or specify in import"
            End If

            ' calculateTax receives the line amount, manual tax, inclusive total and header tax
            ' type, plus candidate codes from the line, the account, the contact or header, and
            ' the product. It returns the code to post, display gross, nett and tax, and any error
            ' in DataErrorText.
            xeroOnLine.curDB.tax.calculateTax(line.TL_LineAmount, line.TLTaxManAmt, line.TLTotIncluOfTax, transHeader.THTaxType, line.TLTaxCode, line.TLTaxCodeToPost, line.TLDisplayGross, line.TLDisplayNett, line.TLDisplayTax, DataErrorText, tmpMsg, acTaxType, ContactTaxTypeStr, stockItemCoBuyingTax)
            If DataErrorText <> "" Then transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, DataErrorText)

            ' A given manual tax replaces the calculated display tax and marks the header. A blank
            ' one becomes 0, so 0 is what gets posted.
            If flg_TLTaxManAmt_IsMapped Then
                If line.TLTaxManAmt <> -9999 Then
                    line.TLDisplayTax = line.TLTaxManAmt
                    transHeader.TH_HasManualTaxContent = True
                    If UCase(transHeader.THTaxType) <> "EXCLUSIVE" Then
                        If duringAnImport = True Then
                            transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, "TaxType must be 'Exclusive' if Manual Tax is specified.")
                        End If
                    End If
                Else
                    line.TLTaxManAmt = 0
                End If

            End If
            ' Any taxed line turns on the tax breakdown in the summary.
            If line.TLDisplayTax <> 0 Then transHeader.TH_HasTaxContent = True

            ' The zero-price flag is raised when the quantity is not zero and the nett is zero.
            ' Import_HeaderLogic and the summary read it later.
            If line.TLQty <> 0 Then
                If line.TLDisplayNett = 0 Then
                    transHeader.TH_HasZeroSalesPrice = True
                End If
            End If


            'SET Tracking Code to Contacts if they aren't towards none. )
            tmpErr = ""
            tmpErr2 = ""
            ' The contact's tracking options for the transaction side are gathered here, to be
            ' used below as the last fallback.
            If Not IsNothing(xeroOnLine.curDB.contact.rec) Then

                If transHeader.THTransType_IsSales Then
                    tmpErr = xeroOnLine.curDB.contact.rec.getSalesTrackingCategory(1)
                    tmpErr2 = xeroOnLine.curDB.contact.rec.getSalesTrackingCategory(2)
                Else
                    tmpErr = xeroOnLine.curDB.contact.rec.getPurchaseTrackingCategory(1)
                    tmpErr2 = xeroOnLine.curDB.contact.rec.getPurchaseTrackingCategory(2)

                End If
            End If

            ' Tracking priority is the line value, then the header default, then the contact's
            ' option. A line with all three blank stays blank.
            If line.TLTracking1 = "" Then

                If transHeader.THTracking1 <> "" Then
                    line.TLTracking1 = transHeader.THTracking1
                Else
                    line.TLTracking1 = tmpErr
                End If

            End If
            If line.TLTracking2 = "" Then

                If transHeader.THTracking2 <> "" Then
                    line.TLTracking2 = transHeader.THTracking2
                Else
                    line.TLTracking2 = tmpErr2
                End If
            End If

            ' Missing required tracking is reported only during an import, and the error names the
            ' category.
            If SW_EnforceTracking1 Then
                If line.TLTracking1 = "" Then
                    If duringAnImport = True Then transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, "Please fill in Tracking:" & SW_TrackingCat1)
                End If
            End If

            If SW_EnforceTracking2 Then
                If line.TLTracking2 = "" Then
                    If duringAnImport = True Then transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, "Please fill in Tracking:" & SW_TrackingCat2)
                End If
            End If


            ' For a payment with no amount given, each line's gross is added to THPayAmt. For
            ' example, lines grossing 120 and 60 add 180 to the amount.
            If transHeader.SW_hasAPayment Then
                If Header_THPayAmtCol = 0 And CDbl(transHeaderMappings.GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THPayAmt)) = 0 Then transHeader.THPayAmt += line.TLDisplayGross
            End If

            If DataErrorText <> "" Then
                transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, DataErrorText)
            End If

        End With

        Import_LineLogic = True

    End Function

    ''' <summary>
    ''' Runs the header rules, appends the message lines, builds the HTML summary and asks the user,
    ''' then caches the transaction and posts it or leaves it waiting. It returns False when there
    ''' are no lines, a rule fails or the user cancels all. It returns True on CANCEL, and the
    ''' posting result on OK.
    ''' </summary>
    Public Function validateAndConfirm(ByRef TransactionStaus As zSage200TransactionStatus, EvaluationMsg As String) As Boolean
        ' Ticking "Don't ask again" for the current cell turns the summary off for the rest of
        ' this instance, because the field itself is set to False.
        If windowManager.frmSummaryDisplayIsDonShowAgain(templateStructControl.GetCurrentAlCell()) Then SW_displaySummary = False

        LastErrorPosition2 = "SaveTransaction stage 1"

        Dim PostToXero_Answer As String = ""

        Dim DidPostSucc As Boolean = False
        validateAndConfirm = False    'not saved yet

        Dim PostHeaderErrors As String = ""
        Dim rowCountTrans As Long = 1

        Dim hasNonNoTaxLine As Boolean = False
        ' With no lines, nothing is checked or cached and the result stays False.
        If TransactionStaus.Count_line > 0 Then

            Dim createOrUpdatetxt As String = ""
            Dim createOrUpdatetxtTitle As String = ""

            If Not Import_HeaderLogic(TransactionStaus, createOrUpdatetxt, createOrUpdatetxtTitle) Then
                Return False
            End If

            If transHeader.THTaxType <> "NOTAX" Then hasNonNoTaxLine = True


            LastErrorPosition2 = "SaveTransaction stage 2"


            ' Message texts are added as description-only lines with row 0, the top message before
            ' the imported lines and the bottom ones after. They are posted but never receive row
            ' feedback.
            If Not addLine(transHeader.THMessTop, True) Then
                Return False
            End If

            If Not addLine(transHeader.THMessBot1, False) Then
                Return False
            End If

            If Not addLine(transHeader.THMessBot2, False) Then
                Return False
            End If

            If IsNothing(transHeader.THTransDate) Then
                MsgBox("Transaction Date has not been specified!", MsgBoxStyle.Critical, ApplicationName)

                Return False
            End If

            '****************************************************************Display Errors per Row
            LastErrorPosition2 = "SaveTransaction stage 10"
            Dim DataErrorFinalTotal As String = ""

            ' Every summary uses the company's quantity and price display masks.
            Dim displaySummary_NominalAccount As ImportTransSummary = New ImportTransSummary("Nominal code", xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)
            Dim displaySummary_StockItem As ImportTransSummary = New ImportTransSummary("Stock item", xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)

            Dim displaySummary_Tracking1 As ImportTransSummary = New ImportTransSummary(SW_TrackingCat1, xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)
            Dim displaySummary_Tracking2 As ImportTransSummary = New ImportTransSummary(SW_TrackingCat2, xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)


            Dim displaySummary_TaxCoded As ImportTransSummarySingle = New ImportTransSummarySingle("Tax Breakdown", xeroOnLine.curDB.settings.rec.DP_StockQtyMask, xeroOnLine.curDB.settings.rec.DP_PriceMask)

            Dim totGross As Double = 0
            Dim totNett As Double = 0
            Dim totTax As Double = 0
            For Each kvp As KeyValuePair(Of Long, transLinesObj) In transLines

                With kvp.Value

                    ' Only lines with a non-zero gross reach the summaries and totals, so message
                    ' lines and zero lines are left out. Totals are collected only while the
                    ' summary is on.
                    If SW_displaySummary And .TLDisplayGross <> 0 Then

                        LastErrorPosition2 = "SaveTransaction stage 20 line " & CStr(rowCountTrans)
                        totNett += .TLDisplayNett
                        totTax += .TLDisplayTax
                        displaySummary_NominalAccount.AddItem(.TLAccCode & "<small>, " & xeroOnLine.curDB.account.getNameByCode(.TLAccCode) & "</small>", .TLQty, .TLDisplayNett, .TLDisplayTax, .TL_CostPrice, "")
                        LastErrorPosition2 = "SaveTransaction stage 30 line " & CStr(rowCountTrans)
                        Dim tmperrr As String = ""
                        If .RowErrorText <> "" Then
                            tmperrr = "<br><strong>ERROR: See row for error</strong></small>"
                        End If
                        If .TLItem = "" Then
                            displaySummary_StockItem.AddItem("None" & tmperrr, .TLQty, .TLDisplayNett, .TLDisplayTax, .TL_CostPrice, "")
                        Else
                            displaySummary_StockItem.AddItem(.TLItem & tmperrr, .TLQty, .TLDisplayNett, .TLDisplayTax, .TL_CostPrice, "")
                        End If
                        LastErrorPosition2 = "SaveTransaction stage 30 line " & CStr(rowCountTrans)
                        If .TLTracking1 = "" Then
                            displaySummary_Tracking1.AddItem("None", .TLQty, .TLDisplayNett, .TLDisplayTax, .TL_CostPrice, "")
                        Else
                            displaySummary_Tracking1.AddItem(.TLTracking1, .TLQty, .TLDisplayNett, .TLDisplayTax, .TL_CostPrice, "")
                        End If
                        If .TLTracking2 = "" Then
                            displaySummary_Tracking2.AddItem("None", .TLQty, .TLDisplayNett, .TLDisplayTax, .TL_CostPrice, "")
                        Else
                            displaySummary_Tracking2.AddItem(.TLTracking2, .TLQty, .TLDisplayNett, .TLDisplayTax, .TL_CostPrice, "")
                        End If

                        If .TLDisplayTax <> 0 Then

                            displaySummary_TaxCoded.AddItem(.TLTaxCode & "<small>, " & xeroOnLine.curDB.tax.getNameByCode(.TLTaxCode) & "</small>", .TLDisplayTax)
                        End If
                    End If

                    LastErrorPosition2 = "SaveTransaction stage 40 line " & CStr(rowCountTrans)
                    rowCountTrans += 1

                    ' Row errors are marked on the sheet whether or not the summary is shown.
                    ' Lines with row 0 are skipped.
                    If .RowErrorText <> "" Then
                        If .RowNumber > 0 Then
                            postFeedBackHelper.MarkAsError(.RowNumber, .RowErrorText, -1)
                            DataErrorFinalTotal &= "Line " & CStr(.RowNumber) & " : " & .RowErrorText & "<br>"
                        End If
                    End If

                End With
            Next kvp

            ' totGross starts at 0, so this sets gross to nett plus tax rounded to 2 places. For
            ' example, nett 100 with tax 20.004 gives 120.
            totGross += totNett + xeroOnLine.curDB.roundDp(totTax, 2)

            LastErrorPosition2 = "SaveTransaction stage 50"

            ' Any error collected during import puts the same header message into the summary, or
            ' stops the transaction when the summary is off.
            If transFunctions.lineErrors.GetErrorCount() > 0 Then PostHeaderErrors = "Lines have Errors shown first column"

            If SW_displaySummary Then
                Dim HtmlSummary As New HTMLSummary

                Dim SummaryOptions As zWindowManager.SummaryDisplayOptionsClass
                With HtmlSummary
                    LastErrorPosition2 = "SaveTransaction stage 60"
                    .StartSummary()
                    .AppendLine("<b>" & transHeader.THTransType_Name & "</b> posting into:<b>" & xeroOnLine.getCurrentOLEandCompanyName() & "</b> <small>(Changed in [Setup] window)</small>")

                    If PostHeaderErrors <> "" Then
                        .AppendLine("<strong>" & PostHeaderErrors & "</strong>")
                    End If
                    .AppendLine("")

                    If transHeader.THTransID <> "" Then
                        .AppendLine("<strong>UPDATE EXISTING TRANSACTION</strong>")

                    End If

                    If transHeader.THTransRef <> "" Then
                        .AppendLine("<strong>OVERWRITE Transaction '" & transHeader.THTransRef & "' if exists</strong>")
                    End If

                    If transHeader.TH_HasZeroSalesPrice Then
                        If SW_AllowZeroSalesPriceWithWarning Then

                            .AppendLine("<strong>Has lines with Zero Price</strong>")
                        End If
                    End If
                    .AppendLineWithTitle(createOrUpdatetxtTitle, createOrUpdatetxt)


                    .AppendLineWithTitle("Date:", Format(transHeader.THTransDate, "dd MMM yyyy"))
                    ' The 1/1/1900 marker means the date was never given, so it is not shown.
                    If transHeader.THDueDate <> #1/1/1900# Then .AppendLineWithTitle("Due:", Format(transHeader.THDueDate, "dd MMM yyyy"))
                    If transHeader.THExpctDate <> #1/1/1900# Then .AppendLineWithTitle("Expct:", Format(transHeader.THExpctDate, "dd MMM yyyy"))

                    .AppendLineWithTitle("Tax Type:", transHeader.THTaxType)

                    If transHeader.THCurCode <> "" Then
                        .AppendLineWithTitle("Currency:", xeroOnLine.curDB.currency.GetCodeAndNameByID(transHeader.THCurCode, False))
                    Else
                        ' Without a header currency, the contact's default currency is shown only
                        ' when it differs from the base currency, the same test
                        ' WelneNexactionToCache uses.
                        If Not IsNothing(xeroOnLine.curDB.contact.rec) Then


                            Dim tempCurrencyID As String = NullToBlank(xeroOnLine.curDB.contact.rec.DefaultCurrency, "")
                            If tempCurrencyID <> "" Then
                                If tempCurrencyID <> xeroOnLine.curDB.settings.rec.BaseCurrency Then
                                    .AppendLineWithTitle("Currency:", xeroOnLine.curDB.currency.GetCodeAndNameByCode(tempCurrencyID))

                                End If
                            End If
                        End If


                    End If

                    If transHeader.THNetDiscount <> 0 Then .AppendLineWithTitle("Net Discount:", transHeader.THNetDiscount)
                    .AppendLine("")
                    ' The payment amount is added to the totals line only when the transaction has
                    ' a payment.
                    If transHeader.SW_hasAPayment Then .AppendLine("Gross:<b>" & Format(totGross, xeroOnLine.curDB.settings.rec.DP_PriceMask) & " </b> Nett:<b>" & Format(totNett, xeroOnLine.curDB.settings.rec.DP_PriceMask) & " </b>  Tax:<b>" & Format(totTax, xeroOnLine.curDB.settings.rec.DP_PriceMask) & "</b>  Payment:<b>" & Format(transHeader.THPayAmt, xeroOnLine.curDB.settings.rec.DP_PriceMask) & "</b>") Else .AppendLine("Gross:<b>" & Format(totGross, xeroOnLine.curDB.settings.rec.DP_PriceMask) & " </b> Nett:<b>" & Format(totNett, xeroOnLine.curDB.settings.rec.DP_PriceMask) & " </b>  Tax:<b>" & Format(totTax, xeroOnLine.curDB.settings.rec.DP_PriceMask) & "</b>")
                    .AppendLine("")



                    If CBool(registration.ApplyEvalRestrictions()) Then .AppendLine("<strong>" & EvaluationMsg & "</strong>")

                    Dim paddingNumber As Integer = 37
                    If SW_ShowProductItem Then displaySummary_StockItem.GetSummaryTxt(HtmlSummary, False, SW_includeMarginAndCost, transHeader.THTransType_IsSales, paddingNumber)
                    If SW_ShowNominal Then displaySummary_NominalAccount.GetSummaryTxt(HtmlSummary, False, SW_includeMarginAndCost, transHeader.THTransType_IsSales, paddingNumber)
                    If SW_ShowTracking Then
                        If xeroOnLine.curDB.settings.rec.TrackingName1 <> "" Then
                            LastErrorPosition2 = "SaveTransaction stage 70"
                            .AppendLine("")
                            displaySummary_Tracking1.GetSummaryTxt(HtmlSummary, False, SW_includeMarginAndCost, transHeader.THTransType_IsSales, paddingNumber)
                        End If
                        If xeroOnLine.curDB.settings.rec.TrackingName2 <> "" Then
                            LastErrorPosition2 = "SaveTransaction stage 75"
                            .AppendLine("")
                            displaySummary_Tracking2.GetSummaryTxt(HtmlSummary, False, SW_includeMarginAndCost, transHeader.THTransType_IsSales, paddingNumber)
                        End If

                    End If
                    If transHeader.TH_HasTaxContent Then
                        .AppendLine("")
                        displaySummary_TaxCoded.GetSummaryTxt(HtmlSummary, "Tax Breakdown")
                        If transHeader.TH_HasManualTaxContent Then
                            .AppendLine("<strong>Has manually calculated TAX values</strong>")
                        End If
                    End If

                    .AppendLine("")

                    ' The calculation note is chosen by tax type. Types other than the three
                    ' listed get no note.
                    Select Case transHeader.THTaxType.ToUpper()

                        Case "INCLUSIVE"
                            If transHeader.THTransType_IsSales Then
                                .AppendLine("<b>INCLUSIVE TAX CALCULATION</b> Amounts are taken from column TLTotIncluOfTax, and tax from this amount.  If line has a Product Item then Xero will use the default price and calclate discount for any differance.")
                            Else
                                .AppendLine("<b>INCLUSIVE TAX CALCULATION</b> Amounts are taken from column TLTotIncluOfTax, and tax from this amount.")
                            End If


                        Case "NOTAX"
                            .AppendLine("<b>NO TAX CALCULATION</b> Amounts are taken from column ((TLUnitPrice - Discount) * TLQty).")


                        Case "EXCLUSIVE"
                            .AppendLine("<b>EXCLUSIVE TAX CALCULATION</b> Amounts are taken from column ((TLUnitPrice - Discount) * TLQty).  Then Tax Calculated, or overidden using tag TLTaxManAmt.")

                    End Select

                    .AppendLine("<br>If this <b>Conformation Window</b> is turned off, in [Setup], or <b>'Don't ask Again'</b> is ticked below then WelneNex will post " & maxCacheSize & " transactions at a time")

                    If DataErrorFinalTotal <> "" Then
                        .AppendLine("")
                        .AppendLine("<strong>Errors in lines:</strong>")
                        .AppendLine(DataErrorFinalTotal)

                    End If

                    Dim txtUsage As String = xeroOnLine.getAPIusageDetails("HTML_STATUS")
                    If txtUsage <> "" Then .AppendLine(txtUsage)
                    Dim txtProVerBottom As String = registration.profeaturesList.GetBottomRegText()
                    If txtProVerBottom <> "" Then .AppendLine(txtProVerBottom)

                    .AppendLine("<small><br><b><strong>WARNING:</strong></b> To ensure efficiency, WelneNex creates a large batch of updates to send to Xero.  If an error is reported, in the batch by Xero, WelneNex will mark failed lines.<br><br>" & "Be careful not to reimport all the batch again, thinking the rest have not been imported, else will result in a large number of unwanted duplicates.<br>" & "<b><strong>Please note:</strong></b> Every effort has been made to make sure this software posts the correct data, but due to it’s complexity and combination of uses, please verify the imported transactions for your specific use." & "<br><b>Also, Xero being an online accounting system, it may take a few seconds for the new data to appear on the ledgers.</b></small>")

                    .EndSummary()

                End With

                LastErrorPosition2 = "SaveTransaction stage 80"
                excelHelper.ActiveSheetSelectCellRef(templateStructure.WelneNex_DataStartRow, 1)
                windowManager.frmStatusTempHide()
                SummaryOptions = New zWindowManager.SummaryDisplayOptionsClass
                SummaryOptions.ErrorText = PostHeaderErrors
                ' The answer drives the outcome. Template developer notes are appended to the
                ' summary text when needed.
                PostToXero_Answer = windowManager.frmSummaryDisplay(templateStructControl.GetCurrentAlCell(), False, "Post " & transHeader.THTransType_Name & " Transaction Summary", HtmlSummary.GetText() & templateStructure.tagDefinitions.GetDevNotesIfNeedBe(), SummaryOptions)

                ' CANCELALL returns False. CANCEL returns True without caching this transaction.
                ' Any other answer shows the status window again and continues to the OK check, so
                ' only "OK" leads to caching.
                If PostToXero_Answer = "CANCELALL" Then
                    Return False
                ElseIf PostToXero_Answer = "CANCEL" Then
                    Return True
                Else
                    windowManager.frmStatusTempShowAgain()
                End If

            Else
                ' With the summary off, collected errors stop the transaction with a message, and
                ' the result stays False.
                If PostHeaderErrors <> "" Then MsgBox(PostHeaderErrors, MsgBoxStyle.Critical, "VALIDATION") : Exit Function
                PostToXero_Answer = "OK"

            End If
        End If

        LastErrorPosition2 = "SaveTransaction stage 90"
        If PostToXero_Answer = "OK" Then

            validateAndConfirm = True

            ' The transaction is always cached first. With the summary on, the whole cache is
            ' posted straight away, including anything cached earlier. With it off, the
            ' transaction waits for cacheProcess or a company-change flush.
            DidPostSucc = WelneNexactionToCache(TransactionStaus, SW_displaySummary)
            If Not DidPostSucc Then Return False
            If SW_displaySummary Then
                DidPostSucc = postCacheToXero(TransactionStaus, PostHeaderErrors)
            Else
                If transHeader.THTransID <> "" Then
                    If Not flg_shownWarnigUpdateRecords Then
                        If Not SW_silent Then
                            If MsgBox("You are about to update exisitng transaction without conformation (can be turned on in [Setup])" & vbCrLf & vbCrLf & "Are you sure?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ApplicationName) = MsgBoxResult.No Then
                                ' Answering No resets the transaction cache and returns False. The
                                ' flag stays unset, so the question is asked again next time.
                                xeroOnLine.curDB.transactions.cacheReset()
                                Return False
                            End If
                        End If
                        flg_shownWarnigUpdateRecords = True
                    End If
                Else
                    ' The new-transaction warning is also skipped when the current cell is on
                    ' dontShowAgainList.
                    If Not flg_shownWarnigAddRecords And dontShowAgainList.Contains(templateStructControl.GetCurrentAlCell()) = False Then
                        If Not SW_silent Then
                            If MsgBox("You are about to Import New transactions without conformation (can be turned on in [Setup])" & vbCrLf & vbCrLf & "Are you sure?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ApplicationName) = MsgBoxResult.No Then
                                xeroOnLine.curDB.transactions.cacheReset()
                                Return False
                            End If
                        End If
                        flg_shownWarnigAddRecords = True
                    End If

                End If


            End If

            LastErrorPosition2 = "SaveTransaction Finished"
            ' With the summary off, the result is whether the transaction was added to the cache,
            ' not whether it reached the service.
            validateAndConfirm = DidPostSucc

        End If
    End Function

    ''' <summary>
    ''' Posts the cache only when it holds more than maxCacheSize or when forceCommit is set. For
    ''' example, 20 waiting returns True without posting, while 26 waiting, or a forced call, posts
    ''' all of them and returns that result.
    ''' </summary>
    Public Function cacheProcess(TransactionStaus As zSage200TransactionStatus, DataErrorText As String, forceCommit As Boolean)
        If xeroOnLine.curDB.transactions.nomPosting.cacheGetSize() > maxCacheSize Or forceCommit Then
            Return postCacheToXero(TransactionStaus, DataErrorText)
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' When the contact lookup changed a contact, the contact cache is marked for refresh and
    ''' reloaded, so later reads see the new data.
    ''' </summary>
    Public Sub finishAnthingElse()
        If Not IsNothing(transHeader) Then
            If transHeader.THContactLookup.contactWasUpdated Then
                xeroOnLine.curDB.contact.forceCacheRefreshOnNextRead()
                xeroOnLine.curDB.contact.LoadRecsIfNeedBe(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends the whole cache in one call. On success, each clean transaction gets its number and ID
    ''' written back, its rows marked posted, and its email and note handled. A rejected one has its
    ''' rows marked as errors. If the call fails, every cached transaction is marked as an error and
    ''' a message is shown. The cache is reset in both cases, and the status counts are updated per
    ''' transaction.
    ''' </summary>
    Private Function postCacheToXero(ByRef TransactionStaus As zSage200TransactionStatus, ByRef DataErrorText As String) As Boolean
        Dim rowExcelLandingTrackTmp As Long = 0
        Dim cacheCount As Long = xeroOnLine.curDB.transactions.nomPosting.cacheGetSize()
        Dim msg2 As String = ""
        If cacheCount > 0 Then msg2 = "Positng " & cacheCount & " transactions to Xero"

        If xeroOnLine.curDB.transactions.transactionPosting.welneNexaction(DataErrorText, msg2) Then
            For Each transCacheClass As xeroTransactionPosting.postingCacheClass In xeroOnLine.curDB.transactions.transactionPosting.postingCache
                If transCacheClass.retErrorDesc = "" Then
                    For Each rowExcelTmp As Long In transCacheClass.rows
                        If rowExcelTmp > 0 Then
                            ' The counter advances only for sheet rows, so the first sheet row of
                            ' a transaction receives the reference and ID.
                            If rowExcelLandingTrackTmp = 0 Then
                                If Header_THTransRefColumnNo > 0 Then excelHelper.ActiveSheetSetCellTextRef(rowExcelTmp, Header_THTransRefColumnNo, transCacheClass.retInvoiceNumber)
                                If Header_THTransIDCol > 0 Then
                                    excelHelper.ActiveSheetSetCellTextRef(rowExcelTmp, Header_THTransIDCol, transCacheClass.ID)
                                Else
                                    ' Without a transaction ID column, the ID is written through
                                    ' transHeaderMappings to a header cell chosen by tag number.
                                    transHeaderMappings.WriteToCellValueByTagID(8024, transCacheClass.ID, False)
                                End If
                            End If
                            postFeedBackHelper.MarkAsPosted(rowExcelTmp, transCacheClass.retInvoiceNumber)

                            If TLCRCCol > 0 Then templateStructure.RowExtractCRCWrite(rowExcelTmp)
                            rowExcelLandingTrackTmp += 1
                        End If

                    Next

                    ' transRef ends up holding the number of the last successful transaction in
                    ' the batch, and the header cell shows that same number.
                    TransactionStaus.transRef = transCacheClass.retInvoiceNumber
                    transHeaderMappings.WriteToCellValueByTagID(8007, TransactionStaus.transRef, False)

                    ' The THTransRef header cell is written only when there is no per-row
                    ' reference column.
                    If Header_THTransRefColumnNo = 0 Then
                        If transHeaderMappings.IsHeaderTagIDMapped(tagDefinitionHeader.tagID.THTransRef) Then transHeaderMappings.WriteToCellValueByTagID(tagDefinitionHeader.tagID.THTransRef, TransactionStaus.transRef, False)
                    End If


                    If transCacheClass.sendEmailAfter Then
                        ' A failed email shows a message, but the transaction still counts as
                        ' added and its rows stay marked as posted.
                        If Not xeroOnLine.curDB.transactions.transactionPosting.sendEmail(transCacheClass.ID) Then MsgBox("Send e-mail: " & xeroOnLine.getLastErrorMessage(), MsgBoxStyle.Critical, ApplicationName)
                    End If
                    If transCacheClass.THAddNote <> "" Then xeroOnLine.curDB.transactions.transactionPosting.addNote(transCacheClass.ID, transCacheClass.THAddNote)
                    TransactionStaus.Count_Add += 1
                Else
                    For Each rowExcelTmp As Long In transCacheClass.rows
                        If rowExcelTmp > 0 Then

                            If rowExcelLandingTrackTmp = 0 Then
                                ' In a rejected transaction, the first row carries the service's
                                ' error text and the other rows are marked with a blank message.
                                postFeedBackHelper.MarkAsError(rowExcelTmp, transCacheClass.retErrorDesc, -1)
                            Else
                                postFeedBackHelper.MarkAsError(rowExcelTmp, "", 0)
                            End If
                            rowExcelLandingTrackTmp += 1

                        End If

                    Next
                    TransactionStaus.Count_Error += 1
                End If
                ' Resetting the counter per transaction means each one's first row gets its
                ' reference, ID or error.
                rowExcelLandingTrackTmp = 0
            Next
            xeroOnLine.curDB.transactions.transactionPosting.ResetAllCache()
            Return True
        Else
            ' A failed call is reported on every cached transaction's first row, with the same
            ' text, and adds one to Count_Error per transaction.
            Dim openErrorMessage As String = "Xero returned:" & DataErrorText

            For Each transCacheClass As xeroTransactionPosting.postingCacheClass In xeroOnLine.curDB.transactions.transactionPosting.postingCache

                rowExcelLandingTrackTmp = 0
                For Each rowExcelTmp As Long In transCacheClass.rows
                    If rowExcelTmp > 0 Then

                        If rowExcelLandingTrackTmp = 0 Then
                            postFeedBackHelper.MarkAsError(rowExcelTmp, openErrorMessage, 0)
                        Else
                            postFeedBackHelper.MarkAsError(rowExcelTmp, "", 0)
                        End If
                        rowExcelLandingTrackTmp += 1

                    End If

                Next

                TransactionStaus.Count_Error += 1

            Next
            MsgBox(openErrorMessage, MsgBoxStyle.Critical, ApplicationName)
            xeroOnLine.curDB.transactions.transactionPosting.ResetAllCache()
            Return False
        End If

    End Function
    ''' <summary>
    ''' Copies the header and lines into a posting object and adds it to the transaction cache under
    ''' the type code. A foreign currency needs the PRO feature. The contact is updated or created
    ''' here when the mode allows it. Returns False on a licence refusal, a failed contact update or
    ''' an exception while adding.
    ''' </summary>
    Public Function WelneNexactionToCache(ByRef TransactionStaus As zSage200TransactionStatus, postingSingleTransaction As Boolean) As Boolean
        LastErrorPosition2 = "WelneNexactionToChache stage 1"

        WelneNexactionToCache = True
        Dim rowCountTrans As Long = 1

        Dim transactionTmp As New xeroTransactionPosting.transactionHeaderClass

        Dim kvp As KeyValuePair(Of Long, transLinesObj)

        With transactionTmp
            ' The licence check covers a header currency other than base, and also a blank header
            ' whose contact uses another currency. In that second case the contact's currency is
            ' copied into the header, so it is posted.
            If transHeader.THCurCode <> "" Then
                If transHeader.THCurCode <> xeroOnLine.curDB.settings.rec.BaseCurrency Then
                    If Not registration.isProVersion("Transaction : Multi Currency", True) Then
                        MsgBox("Must be PRO version to post Multi Currency Transactions", MsgBoxStyle.Critical, ApplicationName)
                        WelneNexactionToCache = False
                        Exit Function
                    End If
                End If
            Else
                If Not IsNothing(xeroOnLine.curDB.contact.rec) Then
                    Dim tempCurrencyID As String = NullToBlank(xeroOnLine.curDB.contact.rec.DefaultCurrency, "")
                    If tempCurrencyID <> "" Then
                        If tempCurrencyID <> xeroOnLine.curDB.settings.rec.BaseCurrency Then
                            If Not registration.isProVersion("Transaction : Multi Currency", True) Then
                                MsgBox("Must be PRO version to post Multi Currency Transactions", MsgBoxStyle.Critical, ApplicationName)
                                WelneNexactionToCache = False
                                Exit Function
                            End If
                        End If
                        If tempCurrencyID <> xeroOnLine.curDB.settings.rec.BaseCurrency Then
                            transHeader.THCurCode = tempCurrencyID
                        End If
                    End If
                End If
            End If

            If Header_THContactUpdateMode > 1 Then
                ' Contact changes happen here, just before caching. Creation is allowed only in
                ' mode 3, and postingSingleTransaction is passed on to UpdateOrCreateContact.
                If Not transHeader.THContactLookup.UpdateOrCreateContact(transHeader, (Header_THContactUpdateMode >= 3), SW_ContactSearchMode, postingSingleTransaction) Then
                    Return False
                End If
            End If


            ' Header values are copied one by one onto the posting object. Flags used only for
            ' display are not copied, apart from TH_HasManualTaxContent.
            .THContactID = transHeader.THContactID
            .THTransDate = transHeader.THTransDate
            .THDueDate = transHeader.THDueDate
            .THExpctDate = transHeader.THExpctDate
            .THTaxType = transHeader.THTaxType


            .THTransRef = transHeader.THTransRef
            .THRef = transHeader.THRef


            .THCurrency = transHeader.THCurCode
            .THExchRate = transHeader.THExchRate
            .THDocTheme = transHeader.THDocTheme
            .THStatus = transHeader.THStatus
            .THNetDiscount = transHeader.THNetDiscount

            .THPoAttenTo = transHeader.THPoAttenTo

            .THPoInst = transHeader.THPoInst
            .THPoPhone = transHeader.THPoPhone
            .ThPoAdd = transHeader.THPoAdd

            .THPayRef = transHeader.THPayRef
            .THPayAmt = transHeader.THPayAmt
            .THPayBank = transHeader.THPayBank
            .THPayIsRec = transHeader.THPayIsRec

            .THAddNote = transHeader.THAddNote
            .THSentEmail = transHeader.THSent
            .THSendEmail = transHeader.THSendEmail
            .THAddNote = transHeader.THAddNote


            .TH_HasManualTaxContent = transHeader.TH_HasManualTaxContent
            .THTransID = transHeader.THTransID
        End With

        For Each kvp In transLines

            LastErrorPosition2 = "WelneNexactionToChache stage 10 line " & CStr(rowCountTrans)

            Dim lineTmp As New xeroTransactionPosting.LineClass
            Dim valueTmpArray As transLinesObj = kvp.Value

            LastErrorPosition2 = "WelneNexactionToChache stage 10 line " & CStr(rowCountTrans) & " set gl and Desc"
            lineTmp.TLQty = valueTmpArray.TLQty
            lineTmp.TLItem = valueTmpArray.TLItem
            lineTmp.TLDesc = valueTmpArray.TLDesc
            lineTmp.TLAccCode = valueTmpArray.TLAccCode


            lineTmp.TLUnitPrice = valueTmpArray.TLUnitPrice
            lineTmp.TLTaxManAmt = valueTmpArray.TLTaxManAmt

            lineTmp.TLDiscValue = valueTmpArray.TLDiscValue
            lineTmp.TLDiscPerc = valueTmpArray.TLDiscPerc

            ' For inclusive tax, the line posts the TLTotIncluOfTax value when that column is
            ' tagged, otherwise the computed line amount, with the display tax as the calculated
            ' tax. Other tax types leave these two fields unset.
            Select Case transactionTmp.THTaxType.ToUpper()

                Case "INCLUSIVE"

                    If Header_TLTotIncluOfTaxCol > 0 Then
                        lineTmp.TLTotIncluOfTax = valueTmpArray.TLTotIncluOfTax
                        lineTmp.TLTotCalcForInclusiveTax = valueTmpArray.TLDisplayTax
                    Else
                        lineTmp.TLTotIncluOfTax = valueTmpArray.TL_LineAmount
                        lineTmp.TLTotCalcForInclusiveTax = valueTmpArray.TLDisplayTax
                    End If

            End Select


            lineTmp.TLTaxCode = valueTmpArray.TLTaxCode
            ' The category names go on every line next to the option values, so each line is
            ' complete on its own.
            lineTmp.TLTrackingCat1 = SW_TrackingCat1
            lineTmp.TLTrackingCat2 = SW_TrackingCat2
            lineTmp.TLTracking1 = valueTmpArray.TLTracking1
            lineTmp.TLTracking2 = valueTmpArray.TLTracking2

            ' The row number goes with the line, so postCacheToXero can mark the sheet rows after
            ' posting.
            lineTmp.rowNumber = valueTmpArray.RowNumber

            transactionTmp.Lines.Add(lineTmp)
            rowCountTrans += 1

        Next

        Try
            LastErrorPosition2 = "WelneNexactionToChache Add to Cahche"

            Dim TransErrorText As String = ""
            ' An exception while adding shows a message and returns False. Otherwise the function
            ' keeps the True it set at the start.
            xeroOnLine.curDB.transactions.transactionPosting.Add(transHeader.THTransType_code, transactionTmp, TransErrorText)
        Catch excp As Exception
            MsgBox("WelneNexactionToChache: Transaction Posting Failed" & vbCrLf & "Error:" & excp.Message, MsgBoxStyle.OkOnly, ApplicationName)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Adds a description-only line, leaving the row number at 0. A top line goes before all
    ''' existing lines, with a key below theirs; others take the next key. Blank text adds nothing.
    ''' It returns True in every case.
    ''' </summary>
    Public Function addLine(txt As String, topLine As Boolean) As Boolean

        LastErrorPosition2 = "addLine stage 1"

        If txt <> "" Then

            Dim lineNew As New transLinesObj
            With lineNew
                .TLDesc = txt
            End With
            If topLine Then
                Dim existingLines As New List(Of KeyValuePair(Of Long, transLinesObj))(transLines)
                Dim topKey As Long = transLineCount
                For Each kvpTmp As KeyValuePair(Of Long, transLinesObj) In existingLines
                    If kvpTmp.Key <= topKey Then topKey = kvpTmp.Key - 1
                Next
                transLines.Clear()
                transLines.Add(topKey, lineNew)
                For Each kvpTmp As KeyValuePair(Of Long, transLinesObj) In existingLines
                    transLines.Add(kvpTmp.Key, kvpTmp.Value)
                Next
            Else
                transLineCount += 1
                transLines.Add(transLineCount, lineNew)
            End If

        End If
        addLine = True
    End Function
    ''' <summary>
    ''' Puts a cell value onto a header tag. It returns False for Nothing or blank text and True
    ''' otherwise. With no error text, the value goes straight to OverideHeaderValue. With error
    ''' text, dates, integers and doubles are converted first, and a date that fails validation is
    ''' recorded as a row error naming the column.
    ''' </summary>
    Public Function mapOverideHeader(CellValue As String, line As transLinesObj, tag As zTag, Optional ErrorTextIfNotSpecifield As String = "", Optional addToExistingValue As Boolean = False) As Boolean
        If Not IsNothing(CellValue) Then
            If CellValue <> "" Then
                mapOverideHeader = True

                If ErrorTextIfNotSpecifield = "" Then

                    transHeaderMappings.OverideHeaderValue(CellValue, tag.TagID, addToExistingValue)

                Else
                    Select Case tag.DataTypeID
                        Case dataType.tDate
                            ' CDate, CInt and CDbl raise an exception on text they cannot convert.
                            ' CInt rounds halves to even, so "12.5" becomes 12 and "13.5" becomes
                            ' 14.
                            CellValue = CDate(CellValue)
                            If Not transFunctions.ValidateDate(ErrorTextIfNotSpecifield, CDate(CellValue)) Then
                                transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, "Cannot convert Date in column " & tag.ExcelColumnLetter)
                            Else
                                transHeaderMappings.OverideHeaderValue(CellValue, tag.TagID, False)
                            End If

                        Case dataType.tInteger
                            CellValue = CInt(CellValue)
                            Dim numTmp As Double = CellValue
                            If ConvertStringToDouble(CellValue) = 0 And CDbl(CellValue) <> numTmp Then
                                transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, "Cannot convert Integer in column " & tag.ExcelColumnLetter)
                            Else
                                transHeaderMappings.OverideHeaderValue(CellValue, tag.TagID, addToExistingValue)
                            End If

                        Case dataType.tDouble, dataType.tCurrency
                            CellValue = CDbl(CellValue)
                            Dim numTmp As Double = CellValue
                            If ConvertStringToDouble(CellValue) = 0 And CDbl(CellValue) <> numTmp Then
                                transFunctions.lineErrors.Add(line.RowNumber, line.RowErrorText, "Cannot convert Double in column " & tag.ExcelColumnLetter)
                            Else
                                transHeaderMappings.OverideHeaderValue(CellValue, tag.TagID, addToExistingValue)
                            End If

                    End Select
                End If
            Else
                mapOverideHeader = False
            End If
        Else
            mapOverideHeader = False
        End If

    End Function
    ''' <summary>
    ''' Header values for one transaction, filled from the header cells and then row overrides, and
    ''' copied field by field into the posting object.
    ''' </summary>
    Public Class transHeaderObj
        Public THTransType As String = ""
        Public THContact As String = ""
        Public THContactID As String = ""
        ''' <summary>
        ''' Holds DateTime's minimum value until ImportHeaderValues sets a real date or today.
        ''' </summary>
        Public THTransDate As DateTime = Nothing
        ''' <summary>
        ''' 1/1/1900 marks a date that was never given. The summary hides it, and Import_HeaderLogic
        ''' treats any due date before 2000 as unset.
        ''' </summary>
        Public THDueDate As DateTime = #1/1/1900#
        Public THExpctDate As DateTime = #1/1/1900#

        Public THTransRef As String = ""
        Public THRef As String = ""
        ''' <summary>
        ''' The declared default is replaced in ImportHeaderValues by the setting, or by "Exclusive"
        ''' when the setting is blank.
        ''' </summary>
        Public THTaxType As String = "Exclusive"

        Public THDefTaxCode As String = ""

        ''' <summary>
        ''' DRAFT is kept whenever neither the header nor a row gives a status.
        ''' </summary>
        Public THStatus As String = "DRAFT"
        Public THCurCode As String = ""

        Public THExchRate As Double = 0
        Public THDefSalAcc As String = ""
        Public THDefPurAcc As String = ""

        Public THNetDiscount As Double = 0
        Public THDocTheme As String = ""

        Public THPoInst As String = ""
        Public THPoPhone As String = ""
        Public THPoAdd As String = ""
        Public THPoAttenTo As String = ""

        Public THPayAmt As Double = 0
        Public THPayRef As String = ""
        Public THPayBank As String = ""
        Public THPayIsRec As Boolean = False
        ''' <summary>
        ''' Set when a payment amount or reference is given. It turns on the bank and status checks
        ''' and the gross accumulation into THPayAmt.
        ''' </summary>
        Public SW_hasAPayment As Boolean = False

        Public THQuTitle As String = ""
        Public THQuSummary As String = ""
        Public THQuTerms As String = ""

        Public THAttch1 As String = ""
        Public THAttch2 As String = ""
        Public THAttch3 As String = ""
        Public THAttch4 As String = ""
        Public THSendEmail As Boolean = False
        Public THSent As Boolean = False

        Public THAddNote As String = ""

        Public THMessTop As String = ""
        Public THMessBot1 As String = ""
        Public THMessBot2 As String = ""

        Public THTracking1 As String = ""
        Public THTracking2 As String = ""

        Public THTransID As String = ""

        ''' <summary>
        ''' The name, code and type flags are set by validateType. The name "#INVALID" marks an
        ''' unknown type.
        ''' </summary>
        Public THTransType_Name As String = ""
        Public THTransType_code As String = ""

        Public THTransType_IsOrder As Boolean = False
        Public THTransType_IsSales As Boolean = False
        Public THTransType_IsQuote As Boolean = False
        Public THTransType_IsCredit As Boolean = False
        Public THTransType_doesSupportDiscount As Boolean = False

        ''' <summary>
        ''' Set during line logic and read by the header rules, the summary and posting.
        ''' </summary>
        Public TH_HasTaxContent As Boolean = False
        Public TH_HasManualTaxContent As Boolean = False
        Public TH_HasZeroSalesPrice As Boolean = False

        ''' <summary>
        ''' Created fresh by StartTransaction. It carries the contact state, including
        ''' contactWasUpdated, which finishAnthingElse checks.
        ''' </summary>
        Public THContactLookup As xeroTransContactUpdateCreate
        Public CoID As String = ""
        Public CoName As String = ""
        Public CoAccountNum As String = ""
        Public CoContactNum As String = ""

        Public CoAttentionTo As String = ""

        ''' <summary>
        ''' Upper-cases the type, passes it through ExtractCodeIfNeedBe with a comma, then maps it
        ''' to a name and flags. For example, "si" becomes SI, Sales Invoice, with the sales and
        ''' discount flags set. An unknown code returns False with the list of accepted codes.
        ''' </summary>
        Public Function validateType(ByRef DataErrorText As String) As Boolean
            THTransType = THTransType.ToUpper()
            Call Tools.Text.ExtractCodeIfNeedBe(THTransType, ",")

            THTransType_code = THTransType
            THTransType_Name = "#INVALID"
            THTransType_IsOrder = False
            THTransType_IsSales = False
            THTransType_IsQuote = False
            THTransType_IsCredit = False
            THTransType_doesSupportDiscount = False
            Select Case THTransType_code

                Case "SQ"
                    THTransType_Name = "Sales Quote"
                    THTransType_IsSales = True
                    THTransType_doesSupportDiscount = True
                    THTransType_IsQuote = True
                Case "SI"
                    THTransType_Name = "Sales Invoice"
                    THTransType_IsSales = True
                    THTransType_doesSupportDiscount = True
                Case "SC"
                    ' Sales credits leave discount support off, so their line amounts ignore any
                    ' discount.
                    THTransType_Name = "Sales Credit"
                    THTransType_IsSales = True
                    THTransType_IsCredit = True

                Case "PO"
                    THTransType_Name = "Purchase Order"
                    THTransType_IsOrder = True

                Case "PI"
                    THTransType_Name = "Purchase Invoice"

                Case "PC"
                    THTransType_Name = "Purchase Credit"
                    THTransType_IsCredit = True

                Case Else
                    DataErrorText = "Transaction Type should be SQ,Sales Quote,SI,Sales Invoice,SC,Sales Credit,PO,Purchase Order,PI,Purchase Invoice,PC,Purchase Credit"

            End Select

            Return Not THTransType_Name = "#INVALID"
        End Function
        ''' <summary>
        ''' Checks the status against the rules for the type, so validateType must have run first to
        ''' set THTransType_IsQuote. Quotes also accept SENT, DECLINED and ACCEPTED. Other types
        ''' accept only DRAFT, SUBMITTED and AUTHORISED. The status is expected to be upper-case
        ''' already.
        ''' </summary>
        Public Function validateStatus(ByRef DataErrorText As Object) As Boolean

            If THTransType_IsQuote Then
                If THStatus <> "DRAFT" And THStatus <> "SUBMITTED" And THStatus <> "AUTHORISED" And THStatus <> "SENT" And THStatus <> "DECLINED" And THStatus <> "ACCEPTED" Then
                    DataErrorText = "THStatus should be either DRAFT,DECLINED,ACCEPTED,SENT or POSTED for a Quote"
                    Return False
                End If
            Else
                If THStatus <> "DRAFT" And THStatus <> "SUBMITTED" And THStatus <> "AUTHORISED" Then
                    DataErrorText = "THStatus should be either DRAFT or POSTED"
                    Return False
                End If
            End If
            Return True
        End Function

    End Class
    ''' <summary>
    ''' One transaction line. It is filled from the row in Import_Line, given defaults and amounts
    ''' in Import_LineLogic, and copied into a posting line.
    ''' </summary>
    Public Class transLinesObj
        Public TLItem As String = ""
        Public TLDesc As String = ""

        ''' <summary>
        ''' A cell left blank holds -9999 when read, and Import_LineLogic turns that into a default
        ''' value.
        ''' </summary>
        Public TLQty As Double = 0
        Public TLUnitPrice As Double = 0
        ''' <summary>
        ''' The quantity times price, after discount when the type supports it. It is passed to
        ''' calculateTax and posted for inclusive lines when no inclusive-total column is tagged.
        ''' </summary>
        Public TL_LineAmount As Double = 0
        Public TL_CostPrice As Double = 0
        Public TL_Margin As Double = 0
        Public TL_QtyInStock As Double = 0

        Public TLTaxCode As String = ""
        ''' <summary>
        ''' Filled by calculateTax. The posted line carries TLTaxCode instead.
        ''' </summary>
        Public TLTaxCodeToPost As String = ""
        Public TLTaxManAmt As Double = 0
        Public TLTotIncluOfTax As Double = 0

        Public TLAccCode As String = ""

        Public TLTracking1 As String = ""
        Public TLTracking2 As String = ""

        Public TLDiscValue As Double = 0
        Public TLDiscPerc As Double = 0

        ''' <summary>
        ''' Display values from calculateTax. The gross decides whether a line enters the summary
        ''' and adds to a payment amount. The tax may be replaced by a manual amount.
        ''' </summary>
        Public TLDisplayGross As Double = 0
        Public TLDisplayNett As Double = 0
        Public TLDisplayTax As Double = 0

        ''' <summary>
        ''' Stays 0 for message lines added by addLine. Row marking and feedback skip row numbers of
        ''' 0 or below.
        ''' </summary>
        Public RowNumber As Integer = 0
        Public RowErrorText As String = ""
    End Class

End Class
