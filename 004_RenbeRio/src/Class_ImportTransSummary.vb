Public Class ImportTransSummarySingle

    Dim Title As String = ""
    Dim QtyMask As String = ""
    Dim PriceMask As String = ""


    ''' <summary>
    ''' Keyed by caller-supplied text and compared case-sensitively by the default string comparer.
    ''' recordSingle is a class, so the value fetched by key is the stored object itself and `+=` on
    ''' its field changes the entry in place.
    ''' </summary>
    Dim summaryList As New Dictionary(Of String, recordSingle)()
    Public Sub New(ByVal _Title As String, ByVal _QtyMask As String, ByVal _PriceMask As String)
        Title = _Title
        QtyMask = _QtyMask
        PriceMask = _PriceMask
    End Sub
    ''' <summary>
    ''' The first call for a key stores the value and later calls add to it, so "Fees" with 10 and
    ''' then 2.5 ends at 12.5. A negative value lowers the running sum, and a key is never removed
    ''' once added.
    ''' </summary>
    Public Sub AddItem(ByVal Key As String, ByVal ValueToAdd As Double)

        If summaryList.ContainsKey(Key) Then
            summaryList(Key).valDbl += ValueToAdd
        Else

            Dim valRec As New recordSingle
            valRec.valDbl = ValueToAdd
            summaryList.Add(Key, valRec)
        End If
    End Sub
    ''' <summary>
    ''' The header uses the Title parameter, which hides the field set by the constructor. The first
    ''' column is left-aligned and 70 percent wide, and the rest are right-aligned. One row is
    ''' written per key in dictionary enumeration order with PriceMask formatting, and no total row
    ''' follows.
    ''' </summary>
    Public Sub GetSummaryTxt(ByVal html As HTMLSummary, ByVal Title As String)

        html.TableWidth = 80
        html.TableBorder = 0
        html.SetAllHeadingsBOLD()
        html.SetAllColsRIGHT()
        html.colAlignmentHeading(1) = "L"
        html.colAlignmentRow(1) = "L"
        html.colWidthsPercent(1) = 70
        html.TableStart()

        html.TableHeader(Title, "Value", "", "", "", "", "", "", "", "")
        For Each kvp As KeyValuePair(Of String, recordSingle) In summaryList
            ' The leading non-breaking spaces indent the key inside its HTML cell. TableRow always
            ' takes ten cell strings plus a flag, so columns this table doesn't use are passed as
            ' empty strings.
            html.TableRow(" &nbsp;&nbsp;&nbsp;&nbsp; " & kvp.Key, Format(kvp.Value.valDbl, PriceMask), "", "", "", "", "", "", "", "", False)
        Next

        html.TableEnd()

    End Sub

    ''' <summary>
    ''' A mutable holder, so the running sum can be updated through the dictionary without replacing
    ''' the entry.
    ''' </summary>
    Public Class recordSingle
        Public valDbl As Double = 0
    End Class
End Class


''' <summary>
''' Keeps three running sums (debit, credit, tax) per text key and draws them as one table, with or
''' without the tax column.
''' </summary>
Public Class ImportTransSummaryCrDb

    Dim Title As String = ""
    Dim QtyMask As String = ""
    Dim PriceMask As String = ""


    Dim summaryList As New Dictionary(Of String, recordCrDb)()
    Public Sub New(ByVal _Title As String, ByVal _QtyMask As String, ByVal _PriceMask As String)
        Title = _Title
        QtyMask = _QtyMask
        PriceMask = _PriceMask
    End Sub
    ''' <summary>
    ''' Db comes before Cr in the parameters, while the record declares Cr first, so callers must
    ''' keep that order. For example, "Sales" given (Db 100, Cr 0, Tax 20) and then (0, 30, 6) ends
    ''' at Db 100, Cr 30, Tax 26.
    ''' </summary>
    Public Sub AddItem(ByVal Key As String, ByVal Db As Double, Cr As Double, ByVal TaxAmount As Double)

        If summaryList.ContainsKey(Key) Then
            With summaryList(Key)
                .Cr += Cr
                .Db += Db
                .TaxAmount += TaxAmount
            End With
        Else

            Dim valRec As New recordCrDb
            valRec.Cr = Cr
            valRec.Db = Db
            valRec.TaxAmount = TaxAmount
            summaryList.Add(Key, valRec)
        End If
    End Sub
    ''' <summary>
    ''' includeVAT picks a layout with three value columns or one with two. t1 to t3 only relabel
    ''' the headings: Db always sits under t1, Cr under t2 and TaxAmount under t3, whatever the
    ''' labels say. The Title parameter hides the field, and neither branch writes a total row.
    ''' </summary>
    Public Sub GetSummaryTxt(ByVal html As HTMLSummary, ByVal Title As String, includeVAT As Boolean, Optional ByVal t1 As String = "Debit", Optional ByVal t2 As String = "Credit", Optional ByVal t3 As String = "TAX")
        If includeVAT Then
            html.TableWidth = 80
            html.TableBorder = 0
            html.SetAllHeadingsBOLD()
            html.SetAllColsRIGHT()
            html.colAlignmentHeading(1) = "L"
            html.colAlignmentRow(1) = "L"
            html.colWidthsPercent(1) = 70
            html.TableStart()

            html.TableHeader(Title, t1, t2, t3, "", "", "", "", "", "")

            For Each kvp As KeyValuePair(Of String, recordCrDb) In summaryList
                ' The cell order here must follow the header order above, or the sums appear under
                ' the wrong headings.
                html.TableRow(" &nbsp;&nbsp;&nbsp;&nbsp; " & kvp.Key, Format(kvp.Value.Db, PriceMask), Format(kvp.Value.Cr, PriceMask), Format(kvp.Value.TaxAmount, PriceMask), "", "", "", "", "", "", False)
            Next
            html.TableEnd()
        Else
            html.TableWidth = 80
            html.TableBorder = 0
            html.SetAllHeadingsBOLD()
            html.SetAllColsRIGHT()
            html.colAlignmentHeading(1) = "L"
            html.colAlignmentRow(1) = "L"
            html.colWidthsPercent(1) = 70
            html.TableStart()

            html.TableHeader(Title, t1, t2, "", "", "", "", "", "", "")

            For Each kvp As KeyValuePair(Of String, recordCrDb) In summaryList
                html.TableRow(" &nbsp;&nbsp;&nbsp;&nbsp; " & kvp.Key, Format(kvp.Value.Db, PriceMask), Format(kvp.Value.Cr, PriceMask), "", "", "", "", "", "", "", False)
            Next
            html.TableEnd()
        End If


    End Sub

    ''' <summary>
    ''' A mutable record, so the With block in AddItem can add into the stored entry.
    ''' </summary>
    Public Class recordCrDb
        Public Cr As Double = 0
        Public Db As Double = 0
        Public TaxAmount As Double = 0
    End Class
End Class

''' <summary>
''' Sums quantity, net, tax and cost per stock code and project, then draws them either as a
''' Value/VAT table or as a wider table whose columns depend on three flags. AddItem must fill the
''' dictionary before rendering, because rendering rewrites the stored codes.
''' </summary>
Public Class ImportTransSummary

    Dim Title As String = ""
    Dim QtyMask As String = ""
    Dim PriceMask As String = ""


    Dim summaryList As New Dictionary(Of String, recordTrans)()
    Public Sub New(ByVal _Title As String, ByVal _QtyMask As String, ByVal _PriceMask As String)
        Title = _Title
        QtyMask = _QtyMask
        PriceMask = _PriceMask
    End Sub
    ''' <summary>
    ''' The key joins the code and project with "_". So "A1" with "P2" gives "A1_P2", the same code
    ''' under another project stays a separate line, and an empty project gives "A1_". Until a
    ''' render method rewrites it, StkCode holds this combined key rather than the bare code.
    ''' </summary>
    Public Sub AddItem(ByVal StkCode As String, ByVal Qty As Double, ByVal NET_AMOUNT As Double, ByVal TAX_AMOUNT As Double, ByVal SktCost As Double, ByVal Project As String)

        Dim strKey As String = StkCode & "_" & Project

        ' On a repeat key, StkCode and Project are reassigned to the values they already hold,
        ' because both are part of the key. Only the four amounts actually change.
        If summaryList.ContainsKey(strKey) Then
            With summaryList(strKey)
                .StkCode = strKey
                .Qty += Qty
                .NET_AMOUNT += NET_AMOUNT
                .SktCost += SktCost
                .Project = Project
                .TAX_AMOUNT += TAX_AMOUNT
            End With
        Else
            Dim valRec As New recordTrans
            With valRec
                .StkCode = strKey
                .Qty = Qty
                .NET_AMOUNT = NET_AMOUNT
                .SktCost = SktCost
                .Project = Project
                .TAX_AMOUNT = TAX_AMOUNT
            End With
            summaryList.Add(strKey, valRec)
        End If
    End Sub

    ''' <summary>
    ''' Draws a two-column Value/VAT table of net and tax per line, followed by a bold total row.
    ''' The column width comes from colWidthPerc, and the header uses the Title field.
    ''' </summary>
    Public Sub GetSummaryTxt_ForNom(ByVal html As HTMLSummary, ByVal HasJobEntries As Boolean, ByVal includeCostAndMargin As Boolean, ByVal salesSide As Boolean, ByVal colWidthPerc As Int64)

        html.TableStart()
        html.SetAllHeadingsBOLD()
        html.SetAllColsRIGHT()
        html.colAlignmentHeading(1) = "L"
        html.colAlignmentRow(1) = "L"
        html.colWidthsPercent(1) = colWidthPerc

        html.TableHeader(Title, "Value", "VAT", "", "", "", "", "", "", "")

        Dim TotalNetAmount As Double = 0
        Dim costNetAmount As Double = 0
        Dim TotalTaxAmount As Double = 0
        For Each kvp As KeyValuePair(Of String, recordTrans) In summaryList

            With kvp.Value
                Dim taxAmount As Double = .TAX_AMOUNT
                Dim netAmount As Double = .NET_AMOUNT
                Dim s_Cost As Double = .SktCost
                Dim Margin As Double = (netAmount - s_Cost) / netAmount * 100
                TotalNetAmount = TotalNetAmount + netAmount
                costNetAmount = costNetAmount + s_Cost
                TotalTaxAmount = TotalTaxAmount + taxAmount

                ' The combined key in StkCode is passed to Tools.Text.ExtractCode with "_" as the
                ' separator, and the result is written back into the record. Rendering therefore
                ' changes the stored data, and a second render starts from the already-extracted
                ' text. An empty result is shown as "None".
                .StkCode = Tools.Text.ExtractCode(.StkCode, False, "_")
                If .StkCode = "" Then .StkCode = "None"
                html.TableRow(" &nbsp; " & .StkCode, Format(netAmount, PriceMask), Format(taxAmount, PriceMask), "", "", "", "", "", "", "", False)

            End With
        Next
        Dim totalMargin As Double = (TotalNetAmount - costNetAmount) / TotalNetAmount * 100


        ' The total row sums every line's net and tax amounts. The bold tags are placed inside the
        ' cell strings, so they reach the HTML as written.
        html.TableRow("<b>Total</b>", "<b>" & Format(TotalNetAmount, PriceMask) & "</b>", "<b>" & Format(TotalTaxAmount, PriceMask) & "</b>", "", "", "", "", "", "", "", False)


        html.TableEnd()

    End Sub
    ''' <summary>
    ''' Three flags choose the columns. On the sales side the table shows Qty, Sale, Cost, an
    ''' optional Margin % and TAX, plus Project when there are job entries. The other side shows
    ''' Qty, Cost and TAX, plus Project. The same branching is repeated for the header, for each
    ''' line and for the total row. All three must keep the same column order, or cells shift under
    ''' the wrong headings.
    ''' </summary>
    Public Sub GetSummaryTxt(ByVal html As HTMLSummary, ByVal HasJobEntries As Boolean, ByVal includeCostAndMargin As Boolean, ByVal salesSide As Boolean, ByVal colWidthPerc As Int64)

        html.TableStart()
        html.SetAllHeadingsBOLD()
        html.SetAllColsRIGHT()
        html.colAlignmentHeading(1) = "L"
        html.colAlignmentRow(1) = "L"
        ' Only the first column's width is set here. TableWidth and TableBorder are left as the
        ' HTMLSummary already holds them, unlike the Single and CrDb tables, which set 80 and 0.
        html.colWidthsPercent(1) = colWidthPerc

        If salesSide Then
            If HasJobEntries Then   'Trans Has Engineer Side
                If includeCostAndMargin Then
                    html.TableHeader(Title, "Qty", "Sale", "Cost", "Margin %", "TAX", "Project", "", "", "")
                Else
                    html.TableHeader(Title, "Qty", "Sale", "Cost", "TAX", "Project", "", "", "", "")
                End If
            Else
                If includeCostAndMargin Then
                    html.TableHeader(Title, "Qty", "Sale", "Cost", "Margin %", "TAX", "", "", "", "")
                Else
                    html.TableHeader(Title, "Qty", "Sale", "Cost", "TAX", "", "", "", "", "")
                End If
            End If
        Else
            If HasJobEntries Then   'Trans Has Engineer Side
                html.TableHeader(Title, "Qty", "Cost", "TAX", "Project", "", "", "", "", "")
            Else
                html.TableHeader(Title, "Qty", "Cost", "TAX", "", "", "", "", "", "")
            End If

        End If

        Dim TotalNetAmount As Double = 0
        Dim costNetAmount As Double = 0
        Dim TotalTaxAmount As Double = 0

        For Each kvp As KeyValuePair(Of String, recordTrans) In summaryList

            With kvp.Value
                Dim taxAmount As Double = .TAX_AMOUNT
                Dim netAmount As Double = .NET_AMOUNT
                Dim s_Cost As Double = .SktCost
                ' Margin is a percentage of the sale. A net of 200 with a cost of 150 gives (200 -
                ' 150) / 200 * 100 = 25.
                Dim Margin As Double = If(netAmount <> 0, (netAmount - s_Cost) / netAmount * 100, 0)
                TotalNetAmount = TotalNetAmount + netAmount
                costNetAmount = costNetAmount + s_Cost
                TotalTaxAmount = TotalTaxAmount + taxAmount

                ' As in GetSummaryTxt_ForNom, the extracted code replaces the combined key inside
                ' the record, and an empty result becomes "None".
                .StkCode = Tools.Text.ExtractCode(.StkCode, False, "_")
                If .StkCode = "" Then .StkCode = "None"

                If salesSide Then
                    If HasJobEntries Then   'Trans Has Engineer Side
                        If includeCostAndMargin Then
                            html.TableRow(" &nbsp; " & .StkCode, Format(.Qty, QtyMask), Format(netAmount, PriceMask), Format(s_Cost, PriceMask), Format(Margin, PriceMask), Format(taxAmount, PriceMask), .Project, "", "", "", False)
                        Else
                            html.TableRow(" &nbsp; " & .StkCode, Format(.Qty, QtyMask), Format(netAmount, PriceMask), Format(s_Cost, PriceMask), Format(taxAmount, PriceMask), .Project, "", "", "", "", False)
                        End If
                    Else
                        If includeCostAndMargin Then
                            html.TableRow(" &nbsp; " & .StkCode, Format(.Qty, QtyMask), Format(netAmount, PriceMask), Format(s_Cost, PriceMask), Format(Margin, PriceMask), Format(taxAmount, PriceMask), "", "", "", "", False)
                        Else
                            html.TableRow(" &nbsp; " & .StkCode, Format(.Qty, QtyMask), Format(netAmount, PriceMask), Format(s_Cost, PriceMask), Format(taxAmount, PriceMask), "", "", "", "", "", False)
                        End If
                    End If
                Else
                    If HasJobEntries Then   'Trans Has Engineer Side
                        ' On the non-sales side, the column headed Cost is filled from NET_AMOUNT,
                        ' and SktCost is not shown.
                        html.TableRow(" &nbsp; " & .StkCode, Format(.Qty, QtyMask), Format(netAmount, PriceMask), Format(taxAmount, PriceMask), .Project, "", "", "", "", "", False)
                    Else
                        html.TableRow(" &nbsp; " & .StkCode, Format(.Qty, QtyMask), Format(netAmount, PriceMask), Format(taxAmount, PriceMask), "", "", "", "", "", "", False)
                    End If

                End If
            End With
        Next
        ' The total margin is worked out from the summed figures, not by averaging the line
        ' margins. Lines of (sale 100, cost 50) at 50% and (300, 270) at 10% give (400 - 320) /
        ' 400 * 100 = 20, not 30.
        Dim totalMargin As Double = If(TotalNetAmount <> 0, (TotalNetAmount - costNetAmount) / TotalNetAmount * 100, 0)


        If salesSide Then
            If HasJobEntries Then   'Trans Has Engineer Side
                If includeCostAndMargin Then
                    ' The Qty and Project cells of the total row are blank non-breaking spaces.
                    ' Only the money and margin columns get totals.
                    html.TableRow("<b>Total</b>", "&nbsp;", "<b>" & Format(TotalNetAmount, PriceMask) & "</b>", "<b>" & Format(costNetAmount, PriceMask) & "</b>", "<b>" & Format(totalMargin, PriceMask) & "</b>", "<b>" & Format(TotalTaxAmount, PriceMask) & "</b>", "&nbsp;", "", "", "", False)
                Else
                    html.TableRow("<b>Total</b>", "&nbsp;", "<b>" & Format(TotalNetAmount, PriceMask) & "</b>", "<b>" & Format(costNetAmount, PriceMask) & "</b>", "<b>" & Format(TotalTaxAmount, PriceMask) & "</b>", "&nbsp;", "", "", "", "", False)
                End If
            Else
                If includeCostAndMargin Then
                    html.TableRow("<b>Total</b>", "&nbsp;", "<b>" & Format(TotalNetAmount, PriceMask) & "</b>", "<b>" & Format(costNetAmount, PriceMask) & "</b>", "<b>" & Format(totalMargin, PriceMask) & "</b>", "<b>" & Format(TotalTaxAmount, PriceMask) & "</b>", "", "", "", "", False)
                Else
                    html.TableRow("<b>Total</b>", "&nbsp;", "<b>" & Format(TotalNetAmount, PriceMask) & "</b>", "<b>" & Format(costNetAmount, PriceMask) & "</b>", "<b>" & Format(TotalTaxAmount, PriceMask) & "</b>", "", "", "", "", "", False)
                End If
            End If
        Else
            If HasJobEntries Then   'Trans Has Engineer Side
                html.TableRow("<b>Total</b>", "&nbsp;", "<b>" & Format(TotalNetAmount, PriceMask) & "</b>", "<b>" & Format(TotalTaxAmount, PriceMask) & "</b>", "&nbsp;", "", "", "", "", "", False)
            Else
                html.TableRow("<b>Total</b>", "&nbsp;", "<b>" & Format(TotalNetAmount, PriceMask) & "</b>", "<b>" & Format(TotalTaxAmount, PriceMask) & "</b>", "", "", "", "", "", "", False)
            End If

        End If

        html.TableEnd()

    End Sub
    Public Class recordTrans
        Public StkCode As String = ""
        Public Qty As Double = 0
        Public NET_AMOUNT As Double = 0
        Public TAX_AMOUNT As Double = 0
        Public SktCost As Double = 0
        Public Project As String = ""
    End Class
End Class

''' <summary>
''' Sums quantity per stock code, project and cost code, keeps a quantity-weighted cost and sale,
''' and a sticky error flag. It draws them with or without the project and cost-code columns. Each
''' line's cost and sale are its quantity multiplied by the stored figure.
''' </summary>
Public Class ImportTransSummaryADJ

    Dim Title As String = ""
    Dim QtyMask As String = ""
    Dim PriceMask As String = ""


    ''' <summary>
    ''' Uses the recordCrDb nested in this class, which has different fields from the one in
    ''' ImportTransSummaryCrDb; inside this class the name resolves to this one.
    ''' </summary>
    Dim summaryList As New Dictionary(Of String, recordCrDb)()
    Public Sub New(ByVal _Title As String, ByVal _QtyMask As String, ByVal _PriceMask As String)
        Title = _Title
        QtyMask = _QtyMask
        PriceMask = _PriceMask
    End Sub

    Public Sub AddItem(ByVal _StockCode As String, ByVal _Qty As Double, ByVal _Cost As Double, ByVal _Sale As Double, ByVal _Job As String, ByVal _CostCode As String, ByVal ErrorFlg As Boolean)
        ' The three strings are joined with a null-character separator, so StockCode "AB", job ""
        ' and cost code "C" give a different key from StockCode "A", job "B" and cost code "C".
        Dim strKey As String = _StockCode & vbNullChar & _Job & vbNullChar & _CostCode

        If summaryList.ContainsKey(strKey) Then
            With summaryList(strKey)
                Dim newQty As Double = .Qty + _Qty
                If newQty <> 0 Then
                    .Cost = (.Qty * .Cost + _Qty * _Cost) / newQty
                    .Sale = (.Qty * .Sale + _Qty * _Sale) / newQty
                End If
                .Qty = newQty
                ' Once any entry for a key arrives with ErrorFlg True, the record stays True.
                ' Later entries with False never clear it.
                If ErrorFlg Then .ErrorFlg = ErrorFlg
            End With
        Else
            Dim valRec As New recordCrDb
            With valRec
                .StockCode = _StockCode
                .JobCode = _Job
                .CostCode = _CostCode
                .Qty = _Qty
                .Cost = _Cost
                .Sale = _Sale
                If ErrorFlg Then .ErrorFlg = ErrorFlg
            End With

            summaryList.Add(strKey, valRec)
        End If
    End Sub

    ''' <summary>
    ''' Draws the adjustment lines with Project and Cost Code columns, a bold Totals row of cost and
    ''' sale, and each line's error flag passed through to TableRow.
    ''' </summary>
    Public Sub GetSummaryTxtWithJobs(ByVal html As HTMLSummary)
        html.SetAllHeadingsBOLD()
        html.SetAllColsRIGHT()
        html.colAlignmentHeading(1) = "L"
        html.colAlignmentRow(1) = "L"
        html.TableStart()

        html.TableHeader(Title, "Qty", "Cost", "Sale", "Project", "Cost Code", "", "", "", "")

        Dim TotalCostAmount As Double = 0
        Dim TotalSaleAmount As Double = 0

        For Each kvp As KeyValuePair(Of String, recordCrDb) In summaryList
            With kvp.Value
                ' The line cost is the accumulated Qty times the qty-weighted Cost, and sale works
                ' the same way. A single entry of Qty 4 and Cost 2.5 shows 10, and the totals add
                ' these products.
                TotalCostAmount = TotalCostAmount + (.Qty * .Cost)
                TotalSaleAmount = TotalSaleAmount + (.Qty * .Sale)
                ' This is the only place a row is drawn with the TableRow flag taken from data
                ' (the record's ErrorFlg). Every other row in the document passes False.
                html.TableRow(" &nbsp;&nbsp;&nbsp;&nbsp; " & .StockCode, Format(.Qty, QtyMask), Format(.Qty * .Cost, PriceMask), Format(.Qty * .Sale, PriceMask), .JobCode, .CostCode, "", "", "", "", .ErrorFlg)
            End With
        Next
        html.TableRow("<b>Totals</b>", "&nbsp;", "<b>" & Format(TotalCostAmount, PriceMask) & "</b>", "<b>" & Format(TotalSaleAmount, PriceMask) & "</b>", "&nbsp;", "&nbsp;", "", "", "", "", False)

        html.TableEnd()

    End Sub
    ''' <summary>
    ''' Uses the same sums as GetSummaryTxtWithJobs but leaves out Project and Cost Code. Lines with
    ''' the same stock code under different jobs or cost codes still come out as separate rows,
    ''' because the key includes both.
    ''' </summary>
    Public Sub GetSummaryTxtNoJobs(ByVal html As HTMLSummary)
        html.TableStart()
        html.SetAllHeadingsBOLD()
        html.SetAllColsRIGHT()
        html.colAlignmentHeading(1) = "L"
        html.colAlignmentRow(1) = "L"
        html.TableHeader(Title, "Qty", "Cost", "Sale", "", "", "", "", "", "")

        Dim TotalCostAmount As Double = 0
        Dim TotalSaleAmount As Double = 0

        For Each kvp As KeyValuePair(Of String, recordCrDb) In summaryList
            With kvp.Value
                TotalCostAmount = TotalCostAmount + (.Qty * .Cost)
                TotalSaleAmount = TotalSaleAmount + (.Qty * .Sale)
                html.TableRow(" &nbsp;&nbsp;&nbsp;&nbsp; " & .StockCode, Format(.Qty, QtyMask), Format(.Qty * .Cost, PriceMask), Format(.Qty * .Sale, PriceMask), "", "", "", "", "", "", .ErrorFlg)
            End With
        Next
        ' The Totals row leaves the Qty cell blank and fills only the cost and sale columns.
        html.TableRow("<b>Totals</b>", "&nbsp;", "<b>" & Format(TotalCostAmount, PriceMask) & "</b>", "<b>" & Format(TotalSaleAmount, PriceMask) & "</b>", "", "", "", "", "", "", False)

        html.TableEnd()

    End Sub

    Public Class recordCrDb
        Public StockCode As String = ""
        Public Qty As Double = 0
        Public Cost As Double = 0
        Public Sale As Double = 0
        Public JobCode As String = ""
        Public CostCode As String = ""
        Public ErrorFlg As Boolean = False
    End Class

End Class

''' <summary>
''' Collects one text row per field for display: its description, a reference and a value. Nothing
''' is summed.
''' </summary>
Public Class ImportTransSummaryMapping

    Dim Title As String = ""
    Dim QtyMask As String = ""
    Dim PriceMask As String = ""


    Dim summaryList As New Dictionary(Of String, recordMapping)()
    Public Sub New(ByVal _Title As String, ByVal _QtyMask As String, ByVal _PriceMask As String)
        Title = _Title
        QtyMask = _QtyMask
        PriceMask = _PriceMask
    End Sub
    ''' <summary>
    ''' The first entry for a field wins. Later calls with the same _Field are ignored, so the Ref,
    ''' Value and Description shown are always those first given.
    ''' </summary>
    Public Sub AddItem(ByVal _Field As String, ByVal _Description As String, ByVal _Ref As String, ByVal _VALUE As String)
        Dim strKey As String = _Field
        If summaryList.ContainsKey(strKey) = False Then
            Dim valRec As New recordMapping
            With valRec
                .Field = _Field
                .VALUE = _VALUE
                .Description = _Description
                .Ref = _Ref
            End With
            summaryList.Add(strKey, valRec)
        End If
    End Sub
    ''' <summary>
    ''' Each row shows the field name in bold with its description in small text underneath,
    ''' followed by Ref and Value. All strings are placed into the HTML as given, so any markup
    ''' inside them is rendered rather than shown as text.
    ''' </summary>
    Public Sub GetSummaryTxt(ByVal html As HTMLSummary)
        html.SetAllHeadingsBOLD()
        html.SetAllColsRIGHT()
        html.colAlignmentHeading(1) = "L"
        html.colAlignmentRow(1) = "L"
        html.TableStart()

        html.TableHeader(Title, "Ref", "Value", "", "", "", "", "", "", "")

        Dim TotalCostAmount As Double = 0
        Dim TotalSaleAmount As Double = 0

        For Each kvp As KeyValuePair(Of String, recordMapping) In summaryList
            With kvp.Value
                ' Rows come out in dictionary enumeration order, one per distinct field.
                html.TableRow("<b>" & .Field & "</b><br><small>" & .Description & "</small>", .Ref, .VALUE, "", "", "", "", "", "", "", False)
            End With
        Next

        html.TableEnd()

    End Sub

    ''' <summary>
    ''' Holds the display strings of one mapped field. All four start as empty strings until AddItem
    ''' sets them.
    ''' </summary>
    Public Class recordMapping
        Public Field As String = ""
        Public VALUE As String = ""
        Public Description As String = ""
        Public Ref As String = ""
    End Class
End Class
