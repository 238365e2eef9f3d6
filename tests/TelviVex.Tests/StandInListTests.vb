Imports Xunit

''' <summary>
''' Organisation profile, the eight cached lists and the cache settings windows against the Xero
''' stand-in.
''' </summary>
<Collection("Xero stand-in")>
Public Class StandInListTests
    Private ReadOnly xero As XeroStandIn

    Public Sub New(fixture As XeroStandIn)
        xero = fixture
    End Sub

    <Fact> Public Sub ProfileAndCachedListsLoadValidateAndSearch()
        ' db comes from one Open call, and the profile below is read through another.
        Dim db = xero.Open().curDB
        Dim name = "", country = "", currency = "", x = ""
        ' x takes the four remaining outputs, which are not checked.
        Assert.True(xero.Open().getProfileIfPossible(name, country, currency, x, x, x, x))
        Assert.Equal({"Harbour Lane Trading Limited", "GB", "GBP"}, {name, country, currency})

        ' All eight are typed as commonEntity so that one loop can force a load on each. The
        ' expected counts further down follow this same order: 13 accounts, 6 tax codes, and so
        ' on.
        Dim lists As commonEntity() = {db.account, db.tax, db.currency, db.contact, db.product, db.trackingCategory, db.ContactGroup, db.docTheme}
        For Each list In lists
            list.LoadRecsIfNeedBe(True)
        Next
        Assert.Equal({13, 6, 3, 3, 2, 2, 2, 2}, lists.Select(Function(l) l.recListCode.Count).ToArray())

        Dim err As String = ""
        Assert.True(db.account.validate("200", xeroAccountCached.account_FilterType.revenue, err))
        Assert.False(db.account.validate("200", xeroAccountCached.account_FilterType.expense, err))
        ' "090" passes as a payment account and "200" does not, so the filter separates the two.
        Assert.Equal({True, False}, {db.account.validate("090", xeroAccountCached.account_FilterType.paymentAccount, err), db.account.validate("200", xeroAccountCached.account_FilterType.paymentAccount, err)})
        Assert.True(db.tax.validate("INPUT2", xeroTaxCode.tax_FilterType.purchase, err, x, False))
        Assert.True(db.currency.validate("EUR", err))
        Assert.True(db.trackingCategory.validateAndGetTrackingOptionID("North", 1, err))
        ' "North" is an option of the tracking category and "West" is not.
        Assert.False(db.trackingCategory.validateAndGetTrackingOptionID("West", 1, err))
        Assert.True(db.contact.getRecByCode("BAY001"))
        ' With True the match is returned as "code, name", as for accounts and currencies; without
        ' it, only one field comes back.
        Assert.Equal("200, Sales", db.account.SearchForTyedSoFarWithFilter("20", , True))
        Assert.Equal("WIDGET-A", db.product.SearchForTyedSoFarWithFilter("WID"))
        Assert.Equal("USD, United States Dollar", db.currency.SearchForTyedSoFar("US", True))
        Assert.Equal("Preferred Suppliers", db.ContactGroup.SearchForTyedSoFar("Pref"))
        ' The theme ID is checked against the store record found by the name "Standard".
        Assert.Equal(CStr(xero.Record("BrandingThemes", "Name", "Standard")("BrandingThemeID")), db.docTheme.GetIDByCode("Standard"))
    End Sub

    <Fact> Public Sub CacheWindowsShowCountsSaveIntervalsAndRefresh()
        Dim online = xero.Open()
        online.curDB.account.LoadRecsIfNeedBe(True)
        online.curDB.currency.LoadRecsIfNeedBe(True)
        ' Both lists are loaded and asyncProcessList is run first, so the window has counts to
        ' show.
        online.asyncProcessList()

        online.cacheShowSettings()
        Dim frm = Application.OpenForms.OfType(Of frmCacheSettings).Single()
        Assert.Equal("13", Control(frm, "accCount").Text)
        Assert.Equal("3", Control(frm, "curCount").Text)
        ' Choosing "2 hrs" is saved at once, as 2 × 3600 = 7200 seconds for Currencies.
        CType(Control(frm, "CurUpdateCombo"), ComboBox).SelectedItem = "2 hrs"
        Assert.Equal(7200, online.cacheSettingsALL.getcacheRefreshSecs("Currencies"))
        ' Moving the last read an hour back makes the refresh visible: after Refresh All it must
        ' fall within the last minute.
        online.curDB.currency.xeroLastReadDateTime = Now.AddHours(-1)
        CType(Control(frm, "Button3"), Button).PerformClick()
        CType(Control(frm, "ButtonRefreshAll"), Button).PerformClick()
        Assert.True(online.curDB.currency.xeroLastReadDateTime > Now.AddMinutes(-1))
        frm.Close()

        ' The second window, built on the global qboOnLine over the same cacheFolder and URL,
        ' shows the same account count and the "2 hrs" chosen in the first window.
        qboOnLine = New qboOnLineClass
        qboOnLine.initialise("TelviVex.Tests", cacheFolder, cacheFolder, False, False, xero.Url)
        qboOnLine.ChangeOrOpenCompany("HARB01")
        qboOnLine.cacheShowSettings()
        Dim qbo = Application.OpenForms.OfType(Of frmQboCacheSettings).Single()
        Assert.Equal("13", Control(qbo, "accCount").Text)
        Assert.Equal("2 hrs", Control(qbo, "CurUpdateCombo").Text)
        qbo.Close()
    End Sub

    <Fact> Public Sub ContactSearchByAccountNumberListsContactsThatHaveNone()
        Dim online = xero.Open()
        Dim post = online.curDB.contactGetPOST
        post.ResetAllCache()
        For Each name In {"Stand-in Search One", "Stand-in Search Two"}
            ' Both contacts are created with no account number.
            post.addRecordToUpdate(New xeroContactRecord.Contact With {.Name = name}, New trackExcelUpdateClass With {.excelRow = 2}, "")
        Next
        Assert.True(post.saveAll(), DataErrorText)
        online.curDB.contact.forceCacheRefreshOnNextRead()

        ' Searching by name in account-number mode lists both in the search window.
        online.SW_ContactSearchMode = xeroContact.custSuppSearchTypes.id
        Dim listed As Integer = 0
        ' A Windows Forms timer ticks on this thread's message loop, which keeps running while the
        ' search shows its list window. Each tick records the item count and closes that window so
        ' the search call can return.
        Using timer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each frm In Application.OpenForms.OfType(Of frmDisplayList3Col)().ToList()
                                           listed = CType(Control(frm, "ListViewBox"), ListView).Items.Count
                                           frm.Close()
                                       Next
                                   End Sub
            timer.Start()
            online.curDB.contact.SearchForTyedSoFarWithFilter("Stand-in Search$")
        End Using
        ' The mode is reset and the contacts deleted before the count is asserted, so a failing
        ' count still leaves the shared store and settings as they were. And, not AndAlso, runs
        ' both deletes even if the first fails.
        online.SW_ContactSearchMode = 0
        Assert.True(online.curDB.contact.deleteByCode("Stand-in Search One") And online.curDB.contact.deleteByCode("Stand-in Search Two"))
        Assert.Equal(2, listed)
    End Sub

    Private Shared Function Control(frm As Form, name As String) As Control
        ' Find searches nested containers as well, and Single throws if the name matches no
        ' control or more than one.
        Return frm.Controls.Find(name, True).Single()
    End Function
End Class
