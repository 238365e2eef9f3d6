Imports System.Collections.Generic
Imports System.Linq

Public Class xeroProductCached : Inherits commonEntity

    ''' <summary>
    ''' Holds what is written to and read from the cache file: the server time of the last read plus
    ''' every item keyed by ItemID. Nothing means no load has run yet, and LoadRecsIfNeedBe creates
    ''' it on its first call.
    ''' </summary>
    Private jsonCacheData As jsonCacheClass
    ''' <summary>
    ''' Set by getRecBy to the item found by the last lookup, or to Nothing when the lookup missed;
    ''' deleteByCode reads ItemID from it straight after a lookup, so those two steps must stay in
    ''' that order.
    ''' </summary>
    Public Property rec As xeroProductItemRecord.Item
    ''' <summary>
    ''' Items keyed by their getSearchKey value, feeding the name search and the clipboard export;
    ''' when it is empty, LoadRecsIfNeedBe does a full server read instead of an incremental one.
    ''' </summary>
    Private recListIDforSearch As New Dictionary(Of String, xeroProductItemRecord.Item)

    ''' <summary>
    ''' DateTimeUTC is compared with the refresh interval by cacheShouldSyncChangesWithServer, and
    ''' on incremental reads it is sent back as the If-Modified-Since value.
    ''' </summary>
    Public Class jsonCacheClass
        Public Property DateTimeUTC As Date
        Public Property Items As New Dictionary(Of String, xeroProductItemRecord.Item)
    End Class

    ''' <summary>
    ''' Shape of one response from the Items endpoint; only DateTimeUTC and Items are used when
    ''' merging into the cache.
    ''' </summary>
    Public Class jsonClass
        Public Property Id As String
        Public Property Status As String
        Public Property ProviderName As String
        Public Property DateTimeUTC As Date
        Public Property Items() As xeroProductItemRecord.Item()
    End Class


    Public Enum searchTypes
        id = 1
        code
    End Enum

    ''' <summary>
    ''' Drops the cache object and the current record as well as the search list, so the next
    ''' LoadRecsIfNeedBe rebuilds everything from the cache file, or from the server when no file
    ''' exists.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        recListIDforSearch.Clear()
        jsonCacheData = Nothing
        rec = Nothing
    End Sub

    ''' <summary>
    ''' jsonEndPoint is used both as the server path for every read and post and as the name passed
    ''' to the refresh-interval and later-processing calls; the third search column gets zero width.
    ''' </summary>
    Sub New()
        MyBase.New()
        objName = "Item Code"
        jsonEndPoint = "Items"
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    ''' <summary>
    ''' Loads if needed, then builds one tab-separated header row and one row per entry in the
    ''' search list. getSalesInfo and getPurchaseInfo are joined with no tab between them or before
    ''' TotalCostPool, so their own output must carry the separators for rows to line up with the
    ''' header's SalesPrice to PurchaseTax columns.
    ''' </summary>
    Public Function copyToClipBoard() As Boolean
        Dim copiedOK As Boolean = True
        Try
            LoadRecsIfNeedBe()
            Tools.Visual.HourGlass(True)
            Dim export As New Text.StringBuilder
            export.AppendLine("ItemID" & vbTab &
                              "Code" & vbTab &
                              "Name" & vbTab &
                              "Description" & vbTab &
                              "PurchaseDescription" & vbTab &
                              "IsTrackedAsInventory" & vbTab &
                              "IsSold" & vbTab &
                              "IsPurchased" & vbTab &
                              "InventoryAssetAccountCode" & vbTab &
                              "SalesPrice" & vbTab &
                              "SalesTax" & vbTab &
                              "PurchaseCost" & vbTab &
                              "PurchaseTax" & vbTab &
                              "TotalCostPool" & vbTab &
                              "QuantityOnHand"
                              )
            ' Rows follow the search dictionary, so two items sharing a search key produce a
            ' single row.
            For Each prodItem In Me.recListIDforSearch
                With prodItem.Value
                    export.AppendLine(.ItemID & vbTab &
                                      .Code & vbTab &
                                      .Name & vbTab &
                                      .Description & vbTab &
                                      .PurchaseDescription & vbTab &
                                      .IsTrackedAsInventory & vbTab &
                                      .IsSold & vbTab &
                                      .IsPurchased & vbTab &
                                      .InventoryAssetAccountCode & vbTab &
                                      .getSalesInfo & .getPurchaseInfo &
                                      .TotalCostPool & vbTab &
                                      .QuantityOnHand
                                      )
                End With
            Next
            ' Clipboard access in Windows Forms needs a single-threaded apartment thread; an
            ' exception raised here is shown and reported through DataErrorText and a False result.
            System.Windows.Forms.Clipboard.Clear()
            System.Windows.Forms.Clipboard.SetText(export.ToString)
            Tools.Visual.HourGlass(False)
            MsgBox("Data is on Clipboard", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, ApplicationName)
        Catch ex As Exception
            DataErrorText = ex.Message
            copiedOK = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
        End Try
        ' Runs after the Catch as well, so the wait cursor is turned off even when loading or
        ' clipboard access throws.
        Tools.Visual.HourGlass(False)
        Return copiedOK
    End Function
    ''' <summary>
    ''' Counts the cache object's items, not the lookup lists, so it returns 0 until a load has
    ''' created jsonCacheData.
    ''' </summary>
    Public Function GetCount() As Integer
        If IsNothing(jsonCacheData) Then Return 0
        If IsNothing(jsonCacheData.Items) Then Return 0
        Return jsonCacheData.Items.Count
    End Function

    ''' <summary>
    ''' Shared by loading, asyncCacheWrite and deleteByCode, so the dictionaries are never
    ''' serialised or trimmed while a load is still merging into them.
    ''' </summary>
    Private lockWhileLoading As New Object
    ''' <summary>
    ''' On the first call the cache file is read. If the search list then holds items, the server is
    ''' contacted only when forced or when the interval has passed; a productRefreshMode_Qty of 1
    ''' selects a full re-read, any other value selects an If-Modified-Since read. An empty search
    ''' list always triggers a full read. Returns the number of items received, and 0 on error with
    ''' the message in DataErrorText.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        DataErrorText = ""
        Dim ret As Long = 0
        Try

            Dim newRecess As Long = 0

            SyncLock lockWhileLoading

                ' Only the first call reads the file; later calls rely on the lists it filled.
                If IsNothing(jsonCacheData) Then
                    jsonCacheData = New jsonCacheClass
                    If cacheDoesFileExist() Then
                        ReadCachDataFromFile()
                    End If
                End If
                Dim loadAllIfNeedBe As Boolean = False
                If xeroOnLine.cacheSettingsALL.settings.productRefreshMode_Qty = 1 Then loadAllIfNeedBe = True

                ' Example with a 300 second interval and a cache time of 10:00:00 UTC: a call at
                ' 10:04 returns 0 without contacting the server, and a call at 10:06 syncs.
                If Me.recListIDforSearch.Count > 0 Then
                    If forceRefresh Or cacheShouldSyncChangesWithServer() Then
                        xeroLastReadDateTime = Now
                        If loadAllIfNeedBe Then
                            newRecess = ReadFromAccounts_AddAllToCache()
                        Else
                            newRecess = ReadFromAccounts_UpdateCacheSinceLastSync(jsonCacheData.DateTimeUTC)
                        End If
                    Else
                        'No need to do an update it was not that long ago....
                        Return 0
                    End If
                Else
                    newRecess = ReadFromAccounts_AddAllToCache() 'This should load the cache....
                End If
                ' The endpoint is queued for later processing only when the server actually sent
                ' items.
                If newRecess > 0 Then xeroOnLine.asyncAddToListToProcessLater(jsonEndPoint)
                MyBase.LoadRecsIfNeedBe()
                ' These run only after a successful read, so a failed load leaves listRead and
                ' forceCacheRefreshOnNextReadFlg as they were.
                listRead = True
                forceCacheRefreshOnNextReadFlg = False
                ret = newRecess
            End SyncLock
        Catch ex As Exception
            ' Any failure lands here, including a malformed cache file or server page; items
            ' merged before the failure stay in the lists.
            DataErrorText = ex.Message
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Requests only items changed since lastUTCtime, less one second so an item changed in that
    ''' same second is not missed. For example, a cache time of 10:00:05 is sent as 10:00:04 in the
    ''' sortable yyyy-MM-ddTHH:mm:ss format. Returns the number of items received.
    ''' </summary>
    Function ReadFromAccounts_UpdateCacheSinceLastSync(lastUTCtime As Date) As Long

        Dim newMaxTime As Date = jsonCacheData.DateTimeUTC
        Dim tempJsonData As String = ""

        Dim page As Long = 1

        Dim NoMoreData As Boolean = False
        Dim thisCount As Long = 0
        Dim totalCount As Long = 0
        While NoMoreData = False
            xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint & " Page " & page, "")
            ' A failed request returns 0 at once and leaves the cache time unchanged, so the next
            ' sync asks for the same window again.
            If xeroOnLine.xeroConnection.getJSON(jsonEndPoint, tempJsonData, "If-Modified-Since", lastUTCtime.AddSeconds(-1).ToString("s").ToString, "") = False Then Return 0

            If isValidJSONresponse(tempJsonData) Then
                ' For page 1 this replaces the cache time with the response's DateTimeUTC, which
                ' becomes the base of the next incremental request.
                readJSONdataIntoMemory(tempJsonData, thisCount, False, page)
                NoMoreData = True
                totalCount += thisCount
            Else
                NoMoreData = True
            End If
            page += 1
        End While
        Return totalCount
    End Function
    ''' <summary>
    ''' Reads the whole list with no modified-since header and merges it into the existing lists.
    ''' Items already held are overwritten by ID, code and search key, while items missing from the
    ''' response are kept.
    ''' </summary>
    Function ReadFromAccounts_AddAllToCache() As Long

        Dim page As Long = 1
        Dim NoMoreData As Boolean = False
        Dim thisCount As Long = 0
        Dim totalCount As Long = 0
        Dim tempJsonData As String = ""

        Dim dateForComparision As New Date(2000, 1, 1)

        While NoMoreData = False
            xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint & " page " & page, "")
            If xeroOnLine.xeroConnection.getJSON(jsonEndPoint, tempJsonData, "", "", "") = False Then Return 0

            If isValidJSONresponse(tempJsonData) Then
                readJSONdataIntoMemory(tempJsonData, thisCount, False, page)
                If thisCount = 0 Then NoMoreData = True
                NoMoreData = True
                totalCount += thisCount
            Else
                NoMoreData = True
            End If
            page += 1
        End While
        Return totalCount
    End Function

    ''' <summary>
    ''' Returns False when cacheRead gives no valid response, which leaves the empty cache object in
    ''' place; LoadRecsIfNeedBe then sees an empty search list and does a full server read.
    ''' </summary>
    Public Function ReadCachDataFromFile() As Boolean

        Dim page As Long = 1

        Dim tempJsonData As String = ""
        Dim thisCount As Long = 0

        tempJsonData = cacheRead()
        If isValidJSONresponse(tempJsonData) Then
            ' readJSONdataFromCache replaces jsonCacheData with the file's object, so the cache
            ' time becomes the one stored in the file.
            Return readJSONdataFromCache(tempJsonData, thisCount, False)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when a refresh was asked for, or when the cache's server time is older than the
    ''' endpoint's refresh interval. With 600 seconds, a cache time of 09:50:00 UTC and a current
    ''' time of 10:00:01, the limit is 09:50:01, so the result is True. Returns False while no
    ''' cache object exists.
    ''' </summary>
    Public Function cacheShouldSyncChangesWithServer() As Boolean
        If forceCacheRefreshOnNextReadFlg Then Return True
        If IsNothing(jsonCacheData) Then Return False
        Dim cacheSecs As Long = xeroOnLine.cacheSettingsALL.getcacheRefreshSecs(jsonEndPoint)
        Dim tempNow As Date = Date.UtcNow
        Return jsonCacheData.DateTimeUTC < tempNow.AddSeconds(-cacheSecs)
    End Function
    ''' <summary>
    ''' Sends the same If-Modified-Since request as ReadFromAccounts_UpdateCacheSinceLastSync, but
    ''' returns a success flag instead of a count and clears forceCacheRefreshOnNextReadFlg itself.
    ''' It returns False only when the request fails.
    ''' </summary>
    Public Function cacheLoadRecsIfNeedBeChanges(lastUTCtime As Date) As Boolean

        Dim newMaxTime As Date = jsonCacheData.DateTimeUTC
        Dim LoadedOK As Boolean = True
        Dim tempJsonData As String = ""

        Dim page As Long = 1

        Dim NoMoreData As Boolean = False
        Dim thisCount As Long = 0
        Dim totalCount As Long = 0
        While NoMoreData = False
            xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint & " Page " & page, "")
            NoMoreData = True
            If xeroOnLine.xeroConnection.getJSON(jsonEndPoint, tempJsonData, "If-Modified-Since", lastUTCtime.AddSeconds(-1).ToString("s").ToString, "") = False Then Return False

            If isValidJSONresponse(tempJsonData) Then
                readJSONdataIntoMemory(tempJsonData, thisCount, False, page)
                If thisCount = 0 Then NoMoreData = True
                totalCount += thisCount
            Else
                NoMoreData = True
            End If
            page += 1
        End While
        forceCacheRefreshOnNextReadFlg = False
        Return LoadedOK
    End Function
    ''' <summary>
    ''' Items already sit in jsonCacheData.Items after deserialising, so each one is indexed with
    ''' addToCacheList False to avoid writing it back into the same dictionary while it is being
    ''' enumerated.
    ''' </summary>
    Private Function readJSONdataFromCache(json As String, ByRef count As Long, includeNonActive As Boolean) As Boolean

        jsonCacheData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonCacheClass)(json)
        ' An explicit null for Items in the file would replace the initialised dictionary with
        ' Nothing, and this check skips indexing in that case.
        If IsNothing(jsonCacheData.Items) = False Then
            For Each prodItem In jsonCacheData.Items
                AddOrUpdateRecordInBaseList(prodItem.Value, False)
                count += 1
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Indexes one item three ways: by Code in recListCode, by ItemID in recListID, and by
    ''' getSearchKey in recListIDforSearch. A later item with the same key replaces the earlier
    ''' entry in that list. An item whose Code or ItemID is Nothing makes ContainsKey throw
    ''' ArgumentNullException, which LoadRecsIfNeedBe reports through DataErrorText.
    ''' </summary>
    Public Overloads Sub AddOrUpdateRecordInBaseList(rec As xeroProductItemRecord.Item, addToCacheList As Boolean)

        Dim thisRecess As New recordClass
        Dim codeToDel As String = "" 'In case it changes....

        thisRecess.id = rec.ItemID
        thisRecess.code = rec.Code
        thisRecess.name = rec.Name
        thisRecess.obj = rec

        If Me.recListCode.ContainsKey(thisRecess.code) = False Then
            Me.recListCode.Add(thisRecess.code, thisRecess)
        Else
            Me.recListCode(thisRecess.code) = thisRecess
        End If

        If Me.recListID.ContainsKey(thisRecess.id) = False Then
            Me.recListID.Add(thisRecess.id, thisRecess)
        Else
            Me.recListID(thisRecess.id) = thisRecess
        End If
        '---
        Dim nameToSearch As String = rec.getSearchKey
        If Me.recListIDforSearch.ContainsKey(nameToSearch) = False Then
            Me.recListIDforSearch.Add(nameToSearch, rec)
        Else
            Me.recListIDforSearch(nameToSearch) = rec
        End If
        ' jsonCacheData must already exist when this is True; readJSONdataIntoMemory creates it
        ' before indexing.
        If addToCacheList Then
            If Me.jsonCacheData.Items.ContainsKey(thisRecess.id) = False Then
                Me.jsonCacheData.Items.Add(thisRecess.id, rec)
            Else
                Me.jsonCacheData.Items(thisRecess.id) = rec
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets count so the caller gets only this page's total. Every item is also stored in the
    ''' cache dictionary so the next asyncCacheWrite includes it. Only page 1 sets the cache time.
    ''' </summary>
    Private Function readJSONdataIntoMemory(json As String, ByRef count As Long, includeNonActive As Boolean, page As Long) As Boolean

        count = 0
        If IsNothing(jsonCacheData) Then jsonCacheData = New jsonCacheClass

        Dim jsonData As jsonClass = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonClass)(json)
        If page = 1 Then jsonCacheData.DateTimeUTC = jsonData.DateTimeUTC

        If IsNothing(jsonData.Items) = False Then
            For Each prodItem As xeroProductItemRecord.Item In jsonData.Items

                AddOrUpdateRecordInBaseList(prodItem, True)
                count += 1
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Serialises the whole cache object under the loading lock, so it never captures a half-merged
    ''' dictionary. Nothing is written when no cache exists or it holds no items, so an empty list
    ''' never overwrites a saved file. Exceptions are swallowed.
    ''' </summary>
    Public Function asyncCacheWrite(OLECode As String)
        Try
            SyncLock lockWhileLoading
                'Is the data LOADED POSSIBLY?

                If IsNothing(jsonCacheData) = False Then
                    If jsonCacheData.Items.Count > 0 Then
                        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(jsonCacheData, Newtonsoft.Json.Formatting.Indented)
                        If json.Length > 20 Then
                            cacheWrite(json, OLECode)
                        End If
                    End If
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Function


    'SEARCH HELPER FUNCTIONS....


    Function GetCodeAndNameByCode(code As String) As String
        ' Nothing returns "" without loading. Otherwise, for example, code A1 named Widget gives
        ' "A1, Widget", and an unknown code gives "".
        If IsNothing(code) Then Return ""
        LoadRecsIfNeedBe()
        If Me.recListCode.ContainsKey(code) Then
            Return code & ", " & Me.recListCode(code).obj.value.Name
        End If
        Return ""
    End Function


    ''' <summary>
    ''' A 36-character value, the length of a hyphenated GUID, is tried first through getRecByID.
    ''' Any other value, or a 36-character one that is not found, goes to getRecByCode.
    ''' </summary>
    Public Function getRecByAnyThing(anyThing As String, Optional tryToMatchName As Boolean = False) As Boolean
        If anyThing.Length = 36 Then
            If getRecByID(anyThing) Then Return True
        End If
        If getRecByCode(anyThing) Then Return True
        Return False
    End Function
    Public Function getRecByCode(code As String) As Boolean
        Return getRecBy(xeroProductItemRecord.type_FilterType.all, code)
    End Function

    Public Function getRecByID(code As String) As Boolean
        Return getRecBy(xeroProductItemRecord.type_FilterType.all, code)
    End Function


    ''' <summary>
    ''' Tries the text as a code first and then as an ItemID, so both public lookups find either
    ''' kind. An empty query returns False before loading and without clearing rec. When the sales
    ''' or purchase filter rejects a hit, the result becomes False but rec still holds the item.
    ''' </summary>
    Private Function getRecBy(searchType As xeroProductItemRecord.type_FilterType, queryTxt As String) As Boolean
        Dim res As Boolean = False
        If queryTxt = "" Then Return False

        Try
            LoadRecsIfNeedBe()
            Me.rec = Nothing
            If Me.recListCode.ContainsKey(queryTxt) Then
                Me.rec = Me.recListCode(queryTxt).obj
                res = True
            Else
                If Me.recListID.ContainsKey(queryTxt) Then
                    Me.rec = Me.recListID(queryTxt).obj
                    res = True
                End If
            End If
            'Filter if need be
            If res And searchType <> xeroProductItemRecord.type_FilterType.all Then
                If searchType = xeroProductItemRecord.type_FilterType.sales And Me.rec.IsSold = False Then res = False
                If searchType = xeroProductItemRecord.type_FilterType.purchase And Me.rec.IsPurchased = False Then res = False
            End If

        Catch ex As Exception
            DataErrorText = ex.Message
            Return False
        End Try
        Return res
    End Function


    ''' <summary>
    ''' Typed text is upper-cased and compared case-sensitively, so it matches only keys stored in
    ''' upper case. No match returns "", exactly one match returns its code without showing the
    ''' dialog, and several matches open a list. The list's refresh button clears the cache and
    ''' repeats the search with the same text.
    ''' </summary>
    Public Function SearchForTyedSoFarWithFilter(TyedSoFar As String, Optional searchType As xeroProductItemRecord.type_FilterType = xeroProductItemRecord.type_FilterType.all, Optional andReturnCommaName As Boolean = False, Optional WindowTitle As String = "") As String
        Dim result As String = ""

        If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"
        Try

            Dim forceDoAFullNameSearch As Boolean = False
            Dim allowNameSearch As Boolean = Me.Search_AllowNameSearch
            ShouldDoAFullNameSearch(TyedSoFar, forceDoAFullNameSearch, allowNameSearch)
            ' Empty text returns "" at once unless forceDoAFullNameSearch was set, in which case
            ' the code branch lists every item.
            If TyedSoFar = "" And forceDoAFullNameSearch = False Then Return result
            Do
                LoadRecsIfNeedBe()

                Dim typedLen As Integer = Len(TyedSoFar)
                Dim typedU As String = UCase(TyedSoFar)

                Dim totalCount As Long = 0
                Dim SelectedCode As String = ""
                Dim SelectedName As String = ""
                Dim SelectedComp As String = ""

                Using AccountList As New frmDisplayList3Col
                    AccountList.Initialise("Xero", "Product Code")
                    AccountList.ListViewBox.Items.Clear()

                    If allowNameSearch And forceDoAFullNameSearch = False Then

                        For Each acc In recListIDforSearch
                            Dim addToList As Boolean = False
                            If forceDoAFullNameSearch Then
                                addToList = True
                            Else
                                ' For example, typing ab becomes AB and matches a key starting with
                                ' AB, or any item whose search key contains AB anywhere.
                                If acc.Key.StartsWith(typedU) Or acc.Value.getSearchKey.Contains(typedU) Then
                                    addToList = True
                                End If
                            End If

                            'Is it one we should remove because of the filter.....
                            If addToList And searchType <> xeroProductItemRecord.type_FilterType.all Then
                                If searchType = xeroProductItemRecord.type_FilterType.sales And acc.Value.IsSold = False Then addToList = False
                                If searchType = xeroProductItemRecord.type_FilterType.purchase And acc.Value.IsPurchased = False Then addToList = False
                            End If

                            If addToList Then
                                Dim NewCode As String = ""

                                NewCode = acc.Value.Code
                                ' The first match becomes the pre-selected row and the single-match
                                ' result. When that item has no Code, its ItemID is returned instead,
                                ' while the row still shows the empty code.
                                If totalCount = 0 Then
                                    If NewCode <> "" Then
                                        SelectedCode = NewCode
                                    Else
                                        SelectedCode = acc.Value.ItemID
                                    End If
                                    SelectedName = acc.Value.getSearchName(searchType)
                                End If

                                Dim newItemToAdd As New System.Windows.Forms.ListViewItem
                                newItemToAdd.Text = NewCode
                                If totalCount = 0 Then newItemToAdd.Selected = True
                                newItemToAdd.SubItems.Add(acc.Value.getSearchName(searchType))
                                AccountList.ListViewBox.Items.Add(newItemToAdd)
                                totalCount += 1

                            End If
                        Next
                    Else
                        ' Code-only search: keys must start with the typed text, or every code is
                        ' listed when a full search is forced.
                        For Each rec As KeyValuePair(Of String, commonEntity.recordClass) In recListCode
                            Dim addToList As Boolean = False
                            If forceDoAFullNameSearch Then
                                addToList = True
                            Else
                                If rec.Key.StartsWith(typedU) Then addToList = True
                            End If

                            'Is it one we should remove because of the filter.....
                            If addToList And searchType <> xeroProductItemRecord.type_FilterType.all Then
                                If searchType = xeroProductItemRecord.type_FilterType.sales And rec.Value.obj.IsSold = False Then addToList = False
                                If searchType = xeroProductItemRecord.type_FilterType.purchase And rec.Value.obj.IsPurchased = False Then addToList = False
                            End If

                            If addToList Then
                                Dim NewCode As String = ""

                                NewCode = rec.Value.code
                                If totalCount = 0 Then
                                    If NewCode <> "" Then
                                        SelectedCode = NewCode
                                    Else
                                        SelectedCode = rec.Value.obj.ItemID
                                    End If
                                    SelectedName = rec.Value.obj.getSearchName(searchType)
                                End If
                                Dim newItemToAdd As New System.Windows.Forms.ListViewItem
                                newItemToAdd.Text = NewCode
                                If totalCount = 0 Then newItemToAdd.Selected = True
                                newItemToAdd.SubItems.Add(rec.Value.obj.getSearchName(searchType))
                                AccountList.ListViewBox.Items.Add(newItemToAdd)
                                totalCount += 1
                            End If
                        Next

                    End If
                    ' Example: if typing WID matches only WIDGET1, this returns WIDGET1, or WIDGET1
                    ' followed by a comma and its name, without any dialog.
                    If totalCount = 1 Then
                        If andReturnCommaName Then
                            Return SelectedCode & ", " & SelectedName
                        Else
                            Return SelectedCode
                        End If
                    End If

                    If totalCount > 0 Then
                        AccountList.Text = WindowTitle
                        AccountList.SetColWidth(0, "Code", Search_Col1_width)
                        AccountList.SetColWidth(1, "Name", Search_Col2_width)
                        AccountList.SetColWidth(2, "", Search_Col3_width)

                        AccountList.enableRefresh()
                        Dim response As DialogResult = AccountList.ShowDialog()

                        ' Refresh clears everything and sets the force flag, so the next pass of the
                        ' loop reloads from the server and rebuilds the list. Cancel leaves result
                        ' empty.
                        If AccountList.retRefresh Then
                            ResetAllCache()
                            forceCacheRefreshOnNextRead()
                        Else
                            If AccountList.retOk Then
                                result = AccountList.ret_Code
                                If andReturnCommaName Then
                                    ' The name is looked up again by code rather than taken from the
                                    ' chosen row.
                                    result += ", " & getNameByCode(AccountList.ret_Code)
                                End If
                            End If
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                End Using

            Loop While (1)
        Catch ex As Exception
            DataErrorText = ex.Message
        End Try

        Return result
    End Function

    'REMOVING ITEM... IE MAKING IT ARCHIVED.
    Public Function deleteByCode(code As String) As Boolean
        DataErrorText = ""
        Try
            If getRecByCode(code) Then
                Dim ID As String = rec.ItemID
                Dim jsonResponse As String = ""
                Dim data As String = ""
                data = "{""ItemID"": """ & ID & """, ""status"" : ""ARCHIVED""}"
                If xeroOnLine.xeroConnection.postJSON(jsonEndPoint & "/" + ID, data, jsonResponse, 0, False) Then
                    SyncLock lockWhileLoading
                        If recListCode.ContainsKey(code) Then
                            recListCode.Remove(code)
                        End If
                        If recListID.ContainsKey(ID) Then
                            ' The search key is read from the stored record before its ID entry is
                            ' removed; once that entry is gone, the key can no longer be found.
                            Dim prodItem As xeroProductItemRecord.Item = recListID(ID).obj
                            Dim searchKey As String = prodItem.getSearchKey
                            If recListIDforSearch.ContainsKey(searchKey) Then
                                recListIDforSearch.Remove(searchKey)
                            End If
                            recListID.Remove(ID)
                        End If
                        If IsNothing(jsonCacheData) = False AndAlso IsNothing(jsonCacheData.Items) = False Then
                            jsonCacheData.Items.Remove(ID)
                        End If
                    End SyncLock
                    Return True
                End If
                Return False
            End If
            Return False
        Catch ex As Exception
            DataErrorText = ex.Message
            Return False
        End Try
    End Function


End Class
