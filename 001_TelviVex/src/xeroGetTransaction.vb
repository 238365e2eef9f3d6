Imports System.Windows.Forms
Imports Newtonsoft.Json
Public Class xeroGetTransaction
	Inherits commonEntity

	Public Overrides Sub ResetAllCache()
		MyBase.ResetAllCache()
	End Sub

	''' <summary>
	''' Sets the endpoint that LoadRecs puts at the start of every request URL and also passes,
	''' unchanged, when it queues a later cache write.
	''' </summary>
	Public Sub New()
		objName = "Invoices Code"
		jsonEndPoint = "Invoices"
		Search_CodeIsANumber = False
		Search_AllowNameSearch = True
		Search_Col1_width = 160
		Search_Col2_width = 1000
		Search_Col3_width = 0
	End Sub

	''' <summary>
	''' Builds a tab-separated table of the cached invoices and puts it on the clipboard, so pasting
	''' into a spreadsheet gives one cell per field and one row per invoice. It returns False when
	''' an exception stops the copy, and True otherwise.
	''' </summary>
	Public Function copyToClipBoard() As Boolean
		Dim copied As Boolean = True
		Try
			' Makes sure jsonData holds records before the loop reads them. If the field is still
			' Nothing or an invoice has no Contact, the exception is caught, nothing is copied and
			' the error message is shown.
			LoadRecsIfNeedBe(False)
			globals.Tools.Visual.HourGlass(-1)
			Dim sb As New Text.StringBuilder
			' The thirteen header columns must stay in the same order as the row values below.
			' "TaxType" holds LineAmountTypes and "Gross" holds Total, so rename or reorder both
			' lines together.
			sb.AppendLine("InvoiceNumber" & vbTab & "Contact" & vbTab & "Date" & vbTab & "DueDate" & vbTab & "Status" & vbTab & "TaxType" & vbTab & "SubTotal" & vbTab & "TotalTax" & vbTab & "Gross" & vbTab & "CurrencyCode" & vbTab & "AmountDue" & vbTab & "AmountPaid" & vbTab & "AmountCredited")
			For Each line As Invoice In jsonData.Invoices
				' Dates and amounts are turned into text by string concatenation, so dates follow
				' the machine's current culture format. Amounts are already strings and appear
				' exactly as the service sent them.
				sb.AppendLine(line.InvoiceNumber & vbTab & line.Contact.Name & vbTab & line.Date & vbTab & line.DueDate & vbTab & line.Status & vbTab & line.LineAmountTypes & vbTab & line.SubTotal & vbTab & line.TotalTax & vbTab & line.Total & vbTab & line.CurrencyCode & vbTab & line.AmountDue & vbTab & line.AmountPaid & vbTab & line.AmountCredited)
			Next
			' SetText throws on an empty string, but the header row means the text is never empty.
			Clipboard.Clear()
			Clipboard.SetText(sb.ToString)
			globals.Tools.Visual.HourGlass(0)
			MsgBox("Data is on Clipboard", MsgBoxStyle.Information, globals.ApplicationName)
		Catch ex As Exception
			copied = False
			globals.Tools.Visual.HourGlass(0)
			MsgBox(ex.Message, MsgBoxStyle.Exclamation, globals.ApplicationName)
		End Try
		' Runs again after the Try so the HourGlass(0) call still happens when an exception skips
		' the one inside the block.
		globals.Tools.Visual.HourGlass(0)
		Return copied
	End Function

	''' <summary>
	''' Fetches invoices from the service and stores them in jsonData for copyToClipBoard and the
	''' base class to read. With a ContactID it asks for that contact's invoices, and without one
	''' for authorised invoices only.
	''' </summary>
	Public Function LoadRecs(Optional ByVal ContactID As String = "") As Long
		globals.DataErrorText = ""
		Dim result As Long = 0
		Dim numberOfRecs As Long = 0
		' The code lists are emptied before the fetch, so a failed request leaves them empty
		' rather than stale.
		recListCode.Clear()
		recListID.Clear()
		Try
			' This local String hides the class field of the same name, which is why the
			' deserialised result is assigned through Me.jsonData.
			Dim jsonData As String = ""
			Dim url As String = jsonEndPoint
			If ContactID <> "" Then
				' For example, ContactID "abc" gives "Invoices?ContactIDs=abc", and an empty
				' ContactID gives "Invoices?Statuses=AUTHORISED".
				url &= "?ContactIDs=" & ContactID
			Else
				url &= "?Statuses=AUTHORISED"
			End If
			If Not globals.xeroOnLine.xeroConnection.getJSON(url, jsonData, "", "", "") Then
				' A failed request returns before the refresh flag is cleared and before listRead
				' is set, so a later read can still try again.
				Return 0
			End If
			' An empty response keeps the invoices already held, and the refresh flag is cleared
			' only when new data actually arrived.
			If jsonData <> "" Then
				Me.jsonData = JsonConvert.DeserializeObject(Of jsonClass)(jsonData)
				forceCacheRefreshOnNextReadFlg = False
			End If
			If ShouldDoAWriteToCache() Then
				globals.xeroOnLine.asyncAddToListToProcessLater(jsonEndPoint)
			End If
			' Runs after the field has been replaced, so the base class works on the newly fetched
			' invoices.
			MyBase.LoadRecsIfNeedBe(False)
			listRead = True
			If Me.jsonData IsNot Nothing AndAlso Me.jsonData.Invoices IsNot Nothing Then
				numberOfRecs = Me.jsonData.Invoices.Length
			End If
			result = numberOfRecs
		Catch ex As Exception
			' Errors are reported through globals.DataErrorText, which was cleared at the start of
			' the call, instead of being thrown to the caller.
			globals.DataErrorText = ex.Message
		End Try
		Return result
	End Function

	''' <summary>
	''' [Option] and [Date] in these classes are bracketed because they are Visual Basic keywords.
	''' Json.NET still matches them to the JSON keys "Option" and "Date".
	''' </summary>
	Public Class Tracking
		Public Property TrackingCategoryID As String
		Public Property TrackingOptionID As String
		Public Property Name As String
		Public Property [Option] As String
	End Class
	Public Class Contact
		Public Property ContactID As String
		Public Property Name As String
	End Class

	''' <summary>
	''' Every value here is a String, so numbers are kept as the text the service sent and are never
	''' parsed.
	''' </summary>
	Public Class LineItem
		Public Property Description As String
		Public Property UnitAmount As String
		Public Property TaxType As String
		Public Property TaxAmount As String
		Public Property LineAmount As String
		Public Property AccountCode As String
		Public Property Quantity As String
		Public Property LineItemID As String
	End Class


	Public Class Payment
		Public Property BatchPaymentID As String
		Public Property PaymentID As String
		Public Property [Date] As Date
		Public Property Amount As String
		Public Property CurrencyRate As String
	End Class


	''' <summary>
	''' Amounts are Strings, unlike the Double amounts on credit notes, orders and quotes, so
	''' nothing in copyToClipBoard formats or rounds them.
	''' </summary>
	Public Class Invoice
		Public Property Contact As contact
		Public Property [Date] As Date
		Public Property DueDate As Date
		Public Property DateString As Date
		Public Property DueDateString As Date
		Public Property Status As String
		Public Property LineAmountTypes As String
		Public Property LineItems() As LineItem()
		Public Property SubTotal As String
		Public Property TotalTax As String
		Public Property Total As String
		Public Property UpdatedDateUTC As Date
		Public Property CurrencyCode As String
		Public Property Type As String
		Public Property InvoiceID As String
		Public Property InvoiceNumber As String
		Public Property AmountDue As String
		Public Property AmountPaid As String
		Public Property AmountCredited As String
		Public Property CurrencyRate As String
		''' <summary>
		''' Nullable, so when the key is null or missing the value stays Nothing instead of a
		''' default date.
		''' </summary>
		Public Property FullyPaidOnDate As Date?
		Public Property Payments As Payment()
		Public Property StatusAttributeString As String
		Public Property ValidationErrors() As ValidationErrorsClass()
		Public Property Warnings() As ValidationErrorsClass()
	End Class

	Public Class ValidationErrorsClass
		Public Property Description As String
		Public Property Message As String
	End Class

	''' <summary>
	''' Payments, credit notes and line items are typed as Object, so Json.NET fills them with
	''' untyped JSON tokens instead of the classes above.
	''' </summary>
	Public Class AlocatedInvoice
		Public Property InvoiceID As String
		Public Property InvoiceNumber As String
		Public Property Payments() As Object()
		Public Property CreditNotes() As Object()
		Public Property Prepayments() As Object()
		Public Property Overpayments() As Object()
		Public Property IsDiscounted As Boolean
		Public Property HasErrors As Boolean
		Public Property LineItems() As Object()
	End Class

	Public Class Allocation
		Public Property Amount As Double
		Public Property [Date] As Date
		Public Property Invoice As AlocatedInvoice
	End Class

	Public Class CrLineItem
		Public Property Description As String
		Public Property UnitAmount As Double
		Public Property TaxType As String
		Public Property TaxAmount As Double
		Public Property LineAmount As Double
		Public Property AccountCode As String
		Public Property Tracking() As [Tracking]()
		Public Property Quantity As Double
	End Class


	Public Class CreditNote
		Public Property CreditNoteID As String
		Public Property CreditNoteNumber As String
		Public Property Payments() As Object()
		Public Property ID As String
		Public Property HasErrors As Boolean
		Public Property CurrencyRate As Double
		Public Property Type As String
		Public Property Reference As String
		Public Property RemainingCredit As Double
		Public Property Allocations() As Allocation()
		Public Property HasAttachments As Boolean
		Public Property Contact As [contact]
		Public Property DateString As Date
		Public Property [Date] As Date
		Public Property Status As String
		Public Property LineAmountTypes As String
		Public Property LineItems() As [CrLineItem]()
		Public Property SubTotal As Double
		Public Property TotalTax As Double
		Public Property Total As Double
		Public Property UpdatedDateUTC As Date
		Public Property CurrencyCode As String
		Public Property FullyPaidOnDate As Date
		Public Property SentToContact As Boolean?
		Public Property BrandingThemeID As String
		''' <summary>
		''' Nullable, so a credit note with no due date deserialises with Nothing here.
		''' </summary>
		Public Property DueDateString As Date?
		Public Property DueDate As Date?
		Public Property StatusAttributeString As String
		Public Property ValidationErrors() As [ValidationErrorsClass]()
		Public Property Warnings() As [ValidationErrorsClass]()
	End Class

	Public Class POLineItem
		Public Property Description As String
		Public Property UnitAmount As Double
		Public Property TaxType As String
		Public Property TaxAmount As Double
		Public Property LineAmount As Double
		Public Property Tracking() As [Tracking]()
		Public Property Quantity As Double
		Public Property LineItemID As String
		Public Property ItemCode As String
		Public Property AccountCode As String
		''' <summary>
		''' Nullable, so a line with no discount is told apart from a zero discount.
		''' </summary>
		Public Property DiscountRate As Double?
	End Class

	Public Class PurchaseOrder
		Public Property PurchaseOrderID As String
		Public Property PurchaseOrderNumber As String
		Public Property DateString As Date
		Public Property [Date] As Date
		Public Property DeliveryDateString As Date
		Public Property DeliveryDate As Date
		Public Property DeliveryAddress As String
		Public Property AttentionTo As String
		Public Property Telephone As String
		Public Property DeliveryInstructions As String
		Public Property HasErrors As Boolean
		Public Property IsDiscounted As Boolean
		Public Property Reference As String
		Public Property Type As String
		Public Property CurrencyRate As Double
		Public Property CurrencyCode As String
		Public Property [Contact] As contact
		Public Property BrandingThemeID As String
		Public Property Status As String
		Public Property LineAmountTypes As String
		Public Property LineItems() As [POLineItem]()
		Public Property SubTotal As Double
		Public Property TotalTax As Double
		Public Property Total As Double
		Public Property UpdatedDateUTC As Date
		Public Property HasAttachments As Boolean
		Public Property ExpectedArrivalDateString As Date?
		Public Property ExpectedArrivalDate As Date?
		Public Property StatusAttributeString As String
		Public Property ValidationErrors() As [ValidationErrorsClass]()
		Public Property Warnings() As [ValidationErrorsClass]()
	End Class
	Public Class QuoteLineItem
		Public Property LineItemID As String
		Public Property AccountCode As String
		Public Property Description As String
		Public Property UnitAmount As Double
		Public Property DiscountRate As Double
		Public Property LineAmount As Double
		Public Property ItemCode As String
		Public Property Quantity As Double
		Public Property TaxAmount As Double
		Public Property TaxType As String
		Public Property Tracking() As [Tracking]()
	End Class

	Public Class Quote
		Public Property QuoteID As String
		Public Property QuoteNumber As String
		Public Property Reference As String
		Public Property Terms As String
		Public Property Contact As [contact]
		Public Property LineItems() As [QuoteLineItem]()
		Public Property [Date] As Date
		Public Property DateString As Date
		Public Property ExpiryDate As Date
		Public Property ExpiryDateString As Date
		Public Property Status As String
		Public Property CurrencyRate As Double
		Public Property CurrencyCode As String
		Public Property SubTotal As Double
		Public Property TotalTax As Double
		Public Property Total As Double
		Public Property TotalDiscount As Double
		Public Property Title As String
		Public Property Summary As String
		Public Property BrandingThemeID As String
		Public Property UpdatedDateUTC As Date
		Public Property LineAmountTypes As String
		Public Property StatusAttributeString As String
		Public Property ValidationErrors() As [ValidationErrorsClass]()
		Public Property Warnings() As [ValidationErrorsClass]()
	End Class

	''' <summary>
	''' Matches the root object of the invoice response. The property name must stay "Invoices" to
	''' match the JSON key, or deserialisation leaves it Nothing.
	''' </summary>
	Public Class jsonClass
		Public Property Invoices() As Invoice()
	End Class

	''' <summary>
	''' Holds the response envelope fields together with arrays for four record kinds. Json.NET
	''' fills public fields as well as properties, and any array whose key is absent from the
	''' response stays Nothing.
	''' </summary>
	Public Class jsonClassWithStatus
		Public Id As String
		Public Status As String
		Public ProviderName As String
		Public DateTimeUTC As String
		Public Property Invoices() As Invoice()
		Public Property CreditNotes() As CreditNote()
		Public Property PurchaseOrders() As PurchaseOrder()
		Public Property Quotes() As [Quote]()
	End Class

	''' <summary>
	''' Replaced by LoadRecs only when a non-empty response arrives, and read by copyToClipBoard. It
	''' is Nothing until the first successful load.
	''' </summary>
	Private jsonData As jsonClass
End Class
