Imports System.Text

''' <summary>
''' Holds one contact as the accounting service's contact data describes it, with its nested
''' address, phone, group, balance and payment-terms types declared alongside so that every part
''' is addressed as xeroContactRecord.Something.
''' </summary>
Public Class xeroContactRecord

    ''' <summary>
    ''' Selects all contacts, customers only or suppliers only.
    ''' </summary>
    Public Enum contact_FilterType
        all
        customer
        supplier
        none = all
    End Enum

#Region "SUB OJECTS"
    ''' <summary>
    ''' One postal address of a contact; the helpers below tell entries apart by AddressType,
    ''' and createBlankSubRecords uses the values POBOX and STREET.
    ''' </summary>
    Public Class Address

        Public Property AddressType As String
        Public Property AddressLine1 As String
        Public Property AddressLine2 As String
        Public Property AddressLine3 As String
        Public Property AddressLine4 As String
        Public Property City As String
        Public Property Region As String
        Public Property PostalCode As String
        Public Property Country As String
        Public Property AttentionTo As String
    End Class

    ''' <summary>
    ''' One phone entry; PhoneType is matched by getPhoneByType, and createBlankSubRecords uses
    ''' the values DDI, DEFAULT, FAX and MOBILE.
    ''' </summary>
    Public Class Phone
        Public Property PhoneType As String
        Public Property PhoneNumber As String
        Public Property PhoneAreaCode As String
        Public Property PhoneCountryCode As String
    End Class

    Public Class ContactGroup
        Public Property ContactGroupID As String
        Public Property Name As String
        Public Property Status As String
        ''' <summary>
        ''' Members of the group are held untyped as Object, so nothing in this file reads them.
        ''' </summary>
        Public Property Contacts As Object()
        Public Property HasValidationErrors As Boolean
    End Class

    Public Class BrandingTheme
        Public Property BrandingThemeID As String
        Public Property Name As String
    End Class

    Public Class SalesTrackingCategory
        Public Property TrackingCategoryName As String
        Public Property TrackingOptionName As String
    End Class

    Public Class PurchasesTrackingCategory
        Public Property TrackingCategoryName As String
        Public Property TrackingOptionName As String
    End Class

    Public Class BatchPayments
        Public Property BankAccountNumber As String
        Public Property BankAccountName As String
        Public Property Details As String
        Public Property Code As String
        Public Property Reference As String
    End Class

#Region "Balance details"
    ''' <summary>
    ''' Receivable amounts (owed to the organisation); getSalesBal writes Outstanding then
    ''' Overdue as two tab-separated columns.
    ''' </summary>
    Public Class AccountsReceivable
        Public Property Outstanding As Double
        Public Property Overdue As Double
    End Class

    ''' <summary>
    ''' Payable amounts (owed by the organisation), formatted by getPurchaseBal in the same
    ''' two-column way as the receivable side.
    ''' </summary>
    Public Class AccountsPayable
        Public Property Outstanding As Double
        Public Property Overdue As Double
    End Class

    ''' <summary>
    ''' Either side may be Nothing; isSalesBalDetails and isPurchaseBalDetails check both levels
    ''' before the balance getters read the amounts.
    ''' </summary>
    Public Class Balances
        Public Property AccountsReceivable As AccountsReceivable
        Public Property AccountsPayable As AccountsPayable
    End Class
#End Region

#Region "payment terms details"
    ''' <summary>
    ''' Terms for supplier bills: Type holds one of the four codes handled by the private
    ''' calculateDueDate, and Day is read as a day count or a day of the month depending on that
    ''' code.
    ''' </summary>
    Public Class Bills
        Public Property Day As Integer
        Public Property Type As String
    End Class

    ''' <summary>
    ''' Terms for sales invoices, with the same Day and Type rules as Bills.
    ''' </summary>
    Public Class Sales
        Public Property Day As Integer
        Public Property Type As String
    End Class

    ''' <summary>
    ''' Either Bills or Sales may be Nothing; the createXPaymentTermsIfNeedBe subs fill them in,
    ''' and calculateDueDate falls back to the organisation defaults when the needed side is
    ''' missing.
    ''' </summary>
    Public Class PaymentTerms
        Public Property Bills As Bills
        Public Property Sales As Sales
    End Class
#End Region

    Public Class ContactPerson
        Public Property FirstName As String
        Public Property LastName As String
        Public Property EmailAddress As String
        Public Property IncludeInEmails As Boolean
    End Class

    Public Class ValidationErrorsClass
        Public Property Message As String
    End Class
#End Region

    ''' <summary>
    ''' The contact itself, with its fields and the helpers that turn it into tab-separated
    ''' display columns, search strings, a change-detection string and invoice or bill due
    ''' dates.
    ''' </summary>
    Public Class Contact

        Public Property ContactID As String

        Public Property AccountNumber As String
        Public Property ContactStatus As String
        Public Property Name As String
        Public Property ContactNumber As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property EmailAddress As String
        Public Property Website As String
        Public Property SkypeUserName As String
        Public Property BankAccountDetails As String

        Public Property AccountsReceivableTaxType As String
        Public Property AccountsPayableTaxType As String
        ''' <summary>
        ''' The collection properties start as empty lists, so on a new instance the For Each
        ''' loops below run zero times. The tracking-category getters also cope with a list that
        ''' has been set to Nothing.
        ''' </summary>
        Public Property Addresses As New List(Of xeroContactRecord.Address)
        Public Property Phones As New List(Of xeroContactRecord.Phone)
        Public Property UpdatedDateUTC As Date
        Public Property ContactGroups As New List(Of xeroContactRecord.ContactGroup)

        Public Property IsSupplier As Boolean
        Public Property IsCustomer As Boolean
        Public Property DefaultCurrency As String
        ''' <summary>
        ''' Concatenated as text into getDataSummaryForCompare, so any change to this value
        ''' changes the summary.
        ''' </summary>
        Public Property Discount As Double

        Public Property BrandingTheme As xeroContactRecord.BrandingTheme

        Public Property PurchasesDefaultAccountCode As String
        Public Property SalesDefaultAccountCode As String

        Public Property SalesTrackingCategories As New List(Of xeroContactRecord.SalesTrackingCategory)
        Public Property PurchasesTrackingCategories As New List(Of xeroContactRecord.PurchasesTrackingCategory)

        Public Property BatchPayments As xeroContactRecord.BatchPayments
        Public Property Balances As xeroContactRecord.Balances
        Public Property PaymentTerms As xeroContactRecord.PaymentTerms

        Public Property ContactPersons As New List(Of xeroContactRecord.ContactPerson)

        Public Property HasAttachments As Boolean
        Public Property HasValidationErrors As Boolean

        ' Not in use
        Public Property StatusAttributeString As String
        Public Property TaxNumber As String
        Public Property ValidationErrors As ValidationErrorsClass()
        Public Property Warnings As ValidationErrorsClass()
#Region "EXTRA FUNCTIONS"

        ''' <summary>
        ''' Maps a one-letter term code to the long Type code used in PaymentTerms; any other
        ''' letter, including lower case, gives "". The function has no As clause, so its result
        ''' is typed Object and holds a String.
        ''' </summary>
        Function PaymentTypeConvertFromSimple(t As String)
            Select Case t
                Case "A"
                    Return "DAYSAFTERBILLDATE"
                Case "M"
                    Return "DAYSAFTERBILLMONTH"
                Case "C"
                    Return "OFCURRENTMONTH"
                Case "F"
                    Return "OFFOLLOWINGMONTH"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Inverse of PaymentTypeConvertFromSimple, so a known code round-trips (A →
        ''' DAYSAFTERBILLDATE → A); an unknown code gives "".
        ''' </summary>
        Function PaymentTypeConvertToSimple(t As String)
            Select Case t
                Case "DAYSAFTERBILLDATE"
                    Return "A"
                Case "DAYSAFTERBILLMONTH"
                    Return "M"
                Case "OFCURRENTMONTH"
                    Return "C"
                Case "OFFOLLOWINGMONTH"
                    Return "F"
                Case Else
                    Return ""
            End Select
        End Function


        ''' <summary>
        ''' Appends two empty addresses (POBOX, then STREET) and four empty phones (DDI,
        ''' DEFAULT, FAX, MOBILE) without clearing the lists. Calling it on a contact that
        ''' already has entries therefore adds more. The order matters because getAddress1and2
        ''' and getPhone1to4 read entries by list position.
        ''' </summary>
        Sub createBlankSubRecords()
            Dim addr As New xeroContactRecord.Address
            addr.AddressType = "POBOX"
            Addresses.Add(addr)

            addr = New xeroContactRecord.Address
            addr.AddressType = "STREET"
            Addresses.Add(addr)

            Dim phone As New xeroContactRecord.Phone
            phone.PhoneType = "DDI"
            Phones.Add(phone)

            phone = New xeroContactRecord.Phone
            phone.PhoneType = "DEFAULT"
            Phones.Add(phone)

            phone = New xeroContactRecord.Phone
            phone.PhoneType = "FAX"
            Phones.Add(phone)

            phone = New xeroContactRecord.Phone
            phone.PhoneType = "MOBILE"
            Phones.Add(phone)

        End Sub

        ''' <summary>
        ''' No is 1-based and returns the option name of entry No − 1. With two categories, No =
        ''' 2 returns the second name. No = 3 hits the empty Else, so nothing is assigned and
        ''' the result is Nothing rather than "". No = 0 indexes −1 and the List throws.
        ''' </summary>
        Function getSalesTrackingCategory(No As Long) As String
            If Not IsNothing(SalesTrackingCategories) Then
                If Not SalesTrackingCategories.Count < No Then
                    getSalesTrackingCategory = SalesTrackingCategories(No - 1).TrackingOptionName
                Else

                End If
            Else
                getSalesTrackingCategory = ""
            End If
        End Function

        ''' <summary>
        ''' Same 1-based rules as getSalesTrackingCategory, applied to the purchase categories:
        ''' a number past the end returns Nothing, and "" is returned only when the list itself
        ''' is Nothing.
        ''' </summary>
        Function getPurchaseTrackingCategory(No As Long) As String
            If Not IsNothing(PurchasesTrackingCategories) Then
                If Not PurchasesTrackingCategories.Count < No Then
                    getPurchaseTrackingCategory = PurchasesTrackingCategories(No - 1).TrackingOptionName
                Else

                End If
            Else
                getPurchaseTrackingCategory = ""
            End If
        End Function

        ''' <summary>
        ''' Appends one empty purchase category, so a caller can create the slot that
        ''' getPurchaseTrackingCategory or a setter will then reach by number.
        ''' </summary>
        Sub createPurchaseTrackingCategory()
            Dim t As New xeroContactRecord.PurchasesTrackingCategory
            PurchasesTrackingCategories.Add(t)
        End Sub

        ''' <summary>
        ''' Appends one empty sales category, giving getSalesTrackingCategory a slot at the next
        ''' number.
        ''' </summary>
        Sub createSalesTrackingCategory()
            Dim t As New xeroContactRecord.SalesTrackingCategory
            SalesTrackingCategories.Add(t)
        End Sub

        ''' <summary>
        ''' Creates an empty branding theme only when none exists, so an existing theme and its
        ''' ID are kept.
        ''' </summary>
        Sub createBrandingIfNeedBe()
            If IsNothing(Me.BrandingTheme) Then
                Dim t As New xeroContactRecord.BrandingTheme
                Me.BrandingTheme = t
            End If
        End Sub


        ''' <summary>
        ''' Creates empty batch-payment details only when missing, leaving existing ones
        ''' untouched.
        ''' </summary>
        Sub createBatchPaymentsIfNeedBe()
            If IsNothing(Me.BatchPayments) Then
                Dim t As New xeroContactRecord.BatchPayments
                Me.BatchPayments = t
            End If
        End Sub

        ''' <summary>
        ''' Builds the parent PaymentTerms first, because reading .Sales on a Nothing parent
        ''' would throw; an existing Bills side is left as it is.
        ''' </summary>
        Sub createSalesPaymentTermsIfNeedBe()
            If IsNothing(Me.PaymentTerms) Then
                Dim t As New xeroContactRecord.PaymentTerms
                Me.PaymentTerms = t
            End If
            ' Only the Sales side is created here, so after this call PaymentTerms.Sales is
            ' never Nothing.
            If IsNothing(Me.PaymentTerms.Sales) Then
                Dim t As New xeroContactRecord.Sales
                Me.PaymentTerms.Sales = t
            End If
        End Sub

        ''' <summary>
        ''' Mirror of createSalesPaymentTermsIfNeedBe for the Bills side; afterwards
        ''' PaymentTerms.Bills is never Nothing, and Sales is left as it was.
        ''' </summary>
        Sub createPurchasePaymentTermsIfNeedBe()
            If IsNothing(Me.PaymentTerms) Then
                Dim t As New xeroContactRecord.PaymentTerms
                Me.PaymentTerms = t
            End If
            If IsNothing(Me.PaymentTerms.Bills) Then
                Dim t As New xeroContactRecord.Bills
                Me.PaymentTerms.Bills = t
            End If
        End Sub


        ''' <summary>
        ''' Always yields two tab-terminated columns. For example, Outstanding 120.5 and Overdue
        ''' 20 give "120.5", tab, "20", tab. With no receivable details the result is "0" then
        ''' two tabs, so the overdue column is empty rather than zero.
        ''' </summary>
        Function getSalesBal() As String
            If isSalesBalDetails() Then
                Return Me.Balances.AccountsReceivable.Outstanding & vbTab & Me.Balances.AccountsReceivable.Overdue & vbTab
            Else
                Return 0 & vbTab & vbTab
            End If
        End Function

        ''' <summary>
        ''' Payable counterpart of getSalesBal with the same two-column shape and the same "0",
        ''' tab, tab fallback.
        ''' </summary>
        Function getPurchaseBal() As String
            If isPurchaseBalDetails() Then
                Return Me.Balances.AccountsPayable.Outstanding & vbTab & Me.Balances.AccountsPayable.Overdue & vbTab
            Else
                Return 0 & vbTab & vbTab
            End If

        End Function
        ''' <summary>
        ''' True only when both Balances and its AccountsReceivable part exist, which is what
        ''' getSalesBal needs before reading the amounts.
        ''' </summary>
        Function isSalesBalDetails() As Boolean
            If IsNothing(Me.Balances) Then Return False

            Return Not IsNothing(Me.Balances.AccountsReceivable)

        End Function

        ''' <summary>
        ''' True only when both Balances and AccountsPayable exist.
        ''' </summary>
        Function isPurchaseBalDetails() As Boolean
            If IsNothing(Me.Balances) Then Return False

            Return Not IsNothing(Me.Balances.AccountsPayable)

        End Function

        ''' <summary>
        ''' Joins group names with a bare comma and no space, for example "Trade,Retail"; with
        ''' no groups the result is "".
        ''' </summary>
        Function getGroups() As String
            getGroups = ""
            For Each aGRoup In ContactGroups
                If getGroups <> "" Then getGroups &= ","
                getGroups &= aGRoup.Name
            Next
        End Function

        ''' <summary>
        ''' no is zero-based and person is an output. With two persons, no = 1 returns the
        ''' second one and True, while no = 2 fails because 2 &lt; 3. On False, person is left
        ''' as the caller passed it.
        ''' </summary>
        Function isPersonExists(no As Long, ByRef person As ContactPerson) As Boolean
            If IsNothing(ContactPersons) Then Return False
            If ContactPersons.Count < no + 1 Then Return False
            person = ContactPersons(no)
            Return True
        End Function

        Function getAddress1and2() As String
            getAddress1and2 = ""
            Dim line2 As String = ""
            Dim no As Long = 0
            For Each addr In Addresses
                If no = 0 Then
                    Tools.Text.addToList(getAddress1and2, addr.AttentionTo, ", ")
                    Tools.Text.addToList(getAddress1and2, addr.AddressLine1, ", ")
                    Tools.Text.addToList(getAddress1and2, addr.AddressLine2, ", ")
                    Tools.Text.addToList(getAddress1and2, addr.City, ", ")
                    Tools.Text.addToList(getAddress1and2, addr.Region, ", ")
                    Tools.Text.addToList(getAddress1and2, addr.PostalCode, ", ")
                    getAddress1and2 &= vbTab
                End If
                If no = 1 Then
                    Tools.Text.addToList(line2, addr.AttentionTo, ", ")
                    Tools.Text.addToList(line2, addr.AddressLine1, ", ")
                    Tools.Text.addToList(line2, addr.AddressLine2, ", ")
                    Tools.Text.addToList(line2, addr.City, ", ")
                    Tools.Text.addToList(line2, addr.Region, ", ")
                    Tools.Text.addToList(line2, addr.PostalCode, ", ")
                    line2 &= vbTab
                End If

                no += 1
                ' The loop stops after the third entry; since no is 2 on that pass, the third
                ' address is visited but nothing is taken from it.
                If no > 2 Then Exit For
            Next
            If no = 0 Then Return vbTab & vbTab
            If no = 1 Then Return getAddress1and2 & vbTab

            Return getAddress1and2 & line2
        End Function

        ''' <summary>
        ''' Every address whose type matches is added to the same string, Country included, so
        ''' two entries of one type end up joined together. With no match the result is "".
        ''' </summary>
        Function getAddressByType(addType As String) As String
            getAddressByType = ""
            For Each addr In Addresses
                If addr.AddressType = addType Then
                    Tools.Text.addToList(getAddressByType, addr.AttentionTo, ", ")
                    Tools.Text.addToList(getAddressByType, addr.AddressLine1, ", ")
                    Tools.Text.addToList(getAddressByType, addr.AddressLine2, ", ")
                    Tools.Text.addToList(getAddressByType, addr.City, ", ")
                    Tools.Text.addToList(getAddressByType, addr.Region, ", ")
                    Tools.Text.addToList(getAddressByType, addr.PostalCode, ", ")
                    Tools.Text.addToList(getAddressByType, addr.Country, ", ")

                End If
            Next
        End Function

        ''' <summary>
        ''' Each match overwrites the result, so when several phones share a type the last one
        ''' in the list wins; with no match the result is "".
        ''' </summary>
        Function getPhoneByType(phoneType As String) As String
            getPhoneByType = ""
            For Each phn In Phones
                If phn.PhoneType = phoneType Then
                    getPhoneByType = Tools.Text.AddPrefixIfNotBlank(phn.PhoneCountryCode, " ") & Tools.Text.AddPrefixIfNotBlank(phn.PhoneAreaCode, " ") & Tools.Text.AddPrefixIfNotBlank(phn.PhoneNumber, " ")
                End If
            Next
        End Function

        ''' <summary>
        ''' Despite its name, this reads ContactPersons by zero-based position and returns first
        ''' name, last name and email, plus " INC" when IncludeInEmails is set. An index past
        ''' the end gives "".
        ''' </summary>
        Function getPhoneByIndex(no As Long) As String
            getPhoneByIndex = ""
            Dim curNo As Long = 0
            Dim person As ContactPerson
            For Each person In Me.ContactPersons
                If curNo = no Then
                    getPhoneByIndex = Tools.Text.AddPrefixIfNotBlank(person.FirstName, " ") & Tools.Text.AddPrefixIfNotBlank(person.LastName, " ") & Tools.Text.AddPrefixIfNotBlank(person.EmailAddress, " ")
                    If person.IncludeInEmails Then getPhoneByIndex &= " INC"
                End If
                curNo += 1
            Next
        End Function

        ''' <summary>
        ''' Each phone adds one tab-terminated column, built the same way as in getPhoneByType.
        ''' The loop stops once the count reaches four, so with five or more phones the result
        ''' has four columns.
        ''' </summary>
        Function getPhone1to4() As String
            getPhone1to4 = ""
            Dim No As Long = 0

            For Each phn In Phones
                getPhone1to4 &= Tools.Text.AddPrefixIfNotBlank(phn.PhoneCountryCode, " ") & Tools.Text.AddPrefixIfNotBlank(phn.PhoneAreaCode, " ") & Tools.Text.AddPrefixIfNotBlank(phn.PhoneNumber, " ") & vbTab
                No += 1
                If No > 3 Then Exit For
            Next

            ' Pads fewer phones out to four columns. For example, two phones give the two
            ' values followed by three tabs in total after the second value.
            If No = 0 Then getPhone1to4 = vbTab & vbTab & vbTab & vbTab
            If No = 1 Then getPhone1to4 &= vbTab & vbTab & vbTab
            If No = 2 Then getPhone1to4 &= vbTab & vbTab
            If No = 3 Then getPhone1to4 &= vbTab

        End Function

        ''' <summary>
        ''' Chooses the code by priority AccountNumber, then ContactNumber, then ContactID. VB
        ''' string comparison treats Nothing as "", so a missing number counts as blank. For
        ''' example, a blank account number, contact number C01 and name Acme give "C01, Acme".
        ''' </summary>
        Function getCodeAndName() As String
            getCodeAndName = ContactID
            If AccountNumber <> "" Then
                getCodeAndName = AccountNumber
            ElseIf ContactNumber <> "" Then
                getCodeAndName = ContactNumber
            End If
            getCodeAndName &= ", " & Name
        End Function

        ''' <summary>
        ''' The address part joins AddressLine1, AddressLine2 and PostalCode of every address.
        ''' The name and " - " are always present, so a contact named Acme with no addresses
        ''' gives "Acme - ".
        ''' </summary>
        Function getSearchName() As String
            getSearchName = ""
            For Each addr In Addresses
                If getSearchName <> "" Then getSearchName &= ", "
                Tools.Text.addToList(getSearchName, addr.AddressLine1, ", ")
                Tools.Text.addToList(getSearchName, addr.AddressLine2, ", ")
                Tools.Text.addToList(getSearchName, addr.PostalCode, ", ")
            Next
            getSearchName = Name & " - " & getSearchName
        End Function

        ''' <summary>
        ''' Same address text as getSearchName but without the name prefix; with no addresses
        ''' the result is "".
        ''' </summary>
        Function getSearchAddress() As String
            getSearchAddress = ""

            For Each addr In Addresses
                If getSearchAddress <> "" Then getSearchAddress &= ", "
                Tools.Text.addToList(getSearchAddress, addr.AddressLine1, ", ")
                Tools.Text.addToList(getSearchAddress, addr.AddressLine2, ", ")
                Tools.Text.addToList(getSearchAddress, addr.PostalCode, ", ")
            Next
        End Function

        ''' <summary>
        ''' Upper-cases the name with UCase so that searches can match regardless of case.
        ''' </summary>
        Function getSearchKey() As String
            getSearchKey = UCase(Name)
        End Function
        ''' <summary>
        ''' Precedence is the contact's own terms for the chosen side, then the organisation's
        ''' terms from globals.xeroOnLine.curDB.settings.rec, then the transaction date
        ''' unchanged. The three-argument calls with an Integer day and a String type resolve to
        ''' the private overload below.
        ''' </summary>
        Function calculateDueDate(IsSales As Boolean, IsQuote As Boolean, THTransDate As Date) As Date
            'IF customer has the due date settings, then use it, otherwise use the defaults.
            If IsSales Then
                If Not IsNothing(PaymentTerms) AndAlso Not IsNothing(PaymentTerms.Sales) Then
                    Return calculateDueDate(PaymentTerms.Sales.Day, PaymentTerms.Sales.Type, THTransDate)
                End If
            Else
                If Not IsNothing(PaymentTerms) AndAlso Not IsNothing(PaymentTerms.Bills) Then
                    Return calculateDueDate(PaymentTerms.Bills.Day, PaymentTerms.Bills.Type, THTransDate)
                End If
            End If
            'No due date defined for the customer, then user the defaults.
            With globals.xeroOnLine.curDB.settings.rec
                If IsSales Then
                    ' Both branches read the organisation's Sales terms, so quotes and
                    ' invoices get the same default.
                    If IsQuote Then
                        If Not IsNothing(.PaymentTerms) AndAlso Not IsNothing(.PaymentTerms.Sales) Then
                            Return calculateDueDate(.PaymentTerms.Sales.Day, .PaymentTerms.Sales.Type, THTransDate)
                        End If
                    Else
                        If Not IsNothing(.PaymentTerms) AndAlso Not IsNothing(.PaymentTerms.Sales) Then
                            Return calculateDueDate(.PaymentTerms.Sales.Day, .PaymentTerms.Sales.Type, THTransDate)
                        End If
                    End If
                Else
                    If Not IsNothing(globals.xeroOnLine.curDB.settings.rec.PaymentTerms) AndAlso Not IsNothing(globals.xeroOnLine.curDB.settings.rec.PaymentTerms.Bills) Then
                        Return calculateDueDate(globals.xeroOnLine.curDB.settings.rec.PaymentTerms.Bills.Day, globals.xeroOnLine.curDB.settings.rec.PaymentTerms.Bills.Type, THTransDate)
                    End If
                End If
            End With
            ' Reached only when neither the contact nor the organisation has terms for this
            ' side, so the transaction is due on its own date.
            Return THTransDate
        End Function


        ''' <summary>
        ''' Worked examples for each Type. DAYSAFTERBILLDATE with Day 20 adds 20 days. For
        ''' OFCURRENTMONTH and OFFOLLOWINGMONTH, a Day of 31 or more means the last day of the
        ''' month. Any other Type, including "", also adds Day days, so Day 0 returns the
        ''' transaction date.
        ''' </summary>
        Private Function calculateDueDate(DayNo As Long, payType As String, THTransDate As Date) As Date

            'Payment Terms Type
            'A = Day(s) after the bill date
            'C = Current/ Day of the current month
            'F = Day of the following month
            'M = Day(s) after the end of the invoice month

            Select Case payType
                Case "DAYSAFTERBILLDATE"  '("A") 'Days after invoice date
                    calculateDueDate = THTransDate.AddDays(DayNo)
                Case "DAYSAFTERBILLMONTH"  '("M") 'Days after end of month of the invoice date
                    ' Going to the 1st of the next month avoids AddMonths clamping the day.
                    ' Counting starts from the end of the month, so Day 1 gives the 1st of the
                    ' next month and Day 20 gives the 20th.
                    Dim d As Date = THTransDate.AddMonths(1)
                    Return DateSerial(d.Year, d.Month, 1).AddDays(DayNo - 1)
                Case "OFCURRENTMONTH"  '("C") 'Specific day of the month that the invoice has been created.
                    ' A transaction on the 20th with Day 25 falls due on the 25th of the same
                    ' month. With Day 10 the day has already passed, so it falls due on the
                    ' 10th of the next month.
                    If DayNo < 31 Then
                        calculateDueDate = calculateDueDateOfFollowingMonth(DayNo, 0, THTransDate)
                    Else
                        calculateDueDate = calculateDueDateLastDayOfTheMonth(0, THTransDate)
                    End If
                Case "OFFOLLOWINGMONTH"  '("F") 'Specific day in the following month.
                    ' A transaction on the 20th with Day 25 falls due on the 25th of the next
                    ' month. With Day 10 it also falls due on the 10th of the next month.
                    If DayNo < 31 Then
                        calculateDueDate = calculateDueDateOfFollowingMonth(DayNo, 1, THTransDate)
                    Else
                        calculateDueDate = calculateDueDateLastDayOfTheMonth(1, THTransDate)
                    End If
                Case Else
                    calculateDueDate = THTransDate.AddDays(DayNo)
            End Select
        End Function

        ''' <summary>
        ''' Moves to the 1st of the month after the target month and steps back one day. With
        ''' AddMonth 0 and a transaction in a non-leap February, that gives 28 February.
        ''' </summary>
        Private Function calculateDueDateLastDayOfTheMonth(AddMonth As Long, THTransDate As Date) As Date
            Dim d As Date = THTransDate.AddMonths(1 + AddMonth)
            Return DateSerial(d.Year, d.Month, 1).AddDays(-1)
        End Function
        ''' <summary>
        ''' AddMonth is 0 for the current month or 1 for the following one, and for the current
        ''' month a day earlier than the transaction's day pushes the result a further month on.
        ''' DateSerial rolls an overlong day forward, so Day 30 aimed at February lands in early
        ''' March.
        ''' </summary>
        Private Function calculateDueDateOfFollowingMonth(DayNo As Long, AddMonth As Long, THTransDate As Date) As Date
            If AddMonth = 0 AndAlso DayNo < THTransDate.Day Then
                Dim d As Date = THTransDate.AddMonths(AddMonth + 1)
                Return DateSerial(d.Year, d.Month, DayNo)
            Else
                Dim d As Date = THTransDate.AddMonths(AddMonth)
                Return DateSerial(d.Year, d.Month, DayNo)
            End If
        End Function

        ''' <summary>
        ''' Concatenates the fields with no separators into one string, so that two versions of
        ''' a contact can be compared as text. ContactID, UpdatedDateUTC, the customer and
        ''' supplier flags, groups, balances, payment terms, tracking categories, branding and
        ''' batch payments are not included, so a change only in those leaves the string
        ''' unchanged.
        ''' </summary>
        Function getDataSummaryForCompare() As String

            Dim sb As New StringBuilder
            sb.Append(AccountNumber & ContactStatus & Name & ContactNumber & FirstName & LastName & EmailAddress & Website & SkypeUserName & BankAccountDetails)
            sb.Append(AccountsReceivableTaxType & AccountsPayableTaxType & DefaultCurrency & Discount & PurchasesDefaultAccountCode & SalesDefaultAccountCode & TaxNumber)
            sb.Append(getAddress1and2ForCompare())
            sb.Append(getPhone1to4())

            sb.Append(getPersonsForCompare())
            Return sb.ToString

        End Function


        ''' <summary>
        ''' Persons are separated by commas, and each person's fields are run together.
        ''' IncludeInEmails is added as its Boolean text, True or False, so flipping the flag
        ''' alone changes the result.
        ''' </summary>
        Function getPersonsForCompare() As String
            getPersonsForCompare = ""
            For Each aPerson In ContactPersons
                If getPersonsForCompare <> "" Then getPersonsForCompare &= ","
                getPersonsForCompare &= aPerson.FirstName _
                & aPerson.LastName _
                & aPerson.EmailAddress _
                & aPerson.IncludeInEmails

            Next
        End Function
        ''' <summary>
        ''' Same two-column layout and padding as getAddress1and2, but it also includes
        ''' AddressLine3, AddressLine4 and Country, so edits to those fields are detected by the
        ''' comparison even though they never appear in the display columns.
        ''' </summary>
        Function getAddress1and2ForCompare() As String
            getAddress1and2ForCompare = ""
            Dim line2 As String = ""
            Dim no As Long = 0
            For Each addr In Addresses
                If no = 0 Then
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.AttentionTo, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.AddressLine1, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.AddressLine2, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.AddressLine3, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.AddressLine4, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.City, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.Region, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.PostalCode, ", ")
                    Tools.Text.addToList(getAddress1and2ForCompare, addr.Country, ", ")
                    getAddress1and2ForCompare &= vbTab
                End If
                If no = 1 Then
                    Tools.Text.addToList(line2, addr.AttentionTo, ", ")
                    Tools.Text.addToList(line2, addr.AddressLine1, ", ")
                    Tools.Text.addToList(line2, addr.AddressLine2, ", ")
                    Tools.Text.addToList(line2, addr.AddressLine3, ", ")
                    Tools.Text.addToList(line2, addr.AddressLine4, ", ")
                    Tools.Text.addToList(line2, addr.City, ", ")
                    Tools.Text.addToList(line2, addr.Region, ", ")
                    Tools.Text.addToList(line2, addr.PostalCode, ", ")
                    Tools.Text.addToList(line2, addr.Country, ", ")
                    line2 &= vbTab
                End If

                no += 1
                ' Stops after the third address, as in getAddress1and2, so only the first two
                ' addresses affect the comparison.
                If no > 2 Then Exit For
            Next
            If no = 0 Then Return vbTab & vbTab
            If no = 1 Then Return getAddress1and2ForCompare & vbTab

            Return getAddress1and2ForCompare & line2
        End Function
#End Region
    End Class

End Class
