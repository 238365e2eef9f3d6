Imports TelviVex

Public Class xeroImportTop
  ''' <summary>
  ''' Maximum number of product or contact rows held in the upload batch before saveCachedData sends
  ''' them. With 250 changed rows, the batch is flushed at 100 and at 200 inside the loop, and the
  ''' last 50 are sent after the loop ends. Account imports never use this batch.
  ''' </summary>
  Private Const cacheCountMax As Long = 100

#Region "Local variables"
  ''' <summary>
  ''' Set by importAccount, importContact or importItem before Import_Static_TopLevel runs. Every
  ''' Select Case in the row handlers and in saveCachedData branches on it, so it must be set before
  ''' any row is read.
  ''' </summary>
  Public importType As zXeroimportType
  ''' <summary>
  ''' Running totals shared by the row handlers, writeBackRowStatus and the final summary. Nothing
  ''' in this class sets them back to zero. The entry points read them after the import to decide
  ''' whether to reload the cache, and import_EndImportLoop receives them after each company pass.
  ''' </summary>
  Private Count_Add As Long = 0
  Private Count_Update As Long = 0
  Private Count_Error As Long = 0
  ''' <summary>
  ''' Rows read since the progress form was last refreshed. It is compared with
  ''' windowManager.frmStatusUpdateEvery to limit status updates and stop-button checks to one every
  ''' few rows.
  ''' </summary>
  Private frmStatusCount As Long = 0
  Private Count_Delete As Long = 0
#End Region

#Region "Allow deleting of lines"
  ''' <summary>
  ''' Collects the rows marked deleted during the run so they are removed from the sheet only after
  ''' the loop has finished. Until then, the row numbers held by queued batch entries still point at
  ''' the right rows.
  ''' </summary>
  Public deleteRow As New deleteRowClass
  Public Class deleteRowClass
    ''' <summary>
    ''' Set in the constructor from sheet setting A50, inverted. When False, deleted rows are only
    ''' labelled DELETED and stay in the sheet.
    ''' </summary>
    Private SW_DeleteRowAfterDeleted As Boolean = False
    ''' <summary>
    ''' Keyed by a descending counter, so the SortedList returns the most recently recorded range
    ''' first.
    ''' </summary>
    Private recList As New SortedList(Of Long, deleteRec)
    Public Class deleteRec
      Public r As Long = 0
      Public rTo As Long = 0
    End Class
    ''' <summary>
    ''' Starts high and is decremented after each record: the first recorded row gets key 10000000,
    ''' the next 9999999, and so on. Enumeration is therefore the reverse of recording order.
    ''' Because rows are visited top to bottom, the lowest sheet rows are deleted first, and ranges
    ''' still waiting keep their row numbers.
    ''' </summary>
    Private index As Long = 10000000

    Public Sub New()
      ' A50 is read with a default of False. With no setting the switch is True and deleted rows
      ' are removed; a True in A50 keeps them in the sheet.
      SW_DeleteRowAfterDeleted = CBool(Not sheetSettings.GetSettingByRangeWithConversion("A50", False))
    End Sub

    ''' <summary>
    ''' Writes DELETED to the status column (tag 1) of row r, or of the current row when r is 0, if
    ''' that tag has a column. When row deletion is on, it also queues the range r to rTO. An rTO of
    ''' 0 means the single row, so r = 15 gives range 15:15.
    ''' </summary>
    Public Sub deletedRow(Optional ByVal r As Long = 0, Optional ByVal rTO As Long = 0)
      If r = 0 Then
        r = templateStructure.RowCurrent
      End If

      Dim c As Long = templateStructure.tagDefinitions.GetTagColumnByID(1)
      If c > 0 Then
        excelHelper.ActiveSheetSetCellTextRef(r, c, "DELETED")
      End If

      If SW_DeleteRowAfterDeleted Then
        Dim rec As New deleteRec
        With rec
          .r = r
          If rTO = 0 Then
            rTO = r
          End If
          .rTo = rTO
          ' SortedList.Add throws on a duplicate key. The decrementing index keeps every key
          ' unique, even when the same row is recorded twice.
          recList.Add(index, rec)
          index -= 1
        End With
      End If
    End Sub

    ''' <summary>
    ''' Called once, after the whole import, because deleting earlier would shift rows that pending
    ''' batch entries still reference through excelRow. Each entry becomes an Excel row reference
    ''' such as "15:17".
    ''' </summary>
    Public Sub ScanAndDeleteAllDetetedLines()
      For Each rec As KeyValuePair(Of Long, deleteRec) In recList
        ' Delete the lines
        excelHelper.ActiveSheetDeleteRange(rec.Value.r & ":" & rec.Value.rTo)
      Next
    End Sub

  End Class
#End Region

#Region "New Import Static Details"
  Public Enum SummaryDisplayTypes
    contact
    item
    accounts
  End Enum
  ''' <summary>
  ''' Shows the pre-import summary dialog for the chosen record type. Returns True only when the
  ''' dialog answers "OK"; any other answer makes the calling entry point stop before any row is
  ''' read.
  ''' </summary>
  Public Function displayDefaults(ByVal ty As SummaryDisplayTypes) As Boolean
    displayDefaults = False

    Select Case ty
      Case SummaryDisplayTypes.accounts
        Dim sSummaryHTML As New HTMLSummary

        With sSummaryHTML
          .StartSummary()
          ' The target company text comes from multiPost, so when several companies are selected
          ' they are all named in this one dialog, together with the API usage status.
          .AppendLine("Importing Accounts into:<b>" & multiPost.getListOfCompaniesUpdateTxt)
          .AppendLine(xeroOnLine.getAPIusageDetails("HTML_STATUS"))
          .AppendLine(" <br><small> These are all taken from Xero default settings.</small>")
          .EndSummary()
        End With


        ' Dialog options; HideCancelALLBut is set in the same way for every record type.
        Dim opt As New zWindowManager.SummaryDisplayOptionsClass
        opt.HideCancelALLBut = True

        displayDefaults = (windowManager.frmSummaryDisplay(templateStructControl.GetCurrentAlCell, True, "Customer Defaults", sSummaryHTML.GetText, opt) = "OK")

      Case SummaryDisplayTypes.contact


        Dim sSummaryHTML As New HTMLSummary

        With sSummaryHTML
          .StartSummary()
          .AppendLine("Importing Contacts into:<b>" & multiPost.getListOfCompaniesUpdateTxt)
          .AppendLine(xeroOnLine.getAPIusageDetails("HTML_STATUS"))
          .AppendLine(" <br><small> These are all taken from Xero default settings.</small>")
          .EndSummary()
        End With


        Dim opt As New zWindowManager.SummaryDisplayOptionsClass
        opt.HideCancelALLBut = True

        displayDefaults = (windowManager.frmSummaryDisplay(templateStructControl.GetCurrentAlCell, True, "Customer Defaults", sSummaryHTML.GetText, opt) = "OK")

      Case SummaryDisplayTypes.item
        Dim sSummaryHTML As New HTMLSummary

        With sSummaryHTML
          .StartSummary()
          .AppendLine("Importing Product Items into:<b>" & multiPost.getListOfCompaniesUpdateTxt)
          .AppendLine("<b>In line with Xero user interface:</b><br>")
          ' Each getTagExcelColumnTextByWelneNexName call receives a pattern containing _x_ and a
          ' fallback text. The message therefore shows the sheet column holding the tag, or says
          ' it is not in any column.
          .AppendLine("<strong>If 'I purchase this Item' is ON</strong>, WelneNex tag column 'ItPurThis' " & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItPurThis", " (column _x_)", " (not in any columns)") & " = 'YES', then all associated purchase settings are required.  If OFF they are ignored in the sheet and set to nothing in Xero.<br>")
          .AppendLine("<strong>If 'I sell this Item' is ON</strong>, WelneNex tag column 'ItSalThis' " & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItSalThis", " (column _x_)", " (not in any columns)") & " = 'YES', then all associated sales settings are required.  If OFF they are ignored in the sheet and set to nothing in Xero.<br>")
          .AppendLine("<strong>If 'I track this Item' is ON</strong>, WelneNex tag column 'ItTrackItem' " & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItTrackItem", " (column _x_)", " (not in any columns)") & " = 'YES', then the Inventory Asset Account 'ItInventoryAccNo'" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItInventoryAccNo", " (column _x_)", " (not in any columns)") & " and Cost of Goods Sold Account 'ItPurAccNo'" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItPurAccNo", " (column _x_)", " (not in any columns)") & " must be set.<br>")
          .AppendLine(xeroOnLine.getAPIusageDetails("HTML_STATUS"))
          .AppendLine(" <br><small> These are all taken from Xero default settings.</small>")
          .EndSummary()
        End With


        Dim opt As New zWindowManager.SummaryDisplayOptionsClass
        opt.HideCancelALLBut = True

        displayDefaults = (windowManager.frmSummaryDisplay(templateStructControl.GetCurrentAlCell, True, "Product Defaults", sSummaryHTML.GetText, opt) = "OK")

    End Select

  End Function

  ''' <summary>
  ''' Entry point for an account import. The order is: import_Start gate, optional defaults dialog,
  ''' forced cache load, row loop, then a second forced load only when something was added, updated
  ''' or deleted, so later lookups see the new server state.
  ''' </summary>
  Public Sub importAccount()
    If Not multiPost.import_Start Then Exit Sub

    importType = zXeroimportType.xeroAccount

    If multiPost.import_showDefaultsWindows Then
      If Not displayDefaults(SummaryDisplayTypes.accounts) Then
        Exit Sub
      End If
    End If

    ' The account cache must be loaded before the loop. The row handler uses it through
    ' getRecByCode to tell new accounts from existing ones, to find accounts to delete, and to
    ' check that names are unique.
    xeroOnLine.curDB.account.LoadRecsIfNeedBe(True)

    Import_Static_TopLevel("Account")

    If Count_Add <> 0 Or Count_Update <> 0 Or Count_Delete <> 0 Then
      xeroOnLine.curDB.account.LoadRecsIfNeedBe(True)
    End If
  End Sub

  ''' <summary>
  ''' Same sequence as importAccount, for contacts. The contact batch object is also emptied before
  ''' the loop, so rows queued in an earlier run cannot be sent again.
  ''' </summary>
  Public Sub importContact()
    If Not multiPost.import_Start Then Exit Sub

    importType = zXeroimportType.xeroContact

    If multiPost.import_showDefaultsWindows Then
      If Not displayDefaults(SummaryDisplayTypes.contact) Then
        Exit Sub
      End If
    End If

    xeroOnLine.curDB.contact.LoadRecsIfNeedBe(True)
    xeroOnLine.curDB.contactGetPOST.ResetAllCache()

    Import_Static_TopLevel("Contact")

    If Count_Add <> 0 Or Count_Update <> 0 Or Count_Delete <> 0 Then
      xeroOnLine.curDB.contact.LoadRecsIfNeedBe(True)
    End If
  End Sub

  ''' <summary>
  ''' Same sequence, for product items. The product batch is emptied before the product cache is
  ''' loaded.
  ''' </summary>
  Public Sub importItem()
    If Not multiPost.import_Start Then Exit Sub

    importType = zXeroimportType.xeroItem

    If multiPost.import_showDefaultsWindows Then
      If Not displayDefaults(SummaryDisplayTypes.item) Then
        Exit Sub
      End If
    End If

    xeroOnLine.curDB.productGetPOST.ResetAllCache()
    xeroOnLine.curDB.product.LoadRecsIfNeedBe(True)

    Import_Static_TopLevel("Item")

    If Count_Add <> 0 Or Count_Update <> 0 Or Count_Delete <> 0 Then
      xeroOnLine.curDB.product.LoadRecsIfNeedBe(True)
    End If
  End Sub

#Region "Top level routine that loops through all lines"

  ''' <summary>
  ''' Sends the current product or contact batch in one saveAll call and writes a status to every
  ''' batched row. Returns True when DataErrorText is set, meaning the upload failed and the caller
  ''' must stop. False means the batch was handled and the caller may reset its row counter.
  ''' </summary>
  Public Function saveCachedData(ByVal TableName As String, ByRef DataErrorText As String) As Boolean
    ' With importType xeroAccount no branch runs and the result is False, so nothing is sent.
    Select Case importType
      Case zXeroimportType.xeroItem
        With xeroOnLine.curDB.productGetPOST
          windowManager.frmStatusUpdate("Writing:" & .jsonPOSTData.Items.Count & " Product Items to Xero.  Please wait...", "")

          ' When saveAll fails, the batch is not reset and no row gets a status. DataErrorText
          ' takes the service's last error, and the caller shows it.
          If .saveAll() Then

            ' find recs we did not update because key is the same
            Dim NoRecsChanged As Boolean = False
            ' The bulk response may be missing, or may hold no Items. In either case no row can be
            ' matched, and every batched row falls through to the "unchanged" loop below.
            If IsNothing(xeroOnLine.curDB.productGetPOST.jsonBulkGETData) Then
              NoRecsChanged = True
            Else
              If IsNothing(xeroOnLine.curDB.productGetPOST.jsonBulkGETData.Items) Then
                NoRecsChanged = True
              End If
            End If

            If Not NoRecsChanged Then
              ' Batched rows are keyed by item code, and the response entry with the same Code
              ' decides each row's status. OK and WARNING both count as success.
              For Each product In xeroOnLine.curDB.productGetPOST.excelRowList
                ' Got a good update post
                For Each res In xeroOnLine.curDB.productGetPOST.jsonBulkGETData.Items
                  If res.Code = product.Key Then
                    Select Case res.StatusAttributeString
                      Case "OK", "WARNING"

                        writeBackRowStatus(product.Value, "")
                        product.Value.done = True
                        Exit For

                      Case "ERROR"
                        ' Did not write data back correctly!
                        Dim Err As String = ""

                        ' Validation messages are joined with " + ". Two messages A and B become
                        ' "A + B", which is written as the row's error.
                        For Each ValidationErrors In res.ValidationErrors
                          If Err <> "" Then Err += " + "
                          Err += ValidationErrors.Message
                        Next

                        writeBackRowStatus(product.Value, Err)
                        product.Value.done = True

                    End Select
                  End If
                Next
              Next
            End If

            ' anything left is unchanged
            For Each row In xeroOnLine.curDB.productGetPOST.excelRowList
              ' A row with no matching response entry counts as written without change.
              ' writeBackRowStatus still counts it as an add or an update and stores its CRC.
              If Not row.Value.done Then
                writeBackRowStatus(row.Value, "")
              End If
            Next

            ' Empties the batch so the next round of up to cacheCountMax rows starts clean.
            .ResetAllCache()

          Else
            DataErrorText = xeroOnLine.getLastErrorMessage
          End If
        End With

      Case zXeroimportType.xeroContact

        With xeroOnLine.curDB.contactGetPOST
          windowManager.frmStatusUpdate("Writing:" & .jsonPOSTData.Contacts.Count & " Contacts to Xero.  Please wait...", "")

          If .saveAll() Then
            ' find recs we did not update because key is the same
            Dim NoRecsChanged As Boolean = False
            If IsNothing(xeroOnLine.curDB.contactGetPOST.jsonBulkGETData) Then
              NoRecsChanged = True
            Else
              If IsNothing(xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts) Then
                NoRecsChanged = True
              End If
            End If

            ' Column of tag 10, the contact ID column. IDs the service assigns to newly created
            ' contacts are written back here.
            Dim excelIDcolumn As Long = templateStructure.tagDefinitions.GetTagColumnByID(10)

            If Not NoRecsChanged Then
              For Each product In xeroOnLine.curDB.contactGetPOST.excelRowList
                ' Got a good update post
                For Each res In xeroOnLine.curDB.contactGetPOST.jsonBulkGETData.Contacts
                  ' Contacts are matched through isThisAmatch, using the ContactID, ContactNumber,
                  ' AccountNumber and Name copied into the row record when it was queued. A new
                  ' contact has no ID of its own to match on.
                  If product.Value.isThisAmatch(res) Then


                    Select Case res.StatusAttributeString
                      Case "OK", "WARNING"

                        ' Need to write back the contact ID back to Excel 

                        ' There are issues when creating new contacts that do not all have an ID
                        ' To this end we have to match them all up 

                        ' Only written when the cell is empty (new contacts), as duplicate names
                        ' could otherwise match the wrong row
                        Dim ID As String = excelHelper.ActiveSheetGetCellTextByRef(product.Value.excelRow, excelIDcolumn)
                        If ID = "" Then
                          excelHelper.ActiveSheetSetCellTextRef(product.Value.excelRow, excelIDcolumn, res.ContactID)
                        End If

                        writeBackRowStatus(product.Value, "")
                        product.Value.done = True
                        Exit For
                      Case "ERROR"
                        ' Did not write data back correctly!
                        Dim Err As String = ""

                        For Each ValidationErrors In res.ValidationErrors
                          If Err <> "" Then Err += " + "
                          Err += ValidationErrors.Message
                        Next

                        writeBackRowStatus(product.Value, Err)
                        product.Value.done = True

                    End Select
                  End If
                Next
              Next
            End If

            ' anything left is unchanged
            For Each row In xeroOnLine.curDB.contactGetPOST.excelRowList
              If Not row.Value.done Then
                writeBackRowStatus(row.Value, "")
              End If
            Next

            .ResetAllCache()
          Else
            DataErrorText = xeroOnLine.getLastErrorMessage
          End If
        End With

    End Select


    If DataErrorText <> "" Then
      saveCachedData = True
    Else
      saveCachedData = False
    End If

  End Function
  ''' <summary>
  ''' Writes the outcome for a batched row the cursor has already passed. RowCurrent is pointed at
  ''' row.excelRow for the writes and then restored, so the main loop carries on from where it was.
  ''' An empty DataErrorText means success.
  ''' </summary>
  Public Sub writeBackRowStatus(ByVal row As trackExcelUpdateClass, ByVal DataErrorText As String)
    Dim cRow As Long = templateStructure.RowCurrent

    templateStructure.RowCurrent = row.excelRow

    ' On error the row gets a warning, and "ERROR:" plus the text in the status column. The CRC is
    ' not written, so the row is seen as changed again on the next run.
    If DataErrorText <> "" Then
      Count_Error += 1
      templateStructure.RowExtractWriteWarning(DataErrorText)
      templateStructure.RowExtractTagSet(1, "ERROR:" & DataErrorText, True)
    Else
      If row.AddNew Then
        Count_Add += 1
      Else
        Count_Update += 1
      End If

      ' Stores the row's current CRC, so RowCRCCheck skips the row on the next import unless it is
      ' edited.
      templateStructure.RowExtractCRCWrite(0)

      If templateStructure.RowCurrentHasWarnings Then
        ' A row that posted with warnings gets WARNING_POSTED followed by the warning text,
        ' instead of POSTED or UPDATED.
        templateStructure.RowExtractTagSet(1, "WARNING_POSTED" & templateStructure.RowWarning.ToString, True)
      Else
        If row.AddNew Then
          templateStructure.RowExtractTagSet(1, "POSTED", True)
        Else
          templateStructure.RowExtractTagSet(1, "UPDATED", True)
        End If
      End If
    End If

    templateStructure.RowCurrent = cRow
  End Sub

  ''' <summary>
  ''' Runs one import across every sheet or company that multiPost offers. For each pass it walks
  ''' rows until the EOF column is blank and processes only rows whose CRC shows a change. Accounts
  ''' are sent one at a time; items and contacts are batched. It then flushes the batch and moves to
  ''' the next company. At the end it shows the totals, removes queued rows and posts usage figures.
  ''' </summary>
  Public Sub Import_Static_TopLevel(ByVal TableName As String)
    Dim LastRow As Long

    setLastPos("Import_Static_TopLevel : Initialisation " & templateStructure.TemplateType_TypeName, "x")

    ' True when registration applies evaluation restrictions. It enables the record and row limits
    ' checked after each row.
    Dim unlockedVersion As Boolean = CBool(registration.ApplyEvalRestrictions)

    Dim DataErrorText As String = ""

    windowManager.frmStatusShow("Import Data " & templateStructure.TemplateType_TypeName & " " & renbeRio.getCurrentCompanyName, "", "")
    windowManager.frmStatusUpdate("Opening Data Connection", "")

    ' Set to get the Row Structure
    If Not multiPost.import_StartSetTableName(TableName) Then
      ' Without a row structure for the table there is nothing to import. The counters stay
      ' unchanged, so the caller skips its cache reload.
      Exit Sub
    End If

    Dim EOFTagNumber As Long = templateStructure.tagDefinitions.EOFTagNumberID
    LastRow = 0

    Dim EOFJustText As String

    Dim PrimaryKeyColText As String

    Dim DoingAnUpdate As Boolean


    ' Rows queued in the current batch. It is reset only after a successful flush.
    Dim CachedUpdateCount As Long = 0
    Dim AbortProcess As Boolean

    ' Do until we return false in the API, or with templateStructure.RowImportNext
    Do
      ' Called at the start of each company or sheet pass. A False result ends the whole import at
      ' once, with no summary, row deletion or usage posting.
      If Not multiPost.import_BeginImportLoop() Then Exit Sub

      LastErrorPosition2 = "RowGetEOFText "

      ' The EOF column marks data rows. The inner loop runs while its text is not blank, so the
      ' first blank EOF cell ends the sheet.
      EOFJustText = templateStructure.RowGetEOFText()

      PrimaryKeyColText = templateStructure.RowGetPrimaryKeyText()

      ' setup a loop for each line.
      ' Avoid having this code anywhere else.  Just get data here.
      templateStructure.RowImportStartProcess()

      While EOFJustText <> ""

        ' Progress is refreshed only when the counter reaches frmStatusUpdateEvery. With a value
        ' of 10, the counter climbs from 0 to 10 over ten rows, and the eleventh row updates the
        ' form.
        If frmStatusCount = windowManager.frmStatusUpdateEvery Then
          windowManager.frmStatusUpdate("Reading:" & LastRow & " " & PrimaryKeyColText, "Add:" & Count_Add & " , Update:" & Count_Update & ", Warnings:" & templateStructure.WarningCount & " Errors:" & Count_Error)
        End If

        ' double check on each row to see if an error or a warning has already been recorded in current sheet
        If templateStructure.RowClearPOSTEDifNeedBeAndSelect() Then GoTo NextLine

        ' True when the row's CRC differs from the one stored on the sheet, meaning the row is new
        ' or has been edited since its last post. Unchanged rows fall through without being sent.
        DoingAnUpdate = templateStructure.RowCRCCheck

        If DoingAnUpdate Then
          ' Calculated or Import the new Data
          templateStructure.RowImportStartProcess()
          Dim newRecord As Boolean = False
          ' A blank stored CRC means the row was never posted. This flag is passed to the row
          ' handlers as their DoingAnUpdate argument.
          If templateStructure.CRClastCRCwasBlank Then newRecord = True

          Select Case importType

            Case zXeroimportType.xeroAccount

              ' Accounts are saved row by row. The handler returns False only when the user
              ' declines a deletion warning, which ends this company's pass.
              If Not Import_Static_Line_SingleUPdates(TableName, newRecord, PrimaryKeyColText, EOFJustText) Then GoTo EndInput

            Case Else

              Dim savedRecordToCache As Boolean = False
              ' Products and contacts are queued instead. savedRecordToCache is set only when the
              ' record actually entered the batch, so rows that failed validation do not count
              ' toward the flush limit.
              If Not Import_Static_Line_Cached_Update(TableName, newRecord, PrimaryKeyColText, EOFJustText, savedRecordToCache) Then GoTo EndInput

              ' count the rows that need to be saved, but are cached.
              If savedRecordToCache Then CachedUpdateCount += 1

          End Select
        End If

        ' update the form for the user
        If frmStatusCount = windowManager.frmStatusUpdateEvery Then
          ' Time to update the Progress bar
          If windowManager.frmStatusIsStop Then

            ' Stopping leaves the row loop, but rows already in the batch are still flushed below,
            ' so their statuses get written.
            Exit While

          Else
            frmStatusCount = 0
          End If
        Else
          frmStatusCount += 1
        End If

        ' Collect the CRC
        templateStructure.RowImportEndRowProcess()

NextLine:

        ' Move to the Next row and return the EOF.
        templateStructure.RowImportNext()
        ' The move to the next row and the re-read of its EOF and key text happen here for every
        ' row, including rows skipped by the GoTo.
        EOFJustText = templateStructure.RowGetEOFText()

        PrimaryKeyColText = templateStructure.RowGetPrimaryKeyText


        ' Row count shown in the progress message.
        LastRow += 1

        ' Under evaluation restrictions, the run stops once added plus updated records exceed
        ' five, or once the cursor passes row 20. For batched imports the counts only rise when a
        ' batch is written, so until then the row test decides. The jump goes straight to usage
        ' posting, past the summary and row deletion.
        If unlockedVersion Then
          If Count_Add + Count_Update > 5 Or
              (templateStructure.RowCurrent > 20) Then
            registration.DisplayStoppedDueToEvaluationMode()
            GoTo EndCode
          End If
        End If

        ' we only perform a save if we have cache records to save.  
        ' If we have hit the MAX, stop adding to the cache and save the cache.
        If CachedUpdateCount >= cacheCountMax Then

          ' True means the upload failed. Control goes to EndInput, which shows the error and
          ' closes the status form.
          If saveCachedData(TableName, DataErrorText) Then
            GoTo EndInput
          Else
            ' Reset the counter to 0
            CachedUpdateCount = 0
          End If

        End If
      End While

      ' Need to write out any remaining data left in the cache
      If CachedUpdateCount > 0 Then
        ' Final flush of the last partial batch, for example the 50 rows left after two full
        ' batches of 100.
        If saveCachedData(TableName, DataErrorText) Then
          GoTo EndInput
        End If
      End If

EndInput:
      ' Only saveCachedData sets DataErrorText, so this message covers batch failures. Per-row
      ' errors are already written on the sheet.
      If DataErrorText <> "" Then
        MsgBox("Error when commiting cache " & DataErrorText, MsgBoxStyle.Critical, ApplicationName & " : Import " & templateStructure.TemplateType_TypeName)
      End If

      windowManager.frmStatusClose()


      ' Clear any warning that are still loaded from the last record
      templateStructure.RowImportEndProcess()


      ' select any other sheets / companies to process
      AbortProcess = False
      ' Passes the totals to multiPost, which decides whether another company or sheet follows.
      ' True reopens the status form and repeats the outer loop; False ends it. AbortProcess is
      ' passed ByRef, and when set it suppresses the final summary.
      If Not multiPost.import_EndImportLoop(TableName, Count_Add, Count_Update, Count_Delete, Count_Error, AbortProcess) Then
        Exit Do
      Else
        windowManager.frmStatusShow("Import Data " & templateStructure.TemplateType_TypeName & " " & renbeRio.getCurrentCompanyName, "", "")
        windowManager.frmStatusUpdate("Switched Company  " & renbeRio.getCurrentCompanyName, "")
      End If
    Loop

    If Not AbortProcess Then
      Dim DeleteMsg As String = ""
      If Count_Delete > 0 Then
        DeleteMsg = ", " & Count_Delete & " deleted, "
      End If

      Dim txt As String = "Imported " & Count_Add & " new, " & Count_Update & " updated records, with " & DeleteMsg & templateStructure.WarningCount() & " warnings, " & Count_Error & " errors."
      ' When all four counts are zero, no row produced a result, which the message explains by
      ' every row's CRC matching. It names the change-tracking column from tag 2 and offers to
      ' clear it.
      If Count_Add = 0 And Count_Update = 0 And Count_Delete = 0 And Count_Error = 0 Then
        txt += vbCrLf & vbCrLf & "Why has nothing has been updated?" & vbCrLf & vbCrLf &
               "The column " & templateStructure.tagDefinitions.GetTagByID(2).PostransName & " is used to track changes and nothing has changed.  To force an update, you need to delete the numbers out of this column " & templateStructure.tagDefinitions.GetTagByID(2).ExcelColumnLetter & " where appropriate." & vbCrLf & vbCrLf &
               "Would you Like to clear this column and try import ALL again?"

        If MsgBox(txt, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, ApplicationName & " : Import " & templateStructure.TemplateType_TypeName) = MsgBoxResult.Yes Then
          ' Clears the tag 2 column from the first data row down to the current row. Every row
          ' then has a blank CRC and is treated as changed on the next import.
          excelHelper.ActiveSheetClearCellsContentsRef(templateStructure.WelneNex_DataStartRow, templateStructure.tagDefinitions.GetTagByID(2).ExcelColumnNo, templateStructure.RowCurrent, templateStructure.tagDefinitions.GetTagByID(2).ExcelColumnNo, True)

          MsgBox("Press Import to process ALL again...", MsgBoxStyle.Information, ApplicationName & " : Import " & templateStructure.TemplateType_TypeName)
        End If

        'goto the start of the data Row in the 1st column
        postFeedBackHelper.GoToStartRow()
      Else
        ' After a run that changed something, the cursor moves to the last cell before the totals
        ' are shown.
        postFeedBackHelper.PostionToLastCell()
        MsgBox(txt, MsgBoxStyle.Information, ApplicationName & " : Import " & templateStructure.TemplateType_TypeName)
      End If
    End If

    ' delete all rows marked to be deleted....
    deleteRow.ScanAndDeleteAllDetetedLines()

EndCode:

    ' Reached both on normal completion and on an evaluation stop. Posts the current cell
    ' reference in upper case, plus the add, update and delete counts.
    With New zUseStats(settings.NetWorkDirectory, registrationV2.LicenseID)
      .postUseage(UCase(templateStructControl.GetCurrentAlCell), Count_Add, Count_Update, Count_Delete)
    End With

  End Sub
#End Region

#Region "Import single lines"
  ''' <summary>
  ''' Handles one changed product or contact row. It picks the row's key, handles a delete request,
  ''' or else loads or creates the cached record, copies each writable mapped tag into it with
  ''' validation, applies final rules and queues it in the batch. Returns False only when a deletion
  ''' is declined; rows with validation errors still return True.
  ''' </summary>
  Public Function Import_Static_Line_Cached_Update(ByVal TableName As String, ByVal DoingAnUpdate As Boolean, ByVal PrimaryKeyColText As String, ByVal EOFColText As String, ByRef savedRecordToCache As Boolean) As Boolean
    Dim Errors As String = ""

    Dim Import_Static_AllOtherLine As String = "Import_Static_AllOtherLine"
    setLastPos(Import_Static_AllOtherLine & " : Initialisation Start ", "")

    Dim AllErrors As String = ""

    Dim NewRec As Boolean = False

    ' vars to be read from excel
    Dim AdditionalContact(4) As xeroContactRecord.ContactPerson
    For q = 0 To 4
      AdditionalContact(q) = New xeroContactRecord.ContactPerson
    Next

    Select Case importType
      Case zXeroimportType.xeroItem
        ' Items are keyed by the Code column (tag 12), whatever key the caller passed in.
        PrimaryKeyColText = templateStructure.TagRowImportGet(12, NewRec)

      Case zXeroimportType.xeroContact

        ' Find the best key available: contact ID, contact code, account number and then the name
        PrimaryKeyColText = ""
        If templateStructure.TagIsUsed(10) Then
          PrimaryKeyColText = templateStructure.TagRowImportGet(10, NewRec)
        End If

        If PrimaryKeyColText = "" Then
          If templateStructure.TagIsUsed(11) Then
            PrimaryKeyColText = templateStructure.TagRowImportGet(11, NewRec)
          End If
        End If

        If PrimaryKeyColText = "" Then
          If templateStructure.TagIsUsed(14) Then
            PrimaryKeyColText = templateStructure.TagRowImportGet(14, NewRec)
          End If
        End If

        If PrimaryKeyColText = "" Then
          If templateStructure.TagIsUsed(13) Then
            PrimaryKeyColText = templateStructure.TagRowImportGet(13, NewRec)
          End If
        End If

    End Select

    ' A delete request needs the user's confirmation. Declining returns the default False, which
    ' stops this company's pass in Import_Static_TopLevel.
    If templateStructure.RowGetShouldDelete Then
      Dim deleted As Boolean = False
      If Not templateStructure.warnAboutDeletion(0) Then Exit Function

      Select Case importType
        Case zXeroimportType.xeroItem
          ' An item must be found in the cache before deletion is tried; otherwise the row gets
          ' the "already been deleted" error. Contacts go straight to deleteByCode.
          If xeroOnLine.curDB.product.getRecByCode(PrimaryKeyColText) Then
            deleted = xeroOnLine.curDB.product.deleteByCode(PrimaryKeyColText)
          Else

            Errors = "Cannot find in Cache to delete.  Has it already been deleted?"
          End If
        Case zXeroimportType.xeroContact
          deleted = xeroOnLine.curDB.contact.deleteByCode(PrimaryKeyColText)
      End Select

      ' A successful delete is counted, labels the current row DELETED and may queue the row for
      ' removal. Any failure counts one error and writes DELETE_NOTALLOWED, or ERROR: plus the
      ' reason, to the status column. Both paths return True, so the import continues.
      If deleted And Errors = "" Then
        Count_Delete += 1
        deleteRow.deletedRow(0, 0)
        Import_Static_Line_Cached_Update = True
      Else
        ' Otherwise write back the command NOT ALLOWED as we cannot delete these core Xero name files
        Count_Error += 1
        If Errors = "" Then
          Errors = "DELETE_NOTALLOWED"
        Else
          Errors = "ERROR:" & Errors
        End If
        templateStructure.RowExtractTagSet(1, Errors, True)
        Import_Static_Line_Cached_Update = True
      End If

      Exit Function
    End If


    Select Case importType
      Case zXeroimportType.xeroItem
        ' When the code is not in the item cache, a new item starts from an empty record. When it
        ' is found, product.rec is edited in place, with the fields below cleared first.
        NewRec = Not xeroOnLine.curDB.product.getRecByCode(PrimaryKeyColText)
        If NewRec Then
          xeroOnLine.curDB.product.rec = New xeroProductItemRecord.Item
        Else
          ' Clear down any Items to the record so it will become unset on the update
          With xeroOnLine.curDB.product.rec
            .PurchaseDetails = Nothing
            .SalesDetails = Nothing
            .InventoryAssetAccountCode = ""
            .PurchaseDescription = ""
            .Description = ""
          End With
        End If

      Case zXeroimportType.xeroContact
        ' The chosen key goes to getRecByID. When nothing is found, a new contact with blank
        ' sub-records is started, giving the phone and address slots that tags 40 to 77 write
        ' into.
        NewRec = Not xeroOnLine.curDB.contact.getRecByID(PrimaryKeyColText)
        If NewRec Then
          xeroOnLine.curDB.contact.rec = New xeroContactRecord.Contact
          xeroOnLine.curDB.contact.rec.createBlankSubRecords()
        End If

    End Select

    setLastPos(Import_Static_AllOtherLine & " : Initialisation Do Tags ", "")


    ' The template's tag list drives this loop. Each tag with a sheet column that is not read-only
    ' is read for the current row and applied by its TagID. The value-setting cases depend on
    ' tagList order.
    For Each Tag In templateStructure.tagDefinitions.tagList
      With Tag.Value
        ' On a developer machine, a tag flagged STOPcode breaks into the debugger here.
        If runningOnDevMachine Then
          If Tag.Value.STOPcode Then Stop
        End If

        If Tag.Value.ExcelColumnNo > 0 Then
          If Not Tag.Value.ReadOnlyValue Then
            setLastPos(Import_Static_AllOtherLine & " : get value", "X")

            ' Unlike the check above, this one is not limited to developer machines.
            If Tag.Value.STOPcode Then Stop

            ' #############################################################################################
            Dim ClcVal As Object = templateStructure.TagRowImportGet(Tag.Value, NewRec, False, True, False, True)

            ' Cannot have manual resource entry in a bulk insert.  Can only set the defaults not dynamic ones.
            setLastPos("Reading Manualy " & .PostransName & " in cell " & Tag.Value.ExcelColumnLetter & templateStructure.RowCurrent, "X")

            If runningOnDevMachine Then
              If .STOPcode Then Stop
            End If

            Select Case importType
              Case zXeroimportType.xeroItem

                With xeroOnLine.curDB.product.rec
                  Select Case Tag.Value.TagID

                    Case 9
                      .IsTrackedAsInventory = ClcVal

                    Case 11
                      .ItemID = ClcVal

                    Case 12 ' "Code"
                      .Code = ClcVal

                    Case 13 ' "Name"
                      .Name = ClcVal

                    Case 15 ' "IsPurchased"
                      .IsPurchased = ClcVal

                    Case 16 ' "PurchaseDetails.UnitPrice"
                      .createPurchaseDetailsIfNeedBe()
                      .PurchaseDetails.UnitPrice = ClcVal

                    Case 17 ' "PurchaseDetails.AccountCode"

                      ' The purchase account is applied only when IsPurchased is already set. That
                      ' relies on the IsPurchased tag (15) and the tracked flag (tag 9) coming
                      ' before tag 17 in tagList.
                      If .IsPurchased Then
                        Dim codeTxt As String = ClcVal
                        Tools.Text.ExtractCodeIfNeedBe(codeTxt, ",")
                        ClcVal = codeTxt

                        If ClcVal <> "" Then
                          If xeroOnLine.curDB.account.validate(ClcVal, xeroAccountCached.account_FilterType.Purchases, Errors, False, "") Then
                            .createPurchaseDetailsIfNeedBe()

                            ' A tracked item sends the account as its cost-of-goods account and
                            ' clears the plain account code; an untracked item does the reverse.
                            ' This tag never leaves both set.
                            If .IsTrackedAsInventory Then
                              .PurchaseDetails.COGSAccountCode = ClcVal
                              .PurchaseDetails.AccountCode = Nothing

                            Else
                              .PurchaseDetails.AccountCode = ClcVal
                              .PurchaseDetails.COGSAccountCode = Nothing

                            End If
                          Else
                            Errors = "Purchase " & Errors
                          End If
                        End If
                      End If

                    Case 21 ' "IsSold"
                      .IsSold = ClcVal

                    Case 30 ' "InventoryAssetAccountCode"
                      ' for tracking money we have to use an Asset A/c..

                      If .IsTrackedAsInventory Then
                        ' Only tracked items take an inventory asset account. Validation uses the
                        ' INVENTORY filter text and, unlike the purchase account, has no blank
                        ' check first, so a blank cell on a tracked item still goes to validation.
                        Dim codeTxt As String = ClcVal
                        Tools.Text.ExtractCodeIfNeedBe(codeTxt, ",")
                        ClcVal = codeTxt

                        If xeroOnLine.curDB.account.validate(ClcVal, xeroAccountCached.account_FilterType.Normal, Errors, True, "INVENTORY") Then
                          .createPurchaseDetailsIfNeedBe()
                          .InventoryAssetAccountCode = ClcVal
                        Else
                          Errors = "Inventory " & Errors
                        End If
                      End If

                    Case 18 ' "PurchaseDetails.TaxType"

                      If .IsPurchased Then
                        Dim codeTxt As String = ClcVal
                        Tools.Text.ExtractCodeIfNeedBe(codeTxt, ",")
                        ClcVal = codeTxt

                        If ClcVal <> "" Then
                          Dim taxCode As String = ""
                          ' The tax validator returns the service's tax type in taxCode, and that
                          ' value is stored rather than the cell text.
                          If xeroOnLine.curDB.tax.validate(ClcVal, xeroTaxCode.tax_FilterType.Purchases, Errors, taxCode, True) Then
                            .createPurchaseDetailsIfNeedBe()
                            .PurchaseDetails.TaxType = taxCode
                          Else
                            Errors = "Purchase " & Errors
                          End If
                        End If
                      End If

                    Case 19 ' "PurchaseDescription"
                      If .IsPurchased Then .PurchaseDescription = ClcVal

                    Case 22 ' "SalesDetails.UnitPrice"
                      ' Sales tags 22 to 25 apply only when IsSold was set by tag 21 earlier in
                      ' the loop.
                      If .IsSold Then
                        .createSalesDetailsIfNeedBe()
                        .SalesDetails.UnitPrice = ClcVal
                      End If

                    Case 23 ' "SalesDetails.AccountCode"
                      If .IsSold Then
                        Dim codeTxt As String = ClcVal
                        Tools.Text.ExtractCodeIfNeedBe(codeTxt, ",")
                        ClcVal = codeTxt

                        If ClcVal <> "" Then
                          If xeroOnLine.curDB.account.validate(ClcVal, xeroAccountCached.account_FilterType.Sales, Errors, False, "") Then
                            .createSalesDetailsIfNeedBe()
                            .SalesDetails.AccountCode = ClcVal
                          Else
                            Errors = "Sales " & Errors
                          End If
                        End If
                      End If

                    Case 24 ' "SalesDetails.TaxType"
                      If .IsSold Then
                        Dim codeTxt As String = ClcVal
                        Tools.Text.ExtractCodeIfNeedBe(codeTxt, ",")
                        ClcVal = codeTxt

                        Dim taxCode As String = ""
                        If ClcVal <> "" Then
                          If xeroOnLine.curDB.tax.validate(ClcVal, xeroTaxCode.tax_FilterType.Sales, Errors, taxCode, True) Then
                            .createSalesDetailsIfNeedBe()
                            .SalesDetails.TaxType = taxCode
                          Else
                            Errors = "Sales " & Errors
                          End If
                        End If
                      End If

                    Case 25 ' "Description"
                      ' The description is kept only for sold items, matching the clearing done
                      ' before the loop.
                      If .IsSold Then .Description = ClcVal

                  End Select
                End With

              Case zXeroimportType.xeroContact
                With xeroOnLine.curDB.contact.rec
                  Select Case Tag.Value.TagID

                    Case 10 ' "ContactId"
                      .ContactID = ClcVal

                    Case 11 ' "ContactCode"
                      .ContactNumber = ClcVal
                    Case 13 ' ContactName
                      .Name = ClcVal

                    Case 14 ' "AccountNumber"
                      .AccountNumber = ClcVal

                    Case 15
                      .FirstName = ClcVal
                    Case 16
                      .LastName = ClcVal
                    Case 17
                      .EmailAddress = ClcVal

                    Case 18
                      AdditionalContact(0).IncludeInEmails = ClcVal
                    Case 129
                      AdditionalContact(0).FirstName = ClcVal
                    Case 130
                      AdditionalContact(0).LastName = ClcVal
                    Case 131
                      AdditionalContact(0).EmailAddress = ClcVal

                    Case 20
                      AdditionalContact(1).FirstName = ClcVal
                    Case 21
                      AdditionalContact(1).LastName = ClcVal
                    Case 22
                      AdditionalContact(1).EmailAddress = ClcVal
                    Case 23
                      AdditionalContact(1).IncludeInEmails = ClcVal

                    Case 25
                      AdditionalContact(2).FirstName = ClcVal
                    Case 26
                      AdditionalContact(2).LastName = ClcVal
                    Case 27
                      AdditionalContact(2).EmailAddress = ClcVal
                    Case 28
                      AdditionalContact(2).IncludeInEmails = ClcVal

                    Case 30
                      AdditionalContact(3).FirstName = ClcVal
                    Case 31
                      AdditionalContact(3).LastName = ClcVal
                    Case 32
                      AdditionalContact(3).EmailAddress = ClcVal
                    Case 33
                      AdditionalContact(3).IncludeInEmails = ClcVal

                    Case 35
                      AdditionalContact(4).FirstName = ClcVal
                    Case 36
                      AdditionalContact(4).LastName = ClcVal
                    Case 37
                      AdditionalContact(4).EmailAddress = ClcVal
                    Case 38
                      AdditionalContact(4).IncludeInEmails = ClcVal

                    Case 40
                      .Phones(1).PhoneCountryCode = ClcVal
                    Case 41
                      .Phones(1).PhoneAreaCode = ClcVal
                    Case 42
                      .Phones(1).PhoneNumber = ClcVal

                    Case 44
                      .Phones(0).PhoneCountryCode = ClcVal
                    Case 45
                      .Phones(0).PhoneAreaCode = ClcVal
                    Case 46
                      .Phones(0).PhoneNumber = ClcVal

                    Case 48
                      .Phones(2).PhoneCountryCode = ClcVal
                    Case 49
                      .Phones(2).PhoneAreaCode = ClcVal
                    Case 50
                      .Phones(2).PhoneNumber = ClcVal

                    Case 52
                      .Phones(3).PhoneCountryCode = ClcVal
                    Case 53
                      .Phones(3).PhoneAreaCode = ClcVal
                    Case 54
                      .Phones(3).PhoneNumber = ClcVal

                    Case 56
                      .SkypeUserName = ClcVal

                    Case 57
                      .Website = ClcVal

                    Case 59
                      .Addresses(1).AttentionTo = ClcVal

                    Case 60
                      .Addresses(1).AddressLine1 = ClcVal

                    Case 61
                      .Addresses(1).AddressLine2 = ClcVal

                    Case 62
                      .Addresses(1).AddressLine3 = ClcVal

                    Case 63
                      .Addresses(1).AddressLine4 = ClcVal

                    Case 64
                      .Addresses(1).City = ClcVal

                    Case 65
                      .Addresses(1).Region = ClcVal

                    Case 66
                      .Addresses(1).PostalCode = ClcVal

                    Case 67
                      .Addresses(1).Country = ClcVal



                    Case 69
                      .Addresses(0).AttentionTo = ClcVal

                    Case 70
                      .Addresses(0).AddressLine1 = ClcVal

                    Case 71
                      .Addresses(0).AddressLine2 = ClcVal

                    Case 72
                      .Addresses(0).AddressLine3 = ClcVal

                    Case 73
                      .Addresses(0).AddressLine4 = ClcVal

                    Case 74
                      .Addresses(0).City = ClcVal

                    Case 75
                      .Addresses(0).Region = ClcVal

                    Case 76
                      .Addresses(0).PostalCode = ClcVal

                    Case 77
                      .Addresses(0).Country = ClcVal

                    Case 79 ' "AccountsReceivableTaxType"

                      Dim codeTxt As String = ""
                      ' Validated against sales tax types; the converted code from validate is
                      ' stored. Tags 79 and 89 both feed AccountsReceivableTaxType, so whichever
                      ' comes later in tagList sets the final value.
                      If xeroOnLine.curDB.tax.validate(ClcVal, xeroTaxCode.tax_FilterType.Sales, Errors, codeTxt, True) Then
                        .AccountsReceivableTaxType = codeTxt
                      End If

                    Case 80 ' Sales default account

                      ' A blank cell leaves the default sales account as it was on the record.
                      If ClcVal <> "" Then
                        If xeroOnLine.curDB.account.validate(ClcVal, xeroAccountCached.account_FilterType.Sales, Errors, False, "") Then
                          .SalesDefaultAccountCode = ClcVal
                        End If
                      End If

                    Case 81
                      If ClcVal <> "" Then
                        ' The option must belong to tracking category 1. The category name comes
                        ' from the tracking cache, and the option name from the cell.
                        If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(ClcVal, 1, Errors, False) Then

                          If .SalesTrackingCategories.Count <= 1 Then .createSalesTrackingCategory()
                          .SalesTrackingCategories(0).TrackingCategoryName = xeroOnLine.curDB.trackingCategory.getTrackingCatName(1)
                          .SalesTrackingCategories(0).TrackingOptionName = ClcVal
                        End If
                      End If

                    Case 82
                      If ClcVal <> "" Then
                        If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(ClcVal, 2, Errors, False) Then
                          If .SalesTrackingCategories.Count <= 2 Then .createSalesTrackingCategory()
                          .SalesTrackingCategories(1).TrackingCategoryName = xeroOnLine.curDB.trackingCategory.getTrackingCatName(2)
                          .SalesTrackingCategories(1).TrackingOptionName = ClcVal
                        End If
                      End If


                    Case 83 ' "AccountsPayableTaxType"
                      Dim codeTxt As String = ""
                      ' Validated against purchase tax types; the converted code is stored.
                      If xeroOnLine.curDB.tax.validate(ClcVal, xeroTaxCode.tax_FilterType.Purchases, Errors, codeTxt, True) Then
                        .AccountsPayableTaxType = codeTxt
                      End If

                    Case 84 ' Purchases default account

                      If ClcVal <> "" Then
                        If xeroOnLine.curDB.account.validate(ClcVal, xeroAccountCached.account_FilterType.Purchases, Errors, False, "") Then
                          .PurchasesDefaultAccountCode = ClcVal
                        End If
                      End If

                    Case 85
                      If ClcVal <> "" Then
                        If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(ClcVal, 1, Errors, False) Then
                          If .PurchasesTrackingCategories.Count <= 1 Then .createPurchaseTrackingCategory()
                          .PurchasesTrackingCategories(0).TrackingCategoryName = xeroOnLine.curDB.trackingCategory.getTrackingCatName(1)
                          .PurchasesTrackingCategories(0).TrackingOptionName = ClcVal
                        End If
                      End If

                    Case 86
                      If ClcVal <> "" Then
                        If xeroOnLine.curDB.trackingCategory.validateAndGetTrackingOptionID(ClcVal, 2, Errors, False) Then
                          If .PurchasesTrackingCategories.Count <= 2 Then .createPurchaseTrackingCategory()
                          .PurchasesTrackingCategories(1).TrackingCategoryName = xeroOnLine.curDB.trackingCategory.getTrackingCatName(2)
                          .PurchasesTrackingCategories(1).TrackingOptionName = ClcVal
                        End If
                      End If

                    Case 88 ' Tax number
                      If ClcVal <> "" Then
                        .TaxNumber = ClcVal
                      End If

                    Case 89 ' "AccountsReceivableTaxType"
                      Dim codeTxt As String = ""
                      If xeroOnLine.curDB.tax.validate(ClcVal, xeroTaxCode.tax_FilterType.Sales, Errors, codeTxt, True) Then
                        .AccountsReceivableTaxType = codeTxt
                      End If

                    Case 93 ' Discount
                      ' The payment-term checks below treat -9999 as "not filled in". The same
                      ' marker here leaves the discount unchanged.
                      If ClcVal <> -9999 Then
                        .Discount = ClcVal
                      End If

                    Case 94 ' Currency code
                      If ClcVal <> "" Then
                        If xeroOnLine.curDB.currency.validate(ClcVal, Errors, False) Then
                          .DefaultCurrency = ClcVal
                        End If
                      End If

                      ' use this as the Bank Account Number
                    Case 95
                      ' The bank account number and name, and tags 119 to 121, all write into one
                      ' BatchPayments object created on first use.
                      If ClcVal <> "" Then
                        .createBatchPaymentsIfNeedBe()
                        .BatchPayments.BankAccountNumber = ClcVal
                      End If

                    Case 96
                      If ClcVal <> "" Then
                        .createBatchPaymentsIfNeedBe()
                        .BatchPayments.BankAccountName = ClcVal
                      End If

                    Case 99 ' Branding theme
                      If ClcVal <> "" Then

                        Dim L_ID As String = ""
                        ' docTheme.validate returns the theme's ID in L_ID; both the name and the
                        ' ID are stored.
                        If xeroOnLine.curDB.docTheme.validate(ClcVal, L_ID, Errors, xeroBanding.branding_FilterType.[Default], False) Then
                          .createBrandingIfNeedBe()
                          .BrandingTheme.Name = ClcVal
                          .BrandingTheme.BrandingThemeID = L_ID
                        End If
                      End If

                    Case 100
                      ' Only Nothing is skipped here, so a -9999 day still reaches PaymentTerms
                      ' and is resolved by the checks after the loop.
                      If Not IsNothing(ClcVal) Then
                        .createSalesPaymentTermsIfNeedBe()
                        .PaymentTerms.Sales.Day = ClcVal
                      End If


                    Case 101
                      ' xeroPaymentType_DAYSAFTERBILLMONTH, xeroPaymentType_DAYSAFTERBILLDATE, xeroPaymentType_DAYSAFTEROTHERMONTH, xeroPaymentType_OFCURRENTMONTH

                      If ClcVal <> "" Then
                        If Tag.Value.GetStringPair_Validate(ClcVal, True, Errors) Then
                          .createSalesPaymentTermsIfNeedBe()
                          ' The type is accepted only if it passes the tag's value-pair check. It
                          ' is then upper-cased and converted by PaymentTypeConvertFromSimple.
                          .PaymentTerms.Sales.Type = .PaymentTypeConvertFromSimple(UCase(ClcVal))
                        End If
                      End If

                    Case 102
                      If Not IsNothing(ClcVal) Then
                        .createPurchasePaymentTermsIfNeedBe()
                        .PaymentTerms.Bills.Day = ClcVal
                      End If

                    Case 103

                      If ClcVal <> "" Then
                        If Tag.Value.GetStringPair_Validate(ClcVal, True, Errors) Then
                          .createPurchasePaymentTermsIfNeedBe()
                          .PaymentTerms.Bills.Type = .PaymentTypeConvertFromSimple(UCase(ClcVal))
                        End If
                      End If

                    Case 119
                      If ClcVal <> "" Then
                        .createBatchPaymentsIfNeedBe()
                        .BatchPayments.Details = ClcVal
                      End If

                    Case 120
                      If ClcVal <> "" Then
                        .createBatchPaymentsIfNeedBe()
                        .BatchPayments.Code = ClcVal
                      End If

                    Case 121
                      If ClcVal <> "" Then
                        .createBatchPaymentsIfNeedBe()
                        .BatchPayments.Reference = ClcVal
                      End If


                    ' Up to five group tags. Each name is turned into a group ID through the
                    ' contact group cache.
                    Case 201 To 205 ' Contact groups
                      If ClcVal <> "" Then
                        Dim contactGroup As xeroContactRecord.ContactGroup = New xeroContactRecord.ContactGroup
                        contactGroup.Name = ClcVal
                        contactGroup.ContactGroupID = xeroOnLine.curDB.ContactGroup.GetIDByName(ClcVal)
                        ' A short or empty ID means the name was not found. For example, an
                        ' unknown name returning "" has length 0 and fails the row with Invalid
                        ' Group.
                        If contactGroup.ContactGroupID.Length < 5 Then
                          ' We have an issue with the group not being there
                          Errors = "Invalid Group '" & ClcVal & "'"
                        Else
                          .ContactGroups.Add(contactGroup)
                        End If
                      End If


                  End Select
                End With
            End Select
          End If
        End If

        ' Errors are joined with " & " into AllErrors. Any text in AllErrors keeps the row out of
        ' the batch.
        If Errors <> "" Then
          If AllErrors <> "" Then AllErrors += " & "
          AllErrors += Errors
        End If
      End With
    Next


    templateStructure.RowImportEndProcess()

    setLastPos(Import_Static_AllOtherLine & " : End of process", "X")

    ' The record is not queued. The row is counted as one error and marked with ERROR: in the
    ' status column.
    If AllErrors <> "" Then
      Count_Error += 1
      templateStructure.RowExtractWriteWarning(Errors)
      templateStructure.RowExtractTagSet(1, "ERROR:" & Errors, True)
    Else
      Select Case importType
        Case zXeroimportType.xeroItem

          ' Need to set a few more NULLs on update
          With xeroOnLine.curDB.product.rec
            ' Cleared so a status left on the cached record is not sent back with the update.
            .StatusAttributeString = Nothing

            ' A tracked item needs a cost-of-goods account and an inventory asset account; tag 17
            ' sets the former only when IsPurchased. If either is missing, Exit Select skips
            ' queuing, and the message is written by the Errors check at the end.
            If .IsTrackedAsInventory Then
              If xeroOnLine.curDB.account.isValueNothing(.PurchaseDetails.COGSAccountCode) Then
                Errors = "If 'Track inventory item' is on, then need 'ItPurAccNo' " & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItPurAccNo", " (column _x_)", " (not in any columns)") & " and 'ItPurThis' " & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItPurThis", " (column _x_)", " (not in any columns)") & " setting."
                Exit Select
              ElseIf .InventoryAssetAccountCode = "" Then
                Errors = "If 'Track inventory item' is on, then need Invertory Nom Account in ItInventoryAccNo" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("ItInventoryAccNo", " (column _x_)", " (not in any columns)")
                Exit Select
              End If
            End If

            ' In a single-line If, both statements after the colon are conditional. A
            ' non-purchased item sends no purchase details or description, and a non-sold item
            ' sends no sales details, as the summary dialog tells the user.
            If Not .IsPurchased Then .PurchaseDetails = Nothing : .PurchaseDescription = Nothing
            If Not .IsSold Then .SalesDetails = Nothing

          End With

          With xeroOnLine.curDB.productGetPOST
            ' The batch entry records the sheet row and whether the record is new. saveCachedData
            ' uses these to write the status to the right row and to count it as an add or an
            ' update.
            Dim extraData As New trackExcelUpdateClass
            extraData.excelRow = templateStructure.RowCurrent
            extraData.AddNew = NewRec
            ' addRecordToUpdate may set Errors. Only a True result counts toward the flush limit.
            If .addRecordToUpdate(xeroOnLine.curDB.product.rec, extraData, Errors) Then
              savedRecordToCache = True
            End If
          End With

        Case zXeroimportType.xeroContact
          ' An additional person is added only when a first or last name is present; an email
          ' address on its own is dropped.
          For q = 0 To 4
            If AdditionalContact(q).FirstName <> "" Or
                AdditionalContact(q).LastName <> "" Then

              Dim newContact = New xeroContactRecord.ContactPerson
              newContact.FirstName = AdditionalContact(q).FirstName
              newContact.LastName = AdditionalContact(q).LastName
              newContact.IncludeInEmails = AdditionalContact(q).IncludeInEmails
              newContact.EmailAddress = AdditionalContact(q).EmailAddress
              xeroOnLine.curDB.contact.rec.ContactPersons.Add(newContact)
            End If
          Next

          With xeroOnLine.curDB.contact.rec
            ' Cleared so a status left on the cached record is not sent back.
            .StatusAttributeString = Nothing
            ' Contact ID must be an autoNumber or a null
            If .ContactID = "" Then
              .ContactID = Nothing
            End If

            'Look for inoperable changes to the payment terms
            If Not IsNothing(.PaymentTerms) Then
              If Not IsNothing(.PaymentTerms.Bills) Then
                ' A term with a blank type and a -9999 day was not filled in on the sheet, so it
                ' is removed and leaves the service's value unchanged. Setting one of the two
                ' without the other is an error, and Exit Select then skips queuing.
                If .PaymentTerms.Bills.Type = "" And .PaymentTerms.Bills.Day = -9999 Then
                  ' Nothing defined.  No change to this
                  .PaymentTerms.Bills = Nothing
                Else
                  If Tools.Text.NullToBlank(.PaymentTerms.Bills.Type, "") = "" And .PaymentTerms.Bills.Day <> -9999 Then
                    ' We have a conflict
                    Errors = "Purchase Payment Terms type is not set, but days are.  Both values must be set" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("CoPuDueType", " (column _x_)", " (not in any columns)")
                    Exit Select
                  ElseIf Tools.Text.NullToBlank(.PaymentTerms.Bills.Type, "") <> "" And .PaymentTerms.Bills.Day = -9999 Then
                    ' We have a conflict
                    Errors = "Purchase Payment Terms days is not set, but the type is.  Both values must be set" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("CoPuDueDay", " (column _x_)", " (not in any columns)")
                    Exit Select
                  End If

                  If .PaymentTerms.Bills.Day = -9999 Then
                    .PaymentTerms.Bills.Day = 0
                  End If
                End If
              End If
            End If

            If Not IsNothing(.PaymentTerms) Then
              If Not IsNothing(.PaymentTerms.Sales) Then
                If .PaymentTerms.Sales.Type = "" And .PaymentTerms.Sales.Day = -9999 Then
                  ' Nothing defined.  No change to this
                  .PaymentTerms.Sales = Nothing
                Else
                  If Tools.Text.NullToBlank(.PaymentTerms.Sales.Type, "") = "" And .PaymentTerms.Sales.Day <> -9999 Then
                    ' We have a conflict
                    Errors = "Sales Payment Terms type is not set, but days are.  Both values must be set" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("CoSaDueDay", " (column _x_)", " (not in any columns)")
                    Exit Select
                  ElseIf Tools.Text.NullToBlank(.PaymentTerms.Sales.Type, "") <> "" And .PaymentTerms.Sales.Day = -9999 Then
                    ' We have a conflict
                    Errors = "Sales Payment Terms days is not set, but the type is.  Both values must be set" & templateStructure.tagDefinitions.getTagExcelColumnTextByWelneNexName("CoSaDueDay", " (column _x_)", " (not in any columns)")
                    Exit Select
                  End If

                  If .PaymentTerms.Sales.Day = -9999 Then
                    .PaymentTerms.Sales.Day = 0
                  End If
                End If
              End If
            End If

          End With


          ' Same row and new-record details as for items. The identifying fields below are copied
          ' after a blank ContactID was turned into Nothing, so a new contact's entry carries no
          ' ID.
          Dim extraData As New trackExcelUpdateClass
          extraData.excelRow = templateStructure.RowCurrent
          extraData.AddNew = NewRec

          ' Get all contact data for this row, used to match the result back to the row
          extraData.ContactID = xeroOnLine.curDB.contact.rec.ContactID
          extraData.ContactNumber = xeroOnLine.curDB.contact.rec.ContactNumber
          extraData.AccountNumber = xeroOnLine.curDB.contact.rec.AccountNumber
          extraData.Name = xeroOnLine.curDB.contact.rec.Name

          With xeroOnLine.curDB.contactGetPOST

            If .addRecordToUpdate(xeroOnLine.curDB.contact.rec, extraData, Errors) Then
              ' savedRecordToCache used to see if we need to save when busy importing in cached mode.
              savedRecordToCache = True
            End If

          End With
      End Select

      LastErrorPosition2 = "Done"

      ' Errors from the final checks or from addRecordToUpdate mark the row as an error, even
      ' though every tag passed validation.
      If Errors <> "" Then
        Count_Error += 1
        templateStructure.RowExtractWriteWarning(Errors)
        templateStructure.RowExtractTagSet(1, "ERROR:" & Errors, True)
      End If
    End If

    ' Returned on every path except a declined deletion.
    Import_Static_Line_Cached_Update = True

  End Function

  ''' <summary>
  ''' Handles account rows with the same reading and validation pattern as the batched handler, but
  ''' each account is sent at once with saveAll. The CRC, counters and status are written here
  ''' rather than through writeBackRowStatus. Returns False only when a deletion is declined.
  ''' </summary>
  Public Function Import_Static_Line_SingleUPdates(ByVal TableName As String, ByVal DoingAnUpdate As Boolean, ByVal PrimaryKeyColText As String, ByVal EOFColText As String) As Boolean
    Dim Errors As String = ""

    Dim Import_Static_AllOtherLine As String = "Import_Static_AllOtherLine"
    setLastPos(Import_Static_AllOtherLine & " : Initialisation Start ", "")

    Dim AllErrors As String = ""

    Dim NewRec As Boolean = False

    Select Case importType
      Case zXeroimportType.xeroAccount

        ' Accounts are keyed by the code in tag 14.
        PrimaryKeyColText = templateStructure.TagRowImportGet(14, NewRec)

    End Select


    If templateStructure.RowGetShouldDelete Then
      Dim deleted As Boolean = False
      If Not templateStructure.warnAboutDeletion(0) Then Exit Function

      Select Case importType
        Case zXeroimportType.xeroAccount
          If xeroOnLine.curDB.account.getRecByCode(PrimaryKeyColText) Then
            deleted = xeroOnLine.curDB.account.deleteByCode(PrimaryKeyColText)
          Else

            Errors = "Cannot find in Cache to delete.  Has it already been deleted?"
          End If
      End Select

      If deleted And Errors = "" Then
        Count_Delete += 1
        deleteRow.deletedRow(0, 0)
        Import_Static_Line_SingleUPdates = True
      Else
        ' Otherwise write back the command NOT ALLOWED as we cannot delete these core Xero name files
        Count_Error += 1
        If Errors = "" Then
          Errors = "DELETE_NOTALLOWED"
        Else
          Errors = "ERROR:" & Errors
        End If

        templateStructure.RowExtractTagSet(1, Errors, True)
        Import_Static_Line_SingleUPdates = True
      End If

      Exit Function
    End If

    Select Case importType
      Case zXeroimportType.xeroAccount
        ' A code not in the account cache means a new account, which starts from an empty
        ' accountClass.
        NewRec = Not xeroOnLine.curDB.account.getRecByCode(PrimaryKeyColText)
        If NewRec Then
          xeroOnLine.curDB.account.rec = New xeroAccountCached.accountClass
        End If
    End Select

    setLastPos(Import_Static_AllOtherLine & " : Initialisation Do Tags ", "")

    For Each Tag In templateStructure.tagDefinitions.tagList
      With Tag.Value
        If runningOnDevMachine Then
          If Tag.Value.STOPcode Then Stop
        End If

        If Tag.Value.ExcelColumnNo > 0 Then
          If Not Tag.Value.ReadOnlyValue Then
            setLastPos(Import_Static_AllOtherLine & " : get value", "X")

            If Tag.Value.STOPcode Then Stop

            ' #############################################################################################
            Dim ClcVal As Object = templateStructure.TagRowImportGet(Tag.Value, NewRec, False, True, False, True)

            ' Cannot have manual resource entry in a bulk insert.  Can only set the defaults not dynamic ones.
            setLastPos("Reading Manualy " & .PostransName & " in cell " & Tag.Value.ExcelColumnLetter & templateStructure.RowCurrent, "X")

            If runningOnDevMachine Then
              If .STOPcode Then Stop
            End If

            Select Case importType

              Case zXeroimportType.xeroAccount
                With xeroOnLine.curDB.account.rec
                  Select Case Tag.Value.TagID
                    Case 11
                      .AccountID = ClcVal
                    Case 13
                      ' The account type is accepted only if it passes the tag's value-pair check.
                      If Tag.Value.GetStringPair_Validate(ClcVal, True, Errors) Then
                        .Type = ClcVal
                      End If

                    Case 14
                      .Code = ClcVal
                    Case 15
                      .Name = ClcVal

                      ' A new account's name must not already be in the account cache. Any ID
                      ' found for the name fails the row.
                      If NewRec Then
                        If xeroOnLine.curDB.account.GetIDByName(ClcVal) <> "" Then
                          Errors = "Name '" & ClcVal & "' is not unique"
                        End If
                      End If

                    Case 16
                      .Description = ClcVal
                    Case 18
                      If ClcVal <> "" Then

                        Dim codeTxt As String = ""
                        If xeroOnLine.curDB.tax.validate(ClcVal, xeroTaxCode.tax_FilterType.Normal, Errors, codeTxt, False) Then
                          .TaxType = codeTxt

                        End If

                      End If

                    Case 19
                      .EnablePaymentsToAccount = ClcVal
                    Case 21
                      .ShowInExpenseClaims = ClcVal
                    Case 20
                      .AddToWatchlist = ClcVal

                    Case 23
                      If ClcVal <> "" Then
                        If xeroOnLine.curDB.currency.validate(ClcVal, Errors, False) Then
                          .CurrencyCode = ClcVal
                        End If
                      End If

                    Case 24 ' Bank account type
                      If ClcVal <> "" Then
                        If Tag.Value.GetStringPair_Validate(ClcVal, True, Errors) Then
                          .BankAccountType = ClcVal
                        End If
                      End If
                    Case 25 ' Bank account number
                      .BankAccountNumber = ClcVal

                  End Select
                End With

            End Select

          End If
        End If

        If Errors <> "" Then
          If AllErrors <> "" Then AllErrors += " & "
          AllErrors += Errors
        End If
      End With
    Next


    templateStructure.RowImportEndProcess()

    setLastPos(Import_Static_AllOtherLine & " : End of process", "X")

    If AllErrors <> "" Then
      Count_Error += 1
      templateStructure.RowExtractWriteWarning(Errors)
      templateStructure.RowExtractTagSet(1, "ERROR:" & Errors, True)
    Else
      Select Case importType
        Case zXeroimportType.xeroAccount

          With xeroOnLine.curDB.account

            ' Need to set/unset a couple of fields
            Dim invalidFields As New List(Of String)

            ' For BANK accounts, the description, expense-claim and payments flags and the tax
            ' type are cleared, and three JSON property fragments are passed to saveAll with the
            ' record. Other account types drop the bank number, bank account type and currency.
            If .rec.Type = "BANK" Then

              .rec.Description = Nothing
              .rec.ShowInExpenseClaims = False
              .rec.EnablePaymentsToAccount = False
              .rec.TaxType = Nothing

              invalidFields.Add("""EnablePaymentsToAccount"": false,")
              invalidFields.Add("""ShowInExpenseClaims"": false,")
              invalidFields.Add("""AddToWatchlist"": false,")

            Else

              ' Need to null the bank account fields
              .rec.BankAccountNumber = Nothing
              .rec.BankAccountType = Nothing
              .rec.CurrencyCode = Nothing
            End If

            ' New accounts are sent as ACTIVE. On update, Status is left Nothing rather than
            ' forcing ACTIVE.
            If NewRec Then
              .rec.Status = "ACTIVE"
            Else
              .rec.Status = Nothing
            End If

            .addRecordToUpdate(.rec)

            ' saveAll receives whether the record is new, plus the field list. On failure, the
            ' service's last error becomes the row error.
            If .saveAll(NewRec, invalidFields) Then

              Import_Static_Line_SingleUPdates = True
            Else

              Errors = xeroOnLine.getLastErrorMessage

            End If
          End With
      End Select

      LastErrorPosition2 = "Done"

      ' A failed save counts one error and writes ERROR: plus the message to the status column.
      ' The CRC is not stored, so the row is retried on the next run.
      If Errors <> "" Then
        Count_Error += 1
        templateStructure.RowExtractWriteWarning(Errors)
        templateStructure.RowExtractTagSet(1, "ERROR:" & Errors, True)
      Else
        ' On success the CRC is stored so the row is skipped next time, the add or update count
        ' rises, and the status column shows POSTED, UPDATED or WARNING_POSTED.
        templateStructure.RowExtractCRCWrite(0)
        If NewRec Then Count_Add += 1 Else Count_Update += 1

        If templateStructure.RowCurrentHasWarnings Then
          templateStructure.RowExtractTagSet(1, "WARNING_POSTED" & templateStructure.RowWarning.ToString, True)
        Else
          If NewRec Then
            templateStructure.RowExtractTagSet(1, "POSTED", True)
          Else
            templateStructure.RowExtractTagSet(1, "UPDATED", True)
          End If
        End If
      End If
    End If

    Import_Static_Line_SingleUPdates = True
  End Function
#End Region

#End Region
End Class
