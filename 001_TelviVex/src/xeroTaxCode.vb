Imports System.Text
Imports Newtonsoft.Json

Public Class xeroTaxCode
    Inherits commonEntity

    ''' <summary>
    ''' Picks which tax codes a search or validation accepts: all applies no check, purchase needs
    ''' CanApplyToExpenses and sales needs CanApplyToRevenue.
    ''' </summary>
    Public Enum tax_FilterType
        all = 0
        purchase
        sales
        ' Names the add-in uses for the same filters.
        Purchases = purchase : purch = purchase : PurchasesOnly = purchase : SalesOnly = sales
        none = all : Normal = all : BothPurchasesAndSales = all
    End Enum

    ''' <summary>
    ''' Last parsed tax-rate response. It is replaced by each load, cleared by ResetAllCache, and
    ''' read by copyToClipBoard, GetCount and asyncCacheWrite.
    ''' </summary>
    Private jsonData As jsonClass
    ''' <summary>
    ''' When True, users see and type tax rate names, and the search returns a name. When False,
    ''' they work with TaxType codes. validate and SearchForTyedSoFarWithFilter each take a
    ''' different branch on this switch.
    ''' </summary>
    Public SW_justUseNameForUser As Boolean = True

    ''' <summary>
    ''' Drops the parsed response as well as the base class cache, so the next load cannot reuse
    ''' stale rates.
    ''' </summary>
    Public Overrides Sub ResetAllCache()
        MyBase.ResetAllCache()
        jsonData = Nothing
    End Sub

    ''' <summary>
    ''' Shared by LoadRecsIfNeedBe and asyncCacheWrite, so jsonData is never serialized to the cache
    ''' while a load is replacing it.
    ''' </summary>
    Private lockWhileLoading As New Object

    ''' <summary>
    ''' The search settings set here are defaults. SearchForTyedSoFarWithFilter overwrites the
    ''' column widths on every call, depending on SW_justUseNameForUser.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        objName = "Tax Code"
        jsonEndPoint = "TaxRates"
        Search_CodeIsANumber = False
        Search_AllowNameSearch = True
        Search_Col1_width = 160
        Search_Col2_width = 1000
        Search_Col3_width = 0

    End Sub


    ''' <summary>
    ''' Builds a tab-separated table with one header row and one row per cached rate, so it pastes
    ''' into a spreadsheet as columns. Any exception is shown to the user and the function returns
    ''' False, so the caller can tell whether the clipboard was filled.
    ''' </summary>
    Public Function copyToClipBoard() As Boolean
        Dim copied As Boolean = False
        Try
            LoadRecsIfNeedBe()
            Tools.Visual.HourGlass(True)
            Dim sb As New StringBuilder
            sb.AppendLine("TaxType" & vbTab &
                      "Name" & vbTab &
                      "CanApplyToAssets" & vbTab &
                      "CanApplyToEquity" & vbTab &
                      "CanApplyToExpenses" & vbTab &
                      "CanApplyToLiabilities" & vbTab &
                      "CanApplyToRevenue" & vbTab &
                      "DisplayTaxRate" & vbTab &
                      "EffectiveRate" & vbTab &
                      "Status" & vbTab &
                      "TaxComponents")

            ' Rows come from jsonData, not from the lookup dictionaries, so inactive or duplicate
            ' rates in the response are copied too.
            For Each rec In jsonData.TaxRates
                sb.AppendLine(rec.TaxType & vbTab &
                      rec.Name & vbTab &
                      rec.CanApplyToAssets & vbTab &
                      rec.CanApplyToEquity & vbTab &
                      rec.CanApplyToExpenses & vbTab &
                      rec.CanApplyToLiabilities & vbTab &
                      rec.CanApplyToRevenue & vbTab &
                      rec.DisplayTaxRate & vbTab &
                      rec.EffectiveRate & vbTab &
                      rec.Status & vbTab &
                      rec.getTaxComponents)
            Next
            Clipboard.Clear()
            Clipboard.SetText(sb.ToString)
            Tools.Visual.HourGlass(False)
            MsgBox("Data is on Clipboard", MsgBoxStyle.Information, ApplicationName)
            copied = True
        Catch ex As Exception
            Tools.Visual.HourGlass(False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
        End Try
        ' Runs after the Try as well, so the hourglass is cleared even when an exception skipped
        ' the call inside it.
        Tools.Visual.HourGlass(False)
        Return copied
    End Function

    ''' <summary>
    ''' Mirrors the top level of the service's JSON response so that JsonConvert can fill it by
    ''' field name. Only TaxRates is read by this class.
    ''' </summary>
    Class jsonClass
        Public Id As String
        Public Status As String
        Public ProviderName As String
        Public DateTimeUTC As String


        Public TaxRates As List(Of TaxRate)
    End Class

    ''' <summary>
    ''' One tax rate as sent by the service. The flags and rates stay strings, so the checks
    ''' elsewhere compare against the literal text "true" or "false", and numbers are converted at
    ''' the point of use.
    ''' </summary>
    Class TaxRate
        Public Property Name As String
        Public Property TaxType As String
        Public Property CanApplyToAssets As String
        Public Property CanApplyToEquity As String
        Public Property CanApplyToExpenses As String
        Public Property CanApplyToLiabilities As String
        Public Property CanApplyToRevenue As String
        Public Property DisplayTaxRate As String
        Public Property EffectiveRate As String
        Public Property Status As String
        Public Property TaxComponents As TaxComponent()

        ''' <summary>
        ''' Joins each component's name and its rate through the ##0.00 pattern into one string for
        ''' the clipboard row. Each piece goes through AddPrefixIfNotBlank with a space.
        ''' </summary>
        Public Function getTaxComponents() As String
            Dim RetStr As String = ""
            For Each rec In Me.TaxComponents
                RetStr = RetStr & Tools.Text.AddPrefixIfNotBlank(rec.Name, " ") &
                    Tools.Text.AddPrefixIfNotBlank(Format(rec.Rate, "##0.00"), " ")
            Next
            Return RetStr
        End Function
    End Class

    ''' <summary>
    ''' One part of a rate. Rate is converted to Double and IsCompound to Boolean by the tax
    ''' calculations. Compound parts are charged on the amount plus the tax already added.
    ''' </summary>
    Class TaxComponent
        Public Property Name As String
        Public Property Rate As String
        Public Property IsCompound As String
        Public Property IsNonRecoverable As String

    End Class

    ''' <summary>
    ''' Returns 0 both before any load and when the response held no TaxRates list, so callers need
    ''' no null checks.
    ''' </summary>
    Public Function GetCount() As Integer
        If IsNothing(jsonData) Then Return 0
        If IsNothing(jsonData.TaxRates) Then Return 0
        Return jsonData.TaxRates.Count
    End Function

    ''' <summary>
    ''' Fills recListCode, keyed by TaxType, and recListID, keyed by Name, from either the local
    ''' cache or the online service, then returns how many active rates were read. The base class
    ''' decides through ShouldWeSkip_LoadRecsIfNeedBe whether the lists are already current and
    ''' whether the cache is the source. Errors are stored in DataErrorText instead of being thrown.
    ''' </summary>
    Public Overrides Function LoadRecsIfNeedBe(Optional forceRefresh As Boolean = False) As Long
        DataErrorText = ""
        Dim RecCount As Long = 0
        Dim readFromcache As Boolean = False
        'Load cache
        If ShouldWeSkip_LoadRecsIfNeedBe(forceRefresh, readFromcache) Then
            Return RecCount
        End If

        Dim NextOffset As Long = 0
        ' Both dictionaries are emptied before reading, so a failed read leaves them empty rather
        ' than half-stale.
        recListCode.Clear()
        recListID.Clear()

        Dim readFromOnline As Boolean
        Try
            Dim jsonstr As String = ""

            'this will force wait for other threads to complete writting a cache file.
            SyncLock lockWhileLoading
                If readFromcache Then
                    jsonstr = cacheRead()

                Else
                    'get from online

                    xeroOnLine.visualFeedback.frmStatusShow("Reading " & jsonEndPoint, "")
                    ' The request already asks only for ACTIVE rates. A False return exits with 0,
                    ' and the Finally block still closes the status form.
                    If xeroOnLine.xeroConnection.getJSON(jsonEndPoint & "?where=Status==""ACTIVE""", jsonstr, "", "", "") = False Then
                        Return 0
                    End If
                    readFromOnline = True
                End If

                If isValidJSONresponse(jsonstr) Then
                    ' A cached string is parsed the same way as a fresh response, since the cache
                    ' holds jsonData serialized back to JSON.
                    jsonData = JsonConvert.DeserializeObject(Of jsonClass)(jsonstr)
                    '
                    ' Loop over all returned objects
                    For Each rec In jsonData.TaxRates
                        ' Repeats the ACTIVE check because data read from the cache never passed
                        ' through the online filter.
                        If rec.Status = "ACTIVE" Then
                            Dim Rcode As New recordClass
                            ' The Name doubles as the ID, which is why getRecByCode can fall back
                            ' to a name when no TaxType matches.
                            Rcode.id = rec.Name
                            Rcode.code = rec.TaxType
                            Rcode.name = rec.Name
                            Rcode.obj = rec
                            ' When two rates share a TaxType or a Name, the first one in the
                            ' response wins in that dictionary. RecCount still counts both.
                            If Not recListCode.ContainsKey(Rcode.code) Then
                                recListCode.Add(Rcode.code, Rcode)
                            End If
                            If Not recListID.ContainsKey(Rcode.id) Then
                                recListID.Add(Rcode.id, Rcode)
                            End If
                            RecCount += 1
                        End If
                    Next
                    'once re-read from Xero, then clear the refresh flag.
                    forceCacheRefreshOnNextReadFlg = False

                End If

                If readFromOnline Then
                    xeroLastReadDateTime = Now
                    ' Only fresh online data is timestamped and queued with the endpoint name for
                    ' later processing. Cache reads are not queued again.
                    xeroOnLine.asyncAddToListToProcessLater(jsonEndPoint)
                End If


                ' Called after both dictionaries are filled, so the base class sees the final
                ' lists.
                Call MyBase.LoadRecsIfNeedBe()
                listRead = True
            End SyncLock

        Catch ex As Exception
            DataErrorText = ex.Message
        Finally
            xeroOnLine.visualFeedback.frmStatusClose()
        End Try
        Return RecCount
    End Function

    ''' <summary>
    ''' Writes the current response to the local cache under OLECode. It holds the load lock and
    ''' skips the write when there is no data, no rates, or a serialized string of 20 characters or
    ''' fewer. Errors are ignored.
    ''' </summary>
    Public Function asyncCacheWrite(OLECode As String)
        Try
            SyncLock lockWhileLoading
                If Not IsNothing(jsonData) Then
                    If Not IsNothing(jsonData.TaxRates) Then
                        If jsonData.TaxRates.Count > 0 Then
                            Dim jsonstr As String = JsonConvert.SerializeObject(jsonData, Formatting.Indented)
                            If jsonstr.Length > 20 Then cacheWrite(jsonstr, OLECode)
                        End If
                    End If
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns "" for a null or unknown code. Otherwise it returns the rate's name, or "code, name"
    ''' when names are not the user-facing value.
    ''' </summary>
    Public Function GetCodeAndNameByCode(code As String) As String
        If IsNothing(code) Then Return ""

        Call LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            If SW_justUseNameForUser Then
                Return recListCode(code).obj.Name
            Else
                Return code & ", " & recListCode(code).obj.Name
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Looks up by Name only, because recListID is keyed by the rate's Name.
    ''' </summary>
    Public Function GetRecByID(ID As String) As TaxRate
        Call LoadRecsIfNeedBe()
        If recListID.ContainsKey(ID) Then
            Return CType(recListID(ID).obj, TaxRate)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Tries the TaxType first and then the Name, so callers may pass either. For example, the
    ''' calculations accept a name returned by the search.
    ''' </summary>
    Public Function getRecByCode(code As String) As TaxRate
        Call LoadRecsIfNeedBe()
        If recListCode.ContainsKey(code) Then
            Return CType(recListCode(code).obj, TaxRate)
        End If
        If recListID.ContainsKey(code) Then
            Return CType(recListID(code).obj, TaxRate)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The string EffectiveRate is converted to Double on return. An unknown code returns Nothing,
    ''' which reads as 0 for a Double.
    ''' </summary>
    Public Function getEffectRateByCode(code As String) As Double
        Dim rec As TaxRate = getRecByCode(code)
        If IsNothing(rec) Then Return Nothing
        Return rec.EffectiveRate
    End Function


    ''' <summary>
    ''' Display the current lookup codes and then allow user to select one
    ''' </summary>
    ''' <param name="TyedSoFar"></param>
    ''' <param name="account_Filter"></param>
    ''' <param name="andReturnCommaName"></param>
    ''' <param name="WindowTitle"></param>
    ''' <returns></returns>
    Public Function SearchForTyedSoFarWithFilter(TyedSoFar As String _
                                                 , Optional account_Filter As tax_FilterType = tax_FilterType.all _
                                                  , Optional andReturnCommaName As Boolean = False _
                                                  , Optional WindowTitle As String = "") As String

        Dim RetStr As String = ""
        ' A blank title defaults to "Search for Tax Codes", built from objName.
        If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"


        Dim forceDisplayFullList As Boolean = False
        Dim searchOnName As Boolean = Search_AllowNameSearch
        ' This helper may change both flags from what was typed. If nothing was typed and a full
        ' list is not forced, the user is shown nothing and "" is returned.
        ShouldDoAFullNameSearch(TyedSoFar, forceDisplayFullList, searchOnName)

        If TyedSoFar = "" And forceDisplayFullList = False Then Return RetStr

        ' The loop exists only so a Refresh from the dialog can reload and search again through
        ' Continue Do. Every other path leaves through Exit Do or Return.
        Do

            Call LoadRecsIfNeedBe()

            Dim frmWin As New frmDisplayList3Col
            frmWin.Initialise("Xero", "Tax Code")
            frmWin.ListViewBox.Items.Clear()

            'Determine if we want to search through both code and name
            If TyedSoFar <> "" Then
                Dim at As String = Left(TyedSoFar, 1)
                If Asc(at) > 58 And Search_CodeIsANumber Then searchOnName = True
            End If
            ' With the constructor setting Search_AllowNameSearch to True, this turns name
            ' matching on regardless of the first character typed.
            If Search_AllowNameSearch Then searchOnName = True


            Dim item As ListViewItem

            Dim RecAcccode As String = ""
            Dim RecAccName As String = ""
            Dim RecAcccodeCnt As Long = 0

            Dim SelectedAccCode As String = ""
            Dim SelectedAccName As String = ""

            Dim tyedsofarLen As Integer = Len(TyedSoFar)
            Dim tyedsofarUCase As String = UCase(TyedSoFar)

            'Search through all the records matching on the first few letters of code
            '--------------------------

            If SW_justUseNameForUser Then
                ' In name mode the code column is given zero width, so the list shows only names
                ' while each item still carries its TaxType as its text.
                Search_Col1_width = 0
                Search_Col2_width = 1000


                For Each valuenamepair In recListCode

                    Dim tmpStr As String = ""
                    If valuenamepair.Key = "" Then
                    Else
                        'check if account is a match

                        RecAccName = valuenamepair.Value.name

                        Dim foundRec As Boolean = False
                        If forceDisplayFullList Then
                            foundRec = True
                        Else
                            ' Name mode matches only names that start with the typed text,
                            ' ignoring case. For example, "gst" matches "GST on Income" but not
                            ' "Exempt GST".
                            If UCase(RecAccName).StartsWith(tyedsofarUCase) Then foundRec = True

                        End If


                        'Filter records for payments and receipts.
                        If foundRec And account_Filter <> tax_FilterType.all Then
                            Select Case account_Filter
                                Case tax_FilterType.purchase
                                    ' Only a literal "false" hides a code here, whereas validate
                                    ' rejects anything other than "true".
                                    If valuenamepair.Value.obj.CanApplyToExpenses = "false" Then foundRec = False
                                Case tax_FilterType.sales
                                    If valuenamepair.Value.obj.CanApplyToRevenue = "false" Then foundRec = False
                            End Select
                        End If

                        If foundRec Then
                            ' The first match is remembered so that a single hit can be returned
                            ' without opening the dialog.
                            If RecAcccodeCnt = 0 Then
                                SelectedAccCode = valuenamepair.Key
                                SelectedAccName = RecAccName
                            End If

                            item = New ListViewItem


                            item.Text = valuenamepair.Key
                            If RecAcccodeCnt = 0 Then
                                item.Selected = True
                            End If

                            item.SubItems.Add(RecAccName)
                            frmWin.ListViewBox.Items.Add(item)
                            RecAcccodeCnt += 1
                        Else
                            ' Stops at the first non-match after a run of matches. That only finds
                            ' every match when the matches sit next to each other in the
                            ' dictionary's order.
                            If searchOnName = False AndAlso RecAcccodeCnt > 0 Then
                                'once we have found the code then exit
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' One match returns its name at once. andReturnCommaName is not applied in name
                ' mode.
                If RecAcccodeCnt = 1 Then
                    'Only one record found, return it
                    RetStr = SelectedAccName
                    frmWin.Dispose()
                    Return RetStr
                ElseIf RecAcccodeCnt > 0 Then
                    ' Display the List of records found
                    'If found matches then display the search  screen
                    frmWin.Text = WindowTitle
                    frmWin.SetColWidth(0, "Code", Search_Col1_width)
                    frmWin.SetColWidth(1, "Desc", Search_Col2_width)
                    frmWin.SetColWidth(2, "", Search_Col3_width)


                    frmWin.enableRefresh()
                    Dim retDlgBtn As DialogResult = frmWin.ShowDialog()
                    ' Refresh clears every cache and flags the next read to go online. The loop
                    ' then reloads and rebuilds the list with the same typed text.
                    If frmWin.retRefresh Then
                        ResetAllCache()
                        forceCacheRefreshOnNextRead()
                        frmWin.Dispose()
                        Continue Do
                    End If

                    If frmWin.retOk Then
                        ' In name mode the dialog's description column (the name) is the result.
                        RetStr = frmWin.ret_Desc
                    End If


                End If


            Else
                Search_Col1_width = 160
                Search_Col2_width = 1000


                For Each valuenamepair In recListCode

                    Dim assetStr As String = ""
                    If valuenamepair.Key = "" Then
                    Else
                        'check if account is a match

                        RecAccName = valuenamepair.Value.name

                        Dim foundRec As Boolean = False
                        If forceDisplayFullList Then
                            foundRec = True
                        Else
                            If searchOnName Then
                                ' Code mode matches a code prefix, or the typed text anywhere in
                                ' the name when name search is on. For example, "IN" matches code
                                ' INPUT and also a name such as "Zero Rated Income".
                                If Left(UCase(valuenamepair.Key), tyedsofarLen) = tyedsofarUCase Or UCase(RecAccName).Contains(tyedsofarUCase) Then foundRec = True
                            Else
                                If Left(UCase(valuenamepair.Key), tyedsofarLen) = tyedsofarUCase Then foundRec = True
                            End If

                        End If

                        'Filter records for payments and receipts.
                        If foundRec And account_Filter <> tax_FilterType.all Then
                            Select Case account_Filter
                                Case tax_FilterType.purchase
                                    If valuenamepair.Value.obj.CanApplyToExpenses = "false" Then foundRec = False
                                Case tax_FilterType.sales
                                    If valuenamepair.Value.obj.CanApplyToRevenue = "false" Then foundRec = False
                            End Select
                        End If

                        If foundRec Then
                            If RecAcccodeCnt = 0 Then
                                SelectedAccCode = valuenamepair.Key
                                SelectedAccName = RecAccName
                            End If

                            item = New ListViewItem


                            item.Text = valuenamepair.Key
                            If RecAcccodeCnt = 0 Then
                                item.Selected = True
                            End If

                            item.SubItems.Add(RecAccName)
                            frmWin.ListViewBox.Items.Add(item)
                            RecAcccodeCnt += 1
                        Else
                            If searchOnName = False AndAlso RecAcccodeCnt > 0 Then
                                'once we have found the code then exit
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' One match returns the code, or "code, name" when andReturnCommaName is set,
                ' without showing the dialog.
                If RecAcccodeCnt = 1 Then
                    'Only one record found, return it
                    If andReturnCommaName Then
                        RetStr = SelectedAccCode & ", " & SelectedAccName
                    Else
                        RetStr = SelectedAccCode
                    End If
                ElseIf RecAcccodeCnt > 0 Then
                    ' Display the List of records found
                    'If found matches then display the search  screen

                    frmWin.Text = WindowTitle
                    frmWin.SetColWidth(0, "Code", Search_Col1_width)
                    frmWin.SetColWidth(1, "Name", Search_Col2_width)
                    frmWin.SetColWidth(2, "", Search_Col3_width)

                    frmWin.enableRefresh()
                    Dim retDlgBtn As DialogResult = frmWin.ShowDialog()
                    If frmWin.retRefresh Then
                        Call ResetAllCache()
                        Call forceCacheRefreshOnNextRead()
                        frmWin.Dispose()
                        Continue Do
                    End If
                    If frmWin.retOk Then
                        ' In code mode the dialog's code column is the result, with the name
                        ' appended after a comma when asked.
                        RetStr = frmWin.ret_Code

                        If andReturnCommaName Then RetStr = RetStr & ", " & frmWin.ret_Desc

                    End If


                End If
            End If
            frmWin.Dispose()
            frmWin = Nothing
            Exit Do

        Loop

        Return RetStr

    End Function




    ''' <summary>
    ''' Test whether the value is missing, blank or NONE
    ''' </summary>
    ''' <param name="valueTxt"></param>
    ''' <returns></returns>
    Public Function isValueNothing(valueTxt As String) As Boolean
        ' Nothing, "" and the literal "NONE" (the marker calculateTax posts when no tax applies)
        ' all count as no value. The comparison is case-sensitive, so "none" is a value.
        If IsNothing(valueTxt) Then Return True
        If valueTxt = "" Then Return True
        If valueTxt = "NONE" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' confirm that code exists (use list of tax codes sent from network)
    ''' Only check that taxcode exists. Not is valid for Local or Foriegn claimant, or Buyer/seller
    ''' </summary>
    ''' <param name="code"></param>
    ''' <param name="account_Filter"></param>
    ''' <returns></returns>
    Public Function validate(code As String, account_Filter As tax_FilterType, ByRef DataErrorText As String, ByRef retCodeFromName As String, IgnoreBlank As Boolean) As Boolean
        retCodeFromName = ""
        If IgnoreBlank And code = "" Then Return True

        LoadRecsIfNeedBe()
        Dim retval As Boolean
        If SW_justUseNameForUser Then
            ' In name mode a name is accepted directly, and a TaxType is accepted by swapping in
            ' that rate's name. Either way the record is then fetched from recListID.
            retval = recListID.ContainsKey(code)
            If retval = False Then
                If recListCode.ContainsKey(code) Then
                    code = recListCode(code).name
                    retval = True
                End If
            End If

            If retval Then
                Dim rec = recListID(code).obj

                'Filter records for payments and receipts.
                If retval And account_Filter <> tax_FilterType.all Then
                    Select Case account_Filter
                        Case tax_FilterType.purchase
                            ' When this check fails, retval becomes False and the error block
                            ' below replaces this Expenses text with the generic invalid-code
                            ' message.
                            If Not rec.CanApplyToExpenses = "true" Then
                                retval = False
                                DataErrorText = "Tax code cannot be used for Expenses."
                            End If
                        Case tax_FilterType.sales
                            If Not rec.CanApplyToRevenue = "true" Then
                                retval = False
                                DataErrorText = "Tax code cannot be used for Revenue."
                            End If
                    End Select
                End If
                If retval Then
                    ' On success the caller gets the TaxType, so a name typed by the user can be
                    ' posted as a code.
                    retCodeFromName = rec.TaxType
                End If
                rec = Nothing
            End If


            ' Display error message if required
            If retval = False Then
                DataErrorText = objName & " '" & code & "' is invalid. Refresh the Cache?  Valid codes are:"
                'Build list of valid codes.


                Dim savRetVal As Boolean
                Dim recCount As Long = 0
                ' Lists up to five codes that would pass the same filter, as a hint. When the
                ' count reaches 5 it appends ",..." and stops. For example, with seven valid rates
                ' the text ends "A, B, C, D, E,...". Name mode shows names, and code mode below
                ' shows the dictionary keys.
                For Each valuenamepair In recListCode
                    'Also filter records for payments and receipts.

                    savRetVal = True
                    Select Case account_Filter
                        Case tax_FilterType.purchase
                            If Not valuenamepair.Value.obj.CanApplyToExpenses = "true" Then savRetVal = False
                        Case tax_FilterType.sales
                            If Not valuenamepair.Value.obj.CanApplyToRevenue = "true" Then savRetVal = False
                    End Select

                    If savRetVal Then
                        If recCount > 0 Then
                            DataErrorText = DataErrorText & ", " & valuenamepair.Value.obj.name
                        Else
                            DataErrorText = DataErrorText & valuenamepair.Value.obj.name
                        End If
                        recCount += 1
                    End If
                    If recCount > 4 Then
                        DataErrorText = DataErrorText & ",..."
                        Exit For
                    End If
                Next
                DataErrorText = DataErrorText & vbCrLf & vbCrLf &
                                "Within cell, type space, or start of value, and then press TAB to search for values."
            End If

        Else
            ' Code mode accepts only a TaxType key. On success retCodeFromName is the code itself.
            retval = recListCode.ContainsKey(code)
            If retval = False Then
                If recListCode.ContainsKey(code) Then
                    code = recListCode(code).name
                    retval = True
                End If
            End If

            'Filter records for payments and receipts.
            If retval And account_Filter <> tax_FilterType.all Then
                Select Case account_Filter
                    Case tax_FilterType.purchase
                        If Not recListCode(code).obj.CanApplyToExpenses = "true" Then
                            retval = False
                            DataErrorText = "Tax code cannot be used for Expenses."
                        End If
                    Case tax_FilterType.sales
                        If Not recListCode(code).obj.CanApplyToRevenue = "true" Then
                            retval = False
                            DataErrorText = "Tax code cannot be used for Revenue."
                        End If
                End Select
            End If
            If retval Then
                retCodeFromName = code
            End If

            ' Display error message if required
            If retval = False Then
                DataErrorText = objName & " '" & code & "' is invalid. Refresh the Cache?  Valid codes are:"
                'Build list of valid codes.

                Dim savRetVal As Boolean
                Dim recCount As Long = 0
                For Each valuenamepair In recListCode
                    'Also filter records for payments and receipts.

                    savRetVal = True
                    Select Case account_Filter
                        Case tax_FilterType.purchase
                            If Not valuenamepair.Value.obj.CanApplyToExpenses = "true" Then savRetVal = False
                        Case tax_FilterType.sales
                            If Not valuenamepair.Value.obj.CanApplyToRevenue = "true" Then savRetVal = False
                    End Select

                    If savRetVal Then
                        If recCount > 0 Then
                            DataErrorText = DataErrorText & ", " & valuenamepair.Key
                        Else
                            DataErrorText = DataErrorText & valuenamepair.Key
                        End If

                        recCount += 1
                    End If
                    If recCount > 4 Then
                        DataErrorText = DataErrorText & ",..."
                        Exit For
                    End If
                Next
                DataErrorText = DataErrorText & vbCrLf & vbCrLf &
                                "Within cell, type space, or start of value, and then press TAB to search for values."
            End If
        End If

        Return retval

    End Function

    ''' <summary>
    ''' Must return NONE if no tax is calulated
    ''' </summary>
    ''' <param name="TaxCode"></param>
    ''' <param name="TLDisplayGross"></param>
    ''' <param name="TLDisplayNett"></param>
    ''' <param name="TLDisplayTax"></param>
    ''' <returns></returns>
    Public Function calculateTax(TLAmount As Double _
                        , TLManTaxAmount As Double _
                        , TLIncTaxAmt As Double _
                        , THTaxType As String _
                        , ByRef TaxCode As String _
                        , ByRef TLTaxCodeToPost As String _
                        , ByRef TLDisplayGross As Double _
                        , ByRef TLDisplayNett As Double _
                        , ByRef TLDisplayTax As Double _
                        , ByRef DataErrorText As String _
                        , appendToEndOfError As String _
                        , taxFromNominalAccountSetting As String _
                        , taxFromContactSetting As String _
                        , taxFromProductSetting As String _
                        ) As Boolean

        ' The code to post starts as "NONE" and changes only when a rate is actually looked up. A
        ' manual tax amount, an unknown tax type, or an invalid code therefore all post "NONE".
        TLTaxCodeToPost = "NONE"
        Dim calcError As String = ""

        ' Assign tax code if not entered on the line
        '-------------------------------------------
        If TaxCode = "" Then
            ' Default the code based on settings.
            '(NA is the VAT level on the account)
            '(CO is the vat levely on the contact)
            '(IM is the inmpouted vat on the product)

            If taxFromContactSetting <> "" Then
                ' A blank line code is defaulted from the contact setting, or from the nominal
                ' account setting when the contact setting is blank. TaxCode is ByRef, so the
                ' caller sees the chosen code.
                TaxCode = taxFromContactSetting
            Else
                TaxCode = taxFromNominalAccountSetting
            End If
            ' If we default to a product setting see if it has a smaller /non-recoverable rate of tax then use this instead 
            ' Example default the 100% non recoverable an entertainment.
            '---------------------------------------------
            If taxFromProductSetting <> "" Then
                ' A product code replaces the default when its effective rate is lower. For
                ' example, account 15 and product 0 gives the product code. An unknown code reads
                ' as 0 through getEffectRateByCode.
                Dim TaxRateProductCode As Double = getEffectRateByCode(taxFromProductSetting)
                Dim TaxrateNAvatCode As Double = getEffectRateByCode(TaxCode)
                If TaxRateProductCode < TaxrateNAvatCode Then TaxCode = taxFromProductSetting
            End If

        End If

        ' calculate tax
        '--------------

        If IsNothing(THTaxType) Then THTaxType = ""
        ' A Nothing tax type was turned into "" above, so ToUpper cannot fail, and the match
        ' ignores case.
        Dim upperTaxType As String = THTaxType.ToUpper
        Select Case upperTaxType
            Case "EXCLUSIVE"
                ' Option 1: all three of these amounts are displayed on the form.
                ' defined by (man tax amount entered OR calc discounts gives different value)

                If TLManTaxAmount <> 0 Then
                    ' A manual tax amount is used exactly as given. For example, net 100 with
                    ' manual tax 12 gives gross 112. No rate lookup happens, so the posted code
                    ' stays "NONE".
                    TLDisplayTax = TLManTaxAmount
                    TLDisplayNett = TLAmount ' Nett does not change
                    TLDisplayGross = TLDisplayNett + TLDisplayTax
                Else
                    ' calculate tax amount
                    TLDisplayTax = globals.xeroOnLine.curDB.roundDp(calculateExclusiveTax(TaxCode,
                                                                TLTaxCodeToPost,
                                                                TLAmount,
                                                                calcError,
                                                                appendToEndOfError), 4)
                    TLDisplayNett = TLAmount ' Nett is here
                    TLDisplayGross = TLDisplayNett + TLDisplayTax
                    TLAmount = TLAmount - TLDisplayTax

                End If

            Case "INCLUSIVE"
                ' tax=gross-(net(TLAmount)
                ' TLDisplayNett=gross-displayTax
                If TLIncTaxAmt <> 0 Then
                    ' The gross is the tax-inclusive amount when one is given, else TLAmount. The
                    ' tax is taken out of it and the net is the rest. For example, gross 115 at
                    ' 15% gives tax 15 and net 100.
                    TLDisplayGross = TLIncTaxAmt
                Else
                    TLDisplayGross = TLAmount
                End If
                TLDisplayTax = globals.xeroOnLine.curDB.roundDp(calculateInclusiveTax(TaxCode,
                                                             TLTaxCodeToPost,
                                                             TLDisplayGross,
                                                             calcError,
                                                             appendToEndOfError), 4)
                TLDisplayNett = TLDisplayGross - TLDisplayTax


            ' Any other tax type, including blank, posts the amount with no tax, so net equals
            ' gross.
            Case Else
                ' Option 3: do not calculate any tax - just post TLIncTaxAmt
                TLDisplayNett = TLAmount
                TLDisplayTax = 0
                TLDisplayGross = TLAmount
        End Select
        If calcError <> "" Then
            DataErrorText = calcError
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' This is used for
    ''' Sales and purchase-exclusive
    ''' </summary>
    ''' <param name="TaxCode"></param>
    ''' <param name="TLTaxCodeToPost"></param>
    ''' <param name="TLAmount"></param>
    ''' <param name="DataErrorText"></param>
    ''' <param name="appendToEndOfError"></param>
    ''' <returns></returns>
    Private Function calculateExclusiveTax(TaxCode As String,
                                            ByRef TLTaxCodeToPost As String,
                                            TLAmount As Double,
                                            ByRef DataErrorText As String,
                                            appendToEndOfError As String) As Double

        ' Adds up the tax amount of each component of the rate, even though the accumulator is
        ' named TaxRate. An invalid code sets an error, returns 0, and leaves the posted code
        ' unchanged.
        Dim dblTaxAmount As Double = 0
        Dim taxRec = getRecByCode(TaxCode)
        Dim TaxRate As Double = 0

        If IsNothing(taxRec) Then
            DataErrorText = "calculateExclusiveTax:Invalid Tax code : '" & TaxCode & "'" & appendToEndOfError
            Return 0
        End If

        ' Set before the components are read, so a valid code is posted even when its total tax
        ' comes out at 0.
        TLTaxCodeToPost = taxRec.TaxType

        For Each rec In taxRec.TaxComponents

            Dim lngRate As Double = rec.Rate
            If lngRate <> 0 Then
                If rec.IsCompound Then
                    ' A compound component is charged on the amount plus the tax added so far. For
                    ' example, on 100 with 5% then a compound 10%: 5, then 10% of 105 is 10.5, for
                    ' a total of 15.5.
                    TaxRate += calcExclusiveTax(lngRate, TLAmount + TaxRate)
                Else
                    TaxRate += calcExclusiveTax(lngRate, TLAmount)
                End If
            Else
                ' A zero-rate component zeroes the whole total and stops the loop, so the rate
                ' yields no tax.
                TaxRate = 0
                Exit For
            End If
        Next


        Return TaxRate

    End Function

    ''' <summary>
    ''' This is used for
    ''' sales and purchase-Inclusive
    ''' </summary>
    ''' <param name="TaxCode"></param>
    ''' <param name="TLTaxCodeToPost"></param>
    ''' <param name="Amount"></param>
    ''' <param name="DataErrorText"></param>
    ''' <param name="appendToEndOfError"></param>
    ''' <returns></returns>
    Private Function calculateInclusiveTax(TaxCode As String,
                                           ByRef TLTaxCodeToPost As String,
                                           Amount As Double,
                                           ByRef DataErrorText As String,
                                           appendToEndOfError As String) As Double


        Dim dblTaxAmount As Double = 0
        ' Mirrors calculateExclusiveTax but takes tax out of a gross amount, with the same
        ' invalid-code and zero-rate handling.
        Dim taxRec = getRecByCode(TaxCode)
        Dim TaxRate As Double = 0

        If IsNothing(taxRec) Then
            DataErrorText = "calculateInclusiveTax:Invalid Tax code : '" & TaxCode & "'" & appendToEndOfError
            Return 0
        End If

        TLTaxCodeToPost = taxRec.TaxType

        For Each rec In taxRec.TaxComponents

            Dim lngRate As Double = rec.Rate
            If lngRate <> 0 Then
                If rec.IsCompound Then
                    ' Each component's share is worked out on a net of 1, as in
                    ' calculateExclusiveTax, and the combined share is then taken out of the gross.
                    TaxRate += calcExclusiveTax(lngRate, 1 + TaxRate)
                Else
                    TaxRate += calcExclusiveTax(lngRate, 1)
                End If
            Else
                TaxRate = 0
                Exit For
            End If
        Next

        Return calcInclusiveTax(TaxRate * 100, Amount)

    End Function

    ''' <summary>
    ''' Calculate Exclusive tax amount given a rate and amount
    ''' </summary>
    ''' <param name="rate"></param>
    ''' <param name="Amount"></param>
    ''' <returns></returns>
    Private Function calcExclusiveTax(rate As Double, Amount As Double)
        ' Takes rate as a percentage of the net amount. For example, rate 15 on 200 gives 30.
        Return (rate / 100) * Amount
    End Function

    ''' <summary>
    ''' Calculate Inclusive tax amount given a rate and amount
    ''' </summary>
    ''' <param name="rate"></param>
    ''' <param name="Amount"></param>
    ''' <returns></returns>
    Private Function calcInclusiveTax(rate As Double, Amount As Double)
        ' Strips the tax back out of a gross amount. For example, rate 15 on 115: 115 / 1.15 is
        ' 100, so the tax is 15.
        Dim ExcAmt As Double = Amount / (1 + (rate / 100))
        Return Amount - ExcAmt
    End Function

End Class
