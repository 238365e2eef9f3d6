Imports System.IO
Imports AddinExpress.MSO
Imports Xunit

' The add-in's template classes on stand-in workbooks, hosted as Excel hosts it: an AddinModule on
' the Excel stand-in, workbooks opened from the files in Workbooks\ and the workbook events raised.
' The add-in keeps its state in shared Globals, so these tests run one after another in one class.
Public Class AddinTests
    Implements IDisposable

    ''' <summary>
    ''' The per-test folder, which also becomes the network directory below.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "RenbeRioTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly app As New Excel.Application
    Private ReadOnly addin As New AddinModule

    Public Sub New()
        Directory.CreateDirectory(root)
        ' Tag definitions are read from the folder copied beside the test assembly.
        settings.LocalTagsDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenbeRio_0_Tags")
        settings.NetWorkDirectory = root
        ' HostApplication is assigned first, because ExcelInitialise is given addin.ExcelApp,
        ' which is read after it.
        addin.HostApplication = app
        windowManager.SetHandleToAddinModule(addin)
        excelHelper.ExcelInitialise(addin, addin.ExcelApp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Globals are shared, so silent posting turned on by one test must not carry into the
        ' next.
        SW_PostAllSilently = False
        ' Ends the import-button job. Tests that call LoadStructure directly, without ImportPass,
        ' leave it open.
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)
        app.Quit()
        Directory.Delete(root, True)
    End Sub

    Private Function Events() As ADXExcelAppEvents
        ' The first ADXExcelAppEvents component in the add-in's container. Tests raise workbook
        ' events through it instead of through Excel.
        Return addin.GetContainer().Components.OfType(Of ADXExcelAppEvents)().First()
    End Function

    ''' <summary>Opens a workbook file (copied from Workbooks\ the first time) and tells the add-in, as Excel does.</summary>
    Private Function Open(ByVal name As String) As Excel.Workbook
        Dim file As String = Path.Combine(root, name)
        ' Copies only when absent, so SaveAndReopen reopens the saved file rather than a fresh
        ' copy of the original.
        If Not IO.File.Exists(file) Then IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workbooks", name), file)
        Dim wb As Excel.Workbook = app.Workbooks.Open(file)
        ' Open is raised before Activate, the order Excel uses.
        Events().RaiseWorkbookOpen(wb)
        Events().RaiseWorkbookActivate(wb)
        Return wb
    End Function

    Private Function SaveAndReopen(ByVal wb As Excel.Workbook) As Excel.Workbook
        ' A workbook from Workbooks.Add has no path, so FullName equals Name. Example: Book1 is
        ' saved as root\Book1.txt, and Open then finds that file and does not copy.
        If wb.FullName = wb.Name Then wb.SaveAs(Path.Combine(root, wb.Name & ".txt")) Else wb.Save()
        wb.Close()
        Return Open(Path.GetFileName(wb.FullName))
    End Function

    Private Function Cell(ByVal row As Long, ByVal col As Long) As String
        Return excelHelper.ActiveSheetGetCellTextByRef(row, col)
    End Function

    ''' <summary>
    ''' The row walk of the static import (xeroImportTop.Import_Static_TopLevel and its line handlers)
    ''' with the posting left out: every changed row is read, then written back through the
    ''' importer's own status write-back, or deleted. Returns the rows the import would have sent.
    ''' </summary>
    Private Function ImportPass() As List(Of Long)
        ' Loads the structure under the import-button job. The matching doneJob comes at the end.
        Assert.True(templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton))
        Dim importer As New xeroImportTop
        Dim sent As New List(Of Long)
        With templateStructure
            ' Resets the row cursor and the deletion-warning state before the walk.
            .RowCurrentSetDefaultForImport()
            .warnAboutDeletionReset()
            .RowImportStartProcess()
            ' The walk ends at the first row whose EOF text is empty.
            While .RowGetEOFText() <> ""
                ' Because of AndAlso, RowCRCCheck runs only when RowClearPOSTEDifNeedBeAndSelect
                ' returns False.
                If Not .RowClearPOSTEDifNeedBeAndSelect() AndAlso .RowCRCCheck() Then
                    .RowImportStartProcess()
                    ' The row number is recorded before any deletion or write-back.
                    sent.Add(.RowCurrent)
                    If .RowGetShouldDelete() Then
                        ' deletedRow is reached only when warnAboutDeletion(0) returns True.
                        ' ScanAndDeleteAllDetetedLines runs once, after the loop.
                        If .warnAboutDeletion(0) Then importer.deleteRow.deletedRow()
                    Else
                        For Each tag As zTag In .tagDefinitions.tagList.Values
                            ' Every defined tag is read for the row, as the importer does before
                            ' posting.
                            .TagRowImportGet(tag)
                        Next
                        Dim row As New trackExcelUpdateClass
                        row.excelRow = .RowCurrent
                        ' A blank previous CRC marks a row never sent, which the tests see as
                        ' POSTED rather than UPDATED.
                        row.AddNew = .CRClastCRCwasBlank
                        importer.writeBackRowStatus(row, "")
                    End If
                    .RowImportEndRowProcess()
                End If
                ' Advances for every row, whether or not it was processed.
                .RowImportNext()
            End While
            .RowImportEndProcess()
        End With
        importer.deleteRow.ScanAndDeleteAllDetetedLines()
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)
        Return sent
    End Function

    <Fact>
    Public Sub Import_stops_at_the_first_blank_EOF_cell_and_sends_only_changed_rows_again()
        Open("Items.txt")
        ' Rows 4 to 6 are sent. Row 8 lies past the stop and gets no status.
        Assert.Equal({4L, 5L, 6L}, ImportPass())
        Assert.Equal("POSTED", Cell(4, 1))
        Assert.Equal("", Cell(8, 1))

        ' Nothing changed, so every CRC matches and nothing is sent.
        Assert.Empty(ImportPass())

        ' Changing one cell changes row 5's CRC only.
        excelHelper.ActiveSheetSetCellTextRef(5, 4, "Gadget, large")
        Assert.Equal({5L}, ImportPass())
        ' The row was sent before, so its status is UPDATED rather than POSTED.
        Assert.Equal("UPDATED", Cell(5, 1))
    End Sub

    <Fact>
    Public Sub A_row_marked_DELETE_is_deleted_without_asking_when_posting_silently_and_then_skipped()
        Open("Items.txt")
        ' The first pass posts the rows, so row 5 counts as already sent below.
        ImportPass()
        ' A50: deleted rows stay on the sheet, marked DELETED.
        sheetSettings.SettingSaveToSheet("A50", True, "Keep deleted rows", zSheetSettings.dataType.CheckBox)
        ' Lets warnAboutDeletion pass without asking.
        SW_PostAllSilently = True
        ' The lowercase "delete" in the status cell must be recognised.
        excelHelper.ActiveSheetSetCellTextRef(5, 1, "delete")

        Assert.Equal({5L}, ImportPass())
        Assert.Equal("DELETED", Cell(5, 1))
        ' Because A50 is set, the row's data stays in place under the DELETED status.
        Assert.Equal("GADGET", Cell(5, 3))
        ' A DELETED row is skipped on later passes.
        Assert.Empty(ImportPass())
    End Sub

    <Fact>
    Public Sub Row_warnings_go_into_the_status_and_count_once_per_row()
        Open("Items.txt")
        ImportPass()
        ' Both warnings on row 6 are joined with colons after WARNING_POSTED.
        Assert.Equal("WARNING_POSTED:ItName cut to 50 characters:ItSalPrice 'abc' is not a number", Cell(6, 1))
        ' The count is per row, so two warnings on one row give "1".
        Assert.Equal("1", templateStructure.WarningCount())
    End Sub

    <Fact>
    Public Sub A1_settings_come_back_from_the_saved_workbook()
        Open("Items.txt")
        ' Runs the queued activation work. Items has no file-import column yet, so [File] stays
        ' hidden.
        message.timerCall()
        Assert.False(addin.AdxRibbonGetFile.Visible)

        a1SheetSettings.SetSettingA1(zA1SheetSettings.SETTINGS._6SHOW_TRANSACTION_SUMMARY, True, zA1SheetSettings.a1DataTypes.a1boolean)
        a1SheetSettings.SetSettingA1(zA1SheetSettings.cellA1Settings.XE_INPUT_XML_SERVER, "C", zA1SheetSettings.a1DataTypes.a1String)
        ' Setting 50 is written with a fourth argument True and read back with the same True
        ' below.
        a1SheetSettings.SetSettingA1(50, "1,10,20", zA1SheetSettings.a1DataTypes.a1String, True)
        ' The header and line cursor paths are saved with the A1 settings and read back after
        ' reopening.
        a1SheetSettings.Save("C2", "B,C")
        ' Reopening raises Open and Activate again, so the settings below come from the saved
        ' file.
        SaveAndReopen(app.ActiveWorkbook)

        Assert.Equal("XEROITEM", a1SheetSettings.GetTemplateTypeInCellA1())
        Assert.Equal(CObj(True), a1SheetSettings.GetSettingA1(zA1SheetSettings.SETTINGS._6SHOW_TRANSACTION_SUMMARY, zA1SheetSettings.a1DataTypes.a1boolean))
        ' A setting never set reads back as False.
        Assert.Equal(CObj(False), a1SheetSettings.GetSettingA1(zA1SheetSettings.SETTINGS._5SILENT_MODE, zA1SheetSettings.a1DataTypes.a1boolean))
        Assert.Equal("1,10,20", a1SheetSettings.GetSettingA1(50, zA1SheetSettings.a1DataTypes.a1String, True))
        Assert.Equal("C2", a1SheetSettings.HeaderCursorPath)
        Assert.Equal("B,C", a1SheetSettings.LineCursorPath)
        ' A file-import column in A1 shows the [File] button once the sheet is activated.
        message.timerCall()
        Assert.True(addin.AdxRibbonGetFile.Visible)
    End Sub

    <Fact>
    Public Sub A1_settings_of_a_new_template_start_empty_after_another_workbook_with_the_same_sheet_name()
        Open("Items.txt")
        ' Items carries setting 63. The expected comment below shows none of it reaches the new
        ' workbook.
        Assert.Equal("Exclusive", a1SheetSettings.GetSettingA1(63, zA1SheetSettings.a1DataTypes.a1String))
        Dim wb As Excel.Workbook = app.Workbooks.Add()
        Events().RaiseWorkbookActivate(wb)
        ' As xeroCreateExampleTempalate.MakeNewSheet names the type of a new template.
        a1SheetSettings.SetA1Tag("XEROTRANS")
        a1SheetSettings.Save("", "")
        ' The A1 comment holds the template type, then H= with the header path and L= with the
        ' line path, both empty here.
        Assert.Equal("XEROTRANS" & vbCrLf & "H=" & vbCrLf & "L=", excelHelper.ActiveSheetGetCellCommentRef(1, 1))
    End Sub

    <Fact>
    Public Sub Settings_sheet_is_created_hidden_and_its_values_come_back_from_the_saved_workbook()
        Dim wb As Excel.Workbook = app.Workbooks.Add()
        Events().RaiseWorkbookActivate(wb)
        sheetSettings.SettingSaveToSheet("A7", "00123", "Contact code", zSheetSettings.dataType.Text)
        sheetSettings.SettingSaveToSheet("A23", True, "Write Company name into Name", zSheetSettings.dataType.CheckBox)
        sheetSettings.SettingSaveToSheet("A40", "2.5", "Rate", zSheetSettings.dataType.Number)
        ' Creating the settings sheet leaves Sheet1 active.
        Assert.Equal("Sheet1", excelHelper.ActiveSheetGetName())

        SaveAndReopen(wb)
        Dim ws As Excel.Worksheet = app.ActiveWorkbook.Sheets("WelneNexSettings")
        ' The settings sheet is hidden with xlSheetHidden, not very-hidden.
        Assert.Equal(Excel.XlSheetVisibility.xlSheetHidden, ws.Visible)
        ' Text keeps the leading zeros.
        Assert.Equal("00123", sheetSettings.GetSettingByRangeWithConversion("A7"))
        Assert.Equal(CObj(True), sheetSettings.GetSettingByRangeWithConversion("A23"))
        ' Number reads back as the Double 2.5.
        Assert.Equal(CObj(2.5), sheetSettings.GetSettingByRangeWithConversion("A40"))
        ' A50 was never set, so the given default False is returned.
        Assert.Equal(CObj(False), sheetSettings.GetSettingByRangeWithConversion("A50", False))
    End Sub

    <Fact>
    Public Sub Header_tags_are_read_and_written_by_tag_ID_on_a_transaction_template()
        Open("Invoice.txt")
        Assert.True(templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton))
        templateStructControl.ReadTransHeaderValues()
        ' The tags sit on row 10 of the invoice template.
        Assert.Equal(10L, templateStructure.WelneNex_TagRow)

        With transHeaderMappings
            Assert.Equal("SI", .GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTransaction))
            ' After a lookup, LastCellRef names the cell the value came from.
            Assert.Equal("C2", .LastCellRef)
            Assert.Equal(CObj(New Date(2024, 3, 15)), .GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THTransDate))
            ' The leading spaces are kept, not trimmed.
            Assert.Equal("  Acme Ltd", .GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THContact))
            Assert.Equal("THStatus", .findTagByRC(5, 3).PostransName)

            ' THRef is on the tag row: mapped without a header cell, each line overrides it.
            Assert.True(.IsHeaderTagIDMapped(tagDefinitionHeader.tagID.THRef))
            Assert.False(.IsHeaderTagIDinHeader(tagDefinitionHeader.tagID.THRef))
            Assert.True(templateStructure.PointerToTagsOverideHeader.ContainsKey(tagDefinitionHeader.tagID.THRef))
            templateStructure.RowCurrent = 12
            .OverideHeaderValue(templateStructure.TagRowImportGet(tagDefinitionHeader.tagID.THRef), tagDefinitionHeader.tagID.THRef, False)
            Assert.Equal("INV-7", .GetHeaderCellValueByTagID(tagDefinitionHeader.tagID.THRef))

            .WriteToCellValueByTagID(tagDefinitionHeader.tagID.THContact, "Beta Ltd")
            ' Writing by tag ID lands in row 4, column 3.
            Assert.Equal("Beta Ltd", Cell(4, 3))
            Assert.Equal("Beta Ltd", .GetHeaderCellValueStringDirectByTagID(tagDefinitionHeader.tagID.THContact))
        End With
    End Sub

    <Fact>
    Public Sub Posting_summary_table_is_written_as_HTML()
        ' Items with the same name are summed under the format given: 10 + 2.5 shows as 12.50, and
        ' 1200 as 1,200.00.
        Dim summary As New ImportTransSummarySingle("Sales", "0", "#,##0.00")
        summary.AddItem("Fees", 10)
        summary.AddItem("Fees", 2.5)
        summary.AddItem("Goods", 1200)
        Dim html As New HTMLSummary
        html.StartSummary()
        summary.GetSummaryTxt(html, "Account")
        html.EndSummary()

        Assert.Equal("<div><table border=""0"" width=""80%"" cellspacing=""0"" cellpadding=""2"">" & vbCrLf &
                     "<tr><th align=""left"" width=""70%""><b>Account</b></th><th align=""right""><b>Value</b></th></tr>" & vbCrLf &
                     "<tr><td align=""left"" width=""70%""> &nbsp;&nbsp;&nbsp;&nbsp; Fees</td><td align=""right"">12.50</td></tr>" & vbCrLf &
                     "<tr><td align=""left"" width=""70%""> &nbsp;&nbsp;&nbsp;&nbsp; Goods</td><td align=""right"">1,200.00</td></tr>" & vbCrLf &
                     "</table>" & vbCrLf & "</div>", html.GetText())
    End Sub

    <Fact>
    Public Sub Queued_commands_run_on_the_next_timer_tick()
        Open("Items.txt")
        Dim items As Excel.Workbook = app.ActiveWorkbook
        updateCellsAfterLookup.AddCellToWriteTo(4, 4, "Widget, red")
        updateCellsAfterLookup.SetFocusAfterUpdate(4, 5)
        message.sendCommand("PASTE")
        ' A queued write is not applied by sendCommand itself.
        Assert.Equal("Widget, blue", Cell(4, 4))
        message.timerCall()
        ' The next tick writes the cell and moves the selection to row 4, column 5, which is E4.
        Assert.Equal("Widget, red", Cell(4, 4))
        Assert.Equal("E4", excelHelper.ActiveGetCellAddress())

        ' ActivateSheet brings the workbook forward and queues the tab activation for the tick after.
        Dim tab As ADXRibbonTab = addin.GetContainer().Components.OfType(Of ADXRibbonTab)().First()
        ' The new workbook becomes active, so ActivateSheet has to bring Items back.
        app.Workbooks.Add()
        message.sendCommand("ActivateSheet", items.Name)
        message.timerCall()
        Assert.Same(items, app.ActiveWorkbook)
        ' The first tick only brings the workbook forward. The tab is activated on the next tick.
        Assert.False(tab.Active)
        message.timerCall()
        Assert.True(tab.Active)
    End Sub
End Class
