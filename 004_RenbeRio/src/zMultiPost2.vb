Imports TelviVex
Public Class zMultiPost2

    ''' <summary>
    ''' Set by zMultiPost; ResetAllCache leaves it unchanged.
    ''' </summary>
    Public multiplePostActive As Boolean = False
    ''' <summary>
    ''' Every known company, keyed by trimmed code, taken from the A4 lines or from the tenant list
    ''' when A4 is empty.
    ''' </summary>
    Public compList As New Dictionary(Of String, Sage50MultiCompany)
    ''' <summary>
    ''' Only the companies named in A5, added in A5 order and walked in enumeration order by
    ''' switchToNextCompany.
    ''' </summary>
    Public compPostList As New Dictionary(Of String, Sage50MultiCompany)

    ''' <summary>
    ''' Rows posted for the current company only. resetSheetCRCvalues empties it after clearing
    ''' their marks.
    ''' </summary>
    Public rowImportList As New ArrayList  'ROW's to import
    Public listOfCompaniesToUpdateTxt As String = ""

    ''' <summary>
    ''' Nothing until switchToNextCompany first picks a company; ResetAllCache sets it back to
    ''' Nothing.
    ''' </summary>
    Public currentCodeBeingProcessed As Sage50MultiCompany


    ''' <summary>
    ''' Writes the current code to A1 setting 52 and saves it immediately, so import_Start can offer
    ''' a resume on the next run.
    ''' </summary>
    Public Sub saveAbortCode()
        a1SheetSettings.SetSettingA1(52, currentCodeBeingProcessed.Code, zA1SheetSettings.a1DataTypes.a1String, False)
        a1SheetSettings.Save()
    End Sub
    Public Sub saveAbortCodeReset()
        a1SheetSettings.SetSettingA1(52, "", zA1SheetSettings.a1DataTypes.a1String, False)
        a1SheetSettings.Save()
    End Sub


    Public Sub ResetAllCache()
        rowImportList.Clear()
        compList.Clear()
        compPostList.Clear()
        currentCodeBeingProcessed = Nothing
        listOfCompaniesToUpdateTxt = ""
    End Sub

    ''' <summary>
    ''' Only cells whose CRC text starts with "_" are cleared. Example: "_a1" becomes empty while
    ''' "9f3" is kept. The row list is emptied in every case.
    ''' </summary>
    Public Function resetSheetCRCvalues()
        LastErrorPosition2 = "multiPost2 : resetSheetCRCvalues "
        For Each row As Long In rowImportList
            Dim txt As String = excelHelper.ActiveSheetGetCellTextByRef(row, templateStructure.MainColumnCRCNo)
            If Left(txt, 1) = "_" Then    'only if set to PENDING, do we clear for re-posting
                excelHelper.ActiveSheetSetCellTextRef(row, templateStructure.MainColumnCRCNo, "")
            End If
        Next
        rowImportList.Clear()
    End Function

    ''' <summary>
    ''' Returns True when currentCodeBeingProcessed now holds a company. On the first call with an
    ''' aborted code, it jumps to the matching update entry. On the first call without one, it takes
    ''' the first entry. Later calls scan for the current code and take the entry after it. Example:
    ''' with A, B, C and current B it picks C; with current C the loop ends, it returns False, and C
    ''' stays current.
    ''' </summary>
    Public Function switchToNextCompany(Optional LastAbortedCompanyCode As String = "") As Boolean
        Dim resetNow As Boolean = False
        switchToNextCompany = False

        If IsNothing(currentCodeBeingProcessed) Then
            If LastAbortedCompanyCode <> "" Then
                For Each compPostCode As KeyValuePair(Of String, Sage50MultiCompany) In compPostList
                    If LastAbortedCompanyCode = compPostCode.Key Then
                        currentCodeBeingProcessed = compPostCode.Value
                        switchToNextCompany = True
                        GoTo GOT_NEXT_SAGE_50_COMPANY
                    End If
                Next
                ' Aborted code not in the update list: start from the first entry.
                resetNow = True
            Else
                ' resetNow True makes the loop below take the very first entry.
                resetNow = True
            End If
        End If

        For Each compPostCode As KeyValuePair(Of String, Sage50MultiCompany) In compPostList   'loops thru companies we NEED to update
            If resetNow Then
                currentCodeBeingProcessed = compPostCode.Value
                switchToNextCompany = True
                GoTo GOT_NEXT_SAGE_50_COMPANY   'now first company in list is reset. and we return true

            End If
            ' Marks the match so the next iteration takes the following company.
            If currentCodeBeingProcessed.Code = compPostCode.Key Then  'find match in comapny list
                resetNow = True
            End If
        Next


GOT_NEXT_SAGE_50_COMPANY:

    End Function

    ''' <summary>
    ''' Builds compList from the A4 text, or from the Xero tenant list when A4 is empty. It then
    ''' builds compPostList from the A5 codes. Problems are collected in txt rather than stopping
    ''' early. Any problem writes companyListErrors.txt, opens it and returns False.
    ''' </summary>
    Public Function readAndValidateSettings(ByVal companyList As String, ByVal companyPostList As String, ByRef mainCompanyPath As String, ByRef mainCompanyOLECode As String, ByRef mainCompanyName As String, ByRef NoCompaniesInList As Long) As Boolean

        LastErrorPosition2 = "multiPost2 : readAndValidateSettings Stage 1"

        Dim txt As String = ""
        Dim txtComp As String = ","
        Dim txtCompListTxt As String = ""
        Dim rowCount As Long = 0
        Dim rowCompPostCount As Long = 0
        NoCompaniesInList = 0
        companyList = Trim(companyList)
        If IsNothing(companyList) Then companyList = ""
        ' Clears both dictionaries and the current company before refilling, so nothing from an
        ' earlier read survives.
        ResetAllCache()

        ' With no list in A4, every tenant becomes a company with its OLE code as key; repeated
        ' codes are skipped without an error.
        If companyList = "" Then
            If renbeRio.GetCompanyList(True, True) Then

                Dim globalAccountsAppID As Object = settings.overideAccountsAppID()
                If globalAccountsAppID = "0" Then
                    For Each jsonXeroComp As xeroConnectionClass.jsonClassTennent In xeroOnLine.xeroConnection.jsonDataTennentList
                        With jsonXeroComp
                            Dim compList_ As New Sage50MultiCompany
                            With compList_
                                .Code = jsonXeroComp.OLECode
                                .Name = jsonXeroComp.tenantName
                                .PATH = jsonXeroComp.tenantId
                                txtComp &= .Code & ","
                            End With
                            If Not compList.ContainsKey(jsonXeroComp.OLECode) Then
                                compList.Add(jsonXeroComp.OLECode, compList_)
                                NoCompaniesInList += 1
                            End If
                            txtCompListTxt &= jsonXeroComp.OLECode & "," & jsonXeroComp.tenantName & "," & jsonXeroComp.tenantId & vbNewLine

                        End With
                    Next

                End If
            End If
        Else
            ' One company per line, with blank lines dropped. Example: "ABC,Main Ltd,123" gives
            ' Code "ABC", Name "Main Ltd", PATH "123".
            Dim lines As String() = companyList.Split(New String() {vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
            txtCompListTxt = companyList
            For Each line As String In lines
                rowCount += 1
                LastErrorPosition2 = "multiPost2 : readAndValidateSettings Stage 2 " & line

                ' Empty fields are dropped, so "ABC,,123" yields only two fields and "123" is read
                ' as the Name, leaving PATH blank.
                Dim fields As String() = line.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                ' Pads to three elements so a short line is reported as blank fields. The padded
                ' entries are Nothing, and Len of Nothing is 0.
                If fields.Length < 3 Then ReDim Preserve fields(2)
                ' The length check uses the untrimmed field, so surrounding spaces count toward
                ' the 6-character limit.
                If Len(fields(0)) > 6 Then
                    txt &= "line " & rowCount & " Company Code is longer than 6 chars" & vbNewLine
                End If
                If Len(fields(0)) = 0 Then
                    txt &= "line " & rowCount & " Company Code empty" & vbNewLine
                End If
                If Len(fields(1)) = 0 Then
                    txt &= "line " & rowCount & " Company Name is blank" & vbNewLine
                End If
                If Len(fields(2)) = 0 Then
                    txt &= "line " & rowCount & " Company PATH is blank" & vbNewLine
                End If
                Dim globalAccountsAppID As Object = settings.overideAccountsAppID()
                If globalAccountsAppID = "0" Then
                    'look for match
                    xeroOnLine.xeroConnection.isOLEcodeInCompanyList(fields(0))
                End If


                Dim comp As New Sage50MultiCompany
                With comp
                    .Code = Trim(fields(0))
                    .Name = Trim(fields(1))
                    .PATH = Trim(fields(2))
                    txtComp &= .Code & ","
                End With
                ' A repeated code (after trimming) keeps the first line's company and reports the
                ' later line.
                If Not compList.ContainsKey(Trim(fields(0))) Then
                    compList.Add(Trim(fields(0)), comp)
                    NoCompaniesInList += 1
                Else
                    txt &= "line " & rowCount & " Company Code already used" & vbNewLine
                End If

            Next

        End If

        LastErrorPosition2 = "multiPost2 : readAndValidateSettings Stage 3"

        ' A5 is a comma list of codes, each trimmed and required to exist in compList.
        Dim lines2 As String() = companyPostList.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        For Each line As String In lines2
            rowCompPostCount += 1
            line = Trim(line)
            LastErrorPosition2 = "multiPost2 : readAndValidateSettings Stage 4 " & line
            If compList.ContainsKey(line) Then
                ' rowCompPostCount counts every A5 entry, so the main path, code and name are set
                ' only if the first entry is a known code.
                If rowCompPostCount = 1 Then
                    Dim path As String = compList(line).PATH
                    mainCompanyPath = path  'take pathof FIRST company in list because it is questionable as to what to do
                    mainCompanyOLECode = compList(line).Code
                    mainCompanyName = compList(line).Name
                End If
                ' A code listed twice in A5 is reported as a settings error.
                If compPostList.ContainsKey(line) Then
                    txt &= "Companies to Update List: '" & line & "' code is listed more than once" & vbNewLine
                Else
                    compPostList.Add(line, compList(line))
                    listOfCompaniesToUpdateTxt &= compList(line).Code & ", "
                End If
            Else
                txt &= "Companies to Update List: '" & line & "' code is not defined in Company Codes List" & vbNewLine
            End If
        Next
        LastErrorPosition2 = "multiPost2 : readAndValidateSettings Stage 5"

        If txt <> "" Then
            MsgBox("Errors were found in Multi-Posting settings. 'Multi Post' tab in [Setup].  These will now be listed in notepad.", vbCritical, ApplicationName)
            Dim filename As String = settings.LocalWokingDirectory & "\companyListErrors.txt"
            txt = "ERRORS:" & vbNewLine & txt & vbNewLine & vbNewLine

            txt &= "===================== Settings : Company Codes List ===========================" & vbNewLine
            txt &= txtCompListTxt & vbNewLine

            txt &= "===================== Settings : Companies to Update List ===========================" & vbNewLine
            txt &= companyPostList & vbNewLine & vbNewLine


            txt &= "Tip:Use Ctrl+A (Select All),Ctrl+C (Copy) and Ctrl+V (Paste) to put in WelneNex Settings window" & vbNewLine

            Tools.file.WriteTextToFile(filename, txt, -1, -1)
            Tools.file.OpenDocument(filename)

            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' PATH holds the tenant id when filled from the tenant list, or the third field of an A4 line.
    ''' </summary>
    Public Class Sage50MultiCompany
        Public Code As String = ""
        Public Name As String = ""
        Public PATH As String = ""
    End Class
End Class
