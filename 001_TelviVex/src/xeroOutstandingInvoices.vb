Imports System.Text
Imports Chilkat
Imports Newtonsoft.Json
Public Class xeroOutstandingInvoices
    ''' <summary>
    ''' Sorted by a key built in readJSONdataUpdate (contact sequence, inverted days overdue,
    ''' invoice number, invoice ID), so enumeration runs contact by contact with the most overdue invoice first.
    ''' </summary>
    Public transactionsOrdered As SortedList(Of String, outStandingTrans)
    ''' <summary>
    ''' Stamped with the time a load starts, whether or not the load succeeds.
    ''' </summary>
    Public dateLastRead As Date
    ''' <summary>
    ''' Human-readable summary of the filters used by the last load, for example "Creditors
    ''' Currency=GBP" for queryType "ACCPAY" and currency "GBP".
    ''' </summary>
    Public lastCriteriaQueried As String
    Public overPayaments As xeroOverPayaments
    Public Sub New()
        transactionsOrdered = New System.Collections.Generic.SortedList(Of String, outStandingTrans)
        dateLastRead = DateSerial(1900, 1, 1)
        lastCriteriaQueried = ""
        overPayaments = New xeroOverPayaments
    End Sub
    ''' <summary>
    ''' Empties the invoice list; load never clears it, so call this first when reloading.
    ''' </summary>
    Public Sub cacheReset()
        transactionsOrdered.Clear()
    End Sub
#Disable Warning IDE0060 ' Remove unused parameter
    Public Sub ResetAllCache()
        transactionsOrdered.Clear()
    End Sub
#Enable Warning IDE0060 ' Remove unused parameter
    ''' <summary>
    ''' Fetches every page of the filtered invoice query into transactionsOrdered. It returns False
    ''' as soon as a page request fails, and otherwise returns True only if at least one invoice was
    ''' read. It never clears the list, and contact numbering restarts at 1 on each call, so a
    ''' second load without cacheReset can build keys that already exist, and SortedList.Add throws
    ''' on those.
    ''' </summary>
    Public Function load(ByVal queryContactGUID As String, queryCurCode As String, Optional ByVal queryType As String = "ACCREC")

        Dim url = "Invoices"
        Dim json As String = ""
        Dim recPage As Long = 1
        Dim blOutsForThisContactOnly As Boolean = False
        Dim totalNoRecords As Long = 0
        Dim count As Long = 0
        Dim lngContactCount As Long = 0
        Dim LastContact As String = ""

        dateLastRead = Now
        lastCriteriaQueried = ""
        ' Percent-encoded filter: %3d is "=" and %22 is a double quote, so this reads
        ' Status="AUTHORISED", and each optional clause adds an "and" condition.
        Dim whereOptions = url &
                "?where=Status%3d%22AUTHORISED%22"
        If queryType <> "" Then whereOptions = whereOptions & "+and+type%3d%22" & queryType & "%22"

        If queryType = "ACCREC" Then
            lastCriteriaQueried = "Debtors"
        Else
            If queryType <> "" Then
                lastCriteriaQueried = "Creditors"
            Else
                lastCriteriaQueried = "All Outstanding"
            End If
        End If
        If queryCurCode <> "" Then
            whereOptions = whereOptions & "+and+CurrencyCode%3d%22" & queryCurCode & "%22"
            lastCriteriaQueried = lastCriteriaQueried & " Currency=" & queryCurCode
        End If

        If queryContactGUID <> "" Then
            whereOptions = whereOptions & "+and+Contact.ContactID%3dguid(%22" & queryContactGUID & "%22)"
            lastCriteriaQueried = lastCriteriaQueried & " Contact=" & queryContactGUID
        End If
        ' Ordering by contact name makes each contact's invoices arrive together across pages,
        ' which the contact counter in readJSONdataUpdate depends on.
        whereOptions = whereOptions &
                "&order=Contact.Name"

        Dim invoicelog = New StringBuilder
        ' Paging ends on the first page with no invoices, on a response isValidJSONresponse
        ' rejects, or when the user presses stop on the status form.
        While Not blOutsForThisContactOnly
            xeroOnLine.visualFeedback.frmStatusShow("Reading Outstanding " & url & " Page " & recPage, "")
            ' A failed request closes the status form and returns False at once; invoices already
            ' read from earlier pages stay in the list.
            If Not xeroOnLine.xeroConnection.getJSON(whereOptions & "&page=" & recPage, json, "", "", "") Then
                xeroOnLine.visualFeedback.frmStatusClose()
                If globals.logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_Outstanding" & Format(Now, "yyyyMMddHHmmss") & "_" & totalNoRecords & "_FAIL.json", url & whereOptions, -1, -1)
                'reached end
                Return False
            End If

            If isValidJSONresponse(json) Then
                ' count, lngContactCount and LastContact are passed ByRef, so the contact counter
                ' carries over from page to page instead of restarting.
                readJSONdataUpdate(json, count, False, recPage, lngContactCount, LastContact)
                invoicelog.AppendLine("=================== Page " & recPage & " =======================")
                invoicelog.AppendLine(url & whereOptions)
                invoicelog.AppendLine(json)
                If count = 0 Then
                    blOutsForThisContactOnly = True
                End If
                ' Only the last page's count is added here, because readJSONdataUpdate resets
                ' count to zero for each page.
                totalNoRecords = totalNoRecords + count
            Else
                blOutsForThisContactOnly = True
            End If
            recPage += 1
            If xeroOnLine.visualFeedback.frmStatusIsStop() Then blOutsForThisContactOnly = True
        End While
        If globals.logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_Outstanding" & Format(Now, "yyyyMMddHHmmss") & "_" & totalNoRecords & "_OK.json", "totalNoRecords:" & totalNoRecords & vbNewLine & invoicelog.ToString, -1, -1)
        xeroOnLine.visualFeedback.frmStatusClose()
        Return totalNoRecords > 0

    End Function
    ''' <summary>
    ''' Converts one page of invoice JSON into outStandingTrans entries and adds them to the sorted
    ''' list, returning the page's invoice count through count. It always returns True; a page whose
    ''' Invoices array is missing adds nothing and leaves count at zero, which ends paging in load.
    ''' The includeNonActive and page parameters are not read here.
    ''' </summary>
    Private Function readJSONdataUpdate(json As String, ByRef count As Long, includeNonActive As Boolean, ByVal page As Long, ByRef contactCount As Long, ByRef LastContact As String) As Boolean
        count = 0

        Dim result As jsonClass = JsonConvert.DeserializeObject(Of jsonClass)(json)
        If Not IsNothing(result.Invoices) Then
            For Each curItem As Invoice In result.Invoices
                Dim curOutTrans As New outStandingTrans
                Dim numberOfDaysoverdue As Long = 0
                With curOutTrans
                    .EntryType = curItem.Type
                    .contactName = curItem.Contact.Name
                    ' contactCount goes up each time the contact name changes, so with
                    ' name-ordered input each contact gets one number, 1 for the first, 2 for the
                    ' next, and so on.
                    If LastContact <> .contactName Then
                        contactCount = contactCount + 1
                        LastContact = .contactName
                    End If
                    .contactID = curItem.Contact.ContactID

                    ' The account number is filled only when the local contact table has this
                    ' ContactID; otherwise it stays empty.
                    If xeroOnLine.curDB.contact.getRecByID(.contactID) Then
                        .contactAccountNumber = xeroOnLine.curDB.contact.rec.AccountNumber
                    End If

                    .OutStandingAmountInCurrency = curItem.AmountDue
                    .DocumentToBaseCurrencyRate = curItem.CurrencyRate
                    .DocumentGrossValue = curItem.Total
                    .DocumentTAXValue = curItem.TotalTax
                    .AmountCredited = curItem.AmountCredited

                    .InvoiceNumber = curItem.InvoiceNumber
                    .InvoiceNumberID = curItem.InvoiceID
                    .ref2 = curItem.Reference
                    .TransDate = curItem.Date
                    .DueDateDate = curItem.DueDate
                    .expectedDate = curItem.ExpectedPaymentDate
                    .CurrencyCode = curItem.CurrencyCode

                    'for key get days overdue and invert so going down the list shows most overdue at top
                    numberOfDaysoverdue = DateDiff(DateInterval.Day, .DueDateDate, Now)
                    numberOfDaysoverdue = 50000 - numberOfDaysoverdue
                End With
                ' Example: the third contact with an invoice due 30 days ago gives 50000-30=49970
                ' and the key "00003" & "49970" & invoice number & invoice ID. An invoice 45 days overdue gives
                ' 49955 and sorts ahead of it, and one due in 10 days gives 50010 and sorts after
                ' both. The invoice number orders keys within a day and the invoice ID keeps them
                ' unique; Add throws if a key repeats.
                transactionsOrdered.Add(Format(contactCount, "00000") & Format(numberOfDaysoverdue, "00000") & curItem.InvoiceNumber & curItem.InvoiceID, curOutTrans)
                count = count + 1
            Next
        End If

        If count <> 100 Then
            Debug.Print("Finished oustanding:" & count)
        End If
        Return True
    End Function
#Disable Warning IDE0060 ' Remove unused parameter
    ''' <summary>
    ''' Builds CSV text with a header row and one row per invoice, in the list's sorted order. Every
    ''' field is wrapped in double quotes, and numbers and dates use their default string
    ''' conversion.
    ''' </summary>
    Public Function GetAllDataToString() As String

        Dim invoiceog = New StringBuilder


        invoiceog.AppendLine("""InvoiceNumber"",""ref2"",""InvoiceNumberID"",""contactAccNo"",""contactName"",""Out"",""Date"",""Due Date"",""CurrencyCode"",""DocumentToBaseCurrencyRate""")

        For Each kvp In transactionsOrdered
            With kvp.Value
                invoiceog.AppendLine("""" & Replace(.InvoiceNumber, """", """""") & """,""" & Replace(.ref2, """", """""") & """,""" & .InvoiceNumberID & """,""" & .contactAccountNumber & """,""" & Replace(.contactName, """", """""") & """,""" & .OutStandingAmountInCurrency & """,""" & .TransDate & """,""" & .DueDateDate & """,""" & .CurrencyCode & """,""" & .DocumentToBaseCurrencyRate & """")
            End With
        Next

        Return invoiceog.ToString
    End Function
#Enable Warning IDE0060 ' Remove unused parameter
    ''' <summary>
    ''' Gives each invoice, in sorted order, to overPayaments with its contact, outstanding amount
    ''' and currency. When an overpayment comes back, its ID, total, reference and the allocated
    ''' amount returned ByRef are stored on the invoice; otherwise those fields keep their defaults.
    ''' It always returns True.
    ''' </summary>
    Public Function AllocateOverPayments() As Boolean
        If Not IsNothing(transactionsOrdered) Then
            For Each kvp In transactionsOrdered
                With kvp.Value
                    Dim allocatedOverPayment As Double = 0
                    Dim OverPayment = overPayaments.GetOverPaymentForContact(.contactID, .OutStandingAmountInCurrency, .CurrencyCode, allocatedOverPayment)
                    If Not IsNothing(OverPayment) Then
                        .TLOverPayID = OverPayment.OverPaymentID
                        .TLOvrPay = OverPayment.TotalOverPayament
                        .AllocationAmount = allocatedOverPayment
                        .OvrPaymentRef = OverPayment.Reference
                    End If
                End With
            Next
        End If
        Return True
    End Function
#Region "data mapping xeroOutstandingInvoices JSON class"

    ''' <summary>
    ''' Newtonsoft.Json matches these property names to the service's JSON field names, so renaming
    ''' a property stops that field from loading.
    ''' </summary>
    Public Class Contact
        Public Property ContactID() As String
        Public Property Name() As String
        Public Property Addresses() As Object()
        Public Property Phones() As Object()
        Public Property ContactGroups() As Object()
        Public Property ContactPersons() As Object()
        Public Property HasValidationErrors() As Boolean
    End Class

    Public Class Invoice
        Public Property Type() As String
        Public Property InvoiceID() As String
        Public Property InvoiceNumber() As String
        Public Property Reference() As String
        Public Property Payments() As Object()
        Public Property CreditNotes() As Object()
        Public Property Prepayments() As Object()
        Public Property Overpayments() As Object()
        Public Property AmountDue() As Double
        Public Property AmountPaid() As Double
        Public Property AmountCredited() As Double
        Public Property CurrencyRate() As Double
        Public Property IsDiscounted() As Boolean
        Public Property HasAttachments() As Boolean
        Public Property HasErrors() As Boolean
        ''' <summary>
        ''' readJSONdataUpdate reads Contact.Name and ContactID from every invoice, so each invoice
        ''' in the response is expected to carry a contact.
        ''' </summary>
        Public Property Contact() As Contact
        Public Property DateString() As Date
        Public Property [Date]() As Date
        Public Property DueDateString() As Date
        Public Property DueDate() As Date
        Public Property ExpectedPaymentDate() As Date
        Public Property BrandingThemeID() As String
        Public Property Status() As String
        Public Property LineAmountTypes() As String
        Public Property LineItems() As Object()
        Public Property SubTotal() As Double
        Public Property TotalTax() As Double
        Public Property Total() As Double
        Public Property UpdatedDateUTC() As Date
        Public Property CurrencyCode() As String
    End Class

    Public Class jsonClass
        Public Property Id() As String
        Public Property Status() As String
        Public Property ProviderName() As String
        Public Property DateTimeUTC() As Date
        ''' <summary>
        ''' Left as Nothing when the response has no Invoices field; readJSONdataUpdate checks for
        ''' that before it loops.
        ''' </summary>
        Public Property Invoices() As Invoice()
    End Class
    ''' <summary>
    ''' One outstanding invoice as kept in the sorted list. The first group of fields is copied from
    ''' the service data by readJSONdataUpdate; the last four are set only by AllocateOverPayments.
    ''' </summary>
    Public Class outStandingTrans
        Public EntryType As String = ""
        Public contactName As String = ""
        Public contactID As String = ""
        Public contactAccountNumber As String = ""
        Public OutStandingAmountInCurrency As Double = 0
        Public DocumentToBaseCurrencyRate As Double = 0
        Public DocumentGrossValue As Double = 0
        Public DocumentTAXValue As Double = 0
        Public AmountCredited As Double = 0
        Public InvoiceNumber As String = ""
        Public InvoiceNumberID As String = ""
        Public ref2 As String = ""
        ''' <summary>
        ''' The 1900-01-01 default remains only if the service's date is never copied in.
        ''' </summary>
        Public TransDate As Date = DateSerial(1900, 1, 1)
        Public DueDateDate As Date = DateSerial(1900, 1, 1)
        Public expectedDate As Date = DateSerial(1900, 1, 1)
        Public CurrencyCode As String = ""

        ''' <summary>
        ''' Total of the matched overpayment, while AllocationAmount is the part of it allocated to
        ''' this invoice.
        ''' </summary>
        Public TLOvrPay As Double = 0
        Public TLOverPayID As String = ""
        Public AllocationAmount As Double = 0
        Public OvrPaymentRef As String = ""
    End Class

#End Region
End Class
