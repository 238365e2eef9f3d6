''' <summary>
''' Row-loop checks shared by the transaction imports (xero_Top inherits it, and the transaction
''' helpers each hold one as transFunctions), the errors collected against the lines of the
''' transaction being built, and what happens to the workbook after a clean import.
''' </summary>
Public Class zTransactionFunctions

    ''' <summary>
    ''' Errors of the transaction being built, one list for all instances (the transaction helpers
    ''' add to it through their own); cleared when the row loop starts a new transaction.
    ''' </summary>
    Public Shared lineErrors As New lineErrorsClass

    ''' <summary>
    ''' Header tag whose cell holds "PostNextSheet:SheetName" or "SwNextSheet:SheetName", the
    ''' command run once a sheet has posted without errors.
    ''' </summary>
    Public Const TAG_NEXT_SHEET_COMMAND As Long = 1040
    ''' <summary>
    ''' Header tag: set, it saves the workbook after a clean import.
    ''' </summary>
    Public Const TAG_AUTO_SAVE As Long = 1041

    ''' <summary>
    ''' One error per call: the row, the line's own error text (the message is added to it, so the
    ''' line is marked in the first column later) and the message.
    ''' </summary>
    Public Class lineErrorsClass
        Private errorList As New List(Of String)

        Public Sub Add(ByVal row As Long, ByRef RowErrorText As String, ByVal ErrorText As String)
            If ErrorText = "" Then Exit Sub
            If RowErrorText = "" Then
                RowErrorText = ErrorText
            ElseIf InStr(RowErrorText, ErrorText, CompareMethod.Text) = 0 Then
                RowErrorText = RowErrorText & "; " & ErrorText
            End If
            errorList.Add("Line " & row & " : " & ErrorText)
        End Sub

        Public Sub clear()
            errorList.Clear()
        End Sub

        Public Function GetErrorCount() As Integer
            Return errorList.Count
        End Function
    End Class

    ''' <summary>
    ''' A date counts when it lies between 1 Jan 2000 and ten years from today; otherwise the user is
    ''' told which date is wrong (unless posting silently) and False is returned.
    ''' </summary>
    Public Function ValidateDate(ByVal DateLabel As String, ByVal DateToCheck As Date) As Boolean
        If DateToCheck >= New Date(2000, 1, 1) And DateToCheck <= Today.AddYears(10) Then Return True
        If Not SW_PostAllSilently Then
            MsgBox(DateLabel & " '" & Format(DateToCheck, formatDate) & "' is not a valid date.", MsgBoxStyle.Critical, ApplicationName)
        End If
        Return False
    End Function

    ''' <summary>
    ''' The sheet must have a tag row with an end-of-sheet tag on it and data rows below the tags.
    ''' </summary>
    Public Function CheckSheetValidation() As Boolean
        With templateStructure
            If .WelneNex_TagRow <= 0 Then
                MsgBox("No tag line found on this sheet.", MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If
            Dim eofTag As Long = .tagDefinitions.EOFTagNumberID
            If eofTag = 0 OrElse .tagDefinitions.GetTagColumnByID(eofTag) = 0 Then
                MsgBox("The tag line must include the tag that marks the end of the data.", MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If
            If .WelneNex_DataStartRow <= .WelneNex_TagRow Then
                MsgBox("Data must start below the tag line (row " & .WelneNex_TagRow & ").", MsgBoxStyle.Critical, ApplicationName)
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' The row loop goes on while the end-of-sheet column has text, the row is not flagged by the
    ''' EndDetail tag and the rows read stay within the settings sheet's A12 maximum.
    ''' </summary>
    Public Function ShouldCarryOnProcessing(ByVal LineEOFText As String, ByVal EndDetail As Integer) As Boolean
        If LineEOFText = "" Then Return False
        If EndDetail > 0 AndAlso templateStructure.TagIsUsed(EndDetail) Then
            If IsFlagSet(templateStructure.TagRowImportGet(EndDetail, False)) Then Return False
        End If
        Dim maxRows As Long = Val(sheetSettings.GetSettingByRangeNoConversion("A12"))
        If maxRows > 0 AndAlso templateStructure.RowCurrent - templateStructure.WelneNex_DataStartRow >= maxRows Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Rows already posted (status POSTED or WARNING_POSTED in the status column, TAGONE) are skipped.
    ''' </summary>
    Public Function ShouldProcessLine() As Boolean
        Dim status As String = UCase(CStr(templateStructure.TagRowImportGet(TagIDs.TAGONE, False)))
        If status.StartsWith(CELL_POSTED) Or status.StartsWith(CELL_POSTED_WARNING) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A value in the row's ConfirmHeader column starts a new transaction on that row.
    ''' </summary>
    Public Function shouldForceNewTransaction(ByVal ConfirmHeader As Integer) As Boolean
        If ConfirmHeader <= 0 OrElse Not templateStructure.TagIsUsed(ConfirmHeader) Then Return False
        Return IsFlagSet(templateStructure.TagRowImportGet(ConfirmHeader, False))
    End Function

    Private overideHeader As xeroTransCommon

    ''' <summary>
    ''' The same test as xeroTransCommon's: a row value that differs from the stored override
    ''' header value.
    ''' </summary>
    Public Function Import_ReadOverideHeaderValuesHaveChanged() As Boolean
        If overideHeader Is Nothing Then overideHeader = New xeroTransCommon(zXeroimportType.xeroTrans)
        Return overideHeader.Import_ReadOverideHeaderValuesHaveChanged()
    End Function

    ''' <summary>
    ''' Runs the next-sheet command of header tag TAG_NEXT_SHEET_COMMAND through the message queue.
    ''' True means the next sheet will be posted, so the workbook is saved after that one instead.
    ''' </summary>
    Public Function PostNextSheetIfNeedBe() As Boolean
        If Not transHeaderMappings.IsHeaderTagIDMapped(TAG_NEXT_SHEET_COMMAND) Then Return False
        Dim rest As String = Trim(transHeaderMappings.GetHeaderCellValueByTagID(TAG_NEXT_SHEET_COMMAND)) & ":"
        Dim command As String = Trim(Tools.Text.ExtractCode(rest, True, ":"))
        Dim sheetName As String = Trim(Tools.Text.ExtractCode(rest, True, ":"))
        If sheetName = "" Then Return False
        Select Case UCase(command)
            Case "POSTNEXTSHEET"
                message.sendCommand("PostNextSheet", sheetName)
                Return True
            Case "SWNEXTSHEET"
                message.sendCommand("SwNextSheet", sheetName)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Saves the workbook when header tag TAG_AUTO_SAVE (a yes/no tag) is set.
    ''' </summary>
    Public Sub TransactionSaveIfNeedBe()
        If Not transHeaderMappings.IsHeaderTagIDMapped(TAG_AUTO_SAVE) Then Exit Sub
        If Not IsFlagSet(transHeaderMappings.GetHeaderCellValueByTagID(TAG_AUTO_SAVE)) Then Exit Sub
        Try
            excelHelper.Excel.ActiveWorkbook.Save()
        Catch ex As Exception
            MsgBox("Could not save the workbook: " & ex.Message, MsgBoxStyle.Critical, ApplicationName)
        End Try
    End Sub

    ''' <summary>
    ''' Flag cells count when they hold anything but blank, 0, FALSE or N...
    ''' </summary>
    Private Function IsFlagSet(ByVal value As Object) As Boolean
        If IsNothing(value) Then Return False
        Dim txt As String = UCase(Trim(CStr(value)))
        Return Not (txt = "" Or txt = "0" Or txt = "FALSE" Or txt.StartsWith("N"))
    End Function

End Class
