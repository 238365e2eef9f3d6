Imports GenericParsing
Imports System.IO
Imports TelviVex
Public Class zMultiPost
    ''' <summary>
    ''' Holds the parsed company dictionaries, the current company and the rows posted for it.
    ''' import_Start replaces it with a fresh instance, so each run starts with empty lists.
    ''' </summary>
    Private multi As New zMultiPost2

    ''' <summary>
    ''' Created only in import_StartSetTableName while multi-posting is active, and set to Nothing
    ''' once the summary is shown. import_EndImportLoop writes rows into it without checking, so the
    ''' table must have been started first.
    ''' </summary>
    Private html As HTMLSummary
    ''' <summary>
    ''' Only the length is compared, so an edit to A4 that keeps the same number of characters is
    ''' not reported as a change.
    ''' </summary>
    Private LastcompanyListLength As Long = 0
    ''' <summary>
    ''' Set to 1 by import_init and raised only after a company finishes without errors. The abort
    ''' code is saved only when this is above 1, so an error on the first company of a run stores no
    ''' resume point.
    ''' </summary>
    Private companyCount As Long = 0
    ''' <summary>
    ''' Cleared only when the user accepts a resume in import_Start; import_showDefaultsWindows
    ''' reports it.
    ''' </summary>
    Private showDefaultsWindowsFlg As Boolean = True

    Public Sub ResetAllCache()
        multi.ResetAllCache()
    End Sub
    ''' <summary>
    ''' Puts the run state back to a single-company import with the defaults window shown;
    ''' import_Start may then switch multi-posting on.
    ''' </summary>
    Public Sub import_init()

        multi.multiplePostActive = False
        companyCount = 1
        showDefaultsWindowsFlg = True
    End Sub
    Public Function import_Start() As Boolean
        LastErrorPosition2 = "multiPost : startImport Stage 1"


        LastErrorPosition2 = "multiPost : startImport Stage 2 "
        multi = New zMultiPost2
        ' A4 holds the company codes list, A5 the comma list of codes to update, and A13 the main
        ' company path; all three go to readAndValidateSettings.
        Dim companyList As String = sheetSettings.GetSettingByRangeWithConversion("A4", False)
        Dim companyPostList As String = Trim(sheetSettings.GetSettingByRangeWithConversion("A5", False))
        Dim mainCompanyPath As String = sheetSettings.GetSettingByRangeWithConversion("A13", False)
        Dim NoCompaniesInList As Long = 0
        Dim mainCompanyOLECode As String = ""
        Dim mainCompanyName As String = ""
        Dim ok As Boolean
        ' Fills multi.compList and multi.compPostList, which switchToNextCompany walks below. On
        ' errors it shows its own message and notepad file before returning False.
        ok = multi.readAndValidateSettings(companyList, companyPostList, mainCompanyPath, mainCompanyOLECode, mainCompanyName, NoCompaniesInList)

        ' A non-empty A1 setting 52 is the code written by saveAbortCode when an earlier
        ' multi-company run stopped. import_End clears it.
        Dim lastAbortCompCode As String = a1SheetSettings.GetSettingA1(52, zA1SheetSettings.a1DataTypes.a1String, False)
        If lastAbortCompCode <> "" Then
            If MsgBox("Last import was aborted at company " & lastAbortCompCode & vbNewLine & vbNewLine & "Do you wish To start from where you left off?", vbQuestion + vbYesNo, ApplicationName) = vbYes Then
                showDefaultsWindowsFlg = False
            Else
                ' Declining clears only the local copy, so switchToNextCompany starts from the
                ' first company in the update list. The stored setting stays until import_End
                ' clears it.
                lastAbortCompCode = ""
            End If
        End If


        If ok Then
            LastErrorPosition2 = "multiPost : startImport Stage 3 "
            ' When A5 is empty, multiplePostActive stays False, the other import_ hooks then
            ' behave as a single-company import, and the method still returns True.
            If companyPostList <> "" Then  'minimum settings needed, else ignore multiPost
                If registration.isProVersion("Use multi-company update", True) Then
                    multi.multiplePostActive = True
                    ' Starts at the aborted company if its code is in the update list; with an
                    ' empty code it starts at the first company of the list.
                    multi.switchToNextCompany(lastAbortCompCode)
                Else
                    ' Without Pro, multiplePostActive stays False and the run goes on as a
                    ' single-company import.
                    MsgBox("You need Pro version to update Multi-companies.  Only first comnpany will be updated.", vbCritical, ApplicationName)
                End If
            End If
            Return True
        Else
            MsgBox("Settings were INVALID.", vbCritical, ApplicationName)
            Return False
        End If

    End Function

    Public Function import_showDefaultsWindows() As Boolean
        Return showDefaultsWindowsFlg
    End Function
    ''' <summary>
    ''' Builds the summary table only for multi-posting: column 1 (company) is left-aligned and the
    ''' count columns are right-aligned.
    ''' </summary>
    Public Function import_StartSetTableName(TableName As String) As Boolean
        If multi.multiplePostActive Then

            html = New HTMLSummary
            html.SetAllColsRIGHT()
            html.colAlignmentHeading(1) = "L"
            html.colAlignmentRow(1) = "L"
            html.SetAllHeadingsBOLD()
            html.StartSummary()
            html.AppendLine("Summary of Multi-Company Importing into " & TableName & ":<br>")
            html.TableStart()
            html.TableHeader("Company", "Add", "Update", "Delete", "", "", "", "", "", "")
        End If

        Return True
    End Function
    ''' <summary>
    ''' Example: the first call with a 40-character list returns True because the stored length
    ''' starts at 0; a second call with 40 characters returns False. An empty list on the first call
    ''' returns False.
    ''' </summary>
    Public Function HasA4_CompanyListChanged() As Boolean
        Dim companyList As String = sheetSettings.GetSettingByRangeWithConversion("A4", False)
        If Len(companyList) <> LastcompanyListLength Then
            LastcompanyListLength = Len(companyList)
            Return True
        End If
        Return False
    End Function

    Public Function isMultiCompanyListEnabled() As Boolean
        Dim companyList As String = Trim(sheetSettings.GetSettingByRangeWithConversion("A4", False))
        Return companyList <> ""
    End Function
    Public Function import_BeginImportLoop() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Called after each company's rows are processed. It returns True when the next company is
    ''' open and the caller should loop again with the counters zeroed. It returns False when the
    ''' run is over or stopped, after the summary has been shown. Errors end the run at
    ''' SHOW_SUMMARY. A clean company moves on through OPEN_NEXT_COMPANY, or goes to the summary
    ''' when no company is left.
    ''' </summary>
    Public Function import_EndImportLoop(TableName As String, ByRef Count_Add As Long, ByRef Count_Update As Long, ByRef Count_Delete As Long, ByRef Count_Error As Long, ByRef multiPostShowedSummary As Boolean) As Boolean
        If multi.multiplePostActive Then
            LastErrorPosition2 = "import_EndImportLoop : startImport Stage 1 "
            ' The row is added before switching companies, so it always describes the company
            ' whose counts were just passed in.
            html.TableRow(multi.currentCodeBeingProcessed.Code & " <small>" & multi.currentCodeBeingProcessed.Name & "</small>", Count_Add, Count_Update, Count_Delete, "", "", "", "", "", "", False)
            Dim error_txt As String = ""
            If Count_Error > 0 Then
                error_txt = "<h3>Errors</h3><strong>Stopped due to errors, see column " & excelHelper.FuncGetColumnLetterFromNumber(templateStructure.MainColumnCRCNo) & "</strong><br>"
                ' Example: an error on the second company (companyCount 2) stores that company's
                ' code, so the next import_Start offers to resume there.
                If companyCount > 1 Then
                    multi.saveAbortCode()  'stopped in middle of mulitpleCompany import
                    error_txt &= "Will optionally start again from company " & multi.currentCodeBeingProcessed.Code & " " & multi.currentCodeBeingProcessed.Name
                End If
            Else
                companyCount += 1
                ' False means the last company in the update list has just finished, so control
                ' falls through to the summary.
                If multi.switchToNextCompany() Then
                    GoTo OPEN_NEXT_COMPANY
                End If
                'it is complete
                LastErrorPosition2 = "import_EndImportLoop : startImport Stage 2"
            End If

SHOW_SUMMARY:
            html.TableEnd()
            html.AddHTML(error_txt)
            html.EndSummary()
            Dim opts As New zWindowManager.SummaryDisplayOptionsClass
            opts.HideCancelALLBut = True
            opts.hideCancelAndAgainTick = True
            windowManager.frmSummaryDisplay(templateStructControl.GetCurrentAlCell, True, "Multi-Company Importing : " & TableName, html.GetText, opts)
            ' After this, a new multi-company run needs import_StartSetTableName again to rebuild
            ' the table.
            html = Nothing
            multiPostShowedSummary = True
            Return False

OPEN_NEXT_COMPANY:
            ' Clears the pending marks on the rows posted for the previous company, so the same
            ' rows are posted again into the next company.
            resetSheetCRCvalues()
            'if return false then just error posting at summary
            Dim errorTxt As String = ""
            ' On failure the company's code is kept as the resume point and the run ends with the
            ' error in the summary.
            If Not renbeRio.OpenDatabase(multi.currentCodeBeingProcessed.Code, errorTxt) Then
                multi.saveAbortCode()
                error_txt = "<h3>Errors</h3><strong>Failed to open company " & multi.currentCodeBeingProcessed.Code & " '" & multi.currentCodeBeingProcessed.PATH & "' please resolve issue by checking the Sage 50 company works OK, and using the [Validate] button on the 'Multi Post' tab of settings.<br><br>Error:" & errorTxt & "</strong>"
                GoTo SHOW_SUMMARY
            End If
            templateStructure.RowCurrentSetDefaultForImport()
            ' The counters are ByRef and per company, so they are zeroed before the caller runs
            ' the loop for the new company.
            Count_Add = 0
            Count_Update = 0
            Count_Delete = 0
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Both texts begin by closing a bold tag and add a hint showing which setup tab changes the
    ''' list.
    ''' </summary>
    Public Function getListOfCompaniesUpdateTxt() As String
        If multi.multiplePostActive Then
            Return multi.listOfCompaniesToUpdateTxt & "</b><br>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<small>(Changed in [Setup] window, 'Multi Post' tab)</small><br>"
        Else
            Return renbeRio.getCurrentCompanyName() & "</b><br>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<small>(Changed in [Setup] window, 'General' tab)</small><br>"
        End If
    End Function

    Public Function resetSheetCRCvalues()
        Return multi.resetSheetCRCvalues()
    End Function

    ''' <summary>
    ''' The three lists are filled in step, so the same index in each belongs to the same company.
    ''' readAndValidateSettings starts with ResetAllCache, so calling this also wipes multi's
    ''' current company and pending rows.
    ''' </summary>
    Public Function PopulateMultiCompanyList(ByVal CompanyList_OLEcode As ArrayList, ByVal CompanyList_Name As ArrayList, ByVal CompanyList_Path As ArrayList) As Boolean

        LastErrorPosition2 = "multiPost: PopulateMultiCompanyList Stage 1"
        Dim companyList As String = sheetSettings.GetSettingByRangeWithConversion("A4", False)
        Dim companyPostList As String = Trim(sheetSettings.GetSettingByRangeWithConversion("A5", False))
        Dim mainCompanyPath As String = sheetSettings.GetSettingByRangeWithConversion("A13", False)
        Dim NoCompaniesInList As Long = 0
        Dim mainCompanyOLECode As String = ""
        Dim mainCompanyName As String = ""
        Dim ok As Boolean
        ok = multi.readAndValidateSettings(companyList, companyPostList, mainCompanyPath, mainCompanyOLECode, mainCompanyName, NoCompaniesInList)

        If ok Then
            LastErrorPosition2 = "multiPost: PopulateMultiCompanyList Stage 2"
            For Each comp As KeyValuePair(Of String, zMultiPost2.Sage50MultiCompany) In multi.compList
                LastErrorPosition2 = "multiPost: PopulateMultiCompanyList Stage 3 " & comp.Value.Code
                CompanyList_Name.Add(comp.Value.Name)
                CompanyList_Path.Add(comp.Value.PATH)
                CompanyList_OLEcode.Add(comp.Value.Code)
            Next

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The row is recorded only during multi-posting, so resetSheetCRCvalues can clear its pending
    ''' mark before the next company posts it.
    ''' </summary>
    Public Function import_RowOK(row As Long)
        If multi.multiplePostActive Then
            multi.rowImportList.Add(row)
        End If
    End Function

    ''' <summary>
    ''' Clearing the abort code means a run that reaches here is not offered for resume. The
    ''' selected cell is put back after the caches are emptied.
    ''' </summary>
    Public Function import_End()
        Dim cell As String = excelHelper.ActiveGetCellAddress()
        multi.saveAbortCodeReset()
        ResetAllCache()
        excelHelper.ActiveSheetSelectCellRange(cell)
        Return True
    End Function

    ''' <summary>
    ''' Clears the pending marks first, then stores the current company as the resume point, so a
    ''' later resume reposts that company's rows.
    ''' </summary>
    Public Sub import_HadAnErrorAbort()
        If multi.multiplePostActive Then
            resetSheetCRCvalues()
            multi.saveAbortCode()
            ResetAllCache()
        End If
    End Sub
    '===========================================================================================================================================================================================================================
    '================= SETUP


    Public Function setupValidate(txtA4 As String, txtA5 As String, ByRef txtA13 As String, ByRef txtA14 As String, ByRef txtA1 As String)
        ' Validates the setup boxes' text instead of the sheet cells. Through ByRef, txtA13,
        ' txtA14 and txtA1 receive the path, code and name of the first company in the update
        ' list. This also resets multi's caches.
        Try
            Dim NoCompaniesInList As Long = 0
            Return multi.readAndValidateSettings(txtA4, txtA5, txtA13, txtA14, txtA1, NoCompaniesInList)
        Catch ex As Exception
            templateStructure.displayAndSendError(ex, "SETUP", Err.Number)
        End Try

    End Function
    ''' <summary>
    ''' Writes companyList.txt with every connected Xero tenant in the line format read from A4,
    ''' plus a comma list of all codes for A5, then opens the file.
    ''' </summary>
    Public Sub setupListAllPaths()
        Try
            LastErrorPosition2 = "setupListAllPaths : Stage 1 "

            Dim docStr As String = "PLEASE use the help button to explain these functions" & vbNewLine
            docStr &= "The following, comma seperated list, should be pasted into the setup window 'Company Codes List'.  You can:" & vbNewLine
            docStr &= "     Edit the CompanyCode (Max 6 chars)." & vbNewLine
            docStr &= "     Edit the CompanyName." & vbNewLine
            docStr &= "     Remove lines." & vbNewLine
            docStr &= "The CompanyID must be a valid Xero company." & vbNewLine
            docStr &= vbNewLine
            docStr &= "These settings are stored in the Workbook.  Tip:Use Ctrl+A (Select All),Ctrl+C (Copy) and Ctrl+V (Paste) to put in WelneNex Settings window" & vbNewLine
            docStr &= vbNewLine
            docStr &= "Format:" & vbNewLine
            docStr &= "CompanyCode,CompanyName,CompanyID + NewLine" & vbNewLine
            docStr &= "================================= Company Codes List START ===============================================" & vbNewLine

            Dim listOfCodes As String = ""
            Try
                ' Failures while fetching the tenant list are reported, and the file is still
                ' written with the instructions and no company sections.
                If renbeRio.GetCompanyList(True, True) Then

                    Dim globalAccountsAppID As Object = settings.overideAccountsAppID()
                    ' Tenants are listed only when the override app ID is "0"; otherwise the code
                    ' sections are written empty.
                    If globalAccountsAppID = "0" Then
                        For Each jsonXeroComp As xeroConnectionClass.jsonClassTennent In xeroOnLine.xeroConnection.jsonDataTennentList
                            With jsonXeroComp
                                docStr &= .OLECode & "," & .tenantName & "," & .tenantId & vbNewLine
                                ' The trailing comma is harmless because readAndValidateSettings
                                ' splits A5 with RemoveEmptyEntries.
                                listOfCodes &= .OLECode & ","
                            End With
                        Next

                    End If

                    docStr &= "================================= Company Codes List END ===============================================" & vbNewLine

                    docStr &= "The following can be edited and pasted into the 'Companies to Update List'" & vbNewLine
                    docStr &= "================================= Companies to Update List START ===============================================" & vbNewLine

                    docStr &= listOfCodes & vbNewLine

                    docStr &= "================================= Companies to Update List END ===============================================" & vbNewLine

                End If
            Catch ex As Exception
                templateStructure.displayAndSendError(ex, "SETUP", Err.Number)
            End Try
            LastErrorPosition2 = "setupListAllPaths : Stage 2 "

            Dim filename As String = settings.LocalWokingDirectory & "\companyList.txt"

            Tools.file.WriteTextToFile(filename, docStr, -1, -1)
            Tools.file.OpenDocument(filename)
        Catch ex As Exception
            templateStructure.displayAndSendError(ex, "SETUP", Err.Number)

        End Try
    End Sub

End Class
