Public Class zRegistrationTopBase
    Public profeaturesList As New zProfeaturesList
    ''' <summary>
    ''' Set once every module file has been read successfully; a failed read leaves it False so the
    ''' next call tries again.
    ''' </summary>
    Private haveReadAllModuleFiles As Boolean = False
    ''' <summary>
    ''' Collects the names of pro features used since start-up and renders them as plain text or as
    ''' HTML for the registration panel.
    ''' </summary>
    Public Class zProfeaturesList
        Private ProVersioFetaures As New ArrayList

        ''' <summary>
        ''' Records a feature name for the summaries below; a name already in registration's list is
        ''' not added a second time.
        ''' </summary>
        Public Sub LogAsBeingUsed(ByVal ProvsersionFeature As String)
            If Not registration.profeaturesList.ProVersioFetaures.Contains(ProvsersionFeature) Then
                ProVersioFetaures.Add(ProvsersionFeature)
            End If
        End Sub
        ''' <summary>
        ''' Builds one line per recorded feature, each with a leading space and ending in a CRLF;
        ''' gives an empty string when nothing has been recorded.
        ''' </summary>
        Public Function proversionGetFeaturesUsed() As String
            Dim str As String = ""
            Dim msg As String = ""
            For Each str In ProVersioFetaures
                msg += " " + str + vbCrLf
            Next
            Return msg
        End Function
        ''' <summary>
        ''' Empties the list, so both summaries come back empty until features are logged again.
        ''' </summary>
        Public Sub proVersionReset()
            ProVersioFetaures.Clear()
        End Sub

        ''' <summary>
        ''' Produces an HTML fragment of indented feature names separated by line breaks, under a
        ''' bold heading.
        ''' </summary>
        Public Function GetBottomRegText() As String

            Dim str As String = ""
            Dim msg As String = ""
            For Each str In ProVersioFetaures
                msg += " &nbsp;&nbsp;&nbsp;&nbsp;  " + str + "<br>"
            Next
            ' With no recorded features the caller gets an empty string rather than a heading with
            ' nothing under it.
            If msg = "" Then Return ""

            ' When the accounts app override is "200", the heading names modules as well as
            ' features; every other value gets the features-only heading.
            Select Case settings.overideAccountsAppID

                Case "200"
                    Return "<b><strong>PRO Features or Modules</strong> used since started:</b><br>" + msg

                Case Else
                    Return "<b><strong>PRO Features</strong> used since started:</b><br>" + msg

            End Select

        End Function

    End Class

    ''' <summary>
    ''' Read through the shared registration instance in baseIsRegistered; while True, non-setup
    ''' licence checks succeed at once with full pro values.
    ''' </summary>
    Public IsUseingDemoCompany As Boolean = False

    Public Sub DisplayStoppedDueToEvaluationMode()
        MsgBox("Import has stopped due to WelneNex being on evaluation.   WelneNex will work fully with " + settings.AccountsAppNameShort + " Demonstration data.", 16, applicationname)
    End Sub

    ''' <summary>
    ''' Reads the module licences at most once unless andReRead forces it. With regByPass set, it
    ''' returns True without touching the files or the cached flag.
    ''' </summary>
    Public Function readAllModulesIfNeedBe(Optional ByVal andReRead As Boolean = False) As Boolean

        If regByPass Then Return True

        If Not haveReadAllModuleFiles Or andReRead = True Then
            If registrationV2.readAllModulesIfNeedBe Then
                haveReadAllModuleFiles = True
                Return True
            Else
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Passed to isComputerAllowedToUse when a user slot is claimed for this computer.
    ''' </summary>
    Public ToolkitVersion As String = "N/A"

    Public setupWindowTxt As String = ""

    ''' <summary>
    ''' Shared licence logic for one product module; each subclass supplies its product code and
    ''' calls baseIsRegistered with it.
    ''' </summary>
    Public Class basicModule
        Friend AccDatafileIsDemoCompany As Boolean = True
        Friend ApplyEvalRestrictions As Boolean
        Friend Proversion As Boolean = True
        Friend NoUsers As Long = 0

        Friend suppressDemoWarnign As Boolean = False
        Friend suppressProWarnign As Boolean = False

        ''' <summary>
        ''' Filled by CheckA1TagRestrictions and read by CheckTransTypeRestrictions, so the tag
        ''' check must run first for the type check to see anything.
        ''' </summary>
        Friend TransSactionTypeList As String
        Friend licenseDescAll As String = ""

        Friend lookupRegistrationLastA1 As String = ""
        Friend lookupRegistrationLastValue As Boolean = False

        ''' <summary>
        ''' Once a user slot has been granted, later import or lookup checks by the same module
        ''' instance return True without asking again.
        ''' </summary>
        Friend weHaveAlreadyAllocatedUser As Boolean = False

        Public Function baseChangePassword(ByVal newPassword As String, ByVal overideProductCode As String) As Boolean
            Return registrationV2.baseChangePassword(newPassword, overideProductCode)
        End Function

        ''' <summary>
        ''' Import and Lookup run the full interactive checks; Setup and SetupAndRefresh count as
        ''' renewals, which turns off the demo-company shortcut.
        ''' </summary>
        Public Enum zcallType
            Import = 0
            Setup = 1
            SetupAndRefresh = 2
            Lookup = 3
        End Enum


        ''' <summary>
        ''' Loads the licence for the given product code, fills NoUsers and Proversion, and for
        ''' Import or Lookup calls shows any stop message, claims a user slot or offers a purchase.
        ''' Any path that reaches End Function without a Return gives False, the Boolean default.
        ''' </summary>
        Public Function baseIsRegistered(ByVal callType As zcallType, ByVal overideProductCode As String) As Boolean

            Static msgConnectionError As Boolean = False
            ' A renewal must reach the real licence even on a demo company, so it is excluded from
            ' the shortcut below.
            Dim doingRenew As Boolean = callType = zcallType.Setup Or callType = zcallType.SetupAndRefresh

            LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 1"

            ' When the licence file cannot be loaded, the Else branch below shows an error and
            ' returns False.
            If registrationV2.LoadFromFile(overideProductCode) Then
                tools.logs.debugPrintLine("baseIsRegistered-" + overideProductCode, "LoadFromFile - We already have registration details", "", "", "", "", "", "", "", "", "", 1024000L)

                LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 5"

                ' Demo-company data, or regByPass, gets a non-trial, level 1, single-user licence
                ' and True without any server or user checks.
                If (registration.IsUseingDemoCompany And Not doingRenew) Or regByPass Then

                    registrationV2.onTrial = False
                    registrationV2.licenseLevelNo = 1
                    registrationV2.licenseNoUsers = 1

                    NoUsers = 1
                    Proversion = True

                    tools.logs.debugPrintLine("baseIsRegistered-" + overideProductCode, "baseIsRegistered=true - On Demo company so by pass all other stuff", "", "", "", "", "", "", "", "", "", 1024000L)

                    Return True
                End If

                registrationV2.onTrial = False
                NoUsers = registrationV2.licenseNoUsers
                ' Pro is true only when the licence level is exactly 1; any other level gives the
                ' standard version.
                Proversion = registrationV2.licenseLevelNo = 1

                tools.logs.debugPrintLine("baseIsRegistered-" + overideProductCode, "NoUsers=" & NoUsers & " Proversion=" & Proversion & " - next get if computer allowed", "", "", "", "", "", "", "", "", "", 1024000L)

                registration.xeroTokenSendIfNeedBe()

                ' Setup calls skip this whole block and, with the empty Else below, finish at the
                ' end of the function returning False.
                If callType = zcallType.Import Or callType = zcallType.Lookup Then
                    If registrationV2.showtxt <> "" Then MsgBox(registrationV2.showtxt, 64, "Login Successful")

                    LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 10"

                    ' Any stop message halts the import. The next server-ask date is set to the
                    ' year 1900 before returning False.
                    If registrationV2.onStopMessage <> "" Then
                        MsgBox(registrationV2.onStopMessage, 16, applicationname)
                        registrationV2.nextAskServerDate = DateSerial(1900, 1, 1)

                        LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 15"

                        ' The first 12 characters are compared case-insensitively, so
                        ' "Outstanding: ..." also offers the online payment page.
                        If UCase(Left(registrationV2.onStopMessage, 12)) = "OUTSTANDING:" Then
                            Dim result = MsgBox("Pay on line?", vbQuestion + vbYesNo, applicationname)

                            If result = vbYes Then
                                tools.Internet.OpenURLInBrowser(registrationV2.accountURl)
                            End If
                        End If
                        LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 17"

                        tools.logs.debugPrintLine("baseIsRegistered-" + overideProductCode, "baseIsRegistered=false - registrationV2.onStopMessage <> ''", "", "", "", "", "", "", "", "", "", 1024000L)

                        Return False
                    End If

                    LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 20"

                    ' A licence with one or more users goes on to claim a slot for this computer;
                    ' a zero-user licence falls through to the purchase prompt.
                    If NoUsers > 0 Then

                        If weHaveAlreadyAllocatedUser Then
                            LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 22"
                            tools.logs.debugPrintLine("baseIsRegistered-" + overideProductCode, "weHaveAlreadyAllocatedUser", "", "", "", "", "", "", "", "", "", 1024000L)

                            Return True
                        End If

                        LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 25"
                        ' On success the slot is remembered in weHaveAlreadyAllocatedUser, so only
                        ' the first check per module instance goes to isComputerAllowedToUse.
                        If registrationV2.isComputerAllowedToUse(overideProductCode, registration.ToolkitVersion, "", "") Then

                            weHaveAlreadyAllocatedUser = True

                            tools.logs.debugPrintLine("baseIsRegistered-" + overideProductCode, "baseIsRegistered=true - isComputerAllowedToUse YES", "", "", "", "", "", "", "", "", "", 1024000L)

                            Return True

                        End If

                        tools.logs.debugPrintLine("baseIsRegistered-" + overideProductCode, "baseIsRegistered=false - isComputerAllowedToUse NO", "", "", "", "", "", "", "", "", "", 1024000L)

                        Return False
                    End If

                    ' Builds the product label for the no-licence message from the upper-cased
                    ' product code. For example, "posttran200man" becomes "'Manufacturing Module'
                    ' ". An unknown code leaves the label empty, so the message starts "No
                    ' License...".
                    Dim productWant As String = ""
                    Dim sageXero As String = "Sage"
                    Select Case UCase(overideProductCode)

                        Case "POSTTRAN200"
                            productWant = "'Standard/Pro' "

                        Case "POSTTRAN200EXTRA"
                            productWant = "'Extras Module' "

                        Case "POSTTRAN200MAN"
                            productWant = "'Manufacturing Module' "

                        Case "POSTTRAN200PROJ"
                            productWant = "'Projects Module' "

                        Case "POSTTRAN50"
                            productWant = "'Standard/Pro' "

                        Case "POSTTRAN50EXTRA"
                            productWant = "'Extras Module' "

                        Case "POSTTRAN0"
                            productWant = "'Standard/Pro' "
                            ' Only the POSTTRAN0 code switches the accounts package named in the
                            ' message from the default.
                            sageXero = "Xero"

                    End Select


                    ' After this prompt, whatever the answer, control reaches End Function and the
                    ' check returns False.
                    Dim res = MsgBox("No " + productWant + "License..." + vbCrLf + vbCrLf + "WelneNex will work 100% with " + sageXero + " demo company for evaluation purposes." + vbCrLf + vbCrLf + "Best to setup test data in the " + sageXero + " demo company for testing and evaluation brefore using with your live company." + vbCrLf + vbCrLf + "Purchase license online?", vbQuestion + vbYesNo, applicationname)
                    If res = vbYes Then
                        registrationV2.openAccountInBrowser()
                    End If
                Else


                End If
            Else
                MsgBox("Cannot load License file???", 16, applicationname)
                Return False
            End If


            LastErrorPosition = "zRegistrationTopBase:baseIsRegistered step 100"

        End Function

        Public Function getLicenseSummary() As String
            Return registrationV2.getLicenseSummary()
        End Function

        ''' <summary>
        ''' Removes the licence held under the given server registration name through
        ''' registrationV2.
        ''' </summary>
        Public Sub reset(ByVal RegNameOnServer As String)
            registrationV2.KillLiciense(RegNameOnServer)
        End Sub

        ''' <summary>
        ''' Customers whose subscription mentions an account are sent to their reseller; everyone
        ''' else is told to upgrade from the account page under Setup.
        ''' </summary>
        Public Sub youNeedProLicense()
            If isOnAccount() Then
                MsgBox("Sorry you need the PRO version to use this function!" + vbCrLf + vbCrLf + "Please contact your reseller to upgrade to the PRO version of WelneNex", 16, applicationname)
            Else
                MsgBox("Sorry you need the PRO version to use this function!" + vbCrLf + vbCrLf + "To upgrade simply press [Setup] button, and then [View Your Account]." + vbCrLf + vbCrLf + "You can upgrade the license from within your account.", 16, applicationname)
            End If
        End Sub

        ''' <summary>
        ''' Shows the restrictions dialog only when evaluation restrictions apply, the user has not
        ''' suppressed it and msg is non-empty. Ticking the dialog's check box silences it for the
        ''' life of this module instance.
        ''' </summary>
        Public Sub WarnEvaluationRestrictions(ByVal msg As String)


            If ApplyEvalRestrictions Then
                If suppressDemoWarnign Then Exit Sub

                If msg <> "" Then

                    With New frmRegistrationWarningV2

                        .Text = "WelneNex Demonstration"
                        .txtRegistration.Text = msg
                        .txtRegistration2.Text = registrationV2.RestrictionsDesc

                        .ShowDialog()

                        If .CheckBox1.Checked Then suppressDemoWarnign = True

                    End With

                End If

            End If
        End Sub

        Public Function isOnAccount() As Boolean

            ' A case-insensitive substring test, so any subscription text containing "account"
            ' counts.
            If InStr(registrationV2.subscription, "account", CompareMethod.Text) > 0 Then
                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Returns False when there are no restrictions or when A1Tag appears in them. It returns
        ''' True only when restrictions exist and do not mention the tag, and only after showing a
        ''' message. When the tag is found, items of five characters or fewer are kept as the
        ''' allowed transaction types. For example, "SI,SC,INVOICES" with tag "SI" gives
        ''' TransSactionTypeList "SI,SC,", and INVOICES is left out.
        ''' </summary>
        Public Function CheckA1TagRestrictions(ByVal A1Tag As String) As Boolean
            CheckA1TagRestrictions = True
            TransSactionTypeList = ""

            If registrationV2.Restrictions <> "" Then
                Dim str As String = UCase(registrationV2.Restrictions)

                ' Matching is by substring on the whole upper-cased restrictions text, so a tag
                ' also matches inside a longer item.
                If InStr(str, UCase(A1Tag), CompareMethod.Text) <> 0 Then

                    CheckA1TagRestrictions = False
                    TransSactionTypeList = ""

                    Dim st2 As String = ""
                    ' The trailing comma lets the final item be extracted like the others; each
                    ' ExtractCode call takes the next comma-separated item from str until none is
                    ' left.
                    str += ","
                    st2 = Trim(tools.Text.ExtractCode(str, True, ","))

                    While st2 <> ""

                        If Len(st2) <= 5 Then
                            TransSactionTypeList = TransSactionTypeList + st2 + ","
                        End If

                        st2 = Trim(tools.Text.ExtractCode(str, True, ","))

                    End While

                Else

                    MsgBox("Sorry you copy of WelneNex for " + settings.AccountsName + " is restricted to templates of type " + registrationV2.RestrictionsDesc + vbCrLf + vbCrLf + "Thus is type of template is not supported.", 16, applicationname)

                End If
            Else

                CheckA1TagRestrictions = False

            End If

        End Function

        Public Function LoadFromFile(ByVal ProductCode As String) As Boolean
            Return registrationV2.LoadFromFile(ProductCode)
        End Function

        ''' <summary>
        ''' Returns False when no type list was built or when the code appears in it. Otherwise it
        ''' returns True and passes the list back through _transactionTypeList. For example, with
        ''' list "SI,SC,", code "sc" gives False, while "PI" gives True and hands back "SI,SC,". The
        ''' test is a substring match.
        ''' </summary>
        Public Function CheckTransTypeRestrictions(ByVal TransTypeCode As String, ByRef _transactionTypeList As String) As Boolean
            CheckTransTypeRestrictions = True
            If TransSactionTypeList <> "" Then
                If InStr(TransSactionTypeList, UCase(TransTypeCode), CompareMethod.Text) <> 0 Then
                    CheckTransTypeRestrictions = False
                Else
                    _transactionTypeList = TransSactionTypeList
                End If
            Else
                CheckTransTypeRestrictions = False
            End If
        End Function

    End Class

    Public Class welneNex50Module : Inherits basicModule

        Public Function changePassword(ByVal newPassword As String)
            Return baseChangePassword(newPassword, settings.LicenseName)
        End Function

        ''' <summary>
        ''' regByPass gives the same full single-user pro values as the demo-company path and skips
        ''' the licence file entirely.
        ''' </summary>
        Public Function IsRegistered(ByVal callType As zcallType) As Boolean

            If regByPass Then
                registrationV2.onTrial = False
                registrationV2.licenseLevelNo = 1
                registrationV2.licenseNoUsers = 1

                Me.NoUsers = 1
                Me.Proversion = True
                Return True
            End If

            ' The result is stored in the function name so the settings refresh below still runs
            ' before the function returns.
            IsRegistered = baseIsRegistered(callType, settings.LicenseName)


            ' When the server reports changed settings, they are fetched and applied, and the flag
            ' is cleared so they are processed once per change.
            If registrationV2.settingsHaveChanged Then
                Dim x As String = registrationV2.serverSettingsGet("")
                With New zServerSettings : .processServerSettings(x) : End With
                registrationV2.settingsHaveChanged = False

            End If


        End Function

    End Class

    Public oldReg As New oldRegistration

    ''' <summary>
    ''' Keeps the older unlock scheme working. A flag file in the network directory turns it on, and
    ''' the licence details live in an encrypted data file beside it.
    ''' </summary>
    Public Class oldRegistration
        Public NoUsers As Long = 0
        Public LDate As String = ""
        Public ExpDate As String = ""
        Public reg As String = ""
        Public ProfVersion As Boolean = False

        ''' <summary>
        ''' The scheme counts as on exactly when the flag file exists; its contents are never read.
        ''' </summary>
        Public Function enabled() As Boolean

            Dim flg As Boolean = False

            If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\PostTranOldReg.flg") Then flg = True

            Return flg

        End Function

        ''' <summary>
        ''' Deletes both the flag file and the encrypted data file. Each delete is skipped when its
        ''' file is absent.
        ''' </summary>
        Public Sub reset()

            If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\PostTranOldReg.flg") Then
                My.Computer.FileSystem.DeleteFile(settings.NetWorkDirectory & "\PostTranOldReg.flg")
            End If

            If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\sageedi64.dll") Then
                My.Computer.FileSystem.DeleteFile(settings.NetWorkDirectory & "\sageedi64.dll")
            End If
        End Sub

        ''' <summary>
        ''' Turning the scheme on writes the flag file only if it is missing, so an existing flag is
        ''' left untouched.
        ''' </summary>
        Public Sub setEnabledState(ByVal state As Boolean)
            If state Then
                If Not My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\PostTranOldReg.flg") Then tools.file.WriteTextToFile(settings.NetWorkDirectory & "\PostTranOldReg.flg", "On old unlock system", -1, -1)
            Else
                If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\PostTranOldReg.flg") Then
                    My.Computer.FileSystem.DeleteFile(settings.NetWorkDirectory & "\PostTranOldReg.flg")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Writes a comma-separated record in the order NoUsers, LDate, ExpDate, reg, ProfVersion,
        ''' with a trailing comma and CRLF. The record is encrypted, then the file date is set. load
        ''' depends on this exact field order.
        ''' </summary>
        Public Sub save()
            Dim st As String = NoUsers & "," & LDate & "," & ExpDate & "," & reg & "," & ProfVersion & "," & vbCrLf

            tools.file.WriteTextToFile(settings.NetWorkDirectory & "\sageedi64.dll", tools.encrypt.Encrypt(st), -1, -1)
            tools.file.setFileDate(settings.NetWorkDirectory & "\sageedi64.dll")
        End Sub

        ''' <summary>
        ''' Reads the fields back in the order save wrote them. When the file is missing, every
        ''' field keeps its current value.
        ''' </summary>
        Public Sub load()
            Dim st As String = ""

            If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\sageedi64.dll") Then

                tools.file.ReadFileToText(settings.NetWorkDirectory & "\sageedi64.dll", st)
                st = tools.encrypt.Decrypt(st)

                NoUsers = ConvertStringToDouble(tools.Text.ExtractCode(st, True, ","))
                LDate = tools.Text.ExtractCode(st, True, ",")
                ExpDate = tools.Text.ExtractCode(st, True, ",")
                reg = tools.Text.ExtractCode(st, True, ",")
                ' The text "True" or "False" written by save is converted back to Boolean here.
                ProfVersion = tools.Text.ExtractCode(st, True, ",")

            End If
        End Sub
        ''' <summary>
        ''' Only reg equal to exactly "YES" counts as registered. An empty ExpDate means no expiry;
        ''' otherwise ExpDate is read as yyyyMMdd and shown as a long date with the user count.
        ''' </summary>
        Public Function GetRegistrationText()
            Dim pv As String = ""

            If ProfVersion Then
                pv = " (Prof. version)"
            End If

            If reg <> "YES" Then
                Return "Not Registered"
            Else

                If ExpDate = "" Then
                    Return "Registered " & NoUsers & " users" & pv & " old unlock system"
                Else
                    Return "Expires " & Format(tools.DateManip.ConvertYYYMMDDtoDate(ExpDate), "ddd dd MMM yyyy") & " with " & NoUsers & " users" & pv & " old unlock system"
                End If

            End If


        End Function
        ''' <summary>
        ''' Compares today as yyyyMMdd text with ExpDate. Both are eight-digit strings, so text
        ''' order matches date order. An empty ExpDate never expires.
        ''' </summary>
        Public Function isExpired() As Boolean
            Dim a As Boolean = False

            If ExpDate <> "" Then
                If Format(Now, "yyyyMMdd") > ExpDate Then a = True
            End If

            Return a

        End Function

    End Class

    Public Class welneNex200Module : Inherits basicModule

        Public RegNameOnServer = "PostTran200"


        Public Function changePassword(ByVal newPassword As String)
            Return baseChangePassword(newPassword, RegNameOnServer)
        End Function

        Public Function IsRegistered(ByVal callType As zcallType) As Boolean
            IsRegistered = baseIsRegistered(callType, RegNameOnServer)

            ' Applies server-side settings that changed during the licence check, then clears the
            ' flag so they are applied only once.
            If registrationV2.settingsHaveChanged Then
                LastErrorPosition = "zRegistrationTopBase:IsRegistered step 1"

                Dim x As String = registrationV2.serverSettingsGet("")
                With New zServerSettings : .processServerSettings(x) : End With
                registrationV2.settingsHaveChanged = False

            End If

            LastErrorPosition = "zRegistrationTopBase:IsRegistered Done"

        End Function


    End Class

    Public Class welneNex200ManModule : Inherits basicModule

        Public RegNameOnServer = "POSTTRAN200MAN"

        Public Function changePassword(ByVal newPassword As String)
            Return baseChangePassword(newPassword, RegNameOnServer)
        End Function

        Public Function IsRegistered(ByVal callType As zcallType) As Boolean
            IsRegistered = baseIsRegistered(callType, RegNameOnServer)
            ' Pro is forced on after the base check, replacing the level-based value set there,
            ' whatever the licence level.
            Proversion = True

            If registrationV2.settingsHaveChanged Then
                Dim x As String = registrationV2.serverSettingsGet("")
                With New zServerSettings : .processServerSettings(x) : End With
                registrationV2.settingsHaveChanged = False

            End If


        End Function


    End Class

    Public Class welneNex200ProjModule : Inherits basicModule

        Public RegNameOnServer = "POSTTRAN200PROJ"

        Public Function changePassword(ByVal newPassword As String)
            Return baseChangePassword(newPassword, RegNameOnServer)
        End Function

        Public Function IsRegistered(ByVal callType As zcallType) As Boolean
            IsRegistered = baseIsRegistered(callType, RegNameOnServer)
            ' The project module is always treated as pro once checked, whether or not the base
            ' check passed.
            Proversion = True

            If registrationV2.settingsHaveChanged Then
                Dim x As String = registrationV2.serverSettingsGet("")
                With New zServerSettings : .processServerSettings(x) : End With
                registrationV2.settingsHaveChanged = False

            End If


        End Function


    End Class

    Public Class welneNex200ExtraModule : Inherits basicModule

        Public RegNameOnServer = "POSTTRAN200EXTRA"

        Public Function changePassword(ByVal newPassword As String)
            Return baseChangePassword(newPassword, RegNameOnServer)
        End Function

        Public Function IsRegistered(ByVal callType As zcallType) As Boolean
            IsRegistered = baseIsRegistered(callType, RegNameOnServer)
            ' The extras module is always treated as pro after the check, whatever the licence
            ' level.
            Proversion = True

            If registrationV2.settingsHaveChanged Then
                Dim x As String = registrationV2.serverSettingsGet("")
                With New zServerSettings : .processServerSettings(x) : End With
                registrationV2.settingsHaveChanged = False

            End If


        End Function


    End Class

    Public Class welneNex50ExtraModule : Inherits basicModule

        Public RegNameOnServer = "POSTTRAN50EXTRA"

        Public Function changePassword(ByVal newPassword As String)
            Return baseChangePassword(newPassword, RegNameOnServer)
        End Function

        ''' <summary>
        ''' Unlike the other modules, this one does not apply changed server settings after the
        ''' check.
        ''' </summary>
        Public Function IsRegistered(ByVal callType As zcallType) As Boolean
            IsRegistered = baseIsRegistered(callType, RegNameOnServer)
            Proversion = True
        End Function

    End Class


End Class
