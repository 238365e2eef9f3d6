' Keeps an in-memory index of remote Contacts records, fed from a local JSON cache file and from
' paged reads of the Contacts endpoint, and answers lookups and interactive searches from it.
' LoadRecsIfNeedBe is the entry point every lookup calls first: it loads the cache file once, then
' does a full paged read when the index is empty or a changed-since read when the cache is stale
' or a refresh is forced. Each record from a page or from the file goes through
' AddOrUpdateRecordInBaseList, which fills four lookup dictionaries and, for server data, the
' serializable jsonCacheData that asyncCacheWrite saves back to disk. Loading, cache writing and
' deletion share lockWhileLoading, and ResetAllCache drops everything so the next load starts
' again from the file.
Imports System.Windows.Forms
Imports Newtonsoft.Json

Public Class xeroContact
    Inherits commonEntity
    ''' <summary>
    ''' Persisted cache: the server time stamp of the last read plus every contact keyed by
    ''' ContactID; Nothing until the first load and again after ResetAllCache.
    ''' </summary>
    Dim jsonCacheData As jsonCacheClass
    ''' <summary>
    ''' Result of the most recent getRecBy lookup; getRecBy sets it to Nothing before searching, so
    ''' after a miss it stays Nothing.
    ''' </summary>
    Property rec As xeroContactRecord.Contact

    ''' <summary>
    ''' Returns True after putting a tab-separated header row plus one row per entry of
    ''' recListIDforSearch on the clipboard, in that dictionary's enumeration order; any exception
    ''' shows its message and returns False.
    ''' </summary>
    Public Function copyToClipBoard() As Boolean


        Try
            LoadRecsIfNeedBe()

            Tools.Visual.HourGlass(True)

            Dim sb As New System.Text.StringBuilder

            ' The header text names the columns in the same order as the values appended for each
            ' record below, so both must change together.
            sb.AppendLine("ContactID" + vbTab + "AccountNumber" + vbTab + "Name" + vbTab + "getSearchName" + vbTab + "FirstName" + vbTab + "LastName" + vbTab + "IsSupplier" + vbTab + "IsCustomer" + vbTab + "DefaultCurrency" + vbTab + "AccountsReceivableTaxType" + vbTab + "ContactNumber" + vbTab + "EmailAddress" + vbTab + "ContactGroups" + vbTab + "Skype" + vbTab + "Address1" + vbTab + "Address2" + vbTab + "Phone1" + vbTab + "Phone2" + vbTab + "Phone3" + vbTab + "Phone4")
            For Each K As KeyValuePair(Of String, xeroContactRecord.Contact) In recListIDforSearch
                With K.Value
                    sb.AppendLine(.ContactID + vbTab + .AccountNumber + vbTab + .Name + vbTab + .getSearchName + vbTab + .FirstName + vbTab + .LastName + vbTab + CStr(.IsSupplier) + vbTab + CStr(.IsCustomer) + vbTab + .DefaultCurrency + vbTab + .AccountsReceivableTaxType + vbTab + .ContactNumber + vbTab + .EmailAddress + vbTab + .getGroups + vbTab + .SkypeUserName + vbTab + .getAddress1and2 + .getPhone1to4)
                End With
            Next
            ' Clearing first replaces whatever was on the clipboard; CStr turns the IsSupplier and
            ' IsCustomer flags into True or False text.
            Clipboard.Clear()
            Clipboard.SetText(sb.ToString)
            Tools.Visual.HourGlass(False)

            MsgBox("Data is on Clipboard, which can be pasted into Excel", MsgBoxStyle.Information, globals.ApplicationName)


        Catch ex As Exception
            Tools.Visual.HourGlass(False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
            Return False
        End Try
        Tools.Visual.HourGlass(False)
        Return True
    End Function

    ''' <summary>
    ''' Beyond the base lists, empties the two search dictionaries and drops jsonCacheData, so the
    ''' next LoadRecsIfNeedBe builds a fresh cache object and rereads the cache file.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        recListIDforSearch.Clear()
        recListContactnumberforSearch.Clear()
        jsonCacheData = Nothing

    End Sub

    ''' <summary>
    ''' The endpoint name is used both for request paths and as the key for refresh settings and
    ''' later processing.
    ''' </summary>
    Sub New()
        objName = "Contact Code"
        jsonEndPoint = "Contacts"

        ' A width of 0 hides the first (Contact ID) column of the search dialog in ID search mode.
        Search_Col1_width = 0
        Search_Col2_width = 150
        Search_Col3_width = 3000

    End Sub

    ''' <summary>
    ''' Counts the persisted cache dictionary, not the search lists; returns 0 before any load or
    ''' after a reset.
    ''' </summary>
    Function GetCount() As Integer
        If IsNothing(jsonCacheData) Then Return 0
        If IsNothing(jsonCacheData.Contacts) Then Return 0
        Return jsonCacheData.Contacts.Count
    End Function

    ''' <summary>
    ''' Returns how many records were read from the server on this call, or 0 when nothing was
    ''' fetched or an error occurred; errors are not thrown but left in DataErrorText.
    ''' </summary>
    Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        DataErrorText = ""

        Dim ret As Long = 0

        Try
            Dim TotalRecsRead As Long = 0


            ' The whole load runs under the lock, so concurrent callers wait instead of reading or
            ' filling the dictionaries halfway through.
            SyncLock lockWhileLoading
                If IsNothing(jsonCacheData) Then
                    jsonCacheData = New jsonCacheClass
                    ' Reading the file fills recListIDforSearch, so after a cache hit the code
                    ' below takes the sync branch instead of a full read.
                    If cacheDoesFileExist() Then
                        ReadCachDataFromFile()
                    End If
                End If

                ' An empty index means nothing came from the file, so every page is fetched;
                ' otherwise only records changed since jsonCacheData.DateTimeUTC are requested.
                If recListIDforSearch.Count > 0 Then
                    ' VB's Or does not short-circuit, so cacheShouldSyncChangesWithServer is
                    ' always called here and clears the force flag even when forceRefresh is
                    ' already True.
                    If (forceRefresh Or cacheShouldSyncChangesWithServer()) Then
                        xeroLastReadDateTime = Now
                        TotalRecsRead = ReadFromAccounts_UpdateCacheSinceLastSync(jsonCacheData.DateTimeUTC)
                    Else
                        ' Returning inside SyncLock still releases the lock and still runs the
                        ' Finally that closes the status form.
                        Return 0
                    End If
                Else
                    ' An interrupted or failed full read can return fewer records, or 0, and the
                    ' index then stays partly or wholly empty.
                    TotalRecsRead = ReadFromAccounts_AddAllToCache()
                End If

                ' Only a read that brought records queues this endpoint for later processing, so
                ' an unchanged sync queues nothing.
                If TotalRecsRead > 0 Then
                    xeroOnLine.asyncAddToListToProcessLater(jsonEndPoint)
                End If

                MyBase.LoadRecsIfNeedBe()
                listRead = True
                forceCacheRefreshOnNextReadFlg = False
                ret = TotalRecsRead
            End SyncLock


        Catch ex As Exception
            DataErrorText = ex.Message
        Finally
            ' Runs on every exit path, including the early Return 0, so the page status form
            ' opened by the readers is always closed.
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Re-reads pages sending an If-Modified-Since header set one second before lastUTCtime, in
    ''' sortable ISO format, so records changed at that exact second are not missed; returns the
    ''' number of changed records merged, or 0 if a request fails.
    ''' </summary>
    Function ReadFromAccounts_UpdateCacheSinceLastSync(lastUTCtime As Date) As Long

        Dim LastAccountDateTime As Date = jsonCacheData.DateTimeUTC


        Dim jresponse As String = ""
        Dim PageNumber As Long = 1
        Dim EndReached As Boolean = False
        Dim pageCount As Long = 0
        Dim TotalRecsRead As Long = 0

        Do While EndReached = False

            xeroOnLine.visualFeedback.frmStatusShow("Reading " + jsonEndPoint + " Page " + CStr(PageNumber), "")

            '"If-Modified-Since", "2016-11-24T16:19:12"
            If Not xeroOnLine.xeroConnection.getJSON(jsonEndPoint + "?page=" + CStr(PageNumber), jresponse, "If-Modified-Since", lastUTCtime.AddSeconds(-1).ToString("s").ToString, "") Then
                Return 0
            End If
            If isValidJSONresponse(jresponse) Then

                readJSONdataIntoMemory(jresponse, pageCount, False, PageNumber)

                ' The server pages hold up to 100 records: with 250 changes pages 1 and 2 return
                ' 100 each and page 3 returns 50, which ends the loop with 250; with exactly 200,
                ' page 3 returns 0 and ends it.
                If pageCount = 0 Then EndReached = True
                If pageCount > 0 And pageCount <> 100 Then EndReached = True
                TotalRecsRead += pageCount

            Else
                EndReached = True
            End If
            PageNumber += 1

        Loop

        Return TotalRecsRead

    End Function
    ''' <summary>
    ''' Fetches every page without a date header and merges each into the index and the cache;
    ''' returns the total read, or 0 when a request fails, discarding the count of pages already
    ''' merged.
    ''' </summary>
    Function ReadFromAccounts_AddAllToCache() As Long

        Dim PageNumber As Long = 1
        Dim EndReached As Boolean = False
        Dim pageCount As Long = 0
        Dim TotalRecsRead As Long = 0
        Dim jresponse As String = ""

        Do While EndReached = False

            xeroOnLine.visualFeedback.frmStatusShow("Reading " + jsonEndPoint + " page " + CStr(PageNumber), "")

            ' See information about how to page through data in 
            'http://developer.xero.com/documentation/getting-started/http-requests-and-responses/#pagination


            If Not xeroOnLine.xeroConnection.getJSON(jsonEndPoint + "?page=" + CStr(PageNumber), jresponse, "", "", "") Then
                ' Records from earlier pages stay merged in memory even though 0 is returned.
                Return 0
            End If

            If isValidJSONresponse(jresponse) Then

                readJSONdataIntoMemory(jresponse, pageCount, False, PageNumber)

                If pageCount = 0 Then EndReached = True
                If pageCount > 0 And pageCount <> 100 Then EndReached = True
                TotalRecsRead += pageCount

            Else
                EndReached = True
            End If
            PageNumber += 1
            ' Checked after each page, so a stop requested in the status form ends the read at a
            ' page boundary with the records read so far.
            If xeroOnLine.visualFeedback.frmStatusIsStop() Then
                EndReached = True
            End If
        Loop


        Return TotalRecsRead
    End Function
    ''' <summary>
    ''' Returns False when the file content is not valid JSON; otherwise fills the index from it and
    ''' returns True.
    ''' </summary>
    Function ReadCachDataFromFile() As Boolean


        Dim PageNumber As Long = 1
        Dim TotalRecsRead As Long = 0


        Dim json As String = ""

        json = cacheRead()
        ' The validity check runs on the text as read, before any decryption.
        If isValidJSONresponse(json) Then
            If encryptContactCache Then
                json = Tools.Encrypt2.DecryptSHA384(json, "")
            End If
            ' TotalRecsRead is a local counter, so the number of records loaded from the file is
            ' not passed back to the caller.
            Return readJSONdataFromCache(json, TotalRecsRead, False)

        End If
        Return False


    End Function

    ''' <summary>
    ''' Reads changed pages the same way as ReadFromAccounts_UpdateCacheSinceLastSync, but returns
    ''' True or False instead of a count and clears the force-refresh flag once every page has been
    ''' read.
    ''' </summary>
    Function cacheLoadRecsIfNeedBeChanges(lastUTCtime As Date) As Boolean

        Dim LastAccountDateTime As Date = jsonCacheData.DateTimeUTC

        ' Assigning the function name sets the default result, so reaching End Function returns
        ' True.
        cacheLoadRecsIfNeedBeChanges = True


        Dim jresponse As String = ""
        Dim PageNumber As Long = 1
        Dim EndReached As Boolean = False
        Dim pageCount As Long = 0
        Dim TotalRecsRead As Long = 0

        Do While EndReached = False

            xeroOnLine.visualFeedback.frmStatusShow("Reading " + jsonEndPoint + " Page " + CStr(PageNumber), "")

            '"If-Modified-Since", "2016-11-24T16:19:12"
            ' https://message.xero.com/question/fast-polling-api
            If Not xeroOnLine.xeroConnection.getJSON(jsonEndPoint + "?page=" + CStr(PageNumber), jresponse, "If-Modified-Since", lastUTCtime.AddSeconds(-1).ToString("s").ToString, "") Then
                Return False
            End If
            If isValidJSONresponse(jresponse) Then

                readJSONdataIntoMemory(jresponse, pageCount, False, PageNumber)

                If pageCount = 0 Then EndReached = True
                If pageCount > 0 And pageCount <> 100 Then EndReached = True
                TotalRecsRead += pageCount

            Else
                EndReached = True
            End If
            PageNumber += 1

        Loop
        ' Skipped when a request fails, so the force flag stays set and the next check still
        ' forces a sync.
        forceCacheRefreshOnNextReadFlg = False

    End Function
    ''' <summary>
    ''' Writes jsonCacheData to the cache file under the load lock, so a snapshot is never taken
    ''' while a load is changing it; any exception is discarded, leaving the previous file in place.
    ''' </summary>
    Function asyncCacheWrite(OLECode As String)
        Try
            SyncLock lockWhileLoading
                ' An empty cache is never written, so a failed or empty load cannot overwrite a
                ' good file with no contacts.
                If jsonCacheData.Contacts.Count > 0 Then
                    Dim json As String = JsonConvert.SerializeObject(jsonCacheData, indentJSON_)
                    If globals.encryptContactCache Then
                        json = Tools.Encrypt2.EncryptSHA384(json, "<ENCRYPTION_KEY_PLACEHOLDER>")
                    End If
                    cacheWrite(json, OLECode)
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Returns True once after forceCacheRefreshOnNextReadFlg was set, clearing it; otherwise True
    ''' only when the cache time stamp is older than the configured refresh interval.
    ''' </summary>
    Function cacheShouldSyncChangesWithServer() As Boolean

        If forceCacheRefreshOnNextReadFlg Then
            forceCacheRefreshOnNextReadFlg = False
            Return True
        End If


        If Not IsNothing(jsonCacheData) Then
            ' With a 300 second interval and a stamp 10 minutes old, the stamp is earlier than now
            ' minus 300 seconds, so the result is True; with a stamp 2 minutes old it is False.
            Dim SecondsBetweenCacheAccess As Long = xeroOnLine.cacheSettingsALL.getcacheRefreshSecs(jsonEndPoint)
            Dim dNow As DateTime = DateTime.UtcNow
            ' check if dNow - cacheTime > SecondsBetweenCacheAccess then sync
            cacheShouldSyncChangesWithServer = jsonCacheData.DateTimeUTC < dNow.AddSeconds(-SecondsBetweenCacheAccess)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces jsonCacheData wholesale with the file contents and indexes each stored contact;
    ''' count is added to, not reset.
    ''' </summary>
    Private Function readJSONdataFromCache(json As String, ByRef count As Long, includeNonActive As Boolean) As Boolean

        jsonCacheData = JsonConvert.DeserializeObject(Of jsonCacheClass)(json)
        ' JSON that sets Contacts to null would leave it Nothing even though the constructor
        ' creates one, so it is checked before enumerating.
        If Not IsNothing(jsonCacheData.Contacts) Then
            For Each contact As KeyValuePair(Of String, xeroContactRecord.Contact) In jsonCacheData.Contacts
                ' False because these records already sit in the freshly deserialized cache
                ' dictionary.
                AddOrUpdateRecordInBaseList(contact.Value, False)         '' popluate the list
                count += 1
            Next

        End If
        Return True

    End Function

    ''' <summary>
    ''' Merges one page of server JSON into the index and the cache; count is reset to 0 and holds
    ''' only this page's records, which the paging loops use to detect the last page.
    ''' </summary>
    Private Function readJSONdataIntoMemory(json As String, ByRef count As Long, includeNonActive As Boolean, page As Long) As Boolean

        count = 0
        If IsNothing(jsonCacheData) Then
            jsonCacheData = New jsonCacheClass
        End If
        Dim Data As jsonClass = JsonConvert.DeserializeObject(Of jsonClass)(json)

        ' Only the first page's server time becomes the cache stamp, so a multi-page read is
        ' stamped with the time the read started.
        If page = 1 Then
            jsonCacheData.DateTimeUTC = Data.DateTimeUTC
        End If

        If Not IsNothing(Data.Contacts) Then

            For Each contact As xeroContactRecord.Contact In Data.Contacts
                AddOrUpdateRecordInBaseList(contact, True)         '' popluate the list
                count += 1
            Next

        End If
        Return True

    End Function

    ''' <summary>
    ''' Indexes one contact by code, by ContactID, by search key and by contact number, replacing
    ''' any entry already under the same key; optionally stores it in the persisted cache as well.
    ''' </summary>
    Sub AddOrUpdateRecordInBaseList(rec As xeroContactRecord.Contact, addToCacheList As Boolean)

        Dim newRec As New recordClass
        Dim code As String = ""

        newRec.id = rec.ContactID

        If Not IsNothing(rec.AccountNumber) Then
            code = rec.AccountNumber
        End If
        ' Missing or empty AccountNumber falls back to Name: a contact with no account number
        ' named Blue Pine gets code Blue Pine.
        If code = "" Then
            code = rec.Name
        End If

        newRec.code = code
        newRec.name = rec.Name

        newRec.obj = rec

        ' Two contacts with the same code or the same search key leave only the later one
        ' reachable through that dictionary, while both stay in recListID.
        If Not recListCode.ContainsKey(newRec.code) Then
            recListCode.Add(newRec.code, newRec)
        Else
            recListCode(newRec.code) = newRec
        End If

        If Not recListID.ContainsKey(newRec.id) Then
            recListID.Add(newRec.id, newRec)
        Else
            recListID(newRec.id) = newRec
        End If


        ' getRecBy's name case looks this key up with the upper-cased query text.
        Dim searchKey As String = rec.getSearchKey
        If Not recListIDforSearch.ContainsKey(searchKey) Then
            recListIDforSearch.Add(searchKey, rec)
        Else
            recListIDforSearch(searchKey) = rec
        End If

        Dim searchContactnumberKey As String = ""
        If Not IsNothing(rec.ContactNumber) Then
            searchContactnumberKey = rec.ContactNumber
        End If
        ' Contacts without a contact number are left out of the contact-number index.
        If searchContactnumberKey <> "" Then
            If Not recListContactnumberforSearch.ContainsKey(searchContactnumberKey) Then
                recListContactnumberforSearch.Add(searchContactnumberKey, rec)
            Else
                recListContactnumberforSearch(searchContactnumberKey) = rec
            End If
        End If

        ' Server records must set this so they reach the disk cache; records loaded from the file
        ' pass False.
        If addToCacheList Then
            If Not jsonCacheData.Contacts.ContainsKey(newRec.id) Then
                jsonCacheData.Contacts.Add(newRec.id, rec)
            Else
                jsonCacheData.Contacts(newRec.id) = rec
            End If

        End If

    End Sub



    ''' <summary>
    ''' The values 1 and 0 or 2 are also compared against SW_ContactSearchMode in
    ''' SearchForTyedSoFarWithFilter to choose between ID mode and name mode.
    ''' </summary>
    Public Enum custSuppSearchTypes
        id = 1
        code = 2
        name = 3
        contactNumber = 4
    End Enum

    ''' <summary>
    ''' Tries ID, then code, then contact number, then name, and stops at the first hit, leaving it
    ''' in rec.
    ''' </summary>
    Public Function getRecByAnyThing(anyThing As String) As Boolean
        ' A hyphenated GUID is 36 characters long, so only text of that length is tried as a
        ' ContactID.
        If anyThing.Length = 36 Then    '' a guid
            If getRecByID(anyThing) Then Return True
        End If

        If getRecByCode(anyThing) Then Return True
        If getRecByContactNumber(anyThing) Then Return True
        If getRecByName(anyThing) Then Return True

        Return False
    End Function

    Public Function getRecByCode(code As String) As Boolean
        Return getRecBy(custSuppSearchTypes.code, code)
    End Function
    Public Function getRecByID(code As String) As Boolean
        Return getRecBy(custSuppSearchTypes.id, code)
    End Function
    Public Function getRecByName(code As String) As Boolean
        Return getRecBy(custSuppSearchTypes.name, code)
    End Function
    Public Function getRecByContactNumber(code As String) As Boolean
        Return getRecBy(custSuppSearchTypes.contactNumber, code)
    End Function

    ''' <summary>
    ''' Loads or syncs the index first, then looks in the dictionary for searchType; returns True
    ''' and sets rec on a hit, and False on a miss, a blank query or an exception, with the
    ''' exception message in DataErrorText.
    ''' </summary>
    Private Function getRecBy(searchType As custSuppSearchTypes, queryTxt As String) As Boolean
        getRecBy = False

        '' dont bother searching if querytext is a Blank
        If queryTxt = "" Then Return False

        Try
            LoadRecsIfNeedBe()
            rec = Nothing

            Select Case searchType

                Case custSuppSearchTypes.code
                    If recListCode.ContainsKey(queryTxt) Then
                        rec = recListCode(queryTxt).obj
                        Return True
                    End If
                    Return False
                Case custSuppSearchTypes.id
                    If recListID.ContainsKey(queryTxt) Then
                        rec = recListID(queryTxt).obj
                        Return True
                    End If
                    Return False
                Case custSuppSearchTypes.name
                    ' Name and contact-number lookups upper-case the query while code and ID
                    ' lookups use it exactly as given.
                    If recListIDforSearch.ContainsKey(UCase(queryTxt)) Then
                        rec = recListIDforSearch(UCase(queryTxt))
                        Return True
                    End If
                    Return False
                Case custSuppSearchTypes.contactNumber
                    If recListContactnumberforSearch.ContainsKey(UCase(queryTxt)) Then
                        rec = recListContactnumberforSearch(UCase(queryTxt))
                        Return True
                    End If
                    Return False

            End Select
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns the chosen contact text: directly when exactly one contact matches, from a dialog
    ''' when several do, and an empty string when none match, the dialog is cancelled or an error
    ''' occurs.
    ''' </summary>
    Function SearchForTyedSoFarWithFilter(TyedSoFar As String, Optional contact_Filter As xeroContactRecord.contact_FilterType = xeroContactRecord.contact_FilterType.all, Optional andReturnCommaName As Boolean = False, Optional WindowTitle As String = "") As String

        SearchForTyedSoFarWithFilter = ""

        If WindowTitle = "" Then WindowTitle = "Search for " + objName + "s"
        Try

            Dim FullnameSearch As Boolean = False
            Dim AllowNameSearch As Boolean = Search_AllowNameSearch
            ' FullnameSearch and AllowNameSearch are tested only after ShouldDoAFullNameSearch has
            ' seen the typed text.
            ShouldDoAFullNameSearch(TyedSoFar, FullnameSearch, AllowNameSearch)

            ' Blank text without a full-name search returns the empty default at once.
            If TyedSoFar = "" And FullnameSearch = False Then Exit Function

            Dim frm As frmDisplayList3Col = Nothing
            ' The loop repeats only when the user presses refresh in the dialog, which resets and
            ' resyncs the cache before the list is rebuilt.
            Do
                ' Read all Recs into the cache if not already
                LoadRecsIfNeedBe()

                Dim lLen As Integer = Len(TyedSoFar)
                Dim lTyedSoFar As String = UCase(TyedSoFar)
                Dim RecCount As Long = 0
                Dim firstSortField As String = ""
                Dim firstName As String = ""
                Dim firstID As String = ""

                '' Set up the for user display
                frm = New frmDisplayList3Col
                frm.Initialise("Xero", "Contacts")
                frm.ListViewBox.Items.Clear()

                ''The sorted list enables the output seqence by sort field
                Dim srtLst As New SortedList
                ''use an enhanced display for this one if so configured to just Contacts

                Select Case globals.xeroOnLine.SW_ContactSearchMode
                    ' Mode 1 (ID mode) lists the account number or ContactID with the search name
                    ' beside it.
                    Case custSuppSearchTypes.id

                        If AllowNameSearch And Not FullnameSearch Then

                            For Each r As KeyValuePair(Of String, xeroContactRecord.Contact) In recListIDforSearch
                                Dim FoundOne As Boolean = False
                                If FullnameSearch = True Then
                                    FoundOne = True
                                Else
                                    ' Matches when the search key starts with the upper-cased
                                    ' typed text or contains it anywhere.
                                    If r.Key.StartsWith(lTyedSoFar) Or r.Value.getSearchKey.Contains(lTyedSoFar) Then FoundOne = True
                                End If

                                ' The customer filter drops contacts whose IsCustomer is False and
                                ' the supplier filter drops those whose IsSupplier is False; the
                                ' all filter keeps every match.
                                If FoundOne = True And contact_Filter <> xeroContactRecord.contact_FilterType.all Then
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.customer And r.Value.IsCustomer = False) Then FoundOne = False
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.supplier And r.Value.IsSupplier = False) Then FoundOne = False
                                End If


                                If FoundOne = True Then
                                    Dim lcode As String = ""

                                    If Not IsNothing(r.Value.AccountNumber) Then lcode = r.Value.AccountNumber
                                    ' Without an account number the ContactID becomes the sort
                                    ' key.
                                    If lcode = "" Then lcode = r.Value.ContactID
                                    If RecCount = 0 Then
                                        firstSortField = lcode
                                        firstName = r.Value.getSearchName
                                    End If

                                    Dim srt As New sortedRec
                                    srt.id = r.Value.ContactID
                                    srt.v = r.Value.getSearchName

                                    ' SortedList.Add throws on a key already present, which the
                                    ' outer Catch turns into DataErrorText and an empty result.
                                    srtLst.Add(lcode, srt)

                                    RecCount += 1
                                End If

                            Next

                        Else

                            ' Code-prefix search: matches codes whose upper-cased form starts with
                            ' the typed text.
                            For Each r As KeyValuePair(Of String, recordClass) In recListCode
                                Dim FoundOne As Boolean = False
                                If FullnameSearch = True Then
                                    FoundOne = True
                                Else
                                    If r.Key.ToUpper.StartsWith(lTyedSoFar) Then FoundOne = True
                                End If

                                If FoundOne = True And contact_Filter <> xeroContactRecord.contact_FilterType.all Then
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.customer And r.Value.obj.IsCustomer = False) Then FoundOne = False
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.supplier And r.Value.obj.IsSupplier = False) Then FoundOne = False
                                End If


                                If FoundOne = True Then


                                    Dim lName As String = ""
                                    If Not IsNothing(r.Value.obj.AccountNumber) Then lName = r.Value.obj.AccountNumber Else lName = r.Value.obj.Name

                                    If RecCount = 0 Then
                                        firstSortField = lName
                                        firstName = r.Value.obj.getSearchName
                                    End If

                                    Dim srt As New sortedRec
                                    srt.id = r.Value.obj.ContactID
                                    srt.v = r.Value.obj.getSearchName

                                    srtLst.Add(lName, srt)

                                    RecCount += 1
                                End If

                            Next

                        End If

                    ' Modes 0 and 2 sort by Name and show the search address in the third column.
                    Case 0, 2

                        If AllowNameSearch And Not FullnameSearch Then

                            For Each r As KeyValuePair(Of String, xeroContactRecord.Contact) In recListIDforSearch
                                Dim FoundOne As Boolean = False
                                If FullnameSearch = True Then
                                    FoundOne = True
                                Else
                                    If r.Key.StartsWith(lTyedSoFar) Or r.Value.getSearchKey.Contains(lTyedSoFar) Then FoundOne = True
                                End If

                                If FoundOne = True And contact_Filter <> xeroContactRecord.contact_FilterType.all Then
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.customer And r.Value.IsCustomer = False) Then FoundOne = False
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.supplier And r.Value.IsSupplier = False) Then FoundOne = False
                                End If


                                If FoundOne = True Then
                                    Dim lcode As String = ""
                                    Dim lName As String = ""
                                    lcode = r.Value.ContactID
                                    lName = r.Value.Name
                                    ' Only firstSortField uses the account number here; the list
                                    ' itself is keyed by Name.
                                    If Not IsNothing(r.Value.AccountNumber) Then lcode = r.Value.AccountNumber

                                    If RecCount = 0 Then
                                        If lcode <> "" Then firstSortField = lcode Else firstSortField = r.Value.ContactID
                                        firstName = lName
                                    End If

                                    Dim srt As New sortedRec
                                    srt.id = r.Value.ContactID
                                    srt.v = r.Value.getSearchAddress

                                    srtLst.Add(lName, srt)

                                    RecCount += 1
                                End If

                            Next

                        Else

                            ' Prefix match only on the search key, and the ContactID is stored as
                            ' the row's id.
                            For Each r As KeyValuePair(Of String, xeroContactRecord.Contact) In recListIDforSearch
                                Dim FoundOne As Boolean = False
                                If FullnameSearch = True Then
                                    FoundOne = True
                                Else
                                    If r.Key.StartsWith(lTyedSoFar) Then FoundOne = True
                                End If

                                If FoundOne = True And contact_Filter <> xeroContactRecord.contact_FilterType.all Then
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.customer And r.Value.IsCustomer = False) Then FoundOne = False
                                    If (contact_Filter = xeroContactRecord.contact_FilterType.supplier And r.Value.IsSupplier = False) Then FoundOne = False
                                End If


                                If FoundOne = True Then
                                    Dim lcode As String = ""
                                    Dim lName As String = ""
                                    lcode = r.Value.ContactID
                                    lName = r.Value.Name

                                    If RecCount = 0 Then
                                        firstSortField = lcode
                                        firstName = lName
                                    End If

                                    Dim srt As New sortedRec
                                    srt.id = lcode
                                    srt.v = r.Value.getSearchAddress

                                    srtLst.Add(lName, srt)

                                    RecCount += 1
                                End If

                            Next

                        End If
                End Select


                '' Now output the Sorted list
                RecCount = 0
                ' SortedList enumerates in key order, so rows appear sorted by their second-column
                ' key and the first row is preselected.
                For Each s In srtLst
                    Dim lvi As New ListViewItem
                    Dim rc As sortedRec = s.value
                    lvi.Text = rc.id
                    If RecCount = 0 Then lvi.Selected = True

                    lvi.SubItems.Add(s.Key)
                    lvi.SubItems.Add(rc.v)
                    frm.ListViewBox.Items.Add(lvi)
                    RecCount += 1
                Next
                ' A single match is returned without showing any dialog.
                If RecCount = 1 Then

                    Select Case globals.xeroOnLine.SW_ContactSearchMode
                        Case custSuppSearchTypes.id
                            ' firstSortField and firstName were taken from the first match, which
                            ' here is the only one.
                            If andReturnCommaName And Not globals.xeroOnLine.SW_ContactSearchMode = 2 Then SearchForTyedSoFarWithFilter = firstSortField + ", " + firstName Else SearchForTyedSoFarWithFilter = firstSortField
                        Case 0, 2
                            SearchForTyedSoFarWithFilter = firstName

                    End Select

                    Exit Function

                ElseIf RecCount > 0 Then
                    ' Several matches: the dialog titles and column headers depend on the search
                    ' mode.
                    frm.Text = WindowTitle
                    Dim ans As DialogResult

                    Select Case globals.xeroOnLine.SW_ContactSearchMode

                        Case custSuppSearchTypes.id
                            frm.SetColWidth(0, "Contact ID", Search_Col1_width)
                            frm.SetColWidth(1, "Account Number", Search_Col2_width)
                            frm.SetColWidth(2, "Contact Name & Address", Search_Col3_width)
                        Case 0, 2
                            frm.SetColWidth(0, "", 0)
                            frm.SetColWidth(1, "Name", 150)
                            frm.SetColWidth(2, "Address", 5000)
                    End Select


                    frm.enableRefresh()

                    ans = frm.ShowDialog()
                    ' Refresh disposes this dialog and goes round the loop again; any other close
                    ' leaves the loop and the dialog is read below.
                    If frm.retRefresh Then
                        ResetAllCache()
                        forceCacheRefreshOnNextRead()
                        frm.Dispose()
                    Else
                        Exit Do
                    End If

                Else

                    ' No matches returns the empty default without showing a dialog.
                    Exit Function

                End If

            Loop
            ' A dialog closed without OK returns the empty default.
            If frm.retOk = True Then
                Select Case globals.xeroOnLine.SW_ContactSearchMode
                    Case custSuppSearchTypes.id

                        SearchForTyedSoFarWithFilter = frm.ret_Code
                        ' A non-empty description replaces the code, and with andReturnCommaName
                        ' the name looked up by ID is appended unless it equals the result already
                        ' held.
                        If frm.ret_Desc <> "" Then SearchForTyedSoFarWithFilter = frm.ret_Desc

                        If andReturnCommaName Then
                            Dim nam As String = GetNameByID(frm.ret_Code)
                            If nam <> SearchForTyedSoFarWithFilter Then SearchForTyedSoFarWithFilter += ", " + nam
                        End If

                    Case 0, 2

                        ' In modes 0 and 2 only the description is returned.
                        SearchForTyedSoFarWithFilter = frm.ret_Desc
                End Select
            End If
            frm.Dispose()

        Catch ex As Exception
            DataErrorText = ex.Message
        End Try


    End Function

    ''' <summary>
    ''' One dialog row: id fills the first column, the SortedList key the second and v the third.
    ''' </summary>
    Public Class sortedRec
        Public id As String = ""
        Public v As String = ""
    End Class
    ''' <summary>
    ''' Shape of the cache file: the server time stamp plus contacts keyed by ContactID.
    ''' </summary>
    Class jsonCacheClass
        Public Sub New()
            '  Always set a default value
            Contacts = New Dictionary(Of String, xeroContactRecord.Contact)

        End Sub
        ''' <summary>
        ''' Server time of the first page of the last read; used for the If-Modified-Since header
        ''' and the staleness check.
        ''' </summary>
        Public Property DateTimeUTC As Date

        Public Property Contacts As Dictionary(Of String, xeroContactRecord.Contact)


    End Class

    ''' <summary>
    ''' Shape of one page of server JSON, with contacts as an array rather than a keyed dictionary.
    ''' </summary>
    Class jsonClass
        Public Property Id As String
        Public Property Status As String
        Public Property ProviderName As String
        Public Property DateTimeUTC As Date
        Public Property Contacts As xeroContactRecord.Contact()
    End Class
    ''' <summary>
    ''' Keyed by each contact's search key; the main list for searches and the clipboard export.
    ''' </summary>
    Dim recListIDforSearch As New Dictionary(Of String, xeroContactRecord.Contact)
    Dim recListContactnumberforSearch As New Dictionary(Of String, xeroContactRecord.Contact)
    ''' <summary>
    ''' Shared by LoadRecsIfNeedBe, asyncCacheWrite and deleteByCode so loads, cache writes and
    ''' removals never overlap.
    ''' </summary>
    Dim lockWhileLoading As New Object
    ''' <summary>
    ''' Archives the contact found by code on the server, then drops it from every index and the
    ''' cache; returns False when the code is unknown, the post fails or an exception occurs.
    ''' </summary>
    Public Function deleteByCode(code As String) As Boolean


        'help
        'http://developer.xero.com/documentation/api/contacts
        'error codes
        'http://developer.xero.com/documentation/api-guides/errors/

        globals.DataErrorText = ""


        Try
            If getRecByCode(code) Then

                Dim aid As String = rec.ContactID
                Dim ajson As String = ""
                Dim contr As String = ""

                ' The request body sets the status to ARCHIVED for this ContactID.
                contr = "{""ContactID"": """ + aid + """, ""status"" : ""ARCHIVED""}"
                If xeroOnLine.xeroConnection.postJSON(jsonEndPoint + "/" + aid, contr, ajson, 0, False) Then

                    ' Local removal happens only after the server accepted the change, and under
                    ' the load lock so a concurrent load cannot see half-removed entries.
                    SyncLock lockWhileLoading
                        If recListCode.ContainsKey(code) Then
                            recListCode.Remove(code)
                        End If

                        If recListID.ContainsKey(aid) Then
                            Dim recOld As xeroContactRecord.Contact = recListID(aid).obj
                            Dim oldSearchKey As String = recOld.getSearchKey
                            If recListIDforSearch.ContainsKey(oldSearchKey) Then
                                recListIDforSearch.Remove(oldSearchKey)
                            End If
                            ' Dictionary.Remove returns False instead of throwing when the key is
                            ' absent, so only Nothing needs guarding.
                            If Not IsNothing(recOld.ContactNumber) Then recListContactnumberforSearch.Remove(recOld.ContactNumber)
                            recListID.Remove(aid)
                        End If
                        ' Removing the contact from jsonCacheData keeps the next cache write from
                        ' saving it back to disk.
                        If Not IsNothing(jsonCacheData) Then jsonCacheData.Contacts.Remove(aid)
                    End SyncLock

                    Return True
                Else
                    Return False

                End If
            Else

                Return False
            End If

        Catch ex As Exception
            globals.DataErrorText = ex.Message
            Return False
        End Try


    End Function


End Class
