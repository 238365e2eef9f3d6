Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' Requests and replies through xeroConnectionClass (and so the HTTP library) against a listener
''' on this machine that takes the API's place.
''' </summary>
Public Class ConnectionTests
    Implements IDisposable

    ''' <summary>
    ''' The listener takes the API's place: each test queues replies on it and reads back the
    ''' requests it got, and Dispose stops it after every test.
    ''' </summary>
    Private ReadOnly server As New LocalListener
    Private ReadOnly conn As xeroConnectionClass

    Public Sub New()
        XeroSession.Open()
        conn = xeroOnLine.xeroConnection
        ' Requests go to the listener under this prefix, so a resource name such as Accounts
        ' arrives as the path /api.xro/2.0/Accounts.
        conn.jsonEndPoint = server.BaseUrl & "api.xro/2.0/"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
    End Sub

    <Fact> Public Sub GetSendsTokenAndTenantAndReadsUsage()
        ' Answer takes a status, a body, then header name and value pairs; the limit headers here
        ' are the ones read into DayLimit_Remaining and MinLimit_Remaining below.
        server.Answer(200, "{""Accounts"":[{""Code"":""200""}]}", "X-DayLimit-Remaining", "4321", "X-MinLimit-Remaining", "55", "X-AppMinLimit-Remaining", "9000")
        Dim json As String = ""

        ' The last two arguments are a request header and its value: the ISO time given is sent as
        ' an HTTP date, so 2024-01-02T03:04:05 goes out as Tue, 02 Jan 2024 03:04:05 GMT.
        Assert.True(conn.getJSON("Accounts", json, "If-Modified-Since", "2024-01-02T03:04:05"), DataErrorText)

        Assert.Equal("200", CStr(JObject.Parse(json)("Accounts")(0)("Code")))
        Dim req = server.Requests.Single()
        Assert.Equal("GET", req.Method)
        Assert.Equal("/api.xro/2.0/Accounts", req.PathAndQuery)
        Assert.Equal("Bearer " & XeroSession.AccessToken, req.Headers("Authorization"))
        Assert.Equal(XeroSession.TenantId, req.Headers("Xero-tenant-id"))
        Assert.Equal("application/json", req.Headers("Accept"))
        Assert.Equal("Tue, 02 Jan 2024 03:04:05 GMT", req.Headers("If-Modified-Since"))
        Assert.Equal(4321, conn.DayLimit_Remaining)
        Assert.Equal(55, conn.MinLimit_Remaining)
    End Sub

    <Fact> Public Sub PutSendsJsonRequestBody()
        server.Answer(200, "{""Payments"":[]}")
        Dim body As String = "{""Payments"":[{""Amount"":""12.50""}]}"
        Dim reply As String = ""

        Assert.True(conn.putJSON("Payments?summarizeErrors=false", body, reply), DataErrorText)

        Dim req = server.Requests.Single()
        Assert.Equal("PUT", req.Method)
        ' Checked with StartsWith so the check still passes if parameters follow the media type.
        Assert.StartsWith("application/jsonrequest", req.ContentType)
        Assert.Equal(body, req.Body)
        Assert.Equal("{""Payments"":[]}", reply)
    End Sub

    <Fact> Public Sub BadRequestGivesValidationMessage()
        server.Answer(400, "{""Message"":""A validation exception occurred"",""Elements"":[{""ValidationErrors"":[{""Message"":""Date is required""},{""Message"":""Contact missing""}]}]}")
        Dim reply As String = ""

        Assert.False(conn.postJSON("Invoices", "{}", reply))

        ' The message is built from the top-level Message, then " - ", then each ValidationErrors
        ' message joined by ", ".
        Assert.Equal("Xero Error:A validation exception occurred - Date is required, Contact missing", DataErrorText)
    End Sub

    <Fact> Public Sub MinuteLimitWaitsAndRetries()
        ' The first reply is a 429 whose Retry-After of 0 makes the wait instant; the retry gets
        ' the second reply, so the listener records two requests.
        server.Answer(429, "", "Retry-After", "0", "X-MinLimit-Remaining", "0", "X-DayLimit-Remaining", "4000", "X-AppMinLimit-Remaining", "9000")
        server.Answer(200, "{""Items"":[]}")
        Dim json As String = ""

        Assert.True(conn.getJSON("Items", json), DataErrorText)

        Assert.Equal(2, server.Requests.Count)
        Assert.Equal("{""Items"":[]}", json)
    End Sub

    <Fact> Public Sub NoServerGivesTransportError()
        ' Nothing listens on a free port, so the request fails before any reply; DataErrorText is
        ' cleared first so a non-empty text shows this call set it.
        conn.jsonEndPoint = "http://localhost:" & LocalListener.FreePort() & "/api.xro/2.0/"
        DataErrorText = ""
        Dim json As String = ""

        Assert.False(conn.getJSON("Accounts", json))

        Assert.NotEqual("", DataErrorText)
    End Sub

    <Fact> Public Sub JournalBatchPostsEnvelopeAndReadsResultsByPosition()
        Dim nom As New xeroNomPosting
        For Each narration In {"First", "Second"}
            Dim rec As New xeroNomPosting.nomJournal With {.THNarration = narration}
            rec.Lines.Add(New xeroNomPosting.LineClass With {.TLAccCode = "400", .TLAmount = 10, .TLDesc = narration})
            Assert.True(nom.add(rec, ""))
        Next
        ' The reply lists results in the order sent: the first journal gets an ID, and the second
        ' carries two validation errors.
        server.Answer(200, "{""ManualJournals"":[{""ManualJournalID"":""mj-1"",""StatusAttributeString"":""OK""}," &
                      "{""StatusAttributeString"":""ERROR"",""ValidationErrors"":[{""Message"":""Account invalid""},{""Message"":""Date missing""}]}]}")
        Dim err As String = ""

        ' The batch call returns True even though one journal in it was refused.
        Assert.True(nom.welneNexaction(err, ""), err)

        Dim req = server.Requests.Single()
        Assert.Equal("POST", req.Method)
        ' With summarizeErrors=false, a refused journal gets its own entry in the reply, so the
        ' other results still come back.
        Assert.Equal("/api.xro/2.0/ManualJournals?summarizeErrors=false", req.PathAndQuery)
        Dim sent = CType(JObject.Parse(req.Body)("ManualJournals"), JArray)
        Assert.Equal({"First", "Second"}, sent.Select(Function(x) CStr(x("Narration"))).ToArray())
        ' Results are matched to postingCache by position, and an entry's validation messages are
        ' joined with " + ".
        Assert.Equal("mj-1", nom.postingCache(0).ID)
        Assert.Equal("Account invalid + Date missing", nom.postingCache(1).retErrorDesc)
    End Sub
End Class
