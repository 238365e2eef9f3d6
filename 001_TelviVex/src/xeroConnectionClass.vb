Imports System.Text
Imports Chilkat
Imports System.IO
Imports Newtonsoft.Json

''' <summary>
''' Holds the state of one live connection: access token, refresh token, expiry, tenant id and the
''' company list. Each request method first calls refreshTokenIfNeedBe, then sends with the bearer
''' token and tenant header, then passes the response to doAnyErrorsOnStatusCode, which records
''' rate-limit headers and may ask for a retry. Short errors go to DataErrorText and user-facing
''' ones to DisplayErrorMessageAtEnd.
''' </summary>
Public Class xeroConnectionClass
    ''' <summary>
    ''' processJSONresponse hands every newly issued refresh token to this store, and
    ''' revokeXeroToken tells it about revocations after the service accepts them.
    ''' </summary>
    Public xeroTokenOnServer As New xeroTokenServerStore

    ''' <summary>
    ''' Shape of an error body that GetValidationErrorsMessage reads. Each Element carries an array
    ''' of ValidationErrors whose messages are joined into one line.
    ''' </summary>
    Class jsonError400class
        Public Property ErrorNumber As Integer
        Public Property Type As String
        Public Property Message As String
        Public Property Elements As Element()
    End Class

    Class Element
        Public Property ValidationErrors As ValidationError()
    End Class

    Class ValidationError
        Public Property Message As String
    End Class

    ''' <summary>
    ''' Set True only at the tokenStillGood label in openOnlineConnection. Cleared when refreshToken
    ''' or getTenentID fails.
    ''' </summary>
    Public conntionHasBeenMade As Boolean = False
    Public accessToken As String = ""
    Public refresh_token As String = ""
    ''' <summary>
    ''' Compared with Now before every request. A new instance holds DateTime.MinValue, so its first
    ''' request always tries a refresh.
    ''' </summary>
    Public expiresAt As DateTime
    ''' <summary>
    ''' Sent as the Xero-tenant-id header on every data request. It is filled by getTenentID or
    ''' loaded from the token file, and getTenentID blanks it before looking it up again.
    ''' </summary>
    Public tenantId As String = ""
    Public tokenFilename As String = "" 'The filname the connector was setup with... keeps details of currenly open connection
    ''' <summary>
    ''' Request methods append their url argument straight after this prefix and add no separator.
    ''' </summary>
    Public jsonEndPoint As String = "https://api.xero.com/api.xro/2.0/"
    'This save file version is         JSON serialised
    'Saved by tokenSaveLoadClass
    Public systemVersion As Long = 1
    ''' <summary>
    ''' Cleared at the start of each request and filled by doAnyErrorsOnStatusCode with a longer
    ''' message plus advice, for display after a batch of calls.
    ''' </summary>
    Public DisplayErrorMessageAtEnd As String = ""

    ''' <summary>
    ''' These three fields are refreshed from response headers by getApiUseage on every status
    ''' check. MinLimit_Remaining decides whether a 429 waits and retries or gives up.
    ''' </summary>
    Public DayLimit_Remaining As Long
    Public MinLimit_Remaining As Long
    Public AppMinLimit_Remaining As Long

    Public xeroCertifiedApp As Boolean = False


    ''' <summary>
    ''' When returnTrueOnStatus is nonzero, success means that exact status came back (for example
    ''' 204). In that path returnedJSON is not set, and no rate-limit or retry handling runs. Any
    ''' other status turns the body into a validation message. When it is zero, the body is returned
    ''' and checked by doAnyErrorsOnStatusCode. A per-minute 429 reruns the whole call with the same
    ''' arguments.
    ''' </summary>
    Public Function postJSON(url As String, jsonToPut As String, ByRef returnedJSON As String, Optional returnTrueOnStatus As Long = 0, Optional dontLog As Boolean = False) As Boolean
        DisplayErrorMessageAtEnd = ""
        ' Done before the request is built, so AuthToken below picks up a token renewed here.
        refreshTokenIfNeedBe()
        If Not UnlockChilcatIfNeedBe(DataErrorText) Then Return False
        Dim http As New Chilkat.Http
        ' The token is taken from xeroOnLine.xeroConnection, not from this instance's own field.
        http.AuthToken = xeroOnLine.xeroConnection.accessToken
        http.SetRequestHeader("Xero-tenant-id", tenantId)
        http.Accept = "application/json"
        ' The AA_ files have fixed names, so each call overwrites the previous one. dontLog only
        ' suppresses the Last_Write files.
        If logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_JSON_POST_send.json", jsonToPut, -1, -1)
        If dontLog = False Then Tools.file.WriteTextToFile(lastWriteFolder & "\Last_Write_Send.json", "POST " & Me.jsonEndPoint & url & " at " & Now & vbCrLf & jsonToPut, -1, -1)
        Dim resp As Chilkat.HttpResponse = http.PostJson(Me.jsonEndPoint & url, jsonToPut)
        ' This check runs before LastMethodSuccess is tested, so a transport failure in this mode
        ' is reported through the validation-message path.
        If returnTrueOnStatus > 0 Then
            If returnTrueOnStatus = resp.StatusCode Then
                Return True
            Else
                If logJson Then Tools.file.WriteTextToFile(lastWriteFolder & "\Last_Write_Recieve.json", "POST at " & Now & vbCrLf & resp.BodyStr, -1, -1)
                DataErrorText = GetValidationErrorsMessage(resp.BodyStr)
                Return False
            End If
        End If

        ' LastMethodSuccess is false when no HTTP response was obtained at all. In that case
        ' LastErrorText holds Chilkat's diagnostic text.
        If http.LastMethodSuccess <> True Then
            DataErrorText = http.LastErrorText
            Return False
        Else
            returnedJSON = resp.BodyStr
            If logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_JSON_POST_return.json", returnedJSON, -1, -1)
            If dontLog = False Then Tools.file.WriteTextToFile(lastWriteFolder & "\Last_Write_Recieve.json", "POST at " & Now & vbCrLf & returnedJSON, -1, -1)
            Dim try_again As Boolean
            ' Returns True for every status except 200. try_again is set only after a per-minute
            ' 429 wait, so the recursion repeats an identical request.
            If doAnyErrorsOnStatusCode(resp, try_again) Then
                If try_again = True Then
                    Return postJSON(url, jsonToPut, returnedJSON, returnTrueOnStatus, dontLog)
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Same flow as postJSON, without the status override, and it always writes the Last_Write
    ''' files. returnedJSON is blanked first, so a caller sees an empty string after a transport
    ''' failure.
    ''' </summary>
    Public Function putJSON(url As String, jsonToPut As String, ByRef returnedJSON As String) As Boolean
        returnedJSON = ""
        DisplayErrorMessageAtEnd = ""
        refreshTokenIfNeedBe()
        If Not UnlockChilcatIfNeedBe(DataErrorText) Then Return False
        Dim http As New Chilkat.Http
        http.AuthToken = xeroOnLine.xeroConnection.accessToken
        http.SetRequestHeader("Xero-tenant-id", tenantId)
        http.Accept = "application/json"
        If logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_JSON_PUT_send.json", jsonToPut, -1, -1)
        Tools.file.WriteTextToFile(lastWriteFolder & "\Last_Write_Send.json", "PUT " & Me.jsonEndPoint & url & " at " & Now & vbCrLf & jsonToPut, -1, -1)

        ' Sent as a text body with the given content type and utf-8 charset.
        Dim resp As Chilkat.HttpResponse = http.PText("PUT", jsonEndPoint & url, jsonToPut, "utf-8", "application/jsonrequest", False, False)
        If http.LastMethodSuccess <> True Then
            DataErrorText = http.LastErrorText
            Return False
        Else
            returnedJSON = resp.BodyStr

            If logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_JSON_PUT_return.json", returnedJSON, -1, -1)
            Tools.file.WriteTextToFile(lastWriteFolder & "\Last_Write_Recieve.json", "PUT " & Now & vbCrLf & returnedJSON, -1, -1)
            Dim try_again As Boolean
            If doAnyErrorsOnStatusCode(resp, try_again) Then
                If try_again = True Then
                    Return putJSON(url, jsonToPut, returnedJSON)
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' addHTTPHeader adds one extra request header when it is non-empty. overiderURL replaces the
    ''' whole URL, although the log files still name jsonEndPoint &amp; url. Success needs status
    ''' 200 and a body that passes isValidJSONresponse.
    ''' </summary>
    Public Function getJSON(url As String, ByRef returnedJSON As String, Optional addHTTPHeader As String = "", Optional addHTTPHeaderData As String = "", Optional overiderURL As String = "") As Boolean
        returnedJSON = ""
        DisplayErrorMessageAtEnd = ""
        'URL example /Accounts/Bank/090
        '        GET https://api.Xero.com/api.xro/2.0/Accounts/Bank/090

        refreshTokenIfNeedBe()
        If Not UnlockChilcatIfNeedBe(DataErrorText) Then Return False
        Dim http As New Chilkat.Http
        http.AuthToken = xeroOnLine.xeroConnection.accessToken
        http.SetRequestHeader("Xero-tenant-id", tenantId)
        If addHTTPHeader <> "" Then
            http.SetRequestHeader(addHTTPHeader, addHTTPHeaderData)
        End If
        http.Accept = "application/json"
        If logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_JSON_GET_send.json", jsonEndPoint & url, -1, -1)

        ' On a retry the built URL is passed back in as overiderURL, so the repeat goes to the
        ' same address.
        If overiderURL = "" Then overiderURL = Me.jsonEndPoint & url
        Dim resp As Chilkat.HttpResponse = http.QuickRequest("GET", overiderURL)
        If http.LastMethodSuccess <> True Then
            DataErrorText = http.LastErrorText
            ' With LogCacheDirectory on, each GET writes a file named after the cleaned URL plus a
            ' timestamp to the second. Two calls for the same URL within one second share a file
            ' name.
            If Me.LogCacheDirectory Then Tools.file.WriteTextToFile(cacheFolder & "\" & CleanFileName(jsonEndPoint & url) & "_" & Format(Now(), "yyyyMMddHHmmss") & ".json", jsonEndPoint & url & Environment.NewLine & "Error:" & DataErrorText, -1, -1)

            Return False
        Else
            returnedJSON = resp.BodyStr
            If Me.LogCacheDirectory Then Tools.file.WriteTextToFile(cacheFolder & "\" & CleanFileName(jsonEndPoint & url) & "_" & Format(Now(), "yyyyMMddHHmmss") & ".json", jsonEndPoint & url & Environment.NewLine & returnedJSON, -1, -1)

            If logJson Then Tools.file.WriteTextToFile(cacheFolder & "\AA_JSON_GET_return.json", returnedJSON, -1, -1)
            Dim try_again As Boolean = False
            If doAnyErrorsOnStatusCode(resp, try_again) Then
                If try_again = True Then
                    Return getJSON(url, returnedJSON, addHTTPHeader, addHTTPHeaderData, overiderURL)
                Else
                    Return False
                End If
            Else
                Return isValidJSONresponse(returnedJSON)
            End If
        End If
    End Function

    ''' <summary>
    ''' Replaces each character that Windows forbids in file names with an underscore and trims the
    ''' ends. For example, "a/b:c" becomes "a_b_c".
    ''' </summary>
    Public Function CleanFileName(ByVal fileName As String) As String
        For Each c In Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(c, "_"c)
        Next
        Return fileName.Trim()
    End Function

    'Name from Xero Tennent call
    Public jsonDataTennentList As List(Of jsonClassTennent)

    ''' <summary>
    ''' One entry from the connections list. OLECode does not come from the service; getTenentID
    ''' fills it through GetOLEcode.
    ''' </summary>
    Public Class jsonClassTennent
        Public Property id As String
        Public Property authEventId As String
        Public Property tenantId As String
        Public Property tenantType As String
        Public Property tenantName As String
        Public Property createdDateUtc As DateTime
        Public Property updatedDateUtc As DateTime
        Public Property OLECode As String
    End Class

    ''' <summary>
    ''' Exact, case-sensitive match on OLECode. Returns False when the list is Nothing or empty,
    ''' which happens before getTenentID has run.
    ''' </summary>
    Public Function ValidateConnectIsInList(ByVal OLECode As String) As Boolean
        If jsonDataTennentList IsNot Nothing AndAlso jsonDataTennentList.Count > 0 Then
            Dim tenantDetails As jsonClassTennent = jsonDataTennentList.FirstOrDefault(Function(t) t.OLECode = OLECode)
            If tenantDetails IsNot Nothing Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Removes only the first entry whose tenantId matches and reports the outcome on the console.
    ''' Declared As Object with no Return statement, so it always returns Nothing.
    ''' </summary>
    Public Function RemoveTenentFromList(ByVal tenentID As String) As Object
        If jsonDataTennentList IsNot Nothing AndAlso jsonDataTennentList.Count > 0 Then
            ' Find the object with the specified ID
            Dim tenantDetails As jsonClassTennent = jsonDataTennentList.FirstOrDefault(Function(t) t.tenantId = tenentID)

            If tenantDetails IsNot Nothing Then
                ' Remove the object from the list
                jsonDataTennentList.Remove(tenantDetails)
                Console.WriteLine("Tenant removed successfully.")
            Else
                Console.WriteLine("Tenant with the specified ID not found.")
            End If
        Else
            Console.WriteLine("The tenant list is empty or null.")
        End If

    End Function

    ''' <summary>
    ''' Kept in the token file alongside the tokens. A nonzero value loaded from the file replaces
    ''' it, and processJSONresponse generates one if it is still 0 when saving.
    ''' </summary>
    Public tempID As Long = 0

    ''' <summary>
    ''' Reads the token file only when xeroOnLine.xeroConnection has no refresh token yet. The load
    ''' fills this instance's fields ByRef. The refresh token is handed back through
    ''' _returnedRefreshToken even if revocation then fails. Returns True only after a 200 from the
    ''' revocation endpoint, and only then is the server store told.
    ''' </summary>
    Public Function revokeXeroToken(ByRef _returnedRefreshToken As String)
        _returnedRefreshToken = ""
        Try
            'Open connection to Xero Token
            'find last client ack
            Dim lastClinetAckTempId As Long = 0
            'if the refresh token has been set then don't load to save time
            If xeroOnLine.xeroConnection.refresh_token = "" Then
                Dim loader As New tokenSaveLoadClass
                If loader.load(tokenFilename, accessToken, expiresAt, refresh_token, tenantId, systemVersion, lastClinetAckTempId) = False Then
                    Return False
                End If
            End If

            If lastClinetAckTempId <> 0 Then tempID = lastClinetAckTempId

            _returnedRefreshToken = refresh_token


            If postJSONrevoke(refresh_token) Then
                xeroTokenOnServer.sendRevoke(refresh_token)
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception

        End Try
    End Function

    ''' <summary>
    ''' Authenticates with Basic credentials built from client id and secret. For example,
    ''' "id:secret" encodes to "aWQ6c2VjcmV0". The body is the form pair token=&lt;refresh
    ''' token&gt;. Returns True only on status 200.
    ''' </summary>
    Public Function postJSONrevoke(_refresh_token As String) As Boolean
        Dim http As New Chilkat.Http
        ' Add basic authentication header
        Dim userPass As String = globals.xeroClientId & ":" & globals.xeroClientSecret

        ' Converting userInfo to bytes
        Dim userPassBytes As Byte() = Encoding.UTF8.GetBytes(userPass)
        ' Convert to Base64 string
        Dim authInfoBase64 As String = Convert.ToBase64String(userPassBytes)

        http.SetRequestHeader("authorization", "Basic " + authInfoBase64)

        http.SetRequestHeader("Content-Type", "application/x-www-form-urlencoded")

        http.Accept = "application/json"

        Dim jsonToPut As String = "token=" & _refresh_token
        ' The log writes a masked placeholder instead of the token value.
        If globals.logJson Then globals.Tools.file.WriteTextToFile(cacheFolder & "\AA_JSON_POST_send.json", "token=***", -1, -1)

        Dim resp As Chilkat.HttpResponse = http.PostJson(xeroServerURL("https://identity.xero.com/connect/revocation"), jsonToPut)
        If http.LastMethodSuccess <> True Then
            Debug.WriteLine(http.LastErrorText)
            ' This path uses no vbCrLf, so the error text follows the timestamp on the same line.
            Tools.file.WriteTextToFile(lastWriteFolder & "\Last_Write_Recieve.json", "POST at " & Now & http.LastErrorText & " - " & "token=***", -1, -1)
            Return False
        Else
            If resp.StatusCode <> 200 Then
                Tools.file.WriteTextToFile(lastWriteFolder & "\Last_Write_Recieve.json", "POST at " & Now & vbCrLf & resp.BodyStr, -1, -1)
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Three routes lead to success: reuse a saved, unexpired token; refresh an expired saved
    ''' token; or run the browser sign-in. forceCompanySelection skips the saved file and forces the
    ''' browser route. The status form opened here is closed on every exit path.
    ''' </summary>
    Public Function openOnlineConnection(tokenFilename_ As String, Optional forceCompanySelection As Boolean = False, Optional dontOpenNewConnectionIfNoConnections As Boolean = False) As Boolean
        tokenFilename = tokenFilename_

        DisplayErrorMessageAtEnd = ""
        xeroOnLine.visualFeedback.frmStatusShow("Opening Connection to Xero", "")

        If Not UnlockChilcatIfNeedBe(DataErrorText) Then
            xeroOnLine.visualFeedback.frmStatusClose()
            Return False
        End If

        Dim oauth2 As New Chilkat.OAuth2

        Try

            'find last client ack
            Dim lastClinetAckTempId As Long = 0
            ' The existence check stops a missing file from reaching the loader.
            If My.Computer.FileSystem.FileExists(tokenFilename) = True And forceCompanySelection = False Then
                'Open connection to Xero Token
                Dim ErrorText As String = ""

                Dim loader As New tokenSaveLoadClass
                ' On success the loader fills accessToken, expiresAt, refresh_token, tenantId,
                ' systemVersion and the last ack id ByRef.
                If loader.load(tokenFilename, accessToken, expiresAt, refresh_token, tenantId, systemVersion, lastClinetAckTempId) = True Then
                    If lastClinetAckTempId <> 0 Then
                        tempID = lastClinetAckTempId

                    End If
                    ' refreshToken also saves the renewed token. If the refresh fails, control
                    ' falls through to the flag check and then to the browser sign-in.
                    If expiresAt < Now Then
                        If refreshToken() = True Then
                            xeroOnLine.visualFeedback.frmStatusClose()
                            Return True
                        End If
                    Else
                        ' An unexpired token needs no network call, so the code jumps straight to
                        ' the success label.
                        GoTo tokenStillGood
                    End If
                End If
            End If
            ' With this flag set, the method returns True and marks the connection made even when
            ' no token was loaded, or when the refresh failed.
            If dontOpenNewConnectionIfNoConnections = True Then
                GoTo tokenStillGood
            End If
        Catch ex As Exception
        End Try

        ''''Xero is not connected as the token file in the temp folder is not present on if there is a file it has expired
        ''''We need to go through the process of getting a new connection to Xero
        'For this one: 'https://developer.xero.com/documentation/oauth2/auth-flow


        ' The OpenIdConnect authentication requires a listen port.  When redirected to the localhost, Chilkat temporarily listens on
        ' for the incoming connection request from the browser, which contains an authorization code needed
        ' to obtain an access token.  The listen will time-out after about 30 seconds.
        ' When logging in, the browser will show that the connection to 0.0.0.0 was refused.  This is normal and expected.
        ' (The URL is "http://0.0.0.0:55568"
        oauth2.ListenPort = 55568

        ' Provide our app's authorization and token endpoints.
        oauth2.AuthorizationEndpoint = xeroServerURL("https://login.xero.com/identity/connect/authorize")
        ' Same token endpoint that refreshToken uses for renewals.
        oauth2.TokenEndpoint = xeroServerURL("https://identity.xero.com/connect/token")

        ' When a user successfully logs in, some HTML is displayed in the browser, such as a "Login Successful" message.
        ' Your app can provide is own HTML to be displayed here.
        Dim htmlSuccess As String
        ' Page shown in the browser after the local listener receives an approved redirect.
        ' htmlCancel is shown when access is denied.
        htmlSuccess = "" & vbCrLf & _
            "<html>" & vbCrLf & _
            "  <head>" & vbCrLf & _
            "    <title>WelneNex for Xero</title>" & vbCrLf & _
            "  <style type=""text/css"">" & vbCrLf & _
            "  body {" & vbCrLf & _
            "   font-family: verdana, arial, sans-serif;" & vbCrLf & _
            "  }" & vbCrLf & _
            "  </style>  " & vbCrLf & _
            "" & vbCrLf & _
            "  </head>" & vbCrLf & _
            "" & vbCrLf & _
            "<body>" & vbCrLf & _
            "<h1>Connected to Xero</h1>" & vbCrLf & _
            "WelneNex for Xero is now connected to Xero.  <br><br><b>You can close this window... </b> " & vbCrLf & _
            "" & vbCrLf & _
            "</body>" & vbCrLf & _
            "</html>" & vbCrLf & _
            ""
        Dim htmlCancel As String
        htmlCancel = "" & vbCrLf & _
            "<html>" & vbCrLf & _
            "  <head>" & vbCrLf & _
            "    <title>WelneNex for Xero</title>" & vbCrLf & _
            "  <style type=""text/css"">" & vbCrLf & _
            "  body {" & vbCrLf & _
            "   font-family: verdana, arial, sans-serif;" & vbCrLf & _
            "  }" & vbCrLf & _
            "  </style>  " & vbCrLf & _
            "" & vbCrLf & _
            "  </head>" & vbCrLf & _
            "" & vbCrLf & _
            "<body>" & vbCrLf & _
            "<h1>Connection to Xero Cancelled</h1>" & vbCrLf & _
            "WelneNex for Xero will not work until given connection permissions.  <br><br><b>You can close this window... </b> " & vbCrLf & _
            "" & vbCrLf & _
            "</body>" & vbCrLf & _
            "</html>" & vbCrLf & _
            ""


        oauth2.RedirectAllowHtml = htmlSuccess
        oauth2.RedirectDenyHtml = htmlCancel

        ' The ClientId is the unique API consumer key, and ClientSecret is the secret key issued to your app
        ' when you register as a developer.  Be very careful not to inadvertently give anyone your secret key,
        ' as it is supposed to be a secret between your app and the Xero infrastructure.
        oauth2.ClientId = xeroClientId
        ' UseBasicAuth sends the client id and secret in a Basic header when codes are exchanged
        ' for tokens.
        oauth2.ClientSecret = xeroClientSecret
        'Tell it to send both client id and secret using basic auth.
        oauth2.UseBasicAuth = True

        ' Request "offline" access, which means we want a refresh token
        ' so that we can refresh the access token w/o requiring the user to login again.
        'https://developer.xero.com/documentation/oauth2/scopes/
        oauth2.Scope = xeroScope

        ' 1. Start the OAuth2 process...
        '-------------------------------------------------------------
        ' First call the StartAuth method, which returns the URL to visit in your browser.
        Dim url As String = oauth2.StartAuth()
        ' StartAuth builds the sign-in URL and starts the background listener. A failure here
        ' stops before any browser is opened.
        If oauth2.LastMethodSuccess = False Then
            DataErrorText = "xero.openOnlineConnection Stage 2 " & oauth2.LastErrorText
            xeroOnLine.visualFeedback.frmStatusClose()
            Return False
        End If

        Debug.WriteLine("URL: " & url)


        'Call non modal status report form with two options, message and data / url to open
        'Auto load the xero login page with a handler to process the rest of the job
        xeroOnLine.visualFeedback.frmStatusUpdate("Please login and give permissions", "Using the browser window")
        ' The URL must be visited in a browser.
        ' This launches the system default browser.
        Tools.Internet.OpenURLInBrowser(url)

        ' The AuthFlowState property is an integer indicating the state of the OAuth2 authorization process.
        ' State 2 is where we are waiting for the browser to redirect to our local IP/port.
        ' The OAuth2 component is listening in the background for the redirect.
        ' Meanwhile, let's sleep until the AuthFlowState advances to 3 or greater...
        Dim ms As Integer = 0
        ' Polls every 100 ms for up to 90000 ms, which is 900 polls. Pressing stop on the status
        ' form ends the wait early.
        While ms < 90000 And oauth2.AuthFlowState < 3
            oauth2.SleepMs(100)
            ms += 100
            If xeroOnLine.visualFeedback.frmStatusIsStop() = True Then
                Exit While
            End If
        End While

        xeroOnLine.visualFeedback.frmStatusUpdate("Permissions granted", "")
        ' A state below 3 means the browser never came back or the user pressed stop. Cancel shuts
        ' the listener down before returning.
        If oauth2.AuthFlowState < 3 Then
            oauth2.Cancel()
            DataErrorText = "xero.openOnlineConnection Stage 3 No response from the browser!"
            xeroOnLine.visualFeedback.frmStatusClose()
            Return False
        End If

        ' 2. After the access & refresh tokens are retrieved...
        '-------------------------------------------------------------
        ' Our AuthFlowState should now be 3, meaning we've succeeded in retrieving the tokens.
        ' (If the state is 4, then the user denied access.  If 5, then something failed during the process.

        If oauth2.AuthFlowState = 5 Then
            ' State 5 means the exchange failed, and FailureInfo carries Chilkat's reason.
            DataErrorText = "xero.openOnlineConnection Stage 4 OAuth2 failed to complete." & oauth2.FailureInfo
            xeroOnLine.visualFeedback.frmStatusClose()
            Return False
        End If

        If oauth2.AuthFlowState = 4 Then
            ' State 4 means the user refused consent in the browser.
            DataErrorText = "xero.openOnlineConnection Stage 5 OAuth2 authorization was denied." & oauth2.AccessTokenResponse
            xeroOnLine.visualFeedback.frmStatusClose()
            Return False
        End If

        ' Catches any state other than 3, which is the only one carrying usable tokens.
        If oauth2.AuthFlowState <> 3 Then
            DataErrorText = "xero.openOnlineConnection Stage 6 Unexpected AuthFlowState:" & oauth2.AuthFlowState
            xeroOnLine.visualFeedback.frmStatusClose()
            Return False
        End If

        ' Get the access token from the Tokens property.

        accessToken = oauth2.AccessToken

        ' The Token property contains the full JSON access token
        ' response.  It also contains (within in the JSON) the
        ' refresh token, if any.
        processJSONresponse(oauth2.AccessTokenResponse)

' Reached from the cached-token shortcuts and from a completed browser flow. The refresh branch
' returns earlier on its own.
tokenStillGood:


        conntionHasBeenMade = True
        xeroOnLine.visualFeedback.frmStatusClose()
        Return True

    End Function


    ''' <summary>
    ''' Called at the top of every request. The refresh result is not checked here.
    ''' </summary>
    Public Sub refreshTokenIfNeedBe()
        If expiresAt < Now Then 'Refresh the access token before expiting
            refreshToken()
        End If
    End Sub

    ''' <summary>
    ''' Trades the stored refresh token for a new access token. On success processJSONresponse
    ''' stores the newly issued refresh token, looks up the tenant again and rewrites the token
    ''' file. On failure it clears conntionHasBeenMade and returns False.
    ''' </summary>
    Public Function refreshToken() As Boolean
        If Not UnlockChilcatIfNeedBe(DataErrorText) Then Return False
        Dim success As Boolean = False

        'https://developer.xero.com/documentation/oauth2/auth-flow
        'refreshtoken
        Dim oauth2 As New Chilkat.OAuth2
        Dim jsonToken As New Chilkat.JsonObject
        '  The TokenEndpoint is where your app goes to get access and refresh tokens,
        ' and to refresh the access token.
        oauth2.TokenEndpoint = xeroServerURL("https://identity.xero.com/connect/token")

        oauth2.ClientId = xeroClientId
        oauth2.ClientSecret = xeroClientSecret
        oauth2.UseBasicAuth = True
        oauth2.RefreshToken = refresh_token
        success = oauth2.RefreshAccessToken()

        If success <> True Then
            Debug.WriteLine(oauth2.LastErrorText)
            DataErrorText = "xero.refreshToken Failed " & oauth2.LastErrorText
            conntionHasBeenMade = False
            Return False
        End If
        accessToken = oauth2.AccessToken


        'Refresh Token
        processJSONresponse(oauth2.AccessTokenResponse)

        Return True
    End Function

    ''' <summary>
    ''' tenantId is blanked first, so any failure leaves it empty. With one company, that company is
    ''' chosen. With several, the first is chosen unless another's OLECode equals
    ''' OLEcodetoTryToSelect. For example, with ABCD01 and EFGH01 and the argument "EFGH01", the
    ''' second is chosen. Every company gets an OLE code assigned.
    ''' </summary>
    Public Function getTenentID(Optional OLEcodetoTryToSelect As String = "") As Boolean
        Dim http As New Chilkat.Http
        tenantId = ""
        http.AuthToken = accessToken
        http.Accept = "application/json"
        If Not UnlockChilcatIfNeedBe(DataErrorText) Then Return False

        Dim resp As Chilkat.HttpResponse = http.QuickRequest("GET", xeroServerURL("https://api.xero.com/connections"))
        If http.LastMethodSuccess <> True Then
            Debug.WriteLine(http.LastErrorText)
            DataErrorText = "xero.getTenentID " & http.LastErrorText
            ' A transport failure here also marks the connection as not made, the same as a failed
            ' refresh.
            conntionHasBeenMade = False
            Return False
        End If
        If resp.StatusCode <> 200 Then
            Debug.WriteLine("Failed.")
            DataErrorText = "xero.getTenentID Failed"
            conntionHasBeenMade = False
            Return False
        End If

        Dim JSON = resp.BodyStr
        If logJson Then Tools.file.WriteTextToFile(cacheFolder & "AA_JSON_GET_connections.json", JSON, -1, -1)
        If isValidJSONresponse(JSON) Then
            ' If the body is an empty array, neither loop runs, tenantId stays empty and the
            ' method returns False.
            jsonDataTennentList = JsonConvert.DeserializeObject(Of IEnumerable(Of jsonClassTennent))(JSON)
            Dim chosenTenentId As String = ""
            If jsonDataTennentList.Count = 1 Then
                For Each company In jsonDataTennentList
                    chosenTenentId = company.tenantId
                    company.OLECode = GetOLEcode(company.tenantName, company.tenantId)
                Next
            Else
                Dim counter As Long = 0
                For Each company In jsonDataTennentList
                    If counter = 0 Then chosenTenentId = company.tenantId
                    company.OLECode = GetOLEcode(company.tenantName, company.tenantId)
                    If OLEcodetoTryToSelect = company.OLECode Then
                        chosenTenentId = company.tenantId
                    End If
                    counter += 1
                Next
            End If
            tenantId = chosenTenentId
        End If
        Return tenantId <> ""
    End Function

    ''' <summary>
    ''' Parses the token response, then sets expiry and the refresh token. It looks up the tenant
    ''' before saving, so the file stores the chosen company. Returns True even when the tenant
    ''' lookup fails.
    ''' </summary>
    Public Function processJSONresponse(JSON As String) As Boolean
        Dim success As Boolean = False
        Dim jsonToken As New Chilkat.JsonObject
        success = jsonToken.Load(JSON)
        If success <> True Then
            DataErrorText = "xero.processJSONresponse " & jsonToken.LastErrorText
            Return False
        End If

        ' Take 10 seconds off so we don't use expired values
        expiresAt = DateAdd(DateInterval.Second, CDbl(jsonToken.StringOf("expires_in")) - 10, Now)
        refresh_token = jsonToken.StringOf("refresh_token")
        xeroTokenOnServer.sendToken(refresh_token)

        ' The open company stays selected; with none open, the first one listed is chosen.
        getTenentID(current_OLECode)

        Dim saver As New tokenSaveLoadClass
        If tempID = 0 Then
            ' Builds a number from month, day, hour, minute and second. For example, "0315093045"
            ' passes through Val to become 315093045.
            tempID = CLng(Val(Format(Now, "MMddhhmmss")))
        End If
        saver.save(tokenFilename, accessToken, expiresAt, refresh_token, tenantId, systemVersion, tempID)

        Return True
    End Function

    ''' <summary>
    ''' For example, Message "A validation exception occurred" with errors "Date is required" and
    ''' "Contact missing" gives "Xero Error:A validation exception occurred - Date is required,
    ''' Contact missing".
    ''' </summary>
    Public Function GetValidationErrorsMessage(ByVal json As String)
        Dim result As String = "Xero Error:"
        Dim obj As New jsonError400class

        obj = JsonConvert.DeserializeObject(Of jsonError400class)(json)

        result += obj.Message

        If IsNothing(obj.Elements) = False Then
            ' Access the deserialized object
            Dim validationErrorMessages As String = ""
            For Each element As Element In obj.Elements
                For Each validationError As ValidationError In element.ValidationErrors
                    If validationErrorMessages <> "" Then validationErrorMessages &= ", "
                    validationErrorMessages &= validationError.Message
                Next
            Next
            If validationErrorMessages <> "" Then
                result += " - " & validationErrorMessages
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns False only for 200, so other success codes such as 201 or 204 count as errors here.
    ''' Usage headers are read first so the 429 branch sees the current per-minute count.
    ''' </summary>
    Public Function doAnyErrorsOnStatusCode(resp As Chilkat.HttpResponse, ByRef try_Again As Boolean) As Boolean
        getApiUseage(resp)
        Select Case resp.StatusCode
            Case 200
                Return False
            Case 429
                Dim retry As Long = 0
                ' A zero per-minute count means a short pause will clear it. For example,
                ' Retry-After 45 waits 46 seconds, then asks the caller to resend. A day or
                ' app-wide limit returns an error with no retry.
                If MinLimit_Remaining = 0 Then
                    retry = resp.GetHeaderField("Retry-After")
                    xeroOnLine.visualFeedback.frmStatusShow("Xero is pausing due to data size for " & retry & " seconds", "")
                    Tools.WaitFor(retry + 1)
                    try_Again = True
                Else
                    DataErrorText = "Exceeded Xero API Limit of 5000 calls per day, 60 per minute, pre Xero company Limit exceeded:" & resp.GetHeaderField("X-Rate-Limit-Problem") & ".  Retry in " & resp.GetHeaderField("Retry-After") & " Seconds"
                    DisplayErrorMessageAtEnd = DataErrorText & vbNewLine & vbNewLine & "Please try later."
                End If
                Return True
            Case 503
                DataErrorText = "Exceeded Xero API Limit of 5000 calls per day, 60 per minute, pre Xero company Limit exceeded:" & resp.GetHeaderField("X-Rate-Limit-Problem") & ".  Retry in " & resp.GetHeaderField("Retry-After") & " Seconds"
                DisplayErrorMessageAtEnd = DataErrorText & vbNewLine & vbNewLine & "Please try later."
                Return True
            Case 400
                DataErrorText = GetValidationErrorsMessage(resp.BodyStr)
                Return True
            Case 401
                DataErrorText = "Xero Call: Unauthorized or Invalid authorization credentials"
                DisplayErrorMessageAtEnd = "Xero Call: Unauthorized or invalid authorization credentials" & vbNewLine & vbNewLine &
"Press the WelneNex [Setup] button And press [Connect to Xero Company] to select a Company to connect too."
                ' An authorization failure drops the current company's cache files and its list
                ' entry, so it must be connected again.
                DeleteCompanyConnectionAfterDisconnect(tenantId)
                Return True
            Case 403
                DataErrorText = "Xero Call: The connection has been denied; Someone has revoked the App Connections rights in Xero."
                DisplayErrorMessageAtEnd = "Xero Call: The connection has been denied; Someone has revoked the App Connections rights in Xero." & vbNewLine & vbNewLine &
"Press the WelneNex [Setup] button And press [Connect to Xero Company] to select a Company to reconnect."
                DeleteCompanyConnectionAfterDisconnect(tenantId)
                Return True
            Case 500
                DataErrorText = "Xero Call: Internal Error"
                DisplayErrorMessageAtEnd = "Xero Call: Internal Error" & vbNewLine & vbNewLine & "Press the WelneNex [Setup] button And press [Connect to Xero Company] to select a Company to connect too."
                Return True
            ' Unlisted statuses fall through to the final Return True, with try_Again left False.
            Case Else
                DataErrorText = "Xero Call gave error " & resp.StatusCode
                DisplayErrorMessageAtEnd = DataErrorText & vbNewLine & vbNewLine & "This may be due to data outside of the expected parameters"
        End Select
        Return True
    End Function

    ''' <summary>
    ''' The code is looked up before the entry is removed, because removal loses the tenant-to-code
    ''' mapping. Cache files are deleted only when a code was found.
    ''' </summary>
    Public Sub DeleteCompanyConnectionAfterDisconnect(tenantId)
        Dim code As String = GetCodeByTenentID(tenantId)
        If code <> "" Then
            xeroOnLine.DeleteCompanyCahceFiles(cacheFolder, code)
        End If

        RemoveTenentFromList(tenantId)
    End Sub

    ''' <summary>
    ''' Returns the first matching code, or "" when the list is Nothing or nothing matches.
    ''' </summary>
    Function GetCodeByTenentID(ByVal tenantId As String) As String
        If jsonDataTennentList Is Nothing Then Return ""
        For Each company In jsonDataTennentList
            If tenantId = company.tenantId Then
                Return company.OLECode
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' When there is a error 429 set, you can grab this information from the resp propertyy, GetHeaderField usinf the following keys
    ''' X-Rate-Limit-Problem       day, minute, or appminute.  For example, X-Rate-Limit-Problem: minute means the per-minute limit was hit.
    ''' Retry-After                An integer number of seconds to wait before making further API calls.  For example, Retry-After: 45 means you should wait at least 45 seconds before the next request is made.
    ''' X-DayLimit-Remaining       Tells you how many API calls are remaining for the current day.  This is an integer value ranging from 5000 down to 0.
    ''' X-MinLimit-Remaining       Tells you how many API calls are remaining for the current minute.  This is an integer value ranging from 60 down to 0.
    ''' X-AppMinLimit-Remaining    Tells you how many API calls are remaining for the current minute across all the users of your app.  This is an integer value ranging from 10000 down to 0.
    ''' </summary>
    ''' <param name="resp"></param>
    Sub getApiUseage(resp As Chilkat.HttpResponse)
        ' Header values arrive as strings and are converted to Long when assigned.
        DayLimit_Remaining = resp.GetHeaderField("X-DayLimit-Remaining")
        MinLimit_Remaining = resp.GetHeaderField("X-MinLimit-Remaining")
        'Has the minute API limit ben reached and the App it sleeping due to API overuse?
        AppMinLimit_Remaining = resp.GetHeaderField("X-AppMinLimit-Remaining")
    End Sub

    'Retuns the connection number to use and creates an entry in the dictionay if don't exist 
    Private Function GetOLEcode(CompanyName As String, tenantId As String) As String
        ' Reads the stored code first, so a tenant keeps the same code across sessions.
        Dim result As String = ""

        Dim oleCodeStoage As New oleCodeStoageClass
        result = oleCodeStoage.getOLEcodeByTenantID(tenantId)
        If result <> "" Then
            Return result
        End If

        ' A new code is the first four characters of the name with spaces removed, uppercased,
        ' plus a two-digit counter. For example, "My Company Ltd" gives "MYCO01". Names shorter
        ' than four characters keep their full length.
        Dim counter As Long = 1
        CompanyName = CompanyName.Replace(" ", "")
        Dim testCode As String = UCase(Left(CompanyName, 4)) & Format(counter, "00")

        ' Tries MYCO01, MYCO02 and so on until one is unused, then records it against the tenant.
        ' Past 99, Format yields three digits, such as MYCO100.
        While True
            If oleCodeStoage.IsCodeAlreadyUsed(testCode) = False Then
                oleCodeStoage.add(testCode, tenantId)
                result = testCode
                Exit While
            End If
            counter += 1
            testCode = UCase(Left(CompanyName, 4)) & Format(counter, "00")
        End While

        Return result
    End Function

    ''' <summary>
    ''' Only the argument is uppercased, so "myco01" matches a stored "MYCO01", but a stored
    ''' lowercase code never matches.
    ''' </summary>
    Public Function isOLEcodeInCompanyList(OLECode As String) As Boolean

        If jsonDataTennentList IsNot Nothing AndAlso jsonDataTennentList.Count > 0 Then
            For Each company In jsonDataTennentList
                If company.OLECode = UCase(OLECode) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Turns on the timestamped per-request GET files written by getJSON.
    ''' </summary>
    Public LogCacheDirectory As Boolean = False


End Class
