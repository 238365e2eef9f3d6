Imports System.IO
Imports AddinExpress.MSO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Import and extract jobs on sheets of other template types: a manual journal posted to the Xero
''' stand-in by the code the Import button reaches once the licence check has let it through, the tag
''' sheet's "DB" back end, and the column formats the Extract button's structure load gives.
''' </summary>
Public Class ImportExtractTests
    Implements IClassFixture(Of XeroStandIn), IDisposable

    Private Const SettingsKey As String = "Software\POSTTRANONLINE\Settings"
    Private ReadOnly xero As XeroStandIn
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "RenbeRioImportExtract_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly app As New Excel.Application
    Private ReadOnly addin As New AddinModule
    Private ReadOnly saved As New Dictionary(Of String, Object)

    Public Sub New(fixture As XeroStandIn)
        xero = fixture
        Directory.CreateDirectory(root)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For Each setting In {"AppID=0", "XeroServer=" & xero.Url}
                Dim name As String = setting.Split("="c)(0)
                saved(name) = key.GetValue(name)
                key.SetValue(name, setting.Substring(name.Length + 1))
            Next
        End Using
        ' The library as a new Excel session has it: no sign-in or companies of another class's stand-in.
        Global.RenbeRio.Globals.xeroOnLine = New xeroOnLineClass
        renbeRio.initialisation_setIdentity("")
        Assert.True(renbeRio.initialisation_secondStage(root))
        registrationV2 = New zRegistrationV2(settings.NetWorkDirectory, "WELNENEX", settings.settingsRegNameAll, ApplicationName)
        settings.LocalTagsDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenbeRio_0_Tags")
        addin.HostApplication = app
        windowManager.SetHandleToAddinModule(addin)
        excelHelper.ExcelInitialise(addin, addin.ExcelApp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SW_PostAllSilently = False
        Global.RenbeRio.Globals.xeroOnLine = New xeroOnLineClass
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)
        settings.AccountsAppID = "50"
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For Each kv In saved
                If kv.Value Is Nothing Then key.DeleteValue(kv.Key, False) Else key.SetValue(kv.Key, kv.Value)
            Next
        End Using
        app.Quit()
        Directory.Delete(root, True)
    End Sub

    Private Sub Open(ByVal name As String)
        Dim file As String = Path.Combine(root, name)
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workbooks", name), file)
        Dim wb As Excel.Workbook = app.Workbooks.Open(file)
        Dim events As ADXExcelAppEvents = addin.GetContainer().Components.OfType(Of ADXExcelAppEvents)().First()
        events.RaiseWorkbookOpen(wb)
        events.RaiseWorkbookActivate(wb)
    End Sub

    <Fact>
    Public Sub A_journal_with_its_date_in_a_line_column_is_posted_with_that_date()
        Open("Journal.txt")
        dontShowAgainList.Add("XeroTransWarning")

        ' As AddinModule.ButtonImport and RenbeRioClass.DoImportData go, after IsRegisteredImportButton.
        Assert.True(templateStructControl.LoadStructure(zStructureControl.loadTypes.actionOnImportButton))
        templateStructure.RowCurrentSetDefaultForImport()
        templateStructure.warnAboutDeletionReset()
        Assert.True(templateStructControl.connectToAccountsIfNeedBe(templateStructControl.GetMultiCompanyCode(0), False))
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
