Imports System.IO
Imports AddinExpress.MSO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Receipts matched to outstanding invoices (XEROTRANSRECEIPT) and contact details filled in from a
''' lookup, against the Xero stand-in, from the routines the Extract and Import buttons and the
''' lookups reach once the licence check has let them through (that check always refuses here).
''' </summary>
Public Class ReceiptsTests
    Implements IClassFixture(Of XeroStandIn), IClassFixture(Of ReceiptsTests.Session), IDisposable

    ''' <summary>A Xero session of their own for these tests, as one Excel start has; other classes keep theirs.</summary>
    Public Class Session
        Implements IDisposable
        Private ReadOnly others As xeroOnLineClass = Global.RenbeRio.Globals.xeroOnLine
        Public Sub New()
            Global.RenbeRio.Globals.xeroOnLine = New xeroOnLineClass
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Global.RenbeRio.Globals.xeroOnLine.CloseDatabaseALL() ' also clears the company code the library shares
            Global.RenbeRio.Globals.xeroOnLine = others
        End Sub
    End Class

    Private Const SettingsKey As String = "Software\POSTTRANONLINE\Settings"
    Private ReadOnly xero As XeroStandIn
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "RenbeRioReceipts_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly app As New Excel.Application
    Private ReadOnly addin As New AddinModule
    Private ReadOnly saved As New Dictionary(Of String, Object)

    Public Sub New(fixture As XeroStandIn, session As Session)
        xero = fixture
        Directory.CreateDirectory(root)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For Each setting In {"AppID=0", "XeroServer=" & xero.Url}
                Dim name As String = setting.Split("="c)(0)
                saved(name) = key.GetValue(name)
                key.SetValue(name, setting.Substring(name.Length + 1))
            Next
        End Using
        renbeRio.initialisation_setIdentity("")
        Assert.True(renbeRio.initialisation_secondStage(root))
        registrationV2 = New zRegistrationV2(settings.NetWorkDirectory, "WELNENEX", settings.settingsRegNameAll, ApplicationName)
        settings.LocalTagsDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenbeRio_0_Tags")
        addin.HostApplication = app
        windowManager.SetHandleToAddinModule(addin)
        excelHelper.ExcelInitialise(addin, addin.ExcelApp)
        ' Silent mode (A1 setting 13) on the sheets; the import warning's and the receipt summary's
        ' "don't show again" codes, as ticking them leaves them; the code's own post-silently switch.
        dontShowAgainList.Add("XeroTransWarning")
        dontShowAgainList.Add("XEROTRANSRECEIPT")
        SW_PostAllSilently = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SW_PostAllSilently = False
        dontShowAgainList.Clear()
        xeroReceiptsMatcher = Nothing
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

    ''' <summary>Opens a copy of a workbook from Workbooks\, loads its structure for the job and opens its company.</summary>
    Private Function Open(name As String, job As zStructureControl.loadTypes) As Excel.Worksheet
        Dim file As String = Path.Combine(root, name)
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workbooks", name), file, True)
        Dim wb As Excel.Workbook = app.Workbooks.Open(file)
        Dim events As ADXExcelAppEvents = addin.GetContainer().Components.OfType(Of ADXExcelAppEvents)().First()
        events.RaiseWorkbookOpen(wb)
        events.RaiseWorkbookActivate(wb)
        Load(job)
        Return CType(wb.ActiveSheet, Excel.Worksheet)
    End Function

    Private Sub Load(job As zStructureControl.loadTypes)
        Assert.True(templateStructControl.LoadStructure(job))
        templateStructure.RowCurrentSetDefaultForImport()
        templateStructure.warnAboutDeletionReset()
        Assert.True(templateStructControl.connectToAccountsIfNeedBe(templateStructControl.GetMultiCompanyCode(0), False))
    End Sub

    ''' <summary>
    ''' Runs a step whose end is one of the code's message boxes (it has no silent path), closing each
    ''' as it opens; gives back their texts.
    ''' </summary>
    Private Function Answered(stepToRun As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                           texts.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box)))
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            stepToRun()
        End Using
        Return texts
    End Function

    <Fact>
    Public Sub A_receipts_sheet_without_its_tolerance_or_bank_account_header_ends_at_the_code_message_about_it()
        Dim sheet As Excel.Worksheet = Open("Receipts.txt", zStructureControl.loadTypes.actionOnExtractButton)
        For Each c In {"C3=THTolerance", "C2=Payment/Bank Account"}
            CType(sheet.Range(c.Split("="c)(0)), Excel.Range).ClearComments()
            ' As RenbeRioClass.DoExtractData reads the header and the receipt criteria.
            transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
            Dim result As Boolean = True
            Dim texts = Answered(Sub() result = New xeroReceiptsMatcherClass().GetOutStandingBills(xeroReceiptsMatcherClass.ProcessType.Receipts))
            Assert.False(result)
            Assert.Contains(c.Split("="c)(1), Assert.Single(texts))
        Next
    End Sub

    <Fact>
    Public Sub An_extracted_receipts_sheet_pays_the_invoice_it_lists()
        ' An outstanding sales invoice, posted as PostingTests does.
        Open("SalesInvoice.txt", zStructureControl.loadTypes.actionOnImportButton)
        Call New xeroTop().DoImportData()
        Dim number As String = excelHelper.ActiveSheetGetCellTextByRef(12, 1).Substring(7)
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)

        ' Extract, as RenbeRioClass.DoExtractData goes once "Populate sheet" is answered.
        Dim sheet As Excel.Worksheet = Open("Receipts.txt", zStructureControl.loadTypes.actionOnExtractButton)
        transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
        xeroReceiptsMatcher = New xeroReceiptsMatcherClass
        Assert.True(xeroReceiptsMatcher.GetOutStandingBills(xeroReceiptsMatcherClass.ProcessType.Receipts))
        Call New xeroImport_TransReceipts().ExtractDateIntoSheet()
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnExtractButton)
        Assert.Equal({number, "30"}, {CStr(sheet.Range("E12").Text), CStr(sheet.Range("G12").Text)})

        ' The user types the amount received and its reference, then imports (a new session: no list in memory).
        sheet.Range("C12").Value = 30
        sheet.Range("D12").Value = "R1"
        xeroReceiptsMatcher = Nothing
        Load(zStructureControl.loadTypes.actionOnImportButton)
        Call New xero_Top(zXeroimportType.xeroTransReceipt).Import_Transaction("")

        Assert.Equal("POSTED", CStr(sheet.Range("A12").Text))
        Dim invoice = xero.Record("Invoices", "InvoiceNumber", number)
        Assert.Equal({"PAID", "0"}, {CStr(invoice("Status")), CStr(invoice("AmountDue"))})
        Assert.Equal("R1", CStr(xero.Tenant("BatchPayments").Single()("Reference")))
    End Sub

    <Fact>
    Public Sub A_chosen_contact_fills_its_address_and_phone_into_the_header_and_the_line()
        Dim sheet As Excel.Worksheet = Open("ContactFill.txt", zStructureControl.loadTypes.loadStructureIfNeeedBe)
        ' The message the contact lookup sends for the header cell and for the line's cell once its
        ' licence check has passed; a failure ends in the add-in's error message.
        Assert.Empty(Answered(Sub()
                                  updateCellsAfterLookup.doMessage("AndFillInOtherValues", "CONTACT", "Bayside Wholesale Ltd", "4", "3")
                                  updateCellsAfterLookup.doMessage("AndFillInOtherValues", "CONTACT", "Bayside Wholesale Ltd", "12", "6")
                              End Sub))
        Assert.Equal({"Unit 3, Dock Road", "0117 496 0123", "Unit 3, Dock Road", "0117 496 0123"},
                     {CStr(sheet.Range("C5").Text), CStr(sheet.Range("C6").Text), CStr(sheet.Range("G12").Text), CStr(sheet.Range("H12").Text)})
    End Sub
End Class
