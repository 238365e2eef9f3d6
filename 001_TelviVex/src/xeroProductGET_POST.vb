Imports System.Runtime.CompilerServices
Imports System.Collections.Generic
Imports Newtonsoft
Imports TelviVex.globals
Imports TelviVex.xeroProductItemRecord

''' <summary>
''' Holds stock items fetched in bulk by ID and collects items for one batched POST. listOfIDsToGet,
''' jsonBulkGETData, jsonPOSTData and excelRowList are state shared by the get and save paths, and
''' ResetAllCache clears all of them.
''' </summary>
Public Class xeroProductGET_POST
    Inherits commonEntity

    ''' <summary>
    ''' Last deserialized server response, filled both by LoadRecs and by saveAll from the POST
    ''' reply.
    ''' </summary>
    Public jsonBulkGETData As jsonClass
    Public jsonPOSTData As jsonPOSTClass

    ''' <summary>
    ''' Shape of the Items endpoint response; Newtonsoft maps the JSON properties onto these by
    ''' name.
    ''' </summary>
    Public Class jsonClass
        Public Property Id As String
        Public Property Status As String
        Public Property ProviderName As String
        Public Property DateTimeUTC As Date
        Public Property Items As Item()
        Public Property Elements As Item()

    End Class

    ''' <summary>
    ''' Request body that saveAll serializes.
    ''' </summary>
    Public Class jsonPOSTClass
        Public Property Items As List(Of Item)

    End Class

    ''' <summary>
    ''' Runs the base reset first, then empties the pending ID list and the upload batch so the next
    ''' GET or upload starts empty.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        listOfIDsToGet.Clear()
        excelRowList.Clear()
        jsonBulkGETData = Nothing
        rec = Nothing
        jsonPOSTData = Nothing

    End Sub

    Sub New()
        objName = "Item Code"
        jsonEndPoint = "Items"
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    Dim listOfIDsToGet As List(Of String) = New List(Of String)  ' as these can be added by row we need to store so we can do bulk call

    Sub clearGetList()
        listOfIDsToGet.Clear()
    End Sub

    ''' <summary>
    ''' Looks the code up through the product cache and, on a match, appends an ID to the pending
    ''' list so a single LoadRecs call can fetch them all; the lookup always runs with False,
    ''' whatever tryToMatchName holds.
    ''' </summary>
    Function addToGetList(code As String, Optional tryToMatchName As Boolean = False) As Boolean
        ' will return false if item is not found

        'first find the products ID
        If xeroOnLine.curDB.product.getRecByAnyThing(code, False) = False Then
            Return False
        End If

        Dim newID As String = xeroOnLine.curDB.product.rec.ItemID
        listOfIDsToGet.Add(newID)

        Return True
    End Function

    ''' <summary>
    ''' Fetches every ID queued in listOfIDsToGet in one request, joined with commas, so IDs "a" and
    ''' "b" give "Items?ItemIDs=a,b", then rebuilds both lookup dictionaries from the reply. Returns
    ''' True only when at least one item came back. If an exception is caught, its message goes to
    ''' DataErrorText and the function ends with its default value of False.
    ''' </summary>
    Function LoadRecs() As Boolean

        DataErrorText = ""
        Dim HaveData As Boolean = False
        Dim count As Long = 0

        ' Both dictionaries are emptied before the request, so after a failed connection they stay
        ' empty.
        recListCode.Clear()
        recListID.Clear()

        Try
            Dim json As String = ""
            Dim resp As String = ""

            If xeroOnLine.xeroConnection.getJSON(jsonEndPoint & "?ItemIDs=" & String.Join(",", listOfIDsToGet.ToArray()), json, "", "", "") = False Then Return False ' parently an error in conection

            If json <> "" Then
                readJSONdata(json, jsonBulkGETData, count, False)
            End If

            forceCacheRefreshOnNextReadFlg = False
            MyBase.LoadRecsIfNeedBe()
            listRead = True

            Return count > 0

        Catch ex As Exception
            DataErrorText = ex.Message


        End Try

    End Function

    ''' <summary>
    ''' Deserializes the reply and indexes each item by code and by ID, keeping the first entry when
    ''' a key repeats. count rises for every item, so two items sharing a code give count 2 but only
    ''' one recListCode entry. A null Items array adds nothing, and the function returns True in
    ''' every case.
    ''' </summary>
    Private Function readJSONdata(json As String, ByRef jsonDataObj As jsonClass, ByRef count As Long, includeNonActive As Boolean) As Boolean

        jsonDataObj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonClass)(json)

        If Not IsNothing(jsonDataObj.Items) Then


            For Each item As Item In jsonDataObj.Items
                Dim rec As commonEntity.recordClass

                rec = New commonEntity.recordClass
                rec.id = item.ItemID
                rec.code = item.Code
                rec.name = item.Name
                rec.obj = item ' so we can get the profile latter

                If Not recListCode.ContainsKey(rec.code) Then
                    recListCode.Add(rec.code, rec)
                End If

                If Not recListID.ContainsKey(rec.id) Then
                    recListID.Add(rec.id, rec)
                End If

                count += 1
            Next

        End If

        Return True ' all good

    End Function

    ''' <summary>
    ''' The current item, set by the getRecByAnyThing functions.
    ''' </summary>
    Property rec As Item

    ''' <summary>
    ''' Queues the found ID and runs LoadRecs, then takes the item with that ID from the reply as
    ''' rec. IDs queued earlier are fetched in the same request.
    ''' </summary>
    Function getRecByAnyThingFromServer(code As String, Optional tryToMatchName As Boolean = False) As Boolean ' will search by Name, part name, email etc... Geta All details from db if found

        'first find the contacts ID
        If xeroOnLine.curDB.product.getRecByAnyThing(code, tryToMatchName) = False Then
            Return False
        End If

        Dim newID As String = xeroOnLine.curDB.product.rec.ItemID
        listOfIDsToGet.Add(newID)

        If LoadRecs() Then
            Return getRecByAnyThingFromGotList(newID)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks the ID dictionary before the code dictionary, so a string that is both an ID and a
    ''' code resolves by ID; nothing is fetched from the server.
    ''' </summary>
    Function getRecByAnyThingFromGotList(anyThing As String) As Boolean ' will only search from data already gotten

        If recListID.ContainsKey(anyThing) Then
            rec = recListID.Item(anyThing).obj
            Return True
        ElseIf recListCode.ContainsKey(anyThing) Then
            rec = recListCode.Item(anyThing).obj
            Return True
        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Maps each item code to the spreadsheet row that first supplied it in this batch.
    ''' </summary>
    Public excelRowList As New Dictionary(Of String, trackExcelUpdateClass) ' to prevent duplicate on the same bacth

    ''' <summary>
    ''' Appends an item to the pending POST body, creating the body and its list on first use. An
    ''' item whose code is already in excelRowList is refused with False: if row 7 repeats row 3's
    ''' code, row 7 is not added and row 3's item stays.
    ''' </summary>
    Function addRecordToUpdate(it As Item, ExcelRow As trackExcelUpdateClass, ByRef DataErrorText As String) As Boolean

        If IsNothing(jsonPOSTData) Then
            jsonPOSTData = New jsonPOSTClass
        End If

        If IsNothing(jsonPOSTData.Items) Then
            jsonPOSTData.Items = New List(Of Item)
        End If

        If excelRowList.ContainsKey(it.Code) Then
            ' prob as already in list so ignore it
            DataErrorText = String.Format("The product in row {0} is also in {1} identified by the same ItCode.  It will be ignored...", ExcelRow.excelRow, excelRowList(it.Code).excelRow)
            Return False
        End If

        jsonPOSTData.Items.Add(it)

        excelRowList.Add(it.Code, ExcelRow)

        Return True

    End Function

    Function saveAll() As Boolean

        Dim tmp As String = ""

        Dim jsonPOST As String = ""
        Dim res As String = ""

        Dim serializerSettings As New Newtonsoft.Json.JsonSerializerSettings()
        ' Null properties are left out of the JSON, so unset Item fields are not sent.
        serializerSettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore

        jsonPOST = Newtonsoft.Json.JsonConvert.SerializeObject(jsonPOSTData, Newtonsoft.Json.Formatting.Indented, serializerSettings)

        If xeroOnLine.xeroConnection.postJSON(jsonEndPoint & "?summarizeErrors=false", jsonPOST, res, 0, False) = False Then
            Return False
        End If

        If isValidJSONresponse(res) Then
            ' The server reply is read back into jsonBulkGETData, reusing the GET response shape.
            jsonBulkGETData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonClass)(res)

            Return True

        Else
            xeroOnLine.curDB.product.forceCacheRefreshOnNextRead()
            Return False


        End If

    End Function
End Class
