Imports Newtonsoft.Json

Public Class xeroProductItemRecord
    Public Class PurchaseDetails
        Public Property UnitPrice As Double
        Public Property AccountCode As String
        Public Property COGSAccountCode As String
        Public Property TaxType As String
    End Class

    Public Class SalesDetails
        Public Property UnitPrice As Double
        Public Property AccountCode As String
        Public Property TaxType As String
    End Class

    Public Class ValidationErrorsClass
        Public Property Description As String
        Public Property Message As String
    End Class
    Public Class Item
        Public Property ItemID As String
        Public Property Code As String
        Public Property Description As String

        Public Property PurchaseDescription As String

        Public Property UpdatedDateUTC As DateTime


        Public Property PurchaseDetails As PurchaseDetails
        Public Property SalesDetails As SalesDetails
        Public Property Name As String
        Public Property IsTrackedAsInventory As Boolean
        Public Property IsSold As Boolean
        Public Property IsPurchased As Boolean
        Public Property InventoryAssetAccountCode As String
        Public Property TotalCostPool As Double?
        Public Property QuantityOnHand As Double?
        Public Property StatusAttributeString As String
        Public Property ValidationErrors As ValidationErrorsClass()
        Public Property Warnings As ValidationErrorsClass()

        ''' <summary>
        ''' Ensures PurchaseDetails exists before a caller writes to its fields. An existing object
        ''' is kept as it is, so calling this again does no harm.
        ''' </summary>
        Public Sub createPurchaseDetailsIfNeedBe()
            If IsNothing(PurchaseDetails) Then
                Dim purchsaseDetailsRecord As New xeroProductItemRecord.PurchaseDetails
                PurchaseDetails = purchsaseDetailsRecord
            End If

        End Sub
        ''' <summary>
        ''' Same as createPurchaseDetailsIfNeedBe, but for SalesDetails. A record already present is
        ''' never replaced.
        ''' </summary>
        Public Sub createSalesDetailsIfNeedBe()
            If IsNothing(SalesDetails) Then
                Dim salesDetailsRecord As New xeroProductItemRecord.SalesDetails
                SalesDetails = salesDetailsRecord
            End If
        End Sub

        ''' <summary>
        ''' Returns two tab-terminated fields: unit price, then tax type. For example, a price of
        ''' 12.5 and tax type T give "12.5", tab, "T", tab. Without SalesDetails it returns "0" and
        ''' two tabs, so callers joining columns still get the same field count.
        ''' </summary>
        Public Function getSalesInfo() As String
            If isSalesDetails() Then
                Return SalesDetails.UnitPrice & vbTab & SalesDetails.TaxType & vbTab
            Else
                Return (0) & vbTab & vbTab
            End If
        End Function

        ''' <summary>
        ''' Unlike getSalesInfo, this returns only the number, and falls back to 0.0 when
        ''' SalesDetails is absent.
        ''' </summary>
        Public Function getSalesPrice() As Double
            If Not IsNothing(SalesDetails) Then
                Return SalesDetails.UnitPrice
            Else
                Return 0.0
            End If
        End Function
        ''' <summary>
        ''' Mirror of getSalesInfo for PurchaseDetails, with the same "0" plus two tabs fallback.
        ''' </summary>
        Public Function getPurchaseInfo() As String
            If isPurchaseDetails() Then
                Return PurchaseDetails.UnitPrice & vbTab & PurchaseDetails.TaxType & vbTab
            Else
                Return (0) & vbTab & vbTab
            End If
        End Function
        Public Function isSalesDetails() As Boolean
            Return Not IsNothing(SalesDetails)
        End Function

        Public Function isPurchaseDetails() As Boolean
            Return Not IsNothing(PurchaseDetails)
        End Function

        ''' <summary>
        ''' Builds a display label of the name, then the optional quantity, then the price formatted
        ''' with thousands separators and two decimals. For example, name Widget, quantity 3 and
        ''' sales price 1234.5 give "Widget 3 1,234.50" when the quantity setting is 1. If the
        ''' chosen details object is missing, the quantity is dropped too and only the name is
        ''' returned.
        ''' </summary>
        Public Function getSearchName(ByVal searchType As type_FilterType) As String
            Dim qtyStr As String = ""
            ' The quantity is included only when the shared setting equals exactly 1. A Nothing
            ' QuantityOnHand leaves just the leading space.
            If xeroOnLine.cacheSettingsALL.settings.productRefreshMode_Qty = 1 Then qtyStr = " " & QuantityOnHand
            Select Case searchType
                Case type_FilterType.all
                    Dim priceStr As String = ""
                    If Not IsNothing(SalesDetails) Then
                        priceStr = qtyStr & " " & Format(SalesDetails.UnitPrice, "#,##0.00")
                    End If
                    Return Name & priceStr
                Case type_FilterType.sales
                    Dim priceStr As String = ""
                    If Not IsNothing(SalesDetails) Then
                        priceStr = qtyStr & " " & Format(SalesDetails.UnitPrice, "#,##0.00")
                    End If

                    Return Name & priceStr
                Case type_FilterType.purchase
                    Dim priceStr As String = ""
                    If Not IsNothing(PurchaseDetails) Then
                        ' Purchase labels also append the inventory asset account code after the
                        ' price.
                        priceStr = qtyStr & " " & Format(PurchaseDetails.UnitPrice, "#,##0.00") & " " & InventoryAssetAccountCode
                    End If
                    Return Name & priceStr
                Case Else
                    ' Any filter value outside the enum gives an empty label.
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Upper-cased, pipe-joined key used for case-insensitive matching. Any Nothing part
        ''' becomes empty, so the two separators always remain.
        ''' </summary>
        Public Function getSearchKey() As String
            Return UCase(Name & "|" & Description & "|" & ItemID)
        End Function

    End Class
    Public Enum type_FilterType
        all = 0
        sales = 1
        purchase = 2
        none = all
    End Enum
End Class
