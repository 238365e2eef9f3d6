Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' Builds manual journals as JSON fragments, holds them in a list, then sends the whole list to the
''' accounting service in one request and copies each journal's result back onto its list entry.
''' Callers run add once per journal and then call welneNexaction. The response is matched to the
''' list by position, so the list must not change between the post and the read-back. After the
''' results have been read, ResetAllCache or cacheReset empties the list before the next batch.
''' </summary>
Public Class xeroNomPosting

    ''' <summary>
    ''' Each entry is one journal, and the entries are kept in the order they were added. That order
    ''' is the only link between an entry and its result in the response.
    ''' </summary>
    Public postingCache As New List(Of postingCacheClass)          'Cache For Transaction individual lines

    'Long as we Need to drop these into Xero
    Private Sub addToTransactionsCache(postingRec As postingCacheClass, jsonTrans As jsonSerialiser)
        ' The serialised text is stored here, so welneNexaction only has to join the strings and
        ' never rebuilds the JSON.
        postingRec.jsonRecord = jsonTrans.getJson
        postingCache.Add(postingRec)
    End Sub

    'Entry for Xero
    Public Sub ResetAllCache()            'Reset cache post posting
        postingCache.Clear()
    End Sub

    ''' <summary>
    ''' One cached journal. ID is filled when the service accepts the journal, and retErrorDesc is
    ''' filled when it rejects it. rows holds the caller's row numbers for every line in the
    ''' journal, so either outcome can be traced back to its source rows.
    ''' </summary>
    Public Class postingCacheClass
        Public Property rows As New List(Of Long)
        Public jsonRecord As String = ""
        Public ID As String = ""
        Public retWriteBackRef As String = ""
        Public retErrorDesc As String = ""
    End Class

    ''' <summary>
    ''' Returns False only if the request fails or an exception is raised. A True result can still
    ''' hold rejected journals, so callers must check each entry's retErrorDesc.
    ''' </summary>
    Public Function welneNexaction(ByRef DataErrorText As String, statusToDisplay As String) As Boolean                 'Post Cache to Xero
        Try
            Dim curTransArraySize As Long = postingCache.Count
            Dim sb As New System.Text.StringBuilder
            Dim newListLine As Long = 0
            Dim jsonResponseString As String = ""

            'Change json results to a structure 
            Dim allDataStructure As jsonClassWithStatus
            Dim SingleJournallStructure As Journal = Nothing

            Dim someItemFailed As Boolean = False
            Dim xeroEndPoint As String = "ManualJournals"
            'ManualJournalID
            If statusToDisplay <> "" Then
                ' The status window opens only when text is passed in, but the Finally block below
                ' always closes it.
                xeroOnLine.visualFeedback.frmStatusShow(statusToDisplay, "")
            End If

            For Each o As postingCacheClass In postingCache                                                    'Start List cycle loops
                ' A comma goes before every record except the first, which keeps the array valid
                ' JSON.
                If newListLine > 0 Then sb.AppendLine(",") 'Added a delimiter to the body of the JSON
                sb.AppendLine(o.jsonRecord)
                newListLine += 1                                                                                        'add to rec count
            Next
            If newListLine > 0 Then
                ' For two cached records R1 and R2 the body is { "ManualJournals": [R1, R2]}, with
                ' a line break after each record.
                Dim jsonOfFullUploadHead As String = "{ """ & xeroEndPoint & """: [" & sb.ToString & "]}"       'Xero payloads Envelope
                ' summarizeErrors=false asks the service to report a status for each journal
                ' instead of rejecting the whole batch. That per-journal status is what the loop
                ' below reads.
                If Not xeroOnLine.xeroConnection.postJSON(xeroEndPoint & "?summarizeErrors=false", jsonOfFullUploadHead, jsonResponseString, 0, False) Then            'post to xero
                    DataErrorText = xeroOnLine.getLastErrorMessage()
                    Return False
                End If

                ' An empty response still returns True, but no entry gets an ID or an error.
                If jsonResponseString <> "" Then
                    allDataStructure = JsonConvert.DeserializeObject(Of jsonClassWithStatus)(jsonResponseString)        'Get Journals as a Structure
                    If Not IsNothing(allDataStructure) Then             'Got A Structure def and Record
                        Dim i As Long = 0
                        For Each cacheEntry As postingCacheClass In postingCache                                             ' add all lines
                            ' Response journal i is paired with cache entry i. If the response
                            ' lists fewer journals than there are entries, the index throws and
                            ' the Catch returns False.
                            SingleJournallStructure = allDataStructure.ManualJournals(CInt(i))
                            With SingleJournallStructure
                                Select Case .StatusAttributeString
                                    Case "OK", "WARNING"
                                        ' A WARNING journal is treated as accepted and gets its
                                        ' ID. Any text in its Warnings is not kept.
                                        cacheEntry.ID = .ManualJournalID
                                        'Write back Ref
                                        cacheEntry.retWriteBackRef = ""
                                    ' The error messages are joined in order. For example,
                                    ' "Account invalid" and "Date missing" become "Account invalid
                                    ' + Date missing". Any status other than OK, WARNING or ERROR
                                    ' leaves the entry untouched.
                                    Case "ERROR"
                                        Dim msg As String = ""
                                        For Each v As ValidationErrorsClass In .ValidationErrors
                                            If msg <> "" Then
                                                msg += " + "
                                            End If
                                            msg += v.Message
                                        Next
                                        cacheEntry.retErrorDesc = msg
                                End Select
                            End With
                            i += 1
                        Next
                    End If
                End If


            End If
            Return True
        Catch ex As Exception
            DataErrorText = ex.Message
            DataErrorText = DataErrorText
            Return False
        Finally
            ' This runs on success, on failure and on the early Return False, so the status window
            ' is always closed.
            xeroOnLine.visualFeedback.frmStatusClose()                              'No matter what close the front end Message Screen
        End Try
    End Function


    Public Function cacheGetSize() As Long
        Return postingCache.Count
    End Function

    Public Sub cacheReset()
        postingCache.Clear()
    End Sub

    ''' <summary>
    ''' The caller's input for one journal. It holds the header values and its lines.
    ''' </summary>
    Public Class nomJournal
        Public THTransType As String                        'SIN
        ''' <summary>
        ''' The date 1900-01-01 marks "no date". Any journal left at that value is sent without a
        ''' Date field.
        ''' </summary>
        Public THDate As Date = DateSerial(1900, 1, 1)
        Public THNarration As String = ""
        Public THTaxType As String = "NoTax"                       'TaxType bulk on Head ie only 1.  as other linee tax types cannot be different 
        ' <LineAmountTypes> 
        '     <Exclusive> (desc: 0.00% will be added to the line amount)
        '         <NoTax> (desc: Nothing will be added to the line amount)
        '             <Inclusive> (desc: Line amount is displayed as tax inclusive (Max 2 Decimal places))               'Form the TaxType. to Tax Rate per the Tax Rate file
        Public THStatus As String = ""
        Public THShowOnCash As Boolean = True       'only show on Cash Percentage Completed
        Public THTransID As String = ""
        Public Lines As New List(Of LineClass)
    End Class
    ''' <summary>
    ''' One input line. A zero amount, empty account code or empty tax code leaves that field out of
    ''' the JSON, and rowNumber is copied into the cache entry.
    ''' </summary>
    Public Class LineClass
        Public TLAmount As Double = 0 '8.0000 always Positive (If credit then negative)
        Public TLAccCode As String = ""
        Public TLTaxCode As String = ""
        Public TLDesc As String = ""
        Public TLTrackingCat1 As String = ""        'Tracking Category Name
        Public TLTrackingCat2 As String = ""
        Public TLTracking1 As String = ""       'Category Item Name
        Public TLTracking2 As String = ""
        Public rowNumber As Long = 0
    End Class

    '2020-06-18
    'Xero JSON
    Public Class JournalLine
        ''' <summary>
        ''' Used only to read the response. Nothing in this class is sent to the service.
        ''' </summary>
        Public Property JournalLineID() As String
        Public Property AccountID() As String
        Public Property AccountCode() As String
        Public Property AccountType() As String
        Public Property AccountName() As String
        Public Property Description() As String

        Public Property NetAmount() As Double
        Public Property GrossAmount() As Double
        Public Property TaxAmount() As Double
        Public Property TaxType() As String
        Public Property TaxName() As String

        Public Property TrackingCategories() As Object()
    End Class
    ''' <summary>
    ''' One journal in the response. welneNexaction reads only ManualJournalID,
    ''' StatusAttributeString and ValidationErrors.
    ''' </summary>
    Public Class Journal
        Public Property JournalID() As String
        Public Property ManualJournalID() As String
        Public Property JournalDate() As Date
        Public Property JournalNumber() As Integer
        Public Property CreatedDateUTC() As Date
        Public Property JournalLines() As JournalLine()
        Public Property StatusAttributeString() As String
        Public Property ValidationErrors() As ValidationErrorsClass()
        Public Property Warnings() As ValidationErrorsClass()
    End Class
    Public Class ValidationErrorsClass
        Public Property Description() As String
        Public Property Message() As String
    End Class

    ''' <summary>
    ''' The root of the response. Only the ManualJournals array is read.
    ''' </summary>
    Public Class jsonClassWithStatus
        Public Id As String
        Public Status As String
        Public ProviderName As String
        Public DateTimeUTC As String
        Public Property ManualJournals() As Journal()
    End Class

    ''' <summary>
    ''' Returns False with "No Lines" when there is nothing to post, or returns the exception
    ''' message through urnOrError. A journal is added to the cache only when True is returned.
    ''' </summary>
    Public Function add(rec As nomJournal, ByRef urnOrError As String) As Boolean
        Dim cacheHolder As New postingCacheClass
        Dim seperator As String = ""
        Dim header As New jsonSerialiser
        Dim lines As New jsonSerialiser
        Dim cnt As Long = 0
        Try
            'Main Object Fields

            'Header
            With rec                           'Just bringing Parent Object into with scope.


                ' A journal left at the 1900-01-01 value gets no Date field, so the date is left
                ' to the service.
                If .THDate <> DateSerial(1900, 1, 1) Then header.add("Date", Format(.THDate, "yyyy-MM-dd"), False)
                If .THNarration <> "" Then header.add("Narration", .THNarration, False)
                If .THTransID <> "" Then header.add("ManualJournalID", .THTransID, False)
                If .THStatus <> "" Then                         'passed in Xero Status
                    header.add("Status", .THStatus, False)
                Else
                    ' When no status is given, the journal is posted as DRAFT.
                    header.add("Status", "DRAFT", False)
                End If

                ' NoTax is the field's own default value, and in that case no LineAmountTypes
                ' field is sent.
                If .THTaxType <> "NoTax" Then       'only add if not the default
                    header.add("LineAmountTypes", .THTaxType, False)               'Exclusive NoTax, Inclusive 'D2'
                End If

                ' The field is written only when it is False. A value of True adds nothing to the
                ' JSON.
                If Not .THShowOnCash Then header.add("ShowOnCashBasisReports", False, False)       'default so only mark if not right

                If Not IsNothing(rec.Lines) Then                                    'Now do Lines
                    lines.indent()                                                  'add one indent to every line below
                    Dim transType As String = ""
                    For Each l As LineClass In rec.Lines
                        If cnt > 0 Then
                            ' Every line record after the first starts with a comma, following the
                            ' same pattern as the batch envelope in welneNexaction.
                            lines.addAppend(",{")
                        Else
                            lines.addAppend("{")
                        End If
                        lines.StartNewRecord()                                                  'start a new record at top of stack
                        With l
                            If .TLAccCode <> "" Then lines.add("AccountCode", .TLAccCode, False)
                            ' A zero amount sends no LineAmount field at all. It is not sent as 0.
                            If .TLAmount <> 0 Then lines.add("LineAmount", .TLAmount, False)                           'NetAmount?
                            lines.add("Description", .TLDesc, False)
                            'Tax Type is Below Transaction Header

                            If .TLTaxCode <> "" Then lines.add("TaxType", .TLTaxCode, False)

                            'Tracking     2022-07-11
                            If .TLTrackingCat1 <> "" And .TLTrackingCat2 <> "" And .TLTracking1 <> "" And .TLTracking2 <> "" Then
                                ' A single Tracking array with two entries is written only when
                                ' both categories and both items are set.
                                lines.addAppendLine(",""Tracking"" : [" & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking1, 1) & "," & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking2, 2) & "]")
                            Else
                                ' Only this branch or the next one can fire, because reaching the
                                ' Else means one of the four values is empty. Each branch writes a
                                ' one-entry Tracking array for the pair it checks.
                                If .TLTrackingCat1 <> "" And .TLTracking1 <> "" Then lines.addAppendLine(",""Tracking"" : [" & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking1, 1) & "]")
                                If .TLTrackingCat2 <> "" And .TLTracking2 <> "" Then lines.addAppendLine(",""Tracking"" : [" & xeroOnLine.curDB.trackingCategory.getJSON(.TLTracking2, 2) & "]")
                            End If

                            ' The row number is recorded for every line, including lines whose
                            ' fields were all skipped.
                            cacheHolder.rows.Add(.rowNumber)                                    'Add this post row to the cache as posted   Cyle through cache in event of error

                        End With
                        lines.addAppend("}")
                        cnt += 1                                            'lineCount in XeroArray so later we can pick up a delineator between rows
                    Next
                    header.indentBack()
                End If
            End With


            If cnt > 0 Then         'Now create a Header and Lines Json Fragment Add to Cache..  Tail Feddered on at POST with Envelop and and Header Closeoff.
                ' The lines are placed inside a JournalLines array that is added to the header
                ' fragment. The outer envelope is added later, in welneNexaction.
                header.addAppendLine(",""JournalLines"": [")                                    'Add a header to the Line Container
                header.addAppendLine(lines.getJsonSimple)
                header.addAppendLine("]")
                addToTransactionsCache(cacheHolder, header)
            Else
                ' A journal with no lines, or with Lines set to Nothing, ends up here and is never
                ' cached.
                urnOrError = "No Lines"
                Return False
            End If

            Return True
        Catch ex As Exception
            DataErrorText = ex.Message
            urnOrError = DataErrorText
            Return False
        End Try
    End Function

End Class
