Imports System.IO
Imports Xunit

''' <summary>
''' The postcode lookup on a contacts sheet against the address-service stand-in (stubs/PostcodeServer), from
''' xeroLookupClass.SearchForAddress: what DoLookupOnTag runs for a SIMPLYPOSTCODE tag once openCompanyAndReg's
''' licence check has let it through (that check always refuses here); with PostingTests' set-up.
''' </summary>
Partial Public Class PostingTests

    Private Const DataKey As String = "TEST-KEY-42"
    ' Answers the address dialog as a user would: takes the second address listed.
    Private WithEvents chooser As New Timer With {.Interval = 100}
    Private ticks As Integer
    Private listed As String()

    ''' <summary>Runs a lookup with the stand-in on a free port, its data folder holding this test's addresses, and the data key saved.</summary>
    Private Sub WithPostcodeServer(lookup As Action)
        Dim folder As String = Path.Combine(root, "postcodes")
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Postcodes", "addresses.json"), Path.Combine(folder, "addresses.json"))
        Dim port As Integer = LocalListener.FreePort()
        Using server As Process = LocalListener.StartServer("PostcodeServer.exe", port, folder)
            Try
                SetSetting("PostcodeServer", "http://127.0.0.1:" & port)
                ' The data key as the Setup window's OK saves it.
                settings.globalSettings.setSimply_DataKey(DataKey)
                settings.globalSettings.save()
                lookup()
            Finally
                chooser.Dispose()
                templateStructControl.doneJob(zStructureControl.doneJobTypes.doLookup)
                settings.globalSettings.setSimply_DataKey("")
                server.Kill()
                server.WaitForExit()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub A_typed_postcode_lists_its_addresses_and_the_chosen_one_fills_the_contact_cells_an_unknown_one_gets_the_service_error()
        WithPostcodeServer(
            Sub()
                Dim sheet As Excel.Worksheet = Open("Contacts.txt")
                sheet.Cells(4, 9).Value = "yo22 4dg"

                ' As AddinModule.DoLookup and DoLookupOnTag go for the postcode cell, after openCompanyAndReg.
                Assert.True(templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe))
                chooser.Start()
                Dim result As String = xeroLookup.SearchForAddress(4, 9, False, excelHelper.ActiveSheetGetCellTextByRef(4, 9), "CoPostZip^", False)

                Assert.Equal({"1 Quay Street, Whitby, YO22 4DG", "Bayside Wholesale Ltd, The Old Mill, 18 Quay Street, Northgate, Whitby, YO22 4DG"}, listed)
                Assert.Equal("YO22 4DG", result)
                Assert.Equal({"Bayside Wholesale Ltd", "The Old Mill", "18 Quay Street", "Northgate", "Whitby", "North Yorkshire", "United Kingdom"},
                             {3, 4, 5, 6, 7, 8, 10}.Select(Function(c) excelHelper.ActiveSheetGetCellTextByRef(4, c)))

                ' The dialog's search shows the service's error for an unknown postcode or data key.
                Dim search As New zSimplyPostcode
                Assert.False(search.GetFullAddressToList(DataKey, "ZZ9 9ZZ", New ListBox))
                Assert.Equal("Postcode not found: ZZ9 9ZZ", search.General_errormessage)
                Assert.False(search.GetFullAddressToList("NO-SUCH-KEY", "YO22 4DG", New ListBox))
                Assert.Equal("Data key not recognised: NO-SUCH-KEY", search.General_errormessage)
            End Sub)
    End Sub

    <Fact>
    Public Sub A_header_postcode_writes_the_company_into_the_name_or_else_the_attention_as_the_sheet_settings_say()
        WithPostcodeServer(
            Sub()
                Dim sheet As Excel.Worksheet = Open("InvoiceAddress.txt")
                ' Settings A23 "Write Company name into Name" and A24 "else ... into AttentionTo", then the name and attention cells.
                For Each expected In {({True, False, "Bayside Wholesale Ltd", ""}), ({False, True, "", "Bayside Wholesale Ltd"}), ({False, False, "", ""})}
                    ' As the Setup window's OK saves the two ticks.
                    sheetSettings.SettingSaveToSheet("A23", expected(0), "", zSheetSettings.dataType.CheckBox)
                    sheetSettings.SettingSaveToSheet("A24", expected(1), "", zSheetSettings.dataType.CheckBox)
                    For Each r In {4, 5, 6}
                        sheet.Cells(r, 3).Value = ""
                    Next
                    ' As DoLookupOnHeader and DoLookupOnTag go for the header postcode cell, after openCompanyAndReg.
                    Assert.True(templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe))
                    chooser.Start()
                    Assert.Equal("YO22 4DG", xeroLookup.SearchForAddress(3, 3, False, "yo22 4dg", "CoPostalCode^", True))
                    Assert.Equal({"The Old Mill", CStr(expected(2)), CStr(expected(3))}, {6, 4, 5}.Select(Function(r) excelHelper.ActiveSheetGetCellTextByRef(r, 3)))
                Next
            End Sub)
    End Sub

    Private Sub chooser_Tick(sender As Object, e As EventArgs) Handles chooser.Tick
        Dim dialog As frmSimplyPostcode = Application.OpenForms.OfType(Of frmSimplyPostcode)().FirstOrDefault()
        ticks += 1
        If dialog Is Nothing OrElse dialog.ListBox1.Items.Count = 0 Then
            ' After 10 s the dialog and its messages are closed, so the test fails rather than waits.
            If ticks > 100 Then Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f) f.Close())
            Return
        End If
        chooser.Stop()
        listed = dialog.ListBox1.Items.Cast(Of String)().ToArray()
        dialog.ListBox1.SelectedIndex = 1
        dialog.SelectIt()
    End Sub
End Class
