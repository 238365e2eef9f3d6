Imports Newtonsoft.Json
Imports System.Text

''' <summary>
''' Wraps the currency list of the accounting service: the raw response sits in jsonData, and a
''' code-keyed dictionary inherited from commonEntity serves the lookups.
''' </summary>
Public Class xeroCurrency
    Inherits commonEntity

    ''' <summary>
    ''' Holds the last deserialized response. It is Nothing until a load succeeds or after
    ''' ResetAllCache, and both the clipboard export and the cache write read from it.
    ''' </summary>
    Private jsonData As jsonClass
    ''' <summary>
    ''' Loading and cache writing both lock on this object, so asyncCacheWrite never serializes
    ''' jsonData while a load is replacing it.
    ''' </summary>
    Private lockWhileLoading As New Object

    ''' <summary>
    ''' Builds tab-separated text with a header row and one row per currency, in response order. Any
    ''' exception is shown in a message box and the function returns False. The hourglass is cleared
    ''' in every case, and the function returns True on success.
    ''' </summary>
    Public Function copyToClipBoard() As Boolean
        Dim sb As StringBuilder
        Dim line As Currency
        Try
            LoadRecsIfNeedBe()
            Tools.Visual.HourGlass(True)

            sb = New StringBuilder
            sb.AppendLine("Code" & vbTab & "Description")

            For Each line In jsonData.Currencies
                sb.AppendLine(line.Code & vbTab & line.Description)

            Next

            ' The clipboard is cleared before the new text is placed on it.
            System.Windows.Forms.Clipboard.Clear()
            System.Windows.Forms.Clipboard.SetText(sb.ToString)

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

    Public Sub New()
        objName = "Currency"
        jsonEndPoint = "Currencies"
        Search_CodeIsANumber = False
        Search_AllowNameSearch = True
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0

    End Sub

    ''' <summary>
    ''' Also drops jsonData, so GetCount returns 0 until the next load.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        jsonData = Nothing
    End Sub

    ''' <summary>
    ''' Counts the raw list without triggering a load, so duplicate codes that recListCode skipped
    ''' are still counted here.
    ''' </summary>
    Public Function GetCount() As Integer
        If jsonData Is Nothing Then
            Return 0
        Else
            If jsonData.Currencies Is Nothing Then
                Return 0
            Else
                Return jsonData.Currencies.Count
            End If
        End If
    End Function

    ''' <summary>
    ''' ShouldWeSkip_LoadRecsIfNeedBe decides whether to skip the load and whether to read from the
    ''' cache or the API. The lists are then rebuilt from scratch. The method returns 0 when the
    ''' load is skipped or the API call fails, and otherwise returns the number of currencies read.
    ''' Errors end up in dataErrorText.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        Dim jsonText As String

        Dim RecordCount As Long = 0
        Dim useCache As Boolean = False
        Dim readFromAPIflg As Boolean = False
        Dim record As recordClass
        Dim rec As Currency

        dataErrorText = ""

        If ShouldWeSkip_LoadRecsIfNeedBe(forceRefresh, useCache) = True Then
            Return 0
        End If

        Dim TotalRead As Long = 0

        ' recListID stays empty because currency records carry no id.
        recListCode.Clear()
        recListID.Clear()

        Try

            'read from disk or web or cache

            Try
                jsonText = ""

                SyncLock lockWhileLoading

                    If useCache = True Then
                        jsonText = cacheRead()
                    Else
                        xeroOnLine.visualFeedback.frmStatusShow("Reading " & Me.jsonEndPoint, "")
                        If xeroOnLine.xeroConnection.getJSON(Me.jsonEndPoint, jsonText, "", "", "") = False Then
                            ' Returning here still runs the Finally, which closes the status form,
                            ' but the lists remain cleared.
                            Return 0
                        End If
                        readFromAPIflg = True
                    End If

                    ' If the text is not a valid response, jsonData keeps its previous value and
                    ' the lists stay empty, yet base processing still runs and listRead is still
                    ' set.
                    If isValidJSONresponse(jsonText) = True Then
                        jsonData = JsonConvert.DeserializeObject(Of jsonClass)(jsonText)

                        For Each rec In jsonData.Currencies
                            record = New recordClass
                            record.id = ""
                            record.code = rec.Code
                            record.name = rec.Description

                            ' The first entry for a code wins. For example, two "USD" entries give
                            ' one dictionary key but a RecordCount of 2.
                            If recListCode.ContainsKey(record.code) = False Then
                                recListCode.Add(record.code, record)
                            End If


                            RecordCount += 1

                        Next

                        forceCacheRefreshOnNextReadFlg = False
                        ' Only a fresh API read updates the last-read time and queues the endpoint
                        ' for later processing.
                        If readFromAPIflg = True Then
                            xeroLastReadDateTime = Now
                            xeroOnLine.asyncAddToListToProcessLater(Me.jsonEndPoint)
                        End If

                    End If

                    MyBase.LoadRecsIfNeedBe() 'processing ok
                    listRead = True

                End SyncLock

            Catch ex As Exception
                dataErrorText = ex.Message
            End Try
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try

        Return RecordCount

    End Function

    ''' <summary>
    ''' Serializes the whole response and writes it to the cache only when there is at least one
    ''' currency and the text is longer than 20 characters. Exceptions are swallowed.
    ''' </summary>
    Public Function asyncCacheWrite(OLECode As String)
        Try
            SyncLock lockWhileLoading
                If IsNothing(jsonData) = False Then
                    If IsNothing(jsonData.Currencies) = False Then

                        If jsonData.Currencies.Count > 0 Then
                            Dim str As String
                            str = JsonConvert.SerializeObject(jsonData, Formatting.Indented)
                            If str.Length > 20 Then
                                cacheWrite(str, OLECode)
                            End If
                        End If

                    End If
                End If
            End SyncLock
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' For a known code such as "EUR" this returns "EUR, " followed by its description. It returns
    ''' "" for an unknown code, and for Nothing it returns "" without loading.
    ''' </summary>
    Public Function GetCodeAndNameByCode(code As String) As String


        If code Is Nothing Then
            Return ""
        Else
            LoadRecsIfNeedBe()

            If recListCode.ContainsKey(code) Then
                Return code & ", " & recListCode(code).name
            Else
                Return ""
            End If
        End If

    End Function

    ''' <summary>
    ''' Field names map to the JSON property names during deserialization and are written back the
    ''' same way when the cache is saved.
    ''' </summary>
    Public Class jsonClass
        Public Id As String
        Public Status As String
        Public ProviderName As String
        Public DateTimeUTC As String

        Public Currencies As List(Of Currency)

    End Class

    Public Class Currency

        Public Property Code As String
        Public Property Description As String

    End Class


End Class
