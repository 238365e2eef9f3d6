Imports System.Text
Imports Newtonsoft.Json

Public Class xeroTransPay

    ''' <summary>
    ''' Pending entries in the order Add queued them. welneNexactionBatchPayments relies on this
    ''' order, because it pairs the entries for each endpoint with the reply records by position.
    ''' </summary>
    Public postingCache As New List(Of postingCacheClass)

    ''' <summary>
    ''' One queued posting. Add fills in the rows, endpoint, note and JSON. Posting later fills in
    ''' the returned ID, the write-back text or the error text, so the caller can report back on
    ''' each row.
    ''' </summary>
    Public Class postingCacheClass
        ''' <summary>
        ''' The row numbers that produced this entry. Posting never reads them; they ride along so
        ''' the caller can map the outcome back to those rows.
        ''' </summary>
        Public Property rows As New List(Of Long)
        Public jsonRecord As String = ""
        Public jsonEndPoint As String = ""
        Public transType As String = ""
        Public retInvoiceNumber As String = ""
        ''' <summary>
        ''' The PaymentID or BatchPaymentID from the reply record matched to this entry. It stays
        ''' empty when the reply was an error or never arrived.
        ''' </summary>
        Public ID As String = ""
        ''' <summary>
        ''' Set only on an OK or WARNING reply, as the transaction type, a colon and
        ''' retInvoiceNumber, for example "PAY:Allocated".
        ''' </summary>
        Public retWriteBackRef As String = ""
        ''' <summary>
        ''' The reply's validation messages joined with " + ". It stays empty for entries that
        ''' succeeded.
        ''' </summary>
        Public retErrorDesc As String = ""
        Public THAddNote As String = ""
        Public sendEmailAfter As Boolean = False ' 20160801 ver 20132 

    End Class

#Region "Payments Structures"
    ''' <summary>
    ''' One allocation line on the input header. getPaymentsJSON copies only InvoiceID, while
    ''' getBatchPaymentsJSON also sends Amount as that line's payment amount.
    ''' </summary>
    Class Invoices
        Property InvoiceID As String
        Property Amount As Double
    End Class

    Class Credits
        Property CreditNoteID As String
        Property Amount As Double
    End Class

    Class Prepayments
        Property PrepaymentID As String
    End Class

    ''' <summary>
    ''' The item type of overPaymentAllocationList. Date starts at a DateSerial placeholder until
    ''' the caller sets it.
    ''' </summary>
    Class Overpayments
        Property OverpaymentID As String
        Property Amount As Double
        Property row As Long
        Public [Date] As Date = DateSerial(1900, 1, 1)
        ' UTC format like this one 2009-05-27T00:00:00
        Property InvoiceID As String 'allows ordering back
    End Class

    Class PostNewOverpayments
        ' Structure for posting new overpayments, allows you to post all overpayments before you start allocating them by minimising the number of posting to payments end point
        Property Amount As Double
        Property row As Long
        Property Referance As String
        Property TLOverPayContactID As String
        Public [Date] As Date = DateSerial(1900, 1, 1)
        Property BankAccount As String
    End Class

    ''' <summary>
    ''' The input record handed to Add. Add stamps THTransType on it, then getPaymentsJSON or
    ''' getBatchPaymentsJSON reads these fields to build the JSON for one cache entry.
    ''' </summary>
    Class transactionHeaderClass
        Public THTransType As String
        Public THPayDate As Date = DateSerial(1900, 1, 1)
        Public THBankAccountIDorCode As String ' field will be code or ID look up in odbc account table and replace with ID
        Public THPayRef As String = ""
        Public Property THParticulars As String
        Public Property THCode As String
        Public Property THDetails As String
        Public Property THSupplierBankNo As String
        Public THPayAmt As Double = 0.0
        Public THExchRate As Double = 0.0   ' Dont add rate field if 0.0

        Public THStatus As String = "AUTHORISED" ' "AUTHORISED" by default
        Public IsReconciled As Boolean = False
        ''' <summary>
        ''' getPaymentsJSON turns each entry into an invoice link; getBatchPaymentsJSON turns each
        ''' into its own payment line.
        ''' </summary>
        Public Property Invoice As New List(Of Invoices)
        Public Property CreditNote As New List(Of Credits)
        Public Property Prepayment As New List(Of Prepayments) ' not supported in json as yet 
        Public Property Overpayment As New List(Of Overpayments)
        Public Property addNote As String ' for index

    End Class
    Class Invoice
        Public Property InvoiceID As String
    End Class


    Class Credit
        Public Property CreditNoteID As String
    End Class

    Class Account
        Public Property AccountID As String
    End Class

    ''' <summary>
    ''' The object serialized for the Payments endpoint. Nothing-valued properties are dropped by
    ''' the serializer settings, and getPaymentsJSON rewrites the Invoice and CreditNote lists into
    ''' single objects when a list has one entry.
    ''' </summary>
    Class PaymentClass
        Public Property Invoice As New List(Of Invoice)
        Public Property CreditNote As New List(Of Credit)
        Public Property Account As Account
        Public Property [Date] As Date
        Public Property Amount As Double
        Public Property CurrencyRate As Double
        Public Property Reference As String
        Public Property IsReconciled As Boolean

    End Class

    Class Payments
        Public Property BankAccountNumber As String
        Public Property Particulars As String
        Public Property Code As String
        Public Property Reference As String
        Public Property Details As String
        Public Property Invoice As Invoice
        Public Property Amount As String
    End Class

    ''' <summary>
    ''' One payment line inside a batch. Amount is a String, so the Double allocation amount is
    ''' converted to text and serialized as a quoted value.
    ''' </summary>
    Class BatchPaymentsClass_CustomerPayments
        Public Property BankAccountNumber As String
        Public Property Particulars As String
        Public Property Code As String
        Public Property Reference As String
        Public Property Details As String
        Public Property Invoice As Invoice
        Public Property Amount As String
        Public Property Narrative As String
    End Class

    ''' <summary>
    ''' The header of one batch payment. Payments collects one line per input invoice, and unset
    ''' text fields are left out of the JSON.
    ''' </summary>
    Class BatchPaymentsClass_SupplierPayments
        Public Property [Date] As Date
        Public Property Reference As String
        Public Property Particulars As String
        Public Property Code As String
        Public Property Details As String
        Public Property Narrative As String
        Public Property Account As Account
        Public Property Payments As New List(Of BatchPaymentsClass_CustomerPayments)
    End Class

    Class AccountResult
        Public Property AccountID As String
        Public Property Code As String
        Public Property Name As String
    End Class

    Class ContactResult
        Public Property ContactID As String
        Public Property Name As String
        Public Property ContactPersons As Object()
        Public Property HasValidationErrors As Boolean
    End Class

    Class LineItemResult
        Public Property ItemCode As String
        Public Property Description As String
        Public Property UnitAmount As Double
        Public Property TaxType As String
        Public Property TaxAmount As Double
        Public Property LineAmount As Double
        Public Property AccountCode As String
        Public Property Tracking As Object()
        Public Property Quantity As Double
        Public Property LineItemID As String
        Public Property DiscountEnteredAsPercent As Boolean
        Public Property ValidationErrors As Object()
    End Class

    Class InvoiceResult
        Public Property Type As String
        Public Property InvoiceID As String
        Public Property InvoiceNumber As String
        Public Property Reference As String
        Public Property Prepayments As Object()
        Public Property Overpayments As Object()
        Public Property AmountDue As Double
        Public Property AmountPaid As Double
        Public Property SentToContact As Boolean
        Public Property CurrencyRate As Double
        Public Property IsDiscounted As Boolean
        Public Property HasErrors As Boolean
        Public Property Contact As ContactResult
        Public Property DateString As DateTime
        Public Property [Date] As DateTime
        Public Property DueDateString As DateTime
        Public Property DueDate As DateTime
        Public Property BrandingThemeID As String
        Public Property Status As String
        Public Property LineAmountTypes As String
        Public Property LineItems As LineItemResult()
        Public Property SubTotal As Double
        Public Property TotalTax As Double
        Public Property Total As Double
        Public Property UpdatedDateUTC As DateTime
        Public Property CurrencyCode As String
    End Class

    ''' <summary>
    ''' One record of a Payments reply. Only StatusAttributeString, PaymentID and ValidationErrors
    ''' are read when results are written back to the cache.
    ''' </summary>
    Class PaymentResult
        Public Property PaymentID As String
        Public Property [Date] As DateTime
        Public Property BankAmount As Double
        Public Property Amount As Double
        Public Property Reference As String
        Public Property CurrencyRate As Double
        Public Property PaymentType As String
        Public Property Status As String
        Public Property UpdatedDateUTC As DateTime
        Public Property HasAccount As Boolean
        Public Property IsReconciled As Boolean
        Public Property Account As AccountResult
        Public Property Invoice As InvoiceResult
        Public Property HasValidationErrors As Boolean
        Public Property StatusAttributeString As String
        ''' <summary>
        ''' Typed rather than Object() so each Message can be read and joined into the entry's error
        ''' text.
        ''' </summary>
        Public Property ValidationErrors As ValidationErrorsClass()
        Public Property Warnings As ValidationErrorsClass()
    End Class

    Class ValidationErrorsClass
        Public Property Description As String
        Public Property Message As String
    End Class

    ''' <summary>
    ''' The top level of a Payments reply. The Payments array is indexed in the same order as the
    ''' records that were sent. PostOverPaymentAllocation also parses into this type but reads only
    ''' Status.
    ''' </summary>
    Class JSONresult
        Public Property Id As String
        Public Property Status As String
        Public Property ProviderName As String
        Public Property DateTimeUTC As DateTime
        Public Property Payments As PaymentResult()
    End Class

#End Region

#Region "BatchPayments Structures"
    Class AccountBatchPayments
        Public Property AccountID As String
        Public Property ValidationErrors As Object()
    End Class

    Class InvoiceBatchPayments
        Public Property InvoiceID As String
        Public Property Payments As Object()
        Public Property CreditNotes As Object()
        Public Property Prepayments As Object()
        Public Property Overpayments As Object()
        Public Property IsDiscounted As Boolean
        Public Property HasErrors As Boolean
        Public Property LineItems As Object()
        Public Property ValidationErrors As Object()
    End Class

    Class PaymentBatchPayments
        Public Property Invoice As InvoiceBatchPayments
        Public Property Details As String
        Public Property Amount As Double
        Public Property ValidationErrors As Object()
    End Class

    ''' <summary>
    ''' One record of a BatchPayments reply. BatchPaymentID and StatusAttributeString are read back,
    ''' and ValidationErrors is typed so its messages can be joined.
    ''' </summary>
    Class BatchPayment
        Public Property Account As AccountBatchPayments
        Public Property Details As String
        Public Property BatchPaymentID As String
        Public Property DateString As DateTime
        Public Property [Date] As DateTime
        Public Property Payments As PaymentBatchPayments()
        Public Property IsReconciled As Boolean
        Public Property StatusAttributeString As String
        Public Property ValidationErrors As ValidationErrorsClass()
    End Class

    Class JSONresultBatchPayments
        Public Property Id As String
        Public Property Status As String
        Public Property ProviderName As String
        Public Property DateTimeUTC As DateTime
        Public Property BatchPayments As BatchPayment()
    End Class

#End Region

    ''' <summary>
    ''' Counts of queued entries per endpoint name ("Payments" or "BatchPayments"). Posting walks
    ''' its keys so each endpoint gets one request. The counts themselves are not read there.
    ''' </summary>
    Public postingCacheListOfEndPoints As New Dictionary(Of String, Long)
    ''' <summary>
    ''' Stores the built JSON and type on the entry, appends it to postingCache, then adds one to
    ''' the count for its endpoint. For example, two PAY entries and one BPS entry leave Payments=2
    ''' and BatchPayments=1.
    ''' </summary>
    Private Sub addToTransactionsCache(transType As String, postingRec As postingCacheClass, jsonTrans As String)
        postingRec.jsonRecord = jsonTrans
        postingRec.transType = transType
        postingCache.Add(postingRec)

        ' The first entry for an endpoint creates the key with a count of 1; each later entry adds
        ' one.
        If postingCacheListOfEndPoints.ContainsKey(postingRec.jsonEndPoint) = False Then
            postingCacheListOfEndPoints.Add(postingRec.jsonEndPoint, 1)
        Else
            postingCacheListOfEndPoints(postingRec.jsonEndPoint) = postingCacheListOfEndPoints(postingRec.jsonEndPoint) + 1
        End If
    End Sub

    ''' <summary>
    ''' Queues of overpayments kept beside the posting cache. Only ResetAllCache empties them, while
    ''' cacheReset leaves them as they are.
    ''' </summary>
    Public overPaymentAllocationList As New List(Of Overpayments)
    Public overPaymentNewList As New List(Of PostNewOverpayments)
    ''' <summary>
    ''' Empties the posting cache, the endpoint counts and both overpayment queues. Use it to start
    ''' a fresh run; cacheReset clears only the first two.
    ''' </summary>
    Public Sub ResetAllCache()
        postingCache.Clear()
        postingCacheListOfEndPoints.Clear()
        overPaymentAllocationList.Clear()
        overPaymentNewList.Clear()
    End Sub

    ''' <summary>
    ''' Adds the note text as a history record on an already posted payment. Returns False when the
    ''' PUT fails.
    ''' </summary>
    Public Function addNotePayment(PaymentID As String, THAddNote As String)

        ' The note is placed into the JSON text exactly as given.
        Dim jsonPut = "{ ""HistoryRecords"": [{""Details"": """ + THAddNote + """}]}"
        Dim jsonReply As String = ""
        If globals.xeroOnLine.xeroConnection.putJSON("Payments/" & PaymentID & "/History", jsonPut, jsonReply) = False Then
            Return False
        End If
    End Function

    Public Function addNoteBatchPayment(BatchPaymentID As String, THAddNote As String)

        Dim jsonPut = "{ ""HistoryRecords"": [{""Details"": """ + THAddNote + """}]}"
        Dim jsonReply As String = ""
        ' Same history call as for payments, but aimed at the batch payment's own history path.
        If globals.xeroOnLine.xeroConnection.putJSON("BatchPayments/" & BatchPaymentID & "/History", jsonPut, jsonReply) = False Then
            Return False
        End If
    End Function


    ' new BatchPayment end point, unfortunately does not JSON reply like normal Payment end point. As of today.
    Public Function welneNexactionBatchPayments(ByRef DataErrorText As String, statusToDisplay As String) As Boolean
        ' Sends every cached entry, one request per endpoint, then writes each reply record back
        ' onto its entry. Returns False when a request fails or the reply cannot be read, with the
        ' reason in DataErrorText. endPointName is kept here so the catch block can name the
        ' endpoint that was being handled.
        Dim endPointName = ""
        Try

            Dim rowcount As Long = postingCache.Count
            Dim jsonTrans As New StringBuilder
            Dim jsonReply As String = ""
            Dim hasWriteBackReply As Boolean = False ' xero does not reply to batchpayments JSON
            ' The status form is shown only when a status text is given, but Finally always calls
            ' frmStatusClose.
            If statusToDisplay <> "" Then xeroOnLine.visualFeedback.frmStatusShow(statusToDisplay, "")
            ' For each endpoint, first collect its entries' JSON in cache order. That same order
            ' is walked again below to match the replies.
            For Each endpoint In postingCacheListOfEndPoints
                endPointName = endpoint.Key
                Dim curRec As Long = 0
                For Each trans In postingCache
                    If trans.jsonEndPoint = endpoint.Key Then
                        ' A comma is placed before every record except the first, so three records
                        ' become "r1,\nr2,\nr3".
                        If curRec > 0 Then jsonTrans.AppendLine(",")
                        jsonTrans.AppendLine(trans.jsonRecord)
                        curRec += 1
                    End If
                Next

                If curRec > 0 Then
                    ' Wraps the records as an array under the endpoint name, for example {
                    ' "Payments": [r1,r2] } or { "BatchPayments": [r1] }.
                    Dim jsonEntry1 = "{ """ + endpoint.Key + """: [" + jsonTrans.ToString + "]}"

                    ' new Payments endpoint syntax for multiple entries with 1 batch. can give out of memory issues if large amounts of invoices allocations are bing made.
                    If xeroOnLine.xeroConnection.putJSON(endpoint.Key & "?summarizeErrors=false", jsonEntry1, jsonReply) = False Then
                        ' A failed request stops the whole run. Endpoints not yet sent stay
                        ' unposted, and entries of endpoints already handled keep the results
                        ' written to them.
                        DataErrorText = xeroOnLine.getLastErrorMessage()
                        Return False
                    End If

                    ' An empty reply leaves every entry of this endpoint without an ID or error
                    ' text, yet the method still goes on and can return True.
                    If jsonReply <> "" Then


                        Select Case endpoint.Key
                            Case "Payments"
                                ' working on the assumption that JSON record stream send to the 
                                Dim reply = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JSONresult)(jsonReply)

                                ' If the reply parses to Nothing, the entries are left untouched.
                                If IsNothing(reply) = False Then
                                    Dim rowcount2 As Long = 0
                                    ' under lying assumption that Xero sends back a JSON record for each JSON bit of theabove JSON Request.
                                    For Each trans In postingCache
                                        If trans.jsonEndPoint = endpoint.Key Then
                                            ' rowcount2 counts only the entries of this endpoint,
                                            ' so it matches their position in the request. With
                                            ' cache PAY, BPS, PAY, reply records 0 and 1 go to the
                                            ' first and third entries. A reply with fewer records
                                            ' raises an index error, which the catch turns into
                                            ' False.
                                            Select Case reply.Payments(CInt(rowcount2)).StatusAttributeString
                                                Case "OK", "WARNING"
                                                    ' Both OK and WARNING count as success. Warnings are
                                                    ' not copied to the entry.
                                                    trans.retInvoiceNumber = "Allocated"
                                                    trans.ID = reply.Payments(CInt(rowcount2)).PaymentID
                                                    trans.retWriteBackRef = trans.transType + ":" & trans.retInvoiceNumber

                                                ' Any status other than OK, WARNING or ERROR leaves
                                                ' the entry unchanged, but it still uses up one
                                                ' reply position.
                                                Case "ERROR"
                                                    Dim message As String = ""
                                                    ' error can have multiple messages attached. so concatrate them.
                                                    For Each item In reply.Payments(CInt(rowcount2)).ValidationErrors
                                                        If message <> "" Then message += " + "
                                                        message += item.Message
                                                    Next
                                                    trans.retErrorDesc = message
                                            End Select
                                            rowcount2 += 1
                                        End If
                                    Next

                                End If

                            Case "BatchPayments"
                                ' working on the assumption that JSON record stream send to the 
                                Dim reply = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JSONresultBatchPayments)(jsonReply)

                                If IsNothing(reply) = False Then
                                    Dim rowcount2 As Long = 0
                                    ' under lying assumption that Xero sends back a JSON record for each JSON bit of theabove JSON Request.
                                    For Each trans In postingCache
                                        If trans.jsonEndPoint = endpoint.Key Then
                                            ' Matched by position exactly as in the Payments
                                            ' branch above, only against the BatchPayments array
                                            ' of the reply.
                                            Select Case reply.BatchPayments(CInt(rowcount2)).StatusAttributeString
                                                Case "OK", "WARNING"
                                                    ' The value keeps its trailing space, so the
                                                    ' write-back reads, for example, "BPS:Allocated ".
                                                    trans.retInvoiceNumber = "Allocated "
                                                    If trans.retInvoiceNumber = "" Then
                                                        trans.retInvoiceNumber = "No Ref returned" ' needs to be populated as in scan code to get assignement of row index number. these replys do not come back in order 
                                                    End If
                                                    ' The batch ID goes into ID, so a note can later be
                                                    ' sent with addNoteBatchPayment.
                                                    trans.ID = reply.BatchPayments(CInt(rowcount2)).BatchPaymentID
                                                    trans.retWriteBackRef = trans.transType + ":" & trans.retInvoiceNumber

                                                Case "ERROR"
                                                    Dim message As String = ""
                                                    For Each item In reply.BatchPayments(CInt(rowcount2)).ValidationErrors
                                                        If message <> "" Then message += " + "
                                                        message += item.Message
                                                    Next
                                                    trans.retErrorDesc = message
                                            End Select
                                            rowcount2 += 1
                                        End If
                                    Next

                                End If
                        End Select
                    End If
                End If
                ' The builder is reused for each endpoint, so it is emptied here to keep the next
                ' request from carrying these records.
                jsonTrans.Clear()
            Next

            Return True

        Catch ex As Exception
            ' Any exception from posting or parsing ends up here. The text names the endpoint that
            ' was being handled when it happened.
            DataErrorText = "welneNexactionBatchPayments:Failed READ reply from post to endpoint " & endPointName & " " & ex.Message + " JOSN FILES logged to " + globals.cacheFolder
            Return False
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
    End Function

    ''' <summary>
    ''' Allocates part of an existing overpayment to one invoice with a single PUT to that
    ''' overpayment's Allocations path. Returns True only when the reply parses and its Status is
    ''' "OK".
    ''' </summary>
    Public Function PostOverPaymentAllocation(transactionDate As Date, OverpaymentID As String, InvoiceID As String, Amount As Double, ByRef DataErrorText As String) As Boolean
        Dim jsonReply As String = ""
        ' The date is sent as yyyy-MM-dd. The amount is put into the text by string concatenation
        ' and is quoted.
        Dim jsonEntry1 = "{
                 ""Amount"": """ & Amount & """,
                 ""Date"": """ & transactionDate.ToString("yyyy-MM-dd") & """,
                 ""Invoice"": { ""InvoiceID"": """ & InvoiceID & """ }}"

        ' When the request itself fails, the connection's last error message is passed back.
        If globals.xeroOnLine.xeroConnection.putJSON("Overpayments/" & OverpaymentID & "/Allocations", jsonEntry1, jsonReply) = False Then
            DataErrorText = xeroOnLine.getLastErrorMessage()
            Return False
        End If
        Dim reply = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JSONresult)(jsonReply)
        If IsNothing(reply) = False Then
            ' A parsed reply whose Status is not "OK" gets one fixed message, whatever the real
            ' reason was.
            If reply.Status = "OK" Then
                Return True
            Else
                DataErrorText = "Already allocated, Over allocated or wrong Overpayment ID"
                Return False
            End If
        Else
        End If

        ' Reached when the reply cannot be parsed to an object. DataErrorText is left unchanged
        ' here.
        Return False
    End Function
    ' null think a ref is needed here. reference is https://developer.xero.com/documentation/api/banktransactions
    Public Function welneNexactionOverPayments(contactId As String, transactionDate As Date, transactionReference As String, amountOverpaid As Decimal, BankAccount As String, ByRef DataErrorText As String) As Boolean
        ' endPointName is never set in this method, so the catch message shows a blank endpoint.
        Dim endPointName = ""
        Try

            Dim jsonReply As String = ""
            ' Records the overpaid money as a RECEIVE-OVERPAYMENT bank transaction with one line
            ' of quantity 1. UnitAmount is the amount with two decimals ("F2"), so 125.5 is sent
            ' as 125.50. The bank account is given by its code, and the reference is repeated in
            ' the line description.
            Dim json = "{
                 ""Type"": ""RECEIVE-OVERPAYMENT"",
                 ""Contact"": { ""ContactID"": """ & contactId & """ },
                 ""Date"": """ & transactionDate.ToString("yyyy-MM-dd") & """,
                 ""Reference"": """ & transactionReference & """,
                 ""LineItems"": [
                     {
                         ""Description"": ""Overpayment " & transactionReference & """,
                         ""Quantity"": 1,
                         ""UnitAmount"": " & amountOverpaid.ToString("F2") & "
                     }
                 ],
                ""BankAccount"": {
                    ""Code"": """ & BankAccount & """
                },
                 ""Status"": ""AUTHORISED""
             }"

            ' The reply is not parsed. A successful PUT is taken as success, so no transaction ID
            ' comes back to the caller.
            If globals.xeroOnLine.xeroConnection.putJSON("BankTransactions", json, jsonReply) = False Then
                DataErrorText = xeroOnLine.getLastErrorMessage()
                Return False
            End If

            Return True

        Catch ex As Exception
            DataErrorText = "welneNexactionOverPayments:Failed READ reply from post to endpoint " & endPointName & " " & ex.Message + " JOSN FILES logged to " + globals.cacheFolder
            Return False
        Finally
            ' Closes the status form even though this method never opens it.
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
    End Function
    ''' <summary>
    ''' The number of queued entries across all endpoints.
    ''' </summary>
    Public Function cacheGetSize() As Long
        Return postingCache.Count
    End Function

    ''' <summary>
    ''' Clears queued postings and endpoint counts but keeps both overpayment queues. ResetAllCache
    ''' clears everything.
    ''' </summary>
    Public Sub cacheReset()
        postingCache.Clear()
        postingCacheListOfEndPoints.Clear()

    End Sub


    ''' <summary>
    ''' Builds the JSON for one input record and queues it. Nothing is sent until
    ''' welneNexactionBatchPayments runs. Returns False for an unknown transaction type or when
    ''' building the JSON throws.
    ''' </summary>
    Public Function Add(transType As String, rec As transactionHeaderClass, ByRef DataErrorText As String, rows As List(Of Long), isReceipt As Boolean) As Boolean
        Dim jsonEntry = ""
        Dim postingRec As New postingCacheClass
        ' The type is stamped on the caller's record before the JSON is built.
        rec.THTransType = transType
        postingRec.THAddNote = rec.addNote
        Try
            postingRec.rows = rows
            ' Only three types are accepted. PAY goes to the Payments endpoint; BPS and BPP go to
            ' BatchPayments, where isReceipt decides which reference fields get the pay reference.
            Select Case transType
                Case "PAY" ' bank transaction to be posted
                    postingRec.jsonEndPoint = "Payments"
                    jsonEntry = getPaymentsJSON(rec) ' json structures are callers based on the segment rows

                Case "BPS", "BPP"
                    postingRec.jsonEndPoint = "BatchPayments"
                    jsonEntry = getBatchPaymentsJSON(rec, isReceipt) ' json structures are called based on the segment rows

                ' Unknown types are rejected before caching, so they never reach the endpoint
                ' counts.
                Case Else
                    DataErrorText = "Transaction Type " & transType & " is invalid"
                    Return False
            End Select

            ' Queued only after the JSON was built without an exception, so a failed build leaves
            ' the cache unchanged.
            addToTransactionsCache(transType, postingRec, jsonEntry)
            Return True
        Catch ex As Exception
            ' Covers exceptions from the builders, for example a NullReferenceException when the
            ' bank account field is Nothing and .Length is read.
            DataErrorText = ex.Message
            DataErrorText = DataErrorText
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends ready-made JSON to Payments, or to BatchPayments when isBatchPayments is True, without
    ''' using the cache.
    ''' </summary>
    Public Function postJSON(json As String, isBatchPayments As Boolean, ByRef DataErrorText_ As String) As Boolean
        ' post da ata to xero online
        Dim endPoint = "Payments"
        Dim jsonReply As String = ""
        If isBatchPayments Then endPoint = "BatchPayments"

        ' On failure the caller's error parameter gets DataErrorText, which this method does not
        ' set itself.
        If xeroOnLine.xeroConnection.putJSON(endPoint, json, jsonReply) = False Then

            DataErrorText_ = DataErrorText ' setup in putjson in the error catch.
            Return False

        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds one batch payment: a header with the bank account, date and country-specific
    ''' reference fields, plus one payment line for each input invoice. It is serialized with
    ''' Nothing values omitted, so fields that were never set do not appear.
    ''' </summary>
    Public Function getBatchPaymentsJSON(rec As transactionHeaderClass, isReceipt As Boolean) As String

        Dim Transaction1 As New BatchPaymentsClass_SupplierPayments
        With Transaction1

            Dim account1 As New Account()
            With account1
                .AccountID = rec.THBankAccountIDorCode
                ' Values shorter than 30 characters are treated as account codes and swapped for
                ' the ID that GetIDByCode returns. Longer values, such as a 36-character ID, are
                ' sent unchanged.
                If .AccountID.Length < 30 Then
                    .AccountID = xeroOnLine.curDB.account.GetIDByCode(.AccountID)

                End If
            End With
            .Account = account1

            .Date = rec.THPayDate

            ' Header mapping by the company's country code. Receipts put the pay reference in
            ' Reference everywhere. Among non-receipts, UK puts it in Narrative, NZ keeps it in
            ' Reference, and US, AU and other countries set no reference on the header.
            Select Case xeroOnLine.curDB.settings.rec.CountryCode
                Case "US"
                ' had to ju7mping the payref into details because there is text limit of 23 ocntains alpha numeriuc on where as reference allow upto 200 with speial charactors
                    If isReceipt Then
                        .Reference = rec.THPayRef
                    Else
                    End If

                Case "AU"
                    If isReceipt Then
                        .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                    Else
                    End If

                Case "UK"
                    If isReceipt Then
                        .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                    Else
                        .Narrative = rec.THPayRef
                    End If

                Case "NZ"
                    If isReceipt Then
                        .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                    Else
                    End If
                    ' For NZ, Reference is set no matter what isReceipt is, and Particulars and
                    ' Code always come from the header record.
                    .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                    .Particulars = rec.THParticulars
                    .Code = rec.THCode

                Case Else
                    If isReceipt Then
                        .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                    Else
                    End If
            End Select

            ' links to the sales invoices to be paid
            If rec.Invoice.Count > 0 Then ' repeating list ' variation
                ' With no invoices, Payments stays an empty list and is still serialized, as an
                ' empty array.
                For Each line In rec.Invoice
                    Dim Transaction2 As New BatchPaymentsClass_CustomerPayments()
                    With Transaction2
                        ' Every line gets the same supplier bank number taken from the header.
                        .BankAccountNumber = rec.THSupplierBankNo
                        ' Line mapping by country. Receipts use Reference. Non-receipts use
                        ' Details (US, AU and others), Narrative (UK) or Reference (NZ), and NZ
                        ' lines also carry Particulars and Code.
                        Select Case xeroOnLine.curDB.settings.rec.CountryCode
                            Case "US"
                                If isReceipt Then
                                    .Reference = rec.THPayRef
                                Else
                                    .Details = rec.THPayRef
                                End If

                            Case "AU"
                                If isReceipt Then
                                    .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                                Else
                                    .Details = rec.THPayRef
                                End If

                            Case "UK"
                                If isReceipt Then
                                    .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                                Else
                                    .Narrative = rec.THPayRef
                                End If

                            Case "NZ"
                                If isReceipt Then
                                    .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                                Else
                                    .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                                End If
                                .Particulars = rec.THParticulars
                                .Code = rec.THCode

                            Case Else
                                If isReceipt Then
                                    .Reference = rec.THPayRef ' have very verbouse outputs only really needs to be payref
                                Else
                                    .Details = rec.THPayRef
                                End If
                        End Select

                        ' The Double amount is converted to text. For example, 150.25 becomes
                        ' "150.25" and is serialized as a string.
                        .Amount = line.Amount
                        ' Each line links to exactly one invoice, which is how the batch pays
                        ' several invoices from one bank entry.
                        Dim invoice1 As New Invoice() With {
                            .InvoiceID = line.InvoiceID
                        }

                        .Invoice = invoice1

                    End With
                    Transaction1.Payments.Add(Transaction2)
                Next
            End If

        End With

        ' Ignoring Nothing values drops unset String and object properties. Value-type properties
        ' such as Date are always written.
        Dim jsonSerialiseSettings = New Newtonsoft.Json.JsonSerializerSettings()
        jsonSerialiseSettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        Dim json = Newtonsoft.Json.JsonConvert.SerializeObject(Transaction1, Formatting.Indented, jsonSerialiseSettings)
        Return json
    End Function

    ''' <summary>
    ''' Builds the JSON for one Payments record: the bank account, date, amount, reconciled flag,
    ''' reference and the linked invoice and credit note IDs. It then rewrites the serialized text
    ''' so that a single link becomes a plain object instead of an array.
    ''' </summary>
    Public Function getPaymentsJSON(rec As transactionHeaderClass) As String
        Dim Transaction1 As New PaymentClass()
        With Transaction1

            Dim account1 As New Account()
            With account1
                .AccountID = rec.THBankAccountIDorCode
                ' Same rule as the batch builder: under 30 characters is looked up as a code,
                ' anything longer is used as the ID.
                If .AccountID.Length < 30 Then
                    .AccountID = xeroOnLine.curDB.account.GetIDByCode(.AccountID)

                End If
            End With
            .Account = account1

            .Date = rec.THPayDate
            .Amount = rec.THPayAmt
            .IsReconciled = rec.IsReconciled
            .Reference = rec.THPayRef
            ' CurrencyRate is assigned only for a non-zero rate. Being a Double, it is still
            ' serialized as 0 when left unset.
            If rec.THExchRate <> 0.0 Then .CurrencyRate = rec.THExchRate

            ' Only InvoiceID is copied; the per-invoice Amount is not sent. The payment amount
            ' comes from THPayAmt.
            If rec.Invoice.Count > 0 Then ' repeating list ' variation
                For Each line In rec.Invoice

                    Dim invoice1 As New Invoice() With {
                            .InvoiceID = line.InvoiceID
                        }

                    .Invoice.Add(invoice1)
                Next
            End If

            ' Credit notes are linked in the same way, by ID only.
            If rec.CreditNote.Count > 0 Then ' repeating list ' variation
                For Each line In rec.CreditNote
                    Dim Credit1 As New Credit() With {
                            .CreditNoteID = line.CreditNoteID
                                    }

                    .CreditNote.Add(Credit1)
                Next
            End If

        End With

        Dim jsonSerialiseSettings = New Newtonsoft.Json.JsonSerializerSettings()
        jsonSerialiseSettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
        Dim json = Newtonsoft.Json.JsonConvert.SerializeObject(Transaction1, Formatting.Indented, jsonSerialiseSettings)
        ' Indented output writes an empty list as "Name": [], so an unused list is cut out as
        ' text. The Invoice list is removed before the CreditNote one, since it is serialized
        ' first.
        json = json.Replace("""CreditNote"": [],", "")
        json = json.Replace("""Invoice"": [],", "")
        ' When either list has exactly one entry, every square bracket in the text is removed. For
        ' example, "Invoice": [ { "InvoiceID": "x" } ] becomes "Invoice": { "InvoiceID": "x" }.
        If rec.Invoice.Count = 1 Or rec.CreditNote.Count = 1 Then
            json = json.Replace("[", "")
            json = json.Replace("]", "")
        Else
            ' In every other case, a message box is shown and the JSON is returned with its arrays
            ' still in place.
            MsgBox("Payment end point does not allow 1 to many recipt to invoice allocation use Batch payments")
            ' replace "Invoice", and "CreditNote" square [] brackets, end point only supports 1 to many relationship on credit and invoice allocations. so no arrays. 
        End If

        Return json
    End Function

End Class
