' Stands in for the Xero API on this machine: the accounting API (api.xero.com/api.xro/2.0), its
' connections list (api.xero.com/connections) and its sign-in (login.xero.com authorize,
' identity.xero.com token and revocation). One listener serves all of them, routed by path only.
'
' How to start it:
'     mono stubs/XeroServer/bin/Debug/net48/XeroServer.exe [port] [storeFolder]
' port defaults to 5590 and storeFolder to ./xero-store; it listens on http://127.0.0.1:<port>/.
' On its first start the organisations in seed.json (copied beside the exe) become the store; from then on
' everything posted is kept in <storeFolder>/store.json and served back from it. Delete that file to reseed.
' Sign-in issues codes and tokens to any client and connects every organisation in the store.
Module Program
    Public store As JObject
    Dim storeFile As String
    ' The tenant whose call counts go in the rate-limit headers of the reply being built.
    Dim replyTenant As String = ""
    Dim dayCalls As New Dictionary(Of String, Integer)
    Dim minuteCalls As New Dictionary(Of String, Queue(Of Date))
    Dim appCalls As New Queue(Of Date)

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 5590)
        Dim folder As String = If(args.Length > 1, args(1), "xero-store")
        Directory.CreateDirectory(folder)
        storeFile = Path.Combine(folder, "store.json")
        If File.Exists(storeFile) Then
            store = ParseJson(File.ReadAllText(storeFile))
        Else
            store = XeroApi.SeedStore(ParseJson(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.json"))))
            SaveStore()
        End If
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Xero stand-in listening on http://127.0.0.1:" & port & "/, store " & Path.GetFullPath(storeFile))
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Handle(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Try
                    Reply(ctx, 500, New JObject From {{"Message", ex.Message}})
                Catch
                End Try
            End Try
        Loop
    End Sub

    Sub Handle(ctx As HttpListenerContext)
        Dim req = ctx.Request
        Dim raw As String = req.RawUrl
        Dim q As Integer = raw.IndexOf("?"c)
        Dim urlPath As String = Uri.UnescapeDataString(If(q < 0, raw, raw.Substring(0, q))).TrimEnd("/"c)
        Dim query = ParseForm(If(q < 0, "", raw.Substring(q + 1)))
        Dim body As String
        Using r As New StreamReader(req.InputStream, Encoding.UTF8)
            body = r.ReadToEnd()
        End Using
        Dim method As String = req.HttpMethod.ToUpperInvariant
        replyTenant = If(req.Headers("Xero-tenant-id"), "")
        Console.WriteLine(method & " " & raw)

        If method = "GET" AndAlso urlPath.Equals("/identity/connect/authorize", StringComparison.OrdinalIgnoreCase) Then
            Authorize(ctx, query)
        ElseIf method = "POST" AndAlso urlPath.Equals("/connect/token", StringComparison.OrdinalIgnoreCase) Then
            IssueTokens(ctx, ParseForm(body))
        ElseIf method = "POST" AndAlso urlPath.Equals("/connect/revocation", StringComparison.OrdinalIgnoreCase) Then
            Revoke(ctx, ParseForm(body))
        ElseIf urlPath.StartsWith("/connections", StringComparison.OrdinalIgnoreCase) Then
            If Not TokenValid(req) Then
                Reply(ctx, 401, Problem(401, "Unauthorized", "TokenExpired: the token is expired or was not issued here"))
            ElseIf method = "GET" AndAlso urlPath.Length = 12 Then
                Reply(ctx, 200, store("Connections"))
            ElseIf method = "DELETE" AndAlso urlPath.Length > 13 Then
                Dim conn = Connections().FirstOrDefault(Function(c) Str(c("id")) = urlPath.Substring(13))
                If conn Is Nothing Then
                    Reply(ctx, 404, Problem(404, "Not Found", "No connection with that id"))
                Else
                    conn.Remove()
                    SaveStore()
                    Reply(ctx, 204, Nothing)
                End If
            Else
                Reply(ctx, 405, Problem(405, "Method Not Allowed", method & " " & urlPath))
            End If
        ElseIf urlPath.StartsWith("/api.xro/2.0/", StringComparison.OrdinalIgnoreCase) Then
            ServeApi(ctx, method, urlPath.Substring(13).Split("/"c), query, body)
        Else
            Reply(ctx, 404, New JObject From {{"Message", "The resource you're looking for cannot be found"}})
        End If
    End Sub

    Sub ServeApi(ctx As HttpListenerContext, method As String, seg As String(), query As Dictionary(Of String, String), body As String)
        If Not TokenValid(ctx.Request) Then
            Reply(ctx, 401, Problem(401, "Unauthorized", "TokenExpired: the token is expired or was not issued here"))
            Return
        End If
        Dim conn = Connections().FirstOrDefault(Function(c) Str(c("tenantId")).Equals(replyTenant, StringComparison.OrdinalIgnoreCase))
        If conn Is Nothing Then
            Reply(ctx, 403, Problem(403, "Forbidden", "AuthenticationUnsuccessful: no connection to this tenant"))
            Return
        End If
        replyTenant = Str(conn("tenantId"))
        Dim limit As String = CountCall(replyTenant)
        If limit <> "" Then
            ctx.Response.AddHeader("Retry-After", CStr(RetryAfter(replyTenant, limit)))
            ctx.Response.AddHeader("X-Rate-Limit-Problem", limit)
            Reply(ctx, 429, Nothing)
            Return
        End If
        Dim status As Integer = 200
        Dim result As JToken = XeroApi.Serve(CType(store("Tenants")(replyTenant), JObject), method, seg, query, ctx.Request.Headers("If-Modified-Since"), body, status)
        If method <> "GET" AndAlso status < 300 Then SaveStore()
        Reply(ctx, status, result)
    End Sub

#Region "Sign-in"
    ' The sign-in page: consent is taken as given, every organisation is connected under a new auth event,
    ' and the browser goes back to the caller's redirect_uri with a one-use code and its state.
    Sub Authorize(ctx As HttpListenerContext, q As Dictionary(Of String, String))
        ' Any redirect_uri is accepted and redirected to. Xero itself only redirects to a URI
        ' registered for the app, and shows an error otherwise.
        Dim redirect As String = Arg(q, "redirect_uri")
        If redirect = "" Then
            Reply(ctx, 400, New JObject From {{"error", "invalid_request"}})
            Return
        End If
        Dim authEvent As String = NewId()
        Dim code As String = NewToken()
        Tokens()(code) = TokenRecord("code", authEvent, 300)
        For Each t As JProperty In CType(store("Tenants"), JObject).Properties
            Dim conn = Connections().FirstOrDefault(Function(c) Str(c("tenantId")) = t.Name)
            If conn Is Nothing Then
                Connections().Add(New JObject From {{"id", NewId()}, {"authEventId", authEvent}, {"tenantId", t.Name}, {"tenantType", "ORGANISATION"},
                                                    {"tenantName", t.Value("Organisation")("Name")}, {"createdDateUtc", Stamp()}, {"updatedDateUtc", Stamp()}})
            Else
                conn("authEventId") = authEvent
                conn("updatedDateUtc") = Stamp()
            End If
        Next
        SaveStore()
        Reply(ctx, 302, Nothing, redirect & If(redirect.Contains("?"), "&", "?") & "code=" & code & "&state=" & Uri.EscapeDataString(Arg(q, "state")))
    End Sub

    ' Code and refresh grants; a code is used once and a refresh token is replaced by the new one.
    Sub IssueTokens(ctx As HttpListenerContext, f As Dictionary(Of String, String))
        Dim grant As String = Arg(f, "grant_type")
        Dim kind As String = If(grant = "refresh_token", "refresh", If(grant = "authorization_code", "code", ""))
        Dim given = Tokens()(If(kind = "refresh", Arg(f, "refresh_token"), Arg(f, "code")))
        If kind = "" OrElse given Is Nothing OrElse Str(given("kind")) <> kind OrElse ToDate(given("expires")).GetValueOrDefault() < Date.UtcNow Then
            Reply(ctx, 400, New JObject From {{"error", "invalid_grant"}})
            Return
        End If
        Dim authEvent As String = Str(given("authEvent"))
        ' The used refresh token is removed at once, so retrying with it fails here. Xero keeps a
        ' replaced refresh token usable for a 30-minute grace period.
        given.Parent.Remove()
        For Each old In Tokens().Properties.Where(Function(p) ToDate(p.Value("expires")).GetValueOrDefault() < Date.UtcNow).ToList()
            old.Remove()
        Next
        Dim access As String = NewToken(), refresh As String = NewToken()
        Tokens()(access) = TokenRecord("access", authEvent, 1800)
        Tokens()(refresh) = TokenRecord("refresh", authEvent, 60 * 24 * 3600)
        SaveStore()
        ' This reply has no scope field and never an id_token. Xero's token reply lists the
        ' granted scopes, and includes an id_token when openid was requested.
        Reply(ctx, 200, New JObject From {{"access_token", access}, {"expires_in", 1800}, {"token_type", "Bearer"}, {"refresh_token", refresh}})
    End Sub

    ' Revoking a refresh token ends every token of its sign-in and the connections made by it.
    Sub Revoke(ctx As HttpListenerContext, f As Dictionary(Of String, String))
        Dim given = Tokens()(Arg(f, "token"))
        If given IsNot Nothing Then
            Dim authEvent As String = Str(given("authEvent"))
            For Each p In Tokens().Properties.Where(Function(x) Str(x.Value("authEvent")) = authEvent).ToList()
                p.Remove()
            Next
            For Each c In Connections().Where(Function(x) Str(x("authEventId")) = authEvent).ToList()
                c.Remove()
            Next
            SaveStore()
        End If
        Reply(ctx, 200, Nothing)
    End Sub

    Function TokenValid(req As HttpListenerRequest) As Boolean
        Dim auth As String = If(req.Headers("Authorization"), "")
        If Not auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then Return False
        Dim t = Tokens()(auth.Substring(7).Trim())
        ' An unexpired access token reaches every endpoint here, because no scope is recorded or
        ' checked. Xero refuses calls outside the scopes the sign-in granted.
        Return t IsNot Nothing AndAlso Str(t("kind")) = "access" AndAlso ToDate(t("expires")).GetValueOrDefault() > Date.UtcNow
    End Function

    Function TokenRecord(kind As String, authEvent As String, seconds As Integer) As JObject
        Return New JObject From {{"kind", kind}, {"authEvent", authEvent}, {"expires", Stamp(Date.UtcNow.AddSeconds(seconds))}}
    End Function

    Function Tokens() As JObject
        Return CType(store("Tokens"), JObject)
    End Function

    Function Connections() As JArray
        Return CType(store("Connections"), JArray)
    End Function

    Function NewToken() As String
        Return Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")
    End Function
#End Region

#Region "Rate limits"
    ' Calls left today and this minute for a tenant, and this minute for the whole app, from the seed's Limits.
    Function Remaining(tenant As String) As Long()
        Dim now As Date = Date.UtcNow
        While appCalls.Count > 0 AndAlso appCalls.Peek < now.AddMinutes(-1)
            appCalls.Dequeue()
        End While
        If Not minuteCalls.ContainsKey(tenant) Then minuteCalls(tenant) = New Queue(Of Date)
        Dim q = minuteCalls(tenant)
        While q.Count > 0 AndAlso q.Peek < now.AddMinutes(-1)
            q.Dequeue()
        End While
        Dim today As Integer = 0
        dayCalls.TryGetValue(tenant & now.ToString("yyyyMMdd"), today)
        Dim lim = store("Limits")
        Return {CLng(Num(lim("Day"))) - today, CLng(Num(lim("Minute"))) - q.Count, CLng(Num(lim("AppMinute"))) - appCalls.Count}
    End Function

    ' Counts one call, or names the limit (day, minute, appminute) that refuses it.
    Function CountCall(tenant As String) As String
        Dim left = Remaining(tenant)
        If left(0) <= 0 Then Return "day"
        If left(1) <= 0 Then Return "minute"
        If left(2) <= 0 Then Return "appminute"
        Dim key As String = tenant & Date.UtcNow.ToString("yyyyMMdd")
        dayCalls(key) = If(dayCalls.ContainsKey(key), dayCalls(key), 0) + 1
        minuteCalls(tenant).Enqueue(Date.UtcNow)
        appCalls.Enqueue(Date.UtcNow)
        Return ""
    End Function

    Function RetryAfter(tenant As String, limit As String) As Integer
        Select Case limit
            Case "day" : Return CInt(Math.Ceiling((Date.UtcNow.Date.AddDays(1) - Date.UtcNow).TotalSeconds))
            Case "minute" : Return CInt(Math.Ceiling(60 - (Date.UtcNow - minuteCalls(tenant).Peek).TotalSeconds))
            Case Else : Return CInt(Math.Ceiling(60 - (Date.UtcNow - appCalls.Peek).TotalSeconds))
        End Select
    End Function
#End Region

#Region "Plumbing"
    ' Every reply carries the three rate-limit counts as numbers.
    Sub Reply(ctx As HttpListenerContext, status As Integer, body As JToken, Optional location As String = "")
        Dim left = Remaining(replyTenant)
        With ctx.Response
            .StatusCode = status
            .AddHeader("X-DayLimit-Remaining", CStr(left(0)))
            .AddHeader("X-MinLimit-Remaining", CStr(left(1)))
            .AddHeader("X-AppMinLimit-Remaining", CStr(left(2)))
            If location <> "" Then .AddHeader("Location", location)
            If body IsNot Nothing Then
                Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(body.ToString(Formatting.Indented))
                .ContentType = "application/json; charset=utf-8"
                .ContentLength64 = bytes.Length
                .OutputStream.Write(bytes, 0, bytes.Length)
            End If
            .Close()
        End With
    End Sub

    Function Problem(status As Integer, title As String, detail As String) As JObject
        Return New JObject From {{"Type", Nothing}, {"Title", title}, {"Status", status}, {"Detail", detail}}
    End Function

    ' Query strings and form bodies: '+' is a space, keys are matched without regard to case.
    Function ParseForm(text As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each part In text.Split("&"c)
            If part = "" Then Continue For
            Dim i As Integer = part.IndexOf("="c)
            result(Decode(If(i < 0, part, part.Substring(0, i)))) = Decode(If(i < 0, "", part.Substring(i + 1)))
        Next
        Return result
    End Function

    Function Decode(s As String) As String
        Return Uri.UnescapeDataString(s.Replace("+", " "))
    End Function

    Function Arg(d As Dictionary(Of String, String), key As String) As String
        Return If(d.ContainsKey(key), d(key), "")
    End Function

    ' Dates stay text, as the API sends them.
    Function ParseJson(text As String) As JToken
        Using r As New JsonTextReader(New StringReader(text)) With {.DateParseHandling = DateParseHandling.None}
            Return JToken.ReadFrom(r)
        End Using
    End Function

    Sub SaveStore()
        File.WriteAllText(storeFile, store.ToString(Formatting.Indented))
    End Sub

    Function NewId() As String
        Return Guid.NewGuid().ToString()
    End Function

    Function Stamp(Optional d As Date? = Nothing) As String
        Return If(d, Date.UtcNow).ToString("yyyy-MM-ddTHH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    Function Str(v As JToken) As String
        If v Is Nothing OrElse v.Type = JTokenType.Null Then Return ""
        If v.Type = JTokenType.Boolean Then Return v.ToString().ToLowerInvariant()
        If TypeOf v Is JValue Then Return Convert.ToString(CType(v, JValue).Value, CultureInfo.InvariantCulture)
        Return v.ToString(Formatting.None)
    End Function

    Function Num(v As JToken) As Double
        Dim s As String = Str(v)
        Return If(s = "", 0, Double.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture))
    End Function

    ' Reads ISO text, "/Date(ms)/" and HTTP dates; times without a zone are UTC. Nothing when unreadable.
    Function ToDate(v As JToken) As Date?
        Dim s As String = Str(v)
        Dim m = Regex.Match(s, "^/Date\((-?\d+)")
        If m.Success Then Return New Date(1970, 1, 1).AddMilliseconds(CDbl(m.Groups(1).Value))
        Dim d As Date
        If Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal Or DateTimeStyles.AdjustToUniversal, d) Then Return d
        Return Nothing
    End Function
#End Region
End Module
