Imports TelviVex.com.chilkatsoft

Public Class xeroCompanyClass
    Public tenantId As String
    Public CompanyName As String

    Public OLECode As String 'only ever used for adminMode



    ''' <summary>
    ''' Stays Nothing until setOLECode runs, and ResetAllCache calls into it, so setOLECode must
    ''' come before ResetAllCache or CloseDatabase.
    ''' </summary>
    Public cacheSettings As cacheSettingsCompanyClass

    Public account As New xeroAccountCached 'use this to load up the data
    Public settings As New xeroSystemSettings
    Public tax As New xeroTaxCode
    Public currency As New xeroCurrency
    Public contact As New xeroContact
    Public contactGetPOST As New xeroContactGET_POST
    Public product As New xeroProductCached
    Public productGetPOST As New xeroProductGET_POST
    Public trackingCategory As New xeroTrackingCategory
    Public ContactGroup As New xeroContactGroup
    Public transactions As New xeroTransactions
    Public docTheme As New xeroBanding
    ''' <summary>
    ''' Each cached component clears its own data; cacheSettings is the one member here that is not
    ''' created with the company, which is why the setOLECode order matters.
    ''' </summary>
    Public Sub ResetAllCache()
        account.ResetAllCache()
        settings.ResetAllCache()
        tax.ResetAllCache()
        currency.ResetAllCache()
        contact.ResetAllCache()
        product.ResetAllCache()
        trackingCategory.ResetAllCache()

        transactions.ResetAllCache()
        docTheme.ResetAllCache()
        cacheSettings.ResetAllCache()
        contactGetPOST.ResetAllCache()
        productGetPOST.ResetAllCache()
    End Sub

    ''' <summary>
    ''' Each call builds a fresh cacheSettingsCompanyClass keyed by the new code, replacing any
    ''' earlier instance.
    ''' </summary>
    Sub setOLECode(OLECode_ As String)
        OLECode = OLECode_
        cacheSettings = New cacheSettingsCompanyClass(OLECode)
    End Sub


    ''' <summary>
    ''' At present the only work done is clearing every cache.
    ''' </summary>
    Public Sub CloseDatabase()
        'release any db connection here - files, sql, whatever
        ResetAllCache()
    End Sub

    ''' <summary>
    ''' A missing name counts as demo; otherwise the match is a case-sensitive substring, so "Demo
    ''' Company (UK)" is true and "demo company" is false.
    ''' </summary>
    Public Function areWeUsingDemoCompany() As Boolean
        If IsNothing(CompanyName) Then Return True
        Return CompanyName.Contains("Demo Comp")
    End Function

    ''' <summary>
    ''' Halves go away from zero, not to even: roundDp(2.5, 0) gives 3 and roundDp(-1.5, 0) gives
    ''' -2.
    ''' </summary>
    Function roundDp(ByVal v As Double, Optional ByVal dp As Integer = 2) As Double
        Return Math.Round(v, dp, MidpointRounding.AwayFromZero)
    End Function

End Class
