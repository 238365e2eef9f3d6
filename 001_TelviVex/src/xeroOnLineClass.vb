Imports System.IO
Imports System.Net
Imports GlobalsSharedPlus
Imports System.Windows.Forms

Imports Newtonsoft.Json
Imports System.Threading

''' <summary>
''' Central object for the add-in's online accounting link. It keeps one xeroCompanyClass per
''' company code in xeroCompanies and tracks the selected company in curDB alongside the shared
''' current_OLECode. Sign-in, company listing, disconnection and cache work all go through
''' xeroConnection. initialise must run first because it sets the shared xeroOnLine reference
''' and the cache folder that the other methods read.
''' </summary>
Public Class xeroOnLineClass
    ''' <summary>
    ''' Keyed by the tenant's own company code, as ChangeOrOpenCompany opened it. Entries are added lazily
    ''' as companies are opened, and CloseDatabaseALL empties the whole dictionary.
    ''' </summary>
    Private xeroCompanies As Dictionary(Of String, xeroCompanyClass) = New Dictionary(Of String, xeroCompanyClass)
    Public xeroConnection As xeroConnectionClass = New xeroConnectionClass
    ''' <summary>
    ''' Holds queued cache writes as "OLECode|Area" strings. asyncAddToListToProcessLater
    ''' refuses duplicates, and asyncProcessList drains the queue.
    ''' </summary>
    Private asyncList As New ArrayList
    Public cacheSettingsALL As cacheSettingsALLClass = New cacheSettingsALLClass
    ''' <summary>
    ''' initialise gives this a blank xeroCompanyClass, so the name and tenant getters have an
    ''' object to read before any company is opened.
    ''' </summary>
    Public curDB As xeroCompanyClass

    Public visualFeedback As New visualFeedbackClass


    Public SW_ContactSearchMode As Int64 = 0
    ''' <summary>
    ''' Queues a write for the current company under a key such as "ABC|Contacts". Returns False
    ''' when the same company and area pair is already waiting, so repeated requests collapse
    ''' into one later write.
    ''' </summary>
    Public Function asyncAddToListToProcessLater(command As String) As Boolean
        If asyncList.Contains(current_OLECode & "|" & command) = False Then
            asyncList.Add(current_OLECode & "|" & command)
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub transactionsAllDbCacheReset()

        ' Only companies already opened in this session have their transaction caches reset.
        For Each kvp In xeroCompanies
            kvp.Value.transactions.cacheReset()
        Next
    End Sub

    ''' <summary>
    ''' Splits each queued entry at "|" into a company code and an area, finds the opened
    ''' company with that OLECode and calls that area's asyncCacheWrite. Entries that reached a
    ''' company are removed afterwards. An entry whose write threw stays queued for the next
    ''' call. Always returns True.
    ''' </summary>
    Public Function asyncProcessList() As Boolean
        Dim sucessful As New ArrayList
        Dim cls As xeroCompanyClass
        ' Removal is deferred to the second loop because removing from an ArrayList while For
        ' Each walks it would throw.
        For Each command As String In asyncList
            Dim parts() = command.Split(New String() {"|"}, StringSplitOptions.None)
            cls = Nothing

            Try

                ' Matches on each company's OLECode property by walking the dictionary, not by
                ' looking up the dictionary key.
                For Each kvp In xeroCompanies
                    If kvp.Value.OLECode = parts(0) Then
                        cls = kvp.Value
                    End If
                Next

                If IsNothing(cls) = False Then
                    ' An area name not listed here matches no case, but the entry still counts
                    ' as done and is removed; a "Summary" entry, for example, is dropped
                    ' without any write.
                    Select Case parts(1)
                        Case "Accounts"
                            cls.account.asyncCacheWrite(parts(0))
                        Case "Contacts"
                            cls.contact.asyncCacheWrite(parts(0))
                        Case "Currencies"
                            cls.currency.asyncCacheWrite(parts(0))
                        Case "Items"
                            cls.product.asyncCacheWrite(parts(0))
                        Case "TaxRates"
                            cls.tax.asyncCacheWrite(parts(0))
                        Case "TrackingCategories"
                            cls.trackingCategory.asyncCacheWrite(parts(0))
                        Case "ContactGroups"
                            cls.ContactGroup.asyncCacheWrite(parts(0))
                        Case "BrandingThemes"
                            cls.docTheme.asyncCacheWrite(parts(0))
                    End Select
                    'Something complicated like summary won't be called at this level, for now.
                    sucessful.Add(command)
                End If

            Catch ex As Exception
                ' The failing entry is only printed to the debug output and is not added to
                ' sucessful, so it stays in asyncList.
                Debug.Print(ex.Message)
            End Try
        Next

        Dim removed As Int64 = 0
        For Each command As String In sucessful
            asyncList.Remove(command)
            removed += 1
        Next

        ' After any removal, saves the cache settings of the currently selected company,
        ' whichever company the processed entries belonged to.
        If removed > 0 Then
            xeroOnLine.curDB.cacheSettings.save()
        End If

        ' The global settings decide for themselves through saveIfNeedBe whether anything
        ' needs writing.
        If IsNothing(xeroOnLine.cacheSettingsALL) = False Then
            xeroOnLine.cacheSettingsALL.saveIfNeedBe()
        End If

        Return True


    End Function

    ''' <summary>
    ''' Requires a selected company. The non-modal form is handed this instance and curDB so
    ''' that it acts on the live objects.
    ''' </summary>
    Public Sub cacheShowSettings()
        If current_OLECode = "" Then
            Dim question As String = "No Accounting company selected.  Select using [Setup] button."
            Tools.Windows.TopMessageBoxOK(question, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            'must open form from xeroonline.
            Dim frm As New frmCacheSettings()
            frm.xeroOnLine = Me
            frm.curDB = curDB
            frm.Show()
        End If
    End Sub

    ''' <summary>
    ''' Publishes this instance as the shared xeroOnLine and stores the folders and options in
    ''' shared fields. It then makes sure the cache folder exists, loads the global cache
    ''' settings and gives curDB a blank company. Returns True; a failing CreateDirectory throws
    ''' instead.
    ''' </summary>
    Public Function initialise(ApplicationName_ As String, lastWriteFolder_ As String, cacheFolder_ As String, logJson_ As Boolean, encryptContactCache_ As Boolean, Optional xeroServer_ As String = "") As Boolean

        xeroOnLine = Me

        ApplicationName = ApplicationName_

        cacheFolder = cacheFolder_
        lastWriteFolder = lastWriteFolder_
        encryptContactCache = encryptContactCache_
        xeroServer = xeroServer_
        xeroConnection.jsonEndPoint = xeroServerURL(xeroConnection.jsonEndPoint)

        ' The folder must exist before loadIfNeedBe reads from it and before token or .lst
        ' files are written into it.
        If My.Computer.FileSystem.DirectoryExists(cacheFolder) = False Then
            My.Computer.FileSystem.CreateDirectory((cacheFolder))
        End If

        xeroOnLine.cacheSettingsALL.loadIfNeedBe("")

        curDB = New xeroCompanyClass


        logJson = logJson_
        ' indentJson_ is set only when logging is switched on; passing False leaves any
        ' earlier value unchanged.
        If logJson = True Then
            indentJson_ = 1
        End If

        Return True

    End Function


    ''' <summary>
    ''' Fills only name, CountryCode and BaseCurrency from curDB's settings record, loading the
    ''' settings first if needed. The other ByRef arguments keep the values they were passed
    ''' with. Returns False when there is no company or no settings record.
    ''' </summary>
    Public Function getProfileIfPossible(ByRef name As String, ByRef CountryCode As String, ByRef BaseCurrency As String, ByRef email As String, ByRef first As String, ByRef surname As String, ByRef phone As String) As Boolean

        If IsNothing(curDB) = False Then
            curDB.settings.LoadSettingsIfNeedBe()
            If Not IsNothing(curDB.settings.rec) Then
                name = curDB.settings.rec.LegalName
                CountryCode = curDB.settings.rec.CountryCode
                BaseCurrency = curDB.settings.rec.BaseCurrency
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Returns "" unless the app is not certified and at least one of the three remaining-call
    ''' counters is non-zero. "CACHCE_WINDOW" gives plain text with line breaks, "HTML_STATUS"
    ''' gives an HTML fragment, and any other area gives "". With Day 4900, Min 58 and App 9000,
    ''' the window text reads "Day:4900", "Per Min:58" and "App:9000" on separate lines.
    ''' </summary>
    Public Function getAPIusageDetails(getForArea As String) As String
        getAPIusageDetails = ""

        Select Case getForArea
            Case "CACHCE_WINDOW"

                ' When all three counters are zero nothing is shown, and a certified app never
                ' shows figures.
                If xeroOnLine.xeroConnection.xeroCertifiedApp = False And (xeroOnLine.xeroConnection.DayLimit_Remaining <> 0 Or xeroOnLine.xeroConnection.MinLimit_Remaining <> 0 Or xeroOnLine.xeroConnection.AppMinLimit_Remaining <> 0) Then
                    getAPIusageDetails = "API Calls Left today:" & vbCrLf &
                                    "Day:" & xeroOnLine.xeroConnection.DayLimit_Remaining & vbCrLf &
                                    "Per Min:" & xeroOnLine.xeroConnection.MinLimit_Remaining & vbCrLf &
                                    "App:" & xeroOnLine.xeroConnection.AppMinLimit_Remaining
                End If

            Case "HTML_STATUS"
                If xeroOnLine.xeroConnection.xeroCertifiedApp = False And (xeroOnLine.xeroConnection.DayLimit_Remaining <> 0 Or xeroOnLine.xeroConnection.MinLimit_Remaining <> 0 Or xeroOnLine.xeroConnection.AppMinLimit_Remaining <> 0) Then
                    getAPIusageDetails = "<br><b>API Usage Satus:</b><small>" & vbCrLf &
                                    "<br>&nbsp&nbsp&nbsp&nbspDay:" & xeroOnLine.xeroConnection.DayLimit_Remaining & "<br>" &
                                    "&nbsp&nbsp&nbsp&nbspPer Min::" & xeroOnLine.xeroConnection.MinLimit_Remaining & "<br>" &
                                    "&nbsp&nbsp&nbsp&nbspApp:" & xeroOnLine.xeroConnection.AppMinLimit_Remaining & "<br>" &
                                    "Until certified this application is restricted to a certail amount of XERO API calls per day and hour." &
                                    "&nbsp&nbsp&nbsp&" &
                                     "When exceeded you will have to wait for hour or day for new allocation." &
                                    "&nbsp&nbsp&nbsp&" &
                                     "Once certified this restriction will be lifted." &
                                    "</small>"

                End If
        End Select
    End Function

    ''' <summary>
    ''' Reads the shared DataErrorText, which ChangeOrOpenCompany and
    ''' DeleteSingleCompanyConnection fill on failure and ResetAllCache and CloseDatabaseALL
    ''' blank.
    ''' </summary>
    Public Function getLastErrorMessage() As String
        getLastErrorMessage = globals.DataErrorText
    End Function

    ''' <summary>
    ''' Defaults to the current company. That company's caches are reset only if it has been
    ''' opened, but the global cache settings and visual feedback caches are reset on every
    ''' call.
    ''' </summary>
    Public Sub ResetAllCache(Optional code As String = "")

        globals.DataErrorText = ""


        If code = "" Then
            code = current_OLECode
        End If

        If xeroCompanies.ContainsKey(code) = True Then
            xeroCompanies(code).ResetAllCache()
        End If

        cacheSettingsALL.ResetAllCache()

        visualFeedback.ResetAllCache()

    End Sub


    ''' <summary>
    ''' Calls ResetAllCache once per opened company, so the global settings and visual feedback
    ''' are reset once per company. When no company is open, nothing at all is reset.
    ''' </summary>
    Public Sub ResetAllCaches()

        For Each kvp In xeroCompanies
            ResetAllCache(kvp.Value.OLECode)
        Next
    End Sub

    ''' <summary>
    ''' Closes each opened company, then clears the selection and the dictionary so that the
    ''' next ChangeOrOpenCompany builds fresh company objects. curDB still refers to the last
    ''' selected object.
    ''' </summary>
    Public Sub CloseDatabaseALL()

        globals.DataErrorText = ""

        For Each kvp In xeroCompanies
            kvp.Value.CloseDatabase()
        Next
        current_OLECode = ""
        xeroCompanies.Clear()


    End Sub


    ''' <summary>
    ''' Joins the shared code and curDB's name. For code "ABC" and name "Demo Ltd" this gives
    ''' "ABC Demo Ltd", while getCurrentOLEandCompanyName gives "ABC, Demo Ltd".
    ''' </summary>
    Public Function getCompanyName()
        getCompanyName = current_OLECode & " " & Me.curDB.CompanyName

    End Function

    Public Function getTenantId()
        getTenantId = Me.curDB.tenantId

    End Function
    Public Function getCurrentOLEandCompanyName()
        getCurrentOLEandCompanyName = current_OLECode & ", " & Me.curDB.CompanyName

    End Function

    Public Function getCurrentCompanyName()
        getCurrentCompanyName = Me.curDB.CompanyName

    End Function

    Public Function getCurrentOLECode()
        getCurrentOLECode = current_OLECode
    End Function


    ''' <summary>
    ''' Sets only the shared code; curDB and xeroConnection.tenantId are left as they were.
    ''' Because ChangeOrOpenCompany compares against current_OLECode, a later call with this
    ''' same code returns True without loading anything.
    ''' </summary>
    Public Function setCurrentOLECode(nexCode As String)
        current_OLECode = nexCode
    End Function


    ''' <summary>
    ''' Signs in if needed, then removes the connection for one tenant. Only when that succeeds
    ''' does it close all open companies, tell the user, drop the tenant from the cached tenant
    ''' list and delete the cache files whose names start with CompCode. The token and the other
    ''' tenants' connections stay in place.
    ''' </summary>
    Public Function DeleteSingleCompanyConnection(CompCode As String, tenentID As String, ByRef _returnedRefreshToken As String, CompanyName As String) As Boolean

        ' User wants to completly disconnect from a company.
        ' This is done by removing / deleting the company connection from XERO and removing all local cache / settings for the company.
        ' There may still be other company connections.
        If xeroConnection.conntionHasBeenMade = False Then
            ' Uses the token file in the cache folder and does not force a fresh log-on.
            If xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", False, False) = False Then
                'user cancelled or error.
                Dim warningText As String = "Cannot connect to Xero due to error, user cancelled, failed to log in or timeout." & vbCrLf & vbCrLf &
                                "WelneNex for Xero will not work until given connection permissions.  "
                Tools.Windows.TopMessageBoxOK(warningText, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

            End If
        End If

        ' The one-argument overload looks up the tenant's connection id and sends the DELETE
        ' request.
        If DeleteSingleCompanyConnection(tenentID) Then
            'if true all disconnected and connections closed.
            CloseDatabaseALL()
            DeleteSingleCompanyConnection = True
            Dim warningText As String = "Company '" & CompanyName & "' Connection closed."
            Tools.Windows.TopMessageBoxOK(warningText, "Disconnect Company", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Removing the tenant from jsonDataTennentList keeps later company lists from
            ' offering it, since that list is not re-read while it is loaded.
            xeroConnection.RemoveTenentFromList(tenentID)

            'delete cache file.   might not be just lst file, eg: contacts etc
            Try
                ' Deletes every file named for the code, including the company's
                ' .lst entry and other caches. File errors are ignored because the
                ' disconnection itself has already succeeded.
                Call DeleteCompanyCahceFiles(cacheFolder, CompCode)

            Catch ex As Exception

            End Try

        End If


    End Function

    ''' <summary>
    ''' Works in two steps. A GET on the connections endpoint lists the token's tenant
    ''' connections, each with its own connection id. FindTenantId then maps the tenant id to
    ''' that connection id, and a DELETE is sent for that id through Chilkat. Only a 204 reply
    ''' counts as success, and Chilkat must be unlocked first.
    ''' </summary>
    Public Function DeleteSingleCompanyConnection(tenentId As String) As Boolean
        'this doesn't make access code bad, just removes contact access from it.

        If Not UnlockChilcatIfNeedBe(DataErrorText) Then
            Return False
        End If


        ' Refreshing first means the access token used by both requests is current.
        globals.xeroOnLine.xeroConnection.refreshTokenIfNeedBe()

        Dim jsonresponse As String = ""
        globals.xeroOnLine.xeroConnection.getJSON("connections", jsonresponse, "", "", xeroServerURL("https://api.xero.com/connections"))

        Dim tenants As List(Of TenantInfo) = JsonConvert.DeserializeObject(Of List(Of TenantInfo))(jsonresponse)
        If tenants Is Nothing Then
            Return False
        End If
        Dim foundId As String = FindTenantId(tenants, tenentId)

        Dim success As Boolean

        If foundId IsNot Nothing Then

            Console.WriteLine("Found ID: " & foundId)

            Dim http As Chilkat.Http = New Chilkat.Http
            ' The bearer token is set by hand because this Chilkat request is separate from
            ' xeroConnection's own getJSON plumbing.
            http.SetRequestHeader("Authorization", "Bearer " & xeroOnLine.xeroConnection.accessToken)
            http.Accept = "application/json"

            Dim resp As Chilkat.HttpResponse = http.QuickRequest("DELETE", xeroServerURL("https://api.xero.com/connections/" & foundId))

            ' A transport failure sets DataErrorText from Chilkat. A reply with any status
            ' other than 204 returns False and leaves DataErrorText unchanged.
            If (http.LastMethodSuccess <> True) Then
                DataErrorText = http.LastErrorText
                Return False
            End If

            If resp.StatusCode = 204 Then
                success = True
            Else
                success = False

            End If
        Else
            success = False

            Console.WriteLine("Tenant ID not found.")

        End If

        Return success
    End Function

    ''' <summary>
    ''' Compares the organisation's tenantId and returns the connection's own Id, which is the
    ''' value the DELETE URL needs. The first match wins, and Nothing is returned when no tenant
    ''' matches.
    ''' </summary>
    Private Shared Function FindTenantId(tenants As List(Of TenantInfo), tenantId As String) As String
        For Each tenant In tenants
            If tenant.TenantId = tenantId Then
                Return tenant.Id
            End If
        Next
        Return Nothing ' Tenant ID not found
    End Function


    ''' <summary>
    ''' Matches the code followed by a space or an underscore, so for code "ABC" both
    ''' "ABC Demo Ltd.lst" and "ABC_Contacts.json" are deleted, but not "ABC1_Contacts.json".
    ''' Subfolders are not searched.
    ''' </summary>
    Public Sub DeleteCompanyCahceFiles(directoryPath As String, CompCode As String)
        Dim dirInfo As New DirectoryInfo(directoryPath)
        For Each file As FileInfo In dirInfo.GetFiles()
            If file.Name.StartsWith(CompCode & " ") Or file.Name.StartsWith(CompCode & "_") Then
                file.Delete()
            End If
        Next
    End Sub


    ''' <summary>
    ''' Warns and stops if no token file exists. Otherwise it signs in if needed and has
    ''' xeroConnection revoke the token, which ends every tenant connection. On success it
    ''' closes all companies, marks the connection as not made, clears the tenant list and
    ''' empties the cache folder.
    ''' </summary>
    Public Function XeroRevokeTokenAndAllConnections(ByRef _returnedRefreshToken As String) As Boolean

        ' User has called to revoke token.
        ' This causes the token to be revoked by XERO, it also cancels all other connections.
        If My.Computer.FileSystem.FileExists(cacheFolder & "\A_xero_token2.json") = False Then
            'needs to connect to know....
            Dim warningText As String = "No token to revoke.  Already done?"
            Tools.Windows.TopMessageBoxOK(warningText, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else

            If xeroConnection.conntionHasBeenMade = False Then
                If xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", False, False) = False Then
                    'user cancelled or error.
                    Dim warningText As String = "Cannot connect to Xero due to error, user cancelled, failed to log in or timeout." & vbCrLf & vbCrLf &
                                    "WelneNex for Xero will not work until given connection permissions.  "
                    Tools.Windows.TopMessageBoxOK(warningText, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False

                End If
            End If

            If xeroConnection.revokeXeroToken(_returnedRefreshToken) Then
                'if true all disconnected and connections closed.
                CloseDatabaseALL()
                ' Reset so the next operation signs in again instead of reusing the revoked
                ' token.
                xeroConnection.conntionHasBeenMade = False

                Dim warningText As String = "Token has been Revoked.   Connection to Xero Closed." & vbCrLf & vbCrLf &
                                "Please close Excel and uninstall WelneNex."
                Tools.Windows.TopMessageBoxOK(warningText, "Disconnect Company", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Clearing the tenant list stops companies from the revoked token from being
                ' offered in later lists.
                xeroConnection.jsonDataTennentList.Clear()
                XeroRevokeTokenAndAllConnections = True

                'delete cache file.   might not be juse one file.
                Try
                    ' Errors are ignored because the token is already revoked by this point.
                    Call DeleteAllCompanyCacheFiles(cacheFolder)

                Catch ex As Exception

                End Try


            End If

        End If

    End Function

    ''' <summary>
    ''' Deletes every top-level file in the folder, including the token file, so
    ''' ShowDoesTokenFileExist returns False afterwards. Subfolders are left alone.
    ''' </summary>
    Sub DeleteAllCompanyCacheFiles(directoryPath As String)
        ' Create a DirectoryInfo object for the specified path
        Dim dirInfo As New DirectoryInfo(directoryPath)

        ' Get all files in the directory
        For Each file As FileInfo In dirInfo.GetFiles()
            ' Delete each file
            file.Delete()
        Next


    End Sub


    ''' <summary>
    ''' Upper-cases the code. If it equals the non-empty current code, returns True without
    ''' doing anything. If the company is already opened, switches curDB to it, syncs the
    ''' connection's tenantId and creates fresh cache settings. Otherwise it signs in if needed,
    ''' reads the tenant list, builds a company object for the matching tenant, registers and
    ''' selects it, and records it as the last used code. A Nothing code skips all of this and
    ''' returns True.
    ''' </summary>
    Public Function ChangeOrOpenCompany(ByVal CompanyCode As String) As Boolean

        'This is called too much by GETURL

        DataErrorText = ""

        ChangeOrOpenCompany = True


        If IsNothing(CompanyCode) = False Then

            CompanyCode = UCase(CompanyCode)

            ' When no company is selected yet, every request goes through, including a request
            ' for "".
            If CompanyCode <> current_OLECode Or current_OLECode = "" Then

                'change -curDB

                If xeroCompanies.ContainsKey(CompanyCode) = True Then
                    'current_code.. remains requested company code even if the company is not set up ;-)
                    current_OLECode = CompanyCode
                    curDB = xeroCompanies(CompanyCode)
                    'tenentId must be set here as ExportTennant list may have protected it with OLECode
                    xeroConnection.tenantId = curDB.tenantId  'tenantId 
                    ' A new cache settings object is created for the company on every switch
                    ' to it.
                    curDB.cacheSettings = New cacheSettingsCompanyClass(CompanyCode)

                Else

                    Dim allowResetOnLineToken As Boolean = False


                    'current_code.. remains requested company code even if the company is not set up ;-)
                    If xeroConnection.conntionHasBeenMade = False Then
                        ' is this ok, are we logged on yet?
                        If xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", allowResetOnLineToken, False) = False Then
                            Dim warningText As String = "Cannot connect to Xero due to error, user cancelled, failed to log in or timeout." & vbCrLf & vbCrLf &
                                                        "WelneNex for Xero will not work until given connection permissions.  "
                            Tools.Windows.TopMessageBoxOK(warningText, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If


                    End If


                    ' GetCompanyList reads from the service only if the tenant list has not
                    ' been loaded yet.
                    If GetCompanyList(True, CompanyCode) = True Then

                        For Each rec In xeroConnection.jsonDataTennentList
                            ' With a blank CompanyCode, the first tenant in the list is
                            ' chosen.
                            If rec.OLECode = CompanyCode Or CompanyCode = "" Then 'Company Code speicified or use first company found.

                                Dim nextDb As New xeroCompanyClass

                                nextDb.tenantId = rec.tenantId
                                nextDb.CompanyName = rec.tenantName

                                ' The dictionary key is the tenant's own code, so it matches
                                ' current_OLECode once the company is open.
                                current_OLECode = CompanyCode
                                xeroCompanies(rec.OLECode) = nextDb

                                current_OLECode = rec.OLECode
                                nextDb.setOLECode(current_OLECode)


                                curDB = nextDb

                                'tenentId must be set here as ExportTennant list may have protected it with OLECode
                                xeroConnection.tenantId = curDB.tenantId  'tenantId 
                                ' Records the chosen code in the global settings and saves
                                ' them at once.
                                cacheSettingsALL.settings.lastOLEcode = current_OLECode
                                cacheSettingsALL.save()

                                'settings are now loaded if possible.

                                xeroOnLine.curDB.settings.LoadSettingsIfNeedBe()

                                Return True


                            End If

                        Next
                        ' Reached when no tenant matched; requesting "XYZ", for example,
                        ' leaves "#INVALID - Could not find Company Code:XYZ".
                        DataErrorText = "#INVALID - Could not find Company Code:" & CompanyCode
                        Return False
                    Else
                        DataErrorText = "Could not get company list, did you log in?"
                        Return False
                    End If

                End If

            Else
                'current_code is already set and is the same as requested.  already loaded etc.
                Return True

            End If

        Else
            'request to not change or open a company.   Just logon and get list of companies.

        End If


    End Function

    ''' <summary>
    ''' Builds the file name from the code and company name, strips characters that are illegal
    ''' in paths and adds ".lst". Code "ABC" and name "Demo Ltd" give "ABC Demo Ltd.lst". The
    ''' file is written with "xx" only if it does not already exist.
    ''' </summary>
    Public Sub CreateCompany_lst_Entry()


        Dim cFileName As String = current_OLECode & " " & curDB.CompanyName

        cFileName = cacheFolder & "\" & Tools.file.CleanIlegalChrsInPath(cFileName) & ".lst"

        If My.Computer.FileSystem.FileExists(cFileName) = False Then
            Tools.file.WriteTextToFile(cFileName, "xx", -1, -1)
        End If

    End Sub

    Public Function ShowDoesTokenFileExist() As Boolean
        Return My.Computer.FileSystem.FileExists(cacheFolder & "\A_xero_token2.json")

    End Function


    ''' <summary>
    ''' Signs in when not yet connected or when forced; forcing also passes True as
    ''' openOnlineConnection's second argument. With ifOneCompanySelectIt and exactly one
    ''' tenant, it returns that tenant without any UI. Otherwise it fills the selection list. A
    ''' single row is taken with an information message; several rows open a modal dialog. The
    ''' ByRef outputs are set only when it returns True.
    ''' </summary>
    Public Function ShowCompanySelection(ByRef CompanyName As String, ByRef CompanyCode As String, ByRef tenantId As String, Optional forceXeroLogOnAnPermissions As Boolean = False, Optional ifOneCompanySelectIt As Boolean = False, Optional SelectTenantID As String = "", Optional fromSetupWindow As Boolean = False) As Boolean

        If xeroConnection.conntionHasBeenMade = False Or forceXeroLogOnAnPermissions = True Then
            ' is this ok, are we logged on yet?
            If xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", forceXeroLogOnAnPermissions, False) = False Then
                'user cancelled or error.
                Dim warningText As String = "Cannot connect to Xero"
                Tools.Windows.TopMessageBoxOK(warningText, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return False

            End If
        End If

        If ifOneCompanySelectIt = True Then 'when looking at all companies, no detailed dialog shown if there is only one company
            If xeroConnection.jsonDataTennentList.Count = 1 Then
                For Each rec In xeroConnection.jsonDataTennentList
                    CompanyCode = rec.OLECode
                    CompanyName = rec.tenantName
                    tenantId = rec.tenantId
                    Return True
                Next
            End If

        End If

        Dim frmList As New frmCompanySelection

        Dim SelOK As Boolean = False

        ' Pre-selects the row whose tenant id equals SelectTenantID.
        GetCompanyListToDisplay(frmList.CompanyListView, SelectTenantID, "")

        If frmList.CompanyListView.Items.Count = 1 Then
            Dim i As ListViewItem = frmList.CompanyListView.Items(0)

            ' Column order is set by GetCompanyListToDisplay: code, then name, then tenant id.
            CompanyCode = i.SubItems.Item(0).Text
            CompanyName = i.SubItems.Item(1).Text
            tenantId = i.SubItems.Item(2).Text

            SelOK = True

            Dim warningText As String = "Workbook is now Connected to '" & CompanyName & "' for extracting and importing data."
            Tools.Windows.TopMessageBoxOK(warningText, "Connect to Xero Company", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            frmList.Text = "Select Workbook Connected Company"

            If fromSetupWindow = True Then
                frmList.Label2.Text = "Whats This? - "
                frmList.Label1.Text = "Select the Xero Company to Import/Extract, to and from"
                frmList.Label3.Text = "in this Workbook unless overridden in sheet"
            End If

            frmList.ShowDialog()

            If frmList.retOk = True Then
                CompanyName = frmList.ret_CompanyName
                CompanyCode = frmList.ret_CopmanyCode

                ' The dialog returns the tenant id in ret_CompanyPATH.
                tenantId = frmList.ret_CompanyPATH

                SelOK = True
            End If

        End If

        frmList.Dispose()
        frmList = Nothing

        Return SelOK


    End Function

    ''' <summary>
    ''' Builds text such as "ABC=Demo Ltd, XYZ=Other Co". The no-access text remains only when
    ''' GetCompanyList fails; a loaded but empty tenant list gives "".
    ''' </summary>
    Public Function GetCompanyCommaListToDisplay() As String

        GetCompanyCommaListToDisplay = "User has No access to any companies"


        If GetCompanyList(False, "") = True Then
            GetCompanyCommaListToDisplay = ""
            For Each jcomp In xeroConnection.jsonDataTennentList

                With jcomp
                    ' Puts a separator only between entries, never before the first one.
                    If GetCompanyCommaListToDisplay <> "" Then GetCompanyCommaListToDisplay += ", "
                    GetCompanyCommaListToDisplay += .OLECode & "=" & .tenantName
                End With
            Next
        End If


    End Function
    ''' <summary>
    ''' The third argument to openOnlineConnection passes dontOpenNewConnectionIfNoConnections
    ''' through unchanged. SelectedOLECode marks the workbook's default company in the list.
    ''' </summary>
    Public Function GetConnectedCompanyListToDisplay(list As ListView, Optional dontOpenNewConnectionIfNoConnections As Boolean = False, Optional SelectedOLECode As String = "") As Boolean
        ' if dontOpenNewConnectionIfNoConnections ->then do life tokens etc and just get the company list, if present.
        ' useful for the cache clear


        If xeroConnection.conntionHasBeenMade = False Then ' is this ok, are we logged on yet?
            If xeroConnection.openOnlineConnection(cacheFolder & "\A_xero_token2.json", False, dontOpenNewConnectionIfNoConnections) = False Then
                'user cancelled or error.
                Dim warningText As String = "Cannot connect to Xero"
                Tools.Windows.TopMessageBoxOK(warningText, ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return False

            End If
        End If

        ' After the rows are filled, the tenant id column is given zero width so the id stays
        ' in each row while hidden, and the name column is widened to fit the default marker.
        GetConnectedCompanyListToDisplay = GetCompanyListToDisplay(list, "", SelectedOLECode)

        'hide tenentId and change blank company code title text.
        list.Columns(2).Width = 0
        list.Columns(1).Width = 320


    End Function

    ''' <summary>
    ''' Rebuilds the rows as code, name and tenant id. When there is exactly one tenant its row
    ''' is always selected; otherwise the row whose tenantId equals TenantID is selected. The
    ''' ListView is left untouched if GetCompanyList fails.
    ''' </summary>
    Private Function GetCompanyListToDisplay(list As ListView, TenantID As String, Optional SelectedOLECode As String = "") As Boolean

        GetCompanyListToDisplay = False

        If GetCompanyList(True, "") = True Then

            list.Items.Clear()

            Dim lstItem As ListViewItem

            Dim selectUnique As Boolean = False
            If xeroConnection.jsonDataTennentList.Count = 1 Then selectUnique = True

            For Each rec In xeroConnection.jsonDataTennentList
                lstItem = New ListViewItem

                lstItem.Text = rec.OLECode

                Dim name As String = rec.tenantName
                If SelectedOLECode = rec.OLECode Then
                    name += "  *** Workbook Default Connection ***"
                End If

                lstItem.SubItems.Add(name)

                Dim TenentStr As String = rec.tenantId
                lstItem.SubItems.Add(TenentStr)

                If selectUnique = True Then
                    lstItem.Selected = True
                Else
                    If TenantID = rec.tenantId Then
                        lstItem.Selected = True
                    End If

                End If

                list.Items.Add(lstItem)


            Next
            GetCompanyListToDisplay = True

        End If
    End Function

    ''' <summary>
    ''' Returns "" for empty input. A tenant is a candidate when its code starts with the
    ''' upper-cased input or its name contains the input, ignoring case. One candidate returns
    ''' "CODE, Name" directly, whatever andReturnCommaName is. Several open a dialog that
    ''' returns the chosen code, with ", name" added on request. No match or a cancelled dialog
    ''' returns "". For input "de", code "DEF" and name "Demo Ltd" both match, so the dialog is
    ''' shown.
    ''' </summary>
    Public Function SearchForTyedSoFar(TyedSoFar As String, WindowTitle As String, Optional andReturnCommaName As Boolean = False) As String

        'results in a company name.
        SearchForTyedSoFar = ""

        If TyedSoFar = "" Then
        Else

            ' Ensures the tenant list is loaded before it is searched.
            GetCompanyList(False, "")
            Dim frm As New frmDisplayList3Col
            frm.Initialise("Xero", "")
            frm.ListViewBox.Items.Clear()
            Dim itm As ListViewItem
            Dim CompSofar As String = ""
            Dim CompSofarDESC As String = ""
            Dim Count As Int64 = 0
            Dim OnlyCOMP As String = ""
            Dim OnlyCOMP_DESC As String = ""
            Dim OnlyCOMP_CNT As Int64 = 0
            Dim LenTyed As Integer = Len(TyedSoFar)
            Dim ComCompare As String = UCase(TyedSoFar)

            For Each ACC In xeroConnection.jsonDataTennentList
                With ACC
                    If Left(.OLECode, LenTyed) = ComCompare Or InStr(.tenantName, ComCompare, CompareMethod.Text) > 0 Then
                        'Add to list
                        If Count = 0 Then
                            OnlyCOMP = .OLECode
                            OnlyCOMP_DESC = .tenantName
                        End If


                        itm = New ListViewItem
                        itm.Text = .OLECode
                        ' The first candidate is pre-selected in the dialog.
                        If Count = 0 Then itm.Selected = True
                        itm.SubItems.Add(.tenantName)


                        frm.ListViewBox.Items.Add(itm)
                        Count += 1

                    End If
                End With
            Next


            If Count = 1 Then
                'exact match - only one candidate.
                SearchForTyedSoFar = OnlyCOMP & ", " & OnlyCOMP_DESC
            Else
                If Count > 0 Then
                    frm.Text = WindowTitle
                    Dim Ret As DialogResult = frm.ShowDialog()
                    If frm.retOk = True Then
                        SearchForTyedSoFar = frm.ret_Code
                        If andReturnCommaName = True Then
                            SearchForTyedSoFar += ", " & frm.ret_Desc
                        End If

                    End If
                End If
            End If

            frm.Dispose()
            frm = Nothing

        End If


    End Function

    ''' <summary>
    ''' Fetches the tenant list through getTenentID only when jsonDataTennentList is Nothing and
    ''' returns that call's result. When a list is already loaded, even an empty one, it returns
    ''' True without contacting the service.
    ''' </summary>
    Public Function GetCompanyList(reread As Boolean, OLEcode As String) As Boolean
        GetCompanyList = True

        'why not read every time?... setup laods and saves, settings, and often another time.
        If IsNothing(xeroConnection.jsonDataTennentList) = True Then
            Return xeroConnection.getTenentID(OLEcode)
        End If


    End Function



    ''' <summary>
    ''' The shape of one entry in the JSON array from the connections endpoint, with
    ''' JsonProperty mapping its camelCase keys. Id is the connection id used in the DELETE URL,
    ''' and TenantId is the organisation id that FindTenantId matches.
    ''' </summary>
    Public Class TenantInfo
        <JsonProperty("id")>
        Public Property Id As String

        <JsonProperty("authEventId")>
        Public Property AuthEventId As String

        <JsonProperty("tenantId")>
        Public Property TenantId As String

        <JsonProperty("tenantType")>
        Public Property TenantType As String

        <JsonProperty("tenantName")>
        Public Property TenantName As String

        <JsonProperty("createdDateUtc")>
        Public Property CreatedDateUtc As DateTime

        <JsonProperty("updatedDateUtc")>
        Public Property UpdatedDateUtc As DateTime
    End Class



End Class
