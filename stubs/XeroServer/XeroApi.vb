' Stands in for the Xero accounting API (api.xro/2.0): the collections 001_TelviVex reads and writes, kept per
' organisation in the store, with the checks, numbering and balances the real service applies to them.
Module XeroApi
    ' Each collection and the field that identifies its records.
    ReadOnly IdFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"Accounts", "AccountID"}, {"TaxRates", "TaxType"}, {"Currencies", "Code"}, {"TrackingCategories", "TrackingCategoryID"},
        {"ContactGroups", "ContactGroupID"}, {"BrandingThemes", "BrandingThemeID"}, {"Contacts", "ContactID"}, {"Items", "ItemID"},
        {"Invoices", "InvoiceID"}, {"CreditNotes", "CreditNoteID"}, {"Quotes", "QuoteID"}, {"PurchaseOrders", "PurchaseOrderID"},
        {"ManualJournals", "ManualJournalID"}, {"Payments", "PaymentID"}, {"BatchPayments", "BatchPaymentID"},
        {"Overpayments", "OverpaymentID"}, {"BankTransactions", "BankTransactionID"}}
    ' Number field and prefix of each document kind; bills and supplier credit notes keep the number they are given.
    ReadOnly Numbering As New Dictionary(Of String, String()) From {
        {"Invoices", {"InvoiceNumber", "INV-"}}, {"CreditNotes", {"CreditNoteNumber", "CN-"}},
        {"Quotes", {"QuoteNumber", "QU-"}}, {"PurchaseOrders", {"PurchaseOrderNumber", "PO-"}}}
    ' Fields the service keeps itself; posted values for them are ignored.
    ReadOnly ServerFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "UpdatedDateUTC", "StatusAttributeString", "ValidationErrors", "Warnings", "HasValidationErrors", "HasErrors", "HasAttachments"}

    ' The store a first start builds from seed.json: each organisation becomes a tenant, its records get IDs.
    Function SeedStore(seed As JToken) As JObject
        Dim root As New JObject From {{"Limits", seed("Limits")}, {"Tokens", New JObject}, {"Connections", New JArray}, {"Tenants", New JObject}}
        For Each org As JObject In seed("Organisations")
            Dim id As String = NewId()
            org("Organisation")("OrganisationID") = id
            org("Organisation")("CreatedDateUTC") = Stamp()
            For Each p In org.Properties.Where(Function(x) IdFields.ContainsKey(x.Name) AndAlso IdFields(x.Name).EndsWith("ID"))
                For Each rec As JObject In p.Value
                    rec(IdFields(p.Name)) = NewId()
                    rec("UpdatedDateUTC") = Stamp()
                    For Each opt As JObject In Arr(rec("Options"))
                        opt("TrackingOptionID") = NewId()
                    Next
                Next
            Next
            root("Tenants")(id) = org
        Next
        Return root
    End Function

    ' One API request for tenant t; seg is the path after api.xro/2.0/. status is set for the reply.
    Function Serve(t As JObject, method As String, seg As String(), q As Dictionary(Of String, String), ims As String, body As String, ByRef status As Integer) As JToken
        If seg(0).StartsWith("Organisation", StringComparison.OrdinalIgnoreCase) AndAlso method = "GET" Then
            Return Envelope("Organisations", New JArray(t("Organisation").DeepClone()))
        End If
        Dim coll As String = IdFields.Keys.FirstOrDefault(Function(k) k.Equals(seg(0), StringComparison.OrdinalIgnoreCase))
        Dim id As String = If(seg.Length > 1, seg(1), "")
        Dim action As String = If(seg.Length > 2, seg(2).ToLowerInvariant, "")
        If coll Is Nothing OrElse (id <> "" AndAlso Find(t, coll, id) Is Nothing) OrElse
           Not {"", "history", "email", "allocations"}.Contains(action) OrElse (action = "email" AndAlso coll <> "Invoices") OrElse
           (action = "allocations" AndAlso coll <> "Overpayments") Then
            status = 404
            Return New JObject From {{"Message", "The resource you're looking for cannot be found"}}
        End If
        If method = "GET" Then
            If action = "history" Then Return New JObject From {{"HistoryRecords", If(Value(t, "History." & id), New JArray)}}
            Try
                Return Envelope(coll, New JArray(Listing(t, coll, q, ims, id)))
            Catch ex As ArgumentException
                status = 400
                Return Fault("QueryParseException", ex.Message, New JArray)
            End Try
        End If
        ' Any method other than GET, POST or PUT gets a 405 here. The Xero API accepts DELETE on
        ' some endpoints, Items among them.
        If method <> "POST" AndAlso method <> "PUT" Then
            status = 405
            Return New JObject From {{"Message", method & " is not allowed here"}}
        End If
        Dim doc As JToken
        Try
            doc = If(body.Trim() = "", New JObject, ParseJson(body))
        Catch ex As Exception
            status = 400
            Return Fault("PostDataInvalidException", ex.Message, New JArray)
        End Try
        Select Case action
            Case "history" : Return AddHistory(t, id, doc, status)
            Case "email" : Return Email(t, id, status)
            Case "allocations" : Return Allocate(t, id, doc, status)
        End Select
        Dim items As JArray = If(TryCast(doc(coll), JArray), New JArray(doc))
        If id <> "" Then
            For Each d As JObject In items
                d(IdFields(coll)) = id
            Next
        End If
        Return SaveBatch(t, coll, items, method, Arg(q, "summarizeErrors").ToLowerInvariant = "false", status)
    End Function

#Region "Reading"
    ' GET filters: the record in the path, IDs lists, Statuses, If-Modified-Since, where, order and page (100 a page).
    Function Listing(t As JObject, coll As String, q As Dictionary(Of String, String), ims As String, id As String) As IEnumerable(Of JObject)
        Dim recs As IEnumerable(Of JObject) = Records(t, coll).Cast(Of JObject).ToList()
        If id <> "" Then Return recs.Where(Function(r) Same(r(IdFields(coll)), id)).Select(Function(r) CType(r.DeepClone(), JObject))
        For Each key In {"IDs", "ItemIDs", "InvoiceIDs", "ContactIDs", "Statuses"}
            If Arg(q, key) = "" Then Continue For
            Dim wanted = Arg(q, key).Split(","c).Select(Function(s) s.Trim().ToUpperInvariant).ToList()
            Dim field As String = If(key = "Statuses", StatusField(coll), If(key = "ContactIDs" AndAlso coll <> "Contacts", "Contact.ContactID", IdFields(coll)))
            recs = recs.Where(Function(r) wanted.Contains(Str(Value(r, field)).ToUpperInvariant)).ToList()
        Next
        ' Archived contacts are left out unless asked for; archived items are gone.
        If (coll = "Contacts" AndAlso Arg(q, "includeArchived").ToLowerInvariant <> "true" AndAlso Arg(q, "IDs") = "") OrElse coll = "Items" Then
            recs = recs.Where(Function(r) Str(Value(r, StatusField(coll))) <> "ARCHIVED").ToList()
        End If
        Dim since As Date? = If(ims Is Nothing, Nothing, ToDate(New JValue(ims)))
        If since.HasValue Then recs = recs.Where(Function(r) ToDate(r("UpdatedDateUTC")).GetValueOrDefault() > since.Value).ToList()
        If Arg(q, "where") <> "" Then recs = recs.Where(Function(r) Matches(r, Arg(q, "where"))).ToList()
        If Arg(q, "order") <> "" Then
            Dim parts As String() = Arg(q, "order").Trim().Split(" "c)
            Dim orderKey As Func(Of JObject, String) = Function(r) Str(Value(r, parts(0)))
            recs = If(parts.Last.Equals("DESC", StringComparison.OrdinalIgnoreCase), recs.OrderByDescending(orderKey, StringComparer.OrdinalIgnoreCase), recs.OrderBy(orderKey, StringComparer.OrdinalIgnoreCase)).ToList()
        End If
        If Arg(q, "page") <> "" Then recs = recs.Skip((CInt(Arg(q, "page")) - 1) * 100).Take(100).ToList()
        Return recs.Select(Function(r) CType(r.DeepClone(), JObject))
    End Function

    ' The where clauses the add-in sends: Field="x" or Field=="x" (also != and guid("x")), joined with "and".
    Function Matches(r As JObject, where As String) As Boolean
        For Each clause In Regex.Split(where.Trim(), "\s+and\s+", RegexOptions.IgnoreCase)
            ' Only clauses of the form Field = value, == or != (with the value optionally quoted
            ' or wrapped in guid()) and joined by "and" are matched. Anything else ends in a 400
            ' QueryParseException, including the or operator, comparisons and string methods such
            ' as Contains, all of which the Xero API evaluates.
            Dim m = Regex.Match(clause.Trim(), "^([\w.]+)\s*(==|=|!=)\s*(?:guid\()?""?([^""()]*)""?\)?$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New ArgumentException("The where clause '" & clause & "' is not supported here")
            Dim equal As Boolean = Str(Value(r, m.Groups(1).Value)).Equals(m.Groups(3).Value, StringComparison.OrdinalIgnoreCase)
            If equal = (m.Groups(2).Value = "!=") Then Return False
        Next
        Return True
    End Function

    Function StatusField(coll As String) As String
        Return If(coll = "Contacts", "ContactStatus", "Status")
    End Function
#End Region

#Region "Writing"
    ' With summarizeErrors=false each document passes or fails alone and the reply lists one entry per document,
    ' in order; otherwise one failure refuses the whole batch with a 400 naming the failures.
    Function SaveBatch(t As JObject, coll As String, items As JArray, method As String, oneByOne As Boolean, ByRef status As Integer) As JToken
        If Not oneByOne Then
            Dim failed As New JArray
            For Each d As JObject In items
                Dim errs = Check(t, coll, d, method)
                If errs.Count > 0 Then failed.Add(Refused(d, errs))
            Next
            If failed.Count > 0 Then
                status = 400
                Return Fault("ValidationException", "A validation exception occurred", failed)
            End If
        End If
        Dim results As New JArray
        For Each d As JObject In items
            Dim errs = If(oneByOne, Check(t, coll, d, method), New List(Of String))
            If errs.Count > 0 Then
                results.Add(Refused(d, errs))
            Else
                Dim saved = CType(Save(t, coll, d).DeepClone(), JObject)
                saved("StatusAttributeString") = "OK"
                results.Add(saved)
            End If
        Next
        Return Envelope(coll, results)
    End Function

    Function Check(t As JObject, coll As String, d As JObject, method As String) As List(Of String)
        Dim e As New List(Of String)
        NormaliseDates(d, e)
        Select Case coll
            Case "Accounts" : CheckAccount(t, d, method, e)
            Case "Contacts" : CheckContact(t, d, e)
            Case "Items" : CheckItem(t, d, e)
            Case "Invoices", "CreditNotes", "Quotes", "PurchaseOrders" : CheckDocument(t, coll, d, e)
            Case "ManualJournals" : CheckJournal(t, d, e)
            ' Every posted payment is checked as a new payment against an invoice or credit note.
            ' So a post that only sets an existing payment's Status to DELETED fails here with a
            ' not-found error, whereas the Xero API accepts it and deletes the payment.
            Case "Payments"
                Dim target As String = ""
                CheckSettle(FindTarget(t, d, target), "The invoice or credit note", Num(d("Amount")), e)
                PayAccount(t, d("Account"), e)
            Case "BatchPayments" : CheckBatchPayment(t, d, e)
            Case "BankTransactions" : CheckBankTransaction(t, d, e)
            ' Writes to every other collection are refused, TaxRates, TrackingCategories,
            ' ContactGroups and Currencies included. The Xero API does let those be created.
            Case Else : e.Add(coll & " cannot be changed through this service")
        End Select
        Return e
    End Function

    Function Save(t As JObject, coll As String, d As JObject) As JObject
        Select Case coll
            Case "Accounts"
                Dim a = Upsert(t, coll, d, AccountFor(t, d))
                If a("Status") Is Nothing Then a("Status") = "ACTIVE"
                If Str(a("Type")) = "BANK" AndAlso a("CurrencyCode") Is Nothing Then a("CurrencyCode") = t("Organisation")("BaseCurrency")
                Return a
            Case "Contacts"
                MoveStatus(d, "ContactStatus")
                Dim c = Upsert(t, coll, d, ContactFor(t, d))
                If c("ContactStatus") Is Nothing Then c("ContactStatus") = "ACTIVE"
                Return c
            Case "Items"
                MoveStatus(d, "Status")
                Return Upsert(t, coll, d, ItemFor(t, d))
            Case "Invoices", "CreditNotes", "Quotes", "PurchaseOrders" : Return SaveDocument(t, coll, d)
            Case "ManualJournals"
                Dim j = Upsert(t, coll, d, Find(t, coll, Str(d("ManualJournalID"))))
                If j("Date") Is Nothing Then j("Date") = Today()
                If j("Status") Is Nothing Then j("Status") = "DRAFT"
                If j("LineAmountTypes") Is Nothing Then j("LineAmountTypes") = "NoTax"
                If j("ShowOnCashBasisReports") Is Nothing Then j("ShowOnCashBasisReports") = True
                Return j
            Case "Payments"
                Dim target As String = ""
                Return Pay(t, FindTarget(t, d, target), target, PayAccount(t, d("Account"), New List(Of String)), Num(d("Amount")), d, "")
            Case "BatchPayments" : Return SaveBatchPayment(t, d)
            Case Else : Return SaveBankTransaction(t, d)
        End Select
    End Function

    ' Copies the posted fields over the record (a new one when cur is Nothing), except those the service keeps, and stamps it.
    Function Upsert(t As JObject, coll As String, d As JObject, cur As JObject) As JObject
        If cur Is Nothing Then
            cur = New JObject From {{IdFields(coll), NewId()}}
            Records(t, coll).Add(cur)
        End If
        For Each p In d.Properties
            If p.Name.Equals(IdFields(coll), StringComparison.OrdinalIgnoreCase) OrElse ServerFields.Contains(p.Name) Then Continue For
            Dim have = cur.Property(p.Name, StringComparison.OrdinalIgnoreCase)
            If have IsNot Nothing Then have.Value = p.Value.DeepClone() Else cur.Add(p.Name, p.Value.DeepClone())
        Next
        cur("UpdatedDateUTC") = Stamp()
        Return cur
    End Function

    ' The add-in archives contacts and items with a "status" field; the record keeps it under its own status field.
    Sub MoveStatus(d As JObject, field As String)
        Dim s = d.Property("Status", StringComparison.OrdinalIgnoreCase)
        If s Is Nothing Then Return
        s.Remove()
        d(field) = s.Value
    End Sub

    Sub NormaliseDates(d As JObject, e As List(Of String))
        For Each p In d.Properties.Where(Function(x) x.Name.EndsWith("Date", StringComparison.OrdinalIgnoreCase)).ToList()
            Dim day As Date? = ToDate(p.Value)
            If day.HasValue Then p.Value = DayText(day.Value) Else e.Add("'" & Str(p.Value) & "' is not a valid " & p.Name)
        Next
    End Sub
#End Region

#Region "Accounts, contacts, items"
    Function AccountFor(t As JObject, d As JObject) As JObject
        Return If(Find(t, "Accounts", Str(d("AccountID"))), FindBy(t, "Accounts", "Code", Str(d("Code"))))
    End Function

    ' PUT creates (its Code must be new), POST updates the account named by AccountID or Code.
    Sub CheckAccount(t As JObject, d As JObject, method As String, e As List(Of String))
        Dim cur = If(method = "PUT", Nothing, AccountFor(t, d))
        If method = "POST" AndAlso cur Is Nothing Then
            e.Add("The account could not be found")
            Return
        End If
        Dim type As String = Str(If(Value(d, "Type"), Value(cur, "Type")))
        Dim code As String = Str(If(Value(d, "Code"), Value(cur, "Code")))
        Dim name As String = Str(If(Value(d, "Name"), Value(cur, "Name")))
        If name = "" Then e.Add("Please enter a Name.")
        If ApplyTo(type) = "" Then e.Add("Please select a valid account Type.")
        If code = "" AndAlso type <> "BANK" Then e.Add("Please enter a Code.")
        If type = "BANK" AndAlso Str(If(Value(d, "BankAccountNumber"), Value(cur, "BankAccountNumber"))) = "" Then e.Add("Please enter a Bank Account Number.")
        Dim others = Records(t, "Accounts").Cast(Of JObject).Where(Function(a) a IsNot cur).ToList()
        If code <> "" AndAlso others.Any(Function(a) Same(a("Code"), code)) Then e.Add("Please enter a unique Code.")
        If name <> "" AndAlso others.Any(Function(a) Same(a("Name"), name)) Then e.Add("Please enter a unique Name.")
        If Str(d("TaxType")) <> "" Then CheckTax(t, Str(d("TaxType")), New JObject From {{"Type", type}}, e)
    End Sub

    ' A contact is matched by ContactID, then ContactNumber; otherwise it is new.
    Function ContactFor(t As JObject, d As JObject) As JObject
        Return If(Find(t, "Contacts", Str(d("ContactID"))), FindBy(t, "Contacts", "ContactNumber", Str(d("ContactNumber"))))
    End Function

    Sub CheckContact(t As JObject, d As JObject, e As List(Of String))
        If Str(d("ContactID")) <> "" AndAlso Find(t, "Contacts", Str(d("ContactID"))) Is Nothing Then
            e.Add("The contact with ContactID '" & Str(d("ContactID")) & "' could not be found")
            Return
        End If
        Dim cur = ContactFor(t, d)
        Dim name As String = Str(If(Value(d, "Name"), Value(cur, "Name"))).Trim()
        If name = "" Then
            e.Add("The contact name must not be empty.")
        ElseIf Records(t, "Contacts").Cast(Of JObject).Any(Function(c) c IsNot cur AndAlso Str(c("ContactStatus")) <> "ARCHIVED" AndAlso Same(c("Name"), name)) Then
            e.Add("The contact name " & name & " is already assigned to another contact. The contact name must be unique across all active contacts.")
        End If
        For Each f In {"AccountsReceivableTaxType", "AccountsPayableTaxType"}
            If Str(d(f)) <> "" Then CheckTax(t, Str(d(f)), Nothing, e)
        Next
        For Each f In {"SalesDefaultAccountCode", "PurchasesDefaultAccountCode"}
            If Str(d(f)) <> "" Then CheckAccountCode(t, Str(d(f)), e)
        Next
        If Str(d("DefaultCurrency")) <> "" Then CheckCurrency(t, Str(d("DefaultCurrency")), e)
    End Sub

    ' An item is matched by ItemID, then Code; otherwise it is new.
    Function ItemFor(t As JObject, d As JObject) As JObject
        Return If(Find(t, "Items", Str(d("ItemID"))), FindBy(t, "Items", "Code", Str(d("Code"))))
    End Function

    Sub CheckItem(t As JObject, d As JObject, e As List(Of String))
        If Str(d("ItemID")) <> "" AndAlso Find(t, "Items", Str(d("ItemID"))) Is Nothing Then
            e.Add("The item with ItemID '" & Str(d("ItemID")) & "' could not be found")
            Return
        End If
        Dim cur = ItemFor(t, d)
        Dim code As String = Str(If(Value(d, "Code"), Value(cur, "Code")))
        If code = "" Then
            e.Add("Item code is required.")
        ElseIf Records(t, "Items").Cast(Of JObject).Any(Function(i) i IsNot cur AndAlso Same(i("Code"), code)) Then
            e.Add("Item code '" & code & "' is already in use.")
        End If
        For Each f In {"SalesDetails.AccountCode", "PurchaseDetails.AccountCode", "PurchaseDetails.COGSAccountCode", "InventoryAssetAccountCode"}
            If Str(Value(d, f)) <> "" Then CheckAccountCode(t, Str(Value(d, f)), e)
        Next
        For Each f In {"SalesDetails.TaxType", "PurchaseDetails.TaxType"}
            If Str(Value(d, f)) <> "" Then CheckTax(t, Str(Value(d, f)), Nothing, e)
        Next
    End Sub
#End Region

#Region "Documents and journals"
    Sub CheckDocument(t As JObject, coll As String, d As JObject, e As List(Of String))
        Dim id As String = Str(d(IdFields(coll)))
        Dim cur = Find(t, coll, id)
        If id <> "" AndAlso cur Is Nothing Then
            e.Add("The document with " & IdFields(coll) & " '" & id & "' could not be found")
        ElseIf cur IsNot Nothing AndAlso ({"PAID", "VOIDED", "DELETED"}.Contains(Str(cur("Status"))) OrElse
                {"Payments", "Allocations", "Overpayments", "CreditNotes"}.Any(Function(f) Arr(cur(f)).Count > 0)) Then
            e.Add("Document not of valid status for modification")
        End If
        Dim type As String = Str(If(Value(d, "Type"), Value(cur, "Type")))
        If coll = "Invoices" AndAlso type <> "ACCREC" AndAlso type <> "ACCPAY" Then e.Add("Invoice Type must be ACCREC or ACCPAY")
        If coll = "CreditNotes" AndAlso type <> "ACCRECCREDIT" AndAlso type <> "ACCPAYCREDIT" Then e.Add("Credit note Type must be ACCRECCREDIT or ACCPAYCREDIT")
        Dim number As String = Str(d("InvoiceNumber"))
        If coll = "Invoices" AndAlso type = "ACCREC" AndAlso number <> "" AndAlso Records(t, coll).Cast(Of JObject).Any(Function(i) i IsNot cur AndAlso
                Str(i("Type")) = "ACCREC" AndAlso Same(i("InvoiceNumber"), number) AndAlso Not {"DELETED", "VOIDED"}.Contains(Str(i("Status")))) Then
            e.Add("Invoice # must be unique.")
        End If
        CheckContactRef(t, d, e)
        If Str(d("CurrencyCode")) <> "" Then CheckCurrency(t, Str(d("CurrencyCode")), e)
        For Each li As JObject In Arr(d("LineItems"))
            CheckLine(t, li, e)
        Next
    End Sub

    Function SaveDocument(t As JObject, coll As String, d As JObject) As JObject
        Dim o = Upsert(t, coll, d, Find(t, coll, Str(d(IdFields(coll)))))
        Dim contact = Find(t, "Contacts", Str(Value(o, "Contact.ContactID")))
        o("Contact") = New JObject From {{"ContactID", contact("ContactID")}, {"Name", contact("Name")}}
        Dim sales As Boolean = coll <> "PurchaseOrders" AndAlso Not Str(o("Type")).StartsWith("ACCPAY")
        If o("Date") Is Nothing Then o("Date") = Today()
        If o("Status") Is Nothing Then o("Status") = "DRAFT"
        If o("LineAmountTypes") Is Nothing Then o("LineAmountTypes") = "Exclusive"
        If o("CurrencyCode") Is Nothing Then o("CurrencyCode") = t("Organisation")("BaseCurrency")
        ' A missing or zero rate becomes 1 even when CurrencyCode is not the base currency. For a
        ' foreign-currency document without a rate, the Xero API fills in its own daily rate
        ' instead.
        If Num(o("CurrencyRate")) = 0 Then o("CurrencyRate") = 1.0
        Totals(t, o, sales)
        Dim numberField As String = Numbering(coll)(0)
        If Str(o(numberField)) = "" AndAlso (sales OrElse coll = "PurchaseOrders") Then o(numberField) = NextNumber(t, coll)
        If coll = "Invoices" Then
            If o("DueDate") Is Nothing Then o("DueDate") = DueDate(t, o, contact, sales)
            o("AmountPaid") = 0.0
            o("AmountCredited") = 0.0
            o("AmountDue") = o("Total")
            For Each f In {"Payments", "CreditNotes", "Overpayments", "Prepayments"}
                o(f) = New JArray
            Next
        ElseIf coll = "CreditNotes" Then
            o("RemainingCredit") = o("Total")
            o("Allocations") = New JArray
            o("Payments") = New JArray
        End If
        Return o
    End Function

    ' Line and document totals: Exclusive adds tax to the line amounts, Inclusive takes it out of them, NoTax has none.
    ' A line without an account or tax type takes them from its item and account.
    Sub Totals(t As JObject, o As JObject, sales As Boolean)
        Dim kind As String = Str(o("LineAmountTypes")).ToUpperInvariant
        Dim subTotal As Double = 0, tax As Double = 0
        For Each li As JObject In Arr(o("LineItems"))
            If li("LineItemID") Is Nothing Then li("LineItemID") = NewId()
            Dim item = FindBy(t, "Items", "Code", Str(li("ItemCode")))
            Dim itemAccount = Value(item, If(sales, "SalesDetails.AccountCode", "PurchaseDetails.AccountCode"))
            If li("AccountCode") Is Nothing AndAlso itemAccount IsNot Nothing Then li("AccountCode") = itemAccount
            Dim account = FindBy(t, "Accounts", "Code", Str(li("AccountCode")))
            If li("TaxType") Is Nothing AndAlso kind <> "NOTAX" AndAlso account IsNot Nothing AndAlso account("TaxType") IsNot Nothing Then li("TaxType") = account("TaxType")
            Dim qty As Double = If(li("Quantity") Is Nothing, 1, Num(li("Quantity")))
            Dim amount As Double = If(li("LineAmount") IsNot Nothing, Num(li("LineAmount")),
                                      Round2(qty * Num(li("UnitAmount")) * (1 - Num(li("DiscountRate")) / 100) - Num(li("DiscountAmount"))))
            Dim rate As Double = Num(Value(FindBy(t, "TaxRates", "TaxType", Str(li("TaxType"))), "EffectiveRate"))
            Dim lineTax As Double = If(kind = "NOTAX", 0, If(li("TaxAmount") IsNot Nothing, Num(li("TaxAmount")),
                                       Round2(If(kind = "INCLUSIVE", amount - amount / (1 + rate / 100), amount * rate / 100))))
            li("Quantity") = qty
            ' The unitdp query option is ignored. A unit amount derived from the line amount keeps
            ' four decimals, and a posted one is stored as given. The Xero API rounds unit amounts
            ' to two decimals unless unitdp=4 is passed.
            If li("UnitAmount") Is Nothing AndAlso qty <> 0 Then li("UnitAmount") = Math.Round(amount / qty, 4)
            li("LineAmount") = amount
            li("TaxAmount") = lineTax
            subTotal += If(kind = "INCLUSIVE", amount - lineTax, amount)
            tax += lineTax
        Next
        o("SubTotal") = Round2(subTotal)
        o("TotalTax") = Round2(tax)
        o("Total") = Round2(subTotal + tax)
    End Sub

    ' Due date from the contact's payment terms for the side (Sales or Bills), else the organisation's.
    Function DueDate(t As JObject, o As JObject, contact As JObject, sales As Boolean) As String
        Dim side As String = "PaymentTerms." & If(sales, "Sales", "Bills")
        Dim terms = Value(contact, side)
        If Str(Value(terms, "Type")) = "" Then terms = Value(t("Organisation"), side)
        Dim d As Date = ToDate(o("Date")).Value
        Dim n As Integer = CInt(Num(Value(terms, "Day")))
        Select Case Str(Value(terms, "Type"))
            Case "DAYSAFTERBILLDATE" : d = d.AddDays(n)
            Case "DAYSAFTERBILLMONTH" : d = New Date(d.Year, d.Month, 1).AddMonths(1).AddDays(n - 1)
            Case "OFCURRENTMONTH" : d = New Date(d.Year, d.Month, Math.Max(1, Math.Min(n, Date.DaysInMonth(d.Year, d.Month))))
            Case "OFFOLLOWINGMONTH"
                d = d.AddMonths(1)
                d = New Date(d.Year, d.Month, Math.Max(1, Math.Min(n, Date.DaysInMonth(d.Year, d.Month))))
        End Select
        Return DayText(d)
    End Function

    ' The next number of the document kind that no document of the collection uses yet.
    Function NextNumber(t As JObject, coll As String) As String
        If t("Counters") Is Nothing Then t("Counters") = New JObject
        Dim prefix As String = Numbering(coll)(1)
        Dim n As Integer = CInt(Num(t("Counters")(prefix)))
        Do
            n += 1
        Loop While FindBy(t, coll, Numbering(coll)(0), prefix & n.ToString("0000")) IsNot Nothing
        t("Counters")(prefix) = n
        Return prefix & n.ToString("0000")
    End Function

    ' A journal needs a narration, two or more lines with valid accounts and tax types, and debits equal to credits.
    Sub CheckJournal(t As JObject, d As JObject, e As List(Of String))
        If Str(d("ManualJournalID")) <> "" AndAlso Find(t, "ManualJournals", Str(d("ManualJournalID"))) Is Nothing Then e.Add("The manual journal could not be found")
        If Str(d("Narration")).Trim() = "" Then e.Add("Narration must not be empty")
        Dim lines = Arr(d("JournalLines"))
        If lines.Count < 2 Then e.Add("A manual journal must have at least two lines")
        Dim debit As Double = 0, credit As Double = 0
        For Each li As JObject In lines
            If Str(li("AccountCode")) = "" Then e.Add("Each journal line must have an account code")
            CheckLine(t, li, e)
            If Num(li("LineAmount")) > 0 Then debit += Num(li("LineAmount")) Else credit -= Num(li("LineAmount"))
        Next
        If Round2(debit) <> Round2(credit) Then e.Add("The total debits (" & debit.ToString("0.00", CultureInfo.InvariantCulture) & ") must equal total credits (" & credit.ToString("0.00", CultureInfo.InvariantCulture) & ")")
    End Sub

    Function CheckContactRef(t As JObject, d As JObject, e As List(Of String)) As JObject
        Dim id As String = Str(Value(d, "Contact.ContactID"))
        If id = "" Then
            e.Add("A Contact must be specified for this type of transaction")
            Return Nothing
        End If
        Dim c = Find(t, "Contacts", id)
        If c Is Nothing Then e.Add("The contact with ContactID '" & id & "' could not be found")
        Return c
    End Function

    Sub CheckLine(t As JObject, li As JObject, e As List(Of String))
        If Str(li("ItemCode")) <> "" AndAlso FindBy(t, "Items", "Code", Str(li("ItemCode"))) Is Nothing Then e.Add("Item code '" & Str(li("ItemCode")) & "' is not valid")
        Dim account As JObject = Nothing
        If Str(li("AccountCode")) <> "" Then account = CheckAccountCode(t, Str(li("AccountCode")), e, True)
        If Str(li("TaxType")) <> "" Then CheckTax(t, Str(li("TaxType")), account, e)
    End Sub

    Function CheckAccountCode(t As JObject, code As String, e As List(Of String), Optional notBank As Boolean = False) As JObject
        Dim a = FindBy(t, "Accounts", "Code", code)
        If a Is Nothing OrElse Str(a("Status")) <> "ACTIVE" OrElse (notBank AndAlso Str(a("Type")) = "BANK") Then
            e.Add("Account code '" & code & "' is not a valid code for this document.")
            Return Nothing
        End If
        Return a
    End Function

    ' The tax rate must be active and, for a line's account, allowed on that account's class.
    Sub CheckTax(t As JObject, taxType As String, account As JObject, e As List(Of String))
        Dim r = FindBy(t, "TaxRates", "TaxType", taxType)
        If r Is Nothing OrElse Str(r("Status")) <> "ACTIVE" OrElse
           (account IsNot Nothing AndAlso Str(r("CanApplyTo" & ApplyTo(Str(account("Type"))))) = "false") Then
            e.Add("The TaxType code '" & taxType & "' does not exist or cannot be used for this type of transaction.")
        End If
    End Sub

    Sub CheckCurrency(t As JObject, code As String, e As List(Of String))
        If FindBy(t, "Currencies", "Code", code) Is Nothing Then e.Add("Organisation is not subscribed to currency " & code)
    End Sub

    ' The CanApplyTo... class of an account type; "" for a type the service does not know.
    Function ApplyTo(type As String) As String
        Select Case type
            Case "BANK", "CURRENT", "FIXED", "NONCURRENT", "PREPAYMENT", "INVENTORY" : Return "Assets"
            Case "CURRLIAB", "LIABILITY", "TERMLIAB", "PAYGLIABILITY", "SUPERANNUATIONLIABILITY" : Return "Liabilities"
            Case "EQUITY" : Return "Equity"
            Case "DIRECTCOSTS", "EXPENSE", "OVERHEADS", "DEPRECIATN", "WAGESEXPENSE", "SUPERANNUATIONEXPENSE" : Return "Expenses"
            Case "REVENUE", "SALES", "OTHERINCOME" : Return "Revenue"
        End Select
        Return ""
    End Function
#End Region

#Region "Payments, batch payments, overpayments"
    ' The invoice or credit note a payment names, by ID or number; coll is set to its collection.
    Function FindTarget(t As JObject, d As JObject, ByRef coll As String) As JObject
        If d("Invoice") IsNot Nothing Then
            coll = "Invoices"
            Return If(Find(t, coll, Str(Value(d, "Invoice.InvoiceID"))), FindBy(t, coll, "InvoiceNumber", Str(Value(d, "Invoice.InvoiceNumber"))))
        End If
        coll = "CreditNotes"
        Return If(Find(t, coll, Str(Value(d, "CreditNote.CreditNoteID"))), FindBy(t, coll, "CreditNoteNumber", Str(Value(d, "CreditNote.CreditNoteNumber"))))
    End Function

    ' What an invoice still owes, or what a credit note or overpayment still has to give.
    Function Outstanding(doc As JObject) As Double
        Return Num(If(doc("AmountDue"), doc("RemainingCredit")))
    End Function

    Sub CheckSettle(doc As JObject, what As String, amount As Double, e As List(Of String))
        If doc Is Nothing Then
            e.Add(what & " could not be found")
            Return
        End If
        If Str(doc("Status")) <> "AUTHORISED" Then e.Add("Payments can only be made against authorised documents")
        If amount <= 0 Then
            e.Add("Payment amount must be greater than zero")
        ElseIf amount > Outstanding(doc) + 0.005 Then
            e.Add("Payment amount exceeds the amount outstanding on this document")
        End If
    End Sub

    ' A payment's account (by AccountID or Code) must be a bank account or take payments.
    Function PayAccount(t As JObject, ref As JToken, e As List(Of String)) As JObject
        Dim a = If(Find(t, "Accounts", Str(Value(ref, "AccountID"))), FindBy(t, "Accounts", "Code", Str(Value(ref, "Code"))))
        If a Is Nothing Then
            e.Add("The payment account could not be found")
        ElseIf Str(a("Type")) <> "BANK" AndAlso Str(a("EnablePaymentsToAccount")) <> "true" Then
            e.Add("Account type is invalid for making a payment to/from")
        End If
        Return a
    End Function

    ' Records a payment of amount from account acc against doc and settles doc with it.
    Function Pay(t As JObject, doc As JObject, coll As String, acc As JObject, amount As Double, src As JObject, batchId As String) As JObject
        Dim p As New JObject From {
            {"PaymentID", NewId()}, {"Date", If(src("Date"), New JValue(Today()))}, {"Amount", amount}, {"Reference", Str(src("Reference"))},
            {"CurrencyRate", If(Num(src("CurrencyRate")) = 0, 1.0, Num(src("CurrencyRate")))}, {"IsReconciled", Str(src("IsReconciled")) = "true"},
            {"PaymentType", Str(doc("Type")).Replace("ACCRECCREDIT", "ARCREDIT").Replace("ACCPAYCREDIT", "APCREDIT") & "PAYMENT"}, {"Status", "AUTHORISED"},
            {"Account", New JObject From {{"AccountID", acc("AccountID")}, {"Code", acc("Code")}, {"Name", acc("Name")}}}}
        If batchId <> "" Then p("BatchPaymentID") = batchId
        Dim entry As New JObject From {{"PaymentID", p("PaymentID")}, {"Date", p("Date")}, {"Amount", amount}, {"Reference", p("Reference")}, {"CurrencyRate", p("CurrencyRate")}}
        If batchId <> "" Then entry("BatchPaymentID") = batchId
        Settle(doc, amount, entry, "Payments", "AmountPaid")
        p(If(coll = "Invoices", "Invoice", "CreditNote")) = Summary(doc, coll)
        p("UpdatedDateUTC") = Stamp()
        Records(t, "Payments").Add(p)
        Return p
    End Function

    ' Takes amount off what doc owes (adding it to paidField on an invoice) and lists entry on it; nothing left makes it PAID.
    Sub Settle(doc As JObject, amount As Double, entry As JObject, listName As String, paidField As String)
        If doc("AmountDue") IsNot Nothing Then
            doc(paidField) = Round2(Num(doc(paidField)) + amount)
            doc("AmountDue") = Round2(Num(doc("AmountDue")) - amount)
        Else
            doc("RemainingCredit") = Round2(Num(doc("RemainingCredit")) - amount)
        End If
        If doc(listName) Is Nothing Then doc(listName) = New JArray
        CType(doc(listName), JArray).Add(entry)
        If Outstanding(doc) <= 0.005 Then
            doc("Status") = "PAID"
            doc("FullyPaidOnDate") = entry("Date")
        End If
        doc("UpdatedDateUTC") = Stamp()
    End Sub

    Function Summary(doc As JObject, coll As String) As JObject
        Dim s As New JObject
        For Each f In {IdFields(coll), Numbering(coll)(0), "Type", "Contact", "Date", "DueDate", "Status", "Total", "AmountDue", "AmountPaid", "AmountCredited", "RemainingCredit", "CurrencyCode"}
            If doc(f) IsNot Nothing Then s(f) = doc(f).DeepClone()
        Next
        Return s
    End Function

    ' A batch pays several invoices of one kind from one account; each line is checked against what its invoice owes.
    Sub CheckBatchPayment(t As JObject, d As JObject, e As List(Of String))
        PayAccount(t, d("Account"), e)
        Dim lines = Arr(d("Payments"))
        If lines.Count = 0 Then e.Add("A batch payment must have at least one payment")
        Dim owed As New Dictionary(Of JObject, Double)
        For Each l As JObject In lines
            Dim inv = Find(t, "Invoices", Str(Value(l, "Invoice.InvoiceID")))
            If inv IsNot Nothing Then owed(inv) = If(owed.ContainsKey(inv), owed(inv), 0) + Num(l("Amount"))
            CheckSettle(inv, "The invoice '" & Str(Value(l, "Invoice.InvoiceID")) & "'", If(inv Is Nothing, 0, owed(inv)), e)
        Next
        If owed.Keys.Select(Function(i) Str(i("Type"))).Distinct().Count() > 1 Then e.Add("A batch payment cannot mix sales invoices and bills")
    End Sub

    Function SaveBatchPayment(t As JObject, d As JObject) As JObject
        Dim acc = PayAccount(t, d("Account"), New List(Of String))
        Dim b = Upsert(t, "BatchPayments", d, Nothing)
        If b("Date") Is Nothing Then b("Date") = Today()
        Dim total As Double = 0
        For Each l As JObject In Arr(b("Payments"))
            Dim inv = Find(t, "Invoices", Str(Value(l, "Invoice.InvoiceID")))
            Dim p = Pay(t, inv, "Invoices", acc, Num(l("Amount")), New JObject From {{"Date", b("Date")}, {"Reference", If(l("Reference"), b("Reference"))}}, Str(b("BatchPaymentID")))
            l("PaymentID") = p("PaymentID")
            l("Amount") = Num(l("Amount"))
            l("Invoice") = Summary(inv, "Invoices")
            total += Num(l("Amount"))
            b("Type") = If(Str(inv("Type")) = "ACCPAY", "PAYBATCH", "RECBATCH")
        Next
        b("Account") = New JObject From {{"AccountID", acc("AccountID")}, {"Code", acc("Code")}, {"Name", acc("Name")}}
        b("Status") = "AUTHORISED"
        b("TotalAmount") = Round2(total)
        If b("IsReconciled") Is Nothing Then b("IsReconciled") = False
        Return b
    End Function

    Function BankAccountOf(t As JObject, d As JObject) As JObject
        Dim a = If(Find(t, "Accounts", Str(Value(d, "BankAccount.AccountID"))), FindBy(t, "Accounts", "Code", Str(Value(d, "BankAccount.Code"))))
        Return If(a IsNot Nothing AndAlso Str(a("Type")) = "BANK", a, Nothing)
    End Function

    Sub CheckBankTransaction(t As JObject, d As JObject, e As List(Of String))
        Dim type As String = Str(d("Type"))
        If Not {"RECEIVE", "SPEND", "RECEIVE-OVERPAYMENT", "SPEND-OVERPAYMENT"}.Contains(type) Then e.Add("'" & type & "' is not a bank transaction Type this service keeps")
        CheckContactRef(t, d, e)
        If BankAccountOf(t, d) Is Nothing Then e.Add("The BankAccount could not be found or is not a bank account")
        If Arr(d("LineItems")).Count = 0 Then e.Add("A bank transaction must have at least one line item")
        If Not type.EndsWith("OVERPAYMENT") Then
            For Each li As JObject In Arr(d("LineItems"))
                CheckLine(t, li, e)
            Next
        End If
    End Sub

    ' A RECEIVE- or SPEND-OVERPAYMENT also opens an overpayment for its contact with the whole amount as credit.
    Function SaveBankTransaction(t As JObject, d As JObject) As JObject
        Dim b = Upsert(t, "BankTransactions", d, Nothing)
        Dim contact = Find(t, "Contacts", Str(Value(b, "Contact.ContactID")))
        Dim bank = BankAccountOf(t, d)
        b("Contact") = New JObject From {{"ContactID", contact("ContactID")}, {"Name", contact("Name")}}
        b("BankAccount") = New JObject From {{"AccountID", bank("AccountID")}, {"Code", bank("Code")}, {"Name", bank("Name")}}
        If b("Date") Is Nothing Then b("Date") = Today()
        If b("Status") Is Nothing Then b("Status") = "AUTHORISED"
        If b("CurrencyCode") Is Nothing Then b("CurrencyCode") = If(bank("CurrencyCode"), t("Organisation")("BaseCurrency"))
        Dim overpayment As Boolean = Str(b("Type")).EndsWith("OVERPAYMENT")
        If overpayment Then b("LineAmountTypes") = "NoTax"
        If b("LineAmountTypes") Is Nothing Then b("LineAmountTypes") = "Exclusive"
        Totals(t, b, Str(b("Type")).StartsWith("RECEIVE"))
        If overpayment Then
            Dim op As New JObject From {
                {"OverpaymentID", NewId()}, {"Type", b("Type")}, {"Contact", b("Contact")}, {"Date", b("Date")}, {"Status", "AUTHORISED"},
                {"LineAmountTypes", "NoTax"}, {"LineItems", b("LineItems")}, {"SubTotal", b("SubTotal")}, {"TotalTax", b("TotalTax")},
                {"Total", b("Total")}, {"RemainingCredit", b("Total")}, {"CurrencyCode", b("CurrencyCode")}, {"CurrencyRate", 1.0},
                {"Reference", Str(b("Reference"))}, {"Allocations", New JArray}, {"UpdatedDateUTC", Stamp()}}
            Records(t, "Overpayments").Add(op)
            b("OverpaymentID") = op("OverpaymentID")
        End If
        Return b
    End Function

    ' PUT Overpayments/{id}/Allocations: part of the credit goes to an authorised invoice of the same contact, kind and
    ' currency; the invoice owes less and the overpayment has less left.
    Function Allocate(t As JObject, id As String, doc As JToken, ByRef status As Integer) As JToken
        Dim op = Find(t, "Overpayments", id)
        Dim items As JArray = If(TryCast(doc("Allocations"), JArray), New JArray(doc))
        Dim failed As New JArray
        For Each a As JObject In items
            Dim e As New List(Of String)
            NormaliseDates(a, e)
            Dim inv = Find(t, "Invoices", Str(Value(a, "Invoice.InvoiceID")))
            CheckSettle(inv, "The invoice", Num(a("Amount")), e)
            If inv IsNot Nothing AndAlso (Not Same(Value(inv, "Contact.ContactID"), Str(Value(op, "Contact.ContactID"))) OrElse
                Str(inv("Type")) <> If(Str(op("Type")).StartsWith("RECEIVE"), "ACCREC", "ACCPAY") OrElse Str(inv("CurrencyCode")) <> Str(op("CurrencyCode"))) Then
                e.Add("The invoice must be of the same contact, kind and currency as the overpayment")
            End If
            If Num(a("Amount")) > Num(op("RemainingCredit")) + 0.005 Then e.Add("The amount exceeds the credit remaining on the overpayment")
            If e.Count > 0 Then failed.Add(Refused(a, e))
        Next
        If failed.Count > 0 Then
            status = 400
            Return Fault("ValidationException", "A validation exception occurred", failed)
        End If
        Dim results As New JArray
        For Each a As JObject In items
            Dim inv = Find(t, "Invoices", Str(Value(a, "Invoice.InvoiceID")))
            Dim amount As Double = Num(a("Amount"))
            Dim day As JToken = If(a("Date"), New JValue(Today()))
            Settle(inv, amount, New JObject From {{"OverpaymentID", id}, {"Amount", amount}, {"Date", day}}, "Overpayments", "AmountCredited")
            Dim allocation As New JObject From {{"AllocationID", NewId()}, {"Amount", amount}, {"Date", day}, {"Invoice", Summary(inv, "Invoices")}}
            Settle(op, amount, allocation, "Allocations", "")
            results.Add(allocation.DeepClone())
        Next
        Return Envelope("Allocations", results)
    End Function
#End Region

#Region "History and email"
    Function Note(t As JObject, id As String, changes As String, details As String) As JObject
        If t("History") Is Nothing Then t("History") = New JObject
        If t("History")(id) Is Nothing Then t("History")(id) = New JArray
        ' Every history record gets this same fixed User. The Xero API names the user or app that
        ' made the change.
        Dim r As New JObject From {{"Changes", changes}, {"DateUTC", Stamp()}, {"User", "XeroServer stand-in"}, {"Details", details}}
        CType(t("History")(id), JArray).Add(r)
        Return r
    End Function

    Function AddHistory(t As JObject, id As String, doc As JToken, ByRef status As Integer) As JToken
        Dim records = Arr(doc("HistoryRecords"))
        If records.Count = 0 OrElse records.Any(Function(r) Str(r("Details")).Trim() = "") Then
            status = 400
            Return Fault("ValidationException", "A validation exception occurred", New JArray(Refused(New JObject, New List(Of String) From {"History records must have Details"})))
        End If
        Return New JObject From {{"HistoryRecords", New JArray(records.Select(Function(r) Note(t, id, "Note", Str(r("Details"))).DeepClone()))}}
    End Function

    ' POST Invoices/{id}/Email: a sent-out sales invoice whose contact has an email address is marked sent; 204.
    Function Email(t As JObject, id As String, ByRef status As Integer) As JToken
        Dim inv = Find(t, "Invoices", id)
        Dim address As String = Str(Value(Find(t, "Contacts", Str(Value(inv, "Contact.ContactID"))), "EmailAddress"))
        Dim e As New List(Of String)
        If Str(inv("Type")) <> "ACCREC" Then e.Add("Only sales invoices can be emailed")
        If Not {"SUBMITTED", "AUTHORISED", "PAID"}.Contains(Str(inv("Status"))) Then e.Add("Only SUBMITTED, AUTHORISED or PAID invoices can be emailed")
        If address = "" Then e.Add("The contact does not have a valid email address")
        If e.Count > 0 Then
            status = 400
            Return Fault("ValidationException", "A validation exception occurred", New JArray(Refused(New JObject, e)))
        End If
        inv("SentToContact") = True
        Note(t, id, "Emailed", "Emailed to " & address)
        status = 204
        Return Nothing
    End Function
#End Region

#Region "Helpers"
    Function Envelope(coll As String, list As JArray) As JObject
        If coll = "Contacts" Then
            For Each c As JObject In list
                ApiShape(c, "Addresses", "AddressType", {"STREET", "POBOX"})
                ApiShape(c, "Phones", "PhoneType", {"DDI", "DEFAULT", "FAX", "MOBILE"})
            Next
        End If
        Return New JObject From {{"Id", NewId()}, {"Status", "OK"}, {"ProviderName", "XeroServer stand-in"}, {"DateTimeUTC", Stamp()}, {coll, list}}
    End Function

    ' The API answers every contact with one entry of each type, in its order; a type the contact has none of is blank.
    Sub ApiShape(c As JObject, listName As String, typeField As String, types As String())
        Dim have = Arr(c(listName))
        c(listName) = New JArray(types.Select(Function(ty) If(have.FirstOrDefault(Function(e) Same(e(typeField), ty)), New JObject From {{typeField, ty}})))
    End Sub

    ' The 400 body the add-in reads: Message and Elements[].ValidationErrors[].Message.
    Function Fault(type As String, message As String, elements As JArray) As JObject
        Return New JObject From {{"ErrorNumber", If(type = "ValidationException", 10, 14)}, {"Type", type}, {"Message", message}, {"Elements", elements}}
    End Function

    Function Refused(d As JObject, errs As List(Of String)) As JObject
        Dim r = CType(d.DeepClone(), JObject)
        r("StatusAttributeString") = "ERROR"
        r("ValidationErrors") = New JArray(errs.Select(Function(m) New JObject From {{"Message", m}}))
        Return r
    End Function

    Function Records(t As JObject, coll As String) As JArray
        If t(coll) Is Nothing Then t(coll) = New JArray
        Return CType(t(coll), JArray)
    End Function

    Function Find(t As JObject, coll As String, id As String) As JObject
        Return FindBy(t, coll, IdFields(coll), id)
    End Function

    Function FindBy(t As JObject, coll As String, field As String, v As String) As JObject
        If v = "" Then Return Nothing
        Return Records(t, coll).Cast(Of JObject).FirstOrDefault(Function(r) Same(Value(r, field), v))
    End Function

    Function Same(a As JToken, b As String) As Boolean
        Return Str(a).Trim().Equals(b.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    ' A field by dotted path, names matched without regard to case; Nothing when any step is missing.
    Function Value(o As JToken, path As String) As JToken
        For Each name In path.Split("."c)
            Dim jo = TryCast(o, JObject)
            If jo Is Nothing Then Return Nothing
            o = jo.GetValue(name, StringComparison.OrdinalIgnoreCase)
        Next
        Return o
    End Function

    Function Arr(v As JToken) As JArray
        Return If(TryCast(v, JArray), New JArray)
    End Function

    Function Round2(x As Double) As Double
        Return Math.Round(x, 2, MidpointRounding.AwayFromZero)
    End Function

    Function DayText(d As Date) As String
        Return d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "T00:00:00"
    End Function

    Function Today() As String
        Return DayText(Date.UtcNow)
    End Function
#End Region
End Module
