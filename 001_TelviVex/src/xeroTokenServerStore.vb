''' <summary>
''' Holds the customer and licence details that every request to the licence server needs, and sends
''' or revokes refresh tokens using them; setVars must supply a non-zero customer ID before any
''' token actually goes out.
''' </summary>
Public Class xeroTokenServerStore

    Dim LicenseID As Long = 0
    Dim custID As Long = 0
    Dim Password As String = ""
    Dim serverURL As String = ""
    Dim recType As String = "XERO"
    Dim tempID As Long = 0
    ''' <summary>
    ''' Holds a token that sendToken received while custID was still 0, so that setVars can send it
    ''' once the details arrive.
    ''' </summary>
    Dim sendWhenSet As String = ""

    Sub setVars(_LicenseID As Long, _tempID As Long, _custID As Long, _Password As String, _serverURL As String)

        LicenseID = _LicenseID
        custID = _custID
        Password = _Password
        serverURL = _serverURL
        tempID = _tempID
        ' A token held back earlier is sent now, after the fields above are filled, and is then
        ' cleared so it is not replayed on a later setVars call.
        If sendWhenSet <> "" And custID <> 0 Then
            sendToken(sendWhenSet)
            sendWhenSet = ""
        End If

    End Sub

    Sub sendRevoke(refresh_token As String)

        Dim noVar As String = ""
        Dim cParams As String
        Dim custName As String
        Dim resp As String
        Dim errNo As String
        Dim errTxt As String
        Dim errorState As Long

        LastErrorPosition = "zRegistrationV2:sendRefreshTokenToServer_Revoke step 1"

        custName = Password
        ' A zero customer ID sends the fixed name "TempLicense" in place of the Password value.
        If custID = 0 Then
            custName = "TempLicense"
        End If

        ' There are nine pipe-separated fields, in the same order sendToken uses. The last three
        ' are always empty.
        cParams = tempID & "|" & custID & "|" & custName & "|" & My.Computer.Name & "|" & recType & "|" & refresh_token & "|" & noVar & "|" & noVar & "|" & noVar
        resp = callFunction("sendRefreshTokenToServer_Revoke", cParams)

        ' Success is only an errorcode of exactly "0". A missing tag or any other code falls
        ' through to the error-text branch.
        errNo = Tools.Tags.HTMLGetSection("<errorcode>", " " & resp & " ", "</errorcode>", "", 0)
        errorState = 0
        errTxt = ""
        LastErrorPosition = "zRegistrationV2:sendRefreshTokenToServer_Revoke step2"
        If errNo = "0" Then 'success
            Exit Sub
        Else
            ' InStr returns 0 when the errortxt tag is absent.
            If InStr(resp, "<errortxt>") = 0 Then
                errTxt = "Invalid response from server"
            Else
                errTxt = Tools.Tags.HTMLGetSection("<errortxt>", " " & resp & " ", "</errortxt>", "", 0)
            End If
        End If

    End Sub

    Sub sendToken(refresh_token As String)

        Dim noVar As String = ""

        ' Until setVars sets a customer ID, the token is parked in sendWhenSet instead of being
        ' sent.
        If custID = 0 Then
            sendWhenSet = refresh_token
            Exit Sub
        End If

        ' This Static value persists between calls on the same instance, so sending the same token
        ' twice in a row makes only one server call. It is recorded before the request and cleared
        ' when the request fails, so a repeat call sends that token again.
        Static lastrefresh_token As String = ""
        Dim cParams As String
        Dim custName As String
        Dim resp As String
        Dim errNo As String
        Dim errTxt As String
        Dim errorState As Long

        If refresh_token = lastrefresh_token Then Exit Sub
        lastrefresh_token = refresh_token

        LastErrorPosition = "zRegistrationV2:sendAccessTokenToServer step 1"

        custName = Password
        If custID = 0 Then
            custName = "TempLicense"
        End If


        cParams = tempID & "|" & custID & "|" & custName & "|" & My.Computer.Name & "|" & recType & "|" & refresh_token & "|" & noVar & "|" & noVar & "|" & noVar
        resp = callFunction("sendRefreshTokenToServer", cParams)

        errNo = Tools.Tags.HTMLGetSection("<errorcode>", " " & resp & " ", "</errorcode>", "", 0)
        errorState = 0
        errTxt = ""
        LastErrorPosition = "zRegistrationV2:sendAccessTokenToServer step2"
        If errNo = "0" Then 'success
            Exit Sub
        Else
            lastrefresh_token = ""
            If InStr(resp, "<errortxt>") = 0 Then
                errTxt = "Invalid response from server"
            Else
                errTxt = Tools.Tags.HTMLGetSection("<errortxt>", " " & resp & " ", "</errortxt>", "", 0)
            End If
        End If


    End Sub

    Private Function callFunction(func As String, data As String, Optional VersionNo As Long = 1) As String

        Dim url As String

        ' The version number is prefixed to the data, so the default gives "1|tempID|custID|...".
        ' That text is encrypted and then URL-encoded into the data parameter.
        url = serverURL & "?func=" & func & "&data=" & Tools.Internet.URLEncode(Tools.Encrypt2.EncryptSHA384(VersionNo & "|" & data, "YOUR_ENCRYPTION_KEY"), 999999999999)

        ' Left trims the URL to at most 2048 characters, so an overlong payload is cut short
        ' rather than rejected.
        Return Tools.Internet.GetURL(Left(url, 2048), 30)

    End Function


End Class
