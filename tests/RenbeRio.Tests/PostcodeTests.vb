Imports System.IO
Imports Microsoft.Win32
Imports AddinExpress.MSO
Imports Xunit

''' <summary>
''' The postcode lookup on a contacts sheet against the address-service stand-in (stubs/PostcodeServer), from
''' xeroLookupClass.SearchForAddress: what DoLookupOnTag runs for a SIMPLYPOSTCODE tag once openCompanyAndReg's
''' licence check has let it through (that check always refuses here).
''' </summary>
Public Class PostcodeTests
    Implements IDisposable

    Private Const SettingsKey As String = "Software\POSTTRANONLINE\Settings"
    Private Const DataKey As String = "TEST-KEY-42"
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "RenbeRioPostcode_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As Process
    Private ReadOnly app As New Excel.Application
    Private ReadOnly addin As New AddinModule
    Private ReadOnly saved As New Dictionary(Of String, Object)
    ' Answers the address dialog as a user would: takes the second address listed.
    Private WithEvents chooser As New Timer With {.Interval = 100}
    Private ticks As Integer
    Private listed As String()

    Public Sub New()
        ' The stand-in on a free port, its data folder holding this test's addresses.
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(root, "postcodes"))
        File.Copy(Path.Combine(bin, "Postcodes", "addresses.json"), Path.Combine(root, "postcodes", "addresses.json"))
        Dim port As Integer = LocalListener.FreePort()
        server = Process.Start(New ProcessStartInfo(Path.Combine(bin, "PostcodeServer.exe"), port & " """ & Path.Combine(root, "postcodes") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        server.BeginOutputReadLine()
        For i = 1 To 100
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                    Exit For
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For Each setting In {"AppID=0", "PostcodeServer=http://127.0.0.1:" & port}
                Dim name As String = setting.Split("="c)(0)
                saved(name) = key.GetValue(name)
                key.SetValue(name, setting.Substring(name.Length + 1))
            Next
        End Using
        renbeRio.initialisation_setIdentity("")
        Assert.True(renbeRio.initialisation_secondStage(root))
        registrationV2 = New zRegistrationV2(settings.NetWorkDirectory, "WELNENEX", settings.settingsRegNameAll, ApplicationName)
        settings.LocalTagsDirectory = Path.Combine(bin, "RenbeRio_0_Tags")
        addin.HostApplication = app
        windowManager.SetHandleToAddinModule(addin)
        excelHelper.ExcelInitialise(addin, addin.ExcelApp)
        ' The data key as the Setup window's OK saves it.
        settings.globalSettings.setSimply_DataKey(DataKey)
        settings.globalSettings.save()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        chooser.Dispose()
        templateStructControl.doneJob(zStructureControl.doneJobTypes.doLookup)
        settings.globalSettings.setSimply_DataKey("")
        settings.AccountsAppID = "50" ' the default the other add-in tests run with
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            For Each kv In saved
                If kv.Value Is Nothing Then key.DeleteValue(kv.Key, False) Else key.SetValue(kv.Key, kv.Value)
            Next
        End Using
        app.Quit()
        server.Kill()
        server.WaitForExit()
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub A_typed_postcode_lists_its_addresses_and_the_chosen_one_fills_the_contact_cells_an_unknown_one_gets_the_service_error()
        Dim file As String = Path.Combine(root, "Contacts.txt")
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workbooks", "Contacts.txt"), file)
        Dim wb As Excel.Workbook = app.Workbooks.Open(file)
        Dim events As ADXExcelAppEvents = addin.GetContainer().Components.OfType(Of ADXExcelAppEvents)().First()
        events.RaiseWorkbookOpen(wb)
        events.RaiseWorkbookActivate(wb)
        CType(wb.ActiveSheet, Excel.Worksheet).Cells(4, 9).Value = "yo22 4dg"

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
