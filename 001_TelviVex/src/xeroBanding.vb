Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' Caches branding themes in the code and ID lookups inherited from commonEntity, and serves
''' lookups, searches and validation from them. The themes come either from the local cache or from
''' the BrandingThemes endpoint.
''' </summary>
Public Class xeroBanding
    Inherits commonEntity

    ''' <summary>
    ''' Shape of one theme as deserialised from the response. Name doubles as the lookup code, so
    ''' themes sharing a name collapse onto the first one loaded.
    ''' </summary>
    Public Class BrandingTheme
        Public Property BrandingThemeID As String
        Public Property Name As String
        Public Property Type As String
        Public Property SortOrder As Integer
        Public Property CreatedDateUTC As Date
        Public Property LogoUrl As String
    End Class

    'example JSON ->
    '{"id":"eb0564e5-2921-46ef-b494-7d0f53a1e3e1","status":"OK","providerName":"RenbeRio","dateTimeUTC":"/Date(1504387814857)/","brandingThemes":[{"brandingThemeID":"a8fc789e-07b3-42fc-9fed-6be084a2b793","name":"","type":"INVOICE","sortOrder":0,"createdDateUTC":"/Date(1396140088837)/"}]}

    ' https://api.xero.com/api.xro/2.0/BrandingThemes
    Public Class jsonClass
        ''' <summary>
        ''' Receives the brandingThemes array; Newtonsoft falls back to case-insensitive name
        ''' matching, so the camelCase JSON keys land in these properties.
        ''' </summary>
        Public Property BrandingThemes() As BrandingTheme()
    End Class
    ''' <summary>
    ''' Last deserialised response, kept so the clipboard copy, GetCount and asyncCacheWrite can
    ''' reach the full theme list. Nothing until a load succeeds, and again after ResetAllCache.
    ''' </summary>
    Private jsonData As jsonClass
    ''' <summary>
    ''' Shared by the load and asyncCacheWrite, so a cache write never serialises jsonData while a
    ''' load is replacing it.
    ''' </summary>
    Private lockWhileLoading As New Object

    ''' <summary>
    ''' Drops the base lookups and the raw response, so the next LoadRecsIfNeedBe has to read again.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        jsonData = Nothing
    End Sub
    ''' <summary>
    ''' Codes are theme names rather than numbers, and typed text is also matched against the
    ''' display name.
    ''' </summary>
    Public Sub New()
        objName = "Branding Code"
        jsonEndPoint = "BrandingThemes"
        Search_CodeIsANumber = False
        Search_AllowNameSearch = True
        Search_Col1_width = 160
        Search_Col2_width = 1000 'This open screen makes the OK button disappear
        Search_Col3_width = 0
    End Sub
    ''' <summary>
    ''' Loads if needed, then puts a tab-separated table on the clipboard: a Name/Type header plus
    ''' one row per theme. Any exception, including one raised when jsonData is still Nothing, is
    ''' shown in a message and the method returns False.
    ''' </summary>
    Function copyToClipBoard() As Boolean
        Try
            LoadRecsIfNeedBe()
            Tools.Visual.HourGlass(True)

            Dim sb As New StringBuilder
            sb.AppendLine("Name" & vbTab & "Type")

            For Each rec As BrandingTheme In jsonData.BrandingThemes
                sb.AppendLine(rec.Name & vbTab & rec.Type)
            Next

            Clipboard.Clear()
            Clipboard.SetText(sb.ToString)
            Tools.Visual.HourGlass(False)
            MsgBox("Data is on Clipboard", MsgBoxStyle.Information, ApplicationName)
        Catch ex As Exception
            Tools.Visual.HourGlass(False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
            Return False
        End Try

        ' Runs after the Try as well; the Catch clears the hourglass itself before returning.
        Tools.Visual.HourGlass(False)
        Return True
    End Function
    ''' <summary>
    ''' Reports only what is already loaded and never triggers a load. Returns 0 before the first
    ''' load or when the response had no theme array.
    ''' </summary>
    Public Function GetCount() As Integer
        If IsNothing(jsonData) Then Return 0
        If IsNothing(jsonData.BrandingThemes) Then Return 0
        Return jsonData.BrandingThemes.Count
    End Function
    ''' <summary>
    ''' Returns how many themes this call read, or 0 when the base check says the lookups are
    ''' current. Both lookups are refilled under the lock, from the cache when the base check chose
    ''' it, otherwise from the service. Errors go to DataErrorText instead of being thrown.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        DataErrorText = ""
        Dim recCount As Long = 0
        Dim weAreLoadingFromCache As Boolean = False
        Dim weAreReadingFromTheInternet As Boolean = False
        ' Besides deciding whether to skip, the base check sets weAreLoadingFromCache through
        ' ByRef.
        If ShouldWeSkip_LoadRecsIfNeedBe(forceRefresh, weAreLoadingFromCache) Then Return recCount

        Dim i As Long = 0
        ' Emptied before the read, so a failed or invalid read leaves the lookups empty rather
        ' than stale.
        recListCode.Clear()
        recListID.Clear() 'used by GETRecByID
        Try
            Dim BrandingThemesJSON As String = ""
            SyncLock lockWhileLoading
                If weAreLoadingFromCache Then
                    BrandingThemesJSON = cacheRead()
                Else
                    xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint)
                    ' A failed fetch returns 0 here, and the Finally still closes the status form.
                    If Not xeroOnLine.xeroConnection.getJSON(jsonEndPoint, BrandingThemesJSON) Then Return 0
                    weAreReadingFromTheInternet = True
                End If
                ' Only a response that passes isValidJSONresponse replaces jsonData and clears the
                ' forced-refresh flag.
                If isValidJSONresponse(BrandingThemesJSON) Then
                    jsonData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonClass)(BrandingThemesJSON)
                    For Each rec As BrandingTheme In jsonData.BrandingThemes
                        Dim newRec As New recordClass
                        newRec.id = rec.BrandingThemeID
                        newRec.code = rec.Name
                        ' Display text used by the name search. For example, name "Standard" with
                        ' type "INVOICE" gives "Standard INVOICE".
                        newRec.name = rec.Name & " " & rec.Type
                        newRec.obj = rec
                        ' For a duplicate name or ID the first theme is kept. recCount still
                        ' counts every theme, so it can exceed the lookup sizes.
                        If Not recListCode.ContainsKey(newRec.code) Then recListCode.Add(newRec.code, newRec)
                        If Not recListID.ContainsKey(newRec.id) Then recListID.Add(newRec.id, newRec)
                        recCount = recCount + 1
                    Next
                    forceCacheRefreshOnNextReadFlg = False
                End If

                If weAreReadingFromTheInternet Then
                    ' The read time is stamped and the endpoint queued for later processing only
                    ' after an internet read, never after a cache read.
                    xeroLastReadDateTime = Now()
                    xeroOnLine.asyncAddToListToProcessLater(jsonEndPoint)
                End If
                ' Runs inside the lock, so the base bookkeeping finishes before asyncCacheWrite
                ' can take the lock.
                MyBase.LoadRecsIfNeedBe()
            End SyncLock
            ' Set whenever nothing threw, even if the response failed validation.
            listRead = True
        Catch ex As Exception
            DataErrorText = ex.Message
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
        Return recCount
    End Function
    ''' <summary>
    ''' Serialises jsonData back to indented JSON and passes it to cacheWrite with OLECode. Nothing
    ''' is written when no list is loaded, the theme array is empty, or the text is 20 characters or
    ''' fewer. Exceptions are swallowed.
    ''' </summary>
    Public Function asyncCacheWrite(OLECode As String)
        Try
            SyncLock lockWhileLoading

                If Not IsNothing(jsonData) Then
                    If Not IsNothing(jsonData.BrandingThemes) Then
                        If jsonData.BrandingThemes.Count > 0 Then
                            Dim BrandingThemesJSON As String = Newtonsoft.Json.JsonConvert.SerializeObject(jsonData, Newtonsoft.Json.Formatting.Indented)
                            If BrandingThemesJSON.Length > 20 Then
                                cacheWrite(BrandingThemesJSON, OLECode)
                            End If
                        End If
                    End If
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Loads if needed, then looks the theme up by BrandingThemeID. Returns Nothing for an unknown
    ''' ID.
    ''' </summary>
    Public Function GetRecByID(ID As String) As BrandingTheme
        LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return recListID(ID).obj
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Same as GetRecByID, but the key is the theme name.
    ''' </summary>
    Public Function getRecByCode(code As String) As BrandingTheme
        LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return recListCode(code).obj
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only INVOICE narrows a list, by the theme's Type. The sales case has no body and lets every
    ''' record through.
    ''' </summary>
    Enum branding_FilterType
        all
        INVOICE
        sales
        [Default] = all
    End Enum
    ''' <summary>
    ''' Returns the chosen code, optionally followed by ", " and its name. It returns "" when
    ''' nothing matches, the dialog is cancelled, or nothing was typed and no blank search was
    ''' requested. Choosing refresh in the dialog resets the caches, forces a fresh read and
    ''' searches again.
    ''' </summary>
    Function SearchForTyedSoFarWithFilter(TyedSoFar As String _
                                , Optional brand_Filter As branding_FilterType = xeroBanding.branding_FilterType.all _
                                , Optional andReturnCommaName As Boolean = False _
                                , Optional WindowTitle As String = "" _
                                ) As String

        Dim retStr As String = ""
        If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"
        Dim searchForBlank As Boolean = False
        Dim searchingOnName As Boolean = Search_AllowNameSearch
        ' May set searchForBlank and searchingOnName, and may change TyedSoFar, all through ByRef.
        ShouldDoAFullNameSearch(TyedSoFar, searchForBlank, searchingOnName)
        If TyedSoFar = "" And searchForBlank = False Then Return ""


        Do
            LoadRecsIfNeedBe()
            Using xx As New frmDisplayList3Col
                xx.Initialise("Xero", "Branding")
                xx.ListViewBox.Items.Clear()
                If TyedSoFar <> "" Then
                    Dim s As String = Microsoft.VisualBasic.Left(TyedSoFar, 1)
                    'Is the first charactor a letter?
                    If Asc(s) > 58 And Search_CodeIsANumber Then searchingOnName = True
                End If
                ' If this search is allowed to search by Name as well as code, then do the name search also.
                If Search_AllowNameSearch Then searchingOnName = True
                Dim nm As String = ""
                Dim name As String = ""
                Dim count As Long = 0
                Dim firstCode As String = ""
                Dim TyedSoFarLen As Integer = Len(TyedSoFar)
                Dim tys As String = UCase(TyedSoFar)
                ' Walks recListCode, keyed by theme name. Entries with an empty key are never listed.
                For Each ro In recListCode
                    Dim str As String = ""
                    If ro.Key <> "" Then
                        If Search_BasedOnNameElseDetail Then
                            name = ro.Value.detail
                        Else
                            name = ro.Value.name
                        End If
                        Dim addRecord As Boolean = False
                        If searchForBlank Then
                            addRecord = True
                        Else

                            If searchingOnName Then
                                ' Both sides are upper-cased. A record matches when its code starts
                                ' with the typed text or its name column contains it anywhere, so
                                ' "inv" matches a record named "Standard INVOICE".
                                If Microsoft.VisualBasic.Left(UCase(ro.Key), TyedSoFarLen) = tys Or UCase(name).Contains(tys) Then
                                    addRecord = True
                                End If
                            Else
                                If Microsoft.VisualBasic.Left(UCase(ro.Key), TyedSoFarLen) = tys Then
                                    addRecord = True
                                End If
                            End If
                        End If

                        'Filter : Do we need to filter the list?
                        If addRecord = True And brand_Filter <> branding_FilterType.all Then
                            Select Case brand_Filter
                                Case branding_FilterType.INVOICE
                                    ' Keeps only themes whose Type is exactly "INVOICE".
                                    If Not ro.Value.obj.Type = "INVOICE" Then addRecord = False
                                Case branding_FilterType.sales
                            End Select
                        End If
                        If addRecord = True Then
                            If count = 0 Then
                                firstCode = ro.Key
                            End If
                            Dim xxlvt As New System.Windows.Forms.ListViewItem
                            xxlvt.Text = ro.Key
                            If count = 0 Then xxlvt.Selected = True
                            xxlvt.SubItems.Add(name)
                            xx.ListViewBox.Items.Add(xxlvt)
                            count = count + 1
                        Else
                            ' In prefix-only mode, the first miss after any match ends the loop. This
                            ' relies on recListCode yielding entries in code order.
                            If searchingOnName = False Then
                                If count > 0 Then
                                    'Because the acc list is in account order
                                    'no need to waste further processing the file
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' A single match is returned at once without showing the dialog.
                If count = 1 Then
                    If andReturnCommaName = True Then
                        retStr = firstCode & ", " & getNameByCode(firstCode)
                    Else
                        retStr = firstCode
                    End If
                    Exit Do
                End If
                If count > 0 Then
                    xx.Text = WindowTitle
                    xx.SetColWidth(0, "", Search_Col1_width)
                    xx.SetColWidth(1, "", Search_Col2_width)
                    xx.SetColWidth(2, "", Search_Col3_width)
                    xx.enableRefresh()
                    Dim result As DialogResult
                    result = xx.ShowDialog()
                    ' When the user asked for a refresh, the caches are cleared and the loop reloads
                    ' and rebuilds the list. Otherwise the loop ends, returning "" unless OK was
                    ' pressed.
                    If xx.retRefresh = False Then
                        If xx.retOk = True Then
                            retStr = xx.ret_Code
                            If andReturnCommaName = True Then
                                retStr = retStr & ", " & getNameByCode(retStr)
                            End If
                        End If
                        Exit Do
                    End If
                    ResetAllCache()
                    forceCacheRefreshOnNextRead()
                Else
                    Exit Do
                End If
            End Using
        Loop

        Return retStr
    End Function
    ''' <summary>
    ''' Returns True when code is a loaded theme name that also passes the filter, and sets
    ''' BrandingThemeID. A blank code passes without any load when IgnoreBlank is set.
    ''' </summary>
    Public Function validate(code As String, ByRef BrandingThemeID As String, ByRef DataErrorText As String _
                           , Optional brand_Filter As branding_FilterType = xeroBanding.branding_FilterType.all _
                           , Optional IgnoreBlank As Boolean = False _
                           ) As Boolean

        If IgnoreBlank = True And code = "" Then Return True
        LoadRecsIfNeedBe()
        validate = recListCode.ContainsKey(code)
        If validate = True And brand_Filter <> branding_FilterType.all Then
            Select Case brand_Filter
                Case branding_FilterType.INVOICE
                    If Not recListCode(code).obj.Type = "INVOICE" Then
                        validate = False
                        DataErrorText = "Tax code cannot be used for Expenses."
                    End If
                Case branding_FilterType.sales
            End Select
        End If
        If validate = False Then
            ' Built on every failure, so it replaces any text set by the filter check above.
            DataErrorText = objName & " '" & code & "' is invalid. Refresh the Cache?  Valid codes are:"
            Dim idx As Long = 0
            For Each kvp As KeyValuePair(Of String, recordClass) In recListCode
                If idx > 0 Then DataErrorText = DataErrorText & ", " & kvp.Key Else DataErrorText = DataErrorText & kvp.Key
                idx = idx + 1
                ' idx passes 20 after the 21st key is added, so at most 21 names are listed.
                If idx > 20 Then Exit For
            Next
        Else
            ' Reached only when code is in recListCode, since a missing key always leaves validate
            ' False.
            BrandingThemeID = recListCode(code).obj.BrandingThemeID
        End If


    End Function
End Class
