''' <summary>
''' Tag IDs the code names. Each value is the TagID of the same tag in the template type's tag file
''' (RenbeRio_0_Tags\&lt;TYPE&gt;.xml), so the names and the files must change together.
''' </summary>
Public Enum TagIDs As Long
    ''' <summary>Status column of every template (POSTED, UPDATED, ERROR:..., DELETE).</summary>
    TAGONE = 1
    ''' <summary>Change-tracking column: the row CRC, or "_n" while a transaction row is pending.</summary>
    TAGCRC = 2
    ''' <summary>Company code of a row or header cell (multi-company posting).</summary>
    MultiCompanyCode = -10
End Enum

''' <summary>
''' Header tags of XEROTRANS (invoices, bills, credit notes, quotes, orders). They may also be put
''' on the tag row, where a value on a row overrides the header.
''' </summary>
Public Class tagDefinitionHeader
    Public Enum tagID As Long
        THXeroCompany = TagIDs.MultiCompanyCode
        THTransaction = 101
        THContact = 102
        THTransDate = 103
        THDueDate = 104
        THExpDate = 105
        THTransRef = 106
        THRef = 107
        THDefTaxCode = 108
        THStatus = 109
        THCurCode = 110
        THExchRate = 111
        THNetDiscount = 112
        THDocTheme = 113
        THPoInst = 114
        THPoPhone = 115
        THPoAdd = 116
        THPoAttenTo = 117
        THPayAmt = 118
        THPayRef = 119
        THPayIsRec = 120
        THQuTitle = 121
        THQuSummary = 122
        THQuTerms = 123
        THAttch1 = 124
        THAttch2 = 125
        THAttch3 = 126
        THAttch4 = 127
        THSendEmail = 128
        THSent = 129
        THAddNote = 130
        THMessTop = 131
        THMessBot1 = 132
        THMessBot2 = 133
        THTransID = 134
        THTracking1 = 143
        THTracking2 = 144
        THDefSalAcc = 154
        THDefPurAcc = 157
        THPayBank = 159
        ''' <summary>Contact tags: xeroTrans hands every ID from CoID to CoContactNum to the contact lookup.</summary>
        CoID = 4001
        CoName = 4002
        CoAccountNum = 4069
        CoContactNum = 4070
    End Enum
End Class

''' <summary>
''' Line tags of XEROTRANS.
''' </summary>
Public Class tagDefinitionLine
    Public Enum tagID As Long
        TLItem = 10
        TLDesc = 11
        TLQty = 12
        TLUnitPrice = 13
        TLTotIncluOfTax = 14
        TLTaxCode = 15
        TLTaxManAmount = 16
        TLDiscValue = 17
        TLDiscPercent = 18
        TLAcc = 31
        TLTracking1 = 32
        TLTracking2 = 33
    End Enum
End Class

''' <summary>
''' Header and line tags of XEROTRANSNOM (manual journals).
''' </summary>
Public Class zTagBasic
    Public Enum TAGS As Long
        THbefSWCompany = TagIDs.MultiCompanyCode
        TL_AccCode = 11
        TL_AccDesc = 12
        TL_TaxCode = 13
        TL_AmountDebit = 14
        TL_AmountCredit = 15
        TL_AmountDebitCredit = 16
        TL_Tracking1 = 32
        TL_Tracking2 = 33
        Trans_Lines_TransID = 34
        THNarration = 101
        THDate = 102
        THTransID = 104
        THStatus = 105
        THShowOnCash = 106
        THContraAcc = 108
        THContraDesc = 109
        THContraTaxCode = 110
        THDefNarration = 116
        THTracking1 = 143
        THTracking2 = 144
        Trans_Lines_CONTRA_TRACKING1 = 145
        Trans_Lines_CONTRA_TRACKING2 = 146
    End Enum
End Class

''' <summary>
''' Header tags of XEROTRANSRECEIPT read by the receipts matcher.
''' </summary>
Public Enum zHeaderTagId As Long
    THBankAccList = 20
    THReceiptsTolerance = 21
    THReceiptsMatch = 23
    THPayIsRec = 24
    THRcPayDate = 25
    THExtractMode = 51
End Enum

Public Class zTransHeader
    Public Const THStatus_DRAFT As String = "DRAFT"
    Public Const THStatus_POSTED As String = "POSTED"
End Class

''' <summary>
''' Xero's LineAmountTypes values.
''' </summary>
Public Class zXeroTransaction
    Public Const TaxType_Inclusive As String = "Inclusive"
    Public Const TaxType_NoTax As String = "NoTax"
End Class

Public Enum fieldTypes
    tString
End Enum
