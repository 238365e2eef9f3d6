''' <summary>
''' Wraps the contact groups endpoint. LoadRecsIfNeedBe fills jsonData and both record indexes.
''' copyToClipBoard and GetCount read what it loaded. asyncCacheWrite serialises jsonData back to
''' the cache, and it shares lockWhileLoading with loading.
''' </summary>
Public Class xeroContactGroup
    Inherits commonEntity

    'https://developer.xero.com/documentation/api/contactgroups

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        jsonData = Nothing
    End Sub

    ''' <summary>
    ''' Holds the last deserialised response, so the cache is rebuilt from parsed data rather than
    ''' from the raw text.
    ''' </summary>
    Private jsonData As xeroContactGroup.jsonClass
    ''' <summary>
    ''' Keeps a load and a cache write apart, so jsonData is never serialised while it is being
    ''' replaced.
    ''' </summary>
    Private lockWhileLoading As Object = New Object

    Public Class jsonClass
        Public Id As String
        Public Status As String
        Public ProviderName As String
        Public DateTimeUTC As String
        Public ContactGroups() As ContactGroup
    End Class

    Public Class ContactGroup
        Public Property ContactGroupID As String
        Public Property Name As String
        Public Property Status As String
    End Class

    Public Sub New()
        objName = "Contact Group Code"
        ' Passed both to getJSON and to the asynchronous refresh queue.
        jsonEndPoint = "ContactGroups"

        Search_CodeIsANumber = False
        Search_AllowNameSearch = True
        Search_Col1_width = 160
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    Public Function copyToClipBoard() As Boolean
        'Write details from recList to Clipboard

        Dim copied As Boolean = True

        Try

            ' If the service read fails, both indexes are left empty and only the header line is
            ' copied.
            LoadRecsIfNeedBe()

            Tools.Visual.HourGlass(True)

            Dim ToClipboard As New Text.StringBuilder

            ToClipboard.AppendLine("Name")

            ' Walks the name index, so groups sharing a name are copied once.
            For Each item In recListCode
                With item.Value
                    ToClipboard.AppendLine(.name)
                End With
            Next

            Clipboard.Clear()
            Clipboard.SetText(ToClipboard.ToString())

            Tools.Visual.HourGlass(False)

            MsgBox("Data is on Clipboard", vbInformation, ApplicationName)

        Catch ex As Exception
            copied = False
            Tools.Visual.HourGlass(False)
            MsgBox(ex.Message, vbExclamation, ApplicationName)
        End Try

        ' Repeated outside Try so the cursor is restored even when an exception skipped the
        ' earlier call.
        Tools.Visual.HourGlass(False)

        ' False is returned when the copy did not work.
        Return copied
    End Function

    Public Function GetCount() As Integer
        If IsNothing(jsonData) = True Then
            Return 0
        ElseIf IsNothing(jsonData.ContactGroups) = True Then
            Return 0
        Else
            Return jsonData.ContactGroups.Count
        End If
    End Function

    Public Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        DataErrorText = ""

        Dim RecsRead As Long = 0
        Dim haveCacheData As Boolean = False
        Dim haveReadCacheData As Boolean = False


        ' Whatever haveCacheData holds after this call decides between reading the cache and
        ' calling the service.
        If ShouldWeSkip_LoadRecsIfNeedBe(forceRefresh, haveCacheData) = True Then Return RecsRead

        Dim PageNo As Long = 0

        'clear this list
        recListCode.Clear()
        recListID.Clear()

        Try
            '——————————————————————
            Dim jsonResponse As String = ""

            SyncLock lockWhileLoading
                If haveCacheData = True Then
                    jsonResponse = cacheRead()
                Else
                    xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint)
                    ' Returning inside SyncLock still releases the lock, and Finally still closes
                    ' the status form.
                    If xeroOnLine.xeroConnection.getJSON(jsonEndPoint, jsonResponse) = False Then
                        Return 0
                    End If
                    ' Despite its name, this flag marks a fresh service read, which sets the
                    ' timestamp and queues the endpoint below.
                    haveReadCacheData = True
                End If

                If isValidJSONresponse(jsonResponse) = True Then
                    'json successfully read from Xero and returned valid json data
                    jsonData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of xeroContactGroup.jsonClass)(jsonResponse)

                    ' A response without ContactGroups makes this loop throw, and Catch keeps the
                    ' message.
                    For Each grp As ContactGroup In jsonData.ContactGroups


                        Dim r As New recordClass

                        r.id = grp.ContactGroupID
                        ' The name serves as the code, so a search by code is a search by name.
                        r.code = grp.Name
                        r.name = grp.Name

                        r.obj = grp

                        ' The first record wins for a repeated name or ID, but RecsRead counts
                        ' every group; for example, two groups named Staff give RecsRead 2 and one
                        ' entry in recListCode.
                        If recListCode.ContainsKey(r.code) = False Then
                            recListCode.Add(r.code, r)
                        End If

                        If recListID.ContainsKey(r.id) = False Then
                            recListID.Add(r.id, r)
                        End If

                        RecsRead += 1
                    Next

                    ' Cleared only after a valid response.
                    forceCacheRefreshOnNextReadFlg = False
                End If

                If haveReadCacheData = True Then
                    'Set the most recent file time to right now
                    'as we've just read it...
                    xeroLastReadDateTime = Now

                    'inform the asynch process that's keeping the cache up to date
                    'an update wes performed internally
                    xeroOnLine.asyncAddToListToProcessLater(jsonEndPoint)
                End If


                'it's possible 0 reccords have been returned - it doesn't matter
                MyBase.LoadRecsIfNeedBe()
                ' Set even when the response was invalid and nothing was added.
                listRead = True
            End SyncLock


        Catch ex As Exception
            ' Not rethrown: callers get the count read so far and must check DataErrorText.
            DataErrorText = ex.Message
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try


        Return RecsRead
    End Function

    Public Function asyncCacheWrite(OLECode As String)
        Try

            SyncLock lockWhileLoading
                ' Before any load, jsonData is Nothing, so the exception is swallowed and nothing
                ' is written; an empty group list is never cached.
                If jsonData.ContactGroups.Count > 0 Then
                    Dim jsonResp As String
                    jsonResp = Newtonsoft.Json.JsonConvert.SerializeObject(jsonData, Newtonsoft.Json.Formatting.Indented)
                    If jsonResp.Length > 20 Then
                        cacheWrite(jsonResp, OLECode)
                    End If

                End If
            End SyncLock

        Catch ex As Exception

        End Try
    End Function

End Class
