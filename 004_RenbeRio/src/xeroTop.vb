''' <summary>
''' Routes the extract and import commands by the tag read from the current sheet's A1 cell,
''' matched case-insensitively. A tag not listed in a Select does nothing, but the pending
''' connection error message is still checked afterwards.
''' </summary>
Public Class xeroTop
    Public importType As zXeroimportType
    ''' <summary>
    ''' Set from the caller on every DoExtractData call, so a value from an earlier run never
    ''' carries over.
    ''' </summary>
    Private CheckResizeCols As Boolean = False
    Private extraCriteria As String
    ''' <summary>
    ''' Records the tag as the last position before dispatching, so an error report names the
    ''' tag in use. The flags are passed unchanged to the extract object.
    ''' </summary>
    Public Sub DoExtractData(ByVal ListNoColumnID As Long, ByVal GetDataFromListFlg As Boolean, ByVal addToExistingData As Boolean, ByVal AndFilterUsingCodes As Boolean, ByVal _CheckResizeCols As Boolean, _
                             ByVal _extraCriteria As String)
        LastErrorPosition2 = "DoExtractData Stage 1"
        Dim curRowNo As Long = templateStructure.RowCurrent

        CheckResizeCols = _CheckResizeCols

        setLastPos("ExtractData:" & templateStructControl.GetCurrentAlCell, "X")

        extraCriteria = _extraCriteria

        ' Val reads only the leading number of the criteria text. For example, "25abc" gives
        ' 25, and "12.7" gives 13 after CLng rounds it. Text that is empty, non-numeric, zero
        ' or negative leaves the filter at 0.
        Dim filterCriteria As Long = 0
        If Val(extraCriteria) > 0 Then
            filterCriteria = CLng(Val(extraCriteria))
        End If

        ' One extract object serves one call and is built with the caller's resize, append,
        ' list-source and list column settings.
        Dim xeroExtract As New xeroStaticTopExtract(CheckResizeCols, addToExistingData, GetDataFromListFlg, ListNoColumnID)
        Select Case UCase(templateStructControl.GetCurrentAlCell())
            Case "XEROITEM"
                xeroExtract.extractXeroItem(filterCriteria)
            Case "XEROACCOUNT"
                ' Accounts take no numeric filter, unlike items and contacts.
                xeroExtract.extractXeroAccount()
            Case "XEROCONTACT"
                xeroExtract.extractXeroContact(filterCriteria)
        End Select

        xeroExtract = Nothing

        LastErrorPosition2 = "DoExtractData Done"


        ' Errors from the connection are gathered while the run works and shown here once at
        ' the end. The message is then cleared so the next run does not show it again.
        If Not IsNothing(xeroOnLine) Then
            If xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd <> "" Then
                MsgBox(xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd, MsgBoxStyle.Critical, ApplicationName)
                xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd = ""
            End If

        End If

    End Sub
    ''' <summary>
    ''' Steps run in a fixed order: confirm data loss, sort the sheet, check tag restrictions,
    ''' open the batch with import_init, dispatch by tag, then close with import_End. Leaving at
    ''' any of the first three steps means the batch is never opened.
    ''' </summary>
    Public Sub DoImportData()
        setLastPos("ImportData:" & templateStructControl.GetCurrentAlCell, "X")

        'show warning
        If templateStructure.filterDefinitions.WriteFilterLine_HasChanged Then
            ' Declining leaves before the sort, so the sheet is not reordered.
            If warnAboutDataLoss() = False Then
                Exit Sub
            End If
        End If


        ' The sort happens before the restriction check, so a blocked import still leaves the
        ' sheet sorted.
        templateStructure.sortSheetBeforeImport()


        ' A True result means the tag is restricted and the import is abandoned.
        If registration.CheckA1TagRestrictions(templateStructControl.GetCurrentAlCell()) Then
            Exit Sub
        End If

        ' The batch and the feedback collector are reset before any record is sent, so results
        ' from a previous run are not mixed in.
        multiPost.import_init()
        Dim importAction As New xeroImportTop
        postFeedBackHelper.Reset()

        ' Settings are loaded before dispatch because every import path below may rely on
        ' them.
        xeroOnLine.curDB.settings.LoadSettingsIfNeedBe()

        Select Case UCase(templateStructControl.GetCurrentAlCell())
            Case "XEROITEM"
                importAction.importItem()
            Case "XEROACCOUNT"
                importAction.importAccount()
            Case "XEROCONTACT"
                importAction.importContact()
            Case "XEROTRANSNOM"
                ' The three transaction tags clear the don't-show-again state for the tag
                ' before warning. XEROTRANSRECEIPT does the same after the warning instead.
                windowManager.frmSummaryDisplayRemoveDontShowAgain(templateStructControl.GetCurrentAlCell)
                If Not warnAboutXeroImporting() Then
                    Exit Sub
                End If

                ' Each transaction tag builds its importer with the matching import type. The
                ' evaluation text passed in is the message used for evaluation mode.
                Dim zeroImportTop As New xero_Top(zXeroimportType.xeroTransNom)
                Dim lineEval As String = "While on evaluation 'WelneNex Eval' written to description on some lines."
                registration.WarnEvaluationRestrictions(lineEval)
                zeroImportTop.Import_Transaction("Evaluation Mode:'WelneNex Eval' written to description on some lines.")
                zeroImportTop = Nothing
            Case "XEROTRANS"
                windowManager.frmSummaryDisplayRemoveDontShowAgain(templateStructControl.GetCurrentAlCell)
                If Not warnAboutXeroImporting() Then
                    Exit Sub
                End If

                Dim zeroImportTop As New xero_Top(zXeroimportType.xeroTrans)
                Dim lineEval As String = "While on evaluation 'WelneNex Eval' written to description on some lines."
                registration.WarnEvaluationRestrictions(lineEval)
                zeroImportTop.Import_Transaction("Evaluation Mode:'WelneNex Eval' written to description on some lines.")
                zeroImportTop = Nothing
            Case "XEROTRANSPAY"
                windowManager.frmSummaryDisplayRemoveDontShowAgain(templateStructControl.GetCurrentAlCell)
                If Not warnAboutXeroImporting() Then
                    Exit Sub
                End If

                Dim zeroImportTop As New xero_Top(zXeroimportType.xeroTransPay)
                Dim lineEval As String = "While on evaluation 'WelneNex Eval' written to description on some lines."
                registration.WarnEvaluationRestrictions(lineEval)
                zeroImportTop.Import_Transaction("Evaluation Mode:'WelneNex Eval' written to description on some lines.")
                zeroImportTop = Nothing
            Case "XEROTRANSRECEIPT"
                If Not warnAboutXeroImporting() Then
                    Exit Sub
                End If

                windowManager.frmSummaryDisplayRemoveDontShowAgain(templateStructControl.GetCurrentAlCell)
                Dim zeroImportTop As New xero_Top(zXeroimportType.xeroTransReceipt)
                Dim lineEval As String = "While on evaluation 'WelneNex Eval' written to description on some lines."
                registration.WarnEvaluationRestrictions(lineEval)
                zeroImportTop.Import_Transaction("Evaluation Mode:'WelneNex Eval' written to description on some lines.")
                zeroImportTop = Nothing
        End Select
        importAction = Nothing


        ' If import_End returns False, the sub leaves before the error display. Any pending
        ' connection message then stays set and is shown at the end of a later run.
        If Not multiPost.import_End Then
            Exit Sub
        End If
        LastErrorPosition2 = "DoImportData DONE"


        If Not IsNothing(xeroOnLine) Then
            If xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd <> "" Then
                MsgBox(xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd, MsgBoxStyle.Critical, ApplicationName)
                xeroOnLine.xeroConnection.DisplayErrorMessageAtEnd = ""
            End If

        End If
    End Sub
    ''' <summary>
    ''' Builds an HTML warning about batch duplicates and ledger delay, then shows it modally
    ''' with a don't-show-again tick keyed by "XeroTransWarning". Only the OK result lets the
    ''' transaction import go ahead.
    ''' </summary>
    Public Function warnAboutXeroImporting() As Boolean
        Dim HTMLSummary As New HTMLSummary

        With HTMLSummary
            .StartSummary()
            .AppendLine("<strong>WARNING:   </strong> To ensure efficiency, WelneNex creates a large batch of updates to send to Xero.  If an error is reported, in the batch by Xero, WelneNex will mark failed lines.")
            .AppendLine("<br><b>Be careful not to reimport all the batch again, thinking the rest have not been imported, else will result in a large number of unwanted duplicates.</b>")
            .AppendLine("<br><b>Also, Xero being an online accounting system, it may take a few seconds for the new data to appear on the ledgers.</b>")
            .AppendLine("<br><br><strong>PLEASE leave a review: </strong>To support the long and prosperous life of our product, we would greatly appreciate it if you could leave a positive review on the Xero app store by clicking the <b>[Leave a Review]</b> button below.")
            .EndSummary()
        End With

        Dim frmSummaryDisplay As New zWindowManager.SummaryDisplayWindow

        With frmSummaryDisplay
            .Title = "Important Warning"
            .HTMLText = HTMLSummary.GetText
            .showButtonType = zWindowManager.SummaryDisplayWindow.windowButtonType.Ok
            .DontShowAgainCode = "XeroTransWarning"
            .showDontShowAgainTick = True
            .showCancelALLBut = False
            .showReviewBut = True
            ' Any result other than OK, such as closing the window, counts as cancelling the
            ' import.
            If .showModal = zWindowManager.SummaryDisplayWindow.windowReturnType.OK Then
                Return True
            Else
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' Asks for confirmation after a tag has been added to a template that already holds
    ''' extracted data. It returns True only when the dialog returns "OK".
    ''' </summary>
    Public Function warnAboutDataLoss() As Boolean
        Dim msg1 As String = "Structure Change Warning"
        Dim msg As String = "<font face='Arial'>"
        msg += "<b><font color='red'>DATA LOSS WARNING:</font></b>You have added a tag to the template, while the WelneNex template contains extracted data. </br> </br>"
        msg += "WelneNex tracks changed data, and normally only updates changed records, but after such an addition WelneNex <b><font color='red'>will update ALL records</font></b>, and for the column added may <b><font color='red'>DELETE all data contained in that column</font></b>.</br> </br>"
        msg += "<b><font color='red'>IMPORTANT:</font></b> It is important that you understand that re-importing this data may clear all data in the tag column you have added since extracting the data from Sage 50."
        msg += "</font>"

        Dim options As New zWindowManager.SummaryDisplayOptionsClass
        options.HideCancelALLBut = True
        ' The dialog returns its command as text, and it is compared exactly with "OK" below.
        Dim cmd As String = windowManager.frmSummaryDisplay("", True, msg1, msg, options)


        ' Starts as False, so every outcome other than "OK" blocks the import.
        warnAboutDataLoss = False
        If cmd = "OK" Then
            warnAboutDataLoss = True

            ' The filter line is rewritten only after the user accepts. Declining leaves it
            ' untouched.
            templateStructure.filterDefinitions.WriteFilterLine(False, True)
        End If
    End Function

End Class
