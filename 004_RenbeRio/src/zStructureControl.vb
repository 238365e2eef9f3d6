Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports Microsoft.Office.Interop

Public Class zStructureControl
    ''' <summary>
    ''' While True, the ReadTransHeader methods keep LevelRead between calls, so a header read done
    ''' once during an import, extract or clear is not repeated; LoadStructure sets it for button
    ''' stages and doneJob clears it.
    ''' </summary>
    Private ProcessingATransaction As Boolean = False  'used to control grouping of tags

    'WorkBook is a spreadsheet file,  A worksheet is a page (or tab) within a workbook
    Private NeedToReRead As Boolean = False
    Private IsTransactionData As Boolean = False
    ''' <summary>
    ''' Not read or written in this class; header reload requests go through
    ''' sheetDesignHasChanged_LoadHeaderFlg instead.
    ''' </summary>
    Private sheetHeaderContentsHasChanged As Boolean = False
    ''' <summary>
    ''' Requests a header reload, which ReadTransHeaderStructureIncTagLine or
    ''' ReadTransHeaderStructureAboveTagLine consumes and clears.
    ''' </summary>
    Private sheetDesignHasChanged_LoadHeaderFlg As Boolean = False
    ''' <summary>
    ''' Requests a full tag-structure reload in LoadStructure, which clears it at the end of every
    ''' call that gets that far.
    ''' </summary>
    Private sheetDesignHasChanged_LoadMainFlg As Boolean = False
    ''' <summary>
    ''' When True, testForSettingsSheetAndLoadifNeedBe reloads the settings cache and clears it.
    ''' </summary>
    Private systemSettingsHasChanged As Boolean = False
    Public stopOnFieldErrors As Boolean = True

    ''' <summary>
    ''' Says why LoadStructure was called: the three button stages force a full reload from scratch,
    ''' loadStructureIfNeeedBe reloads only if a change flag is set, and the automatic new-template
    ''' stage always reloads tags but not settings.
    ''' </summary>
    Enum loadTypes
        actionOnImportButton
        actionOnExtractButton
        actionOnClearButton
        loadStructureIfNeeedBe
        loadAfterCreatingNewTemplateAutomatically
    End Enum

    ''' <summary>
    ''' doneJob clears ProcessingATransaction for the three button jobs only; doLookup leaves any
    ''' transaction in progress open.
    ''' </summary>
    Enum doneJobTypes
        actionOnImportButton
        actionOnExtractButton
        actionOnClearButton
        doLookup
    End Enum

    ''' <summary>
    ''' Template type from cell A1 at the last successful tag load; LoadStructure compares it with
    ''' Current_A1CellValue to skip the tag reload.
    ''' </summary>
    Private Last_A1CellValue As String = ""
    Private Last_SheetName As String = ""
    Private Current_A1CellValue As String = ""
    Private dataRow As Long = 0

    Private WorkbookHasChanged As Boolean = False
    Private WorkbookSheetHasChanged As Boolean = False

    ''' <summary>
    ''' Counts ten-second ticks since the last use of the accounts connection; tenSecTick closes the
    ''' database when it reaches 160.
    ''' </summary>
    Private tenSecMinuteCloseCounter As Long = 0

    ''' <summary>
    ''' Highest header read done in the current transaction: 1 above tag line, 2 including tag line,
    ''' 5 above tag line with values, 9 all values. A read runs only if its own level is higher than
    ''' this.
    ''' </summary>
    Private LevelRead As Long = 0
    Public Function getLastA1CellRef() As String
        Return Me.Current_A1CellValue
    End Function
    ''' <summary>
    ''' The parameter is ignored; any workbook switch forces LoadStructure to reload tags and
    ''' settings.
    ''' </summary>
    Public Sub ChgWorkbookHasChanged(ByVal IsWELNENEXsheet As Boolean)
        WorkbookHasChanged = True
    End Sub
    ''' <summary>
    ''' Marks a sheet switch for LoadStructure. On a WelneNex sheet it also drops the cached
    ''' settings so they are read from the new sheet.
    ''' </summary>
    Public Sub ChgSheetHasChanged(ByVal IsWELNENEXsheet As Boolean)
        WorkbookSheetHasChanged = True

        If IsWELNENEXsheet = True Then
            Dim OverideA1Import As String

            sheetSettings.ClearCache()
            a1SheetSettings.ClearCache()

            ' A non-empty XE_INPUT_XML_SERVER setting in A1 shows the file import button; an empty
            ' one hides it.
            OverideA1Import = a1SheetSettings.GetSettingA1(zA1SheetSettings.cellA1Settings.XE_INPUT_XML_SERVER, zA1SheetSettings.a1DataTypes.a1String, False)

            If OverideA1Import <> "" Then
                message.sendCommand("ShowFileImportButton", "", "", "", "")
            Else
                message.sendCommand("HideFileImportButton", "", "", "", "")
            End If

            Dim ColNo As Long = 0
            Dim RowNo As Long = 0

            ' Saves the active cell's row and column as the last known position for this sheet.
            excelHelper.ActiveGetCellAddressRef(RowNo, ColNo)
            LastPositionCol = ColNo
            LastPositionRow = RowNo
        End If
    End Sub

    Public Sub ChgTagHaveBeenInsertOrMoved()
        NeedToReRead = True
    End Sub

    Public Sub ChgSheetHeaderContentsHasChanged()
        'Used by detectChanges to flag something in the header columns above the transaction tags has changed
        sheetDesignHasChanged_LoadHeaderFlg = True
    End Sub

    Public Sub ChgSheetDesignContentsHasChanged()
        'Main code to setup reload of tags.   Main changes to templates set this to True
        sheetDesignHasChanged_LoadHeaderFlg = True
        sheetDesignHasChanged_LoadMainFlg = True

        ' Stored header mappings and both end-of-file column numbers are reset so nothing from the
        ' old layout survives until the next load.
        transHeaderMappings.reset()

        templateStructure.MainColumnEOFNo = 0
        templateStructure.SecondaryColumnEOFNo = 0
    End Sub

    Public Function IsTransactionTemplate() As Boolean
        Return IsTransactionData
    End Function

    Public Function IsStaticTemplate() As Boolean
        Return Not (IsTransactionData)
    End Function


    Public Function GetCurrentAlCell() As String
        ' Unlike getLastA1CellRef, which returns the stored text as it is, this returns it
        ' upper-cased.
        Return UCase(Me.Current_A1CellValue)
    End Function


    ''' <summary>
    ''' Sets whether the sheet holds a transaction template; LoadStructure uses this to choose how
    ''' many rows to load.
    ''' </summary>
    Public Sub SetIsTransaction(ByVal state As Boolean, ByVal _DataRow As Long)
        IsTransactionData = state
        dataRow = _DataRow
    End Sub

    Public Sub SetCellA1(ByVal A1CellValue As String)
        Last_A1CellValue = A1CellValue
    End Sub

    Public Sub SetSettingsHasChanged()
        systemSettingsHasChanged = True
    End Sub

    Public Sub ReadTransHeaderValuesReset()
        LevelRead = 0
    End Sub
    ''' <summary>
    ''' Reads all header values (level 9). Outside a transaction LevelRead is reset first, so every
    ''' call reads again; inside one, only the first call reads and later ones do nothing.
    ''' </summary>
    Public Sub ReadTransHeaderValues()
        If ProcessingATransaction = False Then
            LevelRead = 0
        End If

        If LevelRead < 9 Then
            transHeaderMappings.ActiveSheetLoadHeaderx(True, True, False)
            LevelRead = 9
        End If
    End Sub
    ''' <summary>
    ''' Level 5 read of the header above the tag line, with values. In a transaction it is skipped
    ''' once a level 9 read has run. Example: after ReadTransHeaderValues sets LevelRead to 9, this
    ''' call finds 9 &gt;= 5 and does nothing.
    ''' </summary>
    Public Sub ReadTransHeaderStructureAboveTagLineWithValues()
        If ProcessingATransaction = False Then
            LevelRead = 0
        End If

        If LevelRead < 5 Then
            transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
            LevelRead = 5
        End If
    End Sub

    ''' <summary>
    ''' Reads header structure including the tag line, but only when a design change set the header
    ''' flag. Without the flag LevelRead stays unchanged, so a later higher-level read still runs.
    ''' </summary>
    Public Sub ReadTransHeaderStructureIncTagLine()
        If ProcessingATransaction = False Then
            LevelRead = 0
        End If

        If LevelRead < 2 Then
            If sheetDesignHasChanged_LoadHeaderFlg = True Then
                transHeaderMappings.ActiveSheetLoadHeaderx(False, True, False)
                sheetDesignHasChanged_LoadHeaderFlg = False
                LevelRead = 2
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lowest level read: the header structure above the tag line, again only when the header flag
    ''' is set. It consumes the flag, so a following ReadTransHeaderStructureIncTagLine in the same
    ''' state will not reload.
    ''' </summary>
    Public Sub ReadTransHeaderStructureAboveTagLine()
        If ProcessingATransaction = False Then
            LevelRead = 0
        End If

        If LevelRead < 1 Then
            If sheetDesignHasChanged_LoadHeaderFlg = True Then
                transHeaderMappings.ActiveSheetLoadHeaderx(False, True, True)
                sheetDesignHasChanged_LoadHeaderFlg = False
                LevelRead = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True if no reload was needed or the reload and tag-line read succeeded. It returns
    ''' False if the tag line could not be read, if tags failed to load from the database, or if the
    ''' settings sheet step was cancelled.
    ''' </summary>
    Public Function LoadStructure(ByVal stage As loadTypes) As Boolean
        Dim Success As Boolean = False
        Dim doReloadTagStructure As Boolean = False
        Dim doReLoadFromScratch As Boolean = False
        Dim needToChangeNumberFormate As Boolean = False

        LastErrorPosition2 = "StructureControl.LoadStructure stage 1"

        ' Button stages force a full reload, including number formats and settings, and open a
        ' transaction. The if-needed stage reloads only on a sheet name change, workbook or sheet
        ' change, re-read or design flag, or when TAGONE has no column.
        Select Case stage
            Case loadTypes.actionOnClearButton, loadTypes.actionOnExtractButton, loadTypes.actionOnImportButton
                needToChangeNumberFormate = True
                doReloadTagStructure = True
                doReLoadFromScratch = True
                systemSettingsHasChanged = True
                ProcessingATransaction = True
            Case loadTypes.loadAfterCreatingNewTemplateAutomatically
                doReloadTagStructure = True
            Case loadTypes.loadStructureIfNeeedBe
                Dim SheetName As String = excelHelper.ActiveSheetGetName()

                ' Comparing names also catches a sheet switch that was not reported through
                ' ChgSheetHasChanged.
                If Last_SheetName <> SheetName Then
                    WorkbookSheetHasChanged = True
                    Debug.Print("CrashProb: sheet due to name changed to " & SheetName & " was " & Last_SheetName)
                    Last_SheetName = SheetName
                End If
                If WorkbookHasChanged = True Or WorkbookSheetHasChanged = True Then
                    doReloadTagStructure = True
                    systemSettingsHasChanged = True
                    Debug.Print("CrashProb: sheet due sheet or workbook changed ")
                End If
                If NeedToReRead = True Or sheetDesignHasChanged_LoadMainFlg = True Then
                    doReloadTagStructure = True
                    Debug.Print("CrashProb: sheet due NeedToReRead Or sheetDesignHasChanged_LoadMainFlg ")
                End If
                If doReloadTagStructure = False Then
                    ' A TAGONE column of 0 means no tag structure is loaded, so a reload is forced
                    ' even when no change flag is set.
                    If templateStructure.tagDefinitions.GetTagColumnByID(TagIDs.TAGONE) = 0 Then
                        doReloadTagStructure = True
                        Debug.Print("CrashProb: sheet due TagOneCol ")
                    End If
                End If
        End Select

        If doReloadTagStructure = True Then
            'dont reload information if the workbook/sheet hasnt reallly changed
            LastErrorPosition2 = "StructureControl.LoadStructure stage 2"
            Current_A1CellValue = a1SheetSettings.GetTemplateTypeInCellA1
            Debug.Print("StructureControl:SheetHasChanged tag'" & Current_A1CellValue & "' " & Now())


            LastErrorPosition2 = "StructureControl.LoadStructure stage 3"
            Dim LoadedCurrentStructureOK As Boolean = False

            ' Tags come from the database only when A1's template type differs from the last one
            ' or is empty. Example: "INV" then "INV" skips the load, while "INV" then "JNL"
            ' reloads.
            If Last_A1CellValue <> Current_A1CellValue Or Current_A1CellValue = "" Then
                If templateStructure.loadTagsFromDB(Current_A1CellValue, needToChangeNumberFormate) = "True" Then
                    LoadedCurrentStructureOK = True
                End If
            Else
                LoadedCurrentStructureOK = True
            End If

            If LoadedCurrentStructureOK = True Then
                Select Case stage
                    ' An import loads sheet contents with argument 0 and jumps past the
                    ' transaction/static choice to the settings and tag-line steps.
                    Case loadTypes.actionOnImportButton
                        templateStructure.ActiveSheetContentsLoad(0)
                        GoTo AllCleared
                End Select

                Dim FirstTimeForSheet As Boolean = False

                If IsTransactionData = True Then

                    LastErrorPosition2 = "StructureControl.LoadStructure stage 4"

                    IsTransactionData = True

                    ' Transaction sheets load contents up to the row after the tag row, e.g. tag
                    ' row 8 gives 9, then re-read A1 settings.
                    templateStructure.ActiveSheetContentsLoad(templateStructure.WelneNex_TagRow + 1)
                    a1SheetSettings.ReRead()
                    Debug.Print("StructureControl:Loaded to row " & templateStructure.WelneNex_TagRow + 1 & " " & Now())
                Else

                    LastErrorPosition2 = "StructureControl.LoadStructure stage 5"

                    IsTransactionData = False

                    ' Static templates load a fixed 5 rows.
                    templateStructure.ActiveSheetContentsLoad(5)
                    Debug.Print("StructureControl:Loaded to row " & 5 & " " & Now())

                    FirstTimeForSheet = True
                End If
                doReloadTagStructure = True
AllCleared:
                LastErrorPosition2 = "StructureControl.LoadStructure stage 6"

                ' A cancelled settings setup returns False here before the change flags at the end
                ' are cleared, so the next call tries the reload again.
                If testForSettingsSheetAndLoadifNeedBe() = True Then

                    Dim includeTagLine As Boolean = False

                    Select Case stage
                        ' Only import and extract ask ReadTagLineFromRow to include the tag line.
                        Case loadTypes.actionOnImportButton, loadTypes.actionOnExtractButton
                            includeTagLine = True
                    End Select

                    LastErrorPosition2 = "StructureControl.LoadStructure stage 7"


                    If templateStructure.ReadTagLineFromRow(IsStaticTemplate(), includeTagLine,
                                                            doReLoadFromScratch) = True Then
                        Success = True
                        NeedToReRead = False
                        sheetDesignHasChanged_LoadMainFlg = False
                        Debug.Print("StructureControl:Read Tag line " & templateStructure.GetDefaultRowNumberForTypeName() & " " & Now())
                    End If
                Else
                    Return Success
                End If

            Else
                ' Reached only when loading tags from the database failed.
                Last_A1CellValue = ""
            End If
            LastErrorPosition2 = "StructureControl.LoadStructure stage 8"
            Debug.Print("StructureControl:DONE:" + Tools.timer.getTimeElapsed)
            Tools.timer.start()

            ' After a good load, transaction templates also load the header structure with its tag
            ' line.
            If Success = True Then
                If IsTransactionData = True Then
                    LastErrorPosition2 = "StructureControl.LoadStructure stage 9"
                    transHeaderMappings.ActiveSheetLoadHeaderx(False, True, False)
                End If
            End If
        Else

            Success = True
        End If

        ' Change flags are cleared even when the load failed, so an if-needed call does not retry
        ' until a new change is reported or TAGONE still has no column.
        WorkbookHasChanged = False
        WorkbookSheetHasChanged = False
        NeedToReRead = False
        sheetDesignHasChanged_LoadMainFlg = False
        Return Success
    End Function

    ''' <summary>
    ''' Returns False only when the user cancels settings sheet setup (result 2). A found or newly
    ''' created sheet returns True, and the cache is reloaded only if settings were marked changed.
    ''' </summary>
    Public Function testForSettingsSheetAndLoadifNeedBe() As Boolean
        Dim CreatedNewSettingSheetFlg As Long
        Dim SettingsFound As Boolean = False

        CreatedNewSettingSheetFlg = sheetSettings.testIfSettingSheetExistsAndCreate(False)

        If CreatedNewSettingSheetFlg = 2 Then
            'congif ok cancelled by user

        Else
            'CreatedNewSettingSheetFlg --> 1 = new sheet created or 0 = found
            If systemSettingsHasChanged = True Then
                sheetSettings.CacheLoad()
                systemSettingsHasChanged = False

                Debug.Print("StructureControl:Loaded settings " & Now())
            End If

            SettingsFound = True
        End If
        Return SettingsFound
    End Function

    ''' <summary>
    ''' Runs after each job: releases loaded sheet contents and resets the read level. It always
    ''' returns True.
    ''' </summary>
    Public Function doneJob(ByVal stage As doneJobTypes) As Boolean
        templateStructure.ActiveSheetContentsRelease()
        doneJob = True
        ReadTransHeaderValuesReset()


        Select Case stage
            Case doneJobTypes.actionOnImportButton, doneJobTypes.actionOnExtractButton, doneJobTypes.actionOnClearButton
                ProcessingATransaction = False
        End Select
    End Function

    ''' <summary>
    ''' Returns whether the accounts company for this sheet is open. The override code "#MAIN" means
    ''' the sheet's stored company (A13/A14); any other non-empty override is used as both name and
    ''' code; empty uses the sheet and asks the user if A14 is blank.
    ''' </summary>
    Public Function connectToAccountsIfNeedBe(ByVal OverideCompanyCode As String, Optional ByVal SaveNewCompanySettings As Boolean = False) As Boolean
        connectToAccountsIfNeedBe = False

        ' Any connection attempt counts as activity and restarts the idle close countdown.
        tenSecMinuteCloseCounter = 0

        Tools.logs.debugPrintLine("connectToAccountsIfNeedBe", "Sage Version:" & settings.overideAccountsAppID(), "", "", "", "", "", "", "", "", "", 1024000)

        ' Runs only while no company is open. Each pass picks a company code and then tries to
        ' open it in the inner loop.
        Do Until renbeRio.getCurrentCompanyName() <> "" 'if no company already opened
            Dim CompanyName As String = ""
            Dim OLECode As String = ""
            Tools.logs.debugPrintLine("connectToAccountsIfNeedBe", "connectToAccountsIfNeedBe Stage 1:" & OverideCompanyCode, "", "", "", "", "", "", "", "", "", 1024000)


            If OverideCompanyCode <> "" Then
                If OverideCompanyCode = "#MAIN" Then
                    CompanyName = sheetSettings.GetSettingByRangeNoConversion("A13")
                    OLECode = sheetSettings.GetSettingByRangeNoConversion("A14")
                Else
                    CompanyName = OverideCompanyCode
                    OLECode = OverideCompanyCode
                End If
            Else
                CompanyName = sheetSettings.GetSettingByRangeNoConversion("A13")
                OLECode = sheetSettings.GetSettingByRangeNoConversion("A14")
                If OLECode = "" Then
                    Dim newOLECode As String = ""

                    ' With no stored code the user picks a company, and the choice is saved to A1,
                    ' A13 and A14. SaveNewCompanySettings is forced on so the details are saved
                    ' again after a successful connect.
                    renbeRio.ShowCompanySelection(newOLECode, OLECode, CompanyName, False)  'this will shutdown app if not possible

                    SaveNewCompanySettings = True

                    sheetSettings.SettingSaveToSheet("A1", newOLECode)
                    sheetSettings.SettingSaveToSheet("A13", CompanyName)
                    sheetSettings.SettingSaveToSheet("A14", OLECode)

                End If
            End If

            Dim connectMessage As String = ""

            ' An "#INVALID" reply asks for another company. A non-empty choice becomes the
            ' override and returns to the outer loop; an empty choice retries the same code. Any
            ' other reply returns the OpenDatabase result at once.
            Do
                Tools.logs.debugPrintLine("connectToAccountsIfNeedBe", "connectToAccountsIfNeedBe Stage 2:" & CompanyName, "", "", "", "", "", "", "", "", "", 1024000)
                LastErrorPosition2 = "connectToAccountsIfNeedBe:" & CompanyName

                connectToAccountsIfNeedBe = renbeRio.OpenDatabase(OLECode, connectMessage)


                If SaveNewCompanySettings = True Then
                    'update settings for # defined templates

                    If connectToAccountsIfNeedBe = True Then    'if connected ok do
                        ' After a successful connect, A1 gets the company name, A13 the tenant id
                        ' and A14 the code.
                        sheetSettings.SettingSaveToSheet("A1", xeroOnLine.getCompanyName())
                        sheetSettings.SettingSaveToSheet("A13", xeroOnLine.getTenantId())
                        sheetSettings.SettingSaveToSheet("A14", OLECode)

                    End If
                End If

                If InStr(connectMessage, "#INVALID") > 0 Then
                    Dim selectedCode As String = ""
                    Dim selectedOLECode As String = ""
                    renbeRio.ShowCompanySelection(selectedCode, selectedOLECode, CompanyName, False)
                    sheetSettings.SettingSaveToSheet("A1", selectedCode)
                    sheetSettings.SettingSaveToSheet("A13", CompanyName)
                    sheetSettings.SettingSaveToSheet("A14", selectedOLECode)
                    If selectedCode <> "" Then
                        OverideCompanyCode = selectedOLECode
                        Exit Do
                    End If
                Else
                    Exit Function
                End If

            Loop
        Loop

        'CODE below only execute if an existing company already open.   Other wise exit above
        Dim OLECode2 As String = ""
        Dim connectMessage2 As String = ""
        ' With a company already open, an override reopens the requested company and returns;
        ' "#MAIN" takes its code from A14.
        If OverideCompanyCode <> "" Then
            If OverideCompanyCode = "#MAIN" Then
                OLECode2 = sheetSettings.GetSettingByRangeNoConversion("A14")
                LastErrorPosition2 = "connectToAccountsIfNeedBe:" & OLECode2
                connectToAccountsIfNeedBe = renbeRio.OpenDatabase(OLECode2, connectMessage2)
            Else
                LastErrorPosition2 = "connectToAccountsIfNeedBe:" & OverideCompanyCode
                connectToAccountsIfNeedBe = renbeRio.OpenDatabase(OverideCompanyCode, connectMessage2)
            End If
            Exit Function
        End If

        OLECode2 = sheetSettings.GetSettingByRangeNoConversion("A14")

        ' Without an override, the sheet's A14 code is compared with the open company. A different
        ' code reopens it; the same code is only checked as still connected, and a failed check
        ' warns the user and returns False.
        If OLECode2 <> renbeRio.getCurrentCompanyOLECode() Then
            'if selected company is not as seleted.
            connectToAccountsIfNeedBe = renbeRio.OpenDatabase(OLECode2, connectMessage2)
        Else
            If renbeRio.OpenDatabaseValidateStillConnected(OLECode2) = True Then
                connectToAccountsIfNeedBe = True
            Else
                MsgBox("The company assigned to the sheet is no longer valid." + vbCrLf + vbCrLf +
                       "Press [Setup] on the WelneNex toolbar and connect to a valid Xero Company.  ",
                       MsgBoxStyle.Critical, ApplicationName)
                connectToAccountsIfNeedBe = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Row value first: a non-empty code in the given row wins. Otherwise, for transaction
    ''' templates, the header cell tagged MultiCompanyCode is read and upper-cased, and blank
    ''' becomes "#MAIN". Static templates or no tagged header cell return "".
    ''' </summary>
    Public Function GetMultiCompanyCode(Optional ByVal currectRow As Long = 0) As String
        LastErrorPosition2 = "GetMultiCompanyCode stage 1"
        GetMultiCompanyCode = ""


        If currectRow > 0 Then
            Dim MultiCompanyCode As String = ""

            MultiCompanyCode = GetMultiCompanyCodeFromRow(currectRow, False)

            If MultiCompanyCode <> "" Then
                GetMultiCompanyCode = MultiCompanyCode
                Exit Function
            End If

        End If

        If templateStructControl.IsTransactionTemplate Then
            ' Loads the header structure if no header cells are mapped yet, so the tag lookup
            ' below has something to search.
            If transHeaderMappings.headerCells.Count = 0 Then
                templateStructControl.ReadTransHeaderStructureIncTagLine()
            End If
            Dim CellRef As String = ""

            CellRef = transHeaderMappings.GetHeaderCellRefByTagID(TagIDs.MultiCompanyCode)

            If CellRef <> "" Then 'tag type msMarker
                GetMultiCompanyCode = UCase(excelHelper.ActiveSheetGetCellTextByRange(CellRef))
                Tools.Text.ExtractCodeIfNeedBe(GetMultiCompanyCode, ",")
                If GetMultiCompanyCode = "" Then
                    GetMultiCompanyCode = "#MAIN"
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads the MultiCompanyCode tag column in the given row. A tag that is missing or has no
    ''' column returns "".
    ''' </summary>
    Public Function GetMultiCompanyCodeFromRow(ByVal currectRow As Long,
                                                Optional ByVal calledFromOverideHeader As Boolean = False) As String


        GetMultiCompanyCodeFromRow = ""


        Dim Tag As zTag = templateStructure.tagDefinitions.GetTagByID(TagIDs.MultiCompanyCode)

        If IsNothing(Tag) = False Then
            If Tag.ExcelColumnNo > 0 Then
                Dim CompanyCode As String = excelHelper.ActiveSheetGetCellTextByRef(currectRow,
                                                                                    Tag.ExcelColumnNo)
                If CompanyCode <> "" Then
                    Tools.Text.ExtractCodeIfNeedBe(CompanyCode, ",")
                    ' For header override calls, records the cell that gave the code, e.g. column
                    ' D and row 12 give "D12".
                    If calledFromOverideHeader = True Then
                        transHeaderMappings.LastCellRef = Tag.ExcelColumnLetter _
                                                          & currectRow
                    End If
                    GetMultiCompanyCodeFromRow = CompanyCode

                Else
                    ' Header override callers get "" for a blank cell and no search above.
                    If calledFromOverideHeader = True Then
                        GetMultiCompanyCodeFromRow = ""
                    Else
                        'interal test incase tag is on structure above current row
                        Dim MaxRowFoundAtRow As Long = 0  'this output not used

                        ' A blank cell is filled from the nearest value above in the same column,
                        ' searching no higher than the data start row.
                        excelHelper.ActiveSheetGetValueFromColumnAndLookAboveAndReturnRow(
                            Tag.ExcelColumnNo, CompanyCode, currectRow,
                            templateStructure.WelneNex_DataStartRow, MaxRowFoundAtRow, True)
                        Tools.Text.ExtractCodeIfNeedBe(CompanyCode, ",")
                        If calledFromOverideHeader = True Then
                            transHeaderMappings.LastCellRef = Tag.ExcelColumnLetter _
                                                              & MaxRowFoundAtRow
                        End If

                        GetMultiCompanyCodeFromRow = CompanyCode
                    End If
                End If
            End If
        End If


    End Function


    ''' <summary>
    ''' Called every ten seconds. The database is closed once, when the counter equals 160 (1600
    ''' seconds) with no reset from oneMinTock or connectToAccountsIfNeedBe; further ticks do not
    ''' close it again.
    ''' </summary>
    Public Sub tenSecTick()
        tenSecMinuteCloseCounter += 1
        renbeRio.tenSecMinTick()
        If tenSecMinuteCloseCounter = 160 Then
            renbeRio.CloseDatabase()
        End If
    End Sub

    Public Sub oneMinTock()
        tenSecMinuteCloseCounter = 0  'reset 10 min timer every time, excel thread pings ussage
    End Sub

    ''' <summary>
    ''' Returns the address of the last hyperlink in the active sheet's Hyperlinks collection, or
    ''' stops early if no tag row is loaded. When called from open and a link exists, it offers to
    ''' open the link in a browser.
    ''' </summary>
    Public Function scanForHelpWebPage(ByVal calledFromOpen As Boolean) As String
        ' Any COM error continues on the next line, so a failed hyperlink read leaves the address
        ' found so far.
        On Error Resume Next
        scanForHelpWebPage = ""

        If templateStructure.WelneNex_TagRow = 0 Then
            Exit Function
        End If
        Dim HyperLinkToUse As String = ""

        LastErrorPosition2 = "DoesCellHaveComment "

        Dim odeApp As Object = excelHelper.Excel
        Dim myXLWorkSheet As Excel.Worksheet = odeApp.ActiveWindow.ActiveSheet

        ' The range's Worksheet property gives the whole sheet, so hyperlinks are taken from the
        ' full sheet, not only A1 to column Z.
        Dim odeSheet2 As Object = myXLWorkSheet.Range("A1" & ":z" & templateStructure.WelneNex_TagRow).Worksheet

        Dim hyper As Excel.Hyperlink = Nothing
        Dim hyperLinkColCount As Long = 0
        Dim hyperLinkRowCount As Long = 0

        For Each hyper In odeSheet2.Hyperlinks
            HyperLinkToUse = hyper.Address()
        Next
        ' Releases the COM references made here so Excel objects are not held after the scan.
        Runtime.InteropServices.Marshal.ReleaseComObject(odeSheet2)

        If IsNothing(hyper) = False Then

            Runtime.InteropServices.Marshal.ReleaseComObject(hyper)
        End If

        odeApp = Nothing
        Runtime.InteropServices.Marshal.ReleaseComObject(myXLWorkSheet)

        If calledFromOpen = True Then
            If HyperLinkToUse <> "" Then
                Dim msgString = "Would you like to see the on-line help/blog page, many include demo videos, for this example?" & vbCrLf & vbCrLf

                If calledFromOpen = True Then
                    msgString += "If not you can access it at any time by pressing [Help] button on the WelneNex toolbar."
                Else
                    msgString += "Press [NO] to view associated help topics and other WelneNex examples."
                End If


                If MsgBox(msgString, vbQuestion + vbYesNo, "WelneNex Help") = vbYes Then
                    Tools.Internet.OpenURLInBrowser(HyperLinkToUse)
                End If
            End If
        End If
        scanForHelpWebPage = HyperLinkToUse
    End Function


End Class
