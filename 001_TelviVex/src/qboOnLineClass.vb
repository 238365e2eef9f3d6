Imports TelviVex.xeroCompanyClass


Imports Chilkat
Imports System.Windows.Forms
Imports Newtonsoft.Json

''' <summary>
''' Holds the connection to the accounting service and the set of opened companies, and sends work
''' to whichever company is current. ChangeOrOpenCompany makes a company current, either by reusing
''' an entry in xeroCompanies or by connecting, reading the tenant list through GetCompanyList and
''' building a new company object. curDB and current_OLECode then drive the name getters, cache
''' reset and profile calls. Cache writes are queued per company in asyncList and flushed later by
''' asyncProcessList. initialise must run first, because it sets the shared globals and the cache
''' folder that the other methods read.
''' </summary>
Public Class qboOnLineClass
    ''' <summary>
    ''' Keyed by the tenant's own company code, as ChangeOrOpenCompany opened it. Entries are only
    ''' added there, and CloseDatabaseALL empties the whole dictionary.
    ''' </summary>
    Private xeroCompanies As New Dictionary(Of String, xeroCompanyClass)   'added to as used

    Public xeroConnection As New xeroConnectionClass
    ''' <summary>
    ''' Each entry is stored as "&lt;company code&gt;|&lt;command&gt;", for example "AB1|Contacts",
    ''' so one queue can hold work for several companies.
    ''' </summary>
    Private asyncList As New ArrayList    'Used to persist processing async functions between shows to user (comon errors)
    Public cacheSettingsALL As New cacheSettingsALLClass   'cache settings across all databases
    ''' <summary>
    ''' Points at the entry in xeroCompanies for the current company; initialise sets it to an empty
    ''' company object until one is opened.
    ''' </summary>
    Public curDB As xeroCompanyClass
    Public visualFeedback As New visualFeedbackClass
    Public SW_ContactSearchMode As Int64 = 0

    ''' <summary>
    ''' Returns "" for empty input, when nothing matches, or when the dialog is cancelled. A single
    ''' match is returned at once as "code, name" without showing the dialog, whatever
    ''' andReturnCommaName says.
    ''' </summary>
    Public Function SearchForTyedSoFar(TyedSoFar As String, WindowTitle As String, Optional andReturnCommaName As Boolean = False) As String
        ' Not sure why this is here ***
        SearchForTyedSoFar = ""
        ' Exits before GetCompanyList, so empty input never triggers a fetch of the tenant list.
        If TyedSoFar = "" Then Exit Function


        'nnot sure what this is for here?? - is for first Open Form request ever.  Tyed so far 
        Call GetCompanyList(False, "")


        Dim Win As New frmDisplayList3Col
        Call Win.Initialise("Xero", "")

        Dim ListView1 As ListViewItem
        Win.ListViewBox.Items.Clear()

        Dim CompanyName As String = ""
        Dim CompanyCode As String = ""

        Dim CountHit As Long = 0
        Dim OLECodeOne As String = ""
        Dim CompanyName_One As String = ""
        Dim Pos As Long = 0
        Dim LenStr As Integer = Len(TyedSoFar)

        Dim UcasTyed As String = UCase(TyedSoFar)

        ' Iterates the tenant list that GetCompanyList has just made sure exists.
        For Each GotIt In xeroConnection.jsonDataTennentList

            ' The code test is a case-sensitive prefix match against the uppercased input, while
            ' the name test ignores case. Typing "ab" matches code "AB1" by prefix, and it also
            ' matches a tenant named "Slab" by name.
            If Left(GotIt.OLECode, LenStr) = UcasTyed Or InStr(GotIt.tenantName, UcasTyed, CompareMethod.Text) > 0 Then

                ' The first hit is remembered so that a single match can be returned without the
                ' dialog.
                If CountHit = 0 Then
                    OLECodeOne = GotIt.OLECode
                    CompanyName_One = GotIt.tenantName

                End If

                ListView1 = New ListViewItem()
                ListView1.Text = GotIt.OLECode
                ' Pre-selects the first row so the dialog opens with a choice already highlighted.
                If CountHit = 0 Then
                    ListView1.Selected = True
                End If

                ListView1.SubItems.Add(GotIt.tenantName)
                Win.ListViewBox.Items.Add(ListView1)
                CountHit += 1
            End If

        Next

        ' With one hit the name is always appended. With several hits the name is added only when
        ' andReturnCommaName is True.
        If CountHit = 1 Then
            SearchForTyedSoFar = OLECodeOne & ", " & CompanyName_One
        Else

            If CountHit > 0 Then
                    Win.Text = WindowTitle

                    Dim response As System.Windows.Forms.DialogResult = Win.ShowDialog()
                    ' retOk is only True when the user confirmed a row, so closing the dialog
                    ' leaves the result as "".
                    If Win.retOk = True Then
                        SearchForTyedSoFar = Win.ret_Code
                        If andReturnCommaName = True Then
                            SearchForTyedSoFar = SearchForTyedSoFar & ", " & Win.ret_Desc
                        End If
                    End If
                End If
        End If

        Win.Dispose()
        Win = Nothing


    End Function

    ''' <summary>
    ''' Returns True when the entry is queued and False when the same company/command pair is
    ''' already waiting, which keeps duplicate writes out of the queue.
    ''' </summary>
    Public Function asyncAddToListToProcessLater(command As String) As Boolean
        If asyncList.Contains(current_OLECode & "|" & command) = False Then
            asyncList.Add(current_OLECode & "|" & command)
            asyncAddToListToProcessLater = True
        Else
            asyncAddToListToProcessLater = False
        End If
    End Function
    ''' <summary>
    ''' Affects only companies already loaded into xeroCompanies; companies that were never opened
    ''' are untouched.
    ''' </summary>
    Public Sub transactionsAllDbCacheReset()
        For Each db In xeroCompanies
            db.Value.transactions.cacheReset()
        Next
    End Sub
    ''' <summary>
    ''' Entries whose company is not loaded stay queued for a later call. Every other entry is
    ''' removed once its write returns, including entries with an unrecognised command. The function
    ''' always returns True.
    ''' </summary>
    Public Function asyncProcessList() As Boolean
        Dim dontProcSubAysncs As New ArrayList
        Dim dbSel As xeroCompanyClass
        Dim newcmdSplit() As String
        Dim totalDone As Long
        ' asyncList is only read here. Finished entries are collected in dontProcSubAysncs and
        ' removed after the loop, because changing an ArrayList inside For Each over it throws.
        For Each cmdLocal As String In asyncList
            newcmdSplit = cmdLocal.Split(New String() {"|"}, StringSplitOptions.None)
            Try
                dbSel = Nothing
                ' Scans every loaded company for a matching code; if more than one matched, the
                ' last one would win.
                For Each db In xeroCompanies

                    If db.Value.OLECode = newcmdSplit(0) Then
                        dbSel = db.Value
                    End If
                Next
                ' A company that is not loaded is neither written nor marked done, so its entry
                ' survives in the queue.
                If Not IsNothing(dbSel) Then

                    ' The command is the text after the "|", so "AB1|Items" sends the company code
                    ' "AB1" to the product cache writer.
                    Select Case newcmdSplit(1)

                        Case "Accounts"
                            dbSel.account.asyncCacheWrite(newcmdSplit(0))
                        Case "Contacts"
                            dbSel.contact.asyncCacheWrite(newcmdSplit(0))
                        Case "Currencies"
                            dbSel.currency.asyncCacheWrite(newcmdSplit(0))
                        Case "Items"
                            dbSel.product.asyncCacheWrite(newcmdSplit(0))
                        Case "TaxRates"
                            dbSel.tax.asyncCacheWrite(newcmdSplit(0))
                        Case "TrackingCategories"
                            dbSel.trackingCategory.asyncCacheWrite(newcmdSplit(0))
                        Case "ContactGroups"
                            dbSel.ContactGroup.asyncCacheWrite(newcmdSplit(0))
                        Case "BrandingThemes"
                            dbSel.docTheme.asyncCacheWrite(newcmdSplit(0))


                    End Select

                    ' Reached only if the write did not throw; an exception skips this line, and
                    ' the entry is retried on the next call.
                    dontProcSubAysncs.Add(cmdLocal)
                End If

            Catch ex As Exception

            End Try

        Next

        ' The count decides whether any settings need saving below.
        totalDone = 0
        For Each cmdLocal As String In dontProcSubAysncs
            asyncList.Remove(cmdLocal)
            totalDone = totalDone + 1
        Next
        'force version info to be write, database cache will of been done above
        If totalDone > 0 Then
            ' Only the current company's settings are saved, once, whatever companies the
            ' processed entries belonged to.
            qboOnLine.curDB.cacheSettings.save()
        End If

        ' do the settings db cache but only if there, where there is no company file being 
        If Not IsNothing(qboOnLine.cacheSettingsALL) Then
            qboOnLine.cacheSettingsALL.saveIfNeedBe()
        End If

        asyncProcessList = True
    End Function


    ''' <summary>
    ''' Opens the cache settings form without blocking (Show, not ShowDialog), handing it this
    ''' object and the current company.
    ''' </summary>
    Public Sub cacheShowSettings()
        ' An empty current code means no company has been opened, so there is no cache to show.
        If globals.current_OLECode = "" Then
            Dim s As String = "No Accounting company selected.  Select using [Setup] button."
            Call globals.Tools.Windows.TopMessageBoxOK(s, globals.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If


        Dim fCache As New frmQboCacheSettings
        fCache.qboOnLine = Me
        fCache.curDB = curDB
        fCache.Show()
    End Sub
    ''' <summary>
    ''' Stores the shared settings in globals, makes sure the cache folder exists, and loads the
    ''' all-company cache settings before any company cache is touched. Always returns True.
    ''' </summary>
    Public Function initialise(ApplicationName_ As String, ByVal lastWriteFolder_ As String, ByVal cacheFolder_ As String, ByVal logJson_ As Boolean, ByVal encryptContactCache_ As Boolean, Optional xeroServer_ As String = "") As Boolean

        globals.qboOnLine = Me
        globals.ApplicationName = ApplicationName_
        globals.cacheFolder = cacheFolder_
        globals.lastWriteFolder = lastWriteFolder_
        globals.encryptContactCache = encryptContactCache_
        globals.xeroServer = xeroServer_
        xeroConnection.jsonEndPoint = xeroServerURL(xeroConnection.jsonEndPoint)


        ' The folder must exist before loadIfNeedBe below and before any company cache file is
        ' written.
        If My.Computer.FileSystem.DirectoryExists(globals.cacheFolder) = False Then
            My.Computer.FileSystem.CreateDirectory(globals.cacheFolder)
        End If

        ' cache settings all must be loaded and at the earliest conveninece before anyone messes up with datbase cache 
        ' needs to check and upgrade cache if past version 
        ' this is one that is all companies (not base currency and base country code)
        globals.qboOnLine.cacheSettingsALL.loadIfNeedBe("")

        ' Replaces curDB with an empty company object so the name and tenant getters have an
        ' object to read before a company is opened.
        curDB = New xeroCompanyClass

        globals.logJson = logJson_
        ' JSON indenting is switched on only when logging is requested.
        If globals.logJson = True Then
            globals.indentJSON_ = 1
        End If

        initialise = True
    End Function

    ''' <summary>
    ''' Fills only name, CountryCode and BaseCurrency. The email, first, surname and phone arguments
    ''' are left as the caller passed them.
    ''' </summary>
    Public Function getProfileIfPossible(ByRef name As String, ByRef CountryCode As String, ByRef BaseCurrency As String,
                                         ByRef email As String, ByRef first As String, ByRef surname As String, ByRef phone As String) As Boolean
        ' Returns False when there is no current company or when its settings record did not load.
        If Not IsNothing(curDB) Then
            curDB.settings.LoadSettingsIfNeedBe()
            If Not IsNothing(curDB.settings.rec) Then
                name = curDB.settings.rec.LegalName
                CountryCode = curDB.settings.rec.CountryCode
                BaseCurrency = curDB.settings.rec.BaseCurrency
                getProfileIfPossible = True
            Else
                getProfileIfPossible = False
            End If
        Else
            getProfileIfPossible = False
        End If
    End Function
    ''' <summary>
    ''' Returns "" unless the app is not certified and at least one remaining-call counter is
    ''' non-zero. An unknown area name also gives "".
    ''' </summary>
    Public Function getAPIusageDetails(getForArea As String) As String
        getAPIusageDetails = ""
        Select Case getForArea
            Case "CACHCE_WINDOW"
                ' For example, with Day 4800, Min 0 and App 0 the text is built; if all three
                ' counters are 0 nothing is shown.
                If qboOnLine.xeroConnection.xeroCertifiedApp = False And (qboOnLine.xeroConnection.DayLimit_Remaining <> 0 Or qboOnLine.xeroConnection.MinLimit_Remaining <> 0 _
                                                                Or qboOnLine.xeroConnection.AppMinLimit_Remaining <> 0) Then
                    getAPIusageDetails = "API Calls Left today:" & vbCrLf &
                        "Day:" & qboOnLine.xeroConnection.DayLimit_Remaining & vbCrLf &
                        "Per Min:" & qboOnLine.xeroConnection.MinLimit_Remaining & vbCrLf &
                        "App:" & qboOnLine.xeroConnection.AppMinLimit_Remaining
                End If
            ' Same test as the plain-text case, but the result is HTML for a status page.
            Case "HTML_STATUS"
                If qboOnLine.xeroConnection.xeroCertifiedApp = False And (qboOnLine.xeroConnection.DayLimit_Remaining <> 0 Or qboOnLine.xeroConnection.MinLimit_Remaining <> 0 _
                                                                Or qboOnLine.xeroConnection.AppMinLimit_Remaining <> 0) Then
                    getAPIusageDetails = "<br><b>API Usage Satus:</b><small>" & vbCrLf &
                            "<br>&nbsp&nbsp&nbsp&nbspDay:" & qboOnLine.xeroConnection.DayLimit_Remaining & "<br>&nbsp&nbsp&nbsp&nbspPer Min::" & qboOnLine.xeroConnection.MinLimit_Remaining & "<br>&nbsp&nbsp&nbsp&nbspApp:" & qboOnLine.xeroConnection.AppMinLimit_Remaining _
                            & "<br>Until certified this application is restricted to a certail amount of XERO API calls per day and hour.&nbsp&nbsp&nbsp&When exceeded you will have to wait for hour or day for new allocation.&nbsp&nbsp&nbsp&Once certified this restriction will be lifted.</small>"
                End If
        End Select

    End Function
    Public Function getLastErrorMessage() As String
        getLastErrorMessage = DataErrorText
    End Function

    ''' <summary>
    ''' With no code given it resets the current company. A company not in xeroCompanies is skipped,
    ''' while the all-company settings and visual feedback are always reset.
    ''' </summary>
    Public Sub ResetAllCache(Optional code As String = "")
        DataErrorText = ""
        If code = "" Then
            code = current_OLECode
        End If

        ' ContainsKey guards against the code of a company that has not been opened in this
        ' session.
        If xeroCompanies.ContainsKey(code) Then
            xeroCompanies(code).ResetAllCache()
        End If

        cacheSettingsALL.ResetAllCache()

        visualFeedback.ResetAllCache()
    End Sub

    ''' <summary>
    ''' After this, every company must be reopened through ChangeOrOpenCompany, which rebuilds its
    ''' entry. curDB is not cleared and still refers to the last company object.
    ''' </summary>
    Public Sub CloseDatabaseALL()
        DataErrorText = ""

        For Each cmpy In xeroCompanies
            cmpy.Value.CloseDatabase()
        Next

        ' Clearing the code makes the next ChangeOrOpenCompany call treat any code as a change.
        current_OLECode = ""

        xeroCompanies.Clear()

    End Sub

    ''' <summary>
    ''' Declared without a return type, so these getters return Object; they read curDB and
    ''' current_OLECode as they stand.
    ''' </summary>
    Public Function getCompanyName()
        getCompanyName = current_OLECode & " " & curDB.CompanyName
    End Function
    Public Function getTenantId()
        getTenantId = curDB.tenantId
    End Function
    Public Function getCurrentOLEandCompanyName()
        getCurrentOLEandCompanyName = current_OLECode & ", " & curDB.CompanyName
    End Function
    Public Function getCurrentCompanyName()
        getCurrentCompanyName = curDB.CompanyName
    End Function
    Public Function getCurrentOLECode()
        getCurrentOLECode = current_OLECode
    End Function
    ''' <summary>
    ''' Changes only the code. curDB, xeroCompanies and the connection's tenant stay as they were.
    ''' </summary>
    Public Function setCurrentOLECode(nexCode As String)
        current_OLECode = nexCode
    End Function

    ''' <summary>
    ''' Connects if needed, then removes the tenant's connection on the server. On success it closes
    ''' every open company, drops the tenant from the local list and deletes cache files whose names
    ''' start with CompCode.
    ''' </summary>
    Public Function DeleteSingleCompanyConnection(CompCode As String, tenentID As String, ByRef _returnedRefreshToken As String, CompanyName As String) As Boolean
        ' The server call below needs an open connection and token, so a failed or cancelled
        ' log-on stops here.
        If xeroConnection.conntionHasBeenMade = False Then
            If Not xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", False, False) Then
                Dim s As String = "Cannot connect to Xero due to error, user cancelled, failed to log in or timeout." & vbCrLf & vbCrLf & "WelneNex for Xero will not work until given connection permissions.  "
                Call globals.Tools.Windows.TopMessageBoxOK(s, globals.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End If
        End If
        ' Calls the overload that takes only the tenant ID, which performs the DELETE request.
        If DeleteSingleCompanyConnection(tenentID) Then
            DeleteSingleCompanyConnection = True
            CloseDatabaseALL()
            Dim ss As String = "Company '" & CompanyName & "' Connection closed."
            Call globals.Tools.Windows.TopMessageBoxOK(ss, "Disconnect Company", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            ' Done after CloseDatabaseALL so no open company still refers to the removed tenant.
            xeroConnection.RemoveTenentFromList(tenentID)
            ' File deletion errors are swallowed, so the disconnect counts as done even if some
            ' cache files remain.
            Try
                Call DeleteCompanyCahceFiles(cacheFolder, CompCode)
            Catch ex As Exception

            End Try


        End If
    End Function
    ''' <summary>
    ''' The DELETE endpoint takes the connection id, not the tenant id. This method therefore lists
    ''' the connections, maps tenantId to its id and deletes that id. For example, tenantId "t1"
    ''' with id "c9" becomes DELETE .../connections/c9.
    ''' </summary>
    Public Function DeleteSingleCompanyConnection(tenentId As String) As Boolean
        ' The token is refreshed first so the listing and the DELETE below carry a current bearer
        ' token.
        qboOnLine.xeroConnection.refreshTokenIfNeedBe()
        If Not UnlockChilcatIfNeedBe(DataErrorText) Then Return False
        Dim json As String = ""
        ' Loads the JSON array of connections into json; the result of the call is not checked
        ' here.
        qboOnLine.xeroConnection.getJSON("connections", json, "", "", xeroServerURL("https://api.xero.com/connections"))


        ' The elements of that array are read into TenantInfo through the JsonProperty names
        ' below.
        Dim connections As List(Of TenantInfo) = JsonConvert.DeserializeObject(Of List(Of TenantInfo))(json)
        If connections Is Nothing Then Return False
        Dim IdToFind As String = FindTenantId(connections, tenentId)
        If IdToFind IsNot Nothing Then
            ' Found tenant ID, so proceed with the DELETE request
            Console.WriteLine("Found ID: " & IdToFind)

            Dim http As New Chilkat.Http()
            http.SetRequestHeader("Authorization", "Bearer " & qboOnLine.xeroConnection.accessToken)
            http.Accept = "application/json"

            ' A transport failure leaves its error text in DataErrorText for getLastErrorMessage.
            Dim resp As Chilkat.HttpResponse = http.QuickRequest("DELETE", xeroServerURL("https://api.xero.com/connections/" & IdToFind))
            If http.LastMethodSuccess = False Then
                DataErrorText = http.LastErrorText
                Return False
            Else
                ' Only a 204 No Content reply counts as success; any other status returns False
                ' with DataErrorText unchanged.
                Return (resp.StatusCode = 204)
            End If

        Else
            Console.WriteLine("Tenant ID not found.")
            Return False
        End If


    End Function

    ''' <summary>
    ''' Shape of one entry in the connections list. Id is the connection id used in the DELETE URL,
    ''' and TenantId is the company's tenant id.
    ''' </summary>
    Public Class TenantInfo
        <JsonProperty("id")>
        Public Property Id() As String

        <JsonProperty("authEventId")>
        Public Property AuthEventId() As String

        <JsonProperty("tenantId")>
        Public Property TenantId() As String

        <JsonProperty("tenantType")>
        Public Property TenantType() As String

        <JsonProperty("tenantName")>
        Public Property TenantName() As String

        <JsonProperty("createdDateUtc")>
        Public Property CreatedDateUtc() As DateTime

        <JsonProperty("updatedDateUtc")>
        Public Property UpdatedDateUtc() As DateTime

    End Class

    ''' <summary>
    ''' Returns the connection Id of the first entry whose TenantId matches exactly, or Nothing. It
    ''' expects a non-null list.
    ''' </summary>
    Private Shared Function FindTenantId(tenants As List(Of TenantInfo), tenantId As String) As String
        For Each tenant In tenants
            If tenant.TenantId = tenantId Then
                Return tenant.Id
            End If
        Next
        Return Nothing ' Return Nothing if tenantId is not found in any tenant
    End Function

    ''' <summary>
    ''' Deletes only files directly in directoryPath, not in subfolders, and stops at the first file
    ''' that cannot be deleted.
    ''' </summary>
    Public Sub DeleteCompanyCahceFiles(directoryPath As String, CompCode As String)

        ' Create a DirectoryInfo object for the specified directory
        Dim dirInfo As New IO.DirectoryInfo(directoryPath)

        ' Get all files in the directory
        Dim files As IO.FileInfo() = dirInfo.GetFiles()

        For Each file As IO.FileInfo In files
            ' Case-sensitive match of the code and a space or underscore, so "AB1" removes files
            ' such as "AB1 Test.lst" that CreateCompany_lst_Entry writes with the code first, and
            ' "AB1_Contacts.json", but not "AB10_Contacts.json".
            If file.Name.StartsWith(CompCode & " ") Or file.Name.StartsWith(CompCode & "_") Then
                file.Delete()  ' Delete each file
            End If

        Next
    End Sub

    ''' <summary>
    ''' Revokes the token for every company at once. After success the cache folder is emptied,
    ''' including the token file, so a second call ends at the "No token to revoke" message.
    ''' </summary>
    Public Function XeroRevokeTokenAndAllConnections(ByRef _returnedRefreshToken As String) As Boolean
        ' deletes for all companies (ALL company connections have been removed)
        If Not My.Computer.FileSystem.FileExists(cacheFolder & "\A_xero_token2.json") Then
            Dim s As String = "No token to revoke.  Already done?"
            Call globals.Tools.Windows.TopMessageBoxOK(s, globals.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)

            Exit Function

        End If
        ' Revoking needs a live connection, so the connection is opened from the token file if it
        ' is not open yet.
        If xeroConnection.conntionHasBeenMade = False Then
            If Not xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", False, False) Then
                Dim s As String = "Cannot connect to Xero due to error, user cancelled, failed to log in or timeout." & vbCrLf & vbCrLf & "WelneNex for Xero will not work until given connection permissions.  "
                Call globals.Tools.Windows.TopMessageBoxOK(s, globals.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End If
        End If
        ' Everything after this runs only if the revoke succeeded; otherwise local state and files
        ' are left untouched.
        If xeroConnection.revokeXeroToken(_returnedRefreshToken) Then
            XeroRevokeTokenAndAllConnections = True
            CloseDatabaseALL()
            xeroConnection.conntionHasBeenMade = False
            Dim s As String = "Token has been Revoked.   Connection to Xero Closed." & vbCrLf & vbCrLf & "Please close Excel and uninstall WelneNex."
            Call globals.Tools.Windows.TopMessageBoxOK(s, "Disconnect Company", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            ' The tenant list is emptied, not set to Nothing, so GetCompanyList will not fetch it
            ' again while this object lives.
            xeroConnection.jsonDataTennentList.Clear()
            Try
                ' Deleting the whole folder also removes the .lst entries and the token file; any
                ' error is ignored.
                Call DeleteAllCompanyCacheFiles(cacheFolder)
            Catch ex As Exception

            End Try


        End If

    End Function

    ''' <summary>
    ''' Removes every file directly in the folder without filtering; subfolders are not touched.
    ''' </summary>
    Public Sub DeleteAllCompanyCacheFiles(directoryPath As String)

        ' Create a DirectoryInfo object for the specified directory
        Dim dirInfo As New IO.DirectoryInfo(directoryPath)

        ' Get all files in the directory
        Dim files As IO.FileInfo() = dirInfo.GetFiles()

        For Each file As IO.FileInfo In files

            file.Delete()  ' Delete each file


        Next
    End Sub

    ''' <summary>
    ''' Returns True with nothing done when CompanyCode is Nothing or is already current. An empty
    ''' code while no company is open takes the first tenant in the list.
    ''' </summary>
    Public Function ChangeOrOpenCompany(CompanyCode As String) As Boolean
        DataErrorText = ""
        ChangeOrOpenCompany = True
        If Not IsNothing(CompanyCode) Then
            ' Uppercasing makes the dictionary key and the later comparisons independent of how
            ' the user typed the code.
            CompanyCode = UCase(CompanyCode)

            ' The second test lets an empty request through when no company is open yet, since ""
            ' would otherwise equal the empty current code.
            If CompanyCode <> current_OLECode Or current_OLECode = "" Then

                ' Reusing a loaded company avoids another trip to the server; only its cache
                ' settings object is rebuilt.
                If xeroCompanies.ContainsKey(CompanyCode) Then


                    ' The connection's tenantId must follow curDB, because it selects which
                    ' company later requests act on.
                    current_OLECode = CompanyCode
                    curDB = xeroCompanies(CompanyCode)
                    xeroConnection.tenantId = curDB.tenantId
                    ' ?Need to reload the account cache setting but will skip for now 
                    curDB.cacheSettings = New cacheSettingsCompanyClass(CompanyCode)

                Else
                    ' new load it 
                    Dim force As Boolean = False
                    ' The tenant list can only be fetched over an open connection, so a failed
                    ' log-on ends with False and a message.
                    If xeroConnection.conntionHasBeenMade = False Then

                        ' Checks if user has already given permissions to Xero -  reused flag?? if access token... whatever dont care

                        If Not xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", force, False) Then
                            Dim s As String = "Cannot connect to Xero due to error, user cancelled, failed to log in or timeout." & vbCrLf & vbCrLf & "WelneNex for Xero will not work until given connection permissions.  "
                            Call globals.Tools.Windows.TopMessageBoxOK(s, globals.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                            Return False
                        End If

                    End If

                    ' if there is a company get list of companies, if OLECode blank then we just want to check syc token path 

                    If GetCompanyList(True, CompanyCode) Then

                        'loop through company file list, check against user entry ,
                        For Each GotIt As xeroConnectionClass.jsonClassTennent In xeroConnection.jsonDataTennentList


                            ' An exact match against the uppercased request, so a tenant whose
                            ' code is stored in lower case is never found here.
                            If GotIt.OLECode = CompanyCode Or CompanyCode = "" Then


                                ' new company needs creating, add it to list, read from folder determines if exists, if has seetings data or completley new collection (for specific cache option) 
                                Dim xCompany As New xeroCompanyClass
                                ' A new company object is built from the tenant list entry; its
                                ' cache is located only after setOLECode below.
                                xCompany.tenantId = GotIt.tenantId
                                xCompany.CompanyName = GotIt.tenantName
                                ' The dictionary key is the tenant's own code, so it matches
                                ' current_OLECode once the company is open.
                                current_OLECode = CompanyCode                          ' needed for folder and file names 

                                ' Assigning through the indexer replaces any earlier entry held
                                ' under the same tenant code.
                                xeroCompanies(GotIt.OLECode) = xCompany
                                ' current_OLECode is switched to the tenant's own code before
                                ' setOLECode, so the company and its cache files take the tenant's
                                ' spelling.
                                current_OLECode = GotIt.OLECode                          ' back to orignal as may of entered lowercase
                                xCompany.setOLECode(current_OLECode)    ' set the OLE here, it also gives it a name for cache option file
                                curDB = xCompany
                                xeroConnection.tenantId = curDB.tenantId
                                ' set last company last open in setting field 
                                cacheSettingsALL.settings.lastOLEcode = current_OLECode
                                ' Saving at once records the last opened code in the all-company
                                ' settings, even if the later settings load fails.
                                cacheSettingsALL.save()

                                ' Loads the company's settings record, which getProfileIfPossible
                                ' then reads.
                                globals.qboOnLine.curDB.settings.LoadSettingsIfNeedBe()

                                Return True
                            End If
                        Next

                        ' Reached when the list loaded but no tenant has that code; the text is
                        ' left for getLastErrorMessage.
                        DataErrorText = "#INVALID - Could not find Company Code:" & CompanyCode

                        Return False


                    Else
                        DataErrorText = "Could not get company list, did you log in?"
                        Return False
                    End If

                End If
            Else
                ' already on current database
                Return True
            End If

        Else

        End If
    End Function


    ''' <summary>
    ''' Writes a placeholder file named after the current company so it can be offered in a file
    ''' dialog. The file is never overwritten once it exists.
    ''' </summary>
    Public Sub CreateCompany_lst_Entry()
        ' required for XE to display in file dialog box
        Dim path As String
        Dim xeCompanyName As String

        xeCompanyName = current_OLECode & " " & curDB.CompanyName

        ' For example, code "XY1" and name "Test" give cacheFolder\XY1 Test.lst, after characters
        ' that are illegal in paths are cleaned out.
        path = globals.cacheFolder & "\" & globals.Tools.file.CleanIlegalChrsInPath(xeCompanyName) & ".lst"
        If My.Computer.FileSystem.FileExists(path) = False Then
            Call globals.Tools.file.WriteTextToFile(path, "xx", -1, -1)
        End If

    End Sub

    ''' <summary>
    ''' Only checks that the token file exists on disk; it does not open a connection.
    ''' </summary>
    Public Function ShowDoesTokenFileExist() As Boolean

        ShowDoesTokenFileExist = My.Computer.FileSystem.FileExists(cacheFolder & "\A_xero_token2.json")

    End Function


    ''' <summary>
    ''' Fills CompanyName, CompanyCode and tenantId and returns True when a company is chosen, or
    ''' returns False when the connection fails or the dialog is cancelled.
    ''' </summary>
    Public Function ShowCompanySelection(ByRef CompanyName As String, ByRef CompanyCode As String, ByRef tenantId As String,
                                         Optional forceXeroLogOnAnPermissions As Boolean = False, Optional ifOneCompanySelectIt As Boolean = False,
                                         Optional SelectTenantID As String = "", Optional fromSetupWindow As Boolean = False) As Boolean


        ' Forcing re-runs the log-on and permission step even when already connected.
        If xeroConnection.conntionHasBeenMade = False Or forceXeroLogOnAnPermissions = True Then
            ' talks to all tenents at once to is not company user is connected too 
            If Not xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", forceXeroLogOnAnPermissions, False) Then
                Dim s As String = "Cannot connect to Xero"
                Call globals.Tools.Windows.TopMessageBoxOK(s, globals.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End If
        End If
        ' With exactly one tenant the result is returned at once, before the form is even built.
        If ifOneCompanySelectIt = True Then
            If xeroConnection.jsonDataTennentList.Count = 1 Then
                For Each gotit In xeroConnection.jsonDataTennentList
                    ' select the one and only one (when oppode default in call fron XE it will use the one from file if value not passed)
                    CompanyCode = gotit.OLECode
                    CompanyName = gotit.tenantName
                    tenantId = gotit.tenantId
                    Return True
                Next
            End If
        End If

        Dim Win As New frmCompanySelection

        ShowCompanySelection = False

        ' SelectTenantID pre-selects that tenant. The empty default-connection code means no name
        ' gets the default marker, so a returned name is clean.
        Call GetCompanyListToDisplay(Win.CompanyListView, SelectTenantID, "")
        ' One row is taken without asking, but unlike the early return above, the user is told
        ' which company is now connected.
        If Win.CompanyListView.Items.Count = 1 Then
            ' easy one option select it (as one of them should be the old one anyway)
            Dim localItem As ListViewItem
            localItem = Win.CompanyListView.Items(0)
            ' Column order follows GetCompanyListToDisplay: code, name, then tenant id.
            CompanyCode = localItem.SubItems(0).Text
            CompanyName = localItem.SubItems(1).Text
            tenantId = localItem.SubItems(2).Text
            ShowCompanySelection = True
            Dim ss As String = "Workbook is now Connected to '" & CompanyName & "' for extracting and importing data."
            Call globals.Tools.Windows.TopMessageBoxOK(ss, "Connect to Xero Company", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Else

            Win.Text = "Select Workbook Connected Company"
            If fromSetupWindow = True Then
                Win.Label2.Text = "Whats This? - "
                Win.Label1.Text = "Select the Xero Company to Import/Extract, to and from"
                Win.Label3.Text = "in this Workbook unless overridden in sheet"
            End If
            ' Modal, so the results below are read only after the user closes the form.
            Win.ShowDialog()
            If Win.retOk = True Then
                CompanyName = Win.ret_CompanyName
                CompanyCode = Win.ret_CopmanyCode
                tenantId = Win.ret_CompanyPATH
                ShowCompanySelection = True
            End If

        End If

        Win.Dispose()
        Win = Nothing

    End Function
    ''' <summary>
    ''' Builds text like "AB1=Alpha, XY=Beta". The no-access message is returned only when the list
    ''' cannot be fetched; an empty list gives "".
    ''' </summary>
    Public Function GetCompanyCommaListToDisplay() As String
        GetCompanyCommaListToDisplay = "User has No access to any companies"

        ' Uses the tenant list already held, fetching it only if it has never been loaded.
        If Not GetCompanyList(False, "") Then  ' just return the look up array as this can get thru all companies (TENENT) to get the company code)
            Exit Function
        End If
        GetCompanyCommaListToDisplay = ""
        For Each GotIt As xeroConnectionClass.jsonClassTennent In xeroConnection.jsonDataTennentList

            With GotIt
                ' Adds a separator before every entry except the first.
                If GetCompanyCommaListToDisplay <> "" Then
                    GetCompanyCommaListToDisplay = GetCompanyCommaListToDisplay & ", "
                End If
                GetCompanyCommaListToDisplay = GetCompanyCommaListToDisplay & .OLECode & "=" & .tenantName

            End With
        Next
    End Function

    ''' <summary>
    ''' Fills a caller-owned ListView, marking the workbook's default company by SelectedOLECode.
    ''' The list must have at least three columns, because the widths are set afterwards.
    ''' </summary>
    Public Function GetConnectedCompanyListToDisplay(list As ListView, Optional dontOpenNewConnectionIfNoConnections As Boolean = False, Optional SelectedOLECode As String = "") As Boolean
        If xeroConnection.conntionHasBeenMade = False Then
            ' talks to all tenents at once to is not company user is connected too 
            If Not xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", False, dontOpenNewConnectionIfNoConnections) Then
                Dim s As String = "Cannot connect to Xero"
                Call globals.Tools.Windows.TopMessageBoxOK(s, globals.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End If
        End If
        GetConnectedCompanyListToDisplay = GetCompanyListToDisplay(list, "", SelectedOLECode)

        ' Hides the tenant id column while leaving the value in the row for code that reads
        ' SubItems(2).
        list.Columns.Item(2).Width = 0
        list.Columns.Item(1).Width = 320
    End Function

    ''' <summary>
    ''' Clears the list and adds one row per tenant with code, name and tenant id. A row is
    ''' pre-selected when it is the only tenant or matches TenantID.
    ''' </summary>
    Private Function GetCompanyListToDisplay(list As ListView, TenantID As String, Optional SelectedOLECode As String = "") As Boolean
        GetCompanyListToDisplay = False
        If Not GetCompanyList(True, "") Then  ' just return the look up array as this can get thru all companies (TENENT) to get the company code)
            Exit Function
        End If

        list.Items.Clear()

        Dim ListView1 As ListViewItem
        Dim compName As String
        Dim selectFirst As Boolean = False
        ' When there is only one tenant it is selected regardless of TenantID.
        If xeroConnection.jsonDataTennentList.Count = 1 Then
            selectFirst = True
        End If

        For Each gotit In xeroConnection.jsonDataTennentList

            ListView1 = New ListViewItem()
            ListView1.Text = gotit.OLECode
            compName = gotit.tenantName
            ' The marker is appended to the visible name, so code reading SubItems(1) after such a
            ' call gets the suffixed text.
            If SelectedOLECode = gotit.OLECode Then
                compName = compName & "  *** Workbook Default Connection ***"
            End If
            ListView1.SubItems.Add(compName)
            ListView1.SubItems.Add(gotit.tenantId)
            If selectFirst = True Then
                ListView1.Selected = True
            Else
                ' if OLE code or Company name you called with (TenentName for XE as it user enters name then code 
                If TenantID = gotit.tenantId Then
                    ListView1.Selected = True
                End If
            End If
            list.Items.Add(ListView1)

        Next

        GetCompanyListToDisplay = True
    End Function

    ''' <summary>
    ''' The tenant list is fetched only while it is Nothing. Once it exists it is reused and True is
    ''' returned, whatever reread and OLEcode are.
    ''' </summary>
    Public Function GetCompanyList(reread As Boolean, OLEcode As String) As Boolean

        ' After a revoke, jsonDataTennentList is empty but not Nothing, so it is not fetched again
        ' here.
        If IsNothing(xeroConnection.jsonDataTennentList) Then
            GetCompanyList = xeroConnection.getTenentID(OLEcode)
        Else
            GetCompanyList = True
        End If

    End Function


End Class
