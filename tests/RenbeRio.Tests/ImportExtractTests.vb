Imports System.IO
Imports Xunit

''' <summary>
''' Import and extract jobs on sheets of other template types: a manual journal posted to the Xero
''' stand-in by the code the Import button reaches once the licence check has let it through, the tag
''' sheet's "DB" back end, and the column formats the Extract button's structure load gives; with
''' PostingTests' set-up.
''' </summary>
Partial Public Class PostingTests

    <Fact>
    Public Sub A_journal_with_its_date_in_a_line_column_is_posted_with_that_date()
        OpenAndLoad("Journal.txt")
        Call New xeroTop().DoImportData()

        Assert.StartsWith("POSTED", excelHelper.ActiveSheetGetCellTextByRef(12, 1))
        Dim journal = xero.Record("ManualJournals", "Narration", "Stationery accrual")
        Assert.NotNull(journal)
        Assert.Equal(New Date(2024, 3, 20), CDate(journal("Date")))
    End Sub

    <Fact>
    Public Sub A_tag_row_without_its_key_is_refused_by_the_DB_back_end()
        Open("Tags.txt")
        sheetSettings.SettingSaveToSheet("A1", Path.Combine(root, "tags.db"), "Data file", zSheetSettings.dataType.Text)
        SW_PostAllSilently = True

        ' As AddinModule.ButtonImport goes for a PTTAGS sheet: no licence check on this back end.
        Assert.True(templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton))
        templateStructure.RowCurrentSetDefaultForImport()
        templateStructure.warnAboutDeletionReset()
        renbeRio.DoImportData(templateStructControl.GetMultiCompanyCode(0))

        Assert.Equal({"POSTED", "ERROR:PtTagID must be filled in", "POSTED"},
                     {4, 5, 6}.Select(Function(r) excelHelper.ActiveSheetGetCellTextByRef(r, 1)))
    End Sub

    <Fact>
    Public Sub Extracted_account_codes_keep_their_leading_zeros()
        Open("Accounts.txt")
        templateStructControl.SetCellA1("") ' no template loaded yet, as in a new Excel session

        ' As AddinModule.ButtonExtract loads the sheet, then as the extract writes each record's code.
        Assert.True(templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnExtractButton))
        templateStructure.RowCurrentSetDefaultForImport()
        templateStructure.RowClearAllBeforeExtract()
        templateStructure.RowExtractStartProcess()
        templateStructure.RowExtractTagSet(14, "090", True)

        Assert.Equal("090", excelHelper.ActiveSheetGetCellTextByRef(4, 3))
    End Sub
End Class
