Imports System.IO
Imports AddinExpress.MSO
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in's main job end to end: a transaction sheet posted to the Xero stand-in by the code the
''' Import button reaches once the licence check has let it through (that check always refuses here).
''' </summary>
Partial Public Class PostingTests
    Implements IClassFixture(Of XeroStandIn), IDisposable

    Private Const SettingsKey As String = "Software\POSTTRANONLINE\Settings"
    Private ReadOnly xero As XeroStandIn
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "RenbeRioPosting_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly app As New Excel.Application
    Private ReadOnly addin As New AddinModule
    Private ReadOnly saved As New Dictionary(Of String, Object)

    Public Sub New(fixture As XeroStandIn)
        xero = fixture
        Directory.CreateDirectory(root)
        ' The settings start-up reads: the Xero add-in (AppID 0) and the stand-in's address.
        SetSetting("AppID", "0")
        SetSetting("XeroServer", xero.Url)
        renbeRio.initialisation_setIdentity("")
        Assert.True(renbeRio.initialisation_secondStage(root))
        Global.RenbeRio.Globals.xeroOnLine.CloseDatabaseALL() ' no company open yet, as at Excel's start
        ' The licence object as start-up's warmUpServer creates it, before any licence is read.
        registrationV2 = New zRegistrationV2(settings.NetWorkDirectory, "WELNENEX", settings.settingsRegNameAll, ApplicationName)
        settings.LocalTagsDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenbeRio_0_Tags")
        addin.HostApplication = app
        windowManager.SetHandleToAddinModule(addin)
        excelHelper.ExcelInitialise(addin, addin.ExcelApp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SW_PostAllSilently = False
        dontShowAgainList.Clear()
        xeroReceiptsMatcher = Nothing
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)
        settings.AccountsAppID = "50" ' the default the other add-in tests run with
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For Each kv In saved
                If kv.Value Is Nothing Then key.DeleteValue(kv.Key, False) Else key.SetValue(kv.Key, kv.Value)
            Next
        End Using
        app.Quit()
        Directory.Delete(root, True)
    End Sub

    ''' <summary>Sets a value in the settings key; Dispose puts the one before back.</summary>
    Private Sub SetSetting(name As String, value As String)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            If Not saved.ContainsKey(name) Then saved(name) = key.GetValue(name)
            key.SetValue(name, value)
        End Using
    End Sub

    ''' <summary>Opens a copy of a test workbook as Excel does, raising the add-in's workbook events.</summary>
    Private Function Open(workbook As String) As Excel.Worksheet
        Dim file As String = Path.Combine(root, workbook)
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workbooks", workbook), file)
        Dim wb As Excel.Workbook = app.Workbooks.Open(file)
        Dim events As ADXExcelAppEvents = addin.GetContainer().Components.OfType(Of ADXExcelAppEvents)().First()
        events.RaiseWorkbookOpen(wb)
        events.RaiseWorkbookActivate(wb)
        Return CType(wb.ActiveSheet, Excel.Worksheet)
    End Function

    ''' <summary>Loads the sheet's structure for the job and opens its company, as the buttons do after their licence check.</summary>
    Private Sub Load(job As zStructureControl.loadTypes)
        Assert.True(templateStructControl.LoadStructure(job))
        templateStructure.RowCurrentSetDefaultForImport()
        templateStructure.warnAboutDeletionReset()
        Assert.True(templateStructControl.connectToAccountsIfNeedBe(templateStructControl.GetMultiCompanyCode(0), False))
    End Sub

    ''' <summary>Opens a test workbook and gets as far as AddinModule.ButtonImport and RenbeRioClass.DoImportData go, after IsRegisteredImportButton.</summary>
    Private Sub OpenAndLoad(workbook As String)
        Open(workbook)
        ' The import warning's "don't show again" code, as ticking it leaves it; A1 setting 13 (silent
        ' mode) on the sheet skips the remaining questions and the closing message.
        dontShowAgainList.Add("XeroTransWarning")
        Load(zStructureControl.loadTypes.actionOnImportButton)
    End Sub

    <Fact>
    Public Sub A_sales_invoice_sheet_is_posted_to_Xero_and_its_row_marked_POSTED_with_the_number()
        OpenAndLoad("SalesInvoice.txt")
        Call New xeroTop().DoImportData()

        Dim status As String = excelHelper.ActiveSheetGetCellTextByRef(12, 1)
        Assert.StartsWith("POSTED:INV-", status)
        Dim invoice = xero.Record("Invoices", "InvoiceNumber", status.Substring(7))
        Assert.NotNull(invoice)
        Assert.Equal({"ACCREC", "AUTHORISED", "Bayside Wholesale Ltd", "PO 4471"},
                     {CStr(invoice("Type")), CStr(invoice("Status")), CStr(invoice("Contact")("Name")), CStr(invoice("Reference"))})
        Assert.Equal(New Date(2024, 3, 15), CDate(invoice("Date")))
        Dim line = invoice("LineItems")(0)
        Assert.Equal({"WIDGET-A", "2", "12.5", "OUTPUT2", "200"},
                     {CStr(line("ItemCode")), CStr(line("Quantity")), CStr(line("UnitAmount")), CStr(line("TaxType")), CStr(line("AccountCode"))})
        Assert.Equal(30.0, CDbl(invoice("Total")))
    End Sub
End Class
