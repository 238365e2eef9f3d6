Imports TelviVex
Imports System.Text.RegularExpressions

''' <summary>
''' Reads the matching criteria from the sheet into the shared outStandingTrans instance, then fills
''' the outstanding-invoice cache that findTrans searches.
''' </summary>
Public Class xeroReceiptsMatcherClass


    ''' <summary>
    ''' Holds the criteria read from the header cells; findTrans combines matchByValue with
    ''' matchTolerance to pick which cached transaction a receipt is matched to.
    ''' </summary>
    Public Class outStandingTransClass

        Public matchByValue As matchByValueEnum
        Public matchTolerance As matchToleranceEnum
        Public extractMode As ExtractModeType

        Public matchByTHUserDefName As String = ""
        Public matchByValueStr As String = ""
        Public matchByToleranceStr As String = ""
        Public extractModeStr As String = ""
        Public bankAccountCode As String = ""
        Public bankAccountCurrency As String = ""

        Public THMatchBy As String = "" 'THReceiptsMatch
        Public THTolerance As String = "" 'THReceiptsTolerance
        Public THPayIsRec As Boolean
        ''' <summary>
        ''' Keeps 1 Jan 1900 until getCriteriaFromSheet has read the date cell.
        ''' </summary>
        Public THRcPayDate As Date = DateSerial(1900, 1, 1)
        ''' <summary>
        ''' Reads the bank account, tolerance, match-by, pay-is-rec, date and extract mode in that
        ''' order and stops at the first invalid value, selecting that cell and showing a message;
        ''' fields read before the failure keep their new values.
        ''' </summary>
        Public Function getCriteriaFromSheet() As Boolean

            ' LastErrorPosition2 is updated before each step so it names the step that was running
            ' if a later call fails.
            LastErrorPosition2 = "ImportHeaderValues THBankAccList"
            bankAccountCode = transHeaderMappings.GetHeaderCellValueByTagID(zHeaderTagId.THBankAccList)
            Tools.Text.ExtractCodeIfNeedBe(bankAccountCode, ",")
            Dim suggestname As String = ""
            Dim noNameOk As Boolean = True
            Dim err2 As String = ""
            ' Only bank accounts pass this filter; on failure suggestname is put into the message.
            If Not xeroOnLine.curDB.account.validate(bankAccountCode, xeroAccountCached.account_FilterType.BankAcOnly, suggestname, False, "BANK") Then
                MsgBox("Invalid Payment/Bank Account:" & suggestname, MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If
            ' The account currency is kept because GetOutStandingBills uses it to limit the loaded
            ' invoices and overpayments to that currency.
            xeroOnLine.curDB.account.getRecByCode(bankAccountCode)
            bankAccountCurrency = xeroOnLine.curDB.account.rec.CurrencyCode

            LastErrorPosition2 = "ImportHeaderValues THTolerance"
            THTolerance = transHeaderMappings.GetHeaderCellValueByTagID(zHeaderTagId.THReceiptsTolerance)

            ' Only the codes "1", "2" and "3" are accepted; see setTolerance.
            If Not setTolerance(THTolerance) Then
                excelHelper.ActiveSheetSelectCellRange(transHeaderMappings.LastCellRef)
                MsgBox("Invalid match by type in THTolerance", MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If
            LastErrorPosition2 = "ImportHeaderValues THMatchBy"
            THMatchBy = transHeaderMappings.GetHeaderCellValueByTagID(zHeaderTagId.THReceiptsMatch)
            If Not setmatchByValue(THMatchBy) Then
                excelHelper.ActiveSheetSelectCellRange(transHeaderMappings.LastCellRef)
                MsgBox("Invalid match by type in THMatchBy", MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If
            LastErrorPosition2 = "ImportHeaderValues THPayIsRec"
            THPayIsRec = transHeaderMappings.GetHeaderCellValueByTagID(zHeaderTagId.THPayIsRec)
            LastErrorPosition2 = "ImportHeaderValues THRcPayDate"
            THRcPayDate = transHeaderMappings.GetHeaderCellValueByTagID(zHeaderTagId.THRcPayDate)
            LastErrorPosition2 = "ImportHeaderValues THExtractMode"
            Dim THExtractMode As String = ""
            THExtractMode = transHeaderMappings.GetHeaderCellValueByTagID(zHeaderTagId.THExtractMode)
            ' An unrecognised extract mode still sets DebtorsInvoicesOnly before this check fails.
            If Not setExtractMode(THExtractMode) Then
                excelHelper.ActiveSheetSelectCellRange(transHeaderMappings.LastCellRef)
                MsgBox("Invalid match by type in THExtractMode", MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If
            LastErrorPosition2 = "ImportHeaderValues THExtractMode2"

            Return True
        End Function

        ''' <summary>
        ''' On an unknown code matchTolerance and its label are left as they were and False is
        ''' returned.
        ''' </summary>
        Public Function setTolerance(ByVal THTolerance As String) As Boolean
            Select Case THTolerance
                Case "1"
                    matchTolerance = matchToleranceEnum.Exact
                    matchByToleranceStr = "Exact"
                    Return True
                Case "2"
                    matchTolerance = matchToleranceEnum.ExactAndLess
                    matchByToleranceStr = "Exact And Anything less"
                    Return True
                Case "3"
                    matchTolerance = matchToleranceEnum.Overpayments
                    matchByToleranceStr = "Overpayments Allowed"
                    Return True
                Case Else
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' For any value other than "1" to "3" the mode becomes DebtorsInvoicesOnly, and True is
        ''' returned only when the value is Nothing; every other unrecognised value returns False.
        ''' </summary>
        Public Function setExtractMode(ByVal THExtractMode As String) As Boolean

            Select Case THExtractMode
                Case "1"
                    extractMode = ExtractModeType.DebtorsInvoicesOnly
                    extractModeStr = "Debtors Invoices Only"
                    Return True
                Case "2"
                    extractMode = ExtractModeType.DebtorsInvoicesAndAllocateOverPayments
                    extractModeStr = "Debtors Invoices and Allocate OverPayments"
                    Return True
                Case "3"
                    extractMode = ExtractModeType.JustAllocateOverPayments
                    extractModeStr = "Just Allocate OverPayments"
                    Return True

                Case Else

                    extractMode = ExtractModeType.DebtorsInvoicesOnly
                    If IsNothing(THExtractMode) Then
                        Return True
                    Else
                        Return False
                    End If
            End Select

        End Function

        ''' <summary>
        ''' "MANUAL" and "INVOICE#" both select InvoiceNo and differ only in the label shown; GUID
        ''' is never set here.
        ''' </summary>
        Public Function setmatchByValue(ByVal t As String) As Boolean
            Select Case t
                Case "MANUAL"
                    matchByValue = matchByValueEnum.InvoiceNo
                    matchByValueStr = "Invoice No (Manual allocation)"
                    Return True

                Case "VALUE"
                    matchByValue = matchByValueEnum.OldestValueOnAccount
                    matchByValueStr = "Account Oldest Matching Value"
                    Return True

                Case "INVOICE#"
                    matchByValue = matchByValueEnum.InvoiceNo
                    matchByValueStr = "Invoice No"
                    Return True

                Case "REF"
                    matchByValue = matchByValueEnum.ref
                    matchByValueStr = "Reference"
                    Return True

                Case Else
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Walks transactionsOrdered in its stored order and returns the first entry that matches,
        ''' or Nothing. Amounts are compared rounded to two places, using = or &gt;=.
        ''' </summary>
        Public Function findTrans(ByVal MatchValue As String, ByVal AcCode As String, ByVal ValueToAllocateInBase As Double) As TelviVex.xeroOutstandingInvoices.outStandingTrans
            Dim result As TelviVex.xeroOutstandingInvoices.outStandingTrans = Nothing
            ' An empty MatchValue returns Nothing straight away, even in OldestValueOnAccount
            ' mode, where MatchValue is not otherwise compared.
            If MatchValue = "" Then Exit Function

            For Each kvp As KeyValuePair(Of String, TelviVex.xeroOutstandingInvoices.outStandingTrans) In xeroOnLine.curDB.transactions.outstandingInvoices.transactionsOrdered
                With kvp.Value
                    ' Entries whose outstanding amount rounds to zero or below are skipped; for
                    ' example 0.004 rounds to 0.00 and is ignored.
                    If (Math.Round(.OutStandingAmountInCurrency, 2) > 0) Then

                        Select Case matchByValue
                            Case matchByValueEnum.InvoiceNo
                                If (.InvoiceNumber = MatchValue) Then
                                    result = kvp.Value
                                    Exit For
                                End If
                            Case matchByValueEnum.OldestValueOnAccount
                                ' Needs both the contact account and the exact amount to agree;
                                ' the invoice number and reference are not checked.
                                If (.contactAccountNumber = AcCode And Math.Round(.OutStandingAmountInCurrency, 2) = Math.Round(ValueToAllocateInBase, 2)) Then
                                    result = kvp.Value
                                    Exit For
                                End If
                            ' Under ref matching Exact needs the same amount, ExactAndLess no more
                            ' than is outstanding, and Overpayments any amount.
                            Case matchByValueEnum.ref
                                Select Case matchTolerance
                                    Case matchToleranceEnum.Exact
                                        If (.ref2 = MatchValue And Math.Round(.OutStandingAmountInCurrency, 2) = Math.Round(ValueToAllocateInBase, 2)) Then
                                            result = kvp.Value
                                            Exit For
                                        End If
                                    Case matchToleranceEnum.ExactAndLess
                                        ' A receipt of 100 matches a same-reference invoice with
                                        ' 150 outstanding, because 150 >= 100, but not one with 80
                                        ' outstanding.
                                        If (.ref2 = MatchValue And Math.Round(.OutStandingAmountInCurrency, 2) >= Math.Round(ValueToAllocateInBase, 2)) Then
                                            result = kvp.Value
                                            Exit For
                                        End If
                                    Case matchToleranceEnum.Overpayments
                                        If (.ref2 = MatchValue) Then
                                            result = kvp.Value
                                            Exit For
                                        End If
                                End Select
                        End Select
                    End If
                End With
            Next

            Return result
        End Function

        Public Function getDateLastRead() As Date
            Return xeroOnLine.curDB.transactions.outstandingInvoices.dateLastRead
        End Function

        Public Enum matchByValueEnum
            GUID
            InvoiceNo
            ref
            OldestValueOnAccount
        End Enum

        Public Enum matchToleranceEnum
            Exact
            ExactAndLess
            Overpayments
        End Enum


    End Class

    ''' <summary>
    ''' One criteria instance shared by every caller of this class, and it is refilled on each
    ''' GetOutStandingBills call.
    ''' </summary>
    Public outStandingTrans As New outStandingTransClass

    Enum ExtractModeType
        DebtorsInvoicesOnly
        DebtorsInvoicesAndAllocateOverPayments
        JustAllocateOverPayments
    End Enum

    Enum ProcessType
        notRead
        Receipts
        Payments
    End Enum
    ''' <summary>
    ''' Stays notRead until GetOutStandingBills gets past the criteria check.
    ''' </summary>
    Public lastProcessType As ProcessType = ProcessType.notRead

    ''' <summary>
    ''' Returns False only when the criteria are invalid. Otherwise it returns True whether or not
    ''' the loads succeed, because their results only decide whether the debug dumps are written.
    ''' </summary>
    Public Function GetOutStandingBills(ByVal whichProcess As ProcessType) As Boolean

        ' Exit Function in a Boolean function returns False, and no cache is touched in that case.
        If Not outStandingTrans.getCriteriaFromSheet Then Exit Function

        LastErrorPosition2 = "GetOutStandingBills 1"
        ' Both caches are cleared first, so no data from an earlier run is left; after a Receipts
        ' run, a Payments run holds no overpayments.
        xeroOnLine.curDB.transactions.outstandingInvoices.ResetAllCache()
        xeroOnLine.curDB.transactions.outstandingInvoices.overPayaments.ResetAllCache()

        LastErrorPosition2 = "GetOutStandingBills 2"

        If whichProcess = ProcessType.Receipts Then

            ' Receipts loads ACCREC invoices in the bank account's currency.
            If xeroOnLine.curDB.transactions.outstandingInvoices.load("", outStandingTrans.bankAccountCurrency, "ACCREC") Then
                If runningOnDevMachine Then
                    Tools.file.WriteTextToFile("D:\A_Logs\out.txt", xeroOnLine.curDB.transactions.outstandingInvoices.GetAllDataToString, -1, -1)
                End If
            End If

            LastErrorPosition2 = "GetOutStandingBills 3"
            ' Modes 2 and 3 both load overpayments, and mode 3 still loads the invoices above
            ' because that load is not gated on the mode.
            If outStandingTrans.extractMode <> ExtractModeType.DebtorsInvoicesOnly Then
                LastErrorPosition2 = "GetOutStandingBills 4"
                If xeroOnLine.curDB.transactions.outstandingInvoices.overPayaments.load("", outStandingTrans.bankAccountCurrency) Then
                    If runningOnDevMachine Then

                        Tools.file.WriteTextToFile("D:\A_Logs\outOver.txt", xeroOnLine.curDB.transactions.outstandingInvoices.overPayaments.GetAllDataToString, -1, -1)
                    End If
                End If
                LastErrorPosition2 = "GetOutStandingBills 5"
                ' Allocation runs only after both the invoices and the overpayments are loaded,
                ' since it works on the invoice cache just filled.
                If xeroOnLine.curDB.transactions.outstandingInvoices.AllocateOverPayments Then
                    If runningOnDevMachine Then
                        Tools.file.WriteTextToFile("D:\A_Logs\outOvrAlloc.txt", xeroOnLine.curDB.transactions.outstandingInvoices.GetAllDataToString, -1, -1)
                    End If
                End If
            End If

        Else
            ' Any value other than Receipts, including notRead, loads ACCPAY bills, with no
            ' overpayment step.
            LastErrorPosition2 = "GetOutStandingBills 6"
            If xeroOnLine.curDB.transactions.outstandingInvoices.load("", outStandingTrans.bankAccountCurrency, "ACCPAY") Then
                If runningOnDevMachine Then
                    Tools.file.WriteTextToFile("D:\A_Logs\out.txt", xeroOnLine.curDB.transactions.outstandingInvoices.GetAllDataToString, -1, -1)
                End If
            End If

        End If

        lastProcessType = whichProcess
        Return True

    End Function

    ''' <summary>
    ''' Writes whatever the cache holds now, receivables or payables, to DebtorsList.csv in the
    ''' local working directory, replacing that file, then asks for it to be opened with the
    ''' OpenSheet command.
    ''' </summary>
    Public Sub writeAndShowDebtors()
        Dim fileName As String = settings.LocalWokingDirectory & "\DebtorsList.csv"
        Tools.file.WriteTextToFile(fileName, xeroOnLine.curDB.transactions.outstandingInvoices.GetAllDataToString, -1, -1)
        message.sendCommand("OpenSheet", fileName, "", "", "")
    End Sub
End Class
