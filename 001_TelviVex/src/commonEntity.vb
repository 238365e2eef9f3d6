Public Class commonEntity
    ''' <summary>
    ''' Keyed by record code. Validation, the code-to-name lookups and the type-ahead search all
    ''' index or enumerate this dictionary.
    ''' </summary>
    Public recListCode As New Dictionary(Of String, recordClass)
    ''' <summary>
    ''' Keyed by record id. Only the id-based getters read it, and cacheWrite stores the larger of
    ''' the two dictionary counts.
    ''' </summary>
    Public recListID As New Dictionary(Of String, recordClass)


    Public Class recordClass
        Public id As String = ""
        Public name As String = ""
        Public code As String = ""
        Public detail As String = ""
        Public obj As Object = Nothing
    End Class

    ''' <summary>
    ''' ResetAllCache sets it back to False. While it is False, ShouldWeSkip_LoadRecsIfNeedBe never
    ''' reports a skip.
    ''' </summary>
    Friend listRead As Boolean = False
    Friend jsonEndPoint As String = ""
    ''' <summary>
    ''' When this is set, typed text whose first character code is above 58 turns on name or detail
    ''' matching in SearchForTyedSoFar.
    ''' </summary>
    Friend Search_CodeIsANumber As Boolean = False
    Public Search_AllowNameSearch As Boolean = False

    Friend objName As String = ""
    Friend asyncStatus As String = ""
    Friend asyncStatusDone As Boolean = False
    Private cacheUpdateAgeInSeconds As Long = -99
    Friend Search_Col1_width As Long = 1000
    Friend Search_Col2_width As Long = 7000
    Friend Search_Col3_width As Long = 1000
    ''' <summary>
    ''' True makes the search show and match detail; False makes it show and match name.
    ''' </summary>
    Friend Search_BasedOnNameElseDetail As Boolean = True
    ''' <summary>
    ''' Set by forceCacheRefreshOnNextRead. While it is True, both skip checks return False, and
    ''' cacheShouldDoAReadFromCache clears it the next time it runs.
    ''' </summary>
    Friend forceCacheRefreshOnNextReadFlg As Boolean = False

    ''' <summary>
    ''' Typing exactly this, or exactly LookupSearchAllCode2, lists every record. When it appears
    ''' inside longer text, it is stripped out and name matching is switched on.
    ''' </summary>
    Public LookupSearchAllCode = "$"
    Public LookupSearchAllCode2 = " "
    Public xeroLastReadDateTime As Date = DateSerial(1900, 1, 1)


    ''' <summary>
    ''' The base loads nothing and returns 0. Its only effect is to stamp the just-called timestamp
    ''' used by ShouldWeSkip_LoadRecsIfNeedBe_CauseJustBeenCalled. Every lookup below calls this
    ''' first, so overrides decide when the dictionaries get filled.
    ''' </summary>
    Public Overridable Function LoadRecsIfNeedBe(Optional ByVal forceRefresh As Boolean = False) As Long
        Dim retVal As Long = 0

        ShouldWeSkip_LoadRecsIfNeedBe_CauseJustBeenCalled()

        Return retVal
    End Function


    ''' <summary>
    ''' Clearing listRead means the next ShouldWeSkip_LoadRecsIfNeedBe call cannot report a skip.
    ''' The cache file and the force flag are left as they are.
    ''' </summary>
    Public Overridable Sub ResetAllCache()
        listRead = False
        recListCode.Clear()
        recListID.Clear()
        asyncStatus = ""
    End Sub

    ''' <summary>
    ''' With IgnoreBlank, a blank code passes before any load is attempted. On failure,
    ''' DataErrorText lists at most 21 valid codes in enumeration order: n reaches 21 after the 21st
    ''' key is appended, and the loop exits.
    ''' </summary>
    Public Function validate(code As String, ByRef DataErrorText As String, Optional ByVal IgnoreBlank As Boolean = False) As Boolean
        If IgnoreBlank = True And code = "" Then
            Return True
        End If

        LoadRecsIfNeedBe(False)

        validate = recListCode.ContainsKey(code)
        If validate = False Then
            DataErrorText = objName & " '" & code & "' is invalid. Refresh the Cache?  Valid codes are:"
            Dim n As Long = 0
            For Each pair As KeyValuePair(Of String, recordClass) In recListCode
                If n > 0 Then
                    DataErrorText = DataErrorText & ", " & pair.Key
                Else
                    DataErrorText = DataErrorText & pair.Key
                End If
                n = n + 1
                If n > 20 Then
                    Exit For
                End If
            Next
            DataErrorText = DataErrorText & vbCrLf & vbCrLf & "Within cell, type space, or start of value, and then press TAB to search for values."
        End If
    End Function

    ''' <summary>
    ''' Returns "" for an id that is not in recListID.
    ''' </summary>
    Public Function GetCodebyID(ID) As String
        GetCodebyID = ""

        LoadRecsIfNeedBe(False)

        If recListID.ContainsKey(ID) Then
            GetCodebyID = recListID(ID).code
        End If

    End Function
    Public Function GetNameByID(ID) As String
        GetNameByID = ""

        LoadRecsIfNeedBe(False)

        If recListID.ContainsKey(ID) Then
            GetNameByID = recListID(ID).name
        End If

    End Function
    Public Function getNameByCode(code As String) As String
        getNameByCode = ""

        LoadRecsIfNeedBe(False)

        If recListCode.ContainsKey(code) Then
            getNameByCode = recListCode(code).name
        End If

    End Function
    ''' <summary>
    ''' Unknown ids give "#INVALID", or "" when InvalidasBlank is set. Known ids give "code, name",
    ''' the same form SearchForTyedSoFar returns with andReturnCommaName.
    ''' </summary>
    Public Overridable Function GetCodeAndNameByID(ID As String, Optional ByVal InvalidasBlank As Boolean = False) As String

        LoadRecsIfNeedBe(False)

        If InvalidasBlank Then
            GetCodeAndNameByID = ""
        Else
            GetCodeAndNameByID = "#INVALID"
        End If

        If recListID.ContainsKey(ID) Then
            With recListID(ID)
                GetCodeAndNameByID = .code & ", " & .name
            End With
        End If

    End Function

    ''' <summary>
    ''' Scans recListCode in order, so with duplicate names the first one enumerated wins. A blank
    ''' name returns "" without loading.
    ''' </summary>
    Public Function GetIDByName(Name As String) As String

        If Name = "" Then
            GetIDByName = ""
            Exit Function
        End If
        LoadRecsIfNeedBe(False)

        GetIDByName = ""
        For Each elx As KeyValuePair(Of String, recordClass) In recListCode
            If elx.Value.name = Name Then
                GetIDByName = elx.Value.id
                Exit For
            End If
        Next

    End Function
    ''' <summary>
    ''' The result is a String, so the 0 assigned for a blank or unknown code comes back as "0"
    ''' rather than "".
    ''' </summary>
    Public Function GetIDByCode(Code As String) As String

        If Code = "" Then
            GetIDByCode = 0
            Exit Function
        End If
        LoadRecsIfNeedBe(False)

        If recListCode.ContainsKey(Code) Then
            GetIDByCode = recListCode(Code).id
        Else
            GetIDByCode = 0
        End If


    End Function
    ''' <summary>
    ''' Returns "" when nothing matches or the dialog is cancelled. With exactly one match it
    ''' returns at once without a dialog; otherwise it shows the pick list. Pressing refresh in the
    ''' list clears the cache and runs the loop again, reloading and re-filtering with the same
    ''' text.
    ''' </summary>
    Public Overridable Function SearchForTyedSoFar(TyedSoFar As String, Optional ByVal andReturnCommaName As Boolean = False, Optional ByVal WindowTitle As String = "") As String
        Dim retval = ""

        If WindowTitle = "" Then
            WindowTitle = "Search for " & objName & "s"
        End If

        Dim IncludeAll = False
        Dim doNameSearch = Search_AllowNameSearch
        ' Normalises TyedSoFar in place and may turn on IncludeAll or name matching, so it must
        ' run before the empty-text check.
        Call ShouldDoAFullNameSearch(TyedSoFar, IncludeAll, doNameSearch)
        If TyedSoFar = "" And IncludeAll = False Then
            Return retval
        End If


        Do
            LoadRecsIfNeedBe(False)

            Using fx As New frmDisplayList3Col
                Call fx.Initialise("Xero", "")
                fx.ListViewBox.Items.Clear()

                Dim lstItem As ListViewItem

                If TyedSoFar <> "" Then
                    Dim FirstLetter = Left(TyedSoFar, 1)
                    If Asc(FirstLetter) > 58 And Search_CodeIsANumber Then
                        doNameSearch = True
                    End If
                End If

                ' This runs inside the loop, so once name search is allowed the first-character check
                ' above has no effect.
                If Search_AllowNameSearch = True Then doNameSearch = True

                Dim nameStr As String = ""
                Dim DispStr As String = ""
                Dim count As Long = 0
                Dim retCode As String = ""

                ' Key matching is a case-insensitive prefix test. For example, "ab" gives len1 = 2 and
                ' SearchF = "AB", so key "Abc" matches because Left("ABC", 2) = "AB".
                Dim len1 As Integer = Len(TyedSoFar)
                Dim SearchF = UCase(TyedSoFar)
                For Each el As KeyValuePair(Of String, recordClass) In recListCode
                    Dim SearchAgainst = ""
                    If el.Key <> "" Then
                        If Search_BasedOnNameElseDetail Then
                            DispStr = el.Value.detail
                        Else
                            DispStr = el.Value.name
                        End If

                        Dim inclThisOne As Boolean = False
                        If IncludeAll = True Then
                            inclThisOne = True
                        Else
                            If doNameSearch Then
                                ' In name mode a record also qualifies when its displayed text
                                ' contains the typed text anywhere, not just at the start.
                                If Left(UCase(el.Key), len1) = SearchF Or UCase(DispStr).Contains(SearchF) Then
                                    inclThisOne = True
                                End If
                            Else
                                If Left(UCase(el.Key), len1) = SearchF Then
                                    inclThisOne = True
                                End If
                            End If
                        End If

                        If inclThisOne = True Then
                            ' The first match is preselected in the list and also kept as retCode for
                            ' the single-match return.
                            If count = 0 Then retCode = el.Key
                            lstItem = New ListViewItem
                            lstItem.Text = el.Key
                            If count = 0 Then lstItem.Selected = True
                            lstItem.SubItems.Add(DispStr)
                            fx.ListViewBox.Items.Add(lstItem)
                            count = count + 1
                        Else
                            ' This early exit assumes matching keys are enumerated next to each other.
                            If doNameSearch = False Then  '...if we haven't found it, and we are only searching for codes, 
                                '               then as the codes are sorted alphabetically, we don't need to continue...
                                If count > 0 Then
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                If count = 1 Then
                    If andReturnCommaName Then
                        retval = retCode & ", " & getNameByCode(retCode)
                    Else
                        retval = retCode
                    End If
                    Exit Do
                ElseIf count > 0 Then
                    fx.Text = WindowTitle
                    fx.SetColWidth(0, "", Search_Col1_width)
                    fx.SetColWidth(1, "", Search_Col2_width)
                    fx.SetColWidth(2, "", Search_Col3_width)
                    fx.enableRefresh()
                    Dim dr = fx.ShowDialog()
                    ' After a refresh the loop continues instead of exiting, so the next pass calls
                    ' LoadRecsIfNeedBe on emptied dictionaries.
                    If fx.retRefresh = True Then
                        ResetAllCache()
                    Else
                        If fx.retOk Then
                            retval = fx.ret_Code
                            If andReturnCommaName Then
                                retval = retval & ", " & getNameByCode(retval)
                            End If
                        End If
                        Exit Do
                    End If
                Else
                    Exit Do
                End If

            End Using
        Loop

        Return retval
    End Function

    ''' <summary>
    ''' Examples: "$" or " " alone sets IncludeAll, because that test runs before any trimming. "ab
    ''' " loses its trailing space. "a$b" becomes "ab" with name search on, and " ab" becomes "ab"
    ''' with name search on. Text containing a comma is first cut down by ExtractCode with a comma
    ''' delimiter.
    ''' </summary>
    Public Sub ShouldDoAFullNameSearch(ByRef TyedSoFar As String, ByRef IncludeAll As Boolean, ByRef DoNameSearch As Boolean)
        If InStr(TyedSoFar, ",", CompareMethod.Text) > 0 Then
            TyedSoFar = globals.Tools.Text.ExtractCode(TyedSoFar, False, ",")
        End If

        If TyedSoFar = LookupSearchAllCode Or TyedSoFar = LookupSearchAllCode2 Then
            IncludeAll = True
        End If
        If Right(TyedSoFar, 1) = " " Then
            TyedSoFar = Left(TyedSoFar, Len(TyedSoFar) - 1)
        End If
        If InStr(TyedSoFar, LookupSearchAllCode, CompareMethod.Text) > 0 Then
            TyedSoFar = TyedSoFar.Replace(LookupSearchAllCode, "")
            DoNameSearch = True
        End If
        If Left(TyedSoFar, 1) = LookupSearchAllCode2 Then
            TyedSoFar = Right(TyedSoFar, Len(TyedSoFar) - 1)
            DoNameSearch = True
        End If
    End Sub

    Friend Function cacheRead() As String
        cacheRead = ""
        ' ReadFileToText fills the result by reference from the current company's cache file for
        ' this endpoint.
        Call globals.Tools.file.ReadFileToText(cacheGetCacheFilename, cacheRead)
    End Function
    ''' <summary>
    ''' Writes to the file for the given OLECode, or the current company when it is blank, and
    ''' creates the company's cache settings if they are missing. It then stamps the endpoint's
    ''' record with Now and the larger dictionary count, and marks the settings dirty. When there is
    ''' no record for jsonEndPoint, only the file is written.
    ''' </summary>
    Friend Sub cacheWrite(json As String, Optional ByVal OLECode As String = "")
        Call globals.Tools.file.WriteTextToFile(cacheGetCacheFilename(OLECode), json, -1, -1)
        If IsNothing(globals.xeroOnLine.curDB.cacheSettings) Then
            globals.xeroOnLine.curDB.cacheSettings = New cacheSettingsCompanyClass(OLECode)
        End If
        Dim rec = globals.xeroOnLine.curDB.cacheSettings.getRec(jsonEndPoint)
        If Not IsNothing(rec) Then
            Dim newCount As Long = recListID.Count
            If recListCode.Count > newCount Then
                newCount = recListCode.Count
            End If
            rec.count = newCount
            rec.LastUpdated = Now
            globals.xeroOnLine.curDB.cacheSettings.setDirty()
        End If
    End Sub
    ''' <summary>
    ''' The file name is cacheFolder\&lt;company&gt;_&lt;endpoint&gt;.json, with slashes in the
    ''' endpoint turned into underscores. For example, endpoint "a/b" with code "X1" gives
    ''' X1_a_b.json.
    ''' </summary>
    Friend Function cacheGetCacheFilename(Optional ByVal OLECode As String = "") As String
        If OLECode <> "" Then
            cacheGetCacheFilename = globals.cacheFolder & "\" & OLECode & "_" & jsonEndPoint.Replace("/", "_") & ".json"
        Else
            cacheGetCacheFilename = globals.cacheFolder & "\" & globals.current_OLECode & "_" & jsonEndPoint.Replace("/", "_") & ".json"
        End If
    End Function
    ''' <summary>
    ''' True means the caller can skip loading; readfromCache says whether to take data from the
    ''' cache file. A forced refresh never skips and bypasses the file, a call within nine seconds
    ''' of the last one skips, and a setting of -1 means read from the file. Otherwise, with a
    ''' setting of 3600, an update 600 s ago reads from the file and skips, while one 4000 s ago
    ''' reloads.
    ''' </summary>
    Public Function ShouldWeSkip_LoadRecsIfNeedBe(ByVal forceRefresh As Boolean, ByRef readfromCache As Boolean) As Boolean
        Dim retval As Boolean = False

        If forceRefresh Or forceCacheRefreshOnNextReadFlg = True Then
            readfromCache = False
            Return False
        End If

        If ShouldWeSkip_LoadRecsIfNeedBe_CauseJustBeenCalled() And listRead Then
            Return True
        End If

        Dim cacheRefreshDesired = globals.xeroOnLine.cacheSettingsALL.getcacheRefreshSecs(jsonEndPoint)

        If cacheRefreshDesired = -1 Then
            readfromCache = True
        Else

            Try
                If IsNothing(globals.xeroOnLine.curDB.cacheSettings) Then
                    readfromCache = False
                    retval = False
                ElseIf DateDiff(DateInterval.Second, globals.xeroOnLine.curDB.cacheSettings.getLastUpdated(jsonEndPoint), Now) < cacheRefreshDesired Then
                    readfromCache = True
                    retval = True
                Else
                    readfromCache = False
                    retval = False
                End If
            Catch ex As Exception
                globals.DataErrorText = "Could not access cache folder " & globals.cacheFolder
            End Try
        End If

        If listRead = False Then
            Return False
        Else
            Return retval
        End If


    End Function

    ''' <summary>
    ''' Each call overwrites the stored time, so calls spaced under nine seconds apart keep
    ''' returning True indefinitely. The Static local is per instance and starts at a fixed past
    ''' date, so the first call returns False.
    ''' </summary>
    Public Function ShouldWeSkip_LoadRecsIfNeedBe_CauseJustBeenCalled() As Boolean
        Dim n As Long

        If forceCacheRefreshOnNextReadFlg = True Then
            Return False
        End If
        Static Last_ShouldWeSkip_LoadRecsIfNeedBe As Date = DateSerial(2020, 1, 1)


        n = DateDiff(DateInterval.Second, Last_ShouldWeSkip_LoadRecsIfNeedBe, Now)
        Last_ShouldWeSkip_LoadRecsIfNeedBe = Now
        Return n < 9


    End Function

    Public Sub forceCacheRefreshOnNextRead()
        forceCacheRefreshOnNextReadFlg = True
    End Sub

    ''' <summary>
    ''' When the force flag is set, returns True once and clears the flag. Otherwise returns True
    ''' only when the cache file exists and either the setting is -1 or the last update is older
    ''' than the setting. A missing file or a settings error returns False.
    ''' </summary>
    Friend Function cacheShouldDoAReadFromCache() As Boolean
        Dim cacheRefreshDesired As Long

        If forceCacheRefreshOnNextReadFlg = True Then
            forceCacheRefreshOnNextReadFlg = False
            Return True
        End If


        cacheRefreshDesired = globals.xeroOnLine.cacheSettingsALL.getcacheRefreshSecs(jsonEndPoint)
        If cacheDoesFileExist() Then
            If cacheRefreshDesired = -1 Then
                Return True
            End If
            Try
                If DateDiff(DateInterval.Second, globals.xeroOnLine.curDB.cacheSettings.getLastUpdated(jsonEndPoint), Now) > cacheRefreshDesired Then
                    Return True
                End If
            Catch ex As Exception
                globals.DataErrorText = "Could not access cache folder " & globals.cacheFolder
            End Try
        End If
        Return False

    End Function


    Friend Function cacheDoesFileExist() As Boolean
        Return My.Computer.FileSystem.FileExists(cacheGetCacheFilename)
    End Function
    Friend Sub cacheClear()
        If cacheDoesFileExist() Then
            My.Computer.FileSystem.DeleteFile(cacheGetCacheFilename)
        End If
    End Sub
    ''' <summary>
    ''' Always True, so every caller that asks will write the cache.
    ''' </summary>
    Friend Function ShouldDoAWriteToCache() As Boolean
        Return True
    End Function

End Class
