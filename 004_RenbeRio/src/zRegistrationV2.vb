' Keeps a product license for this client in step with a registration web service and caches it in
' encrypted files in NetWorkDirectory. Every encrypted server call goes through callFunction,
' which joins pipe-separated fields into the query string, and each reply is read as tagged text:
' an errorcode of 0 means success, and otherwise errortxt carries the message. Replies are copied
' into the public fields, SaveToFile writes those fields to a per-product license file, and
' LoadFromFile reads them back, with the password also kept in a separate shared file.
' IsRegistered and isComputerAllowedToUse try the cached file first and only ask the server when
' dates or flags call for it. When no license exists, they fall back to the browser-based account
' pickup in CreateOrMatchAccount.
Imports System.ComponentModel
Imports AddinExpress.MSO
Imports System.DateTime
Imports System.Math
Imports GenericParsing
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.Office.Interop
''' <summary>
''' Holds one license's state in public fields that every method reads and overwrites. Whichever
''' load, reply or form ran last decides what SaveToFile writes, so the order of calls on one
''' instance matters.
''' </summary>
Public Class zRegistrationV2
    Private Const encript = True
    ''' <summary>
    ''' When True, CreateOrMatchAccountOLD hides the promo code and reseller controls on the
    ''' new-account form.
    ''' </summary>
    Public NoPromoCode As Boolean = False
    ''' <summary>
    ''' A preset promo code. When it is not empty, CreateOrMatchAccountOLD puts it into the
    ''' new-account form and hides the promo controls, so the user cannot change it there.
    ''' </summary>
    Public setPromoCodeBefore As String = ""
    ''' <summary>
    ''' Appended to the forgot-password error shown when neither an account ID nor an e-mail address
    ''' was typed.
    ''' </summary>
    Private accountCanBeFound As String = "This would have set by the person who setup the account, and will be shown in the [Setup] window of other installed copies of WelneNex."
    ''' <summary>
    ''' Read by isAllowedToUpgrade. LoadFromFile resets it to False and sets it only when the
    ''' RcNoUpgrades tag holds a non-zero number.
    ''' </summary>
    Public RcNoUpgrades As Boolean = False 'Dont allow to upgrade 
    ''' <summary>
    ''' Raised when the SettingsDate in a server reply differs from the one cached before the call.
    ''' IsRegistered clears it at its start, so after IsRegistered it reflects only that call.
    ''' </summary>
    Public settingsHaveChanged As Boolean = False 'An event to stop next sync
    Public UpgradeVersionDesc As String = ""
    Public productName As String = "" 'from xml
    Public custID As Long = 0 'from xml
    Public Restrictions As String = "" 'from xml
    Public RestrictionsDesc As String = "" 'from xml
    Public licenseLevelNo As Long = 0 'from xml
    Public licenseLevel As String = "" 'from xml
    Public licenseDesc As String = "" 'from xml
    Public subscription As String = "" 'from xml
    Public showtxt As String = "" 'from xml
    ''' <summary>
    ''' Sent as a field by AccountCreate. IsRegistered replaces it with a non-empty currency
    ''' argument just before creating or matching an account.
    ''' </summary>
    Public CurrencyCode As String = "GBP" 'Options are GBP, USD, EUR
    ''' <summary>
    ''' Base address for every callFunction and callFunctionNoEncryption request. It is set once by
    ''' the constructor.
    ''' </summary>
    Public serverURL As String = ""
    Public ProductCode As String = "" 'Name of product
    Public ProductGroup As String = "" 'Stored in Rs.ProductGroup
    Public ProductDesc As String = "" 'Stored in Rs.Description
    Public NetWorkDirectory As String = ""

    'Local file
    Public email As String = ""
    Public Password As String = ""
    ''' <summary>
    ''' Identifies the license in the user-count, settings and error calls. It is filled by the
    ''' browser pickup, AccountCreate, readMainRecord and LoadFromFile.
    ''' </summary>
    Public LicenseID As Long = 0
    Public resellerName As String = ""
    Public ResellerID As Long = 0
    ''' <summary>
    ''' A non-empty value means the server has stopped this license. IsRegistered and
    ''' isComputerAllowedToUse show it and refuse, and getLicenseSummary marks the license
    ''' outstanding.
    ''' </summary>
    Public onStopMessage As String = ""
    Public userCountInUse As Long = 0
    Public licenseNoUsers As Long = 0
    Public forgotPasswordURL As String = ""
    Public accountURl As String = ""
    Public userList As String = ""
    Public invoiceOutstanding As Double = 0
    Public CompanyName As String = ""
    ''' <summary>
    ''' Cached expiry date. isComputerAllowedToUse skips the server while this date is today or
    ''' later and the machine identifier matches COMPID. The 1900 default fails that test until a
    ''' file has been loaded.
    ''' </summary>
    Public LicenseUntil As Date = DateSerial(1900, 1, 1)
    Public SettingsDate As Date = DateSerial(1900, 1, 1)
    ''' <summary>
    ''' Machine identifier read from the license file. isComputerAllowedToUse compares it with the
    ''' getMacAddress output for this machine.
    ''' </summary>
    Dim COMPID As String = ""
    Public onTrial As Boolean = False
    ''' <summary>
    ''' Set by IsRegistered and readAllModulesIfNeedBe when account creation was abandoned.
    ''' readAllModulesIfNeedBe clears it first.
    ''' </summary>
    Public userCanceledLicenseCreation As Boolean = False
    ''' <summary>
    ''' Set by the same two methods when account creation or matching completed, so callers can tell
    ''' a new link from a cached license.
    ''' </summary>
    Public userCreatenNewLicense As Boolean = False
    ''' <summary>
    ''' When this date is earlier than today, IsRegistered revalidates with the server, and each
    ''' reply supplies the next date. A stop message resets it to 1900, so the following call asks
    ''' the server again.
    ''' </summary>
    Public nextAskServerDate As Date
    ''' <summary>
    ''' Set only by AccountValidate4AllLicenses, when the server reports the password as changed or
    ''' wrong, so callers can prompt for a new one.
    ''' </summary>
    Public handlePasswordAsInvalid As Boolean = False

    ''' <summary>
    ''' SendMail concatenates the member into the relay request, so it travels as its number:
    ''' ErrorMail is 0 and SimpleSend is 3.
    ''' </summary>
    Public Enum MailTypes
        ErrorMail
        WarningMail
        GardetiaMail
        SimpleSend
    End Enum

    ''' <summary>
    ''' Stores the directory and product identifiers and picks the server address. No file or
    ''' network access happens until a method is called. NetWorkDirectory must be set here because
    ''' both file-name helpers build on it.
    ''' </summary>
    Sub New(_NetWorkDirectory As String, _RsProductGroup As String, _ProductCode As String, _ProductDesc As String)
        ' Records the current step in the shared LastErrorPosition before any work is done. Most
        ' methods below update it the same way as they progress.
        LastErrorPosition = "zRegistrationV2:new"

        If regUseLocalServer Then
            serverURL = "http://localhost:60748/Reg/WebService/XMLfunctions.aspx"
            serverURL = "https://www.registration.example/Reg/WebService/XMLfunctions.aspx"
        Else
            serverURL = "https://www.registration.example/Reg/WebService/XMLfunctions.aspx"
        End If
        ' ProductCode is the default wherever an override code is empty, in file names and in the
        ' validation and creation calls.
        ProductCode = _ProductCode
        NetWorkDirectory = _NetWorkDirectory
        ProductGroup = _RsProductGroup
        ProductDesc = _ProductDesc
    End Sub

    ''' <summary>
    ''' An empty code falls back to ProductCode, and the whole path is upper-cased: directory
    ''' C:\Data with code abc gives C:\DATA\ABC.DAT. SaveToFile, LoadFromFile and KillLiciense all
    ''' go through here, so they agree on the name.
    ''' </summary>
    Public Function getLicenseFileName(overideProductCode As String) As String
        If overideProductCode = "" Then overideProductCode = ProductCode
        Return UCase(NetWorkDirectory & "\" & overideProductCode & ".dat")
    End Function

    ''' <summary>
    ''' Always built from ProductCode and never from an override, so every product code handled by
    ''' this instance shares one password file. For code abc the file is ABC2.DAT in the upper-cased
    ''' directory.
    ''' </summary>
    Public Function getPasswordFileName() As String
        Return UCase(NetWorkDirectory & "\" & ProductCode & "2.dat")
    End Function

    ''' <summary>
    ''' Deletes only the license file, not the password file, and does nothing if the file is
    ''' absent. The next LoadFromFile for that code then fails, and IsRegistered goes back to the
    ''' server or the default product's file.
    ''' </summary>
    Public Sub KillLiciense(overideProductCode As String)
        LastErrorPosition = "zRegistrationV2:KillLiciense"
        If My.Computer.FileSystem.FileExists(getLicenseFileName(overideProductCode)) Then My.Computer.FileSystem.DeleteFile(getLicenseFileName(overideProductCode))
    End Sub

    Public Sub openAccountInBrowser()
        LastErrorPosition = "zRegistrationV2:openAccountInBrowser"
        ' accountURl is filled only by readMainRecord or LoadFromFile, hence the prompt to refresh
        ' the registration when it is still empty.
        If Not accountURl = "" Then
            refreshLicenseOnNextImport = 2
            Tools.Internet.OpenURLInBrowser(accountURl)
        Else
            MsgBox("Please press [Refresh Registration Button], in [setup] window, to connect to your account first.", MsgBoxStyle.Information, ApplicationName)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a loaded license passes the server check, or when the cached
    ''' nextAskServerDate says no check is due. Every early exit leaves the default False. The flow
    ''' is: load the cache for the code, or copy the default product's cache to it, or create an
    ''' account; then validate with the server when due and save the refreshed fields.
    ''' </summary>
    Public Function IsRegistered(overideProductCode As String, Optional AskServer As Boolean = False, Optional _CurrencyCode As String = "") As Boolean
        settingsHaveChanged = False

        LastErrorPosition = "zRegistrationV2:IsRegistered step 1"
        ' Each pass tries the cached file first. For a named code with no file, the default
        ' product's file is loaded and saved under the named code, so the next pass finds it. When
        ' the default file is missing as well, the loop ends and the function returns False.
        Do
            If LoadFromFile(overideProductCode) Then GoTo LicenseLoaded

            LastErrorPosition = "zRegistrationV2:IsRegistered step 2"
            If warmUpConnection() = False Then
                MsgBox("Please connect to the internet..." & vbCrLf & vbCrLf & "Please allow firewall, ports 80 or 443 to domain 'registration.example'.  The domain should resolve to IP 203.0.113.20 or 172.24.16.97 if we switch to backup server. ", MsgBoxStyle.Information, "Failed to talk to server")
                Exit Function
            End If

            ' An empty code means the default product itself has no license, so there is nothing
            ' to copy and an account must be created or matched.
            If overideProductCode = "" Then GoTo CreateAccount
            If Not LoadFromFile("") Then Exit Do
            ' Writes the fields just loaded from the default file under the override code's name.
            SaveToFile(overideProductCode)
        Loop
        GoTo L_EndOfFunction

' Reached for a missing default license or after a rejected login. A successful pickup falls
' through into LicenseLoaded, so the new credentials are validated at once.
CreateAccount:
        If _CurrencyCode <> "" Then CurrencyCode = _CurrencyCode
        If Not CreateOrMatchAccount(overideProductCode) Then
            userCanceledLicenseCreation = True
            Exit Function
        Else
            userCreatenNewLicense = True
        End If

LicenseLoaded:
        Dim responseTxt As String = ""

        ' Kept so that a change of SettingsDate made by AccountValidate can be detected after the
        ' call.
        Dim OLDSettingsDate As Date = SettingsDate

        If warmUpConnection() = False Then
            MsgBox("Please connect to the internet..." & vbCrLf & vbCrLf & "Please allow firewall, ports 80 or 443 to domain 'registration.example'.  The domain should resolve to IP 203.0.113.20 or 172.24.16.97 if we switch to backup server. ", MsgBoxStyle.Information, "Failed to talk to server")
            Exit Function
        End If

        LastErrorPosition = "zRegistrationV2:IsRegistered step 3"
        ' A negative Compare means the stored date is before today. A stored date of yesterday
        ' triggers a check; one of today does not, unless AskServer is True.
        If System.DateTime.Compare(nextAskServerDate, Today) < 0 Or AskServer = True Then
            'Has not phoned up the server since nextAskServerDate
            If AccountValidate(custID, Password, responseTxt, overideProductCode) Then
                LastErrorPosition = "zRegistrationV2:IsRegistered step 4"
                If Not onStopMessage = "" Then
                    MsgBox(onStopMessage, MsgBoxStyle.Critical, ApplicationName)
                    IsRegistered = False
                    ' Setting 1900 makes the next call check the server again until a later reply
                    ' supplies a fresh date.
                    nextAskServerDate = DateSerial(1900, 1, 1)
                    ' Stop messages whose first twelve characters read OUTSTANDING:, in any case,
                    ' also offer to open the account page for payment.
                    If UCase(Left(onStopMessage, 12)) = "OUTSTANDING:" Then
                        If MsgBox("Pay on line?", vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                            Tools.Internet.OpenURLInBrowser(accountURl)
                        End If
                    End If
                Else
                    IsRegistered = True
                End If

                ' Compares against the date captured before AccountValidate, which may have
                ' replaced SettingsDate from the reply.
                If OLDSettingsDate <> SettingsDate Then settingsHaveChanged = True

                LastErrorPosition = "zRegistrationV2:IsRegistered step 5"
                ' Saved even when a stop message was shown, so the stop state and the reset date
                ' persist to the next load.
                SaveToFile(overideProductCode)
            Else
                LastErrorPosition = "zRegistrationV2:IsRegistered step 6"
                ' AccountValidate sets this exact text when the reply has no errortxt tag.
                ' Network-level failures therefore stop here, while server-side rejections send
                ' the user back to account matching. Changing the text in AccountValidate would
                ' change this routing.
                If responseTxt = "Invalid response from server" Then
                    MsgBox("Problem communication with registration server... Please try again in a few minutes.", MsgBoxStyle.Critical, "Log In Failed")
                    IsRegistered = False
                Else
                    MsgBox(responseTxt, MsgBoxStyle.Critical, "Log In Failed")
                    ' After matching, control falls into LicenseLoaded again and validates the new
                    ' credentials, so repeated rejections keep coming back to this point.
                    GoTo CreateAccount
                End If
            End If
        Else
            ' No check is due, so the cached license is accepted on the strength of the warm-up
            ' call alone.
            IsRegistered = True
        End If

L_EndOfFunction:
        LastErrorPosition = "zRegistrationV2:IsRegistered step DONE"
    End Function

    Public Function isAllowedToUpgrade() As Boolean
        Return (Not RcNoUpgrades)
    End Function

    ''' <summary>
    ''' Sends ProductCode with the WarmUp function. It reports True only when the reply's errorcode
    ''' is exactly 0; any other reply, including one without the tag, gives False. IsRegistered and
    ''' readAllModulesIfNeedBe use it as a connectivity test.
    ''' </summary>
    Public Function warmUpConnection() As Boolean
        LastErrorPosition = "zRegistrationV2:warmUpConnection step 1"
        warmUpConnection = False
        Dim func As String = ProductCode
        Dim v As String = callFunction("WarmUp", func, 1)

        Dim errCode As String = Tools.Tags.HTMLGetSection("<errorcode>", " " & v & " ", "</errorcode>", "", 0)
        If errCode = "0" Then
            warmUpConnection = True
        End If
    End Function

    Public Function CreateOrMatchAccountForXero(ByVal overideProductCode As String) As Boolean
    End Function

    ''' <summary>
    ''' Links this copy to a license through a browser sign-in. A random request ID goes into the
    ''' page address, then the server is polled every two seconds with that ID until it reports the
    ''' pickup complete. The returned customer ID, license ID and password are saved to the license
    ''' and password files. The return value is set to True at the start and never changed.
    ''' </summary>
    Public Function CreateOrMatchAccount(
ByVal overideProductCode As String
    ) As Boolean
        CreateOrMatchAccount = True

        LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount step 1"
        LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount NEW2"

        ' Two GUIDs joined make a 72-character ID. The browser page and the PickUp polls both
        ' carry it, which is how the server pairs them.
        Dim requestId As String = Guid.NewGuid().ToString() & Guid.NewGuid().ToString()

        Dim pwd1 As String = ""
        Dim UserId As String = ""
        Dim keepGoing As Boolean = True
        Dim result As String = ""
        Dim strUrl As String

        strUrl = String.Format("https://connect.example/openID/WelneNexLoginToXeroAndConectToLicense/{0}/{1}", requestId, UserId)
        If regUseLocalServer Then
            strUrl = String.Format("https://localhost:7158/openID/WelneNexLoginToXeroAndConectToLicense/{0}/{1}", requestId, UserId)
        End If
        ' The accounting application code in Settings chooses the sign-in page. One code selects
        ' an alternate route; any other value keeps the default page set above.
        Select Case Settings.AccountsAppID
            Case "QBO"
                strUrl = String.Format("https://connect.example/openID/WelneNexLoginToQboAndConectToLicense/{0}/{1}", requestId, UserId)
                If regUseLocalServer Then
                    strUrl = String.Format("https://localhost:7158/openID/WelneNexLoginToQboAndConectToLicense/{0}/{1}", requestId, UserId)
                End If
        End Select

        MsgBox("WelneNex App needs to connect to your WelneNex License." & vbCrLf & vbCrLf & "A browser will open to authenticate your credentials.", MsgBoxStyle.Information, ApplicationName)

        Tools.Internet.OpenURLInBrowser(strUrl)

        ' Ends only when PickUp returns errorcode 0. Any other code leads to another two-second
        ' wait, with no limit on the number of attempts.
        Do While keepGoing
            Tools.WaitFor(2)

            ' Sends the fields 1, request ID, product code and password joined by pipes;
            ' callFunction then prefixes its own version number.
            Dim v As String = callFunction("PickUp", "" & 1 & "|" & requestId & "|" & overideProductCode & "|" & pwd1)

            Dim errCode As String = Tools.Tags.HTMLGetSection("<errorcode>", " " & v & " ", "</errorcode>", "", 0)
            result = Tools.Tags.HTMLGetSection("<result>", " " & v & " ", "</result>", "", 0)

            Select Case errCode
                Case "0"
                    keepGoing = False
                    custID = Val(Tools.Tags.HTMLGetSection("<CustID>", " " & v & " ", "</CustID>", "", 0))
                    LicenseID = Val(Tools.Tags.HTMLGetSection("<LicenseID>", " " & v & " ", "</LicenseID>", "", 0))
                    ' On success the result text becomes the password. The check after the loop
                    ' treats the result CANCEL differently.
                    Password = result
            End Select
        Loop

        ' Nothing is saved when the pickup returns CANCEL, so the cached files keep their earlier
        ' contents.
        If result = "CANCEL" Then
            MsgBox("PickUp Cancelled")
        Else
            SaveToFile(overideProductCode)
            savePassword()
        End If
    End Function

    ''' <summary>
    ''' Dialog-driven alternative to CreateOrMatchAccount. frmRegistrationGetAccount returns OK to
    ''' log in with typed credentials, NEW to pick up through the browser and then fill in the
    ''' new-account form, FORGOT to request a password reminder, and anything else to give up. OK
    ''' and NEW leave the While loop with the account saved; FORGOT and cancel return False.
    ''' </summary>
    Public Function CreateOrMatchAccountOLD(
ByVal overideProductCode As String
    ) As Boolean
        Dim f = New frmRegistrationGetAccount()
        Dim InputEmailAddress As String = ""
        Dim InputPassword As String = ""
        Dim InputCompanyName As String = ""
        Dim InputPhoneNo As String = ""

        Dim responseTxt As String = ""

        CreateOrMatchAccountOLD = True

        LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount step 1"

ShowAccountDialog:
        While True
            ' Pre-fills the ID box with a known customer ID, so a retry does not need retyping.
            If custID > 0 Then
                f.InpID.Text = custID
            End If
            f.ShowDialog()
            Select Case f.ret
                Case "OK"
                    LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount OK"
                    ' AccountValidate fills the fields from the reply first. Password is then
                    ' taken from the form, so the saved file carries both the reply and the typed
                    ' password.
                    If AccountValidate(f.InpID.Text, f.InpPassword1.Text, responseTxt, overideProductCode) Then
                        If Not responseTxt = "" Then
                            MsgBox(responseTxt, MsgBoxStyle.Information, "Login Successful")
                        End If
                        Password = f.InpPassword1.Text
                        ' The return value follows whether the license file was written.
                        CreateOrMatchAccountOLD = SaveToFile(overideProductCode)
                        savePassword()
                        LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount OK2"
                        MsgBox("Account found " & custID & " " & CompanyName, MsgBoxStyle.Information, "Account Connected")
                        ' Stores the customer ID in the current user's registry under AccID, as
                        ' AccountCreate also does.
                        Tools.Registry.SaveLocalUser("Software\Gardetia\Settings\UserPass", "AccID", custID)
                        Exit While
                    Else
                        ' A failed login leaves the Select, and the While loop shows the dialog
                        ' again.
                        MsgBox(responseTxt, MsgBoxStyle.Critical, "Log In Failed")
                    End If
                Case "NEW"
                    LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount NEW2"

                    Dim requestId As String = Guid.NewGuid().ToString() & Guid.NewGuid().ToString()

                    Dim pwd1 As String = ""
                    Dim UserId As String = ""
                    Dim keepGoing As Boolean = True
                    Dim result As String = ""
                    Dim strUrl As String

                    strUrl = String.Format("https://connect.example/openID/WelneNexLoginToXeroAndConectToLicense/{0}/{1}", requestId, UserId)
                    If regUseLocalServer Then
                        strUrl = String.Format("https://localhost:7158/openID/WelneNexLoginToXeroAndConectToLicense/{0}/{1}", requestId, UserId)
                    End If

                    MsgBox("WelneNex App needs to connect to your WelneNex License." & vbCrLf & vbCrLf & "A browser will open to authenticate your credentials.", MsgBoxStyle.Information, ApplicationName)

                    Tools.Internet.OpenURLInBrowser(strUrl)

                    Do While keepGoing
                        Tools.WaitFor(2)

                        Dim v As String = callFunction("PickUp", "" & 1 & "|" & requestId & "|" & overideProductCode & "|" & pwd1)

                        Dim errCode As String = Tools.Tags.HTMLGetSection("<errorcode>", " " & v & " ", "</errorcode>", "", 0)
                        result = Tools.Tags.HTMLGetSection("<result>", " " & v & " ", "</result>", "", 0)

                        Select Case errCode
                            Case "0"
                                keepGoing = False
                                custID = Val(Tools.Tags.HTMLGetSection("<CustID>", " " & v & " ", "</CustID>", "", 0))
                                LicenseID = Val(Tools.Tags.HTMLGetSection("<LicenseID>", " " & v & " ", "</LicenseID>", "", 0))
                                Password = result
                        End Select
                    Loop

                    If result = "CANCEL" Then
                        MsgBox("PickUp Cancelled")
                    Else
                        SaveToFile(overideProductCode)
                        savePassword()
                    End If
                    LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount NEW"
                    ' The new-account form reads and updates this instance through its
                    ' registration property.
                    Dim f1 As New frmRegisterationOpen()
                    f1.registration = Me

                    'MAYBE STOP ASKING FOR PROMOCODE??
                    If NoPromoCode Then
                        f1.Button2.Visible = False
                        f1.InpPromo.Visible = False
                        f1.Label5.Visible = False
                        f1.LabelReseller.Visible = False
                    End If
                    ' A marker file in the local working directory presets the promo code. This
                    ' assignment goes to the registrationV2 object, while the test below reads
                    ' this instance's field.
                    If My.Computer.FileSystem.FileExists(Settings.LocalWokingDirectory & "\XEROAPPSTOR.txt") Then
                        registrationV2.setPromoCodeBefore = "XEROAPPSTOR"
                    End If
                    If Not setPromoCodeBefore = "" Then
                        f1.Button2.Visible = False
                        f1.InpPromo.Visible = False
                        f1.Label5.Visible = False
                        f1.LabelReseller.Visible = False
                        f1.InpPromo.Text = setPromoCodeBefore
                    End If
                    ' Shows the form until AccountCreate succeeds. Server error code 4 jumps back
                    ' to the login dialog, and any other failure shows the form again.
                    Do

                        f1.ShowDialog()
                        Dim resetPassword As Long = 0
                        ' AccountCreate has already set email, Password, custID and LicenseID when
                        ' it succeeds, so the two saves below write the new account.
                        If AccountCreate(f1, responseTxt, resetPassword, overideProductCode) Then
                            SaveToFile(overideProductCode)
                            savePassword()
                            If Not responseTxt = "" Then
                                MsgBox(responseTxt, MsgBoxStyle.Information, "Account Created")
                            End If

                            Exit Do
                        Else
                            MsgBox(responseTxt, MsgBoxStyle.Critical, "Account Created Failed")
                            If resetPassword = 4 Then
                                ' Jumps to the label in front of the While loop, so the login
                                ' dialog is shown again with the fields as AccountCreate left
                                ' them.
                                GoTo ShowAccountDialog
                            End If
                        End If
                    Loop

                    f1 = Nothing

                    Exit While
                Case "FORGOT"
                    LastErrorPosition = "zRegistrationV2:CreateOrMatchAccount FORGOT"
                    ' With no ID entered, the message is shown and the dialog returns. Otherwise
                    ' the reminder is requested and the method returns False whatever the outcome.
                    If f.InpID.Text = "" Then
                        MsgBox("Please enter e-mail address or Account ID of account..." & vbCrLf & vbCrLf & accountCanBeFound, MsgBoxStyle.Critical, ApplicationName)
                    Else
                        If DoForgotPassword(f.InpID.Text, responseTxt) Then
                            MsgBox(responseTxt, MsgBoxStyle.Information, "Forgot Password")
                        Else
                            MsgBox(responseTxt, MsgBoxStyle.Critical, "Forgot Password")
                        End If
                        CreateOrMatchAccountOLD = False
                        GoTo CreateOrMatchAccountOLD_EXIT
                    End If
                Case Else
                    CreateOrMatchAccountOLD = False
                    GoTo CreateOrMatchAccountOLD_EXIT
            End Select
        End While

CreateOrMatchAccountOLD_EXIT:
        f = Nothing
    End Function

    ''' <summary>
    ''' Decides whether this machine may use the license. A cached, unexpired LicenseUntil with a
    ''' matching machine ID answers without contacting the server. Otherwise the server's user count
    ''' decides, and a machine that is not yet listed is added through allocateComputerToUserCount,
    ''' either silently or after a yes/no prompt. Without a license file it refuses.
    ''' </summary>
    Public Function isComputerAllowedToUse(overideProductCode As String, AccSoftwareVersion As String, Optional ByVal ComputerName As String = "", Optional ByVal MacAddress As String = "") As Boolean
        ' Empty arguments default to this machine's name and identifier.
        If (ComputerName = "") Then ComputerName = getComputername()
        If (MacAddress = "") Then MacAddress = getMacAddress()
        LastErrorPosition = "zRegistrationV2:isComputerAllowedToUse step 1"
        isComputerAllowedToUse = False
        Dim userAlreadyInList As Boolean

        If LoadFromFile(overideProductCode) Then
            'hasnt phoned up the server but cached info says it allowed and a valid not expired license is in place so just use is to 30 hour license expiry time.
            LastErrorPosition = "zRegistrationV2:isComputerAllowedToUse step 2"
            ' Both conditions are needed. With LicenseUntil equal to today the date test passes,
            ' but a file carrying a different COMPID still goes to the server.
            If System.DateTime.Compare(LicenseUntil, Today) >= 0 And MacAddress = COMPID Then
                Return True
            End If

            Dim msg As String = ""
            If (callIsComputerAllowedToUse(
ComputerName,
MacAddress,
msg,
userAlreadyInList
)) Then
                LastErrorPosition = "zRegistrationV2:isComputerAllowedToUse step 3"
                ' The stop message comes from callIsComputerAllowedToUse and refuses the machine
                ' even when the call itself succeeded.
                If Not onStopMessage = "" Then
                    MsgBox(onStopMessage, MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If

                ' The machine is already counted, so it is allowed without taking another seat.
                If userAlreadyInList Then
                    Return True
                End If

                ' msg is the server's showtxt, and its wording selects the path. A purchase prompt
                ' offers the account page and refuses either way. The second marker word shows an
                ' error and refuses. Any other text becomes the prompt for taking a seat.
                If InStr(UCase(msg), "PURCHASE", CompareMethod.Text) > 0 Then
                    If MsgBox(msg, vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                        Tools.Internet.OpenURLInBrowser(accountURl)
                    End If
                    Return False
                End If

                If InStr(UCase(msg), "GARDETIA", CompareMethod.Text) > 0 Then
                    MsgBox(msg, MsgBoxStyle.Critical, ApplicationName)
                    Return False
                End If

                LastErrorPosition = "zRegistrationV2:isComputerAllowedToUse step 4"
                ' With SW_PostAllSilently set, the seat is taken without asking the user.
                If SW_PostAllSilently Then
                    If allocateComputerToUserCount(
ComputerName,
MacAddress,
1,
msg,
AccSoftwareVersion
) Then
                        ' Saved so the seat counts and flags read by callIsComputerAllowedToUse
                        ' persist in the cached file.
                        SaveToFile(overideProductCode)
                        Return True
                    Else
                        ' A failed allocation shows the server text and falls through to the
                        ' default False.
                        MsgBox(msg, MsgBoxStyle.Critical, ApplicationName)
                    End If
                Else
                    If MsgBox(msg, vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                        If allocateComputerToUserCount(
ComputerName,
MacAddress,
1,
msg,
AccSoftwareVersion
) Then
                            SaveToFile(overideProductCode)
                            Return True
                        Else
                            MsgBox(msg, MsgBoxStyle.Critical, ApplicationName)
                        End If
                    Else
                        Return False
                    End If
                End If
            Else
                MsgBox(msg, MsgBoxStyle.Critical, ApplicationName)
            End If
        Else
            MsgBox("isComputerAllowedToUse:Cannot load liceisne file", MsgBoxStyle.Critical, "User Count")
        End If
        LastErrorPosition = "zRegistrationV2:isComputerAllowedToUse step DONE"
    End Function


    ''' <summary>
    ''' Asks the server to add this machine to the license's user count, passing TakenDays, which is
    ''' 1 from both callers. It returns True on errorcode 0. Otherwise txt receives errortxt, or the
    ''' fixed invalid-response text when the tag is missing. Any &lt;br&gt; in txt becomes a line
    ''' break.
    ''' </summary>
    Private Function allocateComputerToUserCount(
    ComputerName As String,
    MacAddress As String,
    TakenDays As Long,
    ByRef txt As String,
    AccSoftwareVersion As String
) As Boolean

        Dim micro As String = ""
        allocateComputerToUserCount = False
        LastErrorPosition = "zRegistrationV2:allocateComputerToUserCount step 1"

        Dim version As String = getVersionNumber()
        txt = ""

        ' Only the whole hours of the UTC offset are sent: for UTC+05:30, Hours is 5.
        Dim zone As TimeZone = TimeZone.CurrentTimeZone
        Dim currentOffset As TimeSpan = zone.GetUtcOffset(System.DateTime.Now)
        ' The pipe-joined field order is the only structure this request has, so reordering or
        ' inserting fields changes what each position means.
        Dim data As String = LicenseID & "|" & ComputerName & "|" & MacAddress & "|" & custID & "|" & Password & "|" & version & "|" & TakenDays & "|" & currentOffset.Hours & "|" & AccSoftwareVersion & "|" & micro
        Dim response As String = callFunction("allocateComputerToUserCount", data)

        Dim errorCode As String = Tools.Tags.HTMLGetSection("<errorcode>", " " & response & " ", "</errorcode>", "", 0)
        Dim result As Long = 0

        LastErrorPosition = "zRegistrationV2:allocateComputerToUserCount step2"
        If errorCode = "0" Then
            allocateComputerToUserCount = True
        Else
            If InStr(response, "<errortxt>") = 0 Then
                txt = "Invalid response from server"
            Else
                txt = Tools.Tags.HTMLGetSection("<errortxt>", " " & response & " ", "</errortxt>", "", 0)
            End If
        End If

        txt = addCrLf(txt)
    End Function

    ''' <summary>
    ''' Fetches the license's seat usage for this machine and stores it in the fields. It returns
    ''' True whenever the server replies with errorcode 0, even if the machine is not yet listed.
    ''' userAlreadyInListBool reports whether the machine is listed, and txt carries showtxt or the
    ''' error text.
    ''' </summary>
    Private Function callIsComputerAllowedToUse(
    ComputerName As String,
    MacAddress As String,
    ByRef txt As String,
    ByRef userAlreadyInListBool As Boolean
)
        Dim micro As String = ""
        txt = ""
        callIsComputerAllowedToUse = False
        userAlreadyInListBool = False

        LastErrorPosition = "zRegistrationV2:callIsComputerAllowedToUse step 1"

        Dim zone As TimeZone = TimeZone.CurrentTimeZone
        Dim currentOffset As TimeSpan = zone.GetUtcOffset(System.DateTime.Now)

        Dim data As String = LicenseID & "|" & ComputerName & "|" & MacAddress & "|" & custID & "|" & Password & "|" & currentOffset.Hours & "|" & micro
        Dim response As String = callFunction("isComputerAllowedToUse", data)

        Dim errorCode As String = Tools.Tags.HTMLGetSection("<errorcode>", " " & response & " ", "</errorcode>", "", 0)
        Dim result As Long = 0

        LastErrorPosition = "zRegistrationV2:callIsComputerAllowedToUse step 2"
        If errorCode = "0" Then
            licenseNoUsers = Val(Tools.Tags.HTMLGetSection("<licenseNoUsers>", response, "</licenseNoUsers>", "", 0))
            userCountInUse = Val(Tools.Tags.HTMLGetSection("<userCountInUse>", response, "</userCountInUse>", "", 0))
            userList = Tools.Tags.HTMLGetSection("<userList>", response, "</userList>", "", 0)
            result = Tools.Tags.HTMLGetSection("<userAlreadyInList>", response, "</userAlreadyInList>", "", 0)
            licenseLevel = Tools.Tags.HTMLGetSection("<licenseLevel>", response, "</licenseLevel>", "", 0)
            ' licenseLevelNo, onStopMessage, Restrictions and onTrial are also refreshed here, so
            ' a later SaveToFile stores them.
            licenseLevelNo = Val(Tools.Tags.HTMLGetSection("<licenseLevelNo>", response, "</licenseLevelNo>", "", 0))
            ' <br> is converted here, so isComputerAllowedToUse can show the stop message
            ' directly.
            onStopMessage = addCrLf(Tools.Tags.HTMLGetSection("<onStopMessage>", response, "</onStopMessage>", "", 0))
            Restrictions = Tools.Tags.HTMLGetSection("<Restrictions>", response, "</Restrictions>", "", 0)
            onTrial = False
            If Not Val(Tools.Tags.HTMLGetSection("<onTrial>", response, "</onTrial>", "", 0)) = 0 Then
                onTrial = True
            End If

            ' Any non-zero number in the userAlreadyInList tag means the machine is already
            ' counted.
            If Not result = 0 Then
                userAlreadyInListBool = True
            End If

            txt = Tools.Tags.HTMLGetSection("<showtxt>", " " & response & " ", "</showtxt>", "", 0)
            callIsComputerAllowedToUse = True
        Else
            LastErrorPosition = "zRegistrationV2:callIsComputerAllowedToUse step 3"
            If InStr(response, "<errortxt>") = 0 Then
                txt = "Invalid response from server"
            Else
                txt = Tools.Tags.HTMLGetSection("<errortxt>", " " & response & " ", "</errortxt>", "", 0)
            End If
        End If

        txt = addCrLf(txt)
    End Function

    ''' <summary>
    ''' Turns each &lt;br&gt; in server text into a Windows line break, so a&lt;br&gt;b is shown as
    ''' two lines.
    ''' </summary>
    Private Function addCrLf(t As String) As String
        Return t.Replace("<br>", vbCrLf)
    End Function

    ''' <summary>
    ''' Builds a compact version code from the application's version: the major part, then minor and
    ''' build each zero-padded to three digits by the format 000. Parts 2, 5 and 17 give 2005017. It
    ''' is sent by the validation and allocation calls and by sendError.
    ''' </summary>
    Function getVersionNumber() As String
        Dim versionstring As String = My.Application.Info.Version.ToString
        Dim major As String = Tools.Text.ExtractCode(versionstring, True, ".")
        Dim minor As String = Tools.Text.ExtractCode(versionstring, True, ".")
        Dim build As String = Tools.Text.ExtractCode(versionstring, True, ".")
        Return major & Format(CDbl(minor), "000") & Format(CDbl(build), "000")
    End Function

    ''' <summary>
    ''' Registers a new account from the new-account form's fields. On success it stores custID and
    ''' LicenseID, records the ID in the user registry and returns True. On failure it passes the
    ''' numeric server code out through errorCode, so the caller can decide whether to retry. The
    ''' caller saves the files.
    ''' </summary>
    Private Function AccountCreate(
    f As frmRegisterationOpen,
    ByRef txt As String,
    ByRef errorCode As Long,
    ByVal overideProductCode As String
) As Object
        Dim InputFirst As String = ""
        Dim InputSurname As String = ""
        Dim InputCompanyName As String = ""
        Dim InputPhoneNo As String = ""
        Dim InputSendMe As String = ""
        Dim InputPromoCode As String = ""

        LastErrorPosition = "zRegistrationV2:AccountCreate step 1"
        ' email and Password are fields, so they keep the typed values for the SaveToFile and
        ' savePassword calls that follow.
        email = f.InpEmail.Text
        InputFirst = f.InpFirst.Text
        InputSurname = f.InpSurname.Text
        Password = f.InpPassword1.Text
        InputCompanyName = f.InpCompany.Text
        InputPhoneNo = f.InpPhone.Text
        ' Checked is Boolean, so this field carries the text True or False.
        InputSendMe = f.InpSendMe.Checked
        InputPromoCode = f.InpPromo.Text
        Dim responseTxt As String = ""

        AccountCreate = False

        Dim zone As TimeZone = TimeZone.CurrentTimeZone
        LastErrorPosition = "zRegistrationV2:AccountCreate step 2"
        Dim currentOffset As TimeSpan = zone.GetUtcOffset(System.DateTime.Now)

        ' An empty override falls back to ProductCode, so the account is created for the default
        ' product.
        If overideProductCode = "" Then overideProductCode = ProductCode

        ' The promo code appears twice and fills the last two positions.
        Dim data As String = overideProductCode _
                & "|" & email _
                & "|" & Password _
                & "|" & CurrencyCode _
                & "|" & InputPhoneNo _
                & "|" & InputFirst _
                & "|" & InputSurname _
                & "|" & InputCompanyName _
                & "|" & ResellerID _
                & "|" & currentOffset.Hours _
                & "|" & getMacAddress() _
                & "|" & InputSendMe _
                & "|" & InputPromoCode _
                & "|" & InputPromoCode

        LastErrorPosition = "zRegistrationV2:AccountCreate step 3"
        Dim response As String = callFunction("AccountCreate", data)
        Dim errorCode1 As String = Tools.Tags.HTMLGetSection("<errorcode>", response, "</errorcode>", "", 0)
        If errorCode1 = "0" Then
            LastErrorPosition = "zRegistrationV2:AccountCreate step 4"
            custID = Val(Tools.Tags.HTMLGetSection("<custID>", response, "</custID>", "", 0))
            LicenseID = Val(Tools.Tags.HTMLGetSection("<LicenseID>", response, "</LicenseID>", "", 0))
            txt = Tools.Tags.HTMLGetSection("<showtxt>", response, "</showtxt>", "", 0)
            AccountCreate = True
            Tools.Registry.SaveLocalUser("Software\Gardetia\Settings\UserPass", "AccID", custID)
        Else
            LastErrorPosition = "zRegistrationV2:AccountCreate step 5"
            ' Val turns a missing or non-numeric code into 0, so only a numeric code from the
            ' server can trigger the caller's code-4 path.
            errorCode = Val(errorCode1)
            If InStr(response, "<errortxt>") = 0 Then
                txt = "Invalid response from server"
            Else
                txt = Tools.Tags.HTMLGetSection("<errortxt>", response, "</errortxt>", "", 0)
            End If
        End If

        txt = addCrLf(txt)
    End Function

    ''' <summary>
    ''' Refreshes every licensed module with one server call. If the main module has no cached
    ''' license, creation or matching runs first. Both outcome flags are reset at the start, so
    ''' callers read only this call's result. It returns False on a failed warm-up or cancelled
    ''' creation, and otherwise the all-license validation result.
    ''' </summary>
    Public Function readAllModulesIfNeedBe() As Boolean
        userCanceledLicenseCreation = False
        userCreatenNewLicense = False
        ' The cache test goes through registration.mainModule, while CreateOrMatchAccount and the
        ' validation below use this instance's custID and Password.
        If Not registration.mainModule.LoadFromFile(Globals.Settings.LicenseName) Then
            LastErrorPosition = "zRegistrationV2:IsRegistered step 2"
            If warmUpConnection() = False Then
                MsgBox("Please connect to the internet..." & vbCrLf & vbCrLf & "Please allow firewall, ports 80 or 443 to domain 'registration.example'.  The domain should resolve to IP 203.0.113.20 or 172.24.16.97 if we switch to backup server. ", MsgBoxStyle.Information, "Failed to talk to server")
                Exit Function
            End If

            If Not CreateOrMatchAccount(Globals.Settings.LicenseName) Then
                userCanceledLicenseCreation = True
                Exit Function
            Else
                userCreatenNewLicense = True
            End If
        End If
        Return AccountValidate4AllLicenses(custID, Password)
    End Function
    ''' <summary>
    ''' Validates the account once for all registration names in Settings.settingsRegNameAll. For
    ''' each name it loads the cached file, replaces the fields from that name's section of the
    ''' reply and saves the file back. Error text is shown here rather than returned.
    ''' </summary>
    Private Function AccountValidate4AllLicenses(
    UserIDorEmail As String,
    PasswordToValidate As String
) As Boolean
        Dim micro As String = ""
        AccountValidate4AllLicenses = False
        handlePasswordAsInvalid = False

        LastErrorPosition = "zRegistrationV2:AccountValidate step 1"
        Dim zone As TimeZone = TimeZone.CurrentTimeZone
        Dim currentOffset As TimeSpan = zone.GetUtcOffset(System.DateTime.Now)
        Dim version As String = getVersionNumber()
        Dim data As String = Settings.settingsRegNameAll & "|" & UserIDorEmail & "|" & PasswordToValidate & "|" & getComputername() & "|" & getMacAddress() & "|" & currentOffset.Hours & "|" & version & "|" & micro
        Dim response As String = callFunction("AccountValidateAll", data)

        LastErrorPosition = "zRegistrationV2:AccountValidate step 2"

        Dim responseTxt As String = Tools.Tags.HTMLGetSection("<errorcode>", response, "</errorcode>", "", 0)
        If responseTxt = "0" Then
            ' Names are taken off this comma list in order. The loop stops at the first piece
            ' shorter than four characters, so every name must have at least four.
            Dim st As Object = Settings.settingsRegNameAll & ","

            Dim regName As String = Tools.Text.ExtractCode(st, True, ",")
            Dim responseSection As String = regName
            Dim UXML As String = ""
            Dim oldSettingsDate As Date
            While Not Len(regName) < 4
                ' The cached SettingsDate is read first, so a change delivered in this reply can
                ' raise settingsHaveChanged.
                If LoadFromFile(regName) Then oldSettingsDate = SettingsDate

                'Gets the data from the xml text for the license file for One licensed appname.
                UXML = Tools.Tags.HTMLGetSection("<" & regName & ">", response, "</" & regName & ">", "", 0)
                ' Only this name's section is passed to readMainRecord, so each file receives its
                ' own license data. Fields that readMainRecord does not set keep the values loaded
                ' from that name's file.
                readMainRecord(UXML)
                If oldSettingsDate <> SettingsDate Then settingsHaveChanged = True
                LastErrorPosition = "zRegistrationV2:AccountValidate4AllLicenses step 5"
                SaveToFile(regName)

                regName = Tools.Text.ExtractCode(st, True, ",")
            End While
            AccountValidate4AllLicenses = True
        Else
            Dim txt = ""
            If InStr(response, "<errortxt>") = 0 Then
                txt = "Invalid response from server, bad internet connection?"
            Else
                txt = Tools.Tags.HTMLGetSection("<errortxt>", response, "</errortxt>", "", 0)
            End If
            ' This exact server text is the only case that sets handlePasswordAsInvalid; any other
            ' error is shown with the method name prefixed.
            If txt = "Password has changed or is wrong" Then
                handlePasswordAsInvalid = True
                MsgBox("The License Registration password for " & productName & " has changed." & vbCrLf & vbCrLf & "You will be prompted for this License Registration password (Your online account with Gardetia Account Ltd) next.", MsgBoxStyle.Critical, ApplicationName)
            Else
                MsgBox("Error:AccountValidate4AllLicenses: " & txt, MsgBoxStyle.Critical, ApplicationName)
            End If
        End If

        LastErrorPosition = "zRegistrationV2:AccountValidate4AllLicenses step 50"
    End Function
    ''' <summary>
    ''' Validates one product's credentials. On errorcode 0, readMainRecord copies the reply into
    ''' the fields and its showtxt becomes txt. Nothing is written to disk here, so the caller must
    ''' save the fields.
    ''' </summary>
    Private Function AccountValidate(
    UserIDorEmail As String,
    Password As String,
    ByRef txt As String,
    ByVal overideProductCode As String
) As Boolean
        Dim micro As String = ""
        AccountValidate = False

        LastErrorPosition = "zRegistrationV2:AccountValidate step 1"
        Dim zone As TimeZone = TimeZone.CurrentTimeZone
        Dim currentOffset As TimeSpan = zone.GetUtcOffset(System.DateTime.Now)
        Dim version As String = getVersionNumber()
        ' An empty override falls back to ProductCode, as in AccountCreate.
        If overideProductCode = "" Then overideProductCode = ProductCode
        Dim data As String = overideProductCode & "|" & UserIDorEmail & "|" & Password & "|" & getComputername() & "|" & getMacAddress() & "|" & currentOffset.Hours & "|" & version & "|" & micro
        Dim response As String = callFunction("AccountValidate", data)

        LastErrorPosition = "zRegistrationV2:AccountValidate step 2"

        Dim responseTxt As String = Tools.Tags.HTMLGetSection("<errorcode>", response, "</errorcode>", "", 0)
        If responseTxt = "0" Then
            Dim oldSettingsDate As Date
            ' The cache for ProductCode supplies the date for the comparison. LoadFromFile also
            ' reloads all fields before readMainRecord overwrites them from the reply.
            If LoadFromFile(ProductCode) Then oldSettingsDate = SettingsDate
            txt = readMainRecord(response)
            If oldSettingsDate <> SettingsDate Then settingsHaveChanged = True

            AccountValidate = True
        Else
            If InStr(response, "<errortxt>") = 0 Then
                txt = "Invalid response from server"
            Else
                txt = Tools.Tags.HTMLGetSection("<errortxt>", response, "</errortxt>", "", 0)
            End If
        End If

        txt = addCrLf(txt)
    End Function

    ''' <summary>
    ''' Copies a validation reply into the fields and returns showtxt. LicenseUntil, COMPID and
    ''' RcNoUpgrades are not read here, so they keep their current values, and SaveToFile writes
    ''' those back. SettingsDate changes only when the reply contains one.
    ''' </summary>
    Private Function readMainRecord(
    response As String
) As String
        showtxt = Tools.Tags.HTMLGetSection("<showtxt>", response, "</showtxt>", "", 0)
        readMainRecord = showtxt
        email = Tools.Tags.HTMLGetSection("<email>", response, "</email>", "", 0)
        custID = Val(Tools.Tags.HTMLGetSection("<custID>", response, "</custID>", "", 0))
        ResellerID = Val(Tools.Tags.HTMLGetSection("<ResellerID>", response, "</ResellerID>", "", 0))
        LicenseID = Val(Tools.Tags.HTMLGetSection("<LicenseID>", response, "</LicenseID>", "", 0))
        resellerName = Tools.Tags.HTMLGetSection("<resellerName>", response, "</resellerName>", "", 0)
        productName = Tools.Tags.HTMLGetSection("<productName>", response, "</productName>", "", 0)
        licenseDesc = Tools.Tags.HTMLGetSection("<licenseDesc>", response, "</licenseDesc>", "", 0)
        onStopMessage = addCrLf(Tools.Tags.HTMLGetSection("<onStopMessage>", response, "</onStopMessage>", "", 0))
        subscription = Tools.Tags.HTMLGetSection("<subscription>", response, "</subscription>", "", 0)

        userCountInUse = Tools.Tags.HTMLGetSection("<userCountInUse>", response, "</userCountInUse>", "", 0)
        licenseNoUsers = Tools.Tags.HTMLGetSection("<licenseNoUsers>", response, "</licenseNoUsers>", "", 0)

        forgotPasswordURL = Tools.Tags.HTMLGetSection("<forgotPasswordURL>", response, "</forgotPasswordURL>", "", 0)
        accountURl = Tools.Tags.HTMLGetSection("<accountURl>", response, "</accountURl>", "", 0)
        userList = Tools.Tags.HTMLGetSection("<userList>", response, "</userList>", "", 0)
        invoiceOutstanding = Val(Tools.Tags.HTMLGetSection("<invoiceOutstanding>", response, "</invoiceOutstanding>", "", 0))

        licenseLevel = Tools.Tags.HTMLGetSection("<licenseLevel>", response, "</licenseLevel>", "", 0)
        licenseLevelNo = Tools.Tags.HTMLGetSection("<licenseLevelNo>", response, "</licenseLevelNo>", "", 0)

        CompanyName = Tools.Tags.HTMLGetSection("<CompanyName>", response, "</CompanyName>", "", 0)

        Restrictions = Tools.Tags.HTMLGetSection("<Restrictions>", response, "</Restrictions>", "", 0)
        RestrictionsDesc = Tools.Tags.HTMLGetSection("<RestrictionsDesc>", response, "</RestrictionsDesc>", "", 0)
        UpgradeVersionDesc = Tools.Tags.HTMLGetSection("<UpgradeVersionDesc>", response, "</UpgradeVersionDesc>", "", 0)
        ' This is the date IsRegistered compares with today to decide when to ask the server next.
        nextAskServerDate = Tools.Tags.HTMLGetSection("<nextAskServerDate>", " " & response & " ", "</nextAskServerDate>", "", 0)

        Dim tempDate As String = Tools.Tags.HTMLGetSection("<SettingsDate>", " " & response & " ", "</SettingsDate>", "", 0)
        If Not tempDate = "" Then SettingsDate = tempDate

        onTrial = False
        If Not Val(Tools.Tags.HTMLGetSection("<onTrial>", response, "</onTrial>", "", 0)) = 0 Then
            onTrial = True
        End If
    End Function

    Private Function getComputername() As String
        Return My.Computer.Name
    End Function

    ''' <summary>
    ''' Combines the first network adapter's hardware address with the end of the computer name,
    ''' capped at 40 characters. A 12-character address leaves room for the last 27 characters of
    ''' the name after the underscore: 12 + 1 + 27 = 40. A shorter name is used whole. The result is
    ''' the machine identifier compared with COMPID and sent to the server.
    ''' </summary>
    Private Function getMacAddress()
        Dim adapters() As System.Net.NetworkInformation.NetworkInterface
        adapters = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        Dim tmp As String = adapters(0).GetPhysicalAddress.ToString
        Dim tmpl As Integer = Len(tmp)
        tmpl = tmpl + 1
        tmp = tmp & "_" & Right(My.Computer.Name, 40 - tmpl)
        Return Left(tmp, 40)
    End Function

    ''' <summary>
    ''' Requests a password reminder for the ID or e-mail address given. The success text and
    ''' reseller name come back from the server. On failure, txt is the errortxt section, which is
    ''' empty when the tag is absent.
    ''' </summary>
    Private Function DoForgotPassword(
    UserIDorEmail As String,
    ByRef txt As String
) As Boolean
        LastErrorPosition = "zRegistrationV2:DoForgotPassword step 1"
        DoForgotPassword = False
        Dim micro As String = ""

        Dim data As String = UserIDorEmail & "|" & ProductDesc & "|" & micro
        Dim response As String = callFunction("DoForgotPassword", data)

        Dim responseTxt As String = Tools.Tags.HTMLGetSection("<errorcode>", " " & response & " ", "</errorcode>", "", 0)
        If responseTxt = "0" Then
            txt = Tools.Tags.HTMLGetSection("<showtxt>", response, "</showtxt>", "", 0)
            resellerName = Tools.Tags.HTMLGetSection("<resellerName>", response, "</resellerName>", "", 0)
            DoForgotPassword = True
        Else
            txt = Tools.Tags.HTMLGetSection("<errortxt>", " " & response & " ", "</errortxt>", "", 0)
        End If

        txt = addCrLf(txt)
    End Function

    ''' <summary>
    ''' Validates a promo code within ProductGroup. On success ResellerID is kept, and AccountCreate
    ''' later sends it; txt is the reseller name for display.
    ''' </summary>
    Public Function CheckResellerCode(
    PromoCode As String,
    ByRef txt As String
) As Boolean
        LastErrorPosition = "zRegistrationV2:CheckResellerCode step 1"
        CheckResellerCode = False
        Dim micro As String = ""

        Dim data As String = ProductGroup & "|" & PromoCode & "|" & micro
        Dim response As String = callFunction("ResellerPromoCodeValidate", data)

        Dim responseTxt As String = Tools.Tags.HTMLGetSection("<errorcode>", response, "</errorcode>", "", 0)
        If responseTxt = "0" Then
            ResellerID = Val(Tools.Tags.HTMLGetSection("<ResellerID>", response, "</ResellerID>", "", 0))
            resellerName = Tools.Tags.HTMLGetSection("<resellerName>", response, "</resellerName>", "", 0)
            txt = resellerName
            CheckResellerCode = True
        Else
            If InStr(response, "<errortxt>") = 0 Then
                txt = "Invalid response from server"
            Else
                txt = Tools.Tags.HTMLGetSection("<errortxt>", response, "</errortxt>", "", 0)
            End If
        End If

        txt = addCrLf(txt)
    End Function

    ''' <summary>
    ''' The single route for encrypted calls: VersionNo and data are joined with a pipe, encrypted,
    ''' URL-encoded and sent as the data parameter next to func.
    ''' </summary>
    Private Function callFunction(
    func As String,
    data As String,
    Optional VersionNo As Long = 1
) As String
        'This generates the encrypted string for func and data. From Tools.Encrypt2
        Dim strUrl As String = serverURL & "?func=" & func & "&data=" & Tools.Internet.URLEncode(Tools.Encrypt2.EncryptSHA384(VersionNo & "|" & data, "YOUR_ENCRYPTION_KEY"), 999999999999)

        ' The URL is cut to 2048 characters before the request, so overlong data is truncated
        ' rather than rejected here.
        Return Tools.Internet.GetURL(Left(strUrl, 2048), 30)
    End Function

    ''' <summary>
    ''' Fills the fields from the decrypted license file for the code and returns True only if that
    ''' file was read. On Error Resume Next means a tag whose text cannot convert to its field's
    ''' type is skipped, and that field keeps its previous value. The separate password file then
    ''' overrides Password, and if it cannot be read it is recreated from the current Password.
    ''' </summary>
    Public Function LoadFromFile(overideProductCode As String) As Boolean
        On Error Resume Next
        LastErrorPosition = "zRegistrationV2:LoadFromFile step 1"

        Dim txt As String = ""
        'Read the license file first
        If Tools.file.ReadFileToText(getLicenseFileName(overideProductCode), txt) Then
            Dim temp As String = ""
            Dim res = True
            txt = Tools.Encrypt2.DecryptSHA384(txt, "")

            ' Tag names here must match those written by SaveToFile; a tag written under another
            ' name is never read back.
            email = Tools.Tags.HTMLGetSection("<email>", " " & txt & " ")
            showtxt = Tools.Tags.HTMLGetSection("<showtxt>", " " & txt & " ")
            Password = Tools.Tags.HTMLGetSection("<Password>", " " & txt & " ")
            custID = Tools.Tags.HTMLGetSection("<custID>", " " & txt & " ")
            ResellerID = Tools.Tags.HTMLGetSection("<ResellerID>", " " & txt & " ")
            LicenseID = Tools.Tags.HTMLGetSection("<LicenseID>", " " & txt & " ")
            resellerName = Tools.Tags.HTMLGetSection("<resellerName>", " " & txt & " ")
            productName = Tools.Tags.HTMLGetSection("<productName>", " " & txt & " ")
            licenseDesc = Tools.Tags.HTMLGetSection("<licenseDesc>", " " & txt & " ")
            onStopMessage = Tools.Tags.HTMLGetSection("<onStopMessage>", " " & txt & " ")
            subscription = Tools.Tags.HTMLGetSection("<subscription>", " " & txt & " ")

            userCountInUse = Tools.Tags.HTMLGetSection("<userCountInUse>", " " & txt & " ")
            licenseNoUsers = Tools.Tags.HTMLGetSection("<licenseNoUsers>", " " & txt & " ")

            forgotPasswordURL = Tools.Tags.HTMLGetSection("<forgotPasswordURL>", " " & txt & " ")
            accountURl = Tools.Tags.HTMLGetSection("<accountURl>", " " & txt & " ")
            userList = Tools.Tags.HTMLGetSection("<userList>", " " & txt & " ")
            invoiceOutstanding = Tools.Tags.HTMLGetSection("<invoiceOutstanding>", " " & txt & " ")

            licenseLevel = Tools.Tags.HTMLGetSection("<licenseLevel>", " " & txt & " ")
            licenseLevelNo = Tools.Tags.HTMLGetSection("<licenseLevelNo>", " " & txt & " ")
            LicenseUntil = Tools.Tags.HTMLGetSection("<LicenseUntil>", " " & txt & " ")

            Restrictions = Tools.Tags.HTMLGetSection("<Restrictions>", " " & txt & " ")
            RestrictionsDesc = Tools.Tags.HTMLGetSection("<RestrictionsDesc>", " " & txt & " ")

            ' An absent SettingsDate leaves the current value unchanged, as readMainRecord also
            ' does.
            temp = Tools.Tags.HTMLGetSection("<SettingsDate>", " " & txt & " ")
            If Not temp = "" Then
                SettingsDate = Tools.Tags.HTMLGetSection("<SettingsDate>", " " & txt & " ")
            End If

            nextAskServerDate = Tools.Tags.HTMLGetSection("<nextAskServerDate>", " " & txt & " ")

            onTrial = False
            If Not Val(Tools.Tags.HTMLGetSection("<onTrial>", " " & txt & " ")) = 0 Then
                onTrial = True
            End If
            RcNoUpgrades = False
            If Not Val(Tools.Tags.HTMLGetSection("<RcNoUpgrades>", " " & txt & " ")) = 0 Then
                RcNoUpgrades = True
            End If

            COMPID = Tools.Tags.HTMLGetSection("<COMPID>", " " & txt & " ")

            txt = ""

            LoadFromFile = True
        End If

        ' Read whether or not the license file loaded, so Password can change even when the method
        ' returns False.
        If Tools.file.ReadFileToText(getPasswordFileName, txt) Then
            Dim res = True
            txt = Tools.Encrypt2.DecryptSHA384(txt, "")

            Password = Tools.Tags.HTMLGetSection("<Password>", " " & txt & " ")
        Else
            ' Recreates the password file from whatever Password holds at this moment.
            savePassword()
        End If
    End Function
    ''' <summary>
    ''' Changes only the password file; the license file keeps the old Password until the next
    ''' SaveToFile. It does nothing if the license for the code is not cached, and always returns
    ''' Nothing.
    ''' </summary>
    Public Function baseChangePassword(newPassword As String, overideProductCode As String)
        If LoadFromFile(overideProductCode) Then
            Password = newPassword
            savePassword()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes only the Password tag, encrypted, to the password file shared by every code, and
    ''' returns the write result.
    ''' </summary>
    Private Function savePassword() As Boolean
        ' This function saves the password file to program data directory
        Dim vString As String = ""
        LastErrorPosition = "zRegistrationV2:savePassword step 1"
        vString = vString & "<Password>" & Password & "</Password>" & vbCrLf

        savePassword = True
        vString = Tools.Encrypt2.EncryptSHA384(vString, "YOUR_ENCRYPTION_KEY")

        Return Tools.file.WriteTextToFile(getPasswordFileName(), vString, -1, -1)
    End Function

    ''' <summary>
    ''' Serialises every cached field as one tagged line, encrypts the text and writes it to the
    ''' code's license file, returning the write result. A field added here must be read back under
    ''' the same tag in LoadFromFile, or it will be lost on reload.
    ''' </summary>
    Private Function SaveToFile(overideProductCode As String) As Boolean
        ' This function saves the license file to program data directory
        Dim vString As String = ""
        Dim FileName As String
        LastErrorPosition = "zRegistrationV2:SaveToFile step 1"
        vString = vString & "<showtxt>" & showtxt & "</showtxt>" & vbCrLf
        vString = vString & "<email>" & email & "</email>" & vbCrLf
        vString = vString & "<Password>" & Password & "</Password>" & vbCrLf
        vString = vString & "<custID>" & custID & "</custID>" & vbCrLf
        vString = vString & "<ResellerID>" & ResellerID & "</ResellerID>" & vbCrLf
        vString = vString & "<LicenseID>" & LicenseID & "</LicenseID>" & vbCrLf
        vString = vString & "<resellerName>" & resellerName & "</resellerName>" & vbCrLf
        vString = vString & "<productName>" & productName & "</productName>" & vbCrLf
        vString = vString & "<licenseDesc>" & licenseDesc & "</licenseDesc>" & vbCrLf
        vString = vString & "<onStopMessage>" & onStopMessage & "</onStopMessage>" & vbCrLf
        vString = vString & "<subscription>" & subscription & "</subscription>" & vbCrLf

        vString = vString & "<userCountInUse>" & userCountInUse & "</userCountInUse>" & vbCrLf
        vString = vString & "<licenseNoUsers>" & licenseNoUsers & "</licenseNoUsers>" & vbCrLf

        vString = vString & "<forgotPasswordURL>" & forgotPasswordURL & "</forgotPasswordURL>" & vbCrLf
        vString = vString & "<accountURl>" & accountURl & "</accountURl>" & vbCrLf
        vString = vString & "<userList>" & userList & "</userList>" & vbCrLf
        vString = vString & "<invoiceOutstanding>" & invoiceOutstanding & "</invoiceOutstanding>" & vbCrLf

        vString = vString & "<licenseLevel>" & licenseLevel & "</licenseLevel>" & vbCrLf
        vString = vString & "<licenseLevelNo>" & licenseLevelNo & "</licenseLevelNo>" & vbCrLf
        vString = vString & "<CompanyName>" & CompanyName & "</CompanyName>" & vbCrLf
        vString = vString & "<LicenseUntil>" & LicenseUntil & "</LicenseUntil>" & vbCrLf
        vString = vString & "<SettingsDate>" & SettingsDate & "</SettingsDate>" & vbCrLf
        vString = vString & "<RestrictionsDesc>" & RestrictionsDesc & "</RestrictionsDesc>" & vbCrLf
        vString = vString & "<Restrictions>" & Restrictions & "</Restrictions>" & vbCrLf

        vString = vString & "<COMPID>" & COMPID & "</COMPID>" & vbCrLf

        vString = vString & "<onTrial>" & Val(onTrial) & "</onTrial>" & vbCrLf
        vString = vString & "<RcNoUpgrades>" & RcNoUpgrades & "</RcNoUpgrades>" & vbCrLf

        vString = vString & "<nextAskServerDate>" & nextAskServerDate & "</nextAskServerDate>" & vbCrLf
        Dim res = True
        vString = Tools.Encrypt2.EncryptSHA384(vString, "YOUR_ENCRYPTION_KEY")

        FileName = getLicenseFileName(overideProductCode)
        LastErrorPosition = "zRegistrationV2:SaveToFile step 10 " & FileName

        Return Tools.file.WriteTextToFile(FileName, vString, -1, -1)
    End Function

    ''' <summary>
    ''' Prefers RestrictionsDesc and falls back to Restrictions; Restrictions of UK with no
    ''' description gives Restricted to:UK. Both empty give an empty string.
    ''' </summary>
    Public Function getRetrictionsDesc() As String
        Dim txt As String = RestrictionsDesc
        If txt = "" Then txt = Restrictions
        If Not txt = "" Then txt = "Restricted to:" & txt
        Return txt
    End Function


    ''' <summary>
    ''' Posts a message to the mail relay as one URL-encoded parm of pipe-joined fields. It returns
    ''' True only when the reply's Confirm section is Yes. Any runtime error jumps to L0 and returns
    ''' False.
    ''' </summary>
    Public Function SendMail(
    MailType As MailTypes,
    ToAddr As String,
    Subject As String,
    Body As String,
    Optional SecretEmailFlg As Integer = 0,
    Optional OnlySendIfConnected As Integer = 0
) As Boolean
        On Error GoTo L0

        SendMail = False
        Dim url As String
        Dim response As String
        SendMail = False
        ' Line breaks become _NL, ampersands become " and " and question marks become spaces
        ' before encoding; A & B? is sent as A  and  B followed by a space.
        Body = Replace(Body, vbCrLf, "_NL")
        Body = Replace(Body, "&", " and ")
        Body = Replace(Body, "?", " ") 'error if present

        url = "http://www.mailrelay.example/ZServerSendMail.aspx"
        ' The company name is limited to 50 characters and the enum is sent as its number.
        url = url & "?parm=" & Tools.Internet.URLEncode(Left(CompanyName, 50) & "|" & custID & "|" & Settings.AccountsAppID & "|" & MailType & "|" & ToAddr & "|" & ProductCode & "|" & Subject & "|" & My.Computer.Name & "|" & Body, 2048)
        Tools.logs.debugPrintLine("SendMail", "strUrl=" & url)
        response = Tools.Internet.GetURL(Left(url, 2048))

        ' A TimeOut reply returns False without logging anything.
        If response = "TimeOut" Then
            Exit Function
        End If

        Dim responseTxt As String = Tools.Tags.HTMLGetSection("<Confirm>", response)
        If responseTxt = "Yes" Then
            Return True
        Else
            ' A SecretEmailFlg of 1 suppresses the failure log entry.
            If Not SecretEmailFlg = 1 Then Tools.logs.LogErrorMessage("Could not e-mail ", Subject & " " & Body)
        End If
        Exit Function
L0:
    End Function

    ''' <summary>
    ''' Fetches a named setting for this license and returns the _data_ section on success. On
    ''' failure it returns the error text in the same string, so callers receive a string either
    ''' way.
    ''' </summary>
    Public Function serverSettingsGet(Optional ByVal settingName As String = "") As String
        Dim micro As String = ""
        serverSettingsGet = ""

        LastErrorPosition = "zRegistrationV2:SettingsGet step 1"
        Dim data As String = LicenseID & "|" & custID & "|" & Password & "|" & settingName & "|" & micro
        Dim response As String = callFunction("SettingsGet", data)

        Dim errorCode As String = Tools.Tags.HTMLGetSection("<errorcode>", " " & response & " ", "</errorcode>", "", 0)
        Dim result As Long = 0

        LastErrorPosition = "zRegistrationV2:SettingsGet step2"
        If errorCode = "0" Then
            serverSettingsGet = Tools.Tags.HTMLGetSection("<_data_>", " " & response & " ", "</_data_>", "", 0)
        Else
            If InStr(response, "<errortxt>") = 0 Then
                serverSettingsGet = "Invalid response from server"
            Else
                serverSettingsGet = Tools.Tags.HTMLGetSection("<errortxt>", " " & response & " ", "</errortxt>", "", 0)
            End If
        End If
    End Function

    Function serverSettingsSyncLog(
    ByVal settingName As String,
    ByVal LogFileFullName As String,
    Optional ByVal Length As Long = 10 * 1024
) As Boolean
        Return True
    End Function

    Function serverSettingsSyncSettings(
    ByVal settingName As String,
    ByVal syncFileFullName As String
) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Sends the data unencrypted under data2. It is URL-encoded with a limit of 1800 by default,
    ''' and the whole URL is cut to 2048 characters.
    ''' </summary>
    Private Function callFunctionNoEncryption(
    func As String,
    data As String,
    Optional VersionNo As Long = 1,
    Optional MaxURLEncode As Long = 1800
) As String
        Dim strUrl As String = serverURL & "?func=" & func & "&data2=" & Tools.Internet.URLEncode(VersionNo & "|" & data, MaxURLEncode)
        Return Tools.Internet.GetURL(Left(strUrl, 2048), 30)
    End Function

    ''' <summary>
    ''' Reports an error to the server through the unencrypted call and ignores the reply. A custID
    ''' of 0, meaning no account is loaded, sends nothing.
    ''' </summary>
    Sub sendError(
    ReAreaTxt As String,
    ErrorID As String,
    MessageType As String,
    A1Tag As String,
    ErrorNo As Long,
    Message As String,
    Optional IsLastInSeries As Boolean = False
)
        If (custID = 0) Then Exit Sub

        Dim MacAddress = getMacAddress()
        Dim version As String = getVersionNumber()

        Dim action As String = ""
        ' The first field is Y only for the last report in a series.
        If IsLastInSeries Then action = "Y"

        Dim data As String = action & "|" & ReAreaTxt _
                & "|" & ErrorID _
                & "|" & MessageType & "|" & MacAddress _
                & "|" & version _
                & "|" & Settings.LicenseName & "|" & custID & "|" & LicenseID & "|" & A1Tag & "|" & ErrorNo & "|" & Message
        LastErrorPosition = "sendError:AccountCreate step 1"

        Dim ech As String = callFunctionNoEncryption("LogError", data)
    End Sub
    ''' <summary>
    ''' Appends OUTSTANDING to licenseDesc when a stop message exists, or when the subscription text
    ''' contains OVERDUE in any case; a subscription of Overdue therefore gives the description
    ''' followed by OUTSTANDING.
    ''' </summary>
    Function getLicenseSummary() As String
        Dim txt = licenseDesc
        If Not onStopMessage = "" Then
            txt = txt & " OUTSTANDING"
        Else
            If InStr(subscription, "OVERDUE", CompareMethod.Text) > 0 Then
                txt = txt & " OUTSTANDING"
            End If
        End If
        Return txt
    End Function
End Class
