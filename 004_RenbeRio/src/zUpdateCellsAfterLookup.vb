Public Class zUpdateCellsAfterLookup


    'Data to be written back to Excel
    Dim writeList As New Queue
    Dim setFocusRow As Long = 0
    Dim setFocusCol As Long = 0


    ''' <summary>
    ''' One queued cell write, holding the row, the column and the value to put there; ProcessList
    ''' writes these to the active sheet.
    ''' </summary>
    Public Class cellValueToWrite
        Public r As Long = 0
        Public c As Long = 0
        Public v As Object
    End Class

    ''' <summary>
    ''' Read by PostNextSheet and SwNextSheet only to build their error messages.
    ''' </summary>
    Private Property CommandToProcess2 As String

    ''' <summary>
    ''' Dispatches one worksheet command to its handler. Data1 to Data4 mean different things for
    ''' each command: a whole-line lookup, a workbook path or name and a sheet, a sheet name, or a
    ''' "|"-separated packet for double-clicks and drags. Any exception thrown inside a handler is
    ''' caught once at the bottom and reported through displayAndSendError.
    ''' </summary>
    Public Sub doMessage(ByVal Command As String, Optional ByVal Data1 As String = "", Optional ByVal Data2 As String = "", Optional ByVal Data3 As String = "", Optional ByVal Data4 As String = "")
        SetInhibitEvent(True)
        Try
            Dim pRow As Long = 0
            Dim pCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(pRow, pCol)

            Select Case Command
                Case "EXTRACTLINE"
                    ' EXTRACTLINE passes all four data fields straight through to the timer-driven
                    ' whole-line lookup.
                    renbeRio.processLookUpWholeLineViaTimer(Data1, Data2, Data3, Data4)
                Case "ShowNewTemplates"
                    windowManager.showfrmNoTagsInCellA1()
                Case "ShowTags"
                    windowManager.showTagsWindows()
                Case "ShowFileImportButton"
                    windowManager.showFileImportButton(True)
                Case "HideFileImportButton"
                    windowManager.showFileImportButton(False)

                Case "POST"
                    windowManager.CommandWelneNexaction()
                Case "PASTE"
                    Dim focusRow As Long = setFocusRow, focusCol As Long = setFocusCol
                    ProcessList()
                    If focusRow > 0 Then excelHelper.ActiveSheetSelectCellRef(focusRow, focusCol)
                Case "AndFillInOtherValues"
                    ' Data2 and Data1 are passed in swapped order, and Data3 and Data4 are
                    ' converted with Val, so non-numeric text becomes 0. The queued writes are
                    ' then flushed.
                    renbeRio.AndFillInOtherValues(Data2, Data1, Val(Data3), Val(Data4))
                    updateCellsAfterLookup.ProcessList()
                Case "ActivateSheet"
                    ' Brings the named workbook forward, then posts a follow-up
                    ' ActivateWelneNexTab command through the message channel rather than
                    ' activating the tab directly.
                    excelHelper.WorkBookIsOpenAlreadyAndSelect(Data1)
                    message.sendCommand("ActivateWelneNexTab")
                Case "ActivateWelneNexTab"
                    windowManager.ActivateWelneNexTab()
                Case "OpenExample"
                    Dim workbookName As String = Data1
                    Dim sheetname As String = Data2

                    ' Example workbooks are looked up by name in the network examples directory,
                    ' so Data1 must be a file name, not a path.
                    Dim fn As String = settings.NetWorkDirectory_Examples & "\" & workbookName

                    Try
                        If My.Computer.FileSystem.FileExists(fn) Then
                            If Not excelHelper.WorkBookIsOpenAlreadyAndSelect(fn) Then
                                ' After opening the workbook, the code selects it a second time so
                                ' that the newly opened workbook becomes the active one.
                                excelHelper.WorkBookOpenExisting(fn, True)
                                excelHelper.WorkBookIsOpenAlreadyAndSelect(fn)
                            End If
                        Else
                            MsgBox("Cannot find " & fn & " to open", vbCritical, ApplicationName)
                        End If
                    Catch ex As Exception
                        MsgBox("Cannot open " & fn & " in Excel", vbCritical, ApplicationName)

                    End Try


                    Try
                        ' The sheet is selected even when the workbook could not be found or
                        ' opened. In that case any failure is reported by this second message
                        ' instead.
                        excelHelper.WorkbookSelectSheet(sheetname)
                    Catch ex As Exception
                        MsgBox("Cannot select sheet '" & sheetname & "' in Excel", vbCritical, ApplicationName)

                    End Try
                    ' The tab activation and help-page scan always run for OpenExample, whatever
                    ' happened to the open and select steps above.
                    windowManager.ActivateWelneNexTab()
                    templateStructControl.scanForHelpWebPage(True)


                Case "OpenSheet"
                    'This is the open sheet button
                    Dim workbookName As String = Data1
                    Dim sheetname As String = Data2

                    ' Unlike OpenExample, Data1 is used here as the full file path.
                    Dim fn As String = workbookName

                    Try
                        If My.Computer.FileSystem.FileExists(fn) Then
                            If Not excelHelper.WorkBookIsOpenAlreadyAndSelect(fn) Then
                                excelHelper.WorkBookOpenExisting(fn, True)
                                excelHelper.WorkBookIsOpenAlreadyAndSelect(fn)
                            End If
                        Else
                            MsgBox("Cannot find " & fn & " to open", vbCritical, ApplicationName)
                        End If
                    Catch ex As Exception
                        MsgBox("Cannot open " & fn & " in Excel", vbCritical, ApplicationName)

                    End Try
                    ' With an empty sheet name the workbook is only opened or selected, and the
                    ' tab is not activated.
                    If sheetname <> "" Then
                        Try
                            excelHelper.WorkbookSelectSheet(sheetname)
                        Catch ex As Exception
                            MsgBox("Cannot select sheet '" & sheetname & "' in Excel", vbCritical, ApplicationName)
                        End Try
                        windowManager.ActivateWelneNexTab()
                    End If
                ' CUSTLIST and SUPPLIST are accepted and deliberately do nothing.
                Case "CUSTLIST"
                Case "SUPPLIST"

                Case "PostNextSheet"
                    ' The sheet switch and the post run only when the pro-version check passes;
                    ' otherwise only the information message is shown.
                    If registration.isProVersion("Process next sheet", True) Then
                        Dim CommandToProcess As String = Tools.Text.ExtractCode(CommandToProcess2, False, ":")
                        Try
                            ' Data1 names the sheet to select. The post runs on that sheet only if
                            ' the selection did not throw.
                            excelHelper.WorkbookSelectSheet(Data1)

                            windowManager.CommandWelneNexaction()
                        Catch ex As Exception
                            MsgBox("Error:PostNextSheet Selecting Sheet '" & Data1 & "' according to cell " & CommandToProcess)
                        End Try
                    Else
                        MsgBox("You need the PRO version to Process next sheet.", MsgBoxStyle.Information, ApplicationName)
                    End If
                ' Same as PostNextSheet, but it only switches to the sheet named in Data1 and does
                ' not post.
                Case "SwNextSheet"
                    If registration.isProVersion("Switch next sheet", True) Then
                        Dim CommandToProcess As String = Tools.Text.ExtractCode(CommandToProcess2, False, ":")
                        Try
                            excelHelper.WorkbookSelectSheet(Data1)
                        Catch ex As Exception
                            MsgBox("Error:SwNextSheet Selecting Sheet '" & Data1 & "' according to cell " & CommandToProcess)
                        End Try

                    Else
                        MsgBox("You need the PRO version to Process next sheet.", MsgBoxStyle.Information, ApplicationName)
                    End If
                Case "DOUBLEONLINE", "DOUBLEONHEADERTAG"
                    'We want to know which column contained the click.
                    'Then look at the Tag Name and offer to go to the relevent value on line.
                    Data1 = Data1 & "|"
                    ' A "|" is appended so that the last field is also terminated. Each
                    ' ExtractCode call takes the next field off Data1, so "5|3|CoName|ACME" gives
                    ' row 5, col 3, PostransName "CoName" and celContents "ACME".
                    Dim row As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Data1, True, "|"))
                    Dim col As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Data1, True, "|"))
                    Dim PostransName As String = Tools.Text.ExtractCode(Data1, True, "|")
                    Dim celContents As String = Tools.Text.ExtractCode(Data1, True, "|")
                    Dim doTrans As Boolean = False
                    Dim doTransLater As Boolean = False

                    'Sets off processDoubleClick when the cell is not on a header (02 Jan 2018)
                    If row >= templateStructure.WelneNex_DataStartRow Then
                        doTransLater = True
                    ElseIf row < templateStructure.WelneNex_TagRow Then
                        doTrans = True

                        ' A header click with no tag name in the packet falls back to looking up
                        ' the tag mapped to that row and column. If none is found, the name stays
                        ' empty, and processDoubleClick then finds no URL.
                        If PostransName = "" Then
                            Dim t As zTag = transHeaderMappings.findTagByRC(row, col)

                            If Not IsNothing(t) Then
                                PostransName = t.PostransName
                            End If
                        End If
                    End If

                    If doTrans Or doTransLater Then
                        ' The company code is taken from the clicked row. Nothing further happens
                        ' unless the connection for that company succeeds.
                        Dim CompanyCode As String = templateStructControl.GetMultiCompanyCode(row)
                        If templateStructControl.connectToAccountsIfNeedBe(CompanyCode) Then
                            ' The structure is loaded before the column lookup below, because
                            ' GetTagByColumnNumber reads the tag definitions this load fills.
                            templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton)
                            'Sets off processDoubleClick when the cell is not on a header (02 Jan 2018)
                            If templateStructControl.IsTransactionTemplate Then templateStructControl.ReadTransHeaderStructureAboveTagLineWithValues()
                            If doTransLater Then
                                Dim tagdef As zTag = templateStructure.tagDefinitions.GetTagByColumnNumber(col)
                                ' A data-row click in a column with no tag definition is ignored.
                                If Not IsNothing(tagdef) Then
                                    processDoubleClick(row, col, tagdef.PostransName, celContents)
                                End If
                            Else
                                processDoubleClick(row, col, PostransName, celContents)
                            End If
                        End If
                    End If


                Case "DRAGTAG"
                    'We want to know which column contained the click.
                    'Then look at the Tag Name and offer to go to the relevent value on line.
                    Data1 = Data1 & "|"
                    ' The packet holds five numeric fields in order: direction, source row, source
                    ' column, target row and target column.
                    Dim dir As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Data1, True, "|"))
                    Dim LastRow As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Data1, True, "|"))
                    Dim lastCol As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Data1, True, "|"))
                    Dim row As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Data1, True, "|"))
                    Dim col As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Data1, True, "|"))

                    doDragDrop(dir, LastRow, lastCol, row, col)
            End Select


        Catch ex As Exception
            templateStructure.displayAndSendError(ex, "DoMESSAGE", Err.Number)
        End Try
    End Sub
    ''' <summary>
    ''' Maps the clicked tag name to a page in the online accounting service and opens it in the
    ''' browser. Contact, item and bank tags need a successful record lookup on the cell text to get
    ''' the record's ID. Transaction tags go through getTransactionTypeURL. Any unlisted tag leaves
    ''' URL empty, so nothing opens.
    ''' </summary>
    Public Sub processDoubleClick(ByVal row As Long, ByVal col As Long, ByVal PostransName As String, ByVal cellContents As String)
        Dim URL As String = ""
        Select Case PostransName
            Case "THContact", "CoAccNo", "CoContactNo", "CoName", "CoID", "CoAccountNum", "TLCoAccNo", "TLCoName"
                ' The cell text is passed through ExtractCodeIfNeedBe with a comma separator
                ' before it is used as the lookup key.
                Tools.Text.ExtractCodeIfNeedBe(cellContents, ",")
                If xeroOnLine.curDB.contact.getRecByAnyThing(cellContents) Then
                    Dim ContactID As String = xeroOnLine.curDB.contact.rec.ContactID
                    URL = "https://go.xero.com/Contacts/View/" & ContactID
                Else
                    MsgBox("Invalid Contact", MsgBoxStyle.Information, ApplicationName)
                End If
            Case "TLItem", "ItCode"
                Tools.Text.ExtractCodeIfNeedBe(cellContents, ",")
                If xeroOnLine.curDB.product.getRecByCode(cellContents) Then
                    Dim ItemID As String = xeroOnLine.curDB.product.rec.ItemID
                    URL = "https://go.xero.com/Accounts/Inventory/" & ItemID
                Else
                    MsgBox("Invalid Product Item", MsgBoxStyle.Information, ApplicationName)
                End If
            Case "THTransType"
                ' Only the first two characters of the cell decide the page. For example "pi"
                ' becomes "PI", which gives the payables search with no status filter.
                URL = Me.getTransactionTypeURL(Left(cellContents, 2).ToUpper)
            Case "TLInvNo", "TLInvRef", "TLRcMatch"
                ' Invoice-number tags always open the receivables search filtered to AUTHORISED,
                ' whatever the cell holds.
                URL = Me.getTransactionTypeURL("SI", "AUTHORISED")
            Case "THPayBank"
                Tools.Text.ExtractCodeIfNeedBe(cellContents, ",")
                If xeroOnLine.curDB.account.getRecByCode(cellContents) Then
                    Dim AccountID As String = xeroOnLine.curDB.account.rec.AccountID
                    URL = "https://go.xero.com/Bank/BankTransactions.aspx?accountID=" & AccountID
                Else
                    MsgBox("Invalid Bank Account", MsgBoxStyle.Information, ApplicationName)
                End If
            ' Account-code tags open the chart of accounts page without using the cell value.
            Case "xeroAccount", "TLAccCode", "AcID", "AcCode", "CoSalAccNo", "CoPurAccNo", "ItPurAccNo", "ItSalAccNo"
                URL = "https://go.xero.com/GeneralLedger/ChartOfAccounts.aspx"
            Case "TLPosted"

                'opens the correct transaction if we click twice on the posted cell

                Dim AliasCell As String = templateStructControl.GetCurrentAlCell

                ' What a double-click on the posted cell opens depends on the sheet's alias cell;
                ' unlisted alias values open nothing.
                Select Case AliasCell
                    Case "XEROTRANS"
                        ' The original length is kept so that each split can be tested. If the
                        ' piece equals the full length, no separator was found, and the next
                        ' attempt falls back to splitting at a space.
                        Dim lcData1 As Long = Len(cellContents)
                        Dim CellContentsSI As String = Tools.Text.ExtractCode(cellContents, True, ";")
                        If Len(CellContentsSI) = lcData1 Then CellContentsSI = Tools.Text.ExtractCode(cellContents, True, ";")
                        If Len(CellContentsSI) = lcData1 Then CellContentsSI = Tools.Text.ExtractCode(cellContents, True, " ")

                        Dim InvoiceStatus As String
                        transHeaderMappings.ActiveSheetLoadHeaderx()
                        ' The header value stored under tag ID 109 becomes the status filter.
                        InvoiceStatus = transHeaderMappings.GetHeaderCellValueByTagID(109)

                        'Address by Exception:
                        '- Specifically want to "Go to" Paid Invoices that have a INVOICESTATUS/DELETED Header
                        ' so you get down to the transactions screen for the Paid invoice you have clicked on
                        Dim PayDate As String = transHeaderMappings.GetHeaderCellValueByTagID(158)

                        ' Any non-Nothing header value for tag ID 158 overrides the status with
                        ' PAID, so paid transactions open in the paid list.
                        If Not IsNothing(PayDate) Then
                            InvoiceStatus = "PAID"
                        End If

                        URL = Me.getTransactionTypeURL(Left(cellContents, 2).ToUpper, InvoiceStatus)
                    Case "XEROTRANSNOM"
                        Dim InvoiceStatus As String
                        transHeaderMappings.ActiveSheetLoadHeaderx()
                        InvoiceStatus = transHeaderMappings.GetHeaderCellValueByTagID(105)
                        ' The sheet's POSTED maps to AUTHORISED, and a blank status is treated as
                        ' DRAFT. Any other value passes through unchanged to the journal search.
                        If InvoiceStatus = "POSTED" Then InvoiceStatus = "AUTHORISED"
                        If InvoiceStatus = "" Then InvoiceStatus = "DRAFT"

                        URL = Me.getTransactionTypeURL("NO", InvoiceStatus)

                    Case Else

                End Select

            Case Else

        End Select


        If URL <> "" Then
            Tools.Internet.OpenURLInBrowser(URL)
        End If
    End Sub
    ''' <summary>
    ''' Builds a search-page address from a two-letter transaction type. A non-empty status adds the
    ''' query "?invoiceStatus=INVOICESTATUS/" followed by the status, so "PI" with "AUTHORISED"
    ''' gives the payables search filtered to that status. An unknown type returns "", which callers
    ''' treat as "open nothing".
    ''' </summary>
    Public Function getTransactionTypeURL(ByVal typeChars As String, Optional ByVal THStatus As String = "") As String
        Dim status As String = ""
        If THStatus <> "" Then status = "?invoiceStatus=INVOICESTATUS/" & THStatus

        Select Case typeChars
            ' Sales invoices, sales credits and "IN" all share the receivables search.
            Case "SI", "SC"
                Return "https://go.xero.com/AccountsReceivable/Search.aspx" & status
            Case "PI", "PC"
                Return "https://go.xero.com/AccountsPayable/Search.aspx" & status
            Case "IN"
                Return "https://go.xero.com/AccountsReceivable/Search.aspx" & status
            Case "PO"
                Return "https://go.xero.com/Accounts/Payable/PurchaseOrders/Search" & status
            Case "SQ"
                Return "https://go.xero.com/Accounts/Receivable/Quotes/Search" & status
            Case "NO"
                Return "https://go.xero.com/Journal/Search.aspx" & status
            Case Else

        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Moves a tag on the sheet after a drag from (LastRow, lastCol) to (row, col). Dir 1 takes the
    ''' tag from the tag definitions by source column and turns it into a labelled header cell. Any
    ''' other Dir takes the header tag mapped at the source cell and places it as a tag-row pair.
    ''' Both paths reload the structure afterwards so that the mappings match the sheet.
    ''' </summary>
    Public Sub doDragDrop(ByVal Dir As Long, ByVal LastRow As Long, ByVal lastCol As Long, ByVal row As Long, ByVal col As Long)
        Debug.Print(Dir & " " & lastCol & "," & LastRow & "->" & col & "," & row)

        If Dir = 1 Then
            Dim t As zTag = templateStructure.tagDefinitions.GetTagByColumnNumber(lastCol)

            If Not IsNothing(t) Then
                Debug.Print(t.PostransName & " " & lastCol & "," & LastRow & "->" & col & "," & row)

                ' Only tags flagged HeaderTab may be moved into the header area; others are
                ' refused with a message, and the sheet is left unchanged.
                If Not t.HeaderTab Then
                    MsgBox("Tag " & t.PostransName & " can only be used in row " & templateStructure.WelneNex_TagRow & " if placed here it will be ignored.", MsgBoxStyle.Information, ApplicationName)
                Else

                    ' The short name written under the tag in the source column is cleared only if
                    ' it still matches this tag, so other text is never erased.
                    If excelHelper.ActiveSheetGetCellTextByRef(LastRow + 1, lastCol) = t.ShortName Then
                        excelHelper.ActiveSheetSetCellTextRef(LastRow + 1, lastCol, "")
                    End If
                    excelHelper.ActiveSheetSetCellTextRef(row, col, "")

                    ' A "ShortName:" label is written, right-aligned and bold, in the cell left of
                    ' the target, but only when that cell is empty and a left neighbour exists
                    ' (col > 1).
                    If col > 1 Then
                        If excelHelper.ActiveSheetGetCellTextByRef(row, col - 1) = "" Then
                            excelHelper.ActiveSheetSetCellTextRef(row, col - 1, t.ShortName & ":")
                            Dim Addr As String = excelHelper.FuncGetColumnLetterFromNumber(col - 1) & row
                            excelHelper.ActiveSheetSetCellJustification(Addr, zExcel.justificationType.xlRight, zExcel.justificationType.xlBottom)
                            excelHelper.ActiveSheetCellBold(Addr, True)
                        End If
                    End If

                End If
                templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton)
            End If


        Else

            Dim t As zTag = transHeaderMappings.findTagByRC(LastRow, lastCol)
            If Not IsNothing(t) Then
                Debug.Print(t.PostransName & " " & lastCol & "," & LastRow & "->" & col & "," & row)

                ' The move is refused when the tag is not a HeaderTab tag, and also when it is
                ' HeaderOnly.
                If Not t.HeaderTab Or t.HeaderOnly Then
                    MsgBox("Tag " & t.PostransName & " can only be used in header section of WelneNex. (Above row " & templateStructure.WelneNex_TagRow & ")", MsgBoxStyle.Information, ApplicationName)
                Else
                    ' The tag name goes in the target cell and its short name in the row below.
                    ' For a drop at (10,2), "CoName" goes to (10,2) and its short name to (11,2).
                    excelHelper.ActiveSheetSetCellTextRef(row, col, t.PostransName)
                    excelHelper.ActiveSheetSetCellTextRef(row + 1, col, t.ShortName)
                    If lastCol > 1 Then
                        ' The source's "ShortName:" label is removed only when the text matches
                        ' exactly.
                        If excelHelper.ActiveSheetGetCellTextByRef(LastRow, lastCol - 1) = t.ShortName & ":" Then
                            excelHelper.ActiveSheetSetCellTextRef(LastRow, lastCol - 1, "")
                        End If
                    End If
                End If
                templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton)

            End If
        End If

    End Sub
    ''' <summary>
    ''' Records a cell to select after the next PASTE. reset sets both values back to 0.
    ''' </summary>
    Public Sub SetFocusAfterUpdate(ByVal r As Long, ByVal c As Long)
        setFocusRow = r
        setFocusCol = c
    End Sub
    ''' <summary>
    ''' Writes every queued value to the active sheet in the order it was added. It then clears the
    ''' queue and the stored focus cell, so each queued write is applied once.
    ''' </summary>
    Private Sub ProcessList()
        For Each t As cellValueToWrite In writeList
            With t
                excelHelper.ActiveSheetSetCellTextRef(.r, .c, .v)
            End With
        Next
        reset()
    End Sub
    Private Sub reset()
        writeList.Clear()
        setFocusCol = 0
        setFocusRow = 0
    End Sub

    ''' <summary>
    ''' Queues a value for the next ProcessList. A column of 0 is treated as having no target, and
    ''' the call is ignored.
    ''' </summary>
    Public Sub AddCellToWriteTo(ByVal _r As Long, ByVal _c As Long, ByVal _v As Object)
        If _c = 0 Then Exit Sub
        Dim t As New cellValueToWrite
        With t
            .r = _r
            .c = _c
            .v = _v
        End With
        writeList.Enqueue(t)
    End Sub

End Class
