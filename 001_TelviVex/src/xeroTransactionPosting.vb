Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports TelviVex.xeroGetTransaction

''' <summary>
''' Collects documents built by Add into an in-memory cache. welneNexaction then sends them in one
''' POST per endpoint and copies the returned numbers, IDs and validation errors back onto each
''' cached record. postPayment, addNote and sendEmail act on a document after its ID is known. Add,
''' and getPaymentJSON through it, must run before welneNexaction, and the cache keeps its records
''' until ResetAllCache or cacheReset clears it.
''' </summary>
Public Class xeroTransactionPosting

    ''' <summary>
    ''' One queued document plus the results written back after posting. Add creates the record and
    ''' welneNexaction fills in the results.
    ''' </summary>
    Public Class postingCacheClass
        ''' <summary>
        ''' Source row numbers of the document's lines, one per line in the order the lines were
        ''' serialised, so results can be tied back to the rows they came from.
        ''' </summary>
        Public Property rows As New List(Of Long) 'need to get the extact row in the source column.
        ''' <summary>
        ''' The document's JSON object as built by Add, without a surrounding array. welneNexaction
        ''' joins several of these into one array.
        ''' </summary>
        Public jsonRecord As String = ""
        ''' <summary>
        ''' Payment body holding the text __INVOICEID__ or __CREDITNOTEID__ where the document ID
        ''' belongs. It is empty when no payment goes with the document.
        ''' </summary>
        Public jsonPaymentRecord As String = ""
        ''' <summary>
        ''' Endpoint name, used as the array key in the posted body and as the key in
        ''' postingCacheListOfEndPoints.
        ''' </summary>
        Public jsonEndPoint As String = ""
        ''' <summary>
        ''' The type code passed to Add, used as the prefix of retWriteBackRef.
        ''' </summary>
        Public transType As String = ""
        ''' <summary>
        ''' Document number from the reply. For invoices and credit notes it falls back to THRef
        ''' when the reply carries none.
        ''' </summary>
        Public retInvoiceNumber As String = ""
        ''' <summary>
        ''' Document ID from the reply, which postPayment needs to fill the payment body.
        ''' </summary>
        Public ID As String = ""
        ''' <summary>
        ''' Type code and document number joined by a colon. A payment failure message is appended
        ''' when the linked payment doesn't post.
        ''' </summary>
        Public retWriteBackRef As String = ""
        ''' <summary>
        ''' Validation messages for a rejected document, joined with " + ".
        ''' </summary>
        Public retErrorDesc As String = ""
        Public THRef As String = "" 'backup but generally has an invoice number and used as an update.  if not then transnumber must be unique for xero.
        ''' <summary>
        ''' Note text carried over from the header. welneNexaction doesn't act on this or on
        ''' sendEmailAfter itself; addNote and sendEmail take the ID as a separate argument.
        ''' </summary>
        Public THAddNote As String = ""
        Public sendEmailAfter As Boolean = False
    End Class

    ''' <summary>
    ''' Queue of documents in the order Add accepted them. welneNexaction pairs reply entries with
    ''' these records by that order.
    ''' </summary>
    Public postingCache As New List(Of postingCacheClass)
    ''' <summary>
    ''' Number of cached records per endpoint. welneNexaction walks the keys to send one batch per
    ''' endpoint and doesn't read the counts.
    ''' </summary>
    Public postingCacheListOfEndPoints As New Dictionary(Of String, Long)

    ''' <summary>
    ''' Stores the finished JSON on the record, queues the record and increases the count for its
    ''' endpoint. The first record for an endpoint starts its count at 1, so two invoices and one
    ''' quote give Invoices 2 and Quotes 1.
    ''' </summary>
    Private Sub addToTransactionsCache(ByVal transType As String, ByVal postingRec As postingCacheClass, jsonTrans As jsonSerialiser, jsonPaymentRecord As String)
        postingRec.jsonRecord = jsonTrans.getJson
        postingRec.jsonPaymentRecord = jsonPaymentRecord
        postingRec.transType = transType
        postingCache.Add(postingRec)

        'need to update the key Dictionary list
        If Not postingCacheListOfEndPoints.ContainsKey(postingRec.jsonEndPoint) Then
            postingCacheListOfEndPoints.Add(postingRec.jsonEndPoint, 1)
        Else
            postingCacheListOfEndPoints.Item(postingRec.jsonEndPoint) = postingCacheListOfEndPoints.Item(postingRec.jsonEndPoint) + 1
        End If
    End Sub

    ''' <summary>
    ''' Empties the queue and the endpoint counts together, so the counts never refer to records
    ''' that are gone.
    ''' </summary>
    Public Sub ResetAllCache()
        postingCache.Clear()
        postingCacheListOfEndPoints.Clear()
    End Sub

    ''' <summary>
    ''' Asks the service to email the invoice with the given ID by posting an empty body to that
    ''' invoice's Email sub-resource; the service answers 204 (no content) once it has sent it.
    ''' </summary>
    Public Function sendEmail(ByVal InvoiceID As String)
        Dim transBody As String = ""
        Dim stringReturnContent As String = ""
        Return xeroOnLine.xeroConnection.postJSON("Invoices/" & InvoiceID & "/Email", transBody, stringReturnContent, 204, True)
    End Function

    ''' <summary>
    ''' Adds the note as a history record on the invoice with the given ID. The note text is placed
    ''' between quotes in the body exactly as given, and the function returns False when the post
    ''' fails.
    ''' </summary>
    Public Function addNote(ByVal InvoiceID As String, ByVal THAddNote As String)
        Dim transBody As String = "{ ""HistoryRecords"": [{""Details"": """ & THAddNote & """}]}"
        Dim stringReturnContent As String = ""
        If Not (xeroOnLine.xeroConnection.postJSON("Invoices/" & InvoiceID & "/History", transBody, stringReturnContent, -1, False)) Then
            Return False
        Else
        End If
    End Function

    ''' <summary>
    ''' Sends every cached document with one POST per endpoint and writes the results back onto the
    ''' cached records. It returns False with DataErrorText set when a post fails or an exception is
    ''' raised. Otherwise it returns True, even when single documents came back with errors in
    ''' retErrorDesc.
    ''' </summary>
    Public Function welneNexaction(ByRef DataErrorText As String, ByVal statusToDisplay As String) As Boolean
        ' Declared outside the Try so the Catch can name the endpoint that was being posted.
        Dim endPoint As String = ""
        Try
            Dim numberOfTransToPost As Long = postingCache.Count

            ' One builder, reused for every endpoint and cleared at the end of each pass.
            Dim jsonBuilder As New StringBuilder
            Dim stringReturnContent As String = ""
            Dim PostingReturnError As Boolean = False
            If statusToDisplay <> "" Then
                xeroOnLine.visualFeedback.frmStatusShow(statusToDisplay, "")
            End If


            ' For each endpoint key, gathers the matching records in queue order into a
            ' comma-separated list. With two invoices the body becomes { "Invoices": [rec1,
            ' rec2]}, with each record on its own line.
            For Each postingKey In postingCacheListOfEndPoints
                endPoint = postingKey.Key
                Dim trueRecordCount As Long = 0
                For Each postingRecord As postingCacheClass In postingCache
                    If postingRecord.jsonEndPoint = postingKey.Key Then
                        ' A comma goes before every record except the first, which keeps the array
                        ' valid.
                        If trueRecordCount > 0 Then
                            jsonBuilder.AppendLine(",")
                        End If
                        jsonBuilder.AppendLine(postingRecord.jsonRecord)
                        trueRecordCount += 1
                    End If
                Next

                ' Skips the post when no cached record uses this endpoint.
                If trueRecordCount > 0 Then

                    Dim totalTransposting = "{ """ & postingKey.Key & """: [" & jsonBuilder.ToString & "]}"
                    ' summarizeErrors=false makes the service report a status for each document,
                    ' which the per-record handling below reads. A failed post ends the whole run:
                    ' endpoints not yet posted stay unsent, and endpoints already posted keep
                    ' their results.
                    If Not (xeroOnLine.xeroConnection.postJSON(postingKey.Key & "?summarizeErrors=false", totalTransposting, stringReturnContent, 0, False)) Then
                        DataErrorText = xeroOnLine.getLastErrorMessage
                        Return False
                    Else
                        ' An empty reply leaves the records for this endpoint untouched.
                        If stringReturnContent <> "" Then
                            Select Case postingKey.Key
                                Case "Invoices"
                                    ' Reply entries are read by position. curRecord counts only
                                    ' records of this endpoint, so the nth queued invoice is
                                    ' paired with the nth invoice in the reply, and the reply must
                                    ' list them in the order they were sent.
                                    Dim IncomingRecord As xeroGetTransaction.jsonClassWithStatus = Newtonsoft.Json.JsonConvert.DeserializeObject(Of xeroGetTransaction.jsonClassWithStatus)(stringReturnContent)
                                    If Not IsNothing(IncomingRecord) Then
                                        Dim curRecord As Long = 0
                                        For Each postingRecord As postingCacheClass In postingCache
                                            If postingRecord.jsonEndPoint = postingKey.Key Then
                                                Dim returnedCreditNote As Invoice = IncomingRecord.Invoices(curRecord)
                                                With returnedCreditNote
                                                    ' OK and WARNING both count as accepted. Any other
                                                    ' status leaves the record with no number, ID or
                                                    ' error text.
                                                    Select Case returnedCreditNote.StatusAttributeString
                                                        Case "OK", "WARNING"
                                                            postingRecord.retInvoiceNumber = .InvoiceNumber
                                                            ' When the reply has no number, the caller's THRef
                                                            ' stands in so the write-back still has a reference.
                                                            If postingRecord.retInvoiceNumber = "" Then
                                                                postingRecord.retInvoiceNumber = postingRecord.THRef
                                                            End If
                                                            postingRecord.ID = IncomingRecord.Invoices(curRecord).InvoiceID
                                                            ' For example, type code SI with number INV-0042
                                                            ' gives SI:INV-0042.
                                                            postingRecord.retWriteBackRef = postingRecord.transType & ":" & postingRecord.retInvoiceNumber
                                                            'If there is a payment record then post the payment sql. if there is an error flag the transaction.
                                                            'detect if the payment was ok 
                                                            If (postingRecord.jsonPaymentRecord <> "") Then
                                                                ' The payment needs the ID just returned, so it can
                                                                ' only be posted at this point. A payment failure
                                                                ' doesn't stop the loop; its message is appended to
                                                                ' the write-back reference.
                                                                If Not (postPayment(postingRecord, DataErrorText, False)) Then
                                                                    postingRecord.retWriteBackRef &= " Failed to post payment for transaction in row " & DataErrorText
                                                                End If
                                                            End If
                                                        Case "ERROR"
                                                            Dim errorBuilder As String = ""
                                                            ' Two messages "A" and "B" become "A + B". An entry
                                                            ' with no messages leaves retErrorDesc empty.
                                                            For Each validationError In returnedCreditNote.ValidationErrors
                                                                If errorBuilder <> "" Then
                                                                    errorBuilder &= " + "
                                                                End If
                                                                errorBuilder &= validationError.Message
                                                            Next
                                                            postingRecord.retErrorDesc = errorBuilder
                                                        Case Else
                                                    End Select
                                                End With
                                                curRecord += 1
                                                returnedCreditNote = Nothing
                                            End If
                                        Next
                                    End If
                                Case "CreditNotes"
                                    ' Uses the same positional pairing as invoices, but reads the
                                    ' CreditNotes list of the reply.
                                    Dim IncomingRecord As xeroGetTransaction.jsonClassWithStatus = Newtonsoft.Json.JsonConvert.DeserializeObject(Of xeroGetTransaction.jsonClassWithStatus)(stringReturnContent)
                                    If Not IsNothing(IncomingRecord) Then
                                        Dim curRecord As Long = 0
                                        For Each postingRecord As postingCacheClass In postingCache
                                            If postingRecord.jsonEndPoint = postingKey.Key Then
                                                Dim returnedCreditNote As xeroGetTransaction.CreditNote = IncomingRecord.CreditNotes(curRecord)
                                                With returnedCreditNote
                                                    Select Case returnedCreditNote.StatusAttributeString
                                                        Case "OK", "WARNING"
                                                            postingRecord.retInvoiceNumber = IncomingRecord.CreditNotes(curRecord).CreditNoteNumber
                                                            ' Falls back first to THRef and then to fixed text,
                                                            ' so retInvoiceNumber is never empty for an accepted
                                                            ' credit note.
                                                            If postingRecord.retInvoiceNumber = "" Then
                                                                postingRecord.retInvoiceNumber = postingRecord.THRef
                                                            End If
                                                            If postingRecord.retInvoiceNumber = "" Then
                                                                postingRecord.retInvoiceNumber = "No Ref returned"
                                                            End If
                                                            postingRecord.ID = IncomingRecord.CreditNotes(curRecord).CreditNoteID
                                                            postingRecord.retWriteBackRef = postingRecord.transType & ":" & postingRecord.retInvoiceNumber
                                                            'If there is a payment record then post the payment sql. if there is an error flag the transaction.
                                                            'detect if the payment was ok 
                                                            If (postingRecord.jsonPaymentRecord <> "") Then
                                                                ' Passing True makes postPayment fill the
                                                                ' credit-note placeholder instead of the invoice
                                                                ' one.
                                                                If Not (postPayment(postingRecord, DataErrorText, True)) Then
                                                                    postingRecord.retWriteBackRef &= " Failed to post payment for transaction in row " & DataErrorText
                                                                End If
                                                            End If
                                                        Case "ERROR"
                                                            Dim errorBuilder As String = ""
                                                            For Each validationError In returnedCreditNote.ValidationErrors
                                                                If errorBuilder <> "" Then
                                                                    errorBuilder &= " + "
                                                                End If
                                                                errorBuilder &= validationError.Message
                                                            Next
                                                            postingRecord.retErrorDesc = errorBuilder
                                                        Case Else
                                                    End Select
                                                End With
                                                curRecord += 1
                                                returnedCreditNote = Nothing
                                            End If
                                        Next
                                    End If
                                Case "Quotes"
                                    ' Quotes get no payment handling here, and their number is
                                    ' taken from the reply with no fallback.
                                    Dim IncomingRecord As xeroGetTransaction.jsonClassWithStatus = Newtonsoft.Json.JsonConvert.DeserializeObject(Of xeroGetTransaction.jsonClassWithStatus)(stringReturnContent)
                                    If Not IsNothing(IncomingRecord) Then
                                        Dim curRecord As Long = 0
                                        For Each postingRecord As postingCacheClass In postingCache
                                            If postingRecord.jsonEndPoint = postingKey.Key Then
                                                Dim returnedCreditNote As xeroGetTransaction.Quote = IncomingRecord.Quotes(curRecord)
                                                With returnedCreditNote
                                                    Select Case returnedCreditNote.StatusAttributeString
                                                        Case "OK", "WARNING"
                                                            postingRecord.retInvoiceNumber = IncomingRecord.Quotes(curRecord).QuoteNumber
                                                            postingRecord.ID = IncomingRecord.Quotes(curRecord).QuoteID
                                                            postingRecord.retWriteBackRef = postingRecord.transType & ":" & postingRecord.retInvoiceNumber
                                                        Case "ERROR"
                                                            Dim errorBuilder As String = ""
                                                            For Each validationError In returnedCreditNote.ValidationErrors
                                                                If errorBuilder <> "" Then
                                                                    errorBuilder &= " + "
                                                                End If
                                                                errorBuilder &= validationError.Message
                                                            Next
                                                            postingRecord.retErrorDesc = errorBuilder
                                                        Case Else
                                                    End Select
                                                End With
                                                curRecord += 1
                                                returnedCreditNote = Nothing
                                            End If
                                        Next
                                    End If
                                Case "PurchaseOrders"
                                    ' Purchase orders follow the quote handling: no payment, and
                                    ' no fallback for the number.
                                    Dim IncomingRecord As xeroGetTransaction.jsonClassWithStatus = Newtonsoft.Json.JsonConvert.DeserializeObject(Of xeroGetTransaction.jsonClassWithStatus)(stringReturnContent)
                                    If Not IsNothing(IncomingRecord) Then
                                        Dim curRecord As Long = 0
                                        For Each postingRecord As postingCacheClass In postingCache
                                            If postingRecord.jsonEndPoint = postingKey.Key Then
                                                Dim returnedCreditNote As xeroGetTransaction.PurchaseOrder = IncomingRecord.PurchaseOrders(curRecord)
                                                With returnedCreditNote
                                                    Select Case returnedCreditNote.StatusAttributeString
                                                        Case "OK", "WARNING"
                                                            postingRecord.retInvoiceNumber = IncomingRecord.PurchaseOrders(curRecord).PurchaseOrderNumber
                                                            postingRecord.ID = IncomingRecord.PurchaseOrders(curRecord).PurchaseOrderID
                                                            postingRecord.retWriteBackRef = postingRecord.transType & ":" & postingRecord.retInvoiceNumber
                                                        Case "ERROR"
                                                            Dim errorBuilder As String = ""
                                                            For Each validationError In returnedCreditNote.ValidationErrors
                                                                If errorBuilder <> "" Then
                                                                    errorBuilder &= " + "
                                                                End If
                                                                errorBuilder &= validationError.Message
                                                            Next
                                                            postingRecord.retErrorDesc = errorBuilder
                                                        Case Else
                                                    End Select
                                                End With
                                                curRecord += 1
                                                returnedCreditNote = Nothing
                                            End If
                                        Next
                                    End If
                                Case Else
                            End Select
                        End If
                    End If

                End If
                ' Cleared after every endpoint, including ones with no records, so the next batch
                ' starts empty.
                jsonBuilder.Clear()

            Next


            ' Reached only when every endpoint posted without an exception.
            Return True
        Catch ex As Exception
            ' Any exception ends the run here with the endpoint name in the message. That includes
            ' a reply that doesn't deserialise or that has fewer entries than records.
            DataErrorText = "welneNexaction:Failed READ reply from post to endpoint " & endPoint & " " & ex.Message & " JOSN FILES logged to " & cacheFolder
            Return False
        Finally
            ' Runs on every exit, so the status form is closed whether or not it was shown.
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try

    End Function

    ''' <summary>
    ''' Replaces the placeholder in the stored payment body with the document ID, hands the result
    ''' to the payment poster and returns whether it succeeded. It must only be called after ID has
    ''' been filled from the reply.
    ''' </summary>
    Public Function postPayment(ByRef postingRecord As postingCacheClass, ByRef DataErrorText As String, isCredit As Boolean) As Boolean
        If isCredit Then
            Dim regexTransBody As String = postingRecord.jsonPaymentRecord.Replace("__CREDITNOTEID__", postingRecord.ID)
            Return xeroOnLine.curDB.transactions.transPayment.postJSON(regexTransBody, False, DataErrorText)
        Else
            Dim regexTransBody As String = postingRecord.jsonPaymentRecord.Replace("__INVOICEID__", postingRecord.ID)
            Return xeroOnLine.curDB.transactions.transPayment.postJSON(regexTransBody, False, DataErrorText)
        End If
    End Function

    ''' <summary>
    ''' Number of queued documents.
    ''' </summary>
    Public Function cacheGetSize() As Long
        Return postingCache.Count
    End Function

    ''' <summary>
    ''' Clears both collections, doing the same work as ResetAllCache.
    ''' </summary>
    Public Sub cacheReset()
        postingCache.Clear()
        postingCacheListOfEndPoints.Clear()
    End Sub

    ''' <summary>
    ''' Header of one document as handed to Add. Add sets the is... flags from the type code; the
    ''' caller doesn't need to set them.
    ''' </summary>
    Public Class transactionHeaderClass
        Public THTransType As String
        Public THContactID As String
        ''' <summary>
        ''' Dates default to 1 Jan 1900. Add treats that as unset, because it only sends dates later
        ''' than 1 Jan 2000.
        ''' </summary>
        Public THTransDate As Date = DateSerial(1900, 1, 1)
        Public THDueDate As Date = DateSerial(1900, 1, 1)
        Public THExpctDate As Date = DateSerial(1900, 1, 1)
        Public THTaxType As String = ""
        Public THTransRef As String = ""
        Public THRef As String = ""
        Public THCurrency As String = ""
        ''' <summary>
        ''' A value of zero means no rate is sent.
        ''' </summary>
        Public THExchRate As Double = 0
        Public THDocTheme As String = ""
        ''' <summary>
        ''' When this is empty, Add sends SUBMITTED for every type except purchase orders.
        ''' </summary>
        Public THStatus As String = ""
        Public Lines As New List(Of LineClass)
        Public THNetDiscount As Double = 0

        Public THPoInst As String = "" 'purchase order
        Public THPoPhone As String = ""
        Public ThPoAdd As String = ""
        Public THPoAttenTo As String = ""

        Public THPayRef As String = ""
        ''' <summary>
        ''' A non-zero amount on a sales invoice or sales credit note makes Add build a linked
        ''' payment.
        ''' </summary>
        Public THPayAmt As Double = 0
        Public THPayIsRec As Boolean = False
        Public THPayBank As String = ""

        Public THAddNote As String = ""
        Public THSentEmail As Boolean = False
        Public THSendEmail As Boolean = False

        Public TH_HasManualTaxContent As Boolean = False

        Public isSales As Boolean = False
        Public isCredit As Boolean = False
        Public isOrder As Boolean = False
        Public isQuote As Boolean = False
        Public isInvoice As Boolean = False
        ''' <summary>
        ''' When set on SI, SC or PC, Add sends this as the document's ID.
        ''' </summary>
        Public THTransID As String = ""

    End Class

    ''' <summary>
    ''' One line of a document. Which amounts reach the JSON depends on the header's tax type.
    ''' </summary>
    Public Class LineClass
        Public TLQty As Double = 0
        Public TLItem As String = ""
        Public TLDesc As String = ""
        Public TLAccCode As String = ""
        Public TLUnitPrice As Double = 0
        ''' <summary>
        ''' Used only for inclusive tax, both as the line amount and as the base for the unit
        ''' amount.
        ''' </summary>
        Public TLTotIncluOfTax As Double = 0
        Public TLTotCalcForInclusiveTax As Double = 0
        Public TLTaxCode As String = ""
        ''' <summary>
        ''' Sent as the line's tax amount when it is non-zero and the tax type isn't inclusive.
        ''' </summary>
        Public TLTaxManAmt As Double = 0
        Public TLDiscValue As Double = 0
        Public TLDiscPerc As Double = 0
        Public TLTrackingCat1 As String = ""
        Public TLTrackingCat2 As String = ""
        Public TLTracking1 As String = ""
        Public TLTracking2 As String = ""
        ''' <summary>
        ''' Copied into the queued record's rows for write-back.
        ''' </summary>
        Public rowNumber As Long = 0

    End Class


    ''' <summary>
    ''' Turns one header and its lines into a document JSON and queues it along with its endpoint,
    ''' type code, reference, note, email flag and optional payment. It returns False with
    ''' DataErrorText set for an unknown type, a payment error, no lines or an exception, and in
    ''' those cases nothing is queued.
    ''' </summary>
    Public Function Add(transType As String, ByVal headerRec As transactionHeaderClass, ByRef DataErrorText As String) As Boolean
        Dim jsonLog As String = ""
        Dim jsonHeader As New jsonSerialiser
        Dim jsonLines As New jsonSerialiser
        Dim linesCount As Long = 0
        Dim PaymentJSONrecord = ""

        Dim postingNewRecord As New postingCacheClass

        Try
            With headerRec
                ' Maps the type code to its endpoint and document Type, and sets the flags on
                ' headerRec itself. The caller's object shows these flags too, because it is
                ' passed as a class reference.
                Select Case transType
                    Case "SQ"
                        postingNewRecord.jsonEndPoint = "Quotes"
                        jsonHeader.add("Type", "ACCREC", False)
                        .isQuote = True
                    Case "SI"
                        postingNewRecord.jsonEndPoint = "Invoices"
                        jsonHeader.add("Type", "ACCREC", False)
                        If .THTransID <> "" Then
                            jsonHeader.add("InvoiceID", .THTransID, False)
                        End If
                        .isSales = True
                        .isInvoice = True
                    Case "SC"
                        postingNewRecord.jsonEndPoint = "CreditNotes"
                        jsonHeader.add("Type", "ACCRECCREDIT", False)
                        If .THTransID <> "" Then
                            jsonHeader.add("CreditNoteID", .THTransID, False)
                        End If
                        .isSales = True
                        .isCredit = True
                    Case "PI"
                        postingNewRecord.jsonEndPoint = "Invoices"
                        jsonHeader.add("Type", "ACCPAY", False)
                        .isInvoice = True
                    Case "PC"
                        postingNewRecord.jsonEndPoint = "CreditNotes"
                        jsonHeader.add("Type", "ACCPAYCREDIT", False)
                        .isCredit = True
                        If .THTransID <> "" Then
                            jsonHeader.add("CreditNoteID", .THTransID, False)
                        End If
                    ' PO sends no Type field. Its Date is added here because the order branch
                    ' below doesn't add one.
                    Case "PO"
                        If .THTransDate > DateSerial(2000, 1, 1) Then
                            jsonHeader.add("Date", .THTransDate, False)
                        End If

                        postingNewRecord.jsonEndPoint = "PurchaseOrders"
                        .isOrder = True
                    Case Else
                        DataErrorText = "Transaction Type " & transType & " is invalid"
                        Return False
                End Select
                ' Contact is appended as raw JSON text.
                jsonHeader.addAppendLine(",""Contact"" : {""ContactID"": """ & .THContactID & """}")

                ' Orders use the delivery, arrival and address fields. Every other type goes
                ' through the dates, numbers and status branch.
                If .isOrder Then
                    ' The default 1900 date, or any date up to 1 Jan 2000, leaves the field out.
                    If .THDueDate > DateSerial(2000, 1, 1) Then
                        jsonHeader.add("DeliveryDate", .THDueDate, False)
                    End If
                    If .THExpctDate > DateSerial(2000, 1, 1) Then
                        jsonHeader.add("ExpectedArrivalDate", .THExpctDate, False)
                    End If
                    If .THRef <> "" Then
                        jsonHeader.add("Reference", .THRef, False)
                    End If
                    If .THPoInst <> "" Then
                        jsonHeader.add("DeliveryInstructions", .THPoInst, False)
                    End If
                    If .THPoPhone <> "" Then
                        jsonHeader.add("Telephone", .THPoPhone, False)
                    End If
                    If .ThPoAdd <> "" Then
                        jsonHeader.add("DeliveryAddress", .ThPoAdd, False)
                    End If
                    If .THPoAttenTo <> "" Then
                        jsonHeader.add("AttentionTo", .THPoAttenTo, False)
                    End If
                    If .THStatus <> "" Then
                        jsonHeader.add("Status", .THStatus, False)
                    End If
                Else
                    If .THTransDate > DateSerial(2000, 1, 1) Then
                        jsonHeader.add("Date", .THTransDate, False)
                    End If
                    ' Quotes send ExpiryDate and the other types send DueDate.
                    If .isQuote Then
                        If .THDueDate > DateSerial(2000, 1, 1) Then
                            jsonHeader.add("ExpiryDate", .THDueDate, False)
                        End If
                    Else
                        If .THDueDate > DateSerial(2000, 1, 1) Then
                            jsonHeader.add("DueDate", .THDueDate, False)
                        End If
                    End If
                    ' Sales documents send ExpectedPaymentDate and the others send
                    ' PlannedPaymentDate.
                    If .isSales Then
                        If .THExpctDate > DateSerial(2000, 1, 1) Then
                            jsonHeader.add("ExpectedPaymentDate", .THExpctDate, False)
                        End If
                    Else
                        If .THExpctDate > DateSerial(2000, 1, 1) Then
                            jsonHeader.add("PlannedPaymentDate", .THExpctDate, False)
                        End If
                    End If

                    ' Quotes are sales documents here too: Reference from THRef, number from THTransRef.
                    If .isSales Or .isQuote Then
                        If (.THRef <> "") Then
                            jsonHeader.add("Reference", .THRef, False)
                        End If
                        If .isQuote = True Then
                            If .THTransRef <> "" Then
                                jsonHeader.add("QuoteNumber", .THTransRef, False)
                            End If
                        Else
                            If .THTransRef <> "" Then
                                jsonHeader.add("InvoiceNumber", .THTransRef, False)
                            End If
                        End If
                    Else
                        ' Purchase documents always send their number from THRef, even when it is
                        ' empty.
                        If .isCredit Then
                            jsonHeader.add("CreditNoteNumber", .THRef, False)
                        Else
                            jsonHeader.add("InvoiceNumber", .THRef, False)
                        End If
                    End If

                    If .THStatus <> "" Then
                        jsonHeader.add("Status", .THStatus, False)
                    Else
                        jsonHeader.add("Status", "SUBMITTED", False)
                    End If
                End If

                If .THTaxType <> "" Then
                    jsonHeader.add("LineAmountTypes", .THTaxType, False)
                End If
                If .THCurrency <> "" Then
                    jsonHeader.add("CurrencyCode", .THCurrency, False)
                End If
                If .THExchRate <> 0 Then
                    jsonHeader.add("CurrencyRate", .THExchRate, False)
                End If

                ' Only sales documents can be marked as sent or flagged for emailing.
                If .isSales Then
                    If .THSentEmail Then
                        jsonHeader.add("SentToContact", True, False)
                    End If
                    If .THSendEmail Then
                        postingNewRecord.sendEmailAfter = True
                    End If
                End If

                If .THAddNote <> "" Then
                    postingNewRecord.THAddNote = .THAddNote
                End If

                ' The THRef kept on the record is the fallback number used when the reply has
                ' none.
                If .THRef <> "" Then
                    postingNewRecord.THRef = .THRef
                End If


                If .THDocTheme <> "" Then
                    ' The theme is given by its code and turned into an ID by the docTheme lookup.
                    jsonHeader.add("BrandingThemeID", xeroOnLine.curDB.docTheme.GetIDByCode(.THDocTheme), False)
                End If

                ' Payments are built only for sales invoices and sales credit notes with a
                ' non-zero amount. Any text in DataErrorText after the call stops the add, so the
                ' caller should pass it in empty.
                If .isSales And .THPayAmt <> 0 Then
                    If .isInvoice Then
                        PaymentJSONrecord = getPaymentJSON(headerRec, DataErrorText, False)
                        If DataErrorText <> "" Then
                            Return False
                        End If
                    Else
                        'store this here and allocate later with direct script
                        If .isCredit Then
                            PaymentJSONrecord = getPaymentJSON(headerRec, DataErrorText, True)
                            If DataErrorText <> "" Then
                                Return False
                            End If
                        End If
                    End If
                End If


                ' If Lines is Nothing, no lines are counted and the "No Lines" error below
                ' applies.
                If Not IsNothing(headerRec.Lines) Then

                    jsonLines.indent()

                    Dim previousTrackingCat = ""
                    For Each createRecordLine As LineClass In headerRec.Lines

                        ' The first line opens with "{" and later lines open with ",{", so two
                        ' lines give {..},{..}.
                        If linesCount > 0 Then
                            jsonLines.addAppend(",{")
                        Else
                            jsonLines.addAppend("{")
                        End If
                        jsonLines.StartNewRecord()
                        With createRecordLine
                            jsonLines.add("Description", .TLDesc, False)
                            If .TLItem <> "" Then
                                jsonLines.add("ItemCode", .TLItem, False)
                            End If
                            If .TLQty <> 0 Then
                                jsonLines.add("Quantity", .TLQty, False)
                            End If

                            If .TLAccCode <> "" Then
                                jsonLines.add("AccountCode", .TLAccCode, False)
                            End If

                            ' No line gets a TaxType when the header tax type is NOTAX, in any
                            ' letter case.
                            If (.TLTaxCode <> "") And
                       (headerRec.THTaxType.ToUpper <> "NOTAX") Then
                                jsonLines.add("TaxType", .TLTaxCode, False)
                            End If

                            'Unit price only
                            'Line amount (excl) plus line tax amount
                            'Unit price plus Discount Percentage (if included)
                            Select Case headerRec.THTaxType.ToUpper
                                ' For inclusive tax the unit amount is derived from the total: a
                                ' total of 120 over 3 units gives 40. A quantity of zero or less
                                ' sends the whole total as the unit amount.
                                Case "INCLUSIVE"
                                    jsonLines.add("LineAmount", .TLTotIncluOfTax, False)
                                    jsonLines.add("TaxAmount", .TLTotCalcForInclusiveTax, False)
                                    If .TLQty > 0 Then
                                        jsonLines.add("UnitAmount", .TLTotIncluOfTax / .TLQty, False)
                                    Else
                                        jsonLines.add("UnitAmount", .TLTotIncluOfTax, False)
                                    End If
                                ' For other tax types the unit price is sent as given. Manual tax
                                ' and discounts are added only when they are non-zero.
                                Case Else
                                    jsonLines.add("UnitAmount", .TLUnitPrice, False)

                                    If .TLTaxManAmt <> 0 Then
                                        jsonLines.add("TaxAmount", .TLTaxManAmt, False)
                                    End If

                                    If .TLDiscPerc <> 0 Then
                                        jsonLines.add("DiscountRate", .TLDiscPerc, False)
                                    End If

                                    If .TLDiscValue <> 0 Then
                                        jsonLines.add("DiscountAmount", .TLDiscValue, False)
                                    End If

                            End Select

                            ' When both categories and both values are set, the two options go
                            ' into one Tracking array. Otherwise each complete pair gets its own
                            ' array. At most one Tracking key is written, because a line with both
                            ' pairs complete always takes this first branch.
                            If .TLTrackingCat1 <> "" And
                           .TLTrackingCat2 <> "" And
                           .TLTracking1 <> "" And
                               .TLTracking2 <> "" Then
                                jsonLines.addAppendLine(",""Tracking"" : [" & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking1, 1) & "," & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking2, 2) & "]")
                            Else
                                If .TLTrackingCat1 <> "" And .TLTracking1 <> "" Then
                                    jsonLines.addAppendLine(",""Tracking"" : [" & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking1, 1) & "]")
                                End If
                                If .TLTrackingCat2 <> "" And .TLTracking2 <> "" Then
                                    jsonLines.addAppendLine(",""Tracking"" : [" & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking2, 2) & "]")
                                End If

                            End If
                            ' Adds one row number per line, in line order.
                            postingNewRecord.rows.Add(.rowNumber)

                        End With
                        jsonLines.addAppend("}")
                        linesCount += 1
                    Next
                    jsonHeader.indentBack()
                End If
            End With


            ' A document with no lines is rejected and never queued.
            If linesCount > 0 Then
                jsonHeader.addAppendLine(",""LineItems"": [")
                jsonHeader.addAppendLine(jsonLines.getJsonSimple)
                jsonHeader.addAppendLine("]")

                ' The record is queued only after all lines are serialised, so a failure part-way
                ' through leaves the cache unchanged.
                addToTransactionsCache(transType, postingNewRecord, jsonHeader, PaymentJSONrecord)

            Else
                DataErrorText = "No Lines"
                Return False
            End If


            Return True

        Catch ex As Exception
            ' The exception text is returned and nothing is queued.
            DataErrorText = ex.Message
            DataErrorText = DataErrorText

            Return False
        End Try


    End Function

    ''' <summary>
    ''' Builds the payment body for a document whose ID isn't known yet, putting a placeholder where
    ''' the ID goes; postPayment replaces it after posting. The payment takes the document date,
    ''' bank, reference, amount and reconciled flag from the header.
    ''' </summary>
    Public Function getPaymentJSON(ByVal headerRec As xeroTransactionPosting.transactionHeaderClass, ByRef DataErrorText As String, ByVal isCredit As Boolean) As String
        Dim jsonHeaderPayment As New xeroTransPay.transactionHeaderClass
        With jsonHeaderPayment
            .THTransType = "PAY"
            .THPayDate = headerRec.THTransDate
            .THBankAccountIDorCode = headerRec.THPayBank
            .THPayRef = headerRec.THPayRef
            ' The rate is copied only when it is non-zero; otherwise the payment class keeps its
            ' own default.
            If headerRec.THExchRate <> 0 Then
                .THExchRate = headerRec.THExchRate
            End If
            .THPayAmt = headerRec.THPayAmt
            .IsReconciled = headerRec.THPayIsRec
            'the record needs to be added in a template, the element needs to come in for the invoice or credit note.
            If isCredit Then
                Dim postKeyRec As New xeroTransPay.Credits
                postKeyRec.CreditNoteID = "__CREDITNOTEID__"
                ' The full payment amount is allocated to this one document.
                postKeyRec.Amount = .THPayAmt
                .CreditNote.Add(postKeyRec)
            Else
                Dim postKeyRec As New xeroTransPay.Invoices
                postKeyRec.InvoiceID = "__INVOICEID__"
                postKeyRec.Amount = .THPayAmt
                .Invoice.Add(postKeyRec)

            End If
        End With
        ' The payment JSON is produced by transPayment's serialiser from the header built above.
        Return xeroOnLine.curDB.transactions.transPayment.getPaymentsJSON(jsonHeaderPayment)
    End Function

End Class
