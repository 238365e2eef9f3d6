Imports System.Runtime.CompilerServices
Imports System.Collections.Generic
Imports Newtonsoft


Imports TelviVex.globals

''' <summary>
''' Loads the organisation record under a lock while a status window is shown, then adds the two
''' tracking category names to that record.
''' </summary>
Public Class xeroSystemSettings
    Inherits commonEntity


    ''' <summary>
    ''' Response envelope; only the first entry of Organisations is used.
    ''' </summary>
    Class jsonClass


        Public Id As String
        Public Status As String
        Public ProviderName As String
        Public DateTimeUTC As String
        Public Organisations As List(Of Organisation)

    End Class

    Class Address
        Property AddressType As String
        Property AddressLine1 As String
        Property AddressLine2 As String
        Property City As String
        Property PostalCode As String
        Property Country As String
        Property AttentionTo As String
    End Class

    Class ExternalLink
        Property LinkType As String
        Property Url As String

    End Class

    Class Bills
        Property Day As Integer
        Property Type As String
    End Class

    Class Sales
        Property Day As Integer
        Property Type As String
    End Class

    Class PaymentTerms
        Property Bills As Bills
        Property Sales As Sales
    End Class

    ''' <summary>
    ''' Organisation as deserialized from the server. The four fields after the properties start
    ''' with the defaults given here, and LoadSettingsIfNeedBe sets TrackingName1 and TrackingName2
    ''' after deserializing.
    ''' </summary>
    Public Class Organisation
        Property APIKey As String
        Property Name As String
        Property LegalName As String
        Property PaysTax As Boolean
        Property Version As String
        Property OrganisationType As String
        Property BaseCurrency As String
        Property CountryCode As String
        Property IsDemoCompany As Boolean
        Property OrganisationStatus As String
        Property TaxNumber As String
        Property FinancialYearEndDay As Integer
        Property FinancialYearEndMonth As Integer
        Property SalesTaxBasis As String
        Property SalesTaxPeriod As String
        Property PeriodLockDate As Date
        Property CreatedDateUTC As Date
        Property OrganisationEntityType As String
        Property Timezone As String
        Property ShortCode As String
        Property OrganisationID As String
        Property Edition As String
        Property [Class] As String
        Property Addresses As List(Of Address)
        Property ExternalLinks As List(Of ExternalLink)
        Property PaymentTerms As PaymentTerms


        ''' <summary>
        ''' Number format masks: 1234.5 with the price mask gives "1,234.50", and 1234 with the
        ''' stock mask gives "1,234".
        ''' </summary>
        Public DP_PriceMask As String = "#,##0.00"
        Public DP_StockQtyMask As String = "#,##0"
        Public TrackingName1 As String = ""
        Public TrackingName2 As String = ""

    End Class

    ''' <summary>
    ''' Current organisation, which is Nothing after ResetAllCache until a load succeeds.
    ''' </summary>
    Public rec As Organisation

    Public Overrides Sub ResetAllCache()
        rec = Nothing

    End Sub

    Sub New()
        objName = "Organisations"
        jsonEndPoint = "Organisations"
        Search_Col1_width = 100
        Search_Col2_width = 1000
        Search_Col3_width = 0
    End Sub

    ''' <summary>
    ''' Lock object that makes concurrent callers run the load one at a time.
    ''' </summary>
    Dim lockWhileLoading As New Object
    ''' <summary>
    ''' Clears both dictionaries, reads the organisation list, copies the first entry to rec, then
    ''' asks trackingCategory for category names 1 and 2. Returns True on success and False when the
    ''' connection fails. When an exception is caught, the message goes to DataErrorText and the
    ''' function returns the default False.
    ''' </summary>
    Function LoadSettingsIfNeedBe() As Boolean

        DataErrorText = ""
        Dim HaveData As Boolean = False
        Dim count As Long = 0

        Try
            Try

                Dim json As String = ""

                ' The lock covers the whole read-and-populate sequence, and a Return inside
                ' SyncLock still releases it.
                SyncLock lockWhileLoading

                    recListCode.Clear()
                    recListID.Clear()

                    xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint, "")


                    ' Returning here still runs the outer Finally, so the status window also
                    ' closes when the connection fails.
                    If xeroOnLine.xeroConnection.getJSON(jsonEndPoint, json, "", "", "") = False Then Return False ' parently an error in conection

                    ' Only a valid response replaces rec and clears the refresh flag; otherwise
                    ' rec keeps its earlier value.
                    If isValidJSONresponse(json) Then

                        Dim jsonDataObj As jsonClass
                        jsonDataObj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of jsonClass)(json)

                        rec = jsonDataObj.Organisations.Item(0) ' will also proibaly have other things in here.
                        forceCacheRefreshOnNextReadFlg = False

                    End If

                    MyBase.LoadRecsIfNeedBe()
                    listRead = True

                    ' also get any details for the tracking cats
                    rec.TrackingName1 = xeroOnLine.curDB.trackingCategory.getTrackingCatName(1)
                    rec.TrackingName2 = xeroOnLine.curDB.trackingCategory.getTrackingCatName(2)

                    Return True

                End SyncLock

            Catch ex As Exception
                DataErrorText = ex.Message


            End Try
        Finally
            ' The outer Finally runs on every exit, including returns from inside the lock and
            ' caught exceptions, so the status window is closed each time.
            xeroOnLine.visualFeedback.frmStatusClose()

        End Try

    End Function


End Class
