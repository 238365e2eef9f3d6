Imports Xunit

''' <summary>
''' Accounts, contacts and items created, updated, read back and archived on the Xero stand-in.
''' </summary>
<Collection("Xero stand-in")>
Public Class StandInMaintenanceTests
    Private ReadOnly xero As XeroStandIn
    Private ReadOnly db As xeroCompanyClass

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test opens the company again and gets a
    ''' fresh curDB.
    ''' </summary>
    Public Sub New(fixture As XeroStandIn)
        xero = fixture
        db = xero.Open().curDB
    End Sub

    <Fact> Public Sub AccountsCreateUpdateArchive()
        Dim acc = db.account
        acc.LoadRecsIfNeedBe()
        acc.addRecordToUpdate(New xeroAccountCached.accountClass With {.Code = "471", .Name = "Stand-in costs", .Type = "OVERHEADS", .TaxType = "INPUT2", .Status = "ACTIVE"})
        ' DataErrorText is shown as the failure message when a save fails.
        Assert.True(acc.saveAll(True), DataErrorText)
        acc.addRecordToUpdate(New xeroAccountCached.accountClass With {.Code = "472", .Name = "Stand-in fees", .Type = "OVERHEADS", .TaxType = "INPUT2", .Status = "ACTIVE"})
        Assert.True(acc.saveAll(True), DataErrorText)
        ' getRecByCode loads the found record into acc.rec, which the next step edits and queues
        ' again.
        Assert.True(acc.getRecByCode("471"))

        acc.rec.Name = "Stand-in costs renamed"
        acc.addRecordToUpdate(acc.rec)
        Assert.True(acc.saveAll(False), DataErrorText)
        ' Deleting does not remove the account; the store keeps it with status ARCHIVED, as
        ' checked below.
        Assert.True(acc.deleteByCode("472"))
        ' The cache file written afterwards no longer holds it either.
        acc.asyncCacheWrite(db.OLECode)
        acc.ResetAllCache()

        ' These checks read the server's store directly, not the client's cache.
        Assert.Equal("Stand-in costs renamed", CStr(xero.Record("Accounts", "Code", "471")("Name")))
        Assert.Equal("ARCHIVED", CStr(xero.Record("Accounts", "Code", "472")("Status")))
        Assert.False(acc.validate("472", xeroAccountCached.account_FilterType.all, ""))
    End Sub

    <Fact> Public Sub ContactsCreateReadUpdateArchive()
        Dim post = db.contactGetPOST
        post.ResetAllCache()
        ' Row 2 claims the account number STD001.
        post.addRecordToUpdate(New xeroContactRecord.Contact With {.Name = "Stand-in Contact", .AccountNumber = "STD001", .ContactNumber = "STD-N1"}, New trackExcelUpdateClass With {.excelRow = 2, .AccountNumber = "STD001"}, "")
        ' A second row with the same account number is refused, and the caller is told why.
        Dim refused As String = ""
        Assert.False(post.addRecordToUpdate(New xeroContactRecord.Contact With {.Name = "Again"}, New trackExcelUpdateClass With {.excelRow = 3, .AccountNumber = "STD001"}, refused))
        Assert.Contains("row 3", refused)
        Assert.True(post.saveAll(), DataErrorText)
        ' The cache is told to re-read, so the new contact is fetched from the server and not
        ' served from the stale list.
        db.contact.forceCacheRefreshOnNextRead()
        post.ResetAllCache()
        ' A contact queued earlier goes out in the same request; the one asked for is still the one read.
        Assert.True(post.addToGetList("BAY001"))
        Assert.True(post.getRecByAnyThingFromServer("STD001"), DataErrorText)
        Assert.Equal("STD001", post.rec.AccountNumber)

        Dim contact = post.rec
        contact.Name = "Stand-in Contact Ltd"
        post.ResetAllCache()
        ' The update is tracked by ContactID rather than by account number.
        post.addRecordToUpdate(contact, New trackExcelUpdateClass With {.excelRow = 3, .ContactID = contact.ContactID}, "")
        Assert.True(post.saveAll(), DataErrorText)
        Assert.True(db.contact.deleteByCode("STD001"), DataErrorText)
        ' Archived, it is found neither by its contact number nor in the cache file written afterwards.
        Assert.False(db.contact.getRecByContactNumber("STD-N1"))
        db.contact.asyncCacheWrite(db.OLECode)
        db.contact.ResetAllCache()
        Assert.False(db.contact.getRecByCode("STD001"))

        Dim stored = xero.Record("Contacts", "AccountNumber", "STD001")
        ' The store shows both the new name and the archived status.
        Assert.Equal({"Stand-in Contact Ltd", "ARCHIVED"}, {CStr(stored("Name")), CStr(stored("ContactStatus"))})
    End Sub

    <Fact> Public Sub ItemsCreateReadArchive()
        Dim post = db.productGetPOST
        post.ResetAllCache()
        ' Row 2 creates the item by code and name only.
        post.addRecordToUpdate(New xeroProductItemRecord.Item With {.Code = "STD-ITEM", .Name = "Stand-in item"}, New trackExcelUpdateClass With {.excelRow = 2}, "")
        Assert.True(post.saveAll(), DataErrorText)
        db.product.forceCacheRefreshOnNextRead()
        post.ResetAllCache()

        ' The item is read back from the server by its code before it is archived.
        Assert.True(post.getRecByAnyThingFromServer("STD-ITEM"), DataErrorText)
        Assert.Equal("Stand-in item", post.rec.Name)
        Assert.True(db.product.deleteByCode("STD-ITEM"), DataErrorText)
        Assert.Equal("ARCHIVED", CStr(xero.Record("Items", "Code", "STD-ITEM")("Status")))
    End Sub
End Class
