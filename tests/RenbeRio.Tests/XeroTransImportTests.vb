Imports System.IO
Imports Xunit

''' <summary>
''' XEROTRANS sheets imported into the Xero stand-in by the code the Import button reaches once the
''' licence check has let it through, with PostingTests' set-up: one stand-in and one add-in session.
''' </summary>
Partial Public Class PostingTests

    <Fact>
    Public Sub Lines_sharing_type_contact_date_and_reference_post_as_one_invoice_with_THStatus_on_the_lines()
        OpenAndLoad("StatusOnLines.txt")
        Call New xeroTop().DoImportData()

        Dim status = Enumerable.Range(12, 4).Select(Function(r) excelHelper.ActiveSheetGetCellTextByRef(r, 1)).ToArray()
        Assert.StartsWith("POSTED:INV-", status(0))
        Assert.Equal({status(0), status(0), status(2), status(2)}, status)
        Assert.NotEqual(status(0), status(2))
        Dim invoice = xero.Record("Invoices", "InvoiceNumber", status(0).Substring(7))
        Assert.Equal({"AUTHORISED", "Pallet", "Carriage"},
                     {CStr(invoice("Status")), CStr(invoice("LineItems")(0)("Description")), CStr(invoice("LineItems")(1)("Description"))})
    End Sub

    <Fact>
    Public Sub A_payment_amount_and_a_top_message_given_in_the_header_post_as_given()
        OpenAndLoad("PaidInvoice.txt")
        Dim texts = Answered(Sub() Call New xeroTop().DoImportData())
        Assert.Empty(texts)

        Dim status As String = excelHelper.ActiveSheetGetCellTextByRef(12, 1)
        Assert.StartsWith("POSTED:INV-", status)
        Dim invoice = xero.Record("Invoices", "InvoiceNumber", status.Substring(7))
        Assert.Equal({"10", "20"}, {CStr(invoice("AmountPaid")), CStr(invoice("AmountDue"))})
        Assert.Equal({"Thank you for your order", "WIDGET-A"}, {CStr(invoice("LineItems")(0)("Description")), CStr(invoice("LineItems")(1)("ItemCode"))})
    End Sub

    <Fact>
    Public Sub A_line_naming_a_missing_account_with_no_default_account_gets_a_line_error()
        OpenAndLoad("MissingAccount.txt")
        ' As xero_Top.Import_Transaction joins them for a sheet's first row; posting that
        ' transaction would show its line errors in a message box.
        templateStructControl.ReadTransHeaderValues()
        Dim sap As New xeroTrans(zXeroimportType.xeroTrans)
        sap.startByGettingsSettings(False)
        Dim stats As New zSage200TransactionStatus
        templateStructure.RowImportStartProcess()
        sap.transFunctions.lineErrors.clear()
        sap.StartTransaction()
        Assert.True(sap.ImportHeaderValues(stats))

        Assert.True(sap.Import_Line(stats, False))
        Assert.Equal(1, sap.transFunctions.lineErrors.GetErrorCount())
    End Sub
End Class
