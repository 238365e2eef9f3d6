Imports RenbeRio.zRegistrationTopBase.basicModule
''' <summary>
''' Every licence query goes to one of two licence modules, chosen by the template's product code
''' override: "POSTTRAN50EXTRA" selects the extras module and any other value selects the main
''' module.
''' </summary>
Public Class zRegistrationTop
    Inherits zRegistrationTopBase
    ''' <summary>
    ''' Both modules are created with the instance and kept for its lifetime; password changes and
    ''' resets are applied to both, so they keep matching credentials.
    ''' </summary>
    Public mainModule As New welneNex50Module
    Public extrasModule As New welneNex50ExtraModule
    ''' <summary>
    ''' Hands the licence ID, the connection's temp ID, the customer ID, the password and the server
    ''' URL to the server-side token holder; it is called only on the demo-company paths, which skip
    ''' the licence check.
    ''' </summary>
    Sub xeroTokenSendIfNeedBe()
        xeroOnline.xeroConnection.xeroTokenOnServer.setVars(registrationV2.LicenseID, xeroOnline.xeroConnection.tempID, registrationV2.custID, registrationV2.Password, registrationV2.serverURL)
    End Sub
    ''' <summary>
    ''' Readiness and any password re-entry come first, so a failed read or a cancelled prompt
    ''' blocks the import before the demo check.
    ''' </summary>
    Public Function IsRegisteredImportButton() As Boolean
        If warmUpReistrationAndDoPasswordChange(False) = False Then Return False
        If renbeRio.areWeUsingDemoCompany Then
            xeroTokenSendIfNeedBe()
            Return True
        End If
        ' refreshLicenseOnNextImport works as a countdown, so a value of 2 forces a setup-style
        ' re-read on each of the next two imports before the normal check.
        If refreshLicenseOnNextImport > 0 Then
            registration.IsRegisteredSetupButton(True)
            refreshLicenseOnNextImport -= 1
        End If

        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                Return (extrasModule.IsRegistered(zcallType.Import))
            Case Else
                Return (mainModule.IsRegistered(zcallType.Import))
        End Select
    End Function
    ''' <summary>
    ''' Follows the import check, but without the forced refresh and with the Lookup call type.
    ''' </summary>
    Public Function IsRegisteredLookup() As Boolean
        If warmUpReistrationAndDoPasswordChange(False) = False Then Return False
        If renbeRio.areWeUsingDemoCompany Then
            xeroTokenSendIfNeedBe()
            Return True
        End If
        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                Return (extrasModule.IsRegistered(zcallType.Lookup))
            Case Else
                Return (mainModule.IsRegistered(zcallType.Lookup))
        End Select
    End Function
    ''' <summary>
    ''' The main module resets to the configured licence name, and the extras module resets to its
    ''' own name as held on the server.
    ''' </summary>
    Public Sub resetAll()
        mainModule.reset(settings.LicenseName)
        extrasModule.reset(extrasModule.RegNameOnServer)

        oldReg.reset()
    End Sub
    ''' <summary>
    ''' A failed read ends at once unless the password is flagged invalid, and a good read with a
    ''' valid password returns True. When the password is flagged invalid, the user is prompted,
    ''' both modules get the new password, and the loop re-reads with the same andReRead value until
    ''' it is accepted. An empty answer, which includes Cancel, returns False.
    ''' </summary>
    Public Function warmUpReistrationAndDoPasswordChange(Optional andReRead As Boolean = False) As Boolean
        While (True)
            Dim isOk = (readAllModulesIfNeedBe(andReRead))
            If isOk = False And Not registrationV2.handlePasswordAsInvalid Then Return False
            If Not registrationV2.handlePasswordAsInvalid Then Exit While

            Dim Password = InputBox("Please enter your License Registration password for " & registrationV2.productName & ":", "WelneNex License Registration Password has been changed")
            If Password = "" Then Return False
            mainModule.changePassword(Password)
            extrasModule.changePassword(Password)
        End While
        Return True
    End Function
    Public Function IsRegisteredSetupButton(Optional andReRead As Boolean = False) As Boolean
        If warmUpReistrationAndDoPasswordChange(andReRead) = False Then Return False

        Dim c As zcallType = zcallType.Setup
        ' SetupAndRefresh asks the modules to re-read the licence rather than use what is already
        ' loaded.
        If andReRead Then c = zcallType.SetupAndRefresh
        setupWindowTxt = ""

        Dim c1 As String = ""
        Dim c2 As String = ""

        Dim c1HasBeenChecked As Boolean = False
        Dim c2HasBeenChecked As Boolean = False

        ' AccountsAppID "0" shows only the main summary, "50" checks both modules, and any other
        ' value shows a fixed notice.
        Select Case settings.AccountsAppID
            Case "0"
                mainModule.IsRegistered(c)
                c1 = mainModule.getLicenseSummary()
                setupWindowTxt = c1
            Case "50"
                mainModule.IsRegistered(c)
                c1 = mainModule.getLicenseSummary()

                extrasModule.IsRegistered(c)
                c2 = extrasModule.getLicenseSummary()

                ' A summary counts as checked when it has no "demo" in any letter case. If both
                ' summaries are demo, only the main one is shown. Otherwise each checked summary
                ' gets its own line, so a paid main licence with a demo extras licence shows just
                ' the main summary.
                c1HasBeenChecked = InStr(c1, "demo", CompareMethod.Text) = 0
                c2HasBeenChecked = InStr(c2, "demo", CompareMethod.Text) = 0
                If c1HasBeenChecked = False And c2HasBeenChecked = False Then
                    setupWindowTxt = c1
                Else
                    If c1HasBeenChecked Then setupWindowTxt &= c1 & vbCrLf
                    If c2HasBeenChecked Then setupWindowTxt &= c2 & vbCrLf
                End If
            Case Else
                setupWindowTxt = "NEED TO DEFINE APP IN REGISTRATION 696"
        End Select
        ' The customer ID is prefixed after the summary is built, so it is included in the search
        ' below.
        setupWindowTxt = "ID:" & registrationV2.custID & " - " & setupWindowTxt

        ' The case-insensitive search covers the whole text, so "Outstanding" in either summary
        ' adds the prompt.
        If InStr(setupWindowTxt, "OUTSTANDING", CompareMethod.Text) > 0 Then
            setupWindowTxt &= "Press [View your account] to view OUTSTANDING payments"
        End If
    End Function
    Public Function isProVersion(Optional ProvsersionFeature As String = "", Optional LogAsBeingUsed As Boolean = True) As Boolean
        ' Logging is turned off when no feature name is given. When a name is given, the feature
        ' is logged whether or not the licence is pro.
        If ProvsersionFeature = "" Then LogAsBeingUsed = False
        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                Dim a = extrasModule.Proversion
                If LogAsBeingUsed Then registration.profeaturesList.LogAsBeingUsed(ProvsersionFeature)
                Return (a)
            Case Else
                Dim a = mainModule.Proversion
                If LogAsBeingUsed Then registration.profeaturesList.LogAsBeingUsed(ProvsersionFeature)
                Return (a)
        End Select
    End Function

    Public Function CheckA1TagRestrictions(A1Tags As String) As Boolean
        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                Return (extrasModule.CheckA1TagRestrictions(A1Tags))
            Case Else
                Return (mainModule.CheckA1TagRestrictions(A1Tags))
        End Select

    End Function

    Public Sub youNeedProLicense()
        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                extrasModule.youNeedProLicense()
            Case Else
                mainModule.youNeedProLicense()
        End Select

    End Sub
    ''' <summary>
    ''' Only passes the message to the chosen module; that module's result is not returned.
    ''' </summary>
    Public Function WarnEvaluationRestrictions(msg As String) As Boolean
        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                extrasModule.WarnEvaluationRestrictions(msg)
            Case Else
                mainModule.WarnEvaluationRestrictions(msg)
        End Select

    End Function
    Public Function ApplyEvalRestrictions() As String
        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                Return extrasModule.ApplyEvalRestrictions
            Case Else
                Return (mainModule.ApplyEvalRestrictions)
        End Select

    End Function

    ''' <summary>
    ''' The type list is passed by reference, so the chosen module can change the caller's list.
    ''' </summary>
    Public Function CheckTransTypeRestrictions(TransTypeCode As String, ByRef _transactionTypeList As String) As Boolean
        Select Case templateStructure.overideProductCode
            Case "POSTTRAN50EXTRA"
                Return (extrasModule.CheckTransTypeRestrictions(TransTypeCode, _transactionTypeList))
            Case Else
                Return (mainModule.CheckTransTypeRestrictions(TransTypeCode, _transactionTypeList))
        End Select
    End Function

End Class
