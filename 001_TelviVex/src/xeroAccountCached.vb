Option Strict Off
Imports TelviVex.xeroAccountCached
Imports Newtonsoft.Json

''' <summary>
''' Keeps accounts in three places: jsonCacheData, keyed by GUID and written to file, and the
''' recListCode and recListID lookups, keyed by code and by ID, which searches and validation read.
''' jsonPOSTData is a separate outgoing queue. lockWhileLoading serialises loading, cache writing,
''' queueing and the lookup removal in deleteByCode.
''' </summary>
Public Class xeroAccountCached
    Inherits commonEntity

    'jsoncache is created/added by Xero Accounts
    Private jsonCacheData As jsonCacheClass
    ''' <summary>
    ''' Outgoing batch filled by addRecordToUpdate and serialised by saveAll; within this class only
    ''' ResetAllCache clears it.
    ''' </summary>
    Public jsonPOSTData As jsonPOSTClass
    ''' <summary>
    ''' Holds the result of the last getRecByCode call; deleteByCode reads AccountID from it
    ''' straight after that call.
    ''' </summary>
    Public rec As accountClass
    ''' <summary>
    ''' Shared by LoadRecsIfNeedBe, asyncCacheWrite, addRecordToUpdate and deleteByCode, so a cache
    ''' write never serialises the dictionary while a load is filling it.
    ''' </summary>
    Private lockWhileLoading As New Object()
    ''' <summary>
    ''' Builds a tab-separated table from jsonCacheData rather than from a filtered list: a header,
    ''' then one row per cached account in dictionary order. Any exception is shown in a message
    ''' box and False is returned; otherwise the hourglass is turned off after the Try and True is
    ''' returned.
    ''' </summary>
    Public Function copyToClipBoard() As Boolean
        'copy entire cache to clipboard so that it can be used in other software
        Try
            'make sure we have all the data (otherwise we will get the current user filter list instead
            LoadRecsIfNeedBe()
            Dim strX As String
            Call Tools.Visual.HourGlass(True)
            Dim strCSV As New System.Text.StringBuilder

            strCSV.AppendLine("AccountID" & vbTab & "Code" & vbTab & "Name" & vbTab &
                               "Type" & vbTab & "TaxType" & vbTab & "EnablePaymentsToAccount" & vbTab &
                               "CurrencyCode" & vbTab & "Description")

            ' Booleans such as EnablePaymentsToAccount are concatenated as True/False text, and a
            ' Nothing field becomes an empty cell.
            For Each kvp In jsonCacheData.Accounts
                strX = kvp.Value.AccountID & vbTab & kvp.Value.Code & vbTab & kvp.Value.Name & vbTab &
                        kvp.Value.Type & vbTab & kvp.Value.TaxType & vbTab & kvp.Value.EnablePaymentsToAccount & vbTab &
                        kvp.Value.CurrencyCode & vbTab & kvp.Value.Description
                strCSV.AppendLine(strX)
            Next
            Clipboard.Clear()
            Clipboard.SetText(strCSV.ToString)
            Call Tools.Visual.HourGlass(False)
            MsgBox("Data is on Clipboard", vbInformation, ApplicationName)
        Catch ex As Exception
            Call Tools.Visual.HourGlass(False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
            Return False
        End Try
        ' Reached only on success; the Catch resets the cursor itself.
        Call Tools.Visual.HourGlass(False)
        Return True
    End Function

    ''' <summary>
    ''' After the base reset, drops the file cache, the outgoing queue and the current record. The
    ''' next LoadRecsIfNeedBe rebuilds jsonCacheData from file or server because it finds it
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        Me.jsonPOSTData = Nothing
        Me.jsonCacheData = Nothing
        Me.rec = Nothing
    End Sub
    ''' <summary>
    ''' Codes are matched as text, and name search is switched on, which
    ''' SearchForTyedSoFarWithFilter uses to match names as well as code prefixes; the third search
    ''' column gets zero width.
    ''' </summary>
    Public Sub New()
        objName = "Account Code"

        jsonEndPoint = "Accounts"
        Search_CodeIsANumber = False
        Search_AllowNameSearch = True

        Me.Search_Col1_width = 150
        Me.Search_Col2_width = 1000
        Me.Search_Col3_width = 0

    End Sub
    ''' <summary>
    ''' Returns 0 before any load, because jsonCacheData stays Nothing until LoadRecsIfNeedBe or a
    ''' read creates it.
    ''' </summary>
    Public Function GetCount() As Integer
        If IsNothing(jsonCacheData) Then
            Return 0
        Else
            If IsNothing(jsonCacheData.Accounts) Then
                Return 0
            Else
                Return jsonCacheData.Accounts.Count
            End If
        End If
    End Function

    ''' <summary>
    ''' Under the lock, picks one of three paths. An empty cache (no file, or a file with no
    ''' accounts) is filled by a full read. A populated cache is topped up with changes since its
    ''' DateTimeUTC when forced or stale. Otherwise it returns 0 at once without reindexing. Any
    ''' exception leaves its message in DataErrorText and returns 0, and the status form is always
    ''' closed.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        'depending on cache date, will load form cache or from server or top up cache with what is new (since the cache date)

        DataErrorText = ""
        Dim count As Long = 0

        Try
            Dim readCount As Long = 0  'ensure consistency whilst refreshing memory

            SyncLock lockWhileLoading

                ' On the first call the file is read before deciding, so a valid file turns the
                ' next check into a sync rather than a full download.
                If IsNothing(jsonCacheData) = True Then
                    jsonCacheData = New jsonCacheClass
                    If cacheDoesFileExist() Then
                        ReadCachDataFromFile()
                    End If
                End If

                ' A newly created jsonCacheClass has an empty dictionary, so Count is 0 here when
                ' no file existed.
                If jsonCacheData.Accounts.Count > 0 Then
                    ' Or does not short-circuit, so cacheShouldSyncChangesWithServer is always
                    ' called and always consumes a pending forceCacheRefreshOnNextReadFlg, even
                    ' when forceRefresh is True.
                    If forceRefresh Or cacheShouldSyncChangesWithServer() Then
                        'perform a cache update
                        xeroLastReadDateTime = Now
                        readCount = ReadFromAccounts_UpdateCacheSinceLastSync(jsonCacheData.DateTimeUTC)
                    Else
                        'nothing read, either failed o/n with no connectvity or no changes made since last dateUTC
                        Return 0
                    End If
                Else
                    'Create a new cache from memory first before sync (file might not exist)
                    ' -- Need the latest server time to use forward when adding or updating records *** 
                    readCount = ReadFromAccounts_AddAllToCache()
                End If

                If readCount > 0 Then
                    'save custom code for this entity (may be in the background and not await for the verification process to complete)
                    xeroOnLine.asyncAddToListToProcessLater(Me.jsonEndPoint)
                End If


                'any update to the cache will force reindex
                MyBase.LoadRecsIfNeedBe(False)

                ' Reached only after a load or sync attempt; the early Return 0 path leaves
                ' listRead and the flag untouched.
                listRead = True
                forceCacheRefreshOnNextReadFlg = False
                Return readCount
            End SyncLock

        Catch ex As Exception
            DataErrorText = ex.Message
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
    End Function

    '---------------------------------------------------------------------------
    Function ReadFromAccounts_UpdateCacheSinceLastSync(lastUTCtime As Date) As Long
        ' The If-Modified-Since value is the cache time minus one second, in sortable "s" form
        ' (yyyy-MM-ddTHH:mm:ss). A change stamped in the same second as the last sync is therefore
        ' fetched again rather than missed. A failed request returns 0 and leaves the cache as it
        ' was.
        Dim startUTCDate As Date = jsonCacheData.DateTimeUTC
        'With WHERE contains the custom "code" for the entity, or "AccountID=GUID
        Dim json = "" 'e.g. WHERE=Code=="CC"
        Dim page As Long = 1

        Dim allReadFlg As Boolean = False
        Dim itemCount As Long = 0
        Dim totalRead As Long = 0

        ' Every branch of the loop body sets allReadFlg, so one request is made per call. Page is
        ' 1 when passed to readJSONdataIntoMemory, which therefore moves DateTimeUTC to the server
        ' time of this response.
        Do Until allReadFlg
            'https://api.xero.com/api.xro/2.0/accounts/
            'If-Modified-Since: 2009-11-13T20:35:09
            'https://api.xero.com/api.xro/2.0/accounts/?WHERE=Code%3D%3D%22200%22
            xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint & " Page " & page, "")
            'server time has been saved from previous call

            If xeroOnLine.xeroConnection.getJSON(jsonEndPoint, json, "If-Modified-Since", lastUTCtime.AddSeconds(-1).ToString("s").ToString(), "") = False Then
                'no response
                Return 0
            End If

            ' Only a response that passes isValidJSONresponse is merged; an invalid one ends the
            ' read with totalRead still 0.
            If isValidJSONresponse(json) Then
                readJSONdataIntoMemory(json, itemCount, False, page)
                If itemCount = 0 Then allReadFlg = True
                ' totalRead counts the changed accounts returned, so 0 means nothing new and
                ' LoadRecsIfNeedBe does not queue the endpoint.
                totalRead += itemCount
                allReadFlg = True
            Else
                allReadFlg = True
            End If
            page += 1
        Loop

        Return totalRead

    End Function
    '---------------------------------------------------------------------------
    Function ReadFromAccounts_AddAllToCache() As Long

        ' Full read with no header. Accounts merge into the existing dictionary rather than
        ' replacing it, and the loop ends after the first response, as in the sync read.
        Dim page As Long = 1
        Dim allReadFlg As Boolean = False
        Dim itemCount As Long = 0
        Dim totalRead As Long = 0
        Dim json As String = ""

        Do Until allReadFlg
            xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint & " page " & page, "")
            If xeroOnLine.xeroConnection.getJSON(jsonEndPoint, json, "", "", "") = False Then
                'no response
                Return 0
            End If
            If isValidJSONresponse(json) Then
                readJSONdataIntoMemory(json, itemCount, False, page)
                If itemCount = 0 Then allReadFlg = True
                allReadFlg = True
                totalRead += itemCount
            Else
                allReadFlg = True
            End If
            page += 1
        Loop

        Return totalRead

    End Function

    ''' <summary>
    ''' If the file text fails isValidJSONresponse, nothing is loaded and the default False is
    ''' returned, leaving the caller's empty jsonCacheData in place.
    ''' </summary>
    Public Function ReadCachDataFromFile() As Boolean
        Dim page As Long = 1
        Dim json As String = ""
        Dim count As Long = 0

        json = cacheRead()

        If isValidJSONresponse(json) Then
            Return readJSONdataFromCache(json, count, False)
        End If

    End Function

    Private Function readJSONdataFromCache(json As String,
                                            ByRef count As Long,
                                            includeNonActive As Boolean) As Boolean
        ' Replaces jsonCacheData wholesale, including its DateTimeUTC sync marker, then indexes
        ' each stored account by code and ID. addToCacheList is False because the records are
        ' already in the dictionary being iterated, and adding to it here would change it during
        ' enumeration.
        jsonCacheData = JsonConvert.DeserializeObject(Of jsonCacheClass)(json)

        If Not IsNothing(jsonCacheData.Accounts) Then
            For Each kvp In jsonCacheData.Accounts
                AddOrUpdateRecordInBaseList(kvp.Value, False)
                count += 1
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Merges one server response. count is reset first, so it reports only this response's
    ''' accounts, and each account goes into both the lookups and jsonCacheData.
    ''' </summary>
    Private Function readJSONdataIntoMemory(json As String,
                                            ByRef count As Long,
                                            includeNonActive As Boolean,
                                            page As Long) As Boolean
        'reset
        count = 0
        If IsNothing(jsonCacheData) Then jsonCacheData = New jsonCacheClass

        'Process each one allowing filtering later on
        Dim jsonThisPage As jsonClass
        jsonThisPage = JsonConvert.DeserializeObject(Of jsonClass)(json)
        ' The server's DateTimeUTC becomes the next If-Modified-Since base, so the sync marker
        ' follows server time, not local time.
        If page = 1 Then jsonCacheData.DateTimeUTC = jsonThisPage.DateTimeUTC

        Dim recCount As Long = 9000001
        If Not IsNothing(jsonThisPage.Accounts) Then
            For Each rec As xeroAccountCached.accountClass In jsonThisPage.Accounts
                AddOrUpdateRecordInBaseList(rec, True)
                count += 1
            Next
        End If

        Return True
    End Function
    ''' <summary>
    ''' Indexes one account under its code and its ID, replacing any earlier entry with the same
    ''' key, and optionally stores it in jsonCacheData under its parsed GUID.
    ''' </summary>
    Sub AddOrUpdateRecordInBaseList(rec As accountClass, addToCacheList As Boolean)
        'warning if "status":"ARCHIVED"
        Dim recX As recordClass

        ' *?Adds a record to the LOCAL LIST (which might be UPDATEing a CACHE) instead of later on off the the SERVER
        If rec.Code = "" Then
            'Data has a blank account, this is new in 10+ series
            Dim AccountID As String = rec.AccountID
            ' Blank codes are built from the ends of AccountID. Example: for an ID starting "3f2a"
            ' and ending "07e4d1" the first try is "3f24d1", then "3f2e4d1", then "3f2a4d1", then
            ' "3f2ae4d1". The last form is used even if it is also taken.
            rec.Code = Left(rec.AccountID, 3) & Right(rec.AccountID, 3)
            'warn about the fix (only 1 warning)
            xeroOnLine.cacheSettingsALL.settings.displayAccountWarning = True 'cache setting  - batch setting?
            If recListCode.ContainsKey(rec.Code) Then
                rec.Code = Left(rec.AccountID, 3) & Right(rec.AccountID, 4)
                If recListCode.ContainsKey(rec.Code) Then
                    rec.Code = Left(rec.AccountID, 4) & Right(rec.AccountID, 3)
                    If recListCode.ContainsKey(rec.Code) Then
                        rec.Code = Left(rec.AccountID, 4) & Right(rec.AccountID, 4)
                    End If
                End If
            End If
        End If

        recX = New recordClass
        recX.id = rec.AccountID
        recX.code = rec.Code
        recX.name = rec.Name
        recX.obj = rec

        ' A duplicate code overwrites the earlier record in recListCode while recListID keeps
        ' both. An ID lookup can then find an account that code lookups no longer reach.
        If Not recListCode.ContainsKey(recX.code) Then
            recListCode.Add(recX.code, recX)
        Else
            'Xero will allow a new contact with the same name if a contact is already marked as DELETED
            recListCode.Item(recX.code) = recX
        End If

        If Not recListID.ContainsKey(recX.id) Then
            recListID.Add(recX.id, recX)
        Else
            recListID.Item(recX.id) = recX
        End If

        If addToCacheList Then
            'add/update to recordList for storage
            Dim keyID As Guid = Guid.Parse(rec.AccountID)
            If jsonCacheData.Accounts.ContainsKey(keyID) = False Then
                jsonCacheData.Accounts.Add(keyID, rec)
            Else
                jsonCacheData.Accounts.Item(keyID) = rec
            End If
        End If

    End Sub

    ''' <summary>
    ''' A pending forced refresh returns True once and is cleared. Example: with a refresh period of
    ''' 3600 seconds and a DateTimeUTC (server time of the last read) two hours old, it is earlier
    ''' than UtcNow minus 3600 seconds, so True and a sync runs; one minute old gives False.
    ''' </summary>
    Function cacheShouldSyncChangesWithServer() As Boolean
        If forceCacheRefreshOnNextReadFlg Then
            forceCacheRefreshOnNextReadFlg = False
            Return True
        Else
            If IsNothing(jsonCacheData) = False Then
                Dim cacheRefreshTimeSecs As Long = xeroOnLine.cacheSettingsALL.getcacheRefreshSecs(jsonEndPoint)
                Dim currentUTCdateTime As Date = DateTime.UtcNow() '(doesn't take into account JSON server time logic)
                Return (jsonCacheData.DateTimeUTC < currentUTCdateTime.AddSeconds(-cacheRefreshTimeSecs))
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Serialises jsonCacheData with indentation and hands it to cacheWrite with OLECode. Nothing
    ''' is written when the cache is Nothing or has no accounts, so an unvisited or empty cache
    ''' never overwrites the file. Exceptions are swallowed and no value is returned.
    ''' </summary>
    Function asyncCacheWrite(OLECode As String)
        Try
            SyncLock lockWhileLoading
                If IsNothing(jsonCacheData) = False Then
                    If IsNothing(jsonCacheData.Accounts) = False Then
                        'user has visited this area and dirty data may exist
                        If jsonCacheData.Accounts.Count > 0 Then
                            'store to cache
                            Dim jsonString As String = JsonConvert.SerializeObject(jsonCacheData, Formatting.Indented)
                            If jsonString.Length > 20 Then cacheWrite(jsonString, OLECode)
                        End If
                    End If
                End If
            End SyncLock
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns "code, name", e.g. "200, Sales" for code 200 named Sales, or "" when the code is not
    ''' in recListCode. Nothing returns "" before any load, but an empty string is still looked up.
    ''' </summary>
    Public Function GetCodeAndNameByCode(code As String) As String
        If IsNothing(code) Then Return "" 'Remainer may be blank
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            GetCodeAndNameByCode = code & ", " & recListCode.Item(code).obj.Name
        Else
            GetCodeAndNameByCode = ""
        End If
    End Function
    ''' <summary>
    ''' Loads if needed, then looks up the AccountID text in recListID; unknown IDs return Nothing.
    ''' </summary>
    Public Function GetRecByID(ID As String) As accountClass
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            GetRecByID = recListID.Item(ID).obj
        Else
            GetRecByID = Nothing
        End If
    End Function
    Public Function isValueNothing(valueTxt As String) As Boolean
        If IsNothing(valueTxt) Then Return True
        If valueTxt = "" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns True only when the code is in recListCode and passes the filters. On failure the
    ''' message goes to the DataErrorText argument, not to the class member of the same name. With
    ''' IgnoreBlank, a blank code passes before any load.
    ''' </summary>
    Public Function validate(code As String,
                             account_Filter As account_FilterType,
                             ByRef DataErrorText As String,
                             Optional IgnoreBlank As Boolean = False,
                             Optional AccountTypeFilter As String = "") As Boolean
        If IgnoreBlank And code = "" Then Return True
        LoadRecsIfNeedBe()
        validate = recListCode.ContainsKey(code)

        If validate Then
            'an exisist, does teh typee match ?
            Dim recX As Object = recListCode.Item(code).obj
            ' Payment accounts are checked here and the function exits, so the class and
            ' AccountTypeFilter checks never run for paymentAccount.
            If validate And account_Filter = account_FilterType.paymentAccount Then
                ' *? actually xero will allow someone to post transactions to a revenue account (odd)
                'real bank account or account with EnablePayments with checked
                If recX.Type = "BANK" Or recListCode.Item(code).obj.EnablePaymentsToAccount Then
                    validate = True
                Else
                    DataErrorText = "Must be a Bank Account or marked as 'Enable Payments'."
                    validate = False
                End If
                Exit Function
            End If

            ' With Option Strict Off the enum is tested as a Boolean: account_FilterType.all (0)
            ' skips the class check and any other value runs it.
            If validate And account_Filter Then 'check if not zero filter
                ' Example: an account of Type "SALES" has class revenue, so a call with
                ' account_FilterType.expense fails with the "cannot be used for Expense class"
                ' message.
                If recX.getAccountClass <> account_Filter Then
                    DataErrorText = "Nominal Account code cannot be used for " & getAccountClassName(account_Filter) & " class."
                    validate = False
                    Exit Function
                End If
            End If
            If validate And AccountTypeFilter <> "" Then
                ' Exact, case-sensitive comparison against the raw Type text such as "BANK".
                If recX.Type <> AccountTypeFilter Then
                    DataErrorText = "Nominal Account code cannot be used for Account Type " & AccountTypeFilter & "."
                    validate = False
                    Exit Function
                End If
            End If
            recX = Nothing
        End If
        ' Set only when the code was missing; failing filter paths exit earlier and keep their own
        ' message.
        If Not validate Then
            DataErrorText = "Nominal Account code '" & code & "' cannot be found" & vbNewLine & vbNewLine & "Refresh the Cache?  Within cell, type space, or start of value, and then press TAB to search for values."
        End If
    End Function
    ''' <summary>
    ''' bank, all, na and paymentAccount all map to "N/A".
    ''' </summary>
    Public Function getAccountClassName(account_Filter As account_FilterType) As String
        Select Case account_Filter
            Case account_FilterType.asset : Return "Asset"
            Case account_FilterType.liability : Return "Liability"
            Case account_FilterType.expense : Return "Expense"
            Case account_FilterType.revenue : Return "Revenue"
            Case Else : Return "N/A"
        End Select
    End Function
    ''' <summary>
    ''' Sets the shared rec field as a side effect, to Nothing when the code is missing; returns
    ''' True when found and otherwise keeps the default False.
    ''' </summary>
    Function getRecByCode(code As String) As Boolean
        LoadRecsIfNeedBe()
        getRecByCode = False
        If recListCode.ContainsKey(code) Then
            rec = recListCode.Item(code).obj
            Return True
        Else
            rec = Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the chosen code, optionally as "code, name", or "" when nothing matched or the
    ''' dialog was cancelled. A single match returns without a dialog. Several matches open a list
    ''' with the first one selected, and choosing Refresh clears the caches and repeats the whole
    ''' search.
    ''' </summary>
    Public Function SearchForTyedSoFarWithFilter(TyedSoFar As String,
                                                 Optional accountClass_Filter As account_FilterType = account_FilterType.all,
                                                 Optional andReturnCommaName As Boolean = False,
                                                 Optional WindowTitle As String = "",
                                                 Optional AccountTypeFilter As String = "") As String

        'Initialise default return value
        SearchForTyedSoFarWithFilter = ""

        'Set-up window title if bland
        If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"

        '-----------------------------------------------------------------------------------
        Dim x As recordClass
        Dim key As String
        Dim ListItem1 As ListViewItem
        Dim AccountName As String = ""
        Dim AccountCode As String = ""
        Dim lngCount As Long = 0 'Count 0 records, then 1 record, then 2+ records
        Dim lastKey As String = ""
        Dim lngLenghtSearchTerm As Integer
        Dim strSearchTerm As String

        Dim fullAlphaNameSearch As Boolean = False
        ' Starts from Search_AllowNameSearch, which the constructor sets True, and is forced True
        ' again inside the loop while that setting is on. Typed text then matches either a code
        ' prefix or any part of a name.
        Dim doNumericSearch As Boolean = Search_AllowNameSearch

        'use most capital letters within name as search values too
        ShouldDoAFullNameSearch(TyedSoFar, fullAlphaNameSearch, doNumericSearch)

        If TyedSoFar = "" And Not fullAlphaNameSearch Then
            'This excludes SEARCH ALL (which will always be SELECT OVERRIDE ACTIVATION)
            Exit Function
        End If

        '-----------------------------------------------------------------------------------
        Do
            'load records
            LoadRecsIfNeedBe()

            'Create a new listview
            Dim newListView As New frmDisplayList3Col
            newListView.Initialise("Xero", "Account")
            newListView.ListViewBox.Items.Clear()

            'Check if should do a numeric search
            If TyedSoFar <> "" Then
                Dim tmpFirstChar As String = Left(TyedSoFar, 1)
                If (Asc(tmpFirstChar) > 58) And Search_CodeIsANumber Then
                    doNumericSearch = True
                End If
            End If
            'or if an alpha/String field
            If Search_AllowNameSearch Then
                doNumericSearch = True
            End If

            'initialize
            AccountName = ""
            AccountCode = ""
            lngCount = 0

            lastKey = ""

            ' Matching is case-insensitive because the term and each code and name are
            ' upper-cased. Example: typing "sa" matches a code starting "SA" and an account named
            ' "Sales".
            lngLenghtSearchTerm = Len(TyedSoFar)
            strSearchTerm = UCase(TyedSoFar)

            For Each kvp As KeyValuePair(Of String, recordClass) In recListCode
                key = ""
                ' Accounts with an empty key are never listed.
                If kvp.Key <> "" Then 'List is sorted from lowest to highest

                    AccountName = kvp.Value.name
                    Dim append As Boolean = False

                    'Special Tricks
                    If fullAlphaNameSearch Then
                        append = True
                    Else
                        If doNumericSearch Then
                            If (Left(UCase(kvp.Key), lngLenghtSearchTerm) = strSearchTerm) Or (UCase(AccountName).Contains(strSearchTerm)) Then
                                append = True
                            End If
                        Else
                            If Left(UCase(kvp.Key), lngLenghtSearchTerm) = strSearchTerm Then
                                append = True
                            End If
                        End If
                    End If
                    'consider specific account filter
                    If append And accountClass_Filter Then
                        If accountClass_Filter = account_FilterType.bank Then
                            'BANK
                            If kvp.Value.obj.Type <> "BANK" Then
                                append = False
                            End If
                        ElseIf accountClass_Filter = account_FilterType.paymentAccount Then
                            'BANK ot ENABLE PAYMENTS TO
                            If kvp.Value.obj.Type = "BANK" Or kvp.Value.obj.EnablePaymentsToAccount Then
                                append = True
                            Else
                                append = False
                            End If
                        Else
                            If kvp.Value.obj.getAccountClass <> accountClass_Filter Then
                                append = False
                            End If
                        End If
                    End If
                    'consider if type is specfically set)
                    If append And AccountTypeFilter <> "" Then
                        If kvp.Value.obj.Type <> AccountTypeFilter Then
                            append = False
                        End If
                    End If

                    If append Then

                        ' The first match is remembered so that a single match can be returned
                        ' without showing the list.
                        If lngCount = 0 Then
                            'save for later
                            AccountCode = kvp.Key
                        End If

                        'List the record
                        ListItem1 = New ListViewItem
                        ListItem1.Text = kvp.Key
                        If lngCount = 0 Then ListItem1.Selected = True
                        ListItem1.SubItems.Add(AccountName)
                        newListView.ListViewBox.Items.Add(ListItem1)

                        'Count it
                        lngCount = lngCount + 1

                    Else
                        ' Applies only to code-prefix searches: it stops at the first non-match
                        ' after matches began, which relies on recListCode yielding keys in sorted
                        ' order.
                        If Not doNumericSearch Then
                            If lngCount > 0 Then
                                Exit For 'efficiency improvement - records are found in alphabetical high order
                            End If
                        End If
                    End If
                End If
            Next kvp
            If lngCount = 1 Then
                If andReturnCommaName Then
                    SearchForTyedSoFarWithFilter = AccountCode & ", " & getNameByCode(AccountCode)
                Else
                    SearchForTyedSoFarWithFilter = AccountCode
                End If

            ElseIf lngCount > 0 Then

                'Column Number and then Header Name
                newListView.Text = WindowTitle

                newListView.SetColWidth(0, "Acc Code", Me.Search_Col1_width)
                newListView.SetColWidth(1, "Name", Me.Search_Col2_width)
                newListView.SetColWidth(2, "", Me.Search_Col3_width)

                newListView.enableRefresh()

                Dim tmpRes As DialogResult = newListView.ShowDialog

                ' Refresh discards all caches and calls forceCacheRefreshOnNextRead before looping
                ' back to LoadRecsIfNeedBe and rebuilding the list.
                If newListView.retRefresh Then
                    'reload and search again (xero has restored something)
                    ResetAllCache()
                    forceCacheRefreshOnNextRead()
                    newListView.Dispose()
                    Continue Do
                End If

                If newListView.retOk Then
                    'Return the result/value selected
                    SearchForTyedSoFarWithFilter = newListView.ret_Code
                    If andReturnCommaName Then
                        SearchForTyedSoFarWithFilter = SearchForTyedSoFarWithFilter & ", " & getNameByCode(SearchForTyedSoFarWithFilter)
                    End If
                End If
            End If
            newListView.Dispose()
            newListView = Nothing
            ' Every path that does not Continue leaves the loop after one pass.
            Exit Do

        Loop

    End Function
    ''' <summary>
    ''' Appends to the outgoing batch under the lock, creating the batch and its list on first use;
    ''' nothing is sent until saveAll.
    ''' </summary>
    Public Sub addRecordToUpdate(account As accountClass)
        SyncLock lockWhileLoading
            If IsNothing(jsonPOSTData) Then jsonPOSTData = New jsonPOSTClass
            If IsNothing(jsonPOSTData.Accounts) Then jsonPOSTData.Accounts = New List(Of accountClass)
            jsonPOSTData.Accounts.Add(account)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Overload with no text to strip from the JSON.
    ''' </summary>
    Public Function saveAll(createNew As Boolean) As Boolean
        Dim noWordsList As New List(Of String)
        Return saveAll(createNew, noWordsList)
    End Function
    ''' <summary>
    ''' Serialises the queued batch with null fields omitted and empties it (the account list is
    ''' re-read at its next load), then deletes every occurrence of each removeText string from the
    ''' JSON before sending. createNew sends with putJSON, otherwise
    ''' postJSON. Returns False when the request fails and True when it succeeds with non-empty
    ''' text.
    ''' </summary>
    Public Function saveAll(createNew As Boolean, removeText As List(Of String)) As Boolean
        'upload a group of accounts
        Dim str As String = ""
        Dim narrativeStr As String = ""
        Dim resultPutNewClientProfile As String = ""

        Dim settings As New JsonSerializerSettings
        settings.NullValueHandling = NullValueHandling.Ignore

        str = JsonConvert.SerializeObject(jsonPOSTData, Formatting.Indented, settings)
        jsonPOSTData = Nothing
        forceCacheRefreshOnNextRead()

        For Each txt In removeText
            str = str.Replace(txt, "")
        Next

        If createNew Then
            If xeroOnLine.xeroConnection.putJSON(jsonEndPoint, str, resultPutNewClientProfile) = False Then
                Return False
            Else
                If str <> "" Then 'json returned should be the newly inserted record
                    Dim updatedJSON = JsonConvert.DeserializeObject(Of xeroAccountCached.jsonClass)(str)
                    Return True
                End If
            End If
        Else
            If xeroOnLine.xeroConnection.postJSON(Me.jsonEndPoint, str, resultPutNewClientProfile, 0, False) = False Then
                Return False
            Else
                If str <> "" Then 'json returned should be the newly inserted record
                    Dim updatedJSON = JsonConvert.DeserializeObject(Of xeroAccountCached.jsonClass)(str)
                    Return True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Archives the account by posting Status ARCHIVED to Accounts/{AccountID}. Only after that
    ''' succeeds are its code and ID removed from the lookups and the cached list written to file,
    ''' so later searches and validation reject it. Unknown codes and failed requests return False,
    ''' and exceptions set DataErrorText.
    ''' </summary>
    Public Function deleteByCode(code As String) As Boolean 'List
        DataErrorText = ""
        Try
            ' getRecByCode fills rec, which supplies the ID on the next line.
            If getRecByCode(code) Then
                Dim ID As String = rec.AccountID

                Dim resultPutAccount As String = ""
                Dim JSONdata As String = ""
                JSONdata = "{""AccountID"": """ & ID & """, ""status"" : ""ARCHIVED""}"

                If xeroOnLine.xeroConnection.postJSON(jsonEndPoint & "/" & ID, JSONdata, resultPutAccount, 0, False) Then
                Else
                    Return False
                End If

                SyncLock lockWhileLoading

                    If recListCode.ContainsKey(code) Then recListCode.Remove(code)
                    If recListID.ContainsKey(ID) Then recListID.Remove(ID)
                    If IsNothing(jsonCacheData) = False Then jsonCacheData.Accounts.Remove(Guid.Parse(ID))

                End SyncLock

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            DataErrorText = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Persisted form: the server time of the last read, used as the sync marker, and every account
    ''' keyed by GUID so that repeated syncs replace entries rather than duplicate them.
    ''' </summary>
    Public Class jsonCacheClass

        Public Property DateTimeUTC As Date
        Public Property Accounts As New Dictionary(Of Guid, accountClass)

    End Class
    ''' <summary>
    ''' Shape of one server response; the readers use only DateTimeUTC and Accounts.
    ''' </summary>
    Public Class jsonClass
        Public Id As String
        Public Status As String
        Public ProviderName As String
        Public DateTimeUTC As Date
        Public Accounts As List(Of accountClass)

    End Class
    ''' <summary>
    ''' Body sent by saveAll, holding just the Accounts list.
    ''' </summary>
    Public Class jsonPOSTClass
        Public Accounts As List(Of accountClass)
    End Class
    ''' <summary>
    ''' all is 0, so code that tests a filter as a Boolean treats it as no filter. getAccountClass
    ''' returns only asset, liability, expense, revenue or na.
    ''' </summary>
    Public Enum account_FilterType
        all = 0
        expense = 1
        revenue = 2
        asset = 3
        liability = 4
        bank = 5
        na = 6
        paymentAccount = 7
        ' Names the add-in uses for the same filters. BankAcOnly sets no class (validate never finds the
        ' bank class); its caller's AccountTypeFilter "BANK" keeps it to bank accounts.
        Purchases = expense : Sales = revenue : liab = liability : asst = asset : payment = paymentAccount
        none = all : Normal = all : BankAcOnly = all
    End Enum
    Public Class accountClass
        Public AccountID As String
        Public Code As String '102
        Public Name As String
        Public Type As String
        Public TaxType As String
        Public Status As String
        Public EnablePaymentsToAccount As Boolean
        Public ShowInExpenseClaims As Boolean
        Public AddToWatchlist As Boolean
        Public BankAccountNumber As String
        Public BankAccountType As String
        Public CurrencyCode As String

        Public Description As String

        ''' <summary>
        ''' Expense-class types give purchase and revenue types give sales. Assets, liabilities,
        ''' bank, inventory and unlisted types give all.
        ''' </summary>
        Public Function getTaxFilter() As xeroTaxCode.tax_FilterType
            Select Case Me.Type
                'check accounts first
                Case "CURRENT", "FIXED", "NONCURRENT", "PREPAYMENT",
                    "INVENTORY", "BANK"
                    Return xeroTaxCode.tax_FilterType.all
                Case "CURRLIAB", "LIABILITY", "TERMLIAB", "PAYGLIABILITY",
                    "SUPERANNUATIONLIABILITY"          'Liability
                    Return xeroTaxCode.tax_FilterType.all
                Case "DEPRECIATN", "DIRECTCOSTS", "EXPENSE", "OVERHEADS",
                    "WAGESEXPENSE", "SUPERANNUATIONEXPENSE"          'Expense
                    Return xeroTaxCode.tax_FilterType.purchase
                Case "OTHERINCOME", "REVENUE", "SALES"          'Revenue
                    Return xeroTaxCode.tax_FilterType.sales
                Case Else
            End Select
            Return xeroTaxCode.tax_FilterType.all
        End Function
        ''' <summary>
        ''' INVENTORY counts as expense here although getTaxFilter groups it with assets. BANK
        ''' counts as asset. Unlisted types give na, which no class filter matches.
        ''' </summary>
        Public Function getAccountClass() As account_FilterType
            Select Case Me.Type
                'check accounts first
                Case "CURRENT", "FIXED", "NONCURRENT", "PREPAYMENT",
                    "BANK"
                    Return account_FilterType.asset
                Case "CURRLIAB", "LIABILITY", "TERMLIAB", "PAYGLIABILITY",
                    "SUPERANNUATIONLIABILITY"
                    Return account_FilterType.liability
                Case "DEPRECIATN", "DIRECTCOSTS", "EXPENSE", "OVERHEADS",
                    "WAGESEXPENSE", "SUPERANNUATIONEXPENSE", "INVENTORY"
                    Return account_FilterType.expense
                Case "OTHERINCOME", "REVENUE", "SALES"
                    Return account_FilterType.revenue
                Case Else
            End Select
            Return account_FilterType.na
        End Function
    End Class


End Class
