Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The JSON the posting classes build with jsonSerialiser: it must parse and hold the posted values.
''' </summary>
Public Class PostingJsonTests

    ''' <summary>
    ''' The narration holds a double quote and a backslash, so reading it back unchanged after
    ''' JObject.Parse shows that both were escaped in the JSON text.
    ''' </summary>
    <Fact> Public Sub JournalHoldsHeaderAndLines()
        Dim nom As New xeroNomPosting
        Dim rec As New xeroNomPosting.nomJournal With {.THDate = DateSerial(2024, 3, 31), .THNarration = "Accrual ""Q1"" \ rent"}
        rec.Lines.Add(New xeroNomPosting.LineClass With {.TLAccCode = "400", .TLAmount = 100.5, .TLDesc = "Rent", .TLTaxCode = "INPUT", .rowNumber = 7})
        rec.Lines.Add(New xeroNomPosting.LineClass With {.TLAccCode = "800", .TLAmount = -100.5, .TLDesc = "Accrued", .rowNumber = 8})
        ' urn is given to add and then used as the assert's failure message, so it shows whatever
        ' add reports.
        Dim urn As String = ""

        Assert.True(nom.add(rec, urn), urn)

        Dim j As JObject = JObject.Parse(nom.postingCache(0).jsonRecord)
        ' The date is written as yyyy-MM-dd with no time part.
        Assert.Equal("2024-03-31", CStr(j("Date")))
        Assert.Equal("Accrual ""Q1"" \ rent", CStr(j("Narration")))
        ' No status is set on the record, yet DRAFT is written.
        Assert.Equal("DRAFT", CStr(j("Status")))
        ' JObject gives Nothing for a missing property, so this checks that LineAmountTypes is
        ' left out of the journal.
        Assert.Null(j("LineAmountTypes"))
        Dim lines = CType(j("JournalLines"), JArray)
        Assert.Equal(2, lines.Count)
        Assert.Equal(100.5, CDbl(lines(0)("LineAmount")))
        Assert.Equal("INPUT", CStr(lines(0)("TaxType")))
        Assert.Equal(-100.5, CDbl(lines(1)("LineAmount")))
        Assert.Equal("Accrued", CStr(lines(1)("Description")))
        ' rows keeps each line's rowNumber as a Long, in line order.
        Assert.Equal({7L, 8L}, nom.postingCache(0).rows.ToArray())
    End Sub

    ''' <summary>
    ''' On an Inclusive line, LineAmount is the tax-inclusive total of 120 and UnitAmount is 120 / 3
    ''' = 40. TaxAmount comes from TLTotCalcForInclusiveTax, which is 20.
    ''' </summary>
    <Fact> Public Sub InclusiveInvoiceDerivesUnitAmount()
        Dim posting As New xeroTransactionPosting
        Dim head As New xeroTransactionPosting.transactionHeaderClass With {
            .THContactID = "c-1", .THTransDate = DateSerial(2024, 4, 2), .THDueDate = DateSerial(2024, 5, 2),
            .THTaxType = "Inclusive", .THTransRef = "INV-9", .THRef = "PO 77", .THCurrency = "GBP"}
        head.isSales = True
        ' The CRLF inside the description must survive into the JSON unchanged.
        head.Lines.Add(New xeroTransactionPosting.LineClass With {.TLDesc = "Widgets" & vbCrLf & "blue", .TLQty = 3, .TLAccCode = "200",
            .TLTaxCode = "OUTPUT2", .TLTotIncluOfTax = 120, .TLTotCalcForInclusiveTax = 20})
        head.Lines.Add(New xeroTransactionPosting.LineClass With {.TLDesc = "Carriage", .TLAccCode = "210", .TLTotIncluOfTax = 6})
        Dim err As String = ""

        Assert.True(posting.Add("SI", head, err), err)

        Dim rec = posting.postingCache(0)
        ' SI with isSales set goes to the Invoices endpoint as type ACCREC, and with no THStatus
        ' the status written is SUBMITTED.
        Assert.Equal("Invoices", rec.jsonEndPoint)
        Dim j As JObject = JObject.Parse(rec.jsonRecord)
        Assert.Equal("ACCREC", CStr(j("Type")))
        Assert.Equal("c-1", CStr(j("Contact")("ContactID")))
        Assert.Equal("2024-04-02", CStr(j("Date")))
        Assert.Equal("2024-05-02", CStr(j("DueDate")))
        Assert.Equal("INV-9", CStr(j("InvoiceNumber")))
        Assert.Equal("PO 77", CStr(j("Reference")))
        Assert.Equal("SUBMITTED", CStr(j("Status")))
        Assert.Equal("GBP", CStr(j("CurrencyCode")))
        Dim items = CType(j("LineItems"), JArray)
        Assert.Equal(2, items.Count)
        Assert.Equal("Widgets" & vbCrLf & "blue", CStr(items(0)("Description")))
        Assert.Equal(3.0, CDbl(items(0)("Quantity")))
        Assert.Equal(120.0, CDbl(items(0)("LineAmount")))
        Assert.Equal(40.0, CDbl(items(0)("UnitAmount")))
        Assert.Equal(20.0, CDbl(items(0)("TaxAmount")))
        ' No quantity: the whole total is the unit amount.
        Assert.Equal(6.0, CDbl(items(1)("UnitAmount")))
    End Sub

    ''' <summary>
    ''' A sales bill dated 15 Jan 2024 under DAYSAFTERBILLMONTH with Day 20 is due 20 Feb. Only the
    ''' Sales terms are set on the contact.
    ''' </summary>
    <Fact> Public Sub ContactTermsAfterMonthEndAndOfFollowingMonthGiveTheDueDate()
        Dim contact As New xeroContactRecord.Contact With {.PaymentTerms = New xeroContactRecord.PaymentTerms With {
            .Sales = New xeroContactRecord.Sales With {.Day = 20, .Type = "DAYSAFTERBILLMONTH"}}}
        Assert.Equal(DateSerial(2024, 2, 20), contact.calculateDueDate(True, False, DateSerial(2024, 1, 15)))

        ' Under OFFOLLOWINGMONTH with Day 10, a bill dated 20 Jan is due on 10 Feb.
        contact.PaymentTerms.Sales = New xeroContactRecord.Sales With {.Day = 10, .Type = "OFFOLLOWINGMONTH"}
        Assert.Equal(DateSerial(2024, 2, 10), contact.calculateDueDate(True, False, DateSerial(2024, 1, 20)))
    End Sub

    ''' <summary>
    ''' For a purchase order with no date, the JSON has neither Type nor Date, and UnitAmount is
    ''' TLUnitPrice (2.5) as given, not a value derived from a total.
    ''' </summary>
    <Fact> Public Sub OrderWithoutDateStartsWithContact()
        Dim posting As New xeroTransactionPosting
        Dim head As New xeroTransactionPosting.transactionHeaderClass With {.THContactID = "s-4", .THRef = "Order 5"}
        head.Lines.Add(New xeroTransactionPosting.LineClass With {.TLDesc = "Paper", .TLQty = 10, .TLUnitPrice = 2.5})
        Dim err As String = ""

        Assert.True(posting.Add("PO", head, err), err)

        Dim j As JObject = JObject.Parse(posting.postingCache(0).jsonRecord)
        ' Properties().First() gives the first property in the text, so property order is part of
        ' what is checked.
        Assert.Equal("Contact", j.Properties().First().Name)
        Assert.Null(j("Type"))
        Assert.Null(j("Date"))
        Assert.Equal("Order 5", CStr(j("Reference")))
        Assert.Equal(2.5, CDbl(j("LineItems")(0)("UnitAmount")))
    End Sub
End Class
