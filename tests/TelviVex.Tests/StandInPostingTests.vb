Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' Documents, journals, payments, overpayments and outstanding invoices posted to and read from the
''' Xero stand-in; each test checks the stand-in's store.
''' </summary>
<Collection("Xero stand-in")>
Public Class StandInPostingTests
    Private ReadOnly xero As XeroStandIn
    Private ReadOnly db As xeroCompanyClass

    Public Sub New(fixture As XeroStandIn)
        xero = fixture
        db = xero.Open().curDB
    End Sub

    Private Function ContactID(code As String) As String
        ' The contact must already exist in the cache; the ID comes from the record that
        ' getRecByCode loads.
        Assert.True(db.contact.getRecByCode(code))
        Return db.contact.rec.ContactID
    End Function

    Private Function Header(type As String, Optional amount As Double = 100, Optional account As String = "") As xeroTransactionPosting.transactionHeaderClass
        ' A type starting with "S" gets the sales contact, account 200 and OUTPUT2. Any other type
        ' gets the supplier contact, account 429 and INPUT2. Each header has one line of quantity
        ' 1 at amount, tagged Region / North, and is due 30 days from today.
        Dim sales As Boolean = type.StartsWith("S")
        Dim h As New xeroTransactionPosting.transactionHeaderClass With {.THContactID = ContactID(If(sales, "BAY001", "OAK001")),
            .THTransDate = Today, .THDueDate = Today.AddDays(30), .THTaxType = "Exclusive", .THRef = "REF-" & type, .THStatus = "AUTHORISED"}
        h.Lines.Add(New xeroTransactionPosting.LineClass With {.TLDesc = type, .TLQty = 1, .TLUnitPrice = amount,
            .TLAccCode = If(account <> "", account, If(sales, "200", "429")), .TLTaxCode = If(sales, "OUTPUT2", "INPUT2"), .TLTrackingCat1 = "Region", .TLTracking1 = "North"})
        Return h
    End Function

    ''' <summary>Posts one authorised sales invoice of 120 gross and returns its ID.</summary>
    Private Function NewInvoice() As String
        ' With Header's default net amount of 100, the stored invoice totals 120, as the document
        ' test also checks.
        Dim tp As New xeroTransactionPosting
        Dim err As String = ""
        Assert.True(tp.Add("SI", Header("SI"), err), err)
        Assert.True(tp.welneNexaction(err, ""), err)
        Return tp.postingCache(0).ID
    End Function

    <Fact> Public Sub DocumentsPostWithEmailAndNoteAndRefuseABadAccount()
        Dim tp As New xeroTransactionPosting
        Dim err As String = ""
        ' Six documents are queued at indexes 0 to 5, and the SI with account 999 becomes index 6.
        ' One welneNexaction call then posts them all.
        For Each type In {"SI", "PI", "SC", "PC", "SQ", "PO"}
            Dim h = Header(type)
            h.THDocTheme = "Standard"
            If type = "SQ" Then h.THStatus = "DRAFT" : h.THTransRef = "QUOTE-A"
            Assert.True(tp.Add(type, h, err), err)
        Next
        Assert.True(tp.Add("SI", Header("SI", 5, "999"), err), err)

        Assert.True(tp.welneNexaction(err, ""), err)

        ' The regex turns a trailing "-digits" into "-*" so that numbers the server assigns (INV-,
        ' CN-, PO-) compare equal. PI and PC keep THRef, and SQ keeps THTransRef. The trailing
        ' space comes from joining a seventh, empty reference for the refused invoice.
        Assert.Equal("SI:INV-* PI:REF-PI SC:CN-* PC:REF-PC SQ:QUOTE-A PO:PO-* ", String.Join(" ", tp.postingCache.Select(Function(r) Text.RegularExpressions.Regex.Replace(r.retWriteBackRef, "-\d+$", "-*"))))
        ' The error text names the refused account code in quotes.
        Assert.Contains("'999'", tp.postingCache(6).retErrorDesc)
        Dim invoiceID As String = tp.postingCache(0).ID
        Assert.True(tp.sendEmail(invoiceID), DataErrorText)
        tp.addNote(invoiceID, "Posted by the tests")
        Dim invoice = xero.Record("Invoices", "InvoiceID", invoiceID)
        Assert.True(CBool(invoice("SentToContact")))
        Assert.Equal(120.0, CDbl(invoice("Total")))
        Assert.Equal(CStr(xero.Record("BrandingThemes", "Name", "Standard")("BrandingThemeID")), CStr(invoice("BrandingThemeID")))
        ' History in the store is keyed by tenant, then by invoice ID, and each entry holds
        ' Details.
        Assert.Contains("Posted by the tests", xero.Store()("Tenants")(db.tenantId)("History")(invoiceID).Select(Function(h) CStr(h("Details"))))
        Dim quote = xero.Record("Quotes", "QuoteID", tp.postingCache(4).ID)
        Assert.Equal({"QUOTE-A", "REF-SQ"}, {CStr(quote("QuoteNumber")), CStr(quote("Reference"))})
        ' The order keeps the AUTHORISED status that Header sets.
        Assert.Equal("AUTHORISED", CStr(xero.Record("PurchaseOrders", "PurchaseOrderID", tp.postingCache(5).ID)("Status")))
    End Sub

    <Fact> Public Sub JournalPosts()
        Dim nom As New xeroNomPosting
        Dim rec As New xeroNomPosting.nomJournal With {.THDate = Today, .THNarration = "Stand-in journal", .THStatus = "POSTED"}
        ' The two lines balance, 50 against -50, on tax code NONE.
        rec.Lines.Add(New xeroNomPosting.LineClass With {.TLAccCode = "429", .TLAmount = 50, .TLDesc = "Debit", .TLTaxCode = "NONE"})
        rec.Lines.Add(New xeroNomPosting.LineClass With {.TLAccCode = "970", .TLAmount = -50, .TLDesc = "Credit", .TLTaxCode = "NONE"})
        Dim err As String = ""
        Assert.True(nom.add(rec, err), err)

        Assert.True(nom.welneNexaction(err, ""), err)

        Dim journal = xero.Record("ManualJournals", "ManualJournalID", nom.postingCache(0).ID)
        Assert.Equal("Stand-in journal", CStr(journal("Narration")))
        Assert.Equal(2, journal("JournalLines").Count())
    End Sub

    <Fact> Public Sub PaymentAndBatchPaymentPostWithNotes()
        ' Each invoice is 120 gross. The first gets 20 from the single payment and 30 from the
        ' batch, leaving 120 - 50 = 70; the second gets 40, leaving 80.
        Dim first As String = NewInvoice(), second As String = NewInvoice()
        Dim pay = db.transactions.transPayment
        pay.ResetAllCache()
        Dim err As String = ""
        Dim one As New xeroTransPay.transactionHeaderClass With {.THPayDate = Today, .THBankAccountIDorCode = "090", .THPayRef = "PAY-1", .THPayAmt = 20, .addNote = "Single payment"}
        one.Invoice.Add(New xeroTransPay.Invoices With {.InvoiceID = first, .Amount = 20})
        Assert.True(pay.Add("PAY", one, err, New List(Of Long), True), err)
        Dim batch As New xeroTransPay.transactionHeaderClass With {.THPayDate = Today, .THBankAccountIDorCode = "090", .THPayRef = "BATCH-1", .addNote = "Batch payment"}
        batch.Invoice.Add(New xeroTransPay.Invoices With {.InvoiceID = first, .Amount = 30})
        batch.Invoice.Add(New xeroTransPay.Invoices With {.InvoiceID = second, .Amount = 40})
        Assert.True(pay.Add("BPS", batch, err, New List(Of Long), True), err)

        ' One call posts both queued items, the single payment at index 0 and the batch at index
        ' 1; the notes are added afterwards by their IDs.
        Assert.True(pay.welneNexactionBatchPayments(err, ""), err)
        pay.addNotePayment(pay.postingCache(0).ID, "Single payment")
        pay.addNoteBatchPayment(pay.postingCache(1).ID, "Batch payment")

        Assert.Equal({70.0, 80.0}, {CDbl(xero.Record("Invoices", "InvoiceID", first)("AmountDue")), CDbl(xero.Record("Invoices", "InvoiceID", second)("AmountDue"))})
        Dim history = xero.Store()("Tenants")(db.tenantId)("History")
        Assert.Equal("Batch payment", CStr(history(pay.postingCache(1).ID)(0)("Details")))
        Assert.Equal("Single payment", CStr(history(pay.postingCache(0).ID)(0)("Details")))
    End Sub

    <Fact> Public Sub OutstandingInvoicesAndOverpaymentAllocation()
        Dim invoiceID As String = NewInvoice()
        Dim outstanding = db.transactions.outstandingInvoices
        ' The cache is reset so load fetches the invoice just posted.
        outstanding.cacheReset()
        Assert.True(outstanding.load(ContactID("BAY001"), "GBP", "ACCREC"))
        Assert.Contains(outstanding.transactionsOrdered.Values, Function(t) t.InvoiceNumberID = invoiceID AndAlso t.OutStandingAmountInCurrency = 120)
        Dim err As String = ""
        ' An overpayment of 15 is posted for the same contact against bank account 090.
        Assert.True(db.transactions.transPayment.welneNexactionOverPayments(ContactID("BAY001"), Today, "OVP-1", 15D, "090", err), err)

        ' The overpayment list is cleared first so that load brings in the one just created.
        outstanding.overPayaments.transactionsOrdered.Clear()
        Assert.True(outstanding.overPayaments.load(ContactID("BAY001"), "GBP"))
        Dim overpayment = outstanding.overPayaments.transactionsOrdered.Values.Single(Function(o) o.Reference = "OVP-1")
        Assert.True(db.transactions.transPayment.PostOverPaymentAllocation(Today, overpayment.OverPaymentID, invoiceID, 15, err), err)

        ' Allocating all 15 of the credit leaves 120 - 15 = 105 due and 0 remaining.
        Assert.Equal(105.0, CDbl(xero.Record("Invoices", "InvoiceID", invoiceID)("AmountDue")))
        Assert.Equal(0.0, CDbl(xero.Record("Overpayments", "OverpaymentID", overpayment.OverPaymentID)("RemainingCredit")))
    End Sub
End Class
