Imports TelviVex

''' <summary>
''' Routes each add-in action to the back end named by settings.AccountsAppID: the Xero client for
''' "0" and the QBO client for "QBO". Most switches also have branches that do nothing. Import,
''' extract, double-click and static-template lookups switch on settings.overideAccountsAppID()
''' instead, and that value can also be "DB" to reach zTestDatabase or Lookup.
''' </summary>
Public Class RenbeRioClass

    ''' <summary>
    ''' Reads AppID for the current user from the registry under
    ''' Software\&lt;settingsInRegistery&gt;\Settings, using "0" when the value is absent. It sets
    ''' the license name, the registry name, the display names and ApplicationName, and returns the
    ''' menu title through the ByRef argument. Any other AppID leaves all of these unchanged. It
    ''' must run before initialisation_secondStage, because that method switches on AccountsAppID
    ''' and passes ApplicationName to the client.
    ''' </summary>
    Sub initialisation_setIdentity(ByRef menuTitle As String)
        ' Must be assigned before the next line, because the registry path is built from this
        ' name.
        settings.settingsInRegistery = "POSTTRANONLINE"
        settings.AccountsAppID = Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "AppID", "0")

        Select Case (settings.AccountsAppID)
            Case "0"
                settings.LicenseName = "POSTTRAN0"
                settings.settingsRegNameAll = "POSTTRAN0"
                settings.AccountsAppNameShort = "Xero"
                settings.AccountsAppName = "PostTran for Xero"

                ApplicationName = settings.AccountsAppName
                menuTitle = "PostTran 4 Xero"

            Case "QBO"
                settings.LicenseName = "POSTTRANQBO"
                settings.settingsRegNameAll = "POSTTRANQBO"
                settings.AccountsAppNameShort = "QBO"
                settings.AccountsAppName = "PostTran for QBO"

                ApplicationName = settings.AccountsAppName
                menuTitle = "PostTran 4 QBO"

        End Select
    End Sub
    ''' <summary>
    ''' Sets up the folder layout for the chosen back end, then initialises that back end's online
    ''' client with the cache folder. It returns True only when the client's initialise succeeds. On
    ''' failure it shows a message and falls out of the Select, so the Boolean function returns its
    ''' default False, as it also does for an unrecognised AppID.
    ''' </summary>
    Function initialisation_secondStage(WrkDir As String) As Boolean
        Select Case (settings.AccountsAppID)
            Case "0"
                LastErrorPosition2 = "Settings.initialise : Initialisation settings 2"
                ' Development machines use fixed folders. Otherwise everything sits under WrkDir:
                ' for WrkDir "C:\W" the examples folder is "C:\W\RenbeRio_0_Examples" and
                ' the tags folder is "C:\W\RenbeRio_0_Tags". Only the examples folder is
                ' created here.
                If runningOnDevMachine Then
                    settings.LocalWokingDirectory = "D:\Sage\RenbeRio"
                    settings.NetWorkDirectory = "D:\Sage\WelneNexNetworkFolderRenbeRio"
                    settings.NetWorkDirectory_Examples = "D:\Sage\WelneNexIMAGE\RenbeRio_0_Examples"
                    settings.LocalTagsDirectory = "D:\Sage\WelneNexIMAGE\RenbeRio_0_Tags"
                Else
                    settings.LocalWokingDirectory = WrkDir
                    settings.NetWorkDirectory = settings.LocalWokingDirectory & "\RenbeRio_0_Examples"
                    settings.LocalTagsDirectory = settings.LocalWokingDirectory & "\RenbeRio_0_Tags"
                    Tools.file.CheckDirectoryExistsOrCreate(settings.NetWorkDirectory)
                    settings.NetWorkDirectory_Examples = settings.LocalWokingDirectory & "\RenbeRio_0_Examples"
                End If
                ' Derived after the If, so the cache always lives under whichever working folder
                ' was chosen above.
                settings.CacheDirectory = settings.LocalWokingDirectory & "\cache_0"
                ' The last two arguments are the development-machine flag and its negation.
                If xeroOnLine.initialise(ApplicationName, My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Add-in Express", settings.CacheDirectory, runningOnDevMachine, Not runningOnDevMachine, Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "XeroServer", "")) = False Then
                    MsgBox("Failed to initialise Error:" & xeroOnLine.getLastErrorMessage)
                Else
                    Return True
                End If
            Case "QBO"
                LastErrorPosition2 = "Settings.initialise : Initialisation settings QBO 2"
                ' Same layout as the Xero branch, with QBO-suffixed folder names and a "cache_QBO"
                ' cache folder.
                If runningOnDevMachine Then
                    settings.LocalWokingDirectory = "D:\Sage\RenbeRio"
                    settings.NetWorkDirectory = "D:\Sage\WelneNexNetworkFolderRenbeRio"
                    settings.NetWorkDirectory_Examples = "D:\Sage\WelneNexIMAGE\RenbeRio_QBO_Examples"
                    settings.LocalTagsDirectory = "D:\Sage\WelneNexIMAGE\RenbeRio_QBO_Tags"
                Else
                    settings.LocalWokingDirectory = WrkDir
                    settings.NetWorkDirectory = settings.LocalWokingDirectory & "\RenbeRio_QBO_Examples"
                    settings.LocalTagsDirectory = settings.LocalWokingDirectory & "\RenbeRio_QBO_Tags"
                    Tools.file.CheckDirectoryExistsOrCreate(settings.NetWorkDirectory)
                    settings.NetWorkDirectory_Examples = settings.LocalWokingDirectory & "\RenbeRio_QBO_Examples"
                End If
                settings.CacheDirectory = settings.LocalWokingDirectory & "\cache_QBO"
                Dim devMachine As Boolean = False
                devMachine = Globals.runningOnDevMachine
                If qboOnLine.initialise(ApplicationName, My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Add-in Express", settings.CacheDirectory, devMachine, Not Globals.runningOnDevMachine, Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "XeroServer", "")) = False Then
                    MsgBox("Failed to initialise Error QBO:" & qboOnLine.getLastErrorMessage)
                Else
                    Return True
                End If
            Case Else
        End Select

    End Function
    ''' <summary>
    ''' Loads the tag definitions for the template type held in cell A1, upper-cased first. The
    ''' result "STARTNEW" opens the setup window with True after showing the no-tags form. Any other
    ''' result opens it with False.
    ''' </summary>
    Sub DoSetupWindow()
        Dim res As String = ""
        res = templateStructure.loadTagsFromDB(UCase(a1SheetSettings.GetTemplateTypeInCellA1), False)
        LastErrorPosition = "ButtonDesign : Write to Design Window"
        If (res = "STARTNEW") Then
            windowManager.showfrmNoTagsInCellA1()
            windowManager.showSetupWindow(True)
        Else
            windowManager.showSetupWindow(False)
        End If

    End Sub
    ''' <summary>
    ''' Returns the current company code from the active client, or "" for an unrecognised back end.
    ''' No return type is declared, so the result is typed as Object.
    ''' </summary>
    Function getCurrentCompanyOLECode()
        Select Case (settings.AccountsAppID)
            Case "0"
                Return xeroOnLine.getCurrentOLECode()
            Case "QBO"
                Return qboOnLine.getCurrentOLECode()
            Case Else
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Works the same way as getCurrentCompanyOLECode, but returns the company name.
    ''' </summary>
    Function getCurrentCompanyName()
        Select Case (settings.AccountsAppID)
            Case "0"
                Return xeroOnLine.getCompanyName
            Case "QBO"
                Return qboOnLine.getCompanyName
            Case Else
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Clears the current company code on the Xero client whatever AppID is set.
    ''' </summary>
    Sub UnchangeComany()
        xeroOnLine.setCurrentOLECode("")
    End Sub

    ''' <summary>
    ''' Only the Xero back end checks whether the code is still in its connection list. Every other
    ''' back end returns False.
    ''' </summary>
    Function OpenDatabaseValidateStillConnected(OLECode As String) As Boolean
        Select Case (settings.AccountsAppID)
            Case "0"
                Return xeroOnLine.xeroConnection.ValidateConnectIsInList(OLECode)
            Case Else
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Returns True when the company opens and the edition's limit allows it. On a failed open it
    ''' returns False and fills ErrString, except on the first-failure path when the user picks a
    ''' company. A demo company skips the daily limit. The QBO and other branches have no code, so
    ''' they return the default False.
    ''' </summary>
    Function OpenDatabase(OLECode As String, ByRef ErrString As String) As Boolean
        ' Static, so its value survives between calls. It picks which of the two failure paths
        ' below runs.
        Static askLoginAgain As Boolean = False
        Select Case (settings.AccountsAppID)
            Case "0"
                Globals.LastErrorPosition2 = "Settings.initialise 2"

                If xeroOnLine.ChangeOrOpenCompany(OLECode) = True Then

                    If areWeUsingDemoCompany() Then
                        Return True
                    End If

                    ' For non-PRO editions, the settings field lastOLEcode3 holds a day of the
                    ' month and lastOLEcode2 holds a company code. Example: opening "ABC" on the
                    ' 5th stores 5 and "ABC". Later that day, "XYZ" is refused and "ABC" still
                    ' opens. On the 6th, 5 no longer matches, so "XYZ" is recorded instead.
                    If Not registration.isProVersion("Multi-Company", True) Then
                        Dim PETemplatesSettingsLocal As cacheSettingsALLClass = xeroOnLine.cacheSettingsALL
                        ' Loads the cached settings before the stored day and code are read.
                        PETemplatesSettingsLocal.loadIfNeedBe("")
                        ' Val turns an empty or non-numeric stored day into 0, which never equals
                        ' Today.Day (1 to 31). So the first open always records the company.
                        If Val(PETemplatesSettingsLocal.settings.lastOLEcode3) = Today.Day Then
                            If PETemplatesSettingsLocal.settings.lastOLEcode2 <> OLECode Then
                                ErrString = "WelneNex Standard for Xero is restricted to 1 company in any one day.  The PRO version has no such restriction. " & vbCrLf & vbCrLf & "To purchase PRO version press [Setup] >> [View Your Account and billing] button, then use the upgrade link." & vbCrLf & vbCrLf & "Xero Error:   " & xeroOnLine.getLastErrorMessage
                                MsgBox(ErrString, MsgBoxStyle.Critical, ApplicationName)
                                Return False
                            End If
                        Else
                            ' Saved only when the day differs. A repeat open of the allowed
                            ' company on the same day writes nothing.
                            PETemplatesSettingsLocal.settings.lastOLEcode3 = Today.Day
                            PETemplatesSettingsLocal.settings.lastOLEcode2 = OLECode
                            PETemplatesSettingsLocal.save()
                        End If
                        PETemplatesSettingsLocal = Nothing
                    End If

                    Return True
                Else
                    ' First failure path. The user is asked to pick a company, and the choice is
                    ' written to cells A1, A13 and A14 and made current. The method then returns
                    ' True without calling ChangeOrOpenCompany again.
                    If askLoginAgain = False Then
                        askLoginAgain = True

                        ' Here the position marker holds guidance text for the user, not a code
                        ' location.
                        LastErrorPosition2 = "Company Selection not been made.  Please press the [Setup] button and select a Company to connect too.  Thanks"

                        Try
                            Dim CompanyName As String = ""
                            Dim CompanyCode As String = ""
                            Dim CompanyPath As String = ""
                            If xeroOnLine.ShowCompanySelection(CompanyName, CompanyCode, CompanyPath, False, True, "", False) = True Then
                                sheetSettings.SettingSaveToSheet("A1", CompanyName, "CompanyName", zSheetSettings.dataType.Text)
                                sheetSettings.SettingSaveToSheet("A13", CompanyPath, "CompanyPATH", zSheetSettings.dataType.Text)
                                sheetSettings.SettingSaveToSheet("A14", CompanyCode, "CompanyCode", zSheetSettings.dataType.Text)
                                xeroOnLine.setCurrentOLECode(CompanyCode)
                                ' Loads the chosen company's settings straight after making it
                                ' current.
                                xeroOnLine.curDB.settings.LoadSettingsIfNeedBe()


                                Return True

                            End If
                        Catch ex As Exception
                            ' Any exception during selection ends with the connect instructions
                            ' and False.
                            MsgBox("Company Selection not been made or has been disconnected." & vbCrLf & vbCrLf & "Please press the WelneNex [Setup] button And press [Connect to Xero Company] to select a Company to connect too.  Thanks", MsgBoxStyle.Critical, ApplicationName)
                            Return False
                        End Try

                        ' Reached when the selection dialog returns False.
                        ErrString = "Xero Error:   " & xeroOnLine.getLastErrorMessage
                        Return False
                    Else
                        ' Second failure path. After the user agrees to log in again, the new
                        ' selection is saved to the sheet but is not made current. The method
                        ' returns False in every case, so the user must repeat the operation, as
                        ' the message asks.
                        If MsgBox("Failed to open company '" & OLECode & "'.  Reauthorise WelneNex by logging into Xero again?", vbYesNo + vbQuestion, ApplicationName) = vbYes Then

                            Dim CompanyName As String = ""
                            Dim CompanyCode As String = ""
                            Dim CompanyPath As String = ""
                            If xeroOnLine.ShowCompanySelection(CompanyName, CompanyCode, CompanyPath, False, False, "", False) = True Then
                                sheetSettings.SettingSaveToSheet("A1", CompanyName, "CompanyName", zSheetSettings.dataType.Text)
                                sheetSettings.SettingSaveToSheet("A13", CompanyPath, "CompanyPATH", zSheetSettings.dataType.Text)
                                sheetSettings.SettingSaveToSheet("A14", CompanyCode, "CompanyCode", zSheetSettings.dataType.Text)
                                MsgBox("Now try operation again?", MsgBoxStyle.Information, ApplicationName)
                            End If
                        End If
                        askLoginAgain = False
                        ErrString = "Xero Error:" & xeroOnLine.getLastErrorMessage
                        Return False
                    End If
                End If

            Case "QBO"

            Case Else
        End Select
    End Function
    ''' <summary>
    ''' When the multi-company list is enabled and forceAreadFromAccounts is False, the list is
    ''' filled only from the current company's code, name and tenant id. Otherwise the list is read
    ''' from the service. An unrecognised back end returns the default False.
    ''' </summary>
    Function GetCompanyList(reread As Boolean, Optional forceAreadFromAccounts As Boolean = False) As Boolean
        Select Case (settings.AccountsAppID)
            Case "0"
                If ((multiPost.isMultiCompanyListEnabled And forceAreadFromAccounts = False)) Then

                    If multiPost.PopulateMultiCompanyList(xeroOnLine.getCurrentOLECode(), xeroOnLine.getCompanyName(), xeroOnLine.getTenantId()) = False Then
                        Return False
                    End If
                    Return True
                Else
                    Return xeroOnLine.GetCompanyList(True, True)
                End If

            Case "QBO"
                If ((multiPost.isMultiCompanyListEnabled And forceAreadFromAccounts = False)) Then

                    If multiPost.PopulateMultiCompanyList(qboOnLine.getCurrentOLECode(), qboOnLine.getCompanyName(), qboOnLine.getTenantId()) = False Then
                        Return False
                    End If
                    Return True
                Else
                    Return qboOnLine.GetCompanyList(True, True)
                End If


            Case Else
        End Select

    End Function

    ''' <summary>
    ''' Passes the ByRef name, code and path straight through to the active client. The remaining
    ''' selection arguments are fixed.
    ''' </summary>
    Function ShowCompanySelection(ByRef CompanyName As String, ByRef CompanyCode As String, ByRef CompanyPath As String, forceXeroLogOnAnPermissions As Boolean) As Boolean
        Select Case (settings.AccountsAppID)
            Case "0"
                Return xeroOnLine.ShowCompanySelection(CompanyName, CompanyCode, CompanyPath, forceXeroLogOnAnPermissions, False, "", False)
            Case "QBO"
                Return qboOnLine.ShowCompanySelection(CompanyName, CompanyCode, CompanyPath, forceXeroLogOnAnPermissions, False, "", False)
            Case Else
        End Select

    End Function

    Sub CloseDatabase()

    End Sub
    ''' <summary>
    ''' Does nothing while events are inhibited. Otherwise it lets the active client work through
    ''' its asynchronous process list.
    ''' </summary>
    Sub tenSecMinTick()
        If IsInhibitEvent() Then Exit Sub

        Select Case (settings.AccountsAppID)
            Case "0"
                xeroOnLine.asyncProcessList()
            Case "QBO"
                qboOnLine.asyncProcessList()
        End Select
    End Sub
    ''' <summary>
    ''' Connects to the accounts service if needed, using an empty button option. The cache settings
    ''' are shown only when that connection succeeds.
    ''' </summary>
    Sub ButtonCache(OLECode As String)
        Dim buttonOption As String = ""
        Select Case (settings.AccountsAppID)
            Case "0"
                If (templateStructControl.connectToAccountsIfNeedBe(buttonOption, False)) Then
                    xeroOnLine.cacheShowSettings()
                End If
            Case "QBO"
                If (templateStructControl.connectToAccountsIfNeedBe(buttonOption, False)) Then
                    qboOnLine.cacheShowSettings()
                End If
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Switches on the override ID, so "DB" runs the test database import. For Xero, the import
    ''' runs only after connecting to CompanyCode and only when the registration allows the import
    ''' button. The QBO branch is empty.
    ''' </summary>
    Sub DoImportData(CompanyCode As String)
        LastErrorPosition2 = "ButtonImport stage 2"

        Select Case settings.overideAccountsAppID()

            Case "DB"
                Dim zdatabase As New zTestDatabase
                zdatabase.ImportData()
                zdatabase = Nothing
                Exit Sub

            Case "0"
                LastErrorPosition2 = "ButtonImport stage 3"
                If (templateStructControl.connectToAccountsIfNeedBe(CompanyCode, False)) Then
                    Dim xero As New xeroTop
                    LastErrorPosition2 = "ButtonExtract stage 5 lets go 2"
                    If registration.IsRegisteredImportButton Then
                        xero.DoImportData()
                    End If

                    xero = Nothing
                End If
                Exit Sub

            Case "QBO"

        End Select
    End Sub
    ''' <summary>
    ''' Connects first and leaves on failure. Static templates then choose between extracting by a
    ''' column of codes, a filtered extract confirmed through a dialog, and a forced extract, and
    ''' hand the choice to xeroTop. Transaction templates instead handle receipt and payment
    ''' matching against outstanding invoices.
    ''' </summary>
    Sub DoExtractData()
        Dim doAdd As Boolean = False
        Dim doUpdate As Boolean = False

        Dim NoSQLWhereClause As String = ""
        ' The default where-clause value. It goes to the ask dialog and the extractor, and it is
        ' cleared for XEROACCOUNT templates.
        NoSQLWhereClause = "SINCEX"

        Dim ForceExtractNow As Boolean = False
        LastErrorPosition2 = "ButtonExtract stage 4"

        ' The connection uses the first entry (index 0) of the multi-company codes.
        Dim CompanyCode As String = templateStructControl.GetMultiCompanyCode(0)
        Select Case settings.overideAccountsAppID()

            Case "0"
                If Not templateStructControl.connectToAccountsIfNeedBe(CompanyCode, False) Then
                    Exit Sub
                End If

            Case "QBO"
                If Not templateStructControl.connectToAccountsIfNeedBe(CompanyCode, False) Then
                    Exit Sub
                End If

        End Select

        If templateStructControl.IsStaticTemplate Then

            LastErrorPosition2 = "ButtonExtract stage 2"

            Dim foundIDPosition As Boolean = False
            Dim ColNumOfDescriptionIfFound As Long

            ' Tag 999900's column is tried first, then tag 999901's column. When a tag's column
            ' holds a value in the first data row, the user is offered an extract driven by the
            ' codes in that column. tagID keeps the last value tried, and that value is passed to
            ' the extractor.
            Dim tagID As Long = 999900
            ColNumOfDescriptionIfFound = templateStructure.tagDefinitions.GetTagColumnByID(tagID)

            ' The extract-by-codes offer appears only when the tag column lookup returns a
            ' positive number, meaning the tag is on the sheet.
            If ColNumOfDescriptionIfFound > 0 Then
                Dim CellVal As String = excelHelper.ActiveSheetGetCellTextByRef(templateStructure.WelneNex_DataStartRow, ColNumOfDescriptionIfFound)
                If CellVal <> "" Then
                    If MsgBox("Get records according to the codes listed in column " & excelHelper.FuncGetColumnLetterFromNumber(ColNumOfDescriptionIfFound) & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
                        foundIDPosition = True
                        doAdd = False
                    End If
                End If
            End If

            If foundIDPosition = False Then
                tagID = 999901
                ColNumOfDescriptionIfFound = templateStructure.tagDefinitions.GetTagColumnByID(tagID)
                If ColNumOfDescriptionIfFound > 0 Then
                    Dim CellVal As String = excelHelper.ActiveSheetGetCellTextByRef(templateStructure.WelneNex_DataStartRow, ColNumOfDescriptionIfFound)
                    If CellVal <> "" Then
                        If MsgBox("Get records according to the codes listed in column " & excelHelper.FuncGetColumnLetterFromNumber(ColNumOfDescriptionIfFound) & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
                            foundIDPosition = True
                            doAdd = False
                        End If
                    End If
                End If
            End If


            ' When no code column was accepted, templates that allow filtering go through the ask
            ' dialog. There, "#ADD" turns on add mode and "#CANCEL" aborts. Templates with
            ' TemplateType_NoFilter skip the dialog and force the extract.
            If foundIDPosition = False Then
                If templateStructure.TemplateType_NoFilter = False Then

                    Dim eof As String = templateStructure.RowGetEOFText()

                    If templateStructControl.GetCurrentAlCell() = "XEROACCOUNT" Then
                        NoSQLWhereClause = ""
                    End If

                    Dim res As String = windowManager.ExtractAskAddData(doUpdate, ForceExtractNow, NoSQLWhereClause)
                    If res = "#ADD" Then
                        doAdd = True
                    End If
                    If res = "#CANCEL" Then Exit Sub
                Else
                    ForceExtractNow = True
                End If

            End If
            LastErrorPosition2 = "ButtonExtract stage 3"


            ' The primary-key list is cleared only when neither adding nor updating.
            If (doAdd = False And doUpdate = False) Then
                templateStructure.filterDefinitions.PrimaryKeyListClear()
            End If


            ' The filter line is written before the back end extracts.
            templateStructure.filterDefinitions.WriteFilterLine(False, False)
            LastErrorPosition2 = "ButtonExtract stage 5 lets go"
            Select Case settings.overideAccountsAppID()
                Case "DB"
                    Dim zdatabase As New zTestDatabase
                    zdatabase.ExtractData()
                    zdatabase = Nothing

                Case "0"
                    setLastPos("Extract Static ", "")
                    Dim xero As New xeroTop
                    LastErrorPosition2 = "ButtonExtract stage 5 lets go 2"
                    xero.DoExtractData(tagID, foundIDPosition, doAdd, doUpdate, ForceExtractNow, NoSQLWhereClause)
                    xero = Nothing
                Case "QBO"

                Case Else

            End Select

        Else

            LastErrorPosition2 = "ButtonExtract stage 7"

            ' Transaction templates branch on the upper-cased A1 code, and only under Xero.
            Select Case (settings.overideAccountsAppID())
                Case "0"
                    Select Case UCase(templateStructControl.GetCurrentAlCell)
                        Case "XEROTRANSRECEIPT"

                            LastErrorPosition2 = "ImportHeaderValues THMatchBy"
                            registration.isProVersion("Module: Extras - Import Sales Recipts", True)
                            ' Loads the header values so that tags 23 (match mode), 48 (process
                            ' type) and 51 (auto-allocate) can be read below.
                            transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
                            Dim THMatchBy As String = transHeaderMappings.GetHeaderCellValueByTagID(23)
                            LastErrorPosition2 = "ImportHeaderValues THProcessType"
                            ' This default is replaced by the header value at once. An empty
                            ' header value keeps the Receipts type, the "Receipts" label and the
                            ' existing matcher.
                            Dim THProcessType As String = "R"

                            Dim ImportObjectName As String = "Receipts"

                            THProcessType = transHeaderMappings.GetHeaderCellValueByTagID(48)

                            Dim lastProcessType As xeroReceiptsMatcherClass.ProcessType = xeroReceiptsMatcherClass.ProcessType.Receipts
                            ' Any non-empty value other than "R" means payments. For example, "P"
                            ' selects Payments with the label "Creditor".
                            If THProcessType <> "" Then
                                If THProcessType <> "R" Then
                                    lastProcessType = xeroReceiptsMatcherClass.ProcessType.Payments
                                    ImportObjectName = "Creditor"
                                Else
                                    lastProcessType = xeroReceiptsMatcherClass.ProcessType.Receipts
                                    ImportObjectName = "Debtor"
                                End If
                                ' The matcher is shared between calls. It is dropped when the
                                ' process type changes, so bills fetched for one side are not
                                ' reused for the other.
                                If Not IsNothing(xeroReceiptsMatcher) Then
                                    If lastProcessType <> xeroReceiptsMatcher.lastProcessType Then
                                        xeroReceiptsMatcher = Nothing
                                    End If
                                End If
                            End If
                            ' With THAutoAllocate "2" the prompt reads "Populate sheet with
                            ' Outstanding Debtor Invoices and Allocate Overpayments". With "3" the
                            ' object name is replaced entirely.
                            If THMatchBy = "MANUAL" Then
                                ImportObjectName = "Outstanding " & ImportObjectName & " Invoices"
                                Dim THAutoAllocate As String = transHeaderMappings.GetHeaderCellValueByTagID(51)
                                Dim msg As String = ""
                                If THAutoAllocate = "2" Then msg = " and Allocate Overpayments"
                                If THAutoAllocate = "3" Then ImportObjectName = "only Outstanding Invoices which can be allocated to Overpayments"
                                If MsgBox("Populate sheet with " & ImportObjectName & msg, vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                                    LastErrorPosition2 = "ButtonExtract Get bank account number"

                                    ' The matcher is created on first use. A failed fetch of
                                    ' outstanding bills ends the extract before anything is
                                    ' written to the sheet.
                                    If IsNothing(xeroReceiptsMatcher) Then
                                        xeroReceiptsMatcher = New xeroReceiptsMatcherClass
                                    End If
                                    If xeroReceiptsMatcher.GetOutStandingBills(lastProcessType) = False Then Exit Sub
                                    Dim bl As New xeroImport_TransReceipts
                                    bl.ExtractDateIntoSheet()

                                    bl = Nothing
                                Else

                                    ' If the user declines to populate the sheet, the outstanding
                                    ' list can still be opened for analysis.
                                    If MsgBox("Open " & ImportObjectName & " list for analysis?", vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                                        If IsNothing(xeroReceiptsMatcher) Then
                                            xeroReceiptsMatcher = New xeroReceiptsMatcherClass
                                        End If
                                        If xeroReceiptsMatcher.GetOutStandingBills(lastProcessType) = False Then Exit Sub
                                        xeroReceiptsMatcher.writeAndShowDebtors()
                                    End If
                                End If
                            Else

                                ' Modes other than MANUAL never populate the sheet, but the
                                ' analysis list is still offered.
                                If MsgBox("Extract only works when in MANUAL mode as matching mode is ment for matching of data from external systems.  Open " & ImportObjectName & " list for analysis?", vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                                    If IsNothing(xeroReceiptsMatcher) Then
                                        xeroReceiptsMatcher = New xeroReceiptsMatcherClass
                                    End If

                                    If xeroReceiptsMatcher.GetOutStandingBills(lastProcessType) = False Then Exit Sub
                                    xeroReceiptsMatcher.writeAndShowDebtors()
                                End If
                            End If
                            Exit Sub

                        ' Nominal transaction templates only get an information message.
                        Case "XEROTRANSNOM"
                            MsgBox("Extract not possible on this type of transaction...", MsgBoxStyle.Information, ApplicationName)

                        Case Else
                    End Select


                Case "QBO"


                Case Else
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Double-click handling exists only for Xero. The event's Cancel flag is passed by reference
    ''' to the handler.
    ''' </summary>
    Sub DoDoubleClick(Row As Long, Col As Long, ByVal e As AddinExpress.MSO.ADXExcelSheetBeforeEventArgs)
        Select Case (settings.overideAccountsAppID())
            Case "0"
                DoDoubleClickOnLinesTag(Row, Col, e.Cancel)
        End Select
    End Sub

    ''' <summary>
    ''' Empty cells are ignored. Otherwise the command payload is "row|col||value" with colons
    ''' turned into semicolons. For example, row 5, column 3 holding "A:B" sends "5|3||A;B".
    ''' </summary>
    Sub DoDoubleClickOnLinesTag(Row As Long, Col As Long, ByRef cancel As Boolean)
        Dim CellVal As String = excelHelper.ActiveSheetGetCellTextByRef(Row, Col)
        If CellVal = "" Then
            Exit Sub
        End If
        message.sendCommand("DOUBLEONLINE", Row & "|" & Col & "||" & CellVal.Replace(":", ";"), "", "", "")
    End Sub
    ''' <summary>
    ''' Only tag text containing "^" triggers a cell lookup. Static templates accept rows from the
    ''' data start row down, plus row 2, and switch on the override ID. Other templates accept data
    ''' rows only and switch on AccountsAppID. Example with data starting at row 10: on a static
    ''' template, row 2 is looked up and row 5 is ignored.
    ''' </summary>
    Sub Dolookup(ByRef TagCellTxt As String, ByRef Row As Long, ByRef Col As Long, ByRef NeedToProcessCells As Boolean, ByRef isALookupCell As Boolean)
        If templateStructControl.IsStaticTemplate Then
            If Row >= templateStructure.GetDefaultRowNumberForData Or Row = 2 Then
                ' It is an value setting cell...
                If TagCellTxt <> "" Then
                    If TagCellTxt.Contains("^") Then
                        isALookupCell = True
                        Select Case (settings.overideAccountsAppID())
                            Case "DB"
                                NeedToProcessCells = Lookup.DoLookupOnTags(Row, Col, TagCellTxt)
                            Case "0"
                                NeedToProcessCells = xeroLookup.DoLookupOnTag(Row, Col, TagCellTxt, False, False)
                            Case "QBO"

                        End Select

                    End If
                End If
            End If

        Else
            If Row >= templateStructure.GetDefaultRowNumberForData Then
                If TagCellTxt <> "" Then
                    If TagCellTxt.Contains("^") Then
                        isALookupCell = True
                        Select Case (settings.AccountsAppID)
                            Case "DB"
                                NeedToProcessCells = Lookup.DoLookupOnTags(Row, Col, TagCellTxt)
                            Case "0"
                                NeedToProcessCells = xeroLookup.DoLookupOnTag(Row, Col, TagCellTxt, False, False)
                            Case "QBO"

                        End Select

                    End If
                End If

            Else

                ' For non-static templates, any row above the data runs a header lookup on
                ' transaction templates. In that case isALookupCell is set even when the tag text
                ' is empty.
                If templateStructControl.IsTransactionTemplate() Then
                    isALookupCell = True
                    Select Case (settings.AccountsAppID)
                        Case "DB"
                            NeedToProcessCells = Lookup.DoLookupOnHeader(Row, Col, TagCellTxt)
                        Case "0"
                            NeedToProcessCells = xeroLookup.DoLookupOnHeader(Row, Col, TagCellTxt)
                        Case "QBO"

                    End Select
                End If

                ' The header is flagged as changed for every edit above the data rows, whatever
                ' the template type.
                templateStructControl.ChgSheetHeaderContentsHasChanged()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only Xero fills in the related values. The QBO branch is empty.
    ''' </summary>
    Sub AndFillInOtherValues(Data2 As String, Data1 As String, row As Long, col As Long)
        Select Case (settings.AccountsAppID)
            Case "0"
                xeroLookup.AndFillInOtherValues(Data2, Data1, row, col)
            Case "QBO"
        End Select
    End Sub
    ''' <summary>
    ''' Only Xero processes the whole-line lookup. The QBO branch is empty.
    ''' </summary>
    Sub processLookUpWholeLineViaTimer(Command As String, codeToProcess As String, ByVal row As Long, tagID As Long)
        Select Case (settings.AccountsAppID)
            Case "0"
                xeroLookup.processLookUpWholeLineViaTimer(Command, codeToProcess, row, tagID)
            Case "QBO"
        End Select

    End Sub
    ''' <summary>
    ''' Only Xero can report a demo company. Every other back end returns False.
    ''' </summary>
    Function areWeUsingDemoCompany() As Boolean
        Select Case (settings.AccountsAppID)
            Case "0"
                Return xeroOnLine.curDB.areWeUsingDemoCompany()
            Case Else
                Return False

        End Select
    End Function
    ''' <summary>
    ''' Only Xero builds an example template sheet for the given A1 code.
    ''' </summary>
    Sub createNewSheet(A1Code As String)
        Select Case (settings.AccountsAppID)
            Case "0"
                Dim xero As New xeroCreateExampleTempalate
                xero.MakeNewSheet(A1Code)
                xero = Nothing

            Case Else
        End Select


    End Sub
End Class
