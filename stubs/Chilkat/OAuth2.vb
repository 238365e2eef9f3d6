' Stands in for the Chilkat library's OAuth2 class: the authorization-code sign-in (a local HttpListener
' receives the browser's redirect) and the token refresh, with form posts to the token endpoint.
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

Namespace Chilkat
    Public Class OAuth2
        Public Property ListenPort As Integer
        Public Property AuthorizationEndpoint As String = ""
        Public Property TokenEndpoint As String = ""
        Public Property RedirectAllowHtml As String = ""
        Public Property RedirectDenyHtml As String = ""
        Public Property ClientId As String = ""
        Public Property ClientSecret As String = ""
        Public Property UseBasicAuth As Boolean
        Public Property Scope As String = ""

        Public Property AccessToken As String = ""
        Public Property RefreshToken As String = ""
        ''' <summary>The token endpoint's whole JSON reply (or the denial's error text).</summary>
        Public Property AccessTokenResponse As String = ""
        ''' <summary>0 idle, 1 starting, 2 waiting for the redirect, 3 tokens had, 4 denied, 5 failed.</summary>
        Public Property AuthFlowState As Integer
        Public Property FailureInfo As String = ""
        Public Property LastMethodSuccess As Boolean
        Public Property LastErrorText As String = ""

        Private listener As HttpListener
        Private stateSent As String
        Private redirectUri As String

        ''' <summary>
        ''' Starts listening on ListenPort for the redirect and returns the address the browser must
        ''' open. The wait, the code exchange and the answer to the browser run in the background.
        ''' </summary>
        Public Function StartAuth() As String
            LastMethodSuccess = False
            LastErrorText = ""
            FailureInfo = ""
            AuthFlowState = 1
            redirectUri = "http://localhost:" & ListenPort & "/"
            stateSent = Guid.NewGuid().ToString("N")
            Try
                listener = New HttpListener()
                listener.Prefixes.Add(redirectUri)
                listener.Start()
            Catch ex As Exception
                LastErrorText = "Cannot listen on " & redirectUri & ": " & ex.Message
                AuthFlowState = 5
                Return ""
            End Try
            ' Chilkat's OAuth2 reports 1 while it waits for the browser's redirect and 2 while it
            ' waits for the token endpoint's reply; this stub uses 1 only while the listener
            ' starts, and then reports 2 for both the wait for the redirect and the code exchange
            ' until 3, 4 or 5 is set.
            AuthFlowState = 2
            Dim t As New Thread(AddressOf waitForRedirect)
            t.IsBackground = True
            t.Start()
            LastMethodSuccess = True
            Return AuthorizationEndpoint & "?response_type=code" &
                "&client_id=" & Uri.EscapeDataString(ClientId) &
                "&redirect_uri=" & Uri.EscapeDataString(redirectUri) &
                "&scope=" & Uri.EscapeDataString(Scope) &
                "&state=" & stateSent
        End Function

        Private Sub waitForRedirect()
            Try
                While AuthFlowState = 2
                    Dim ctx As HttpListenerContext = listener.GetContext()
                    Dim q = ctx.Request.QueryString
                    If q("code") Is Nothing And q("error") Is Nothing Then
                        ' Not the redirect (e.g. the browser asking for an icon).
                        answer(ctx, 404, "")
                    ElseIf q("error") IsNot Nothing Then
                        AccessTokenResponse = Trim(q("error") & " " & q("error_description"))
                        answer(ctx, 200, RedirectDenyHtml)
                        AuthFlowState = 4
                    ElseIf q("state") <> stateSent Then
                        answer(ctx, 400, RedirectDenyHtml)
                        FailureInfo = "The redirect's state does not match the one sent."
                        AuthFlowState = 5
                    Else
                        answer(ctx, 200, RedirectAllowHtml)
                        If requestTokens("grant_type=authorization_code&code=" & Uri.EscapeDataString(q("code")) &
                                         "&redirect_uri=" & Uri.EscapeDataString(redirectUri)) Then
                            AuthFlowState = 3
                        Else
                            FailureInfo = LastErrorText
                            AuthFlowState = 5
                        End If
                    End If
                End While
            Catch ex As Exception
                ' Cancel (state back to 0) stops the listener, which also ends GetContext here.
                If AuthFlowState = 2 Then
                    FailureInfo = ex.Message
                    AuthFlowState = 5
                End If
            Finally
                Try
                    listener.Close()
                Catch
                End Try
            End Try
        End Sub

        Private Sub answer(ctx As HttpListenerContext, status As Integer, html As String)
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(html)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = "text/html; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End Sub

        ''' <summary>Stops waiting for the browser; the flow is idle again.</summary>
        Public Sub Cancel()
            AuthFlowState = 0
            Dim l = listener
            If l IsNot Nothing AndAlso l.IsListening Then l.Stop()
        End Sub

        Public Sub SleepMs(ms As Integer)
            Thread.Sleep(ms)
        End Sub

        Public Function RefreshAccessToken() As Boolean
            LastMethodSuccess = requestTokens("grant_type=refresh_token&refresh_token=" & Uri.EscapeDataString(RefreshToken))
            Return LastMethodSuccess
        End Function

        ''' <summary>
        ''' Form post to TokenEndpoint; on a 200 reply fills AccessToken, RefreshToken (when a new one
        ''' is issued) and AccessTokenResponse.
        ''' </summary>
        Private Function requestTokens(form As String) As Boolean
            LastErrorText = ""
            Dim http As New Http
            If UseBasicAuth Then
                http.SetRequestHeader("Authorization", "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(ClientId & ":" & ClientSecret)))
            Else
                form &= "&client_id=" & Uri.EscapeDataString(ClientId) & "&client_secret=" & Uri.EscapeDataString(ClientSecret)
            End If
            http.Accept = "application/json"
            Dim resp As HttpResponse = http.Send("POST", TokenEndpoint, form, "application/x-www-form-urlencoded")
            If resp Is Nothing Then
                LastErrorText = http.LastErrorText
                Return False
            End If
            If resp.StatusCode <> 200 Then
                LastErrorText = "Token endpoint replied " & resp.StatusCode & ": " & resp.BodyStr
                Return False
            End If
            Try
                Dim reply As JObject = JObject.Parse(resp.BodyStr)
                AccessToken = CStr(reply("access_token"))
                If reply("refresh_token") IsNot Nothing Then RefreshToken = CStr(reply("refresh_token"))
                AccessTokenResponse = resp.BodyStr
                Return True
            Catch ex As Exception
                LastErrorText = "Token endpoint reply is not JSON: " & ex.Message
                Return False
            End Try
        End Function
    End Class
End Namespace
