Imports System.IO
Imports Xunit

''' <summary>
''' Sign-in, company list and picker, company change, token refresh, disconnect and revoke against
''' the Xero stand-in.
''' </summary>
<Collection("Xero stand-in")>
Public Class StandInConnectTests
    ''' <summary>
    ''' xUnit builds one XeroStandIn for the named collection and passes it to each class in that
    ''' collection. Tests in one collection run one at a time, so they all share one server and its
    ''' store.
    ''' </summary>
    Private ReadOnly xero As XeroStandIn

    Public Sub New(fixture As XeroStandIn)
        xero = fixture
    End Sub

    <Fact> Public Sub SignInThroughBrowserOpensFirstCompanyAndListsAll()
        xero.Forget()

        Dim online = xero.Open("")

        Assert.True(online.ShowDoesTokenFileExist())
        Assert.Equal("HARB01 Harbour Lane Trading Ltd", online.getCompanyName())
        Dim list As New ListView
        list.Columns.Add("Code") : list.Columns.Add("Name") : list.Columns.Add("Tenant")
        ' The items' Text is the first column, so only the codes HARB01 and KOWH01 are compared,
        ' in that order.
        online.GetConnectedCompanyListToDisplay(list, False, "HARB01")
        Assert.Equal({"HARB01", "KOWH01"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        ' The lower-case "kow" still finds KOWH01, returned as code, then name.
        Assert.Equal("KOWH01, Kowhai Ridge Supplies Ltd", online.SearchForTyedSoFar("kow", "", True))
    End Sub

    <Fact> Public Sub TokenRefreshKeepsTheOpenCompany()
        Dim online = xero.Open("KOWH01")
        Dim kowhai As String = online.getTenantId()
        ' Putting expiresAt a minute in the past makes getJSON renew the token before reading. The
        ' asserts then check that the tenant is unchanged and that the expiry has moved forward.
        online.xeroConnection.expiresAt = Now.AddMinutes(-1)
        Dim json As String = ""

        Assert.True(online.xeroConnection.getJSON("Organisations", json), DataErrorText)

        Assert.Equal(kowhai, online.xeroConnection.tenantId)
        Assert.Contains("Kowhai Ridge Supplies", json)
        Assert.True(online.xeroConnection.expiresAt > Now)
        ' The shared fixture is left on HARB01 for whichever test runs next.
        online.ChangeOrOpenCompany("HARB01")
    End Sub

    <Fact> Public Sub DisconnectOneCompanyThenRevokeAll()
        Dim online = xero.Open()
        Dim kowhai As String = online.xeroConnection.jsonDataTennentList.Single(Function(t) t.OLECode = "KOWH01").tenantId

        ' Only the KOWH01 connection leaves the store. Revoking then empties Connections, and any
        ' later read fails.
        Assert.True(online.DeleteSingleCompanyConnection(kowhai))
        Assert.DoesNotContain(kowhai, xero.Store()("Connections").Select(Function(c) CStr(c("tenantId"))))

        Dim refreshToken As String = ""
        Assert.True(online.xeroConnection.revokeXeroToken(refreshToken))
        Assert.Empty(xero.Store()("Connections"))
        Assert.False(online.xeroConnection.getJSON("Organisations", ""))
        xero.Forget()
    End Sub
End Class
