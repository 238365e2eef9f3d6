Imports Newtonsoft.Json

Public Class xeroOverPayaments
    Public Class OverpaymentResponse
        Public Property Overpayments As List(Of Overpayment)
    End Class

    Public Class Overpayment
        Public Property [Type] As String
        Public Property OverpaymentID As String
        Public Property Reference As String
        Public Property [Date] As DateTime?
        Public Property Status As String
        Public Property Total As Decimal?
        Public Property RemainingCredit As Decimal?
        Public Property Contact As Contact
        Public Property CurrencyCode As String
    End Class
    Public Class Contact
        Public Property ContactID As String
        Public Property Name As String
        Public Property Addresses As Object()
        Public Property Phones As Object()
        Public Property ContactGroups As Object()
        Public Property ContactPersons As Object()
        Public Property HasValidationErrors As Boolean
    End Class

    ''' <summary>
    ''' Flat, non-null copy of one overpayment used for allocation and export. Defaults cover fields
    ''' that are never filled.
    ''' </summary>
    Public Class overPayement
        Public EntryType As String = ""
        Public contactName As String = ""
        Public contactID As String = ""
        Public RemainingCredit As Double = 0.0
        Public TotalOverPayament As Double = 0.0
        Public OverPaymentID As String = ""
        Public Reference As String = ""
        Public TransDate As DateTime = DateSerial(1900, 1, 1)
        Public CurrencyCode As String = ""

    End Class


    ''' <summary>
    ''' Keyed by the composite string built in readJSONdataUpdate. Iteration therefore runs contact
    ''' by contact in the order contacts were first met, and oldest first within each contact.
    ''' </summary>
    Public transactionsOrdered As New SortedList(Of String, overPayement)
    Public dateLastRead As DateTime = DateSerial(1900, 1, 1)
    Public lastCriteriaQueried As String = ""

    ''' <summary>
    ''' Both reset methods only clear the list; dateLastRead and lastCriteriaQueried keep their
    ''' values.
    ''' </summary>
    Public Sub cacheReset()
        transactionsOrdered.Clear()
    End Sub

    Public Sub ResetAllCache()
        transactionsOrdered.Clear()
    End Sub

    ''' <summary>
    ''' Takes the first entry, in key order, with a matching contact, a matching currency and credit
    ''' left, and consumes credit from it. Repeated calls draw the same entry down before moving to
    ''' the next. For example, credit 100 with outstanding 30 allocates 30 and leaves 70; a
    ''' following call for 90 allocates 70 and leaves 0, so later calls skip that entry. With no
    ''' match it sets the allocation to 0 and returns Nothing.
    ''' </summary>
    Public Function GetOverPaymentForContact(ByVal contactID As String, ByVal OutStandingTransactionValue As Double, ByVal CurrencyCode As String, ByRef amountAllowedToAllocate As Double) As overPayement
        For Each kvp As overPayement In transactionsOrdered.Values
            If kvp.contactID = contactID AndAlso
                   kvp.CurrencyCode = CurrencyCode AndAlso
                   kvp.RemainingCredit > 0 Then
                amountAllowedToAllocate = Math.Min(kvp.RemainingCredit, OutStandingTransactionValue)
                kvp.RemainingCredit -= amountAllowedToAllocate
                Return kvp
            End If
        Next
        amountAllowedToAllocate = 0.0
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends every authorised overpayment matching the optional currency and contact filters; it
    ''' does not clear earlier entries. The result is True only if at least one record was read, and
    ''' False if any page request fails.
    ''' </summary>
    Public Function load(queryContactGUID As String, queryCurCode As String)
        Dim transaction_type As String = "Overpayments"
        Dim returnedjson As String = ""
        Dim page As Long = 1
        Dim lastPageOfData As Boolean = False
        Dim count As Long = 0
        Dim TotalValidTransCount As Long = 0
        Dim contactCount As Long = 0
        Dim LastContact As String = ""

        ' Set before any request, so it records the attempt time even when loading fails.
        dateLastRead = Now
        lastCriteriaQueried = ""


        ' %3d and %22 are URL-encoded "=" and a double quote inside the where filter.
        Dim criteria As String = transaction_type & "?where=Status%3d%22AUTHORISED%22"
        lastCriteriaQueried = "Overpayments"
        If queryCurCode <> "" Then
            criteria &= "+and+CurrencyCode%3d%22" & queryCurCode & "%22"
            lastCriteriaQueried &= " Currency=" & queryCurCode
        End If
        If queryContactGUID <> "" Then
            criteria = criteria & "+and+Contact.ContactID%3dguid(%22" & queryContactGUID & "%22)"
            lastCriteriaQueried &= " Contact=" & queryContactGUID
        End If
        ' Ordering by contact name lets readJSONdataUpdate number contacts by detecting a name
        ' change from one record to the next.
        criteria = criteria & "&order=Contact.Name"

        ' Paging stops at the first page that yields no records or an invalid response.
        Do While Not lastPageOfData
            xeroOnLine.visualFeedback.frmStatusShow("Reading Overpayments " & transaction_type & " Page " & page, "")
            If Not xeroOnLine.xeroConnection.getJSON(criteria & "&page=" & page, returnedjson, "", "", "") Then
                xeroOnLine.visualFeedback.frmStatusClose()
                Return False
            End If
            If isValidJSONresponse(returnedjson) Then
                ' contactCount and LastContact are carried by reference across pages, so contact
                ' numbering continues over page boundaries.
                readJSONdataUpdate(returnedjson, count, False, page, contactCount, LastContact)
                If count = 0 Then lastPageOfData = True
                TotalValidTransCount += count

            Else
                lastPageOfData = True
            End If
            page += 1
        Loop
        xeroOnLine.visualFeedback.frmStatusClose()
        Return TotalValidTransCount > 0
    End Function

    Private Function readJSONdataUpdate(ByVal json As String, ByRef count As Long, ByVal includeNonActive As Boolean, ByVal page As Long, ByRef contactCount As Long, ByRef LastContact As String) As Boolean
        ' count restarts at zero for each page and ends as that page's record count, which load
        ' uses to detect the last page.
        count = 0
        Dim MyJSONContact As OverpaymentResponse = JsonConvert.DeserializeObject(Of OverpaymentResponse)(json)
        If Not IsNothing(MyJSONContact.Overpayments) Then
            For Each overPay As Overpayment In MyJSONContact.Overpayments
                Dim newTrans As New overPayement
                Dim daysOutstanding As Long = 0

                With newTrans
                    .EntryType = overPay.Type
                    .contactName = overPay.Contact.Name
                    .OverPaymentID = overPay.OverpaymentID
                    .Reference = overPay.Reference
                    .TransDate = overPay.Date
                    If LastContact <> .contactName Then
                        contactCount += 1
                        LastContact = .contactName
                    End If
                    .contactID = overPay.Contact.ContactID
                    .CurrencyCode = overPay.CurrencyCode
                    .RemainingCredit = overPay.RemainingCredit
                    .TotalOverPayament = overPay.Total

                    ' A blank reference is replaced with the date as yy-MM-dd, then " Ovrpay ",
                    ' then the record's 1-based position on the page, for example "... Ovrpay 3"
                    ' for the third record.
                    If .Reference = "" Then .Reference = .TransDate.ToString("yy-MM-dd") & " Ovrpay " & (count + 1)


                    ' The age in days is inverted so older records get smaller numbers and sort
                    ' first. For example, 10 days gives 49990 and 400 days gives 49600.
                    daysOutstanding = DateDiff(DateInterval.Day, .TransDate, Now)
                    daysOutstanding = 50000 - daysOutstanding

                End With

                ' The key is contact number (5 digits), then inverted age (5 digits), then
                ' position on the page, then "_" and the number of entries already held, which
                ' keeps every key distinct. For example, contact 2, age 10 days, first record gives
                ' a key starting "00002499900_".
                transactionsOrdered.Add(Format(contactCount, "00000") & Format(daysOutstanding, "00000") & count & "_" & Format(transactionsOrdered.Count, "000000000"), newTrans)

                count += 1

            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes one quoted CSV row per entry in key order. InvoiceNumber and x are always empty, and
    ''' contactAccNo holds the contact name. Numbers and dates use default string conversion.
    ''' </summary>
    Public Function GetAllDataToString() As String
        Dim sb As New Text.StringBuilder
        sb.AppendLine("""InvoiceNumber"",""ref2"",""OverPaymentID"",""contactAccNo"",""RemainingCredit"",""Date"",""x"",""CurrencyCode"",""TotalOverPayament""")
        For Each kvp As KeyValuePair(Of String, overPayement) In transactionsOrdered
            With kvp.Value
                sb.AppendLine("""""" & ",""" & Replace(.Reference, """", """""") & """,""" & .OverPaymentID & """,""" & Replace(.contactName, """", """""") & """,""" & .RemainingCredit & """,""" & .TransDate & """,""" & """,""" & .CurrencyCode & """,""" & .TotalOverPayament & """")
            End With
        Next
        Return sb.ToString
    End Function
End Class
