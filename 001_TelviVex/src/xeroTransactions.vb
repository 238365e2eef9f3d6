''' <summary>
''' Each field creates its component once per instance, so both reset methods act on these same
''' objects.
''' </summary>
Public Class xeroTransactions
    Public transactionPosting As New xeroTransactionPosting
    Public transactions As New xeroGetTransaction
    Public nomPosting As New xeroNomPosting
    Public transPayment As New xeroTransPay
    Public outstandingInvoices As New xeroOutstandingInvoices
    Public Sub ResetAllCache()
        transactionPosting.ResetAllCache()
        transactions.ResetAllCache()
        nomPosting.ResetAllCache()
        transPayment.ResetAllCache()
        outstandingInvoices.ResetAllCache()
        ' The overpayments object inside outstandingInvoices gets its own reset call here.
        outstandingInvoices.overPayaments.ResetAllCache()
    End Sub
    ''' <summary>
    ''' Only the two posting components are reset; fetched transactions, payments and outstanding
    ''' invoices keep their caches.
    ''' </summary>
    Public Sub cacheReset()
        transactionPosting.cacheReset()
        nomPosting.cacheReset()
    End Sub
End Class
