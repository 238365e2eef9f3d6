Imports System.Collections.Concurrent
Imports TelviVex.xeroContactRecord

''' <summary>
''' Fetches chosen contacts in bulk by ContactID, and collects contact updates from spreadsheet rows
''' to post in a single request.
''' </summary>
Public Class xeroContactGET_POST
    Inherits commonEntity

    Public Class jsonClass
        Public Property Id As String
        Public Property Status As String
        Public Property ProviderName As String
        Public Property DateTimeUTC As Date
        Public Property Contacts As List(Of Contact)
        Public Property Elements As List(Of Contact)

    End Class
    ''' <summary>
    ''' Holds the last bulk GET response, or the reply to the POST after saveAll.
    ''' </summary>
    Public jsonBulkGETData As jsonClass

    Public Class jsonPOSTClass
        Public Property Contacts As List(Of Contact)
    End Class
    ''' <summary>
    ''' Body of the pending POST, built by addRecordToUpdate and sent by saveAll.
    ''' </summary>
    Public jsonPOSTData As jsonPOSTClass

    Public Property rec As Contact

    ''' <summary>
    ''' ContactIDs for the next LoadRecs. Entries are appended without checking for duplicates and
    ''' removed only by clearGetList or ResetAllCache.
    ''' </summary>
    Dim listOfIDsToGet As New List(Of String)
    ''' <summary>
    ''' Keyed by each row's getKey, so a second row with the same key is refused. Rows with an empty
    ''' key are not tracked.
    ''' </summary>
    Public excelRowList As New Dictionary(Of String, trackExcelUpdateClass)

    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        listOfIDsToGet.Clear()
        excelRowList.Clear()
        jsonBulkGETData = Nothing
        jsonPOSTData = Nothing
        rec = Nothing
    End Sub

    Public Sub New()
        objName = "Contact Code"
        jsonEndPoint = "Contacts"
    End Sub

    Function copyToClipBoard() As Boolean
        Return True
    End Function
    Public Sub clearGetList()
        listOfIDsToGet.Clear()
    End Sub
    ''' <summary>
    ''' Resolves code through the contact lookup of xeroOnLine.curDB and queues its ContactID.
    ''' Returns False when that lookup fails.
    ''' </summary>
    Public Function addToGetList(code As String) As Boolean
        If xeroOnLine.curDB.contact.getRecByAnyThing(code) Then
            Dim ID As String = xeroOnLine.curDB.contact.rec.ContactID
            listOfIDsToGet.Add(ID)
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Sends one GET with the queued IDs joined by commas; IDs a and b give "Contacts?IDs=a,b".
    ''' Returns True only when at least one contact came back. The queue is kept, and an exception
    ''' sets DataErrorText and returns False.
    ''' </summary>
    Public Function LoadRecs() As Boolean
        DataErrorText = ""

        Dim retBool As Boolean = False
        Dim i As Long = 0


        recListCode.Clear()
        recListID.Clear() 'used by GETRecByID

        Try
            Dim BrandingThemesJSON As String = ""
            Dim URL As String = ""

            If Not xeroOnLine.xeroConnection.getJSON(jsonEndPoint & "?IDs=" & String.Join(",", listOfIDsToGet.ToArray), BrandingThemesJSON) Then Return False

            If isValidJSONresponse(BrandingThemesJSON) Then
                readJSONdata(BrandingThemesJSON, jsonBulkGETData, i, False)
            End If
            forceCacheRefreshOnNextReadFlg = False
            MyBase.LoadRecsIfNeedBe()
            listRead = True
            retBool = i > 0
        Catch ex As Exception
            DataErrorText = ex.Message
            Exit Function
        End Try

        Return retBool

    End Function
    ''' <summary>
    ''' count is added to, never reset. A contact with no AccountNumber is keyed under "", so only
    ''' the first such contact can be found by code.
    ''' </summary>
    Private Function readJSONdata(json As String, ByRef jsonDataObj As jsonClass, ByRef count As Long, includeNonActive As Boolean) As Boolean
        'This assumes the recListCode/ID are loading with active records only

        jsonDataObj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonClass)(json)

        If Not IsNothing(jsonDataObj.Contacts) Then
            For Each rec As Contact In jsonDataObj.Contacts
                Dim newRec As New recordClass
                Dim accNum As String = ""
                newRec.id = rec.ContactID
                If Not IsNothing(rec.AccountNumber) Then accNum = rec.AccountNumber
                newRec.code = accNum
                newRec.name = rec.Name
                newRec.obj = rec
                If Not recListCode.ContainsKey(newRec.code) Then recListCode.Add(newRec.code, newRec)
                If Not recListID.ContainsKey(newRec.id) Then recListID.Add(newRec.id, newRec)
                count = count + 1
            Next
        End If

        Return True

    End Function
    ''' <summary>
    ''' Queues this contact's ID, fetches, and takes the contact with that ID in the reply as rec. IDs
    ''' queued earlier go out in the same request.
    ''' </summary>
    Function getRecByAnyThingFromServer(code As String) As Boolean
        'xeroOnLine.curDB.contact get ID.
        If xeroOnLine.curDB.contact.getRecByAnyThing(code) Then
            Dim ID As String = xeroOnLine.curDB.contact.rec.ContactID
            listOfIDsToGet.Add(ID)
            If LoadRecs() = True Then
                Return getRecByAnyThingFromGotList(ID)
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The ID lookup is checked first, so an ID wins over an account number with the same text.
    ''' </summary>
    Function getRecByAnyThingFromGotList(anyThing As String) As Boolean
        If recListID.ContainsKey(anyThing) Then
            rec = recListID(anyThing).obj
            Return True
        End If
        If recListCode.ContainsKey(anyThing) Then
            rec = recListCode(anyThing).obj
            Return True
        End If
        Return False
    End Function



    ''' <summary>
    ''' Appends contRec to the pending POST. A row whose key is already tracked returns False and
    ''' its contact is not added.
    ''' </summary>
    Public Function addRecordToUpdate(contRec As Contact, ExcelRow As trackExcelUpdateClass, ByRef DataErrorText As String) As Boolean


        If IsNothing(jsonPOSTData) Then jsonPOSTData = New jsonPOSTClass
        If IsNothing(jsonPOSTData.Contacts) Then jsonPOSTData.Contacts = New List(Of Contact)
        Dim key As String = ExcelRow.getKey
        If excelRowList.ContainsKey(key) Then
            DataErrorText = String.Format("The contact in row {0} is also in {1} identified by the same CoID.  It will be ignored...", ExcelRow.excelRow, excelRowList(key).excelRow)
            Return False
        End If

        jsonPOSTData.Contacts.Add(contRec)
        If Not key = "" Then
            excelRowList.Add(key, ExcelRow)
        End If


        Return True
    End Function

    ''' <summary>
    ''' Posts every pending contact in one request with summarizeErrors=false. Returns False when
    ''' the post fails. Otherwise the parsed reply replaces jsonBulkGETData.
    ''' </summary>
    Public Function saveAll() As Boolean


        Dim thisJSON As String = ""
        Dim retJSON As String = ""
        Dim DataErrorText As String = ""

        Dim setting = New Newtonsoft.Json.JsonSerializerSettings()
        ' Null properties are left out, so only fields that were set are sent.
        setting.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore

        thisJSON = Newtonsoft.Json.JsonConvert.SerializeObject(jsonPOSTData, Newtonsoft.Json.Formatting.Indented, setting)

        If Not xeroOnLine.xeroConnection.postJSON(jsonEndPoint & "?summarizeErrors=false", thisJSON, retJSON, 0, False) Then Return False
        'https://api.xero.com/API.XRO/2.0/Contacts"


        If isValidJSONresponse(retJSON) Then
            jsonBulkGETData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonClass)(retJSON)
            Return True
        Else
            xeroOnLine.curDB.contact.forceCacheRefreshOnNextRead()
        End If

        Return False

    End Function

End Class
