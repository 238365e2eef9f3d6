Imports System.IO
Imports Xunit

''' <summary>
''' Receipts matched to outstanding invoices (XEROTRANSRECEIPT) and contact details filled in from a
''' lookup, against the Xero stand-in, from the routines the Extract and Import buttons and the
''' lookups reach once the licence check has let them through (that check always refuses here); with
''' PostingTests' set-up.
''' </summary>
Partial Public Class PostingTests

    ''' <summary>
    ''' Silent mode (A1 setting 13) on the sheets; the import warning's and the receipt summary's
    ''' "don't show again" codes, as ticking them leaves them; the code's own post-silently switch.
    ''' </summary>
    Private Sub PostReceiptsSilently()
        dontShowAgainList.Add("XeroTransWarning")
        dontShowAgainList.Add("XEROTRANSRECEIPT")
        SW_PostAllSilently = True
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
        PostReceiptsSilently()
        Dim sheet As Excel.Worksheet = Open("Receipts.txt")
        Load(zStructureControl.loadTypes.actionOnExtractButton)
        For Each c In {"C3=THTolerance", "C2=Payment/Bank Account"}
            sheet.Range(c.Split("="c)(0)).ClearComments()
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
        PostReceiptsSilently()
        OpenAndLoad("SalesInvoice.txt")
        Call New xeroTop().DoImportData()
        Dim number As String = excelHelper.ActiveSheetGetCellTextByRef(12, 1).Substring(7)
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnImportButton)

        ' Extract, as RenbeRioClass.DoExtractData goes once "Populate sheet" is answered.
        Dim sheet As Excel.Worksheet = Open("Receipts.txt")
        Load(zStructureControl.loadTypes.actionOnExtractButton)
        transHeaderMappings.ActiveSheetLoadHeaderx(True, True, True)
        xeroReceiptsMatcher = New xeroReceiptsMatcherClass
        Assert.True(xeroReceiptsMatcher.GetOutStandingBills(xeroReceiptsMatcherClass.ProcessType.Receipts))
        Call New xeroImport_TransReceipts().ExtractDateIntoSheet()
        templateStructControl.doneJob(zStructureControl.doneJobTypes.actionOnExtractButton)
        Assert.Equal({number, "30"}, {sheet.Range("E12").Text, sheet.Range("G12").Text})
        ' Matched by reference with overpayments allowed, a receipt of more than is outstanding finds the invoice.
        Dim byReference As New xeroReceiptsMatcherClass.outStandingTransClass
        byReference.setTolerance("3")
        byReference.setmatchByValue("REF")
        Assert.Equal(number, byReference.findTrans("PO 4471", "", 40).InvoiceNumber)

        ' More than is outstanding, where no overpayment is allowed: the row is refused and nothing is paid.
        sheet.Range("C12").Value = 40
        sheet.Range("D12").Value = "R1"
        xeroReceiptsMatcher = Nothing
        Load(zStructureControl.loadTypes.actionOnImportButton)
        Dim texts = Answered(Sub() Call New xero_Top(zXeroimportType.xeroTransReceipt).Import_Transaction(""))
        Assert.Contains(texts, Function(t) t.StartsWith("Cannot over allocate"))
        Assert.StartsWith("ERROR:Cannot over allocate", sheet.Range("A12").Text)
        Assert.Equal("30", CStr(xero.Record("Invoices", "InvoiceNumber", number)("AmountDue")))

        ' The user types the amount received and its reference, then imports (a new session: no list in memory).
        sheet.Range("C12").Value = 30
        sheet.Range("D12").Value = "R1"
        xeroReceiptsMatcher = Nothing
        Load(zStructureControl.loadTypes.actionOnImportButton)
        Call New xero_Top(zXeroimportType.xeroTransReceipt).Import_Transaction("")

        Assert.Equal("POSTED", sheet.Range("A12").Text)
        Dim invoice = xero.Record("Invoices", "InvoiceNumber", number)
        Assert.Equal({"PAID", "0"}, {CStr(invoice("Status")), CStr(invoice("AmountDue"))})
        Assert.Equal("R1", CStr(xero.Tenant("BatchPayments").Single()("Reference")))
    End Sub

    <Fact>
    Public Sub A_chosen_contact_fills_its_address_and_phone_into_the_header_and_the_line()
        PostReceiptsSilently()
        Dim sheet As Excel.Worksheet = Open("ContactFill.txt")
        Load(zStructureControl.loadTypes.loadStructureIfNeeedBe)
        ' The message the contact lookup sends for the header cell and for the line's cell once its
        ' licence check has passed; a failure ends in the add-in's error message.
        Assert.Empty(Answered(Sub()
                                  updateCellsAfterLookup.doMessage("AndFillInOtherValues", "CONTACT", "Bayside Wholesale Ltd", "4", "3")
                                  updateCellsAfterLookup.doMessage("AndFillInOtherValues", "CONTACT", "Bayside Wholesale Ltd", "12", "6")
                              End Sub))
        Assert.Equal({"Unit 3, Dock Road", "0117 496 0123", "Unit 3, Dock Road", "0117 496 0123"},
                     {sheet.Range("C5").Text, sheet.Range("C6").Text, sheet.Range("G12").Text, sheet.Range("H12").Text})
    End Sub
End Class
