Imports Newtonsoft.Json

''' <summary>
''' Loads the company's tracking categories from the cache or the service endpoint and indexes the
''' active ones by name and ID. It then answers lookups by 1-based category position: option search
''' through a pick list, validation of an option name, and building the JSON fragment for a chosen
''' option.
''' </summary>
Public Class xeroTrackingCategory
    Inherits commonEntity

    ''' <summary>
    ''' Shape of the endpoint response. asyncCacheWrite serializes the same shape back, so the cache
    ''' file matches what the service returns.
    ''' </summary>
    Public Class jsonClass
        Public Id As String
        Public Status As String
        Public ProviderName As String
        Public DateTimeUTC As String
        Public TrackingCategories() As TrackingCategory
    End Class
    Public Class OptionType
        Public Property TrackingOptionID As String
        Public Property Name As String
        Public Property Status As String
    End Class

    Public Class TrackingCategory
        Public Property Name As String
        Public Property Status As String
        Public Property TrackingCategoryID As String
        Public Property Options As OptionType()
    End Class

    ''' <summary>
    ''' Holds every category from the last load, inactive ones included. Position-based lookups
    ''' therefore count all categories, not only those in recListCode.
    ''' </summary>
    Private jsonData As jsonClass

    ''' <summary>
    ''' Shared by loading and asyncCacheWrite, so the cache is never serialized while a load is
    ''' replacing jsonData.
    ''' </summary>
    Private lockWhileLoading As New Object
    ''' <summary>
    ''' jsonData is dropped as well, so the next lookup has to reload.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        jsonData = Nothing
    End Sub

    ''' <summary>
    ''' Codes here are names rather than numbers. The search list shows only a widened first column.
    ''' </summary>
    Public Sub New()
        objName = "Tracking Category Code"
        jsonEndPoint = "TrackingCategories"
        Search_CodeIsANumber = False
        Search_AllowNameSearch = False
        Search_Col1_width = 1000 'Set Additional width for Name column
        Search_Col2_width = 0 'Hide column
        Search_Col3_width = 0 'Hide column
    End Sub
    ''' <summary>
    ''' Copies one line per active category: its name, a tab, then its option names joined with
    ''' commas. Any exception is shown in a message box and False is returned.
    ''' </summary>
    Public Function copyToClipBoard() As Boolean
        Try

            LoadRecsIfNeedBe()
            Tools.Visual.HourGlass(True)
            Dim sb As New Text.StringBuilder
            sb.AppendLine("Name" & vbTab & "Options")
            For Each k In Me.recListCode
                sb.AppendLine(k.Value.code & vbTab & k.Value.name)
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
        Tools.Visual.HourGlass(False)
        Return True
    End Function

    Public Function GetCount() As Integer
        If IsNothing(jsonData) Then Return 0
        If IsNothing(jsonData.TrackingCategories) Then Return 0
        Return jsonData.TrackingCategories.Count
    End Function

    Public Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        DataErrorText = ""
        Dim cnt As Long = 0
        Dim cacheExists As Boolean = False
        Dim serverReadFlg As Boolean = False
        ' If the base check does not skip, cacheExists decides below whether to read the cache
        ' file or call the service.
        If ShouldWeSkip_LoadRecsIfNeedBe(forceRefresh, cacheExists) Then Return cnt
        Dim TrackingCatNumber As Long = 0
        ' The indexes are cleared before reading, so a failed or invalid read leaves them empty.
        recListCode.Clear()
        recListID.Clear()
        Try
            Dim jsonSt As String = ""
            SyncLock lockWhileLoading
                If cacheExists Then
                    jsonSt = cacheRead()
                Else
                    xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint, "")
                    If Not xeroOnLine.xeroConnection.getJSON(jsonEndPoint, jsonSt, "", "", "") Then
                        ' Returning here still runs Finally, so the status form is closed.
                        Return 0
                    End If
                    serverReadFlg = True
                End If

                ' An invalid response leaves jsonData as it was while both indexes stay empty.
                If isValidJSONresponse(jsonSt) Then
                    jsonData = JsonConvert.DeserializeObject(Of jsonClass)(jsonSt)
                    With jsonData
                        ' Option names of every status are joined per category. For example,
                        ' options "North" and "South" become "North, South", which is stored as
                        ' the record's name.
                        For Each o In .TrackingCategories
                            Dim TrackingOptionsSt As String = ""
                            For Each p In o.Options
                                If TrackingOptionsSt <> "" Then
                                    TrackingOptionsSt = TrackingOptionsSt & ", "
                                End If
                                TrackingOptionsSt = TrackingOptionsSt & p.Name
                            Next

                            ' Only active categories are indexed and counted. A duplicate name or
                            ' ID keeps the first record.
                            If o.Status = "ACTIVE" Then
                                Dim rec As New recordClass
                                rec.id = o.TrackingCategoryID
                                rec.code = o.Name
                                rec.name = TrackingOptionsSt
                                rec.obj = o
                                If Not recListCode.ContainsKey(rec.code) Then
                                    recListCode.Add(rec.code, rec)
                                End If
                                If Not recListID.ContainsKey(rec.id) Then
                                    recListID.Add(rec.id, rec)
                                End If
                                cnt += 1
                            End If

                        Next
                        forceCacheRefreshOnNextReadFlg = False
                    End With
                End If

                ' Only a server read updates the read time and queues the endpoint for later
                ' processing; a cache read does not.
                If serverReadFlg Then
                    xeroLastReadDateTime = Now
                    xeroOnLine.asyncAddToListToProcessLater(jsonEndPoint)
                End If

                MyBase.LoadRecsIfNeedBe()

                listRead = True
            End SyncLock

        Catch ex As Exception
            DataErrorText = ex.Message
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try

        Return cnt
    End Function
    ''' <summary>
    ''' Writes jsonData to the cache under the load lock, and only when at least one category exists
    ''' and the serialized text is longer than 20 characters. Any failure is ignored.
    ''' </summary>
    Public Function asyncCacheWrite(OLECode As String)
        Try
            SyncLock lockWhileLoading
                If Not IsNothing(jsonData) Then
                    If Not IsNothing(jsonData.TrackingCategories) Then
                        If jsonData.TrackingCategories.Count > 0 Then
                            Dim jsonSt As String = JsonConvert.SerializeObject(jsonData, Formatting.Indented)
                            If jsonSt.Length > 20 Then
                                cacheWrite(jsonSt, OLECode)
                            End If
                        End If
                    End If
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Searches the active options of the TrackingNumber-th category, counting from 1 over all
    ''' categories. A single match is returned directly, several matches open a pick list, and no
    ''' match returns "".
    ''' </summary>
    Public Overridable Function SearchForTyedSoFarByTrackingNumber(TyedSoFar As String, TrackingNumber As Long, Optional andReturnCommaName As Boolean = False, Optional WindowTitle As String = "") As String
        Dim retCode As String = ""
        If WindowTitle = "" Then
            WindowTitle = "Search for " & objName & "s"
        End If
        Dim DoAFullNameSearch As Boolean = False
        Dim UseEntireNameForSearch As Boolean = Search_AllowNameSearch
        ShouldDoAFullNameSearch(TyedSoFar, DoAFullNameSearch, UseEntireNameForSearch)

        ' Empty typed text returns nothing unless ShouldDoAFullNameSearch asked for the full list.
        If TyedSoFar = "" And DoAFullNameSearch = False Then Return ""

        Dim frm As frmDisplayList3Col
' The dialog's Refresh button jumps back here to reload and rebuild the list.
nxt:
        LoadRecsIfNeedBe()

        frm = New frmDisplayList3Col
        frm.Initialise("Xero", "Tracking Codes")
        frm.ListViewBox.Items.Clear()

        If TyedSoFar <> "" Then
            Dim firstChar As String = Left(TyedSoFar, 1)
            ' This switch to substring matching needs Search_CodeIsANumber, which is False in this
            ' class, so it does not apply here.
            If Asc(firstChar) > 58 And Search_CodeIsANumber Then
                UseEntireNameForSearch = True
            End If
        End If

        If Search_AllowNameSearch Then
            UseEntireNameForSearch = True
        End If

        Dim code As String = ""
        Dim name As String = ""
        Dim Cnt As Long = 0
        Dim AcctUsing As String = ""
        Dim lenSearch As Integer = Len(TyedSoFar)
        Dim ucaseSearchChars As String = UCase(TyedSoFar)
        Dim TrackingNo As Long = 1
        Dim itm As ListViewItem
        ' For example, TrackingNumber 2 passes over the first category and searches only the
        ' second one's options.
        For Each p In jsonData.TrackingCategories
            If TrackingNo = TrackingNumber Then
                WindowTitle = "Tracking:" & p.Name
                For Each o In p.Options
                    Dim OptionsSt As String = ""
                    If o.Status = "ACTIVE" Then
                        code = o.Name
                        Dim AddThisRecFlg As Boolean = False
                        If DoAFullNameSearch Then
                            AddThisRecFlg = True
                        Else
                            If UseEntireNameForSearch Then
                                ' Both sides are upper-cased, so typed "nor" matches "North".
                                If code.ToUpper.Contains(ucaseSearchChars) Then
                                    AddThisRecFlg = True
                                End If
                            Else
                                If code.ToUpper.StartsWith(ucaseSearchChars) Then
                                    AddThisRecFlg = True
                                End If
                            End If

                        End If
                        If AddThisRecFlg Then
                            If Cnt = 0 Then
                                AcctUsing = o.Name
                            End If
                            itm = New ListViewItem()
                            itm.Text = o.Name
                            If Cnt = 0 Then
                                itm.Selected = True 'select the first
                            End If
                            itm.SubItems.Add(code)
                            frm.ListViewBox.Items.Add(itm)
                            Cnt += 1
                        Else
                            ' In prefix mode the scan stops at the first miss after a match,
                            ' because it expects matching options to sit together in list order.
                            If UseEntireNameForSearch = False Then
                                If Cnt > 0 Then
                                    Exit For 'if less than required search length then get out
                                End If
                            End If
                        End If
                    End If
                Next
                Exit For
            End If
            TrackingNo += 1
        Next
        ' AcctUsing holds the first match, so a single match is returned without showing the form.
        If Cnt = 1 Then 'Automatically return a code if only 1
            If andReturnCommaName Then
                retCode = AcctUsing & ", " & getNameByCode(AcctUsing)
            Else
                retCode = AcctUsing
            End If
        ElseIf Cnt > 0 Then
            frm.Text = WindowTitle
            frm.SetColWidth(0, getTrackingCatName(TrackingNumber), Search_Col1_width)
            frm.SetColWidth(1, "", Search_Col2_width)
            frm.SetColWidth(2, "", Search_Col3_width)

            frm.enableRefresh()

            Select Case frm.ShowDialog()
                Case DialogResult.OK
                Case Else 'cancel
            End Select
            ' Refresh clears the cache, forces a server read next time and repeats the search from
            ' nxt with the same typed text.
            If frm.retRefresh Then
                ResetAllCache()
                forceCacheRefreshOnNextRead()
                frm.Dispose()
                GoTo nxt
            End If

            If frm.retOk Then
                retCode = frm.ret_Code
            End If
        End If

        frm.Dispose()
        frm = Nothing

        Return retCode
    End Function

    ''' <summary>
    ''' Returns True only when code exactly matches, case-sensitively, an active option of the given
    ''' category. Otherwise it fills DataErrorText with guidance. A blank code passes only when
    ''' IgnoreBlank is set.
    ''' </summary>
    Public Function validateAndGetTrackingOptionID(code As String, TrackingNumber As Long, ByRef DataErrorText As String, Optional IgnoreBlank As Boolean = False) As Boolean
        If IgnoreBlank And code = "" Then Return True
        LoadRecsIfNeedBe()

        Dim TrackingNo As Long = 1
        For Each p In jsonData.TrackingCategories
            If TrackingNo = TrackingNumber Then
                For Each o In p.Options
                    Dim OptionsSt As String = ""
                    If o.Status = "ACTIVE" Then
                        If o.Name = code Then
                            Return True
                        End If
                    End If
                Next
                Exit For
            End If
            TrackingNo += 1
        Next
        DataErrorText = "Invalid Tracking value '" & code & "' for " & getTrackingCatName(TrackingNumber) & vbCrLf & vbCrLf &
            "Refresh the Cache?  Within cell, type space, or start of value, and then press TAB to search for values."
        Return False
    End Function

    ''' <summary>
    ''' Builds the request fragment for an active option by joining strings. For example, category
    ''' "Region" with option "North" gives {"TrackingCategoryID": "&lt;id&gt;","Name": "Region",
    ''' "Option" : "North"}.
    ''' </summary>
    Public Function getJSON(code As String, TrackingNumber As Long) As String
        LoadRecsIfNeedBe()

        Dim TrackingNo As Long = 1
        For Each p In jsonData.TrackingCategories
            If TrackingNo = TrackingNumber Then
                For Each o In p.Options
                    Dim OptionsSt As String = ""
                    If o.Status = "ACTIVE" Then
                        If o.Name = code Then
                            Return "{""TrackingCategoryID"": """ & p.TrackingCategoryID & """,""Name"": """ & p.Name & """, ""Option"" : """ & code & """}"
                        End If
                    End If
                Next
                Exit For
            End If
            TrackingNo += 1
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reloads if needed and sets retCatID and retCatName from the category at the 1-based
    ''' position; it always returns False.
    ''' </summary>
    Public Function getTrackingCatNameAndID(TrackingNumber As Long, retCatName As String, retCatID As String) As Boolean
        LoadRecsIfNeedBe()
        retCatID = ""
        retCatName = ""

        Dim trackingNumCnt As Long = 1

        With Me.jsonData
            For Each o In .TrackingCategories
                If trackingNumCnt = TrackingNumber Then
                    retCatID = o.TrackingCategoryID
                    retCatName = o.Name
                    Exit For
                End If
                trackingNumCnt += 1
            Next
        End With

        Return False
    End Function
    ''' <summary>
    ''' Returns the name of the TrackingNumber-th category. A position past the last category
    ''' returns the placeholder text.
    ''' </summary>
    Public Function getTrackingCatName(TrackingNumber As Long) As String
        LoadRecsIfNeedBe()

        Dim trackingNumCnt As Long = 1

        With Me.jsonData
            For Each o In .TrackingCategories
                If trackingNumCnt = TrackingNumber Then
                    Return o.Name
                End If
                trackingNumCnt += 1
            Next
        End With

        Return "NO TRACKING CATGEGORY" 'default to this as we use it in a line header #1            Name
    End Function

End Class
