Imports TelviVex

Partial Public Class xeroLookupClass
    Inherits zLookupCommonCode
    'NOTE StringPair =  CODE then comma then NAME, no comma for simple pair
    ' if pairCodeOnly then we just need to return the XeroCode only - otherwise we need xeroCode + Name
    ' the drop list saves XeroCode with Name, so therefore we now need to read both values in

    Public Function openCompanyAndReg(CompanyCode) As Boolean
        ' Returns True only when the connection for CompanyCode is open and the lookup
        ' registration check passes. Every lookup branch calls this first and gives up quietly on
        ' False, because both callees show their own message.
        openCompanyAndReg = False
        If templateStructControl.connectToAccountsIfNeedBe(CompanyCode, False) = True Then
            If registration.IsRegisteredLookup() Then
                openCompanyAndReg = True
            Else
                'not registered msg already shown
            End If
        Else
            'wasnt connected to xero - error msg done and starts with IF
        End If
    End Function

    ''' <summary>
    ''' Called by NEW spreadsheetLookupDecideFromVBA
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="col"></param>
    ''' <param name="TagNameCellTxt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DoLookupOnTag(row As Long, col As Long, TagNameCellTxt As String, Optional ReturnComma As Boolean = False, Optional doingHeadering As Boolean = False) As Boolean
        ' The company code is read from the row itself. In a multi-company template each line can
        ' therefore search a different company's cached lists, and the code also prefixes every
        ' list caption below, e.g. "ABC : Tax codes".
        Dim CompanyCode As String = templateStructControl.GetMultiCompanyCode(row)
        ' LastErrorPosition2 is a breadcrumb updated at each stage, so an error report can tell
        ' how far the lookup got. Stages 30 and 40 also append the lookup kind.
        LastErrorPosition2 = "DoLookupOnTag stage 1"
        Dim toreturn1 As String = ""
        DoLookupOnTag = False
        Dim optionName As New zTagNameOption
        ' zTagNameOption reduces the raw tag cell text to its tag name (index 0), which keys the
        ' tag definition. If no tag has that name, tagObj is Nothing and the whole lookup is
        ' skipped, leaving the result False.
        Dim LookupField As String = optionName.getTagName(TagNameCellTxt, 0)
        Dim tagObj As zTag = templateStructure.tagDefinitions.GetTagByName(LookupField, False)

        Dim isLineOne As Boolean = False
        ' isLineOne is true only when the lookup is on row 2, and it is only passed on to
        ' SearchForAddress.
        If row = 2 Then isLineOne = True

        ' All work below needs a known tag; with an unknown tag the function returns False but
        ' still shows any pending connection error at the end.
        If IsNothing(tagObj) = False Then
            'values should be preloaded
            Dim ConversionList As String = tagObj.ConversionList
            LastErrorPosition2 = "DoLookupOnTag stage 10"
            ' Both the displayed text and the formula are read. A cell whose formula starts with
            ' "=" is computed rather than typed, and an empty cell has nothing to match. Either
            ' case jumps to skipLookup and returns False without touching associated columns.
            Dim strTextTyped As String = excelHelper.ActiveSheetGetCellTextByRef(row, col)
            Dim formula2 As String = excelHelper.ActiveSheetGetCellFormulaByRef(row, col)
            If Left(formula2, 1) = "=" Or strTextTyped = "" Then GoTo skipLookup
            Dim taxFilter As xeroTaxCode.tax_FilterType
            ' An empty conversion list means the tag has no lookup of its own. toreturn1 then
            ' stays "", and only the associated-value step below can still report a change.
            If ConversionList <> "" Then
                ' The trailing comma ends the last field the same way as the others, so the field
                ' extraction below also works on a list with one field.
                ConversionList = ConversionList & ","
                Select Case tagObj.ConID
                    Case zTag.conversionType.Lookup, zTag.conversionType.LookupBlank
                        LastErrorPosition2 = "DoLookupOnTag stage 20"
                        ' As used here, each ExtractCode call with True returns the next comma
                        ' field of ConversionList. For "Tax codes,TAXCODEALL," NameOfLookup
                        ' becomes "Tax codes" and LookupFieldWhole "TAXCODEALL", upper-cased so
                        ' the case labels match whatever case the template used.
                        Dim NameOfLookup As String = Tools.Text.ExtractCode(ConversionList, True, ",")
                        Dim LookupFieldWhole As String = UCase(Tools.Text.ExtractCode(ConversionList, True, ","))
                        LastErrorPosition2 = "DoLookupOnTag stage 30" & LookupFieldWhole
                        ' Every branch follows one pattern: open and check the company, search the
                        ' cached list with the typed text under the caption "company : name", or
                        ' jump to skipLookup if the company cannot be opened. A lookup kind with
                        ' no matching case leaves toreturn1 empty.
                        Select Case LookupFieldWhole
                            Case "TAXCODE-NOM_TLACC"
                                Dim NominalCode As String
                                If openCompanyAndReg(CompanyCode) = True Then
                                    ' The tax filter comes from the account already on this row,
                                    ' in the column mapped to tag 11. If that tag has no column
                                    ' (0), no search runs and toreturn1 stays empty.
                                    Dim OtherAccCol As Long = templateStructure.tagDefinitions.GetTagByID(11).ExcelColumnNo
                                    If OtherAccCol > 0 Then
                                        NominalCode = excelHelper.ActiveSheetGetCellTextByRef(row, OtherAccCol)
                                        Tools.Text.ExtractCodeIfNeedBe(NominalCode, ",")
                                        ' getRecByCode loads the found account into account.rec,
                                        ' and its tax filter then limits the tax codes offered. An
                                        ' account code that is not in the cache falls back to
                                        ' listing every tax code.
                                        If xeroOnLine.curDB.account.getRecByCode(NominalCode) Then  'retreives account
                                            'TLACC set - retreive account which should always be there - 
                                            toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, xeroOnLine.curDB.account.rec.getTaxFilter, True, CompanyCode & " : " & NameOfLookup)

                                        Else
                                            toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, xeroTaxCode.tax_FilterType.none, True, CompanyCode & " : " & NameOfLookup)
                                        End If

                                    End If
                                Else
                                    GoTo skipLookup
                                End If
                            Case "TAXCODE-NOM_THACC"
                                Dim NominalCode As String
                                If openCompanyAndReg(CompanyCode) = True Then
                                    ' The header is reloaded first, so the account read from
                                    ' header tag 108 reflects the sheet as it is now rather than
                                    ' an earlier load.
                                    transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
                                    NominalCode = transHeaderMappings.GetHeaderCellValueStringDirectByTagID(108, False)
                                    Tools.Text.ExtractCodeIfNeedBe(NominalCode, ",")
                                    If xeroOnLine.curDB.account.getRecByCode(NominalCode) Then  'retreives account
                                        'THACC set - retreive account which should always be there - 
                                        toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, xeroOnLine.curDB.account.rec.getTaxFilter, True, CompanyCode & " : " & NameOfLookup)

                                    Else
                                        toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, xeroTaxCode.tax_FilterType.none, True, CompanyCode & " : " & NameOfLookup)
                                    End If
                                Else
                                    GoTo skipLookup
                                End If
                            ' Both the line and header default tax code lookups choose between
                            ' sales and purchase tax codes from the transaction type and the
                            ' line's other account.
                            Case "TAXCODE-TRANS_TLTAXCODE", "TAXCODE-TRANS_THDEFTAXCODE"
                                'coming from a transaction? 
                                Dim transTyp As String
                                Dim PurchType As Boolean
                                Dim taxCodeSet As Boolean
                                Dim OtherAccCol As Long
                                Dim OtherAccCode As String, OtherAccName As String

                                If openCompanyAndReg(CompanyCode) = True Then
                                    transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
                                    ' The transaction type comes from the line, from a row above
                                    ' it, or else from the header. PurchType is true when the type
                                    ' starts with "P".
                                    transTyp = getFromHeaderOrLine_THTransType(row)
                                    PurchType = transTyp.StartsWith("P")
                                    taxCodeSet = False
                                    ' The account in the column for tag 31 can override the type's
                                    ' side. On a purchase, an account that validates as revenue
                                    ' switches to sales tax codes. On a sale, an account that
                                    ' validates as expense switches to purchase tax codes. Any
                                    ' other account that is found keeps the type's own side.
                                    OtherAccCol = templateStructure.tagDefinitions.GetTagByID(31).ExcelColumnNo
                                    If OtherAccCol > 0 Then
                                        OtherAccCode = excelHelper.ActiveSheetGetCellTextByRef(row, OtherAccCol)
                                        OtherAccName = ""
                                        Tools.Text.ExtractCodeIfNeedBe(OtherAccCode, ",")
                                        If xeroOnLine.curDB.account.getRecByCode(OtherAccCode) Then  'retreives account
                                            If PurchType Then
                                                If xeroOnLine.curDB.account.validate(OtherAccCode, xeroAccountCached.account_FilterType.revenue, OtherAccName, False, "") Then
                                                    taxFilter = xeroTaxCode.tax_FilterType.sales
                                                    taxCodeSet = True
                                                Else
                                                    taxFilter = xeroTaxCode.tax_FilterType.purch
                                                    taxCodeSet = True
                                                End If
                                            Else
                                                If xeroOnLine.curDB.account.validate(OtherAccCode, xeroAccountCached.account_FilterType.expense, OtherAccName, False, "") Then
                                                    taxFilter = xeroTaxCode.tax_FilterType.purch
                                                    taxCodeSet = True
                                                Else
                                                    taxFilter = xeroTaxCode.tax_FilterType.sales
                                                    taxCodeSet = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' taxCodeSet stays False when tag 31 has no column or its
                                    ' account code is not cached, so the filter then follows the
                                    ' type alone: e.g. type "PI" gives purchase tax codes and "SI"
                                    ' gives sales tax codes.
                                    If taxCodeSet = False Then
                                        If PurchType Then
                                            taxFilter = xeroTaxCode.tax_FilterType.purch
                                        Else
                                            taxFilter = xeroTaxCode.tax_FilterType.sales
                                        End If
                                    End If
                                    toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, taxFilter, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            ' The fixed tax lookups ignore the row entirely and differ only in the
                            ' filter: none, sales or purchase.
                            Case "TAXCODEALL"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, xeroTaxCode.tax_FilterType.none, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "TAXCODESALES"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, xeroTaxCode.tax_FilterType.sales, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "TAXCODEPURCH"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.tax.SearchForTyedSoFarWithFilter(strTextTyped, xeroTaxCode.tax_FilterType.purch, True, CompanyCode & " : " & NameOfLookup)   'load purch only 
                                Else
                                    GoTo skipLookup
                                End If
                            ' The header is reloaded and the transaction type read, but every
                            ' account is offered, the same as ACCCODEALL.
                            Case "ACCCODE-TRANS_TLACCCODE"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
                                    Dim transTyp As String
                                    transTyp = getFromHeaderOrLine_THTransType(row)
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.none, True, CompanyCode & " : " & NameOfLookup, "")   '' load all
                                Else
                                    GoTo skipLookup
                                End If
                            ' The account lookups from here to ACCCODEASSET differ only in the
                            ' account filter passed to the cached search.
                            Case "ACCCODEALL"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.none, True, CompanyCode & " : " & NameOfLookup, "")   '' load all
                                Else
                                    GoTo skipLookup
                                End If
                            Case "ACCCODEEXPENSE"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.expense, True, CompanyCode & " : " & NameOfLookup, "")
                                Else
                                    GoTo skipLookup
                                End If
                            Case "ACCCODEREVENUE"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.revenue, True, CompanyCode & " : " & NameOfLookup, "")
                                Else
                                    GoTo skipLookup
                                End If
                            Case "ACCCODEBANK"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.bank, True, CompanyCode & " : " & NameOfLookup, "")     ' also works for receipts, spends
                                Else
                                    GoTo skipLookup
                                End If

                            Case "ACCCODEPAYMENT"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.payment, True, CompanyCode & " : " & NameOfLookup, "")     ' also works for receipts, spends
                                Else
                                    GoTo skipLookup
                                End If
                            Case "ACCCODELIAB"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.liab, True, CompanyCode & " : " & NameOfLookup, "")
                                Else
                                    GoTo skipLookup
                                End If
                            Case "ACCCODEASSET"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.asst, True, CompanyCode & " : " & NameOfLookup, "")
                                Else
                                    GoTo skipLookup
                                End If
                            Case "ACCCODE"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    ' For a plain ACCCODE lookup, whatever remains of the
                                    ' conversion list after the two extracted fields is passed as
                                    ' the last search argument, with its commas removed. The other
                                    ' account branches pass "".
                                    toreturn1 = xeroOnLine.curDB.account.SearchForTyedSoFarWithFilter(strTextTyped, xeroAccountCached.account_FilterType.none, True, CompanyCode & " : " & NameOfLookup, ConversionList.Replace(",", ""))
                                Else
                                    GoTo skipLookup
                                End If
                            ' Currency and branding lists are searched without a filter; their
                            ' second argument is True, as for most lists here.
                            Case "CURRENCY"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.currency.SearchForTyedSoFar(strTextTyped, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "BRANDING"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.docTheme.SearchForTyedSoFar(strTextTyped, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "ITEM"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.product.SearchForTyedSoFarWithFilter(strTextTyped, xeroProductItemRecord.type_FilterType.none, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            ' Differs from ITEM only in passing False as the third search
                            ' argument.
                            Case "ITEMNODESC" 'in trackingvalues only
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.product.SearchForTyedSoFarWithFilter(strTextTyped, xeroProductItemRecord.type_FilterType.none, False, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "TRACKING1"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    ' For tracking lookups the caption uses the company's own name
                                    ' for tracking category 1 or 2, replacing the name from the
                                    ' conversion list.
                                    NameOfLookup = xeroOnLine.curDB.trackingCategory.getTrackingCatName(1)
                                    toreturn1 = xeroOnLine.curDB.trackingCategory.SearchForTyedSoFarByTrackingNumber(strTextTyped, 1, False, CompanyCode & " : " & NameOfLookup)     ' retreive optionList based on a flag - in this case lookup actually IN xero
                                Else
                                    GoTo skipLookup
                                End If
                            Case "TRACKING2"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    NameOfLookup = xeroOnLine.curDB.trackingCategory.getTrackingCatName(2)
                                    toreturn1 = xeroOnLine.curDB.trackingCategory.SearchForTyedSoFarByTrackingNumber(strTextTyped, 2, False, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            ' Contact groups pass False as the third search argument, like the
                            ' tracking lookups.
                            Case "GROUP"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = xeroOnLine.curDB.ContactGroup.SearchForTyedSoFar(strTextTyped, False, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "CONTACTALL"
                                'want to do a lookup BUT want to fill in other fields such as optional search box
                                If openCompanyAndReg(CompanyCode) = True Then
                                    ' The contact search mode is read again from sheet setting A7
                                    ' on every contact lookup. Val takes the leading number of the
                                    ' extracted text and gives 0 for text that is not numeric. For
                                    ' CONTACTALL only, modes below 2 pass True as the third search
                                    ' argument; the customer, supplier and name lookups always
                                    ' pass True.
                                    xeroOnLine.SW_ContactSearchMode = Val(Tools.Text.ExtractCode(sheetSettings.GetSettingByRangeNoConversion("A7"), False, "-"))  'gives 1 to 4 depending on quickest
                                    toreturn1 = xeroOnLine.curDB.contact.SearchForTyedSoFarWithFilter(strTextTyped, xeroContactRecord.contact_FilterType.none, xeroOnLine.SW_ContactSearchMode < 2, CompanyCode & " : " & NameOfLookup)
                                    ' After a contact is chosen, a message asks for the contact's
                                    ' other cells to be filled. Its command name and "CONTACT"
                                    ' type match AndFillInOtherValues below, and this is the only
                                    ' branch that sends it.
                                    message.sendCommand2("AndFillInOtherValues", "CONTACT", toreturn1, row, col)
                                Else
                                    GoTo skipLookup
                                End If


                            ' Customer and supplier lookups set the same search mode but always
                            ' use a filtered search.
                            Case "CONTACTCUST"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    xeroOnLine.SW_ContactSearchMode = Val(Tools.Text.ExtractCode(sheetSettings.GetSettingByRangeNoConversion("A7"), False, "-"))  'gives 1 to 4 depending on quickest
                                    toreturn1 = xeroOnLine.curDB.contact.SearchForTyedSoFarWithFilter(strTextTyped, xeroContactRecord.contact_FilterType.customer, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "CONTACTSUPP"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    xeroOnLine.SW_ContactSearchMode = Val(Tools.Text.ExtractCode(sheetSettings.GetSettingByRangeNoConversion("A7"), False, "-"))  'gives 1 to 4 depending on quickest
                                    toreturn1 = xeroOnLine.curDB.contact.SearchForTyedSoFarWithFilter(strTextTyped, xeroContactRecord.contact_FilterType.supplier, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "CONTACTNAME"
                                If openCompanyAndReg(CompanyCode) = True Then
                                    xeroOnLine.SW_ContactSearchMode = Val(Tools.Text.ExtractCode(sheetSettings.GetSettingByRangeNoConversion("A7"), False, "-"))  'gives 1 to 4 depending on quickest
                                    strTextTyped = " " & strTextTyped  'prepend space to avoid matching contact code
                                    toreturn1 = xeroOnLine.curDB.contact.SearchForTyedSoFarWithFilter(strTextTyped, xeroContactRecord.contact_FilterType.none, True, CompanyCode & " : " & NameOfLookup)
                                Else
                                    GoTo skipLookup
                                End If
                            ' Address lookups go to SearchForAddress, which may show the postcode
                            ' dialog and write the address cells itself. What it returns is the
                            ' postcode to place in the typed cell.
                            Case "SIMPLYPOSTCODE"

                                If openCompanyAndReg(CompanyCode) = True Then
                                    toreturn1 = SearchForAddress(row, col, isLineOne, strTextTyped, TagNameCellTxt, doingHeadering)
                                Else
                                    GoTo skipLookup
                                End If
                            Case "COMPANYSELECT"
                                ' Company selection opens with an empty company code, because the
                                ' point of the lookup is to choose one. It searches the list of
                                ' companies rather than any one company's data.
                                If openCompanyAndReg("") = True Then
                                    toreturn1 = xeroOnLine.SearchForTyedSoFar(strTextTyped, "Select Company", True)
                                Else
                                    GoTo skipLookup
                                End If
                        End Select
                        LastErrorPosition2 = "DoLookupOnTag stage 40" & LookupFieldWhole
                    Case zTag.conversionType.StringPairList, zTag.conversionType.StringPairListBlank
                        ' Pair lists hold code and name pairs. The third argument is True for the
                        ' plain variants and False for the noDesc ones, which is the only
                        ' difference between the two calls.
                        toreturn1 = DisplayList(ConversionList & ",", strTextTyped, True, False)
                    Case zTag.conversionType.StrParListBLANKnoDesc, zTag.conversionType.StringPairListnoDesc
                        toreturn1 = DisplayList(ConversionList & ",", strTextTyped, False, False)
                    Case zTag.conversionType.SimpleList, zTag.conversionType.SimpleListBLANK, zTag.conversionType.SimpleListBLANKboolean
                        ' Simple lists hold single values. The Calc type has no list and leaves
                        ' toreturn1 empty.
                        toreturn1 = DisplaySimpleList(ConversionList & ",", strTextTyped)
                    Case zTag.conversionType.Calc
                End Select
            End If
            LastErrorPosition2 = "DoLookupOnTag stage 50"
            'now write value into tag
            Dim SomethingMapped As Boolean = False
            ' The associated step runs even when nothing was chosen. It may change toreturn1
            ' itself, for example cutting an account down to its code, and it sets SomethingMapped
            ' when it wrote other cells.
            LookUpAssociatedValues(CompanyCode, tagObj, row, col, toreturn1, SomethingMapped)
            If toreturn1 <> "" Then
                ' The chosen value is queued on updateCellsAfterLookup rather than written
                ' straight to the cell. The result is True when a value was queued or any
                ' associated cell was written.
                updateCellsAfterLookup.AddCellToWriteTo(row, col, toreturn1)
                DoLookupOnTag = True
            End If
            If SomethingMapped = True Then DoLookupOnTag = True
        End If
        LastErrorPosition2 = "DoLookupOnTag DONE"
        If IsNothing(xeroOnLine) = False Then
            ' Connection errors gathered during the lookup are shown once here and then cleared,
            ' so the same message does not appear again on the next lookup.
            If xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd <> "" Then
                MsgBox(xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd, vbCritical, ApplicationName)
                xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd = ""
            End If
        End If
' Every early exit lands here, past the error display, with the result still False.
skipLookup:
    End Function
    ''' <summary>
    ''' Fills the cells related to a value just looked up, as chosen by the tag's LookupAssociated
    ''' setting. dataToDisplay is the value about to be written and may be replaced; SomethingMapped
    ''' is handed to writeAssociatedColumn whenever another cell is written.
    ''' </summary>
    Public Sub LookUpAssociatedValues(CompanyCode As String, tag As zTag, row As Long, col As Long, ByRef dataToDisplay As String, ByRef SomethingMapped As Boolean)
        'values should be preloaded before this call unless tag = 999999 look up on the fly
        If tag.LookupAssociated <> "" Then
            LastErrorPosition2 = "LookUpAssociatedValues Stage 1"
            ' Rows above the template's first data row return at once, so header cells get no
            ' associated values from here.
            If row < templateStructure.GetDefaultRowNumberForData Then Exit Sub
            Dim valueTyped = excelHelper.ActiveSheetGetCellTextByRef(row, col)

            If openCompanyAndReg(CompanyCode) = False Then Exit Sub
            ' Settings beginning with "xero" ask for a whole record to be written onto the line
            ' rather than a few columns. That work is handed to processLookUpWholeLine, and
            ' nothing else runs.
            If Left(tag.LookupAssociated, 4) = "xero" Then
                processLookUpWholeLine(tag.LookupAssociated, dataToDisplay, row, col, tag)
                Exit Sub
            End If
            LastErrorPosition2 = "LookUpAssociatedValues Stage 10 " & tag.LookupAssociated
            Select Case tag.LookupAssociated
                Case "transNOM_TLAccCode"
                    If dataToDisplay <> "" Then
                        'if code selected then we can lookup xeroACount and write account header values to cells
                        Dim nomCode As String = Tools.Text.ExtractCode(dataToDisplay, False, ",")
                        If xeroOnLine.curDB.account.getRecByCode(nomCode) = True Then
                            'read transHead vs the whole line because side affect on values on the whole line
                            'and option is to update other value= to whole line
                            transHeaderMappings.ActiveSheetLoadHeaderx(False, True, True)
                            ' Header tags 116 and 117 decide what goes in associated column 12.
                            ' When 116 starts with "Y", column 12 gets the header's tag 101 value.
                            ' Otherwise, when 117 starts with "Y", it gets the account name and
                            ' the displayed value is cut to the bare code. If neither starts with
                            ' "Y", column 12 is left alone.
                            Dim toreturn As String = transHeaderMappings.GetHeaderCellValueStringDirectByTagID(116, False)
                            If toreturn.ToUpper.StartsWith("Y") Then
                                Dim Add_Text_InVBAAs As String = transHeaderMappings.GetHeaderCellValueStringDirectByTagID(101, False)
                                writeAssociatedColumn(SomethingMapped, row, 12, Add_Text_InVBAAs, False)
                            Else
                                Dim UseVBANamesAsHeadings As String = transHeaderMappings.GetHeaderCellValueStringDirectByTagID(117, False)
                                If UseVBANamesAsHeadings.ToUpper.StartsWith("Y") Then
                                    writeAssociatedColumn(SomethingMapped, row, 12, xeroOnLine.curDB.account.rec.Name, False)
                                    dataToDisplay = nomCode
                                End If
                            End If
                            ' Column 13 always receives the tax name for the account's default tax
                            ' type, whichever branch ran above.
                            writeAssociatedColumn(SomethingMapped, row, 13, xeroOnLine.curDB.tax.getNameByCode(xeroOnLine.curDB.account.rec.TaxType), False)
                        End If
                    Else
                        Exit Sub
                    End If
                Case "trans_TLItem"
                    If dataToDisplay <> "" Then
                        Dim ItemCode As String = dataToDisplay
                        ' The product record stays loaded in product.rec and is read again by the
                        ' fallback after headerDataNotReadIn.
                        If xeroOnLine.curDB.product.getRecByCode(ItemCode) = True Then
                            transHeaderMappings.ActiveSheetLoadHeaderx(False, True, True)
                            'THContact
                            Dim TransTypeCheck As String = getFromHeaderOrLine_THContact(row)

                            'THTransType
                            Dim TransTypeCheck2 As String = getFromHeaderOrLine_THTransType(row)

                            'if TL nominal postcode set then we dont need to readin part2
                            'read up from header/line
                            Dim tlNom_TagCol As Long = templateStructure.tagDefinitions.GetTagColumnByID(15)
                            Dim tlAccPostCode As Long = templateStructure.tagDefinitions.GetTagColumnByID(31)
                            Dim NeedToReadTrackingPart2 As Boolean = False
                            ' The full line logic is tried only when tag 15 or tag 31 has a column
                            ' and the contact from the line or header is in the cache. Otherwise
                            ' control falls to the simpler fallback.
                            If tlAccPostCode > 0 Or tlNom_TagCol > 0 Then
                                ' ExtractCodeIfNeedBe is called for its effect on TransTypeCheck,
                                ' reducing a "code,name" contact to its code before the cache
                                ' lookup.
                                Tools.Text.ExtractCodeIfNeedBe(TransTypeCheck, ",")
                                If xeroOnLine.curDB.contact.getRecByCode(TransTypeCheck) Then
                                    'get account cat to decide whether to use desc or purchase desc
                                    'if purchase desc set then we need to look at prod and get it from there
                                    'do quick call to BLD line and xero it in
                                    Dim wholeTrans As New xeroTrans(zXeroimportType.xeroTrans)
                                    Dim TLine As New xeroTrans.transLinesObj
                                    Dim ThisTransStatus As New zSage200TransactionStatus
                                    wholeTrans.transHeader = New xeroTrans.transHeaderObj
                                    With wholeTrans.transHeader
                                        .THContact = TransTypeCheck
                                        .THTracking1 = transHeaderMappings.GetHeaderCellValueStringDirectByTagID(143, False)
                                        .THTracking2 = transHeaderMappings.GetHeaderCellValueStringDirectByTagID(144, False)
                                        .THTransType = TransTypeCheck2
                                        If .validateType("") = False Then GoTo headerDataNotReadIn
                                    End With
                                    wholeTrans.startByGettingsSettings(True)
                                    With TLine
                                        ' -9999 is placed in TLUnitPrice before the line logic
                                        ' runs, and whatever TLUnitPrice holds afterwards is
                                        ' written to column 13.
                                        .TLUnitPrice = -9999  'as we dont want price
                                        .TLItem = ItemCode
                                    End With
                                    wholeTrans.Import_LineLogic(TLine, ThisTransStatus, False, False)  'dont calc an account ID AND DONT CREATE
                                    ' The derived description, price, account code with name, tax
                                    ' name and both tracking values are written to their columns.
                                    ' NeedToReadTrackingPart2 is then set so the fallback below is
                                    ' skipped.
                                    writeAssociatedColumn(SomethingMapped, row, 11, TLine.TLDesc, False)
                                    writeAssociatedColumn(SomethingMapped, row, 13, TLine.TLUnitPrice, False)
                                    writeAssociatedColumn(SomethingMapped, row, 31, xeroOnLine.curDB.account.GetCodeAndNameByCode(TLine.TLAccCode), False)
                                    writeAssociatedColumn(SomethingMapped, row, 15, xeroOnLine.curDB.tax.getNameByCode(TLine.TLTaxCode), False)
                                    writeAssociatedColumn(SomethingMapped, row, 32, TLine.TLTracking1, False)
                                    writeAssociatedColumn(SomethingMapped, row, 33, TLine.TLTracking2, False)
                                    NeedToReadTrackingPart2 = True
                                End If

                            End If
headerDataNotReadIn:
                            ' The fallback runs when the line logic did not run. Purchase types
                            ' get the item's purchase description, or its plain description when
                            ' that is blank, and no price. Other types get the description and the
                            ' sales price: e.g. "SI" writes both, while "PI" writes only a
                            ' description.
                            If NeedToReadTrackingPart2 = False Then
                                If TransTypeCheck2.StartsWith("P") Then
                                    Dim DescOfItem As String = xeroOnLine.curDB.product.rec.PurchaseDescription
                                    If Trim(DescOfItem) = "" Then
                                        'not set, thus use description
                                        DescOfItem = xeroOnLine.curDB.product.rec.Description
                                    End If
                                    writeAssociatedColumn(SomethingMapped, row, 11, DescOfItem, False)
                                Else
                                    writeAssociatedColumn(SomethingMapped, row, 11, xeroOnLine.curDB.product.rec.Description, False)
                                    writeAssociatedColumn(SomethingMapped, row, 13, xeroOnLine.curDB.product.rec.getSalesPrice, False)
                                End If
                            End If
                        End If
                    Else
                        Exit Sub
                    End If
                Case "trans_TLQty"
                    ' The quantity case only fills a missing price. It needs a non-zero quantity,
                    ' a column for the item (tag 10), a zero or blank price in tag 13's column,
                    ' and an item found in the cache. Example: quantity 3, item found, price
                    ' empty, type "SI" writes the sales price; type "PI" writes nothing.
                    Dim valuetyped2 As Double = excelHelper.ActiveSheetGetCellTextByRefNumber(row, col)
                    If valuetyped2 <> 0 Then
                        Dim TLItem As Long = templateStructure.tagDefinitions.GetTagColumnByID(10)
                        Dim TLUnitPrice As Long = templateStructure.tagDefinitions.GetTagColumnByID(13)
                        If TLItem > 0 Then
                            Dim itemVal As String
                            Dim PriceVal As Double
                            itemVal = excelHelper.ActiveSheetGetCellTextByRef(row, TLItem)
                            PriceVal = excelHelper.ActiveSheetGetCellTextByRefNumber(row, TLUnitPrice)   'test if already set
                            If PriceVal = 0 Then
                                If itemVal <> "" Then
                                    If xeroOnLine.curDB.product.getRecByCode(itemVal) Then
                                        transHeaderMappings.ActiveSheetLoadHeaderx(False, True, True)
                                        Dim TransType As String = getFromHeaderOrLine_THTransType(row)
                                        Dim Checkin As Boolean = TransType.StartsWith("P")

                                        If Checkin = False Then
                                            writeAssociatedColumn(SomethingMapped, row, 13, xeroOnLine.curDB.product.rec.getSalesPrice, False)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
            End Select
        End If
        LastErrorPosition2 = "LookUpAssociatedValues DONE"
    End Sub
    Public Function DoLookupOnHeader(row As Long, col As Long, TagCellTxt As String) As Boolean
        ' The tag name for a header cell is taken from the cell's comment. A cell without a
        ' comment is treated as a fixed value and returns False with no lookup.
        DoLookupOnHeader = False
        'this is only used from spreadsheetlookupDecide called on double click (which should only be called from Structure)
        Dim ColLet As String = excelHelper.FuncGetColumnLetterFromNumber(col) & row
        Dim NameOfLookup As String = transHeaderMappings.ActiveSheetGetCommentFromCell(row, col)   'BUT NOT tags with value
        If NameOfLookup = "" Then
            'not got a nameoflookup at all - must be fixed value

        Else
            ' Header lookups pass True for ReturnComma and doingHeadering, so SearchForAddress
            ' writes address results to the header cells.
            DoLookupOnHeader = DoLookupOnTag(row, col, NameOfLookup, True, True)
        End If
    End Function
    Public Sub AndFillInOtherValues(ByRef DoLookupOnHeader As String, TypeOfFillIn As String, row As Long, col As Long)
        ' The DoLookupOnHeader parameter here is the value chosen by the lookup. A comma is
        ' appended so a value without one still splits, and the trimmed first field is used as the
        ' contact key.
        Dim FirstValue As String = Trim(Tools.Text.ExtractCode(DoLookupOnHeader + ",", False, ","))

        ' A1 sheet setting 25, read as a boolean that defaults to False, is passed straight
        ' through to both fill-in routines.
        Dim doAndRecreateIfNeedBe As Boolean = a1SheetSettings.GetSettingA1(25, zA1SheetSettings.a1DataTypes.a1boolean, False)

        Select Case TypeOfFillIn
            Case "CONTACT"
                Dim IwasCreatedNow As Boolean = False
                Dim ImportTrans As New xeroTransContactUpdateCreate(zXeroimportType.xeroTrans)
                ' Rows above the tag row are header cells and go to the header fill-in; the tag
                ' row and below go to the line fill-in. Fill-in types other than "CONTACT" do
                ' nothing.
                If row < templateStructure.WelneNex_TagRow Then
                    ImportTrans.AndFillInOtherHeaderValues(Me, IwasCreatedNow, doAndRecreateIfNeedBe, FirstValue, row, col)
                Else
                    ImportTrans.AndFillInOtherLineValues(Me, IwasCreatedNow, doAndRecreateIfNeedBe, FirstValue, row, col)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Returns the number in this row's column for TagID, or 0 when the tag has no column.
    ''' </summary>
    Private Function GetValueDblFromOtherCol(row As Long, TagID As Long) As Double
        GetValueDblFromOtherCol = 0
        Dim defaultPriceCol As Long = templateStructure.tagDefinitions.GetTagByID(TagID).ExcelColumnNo
        If defaultPriceCol > 0 Then
            GetValueDblFromOtherCol = ConvertStringToDouble(excelHelper.ActiveSheetGetCellTextByRef(row, defaultPriceCol))
        End If
    End Function
    ''' <summary>
    ''' Returns the text in this row's column for TagID, or "" when the tag has no column.
    ''' </summary>
    Private Function GetValueStrFromOtherCol(row As Long, TagID As Long) As String
        GetValueStrFromOtherCol = ""
        Dim defaultPriceCol As Long = templateStructure.tagDefinitions.GetTagByID(TagID).ExcelColumnNo
        If defaultPriceCol > 0 Then
            GetValueStrFromOtherCol = excelHelper.ActiveSheetGetCellTextByRef(row, defaultPriceCol)
        End If
    End Function

    ''' <summary>
    ''' Reads the tag's cell on this row. When that cell is empty, it looks up the column toward the
    ''' data start row for a value on a row above. The result is then reduced from "code,name" to
    ''' its code. A row of 0 or less gives "".
    ''' </summary>
    Private Function GetValueStrFromOtherColAndAbove(row As Long, TagID As Long) As String
        GetValueStrFromOtherColAndAbove = ""
        If row > 0 Then
            Dim tagObj As zTag = templateStructure.tagDefinitions.GetTagByID(TagID)
            If tagObj.ExcelColumnNo > 0 Then
                Dim toreturn As String = ""
                toreturn = excelHelper.ActiveSheetGetCellTextByRef(row, tagObj.ExcelColumnNo)
                If toreturn = "" Then
                    excelHelper.ActiveSheetGetValueFromColumnAndLookAbove(tagObj.ExcelColumnNo, toreturn, row, templateStructure.WelneNex_DataStartRow, True)
                End If
                Tools.Text.ExtractCodeIfNeedBe(toreturn, ",")
                GetValueStrFromOtherColAndAbove = toreturn
            End If
        Else
        End If
    End Function

    ''' <summary>
    ''' Steps the last character back by one character code: "ab" gives "aa" and "a9" gives "a8";
    ''' the rest of the key is kept as is.
    ''' </summary>
    Public Function KeyGetOneBefore(Key As String) As String
        'only decrements the last character assumed to be a letter
        Dim chrName As String = Right(Key, 1)
        chrName = Chr(Asc(chrName) - 1)
        'DONT CHECK IF IT WENT FROM b to a CZ could be something else
        KeyGetOneBefore = Left(Key, Len(Key) - 1) & chrName
    End Function

    ''' <summary>
    ''' For the four address tag names, opens the postcode dialog and writes the chosen address into
    ''' either header or line cells, returning the postcode to show. With no data key, nothing
    ''' typed, a cancelled dialog or another tag name, the typed text is returned unchanged.
    ''' </summary>
    Public Function SearchForAddress(row As Long, col As Long, LookupInFilterRow As Boolean, TypedSoFar As String, TagNameCellTxt As String, doingHeadering As Boolean) As String
        Dim dataKey2 As String = settings.globalSettings.getSimply_DataKey
        SearchForAddress = TypedSoFar
        If dataKey2 <> "" And TypedSoFar <> "" Then
            ' The tag line is read if needed, so the tag IDs below can be resolved to columns.
            templateStructure.ReadTagLineFromRowIfNeedBe()
            Dim CoCol As Long = 0
            Dim add1Col As Long = 0
            Dim add2Col As Long = 0
            Dim add3Col As Long = 0
            Dim cityCol As Long = 0
            Dim countyCol As Long = 0
            Dim CountryCol As Long = 0
            Dim CurCompany As String = ""
            Dim KeepOnHeader As Boolean = False
            Dim addressTagsOnHeader As Boolean = sheetSettings.GetSettingByRangeWithConversion("A23", False)
            Dim addressTagsOnTRans As Boolean = sheetSettings.GetSettingByRangeWithConversion("A24", False)
            ' Each tag name picks the tag IDs for company, three address lines, town, county and
            ' country. The "...PostalCode^" names use header tags read together with their values;
            ' the "...PostZip^" names use the current row after the tag row is reloaded.
            Select Case TagNameCellTxt
                Case "CoPostalCode^"

                    If addressTagsOnHeader Then
                        CoCol = 4002
                    ElseIf addressTagsOnTRans Then
                        CoCol = 4010
                    End If
                    add1Col = 4011
                    add2Col = 4012
                    add3Col = 4072
                    cityCol = 4013
                    countyCol = 4014
                    CountryCol = 4016
                    templateStructControl.ReadTransHeaderStructureAboveTagLineWithValues()
                    ' CurCompany takes the existing first address line (add1Col), so the dialog
                    ' opens by itself only while that line is still empty.
                    CurCompany = transHeaderMappings.GetHeaderCellValueByTagID(add1Col)
                    KeepOnHeader = True
                Case "CoStPostalCode^"
                    If addressTagsOnTRans Then CoCol = 4019
                    add1Col = 4020
                    add2Col = 4021
                    add3Col = 4074
                    cityCol = 4022
                    countyCol = 4023
                    CountryCol = 4025
                    templateStructControl.ReadTransHeaderStructureAboveTagLineWithValues()
                    CurCompany = transHeaderMappings.GetHeaderCellValueByTagID(add1Col)
                    KeepOnHeader = True
                Case "CoPostZip^"

                    Dim cusOnUp As Boolean = False

                    If addressTagsOnHeader Then
                        CoCol = 13
                    ElseIf addressTagsOnTRans Then
                        CoCol = 4010
                    End If
                    add1Col = 60
                    add2Col = 61
                    add3Col = 62
                    cityCol = 64
                    countyCol = 65
                    CountryCol = 67
                    ' RowCurrent is set and the tag row reloaded, so the tag IDs map to this
                    ' sheet's line columns before the row's first address line is read.
                    templateStructure.RowCurrent = row
                    templateStructure.ActiveSheetContentsLoad(templateStructure.WelneNex_TagRow)
                    templateStructure.ReadTagLineFromRow(False, False, False)
                    Dim CoCol1 As Long = templateStructure.tagDefinitions.GetTagByID(add1Col).ExcelColumnNo
                    If CoCol1 > 0 Then
                        CurCompany = excelHelper.ActiveSheetGetCellTextByRef(row, CoCol1)
                    End If

                Case "CoStPostZip^"
                    If addressTagsOnTRans Then CoCol = 69
                    add1Col = 70
                    add2Col = 71
                    add3Col = 72
                    cityCol = 74
                    countyCol = 75
                    CountryCol = 77
                    templateStructure.RowCurrent = row
                    templateStructure.ActiveSheetContentsLoad(templateStructure.WelneNex_TagRow)
                    templateStructure.ReadTagLineFromRow(False, False, False)
                    Dim CoCol1 As Long = templateStructure.tagDefinitions.GetTagByID(add1Col).ExcelColumnNo
                    If CoCol1 > 0 Then
                        CurCompany = excelHelper.ActiveSheetGetCellTextByRef(row, CoCol1)
                    End If

            End Select

            ' Every matched tag name sets countyCol, so a zero here means the tag name matched no
            ' case and the typed text is returned as it is.
            If countyCol > 0 Then

                Dim frmS1 As New frmSimplyPostcode
                Dim DoLookup As Boolean = False
                ' The dialog opens when the address is empty, when the typed text starts with a
                ' space, or when it is 7 or 8 characters long. For example, "AB12 3CD" (8
                ' characters) opens it even over an existing address, while "AB1" on a filled
                ' address returns unchanged.
                If CurCompany = "" Then
                    DoLookup = True
                End If
                If Left(TypedSoFar, 1) = " " Then DoLookup = True

                If Len(TypedSoFar) > 6 And Len(TypedSoFar) < 9 Then DoLookup = True
                If DoLookup = True Then

                    With frmS1
                        .DataKey = dataKey2
                        .InpPostcode.Text = Trim(TypedSoFar)
                        .Text = "Search for company address"
                        ' Timer1 is enabled before showing the dialog only when the trimmed
                        ' postcode is 6 to 8 characters; otherwise it is left off.
                        If Len(.InpPostcode.Text) > 5 And Len(.InpPostcode.Text) < 9 Then
                            .Timer1.Enabled = True
                        End If
                        frmS1.ShowDialog()
                        If .ret_OK = True Then
                            'TEst if line first as the transHead may not actually update itself
                            If KeepOnHeader = True And doingHeadering = True Then
                                ' The company is written only when a company tag is set and the
                                ' dialog returned a company, so an empty result never clears an
                                ' existing one.
                                If CoCol > 0 Then
                                    If .ret_Company <> "" Then transHeaderMappings.WriteToCellValueByTagID(CoCol, .ret_Company, False)
                                End If
                                transHeaderMappings.WriteToCellValueByTagID(add1Col, .ret_Add1, False)
                                transHeaderMappings.WriteToCellValueByTagID(add2Col, .ret_Add2, False)
                                transHeaderMappings.WriteToCellValueByTagID(add3Col, .ret_Add3, False)
                                transHeaderMappings.WriteToCellValueByTagID(cityCol, .ret_Town, False)
                                transHeaderMappings.WriteToCellValueByTagID(countyCol, .ret_County, False)
                                transHeaderMappings.WriteToCellValueByTagID(CountryCol, .ret_Country, False)
                            Else
                                'Line
                                templateStructure.RowCurrent = row
                                If CoCol > 0 Then
                                    If .ret_Company <> "" Then templateStructure.RowExtractTagSet(CoCol, .ret_Company, False)
                                End If
                                templateStructure.RowExtractTagSet(add1Col, .ret_Add1, False)
                                templateStructure.RowExtractTagSet(add2Col, .ret_Add2, False)
                                templateStructure.RowExtractTagSet(add3Col, .ret_Add3, False)
                                templateStructure.RowExtractTagSet(cityCol, .ret_Town, False)
                                templateStructure.RowExtractTagSet(countyCol, .ret_County, False)
                                templateStructure.RowExtractTagSet(CountryCol, .ret_Country, False)

                            End If  'keeponHeader
                            ' The returned postcode replaces the typed text as the value written
                            ' to the cell.
                            SearchForAddress = .ret_Postcode
                            'set anyway

                        End If
                    End With
                    frmS1.Dispose()
                    frmS1 = Nothing
                End If  'DoLookup
            End If
        End If
    End Function

    Public Sub DoDoubleClickOnLinesTag(Row As Long, Col As Long, ByRef cancel As Boolean)
        ' Empty cell text returns without sending anything. Otherwise the position and text go as
        ' one message string with colons changed to semicolons: row 5, col 3, "Acc:Code" gives
        ' "5|3||Acc;Code".
        Dim TagCellText As String = excelHelper.ActiveSheetGetCellTextByRef(Row, Col)
        'do this to check if the cell is visible
        If TagCellText = "" Then
            Exit Sub
        End If

        message.sendCommand("DOUBLEONLINE", Row & "|" & Col & "||" & TagCellText.Replace(":", ";"), "", "", "")
    End Sub

    Public Sub processLookUpWholeLine(Command As String, cellValue As String, row As Long, col As Long, tag As zTag)
        ' cellValue is passed by value, so cutting it to its code changes only what is sent, not
        ' the caller's display text. The message carries the command, value, row and tag ID, which
        ' match processLookUpWholeLineViaTimer's parameters.
        Tools.Text.ExtractCodeIfNeedBe(cellValue, ",")   'just in case code.name entered 
        message.sendCommand2("EXTRACTLINE", Command, cellValue, row, tag.TagID)
    End Sub

    ''' <summary>
    ''' Writes a whole cached account, item or contact onto the given row through
    ''' xeroStaticTopExtract, keyed by the command chosen in the tag's LookupAssociated setting.
    ''' </summary>
    Public Sub processLookUpWholeLineViaTimer(Command As String, codeToProcess As String, row As Long, tagID As Long)

        templateStructure.donMoveToFirstCell = True  'this is for if a new sheet is created with a sheet name for the last section
        templateStructure.RowCurrent = row
        Dim Row1 As Long = row

        Dim StrMatchProcLang As String = "processLookUpWholeLineViaTimer"
        Dim Code As String = ""
        Dim NameFirstPart As String = ""
        Dim AccCodeCol As Long = 0
        Dim NameCol As Long = 0
        Dim totalrows As Long = 0
        Dim DoneAnotherLine As Boolean = False

        ' Each case loads the record into the cache's rec, takes its name and code, and hands
        ' both, with the record, to ExtractLine. A code that is not found does nothing, and an
        ' unknown command does nothing.
        Select Case Command
            Case "xeroAccount"
                'we know row,col to insert 
                If xeroOnLine.curDB.account.getRecByCode(codeToProcess) Then  'ensure structure is ok
                    Dim Perfname As String = "Account"
                    Dim Line As New xeroStaticTopExtract(False, False, False, 0)
                    Line.importType = zXeroimportType.xeroAccount
                    Dim RecT As xeroAccountCached.accountClass = xeroOnLine.curDB.account.rec
                    With RecT
                        NameFirstPart = .Name
                        Code = .Code
                        ' setLastPos leaves a breadcrumb naming the code being read, so an error
                        ' report shows which record was in progress.
                        setLastPos(StrMatchProcLang & " : read " & Code, "X")
                        templateStructure.RowCurrent = row
                        Line.ExtractLine(Perfname, Code, NameFirstPart, StrMatchProcLang, RecT, AccCodeCol, NameCol, totalrows)
                    End With
                    Line = Nothing
                End If
            Case "xeroItem"
                If xeroOnLine.curDB.product.getRecByCode(codeToProcess) Then
                    Dim Perfname As String = "Item"
                    Dim Line As New xeroStaticTopExtract(False, False, False, 0)
                    Line.importType = zXeroimportType.xeroItem
                    Dim RecT As xeroProductItemRecord.Item = xeroOnLine.curDB.product.rec
                    With RecT
                        NameFirstPart = .Name
                        Code = .Code
                        setLastPos(StrMatchProcLang & " : read " & Code, "X")
                        templateStructure.RowCurrent = row
                        Line.ExtractLine(Perfname, Code, NameFirstPart, StrMatchProcLang, RecT, AccCodeCol, NameCol, totalrows)
                    End With
                    Line = Nothing
                End If
            Case "xeroContact"
                ' Contacts are matched by getRecByAnyThing and then fetched again from the server
                ' by ContactID through contactGetPOST; ExtractLine writes that server record. A
                ' failed fetch shows the last error instead.
                If xeroOnLine.curDB.contact.getRecByAnyThing(codeToProcess) Then
                    Dim Perfname As String = "Contact"
                    Dim Line As New xeroStaticTopExtract(False, False, False, 0)
                    Dim GetVal As String = ""
                    Dim RecT As xeroContactRecord.Contact = xeroOnLine.curDB.contact.rec
                    With RecT
                        NameFirstPart = .Name
                        GetVal = .ContactID
                        setLastPos(StrMatchProcLang & " : read " & GetVal, "X")

                        If xeroOnLine.curDB.contactGetPOST.getRecByAnyThingFromServer(GetVal) Then
                            Line.ExtractLine(Perfname, GetVal, NameFirstPart, StrMatchProcLang, xeroOnLine.curDB.contactGetPOST.rec, AccCodeCol, NameCol, totalrows)
                        Else
                            MsgBox("Error getting " & Perfname & " : " & xeroOnLine.getLastErrorMessage)
                        End If
                    End With
                    Line = Nothing
                    ' The contactGetPOST cache is reset after each contact, so the next extract
                    ' fetches fresh data from the server.
                    xeroOnLine.curDB.contactGetPOST.ResetAllCache()
                End If
        End Select

        If DoneAnotherLine = True Then
            message.sendCommand("PASTE", "", "", "", "")
        End If
    End Sub

    Public Function getFromHeaderOrLine_THTransType(row As Long) As String
        getFromHeaderOrLine_THTransType = GetValueStrFromOtherColAndAbove(row, 101)
        ' The value from the line, or from a row above, wins. Only when none is found is the
        ' header value used, upper-cased, and the result is then cut to its code, e.g. header text
        ' "si" becomes "SI".
        If getFromHeaderOrLine_THTransType = "" Then getFromHeaderOrLine_THTransType = UCase(transHeaderMappings.GetHeaderCellValueStringDirectByTagID(101, False))
        Tools.Text.ExtractCodeIfNeedBe(getFromHeaderOrLine_THTransType, ",")
    End Function
    Public Function getFromHeaderOrLine_THContact(row As Long) As String
        ' Follows the same order for the contact (tag 102): line or rows above first, then the
        ' upper-cased header value, cut to its code.
        getFromHeaderOrLine_THContact = GetValueStrFromOtherColAndAbove(row, 102)
        If getFromHeaderOrLine_THContact = "" Then getFromHeaderOrLine_THContact = UCase(transHeaderMappings.GetHeaderCellValueStringDirectByTagID(102, False))
        Tools.Text.ExtractCodeIfNeedBe(getFromHeaderOrLine_THContact, ",")
    End Function

End Class
