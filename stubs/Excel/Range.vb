' Stands in for Excel's Range and the objects hanging off it (Comment, Font, Interior, Borders).
' A range is a rectangle of one sheet. Writing a value works as typing it into Excel: "=..." is
' kept as formula text (not calculated), a number or TRUE/FALSE becomes one, and a text format
' ("@") or a leading ' keeps text as it is. Text shows the value through its number format.
' Formats other than the number format are kept per range address and have no other effect.
Namespace Microsoft.Office.Interop.Excel
    Public Class Range
        Private ReadOnly ws As _Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Friend ReadOnly LastRow As Integer
        Friend ReadOnly LastCol As Integer

        Friend Sub New(ByVal ws As _Worksheet, ByVal row As Integer, ByVal col As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer)
            Me.ws = ws
            Me.Row = row
            Column = col
            Me.LastRow = lastRow
            Me.LastCol = lastCol
        End Sub

#Region "Addresses"
        Friend Shared Function ColumnLetter(ByVal col As Integer) As String
            Dim s As String = ""
            While col > 0
                s = ChrW(AscW("A"c) + (col - 1) Mod 26) & s
                col = (col - 1) \ 26
            End While
            Return s
        End Function

        Friend Shared Function CellName(ByVal row As Integer, ByVal col As Integer) As String
            Return ColumnLetter(col) & row
        End Function

        ''' <summary>"B3", "$A$1:C9", "4:6" (whole rows) or "D:F" (whole columns).</summary>
        Friend Shared Function Parse(ByVal ws As _Worksheet, ByVal address As String) As Range
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(If(address, "").Replace("$", "").Trim(),
                "^(?<c1>[A-Za-z]{0,3})(?<r1>\d{0,7})(:(?<c2>[A-Za-z]{0,3})(?<r2>\d{0,7}))?$")
            If Not m.Success Then Throw New System.Runtime.InteropServices.COMException("Method 'Range' of object '_Worksheet' failed: " & address)
            Dim c1 As String = m.Groups("c1").Value, r1 As String = m.Groups("r1").Value
            Dim c2 As String = m.Groups("c2").Value, r2 As String = m.Groups("r2").Value
            If Not m.Groups(1).Success Then c2 = c1 : r2 = r1
            Dim rng As Range = Nothing
            If c1 <> "" AndAlso r1 <> "" AndAlso c2 <> "" AndAlso r2 <> "" Then
                rng = New Range(ws, CInt(r1), ColumnNumber(c1), CInt(r2), ColumnNumber(c2))
            ElseIf c1 = "" AndAlso c2 = "" AndAlso r1 <> "" AndAlso r2 <> "" AndAlso m.Groups(1).Success Then
                rng = New Range(ws, CInt(r1), 1, CInt(r2), _Worksheet.MaxCols)
            ElseIf r1 = "" AndAlso r2 = "" AndAlso c1 <> "" AndAlso c2 <> "" AndAlso m.Groups(1).Success Then
                rng = New Range(ws, 1, ColumnNumber(c1), _Worksheet.MaxRows, ColumnNumber(c2))
            End If
            If rng Is Nothing OrElse rng.Row < 1 OrElse rng.Column < 1 OrElse rng.LastRow > _Worksheet.MaxRows OrElse rng.LastCol > _Worksheet.MaxCols Then
                Throw New System.Runtime.InteropServices.COMException("Method 'Range' of object '_Worksheet' failed: " & address)
            End If
            Return New Range(ws, Math.Min(rng.Row, rng.LastRow), Math.Min(rng.Column, rng.LastCol), Math.Max(rng.Row, rng.LastRow), Math.Max(rng.Column, rng.LastCol))
        End Function

        Private Shared Function ColumnNumber(ByVal letters As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - AscW("A"c) + 1)
            Next
            Return n
        End Function

        ''' <summary>
        ''' ReferenceStyle is ignored here, so the text is always A1-style, while Excel returns
        ''' R1C1-style text for xlR1C1.
        ''' </summary>
        Public ReadOnly Property Address(Optional ByVal RowAbsolute As Object = True, Optional ByVal ColumnAbsolute As Object = True, Optional ByVal ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1) As String
            Get
                Dim rd As String = If(CBool(RowAbsolute), "$", ""), cd As String = If(CBool(ColumnAbsolute), "$", "")
                If Column = 1 AndAlso LastCol = _Worksheet.MaxCols Then Return rd & Row & ":" & rd & LastRow
                If Row = 1 AndAlso LastRow = _Worksheet.MaxRows Then Return cd & ColumnLetter(Column) & ":" & cd & ColumnLetter(LastCol)
                Dim first As String = cd & ColumnLetter(Column) & rd & Row
                If Row = LastRow AndAlso Column = LastCol Then Return first
                Return first & ":" & cd & ColumnLetter(LastCol) & rd & LastRow
            End Get
        End Property

        ''' <summary>
        ''' Identical to Address here. Excel writes the reference in the user's language.
        ''' </summary>
        Public ReadOnly Property AddressLocal(Optional ByVal RowAbsolute As Object = True, Optional ByVal ColumnAbsolute As Object = True, Optional ByVal ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1) As String
            Get
                Return Address(RowAbsolute, ColumnAbsolute, ReferenceStyle)
            End Get
        End Property
#End Region

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return DirectCast(ws, Worksheet)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Cells(row, col) counts from the range's top left cell; Cells(n) runs along the rows.</summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Get
                Dim r As Integer, c As Integer
                If ColumnIndex Is Nothing Then
                    Dim width As Integer = LastCol - Column + 1
                    r = Row + (CInt(RowIndex) - 1) \ width
                    c = Column + (CInt(RowIndex) - 1) Mod width
                Else
                    r = Row + CInt(RowIndex) - 1
                    c = Column + CInt(ColumnIndex) - 1
                End If
                If r < 1 OrElse c < 1 OrElse r > _Worksheet.MaxRows OrElse c > _Worksheet.MaxCols Then Throw New System.Runtime.InteropServices.COMException("Cells index out of range")
                Return New Range(ws, r, c, r, c)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(ws, Row, 1, LastRow, _Worksheet.MaxCols)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(ws, 1, Column, _Worksheet.MaxRows, LastCol)
            End Get
        End Property

#Region "Contents"
        ''' <summary>The stored cells inside this range, with their row and column.</summary>
        Private Function StoredCells() As List(Of Tuple(Of Integer, Integer, Cell))
            Dim found As New List(Of Tuple(Of Integer, Integer, Cell))
            For Each kv As KeyValuePair(Of Long, Cell) In ws.CellStore
                Dim r As Integer = _Worksheet.RowOf(kv.Key), c As Integer = _Worksheet.ColOf(kv.Key)
                If r >= Row AndAlso r <= LastRow AndAlso c >= Column AndAlso c <= LastCol Then found.Add(Tuple.Create(r, c, kv.Value))
            Next
            Return found
        End Function

        ''' <summary>Runs through every cell of the range, creating it, and drops those left empty.</summary>
        Private Sub ForEachCell(ByVal work As Action(Of Cell))
            For r As Integer = Row To LastRow
                For c As Integer = Column To LastCol
                    Dim cell As Cell = ws.CellAt(r, c, True)
                    work(cell)
                    If cell.IsEmpty Then ws.CellStore.Remove(_Worksheet.KeyOf(r, c))
                Next
            Next
        End Sub

        Private Function TopLeft() As Cell
            Return ws.CellAt(Row, Column, False)
        End Function

        ''' <summary>The top left cell's value: Double, Boolean, String, Date (date formats) or Nothing.</summary>
        Public Property Value As Object
            Get
                ' Only the top left cell is read, even for a multi-cell range, where Excel returns
                ' a two-dimensional array of every cell's value. A formula cell gives Nothing here
                ' rather than its result.
                Dim cell As Cell = TopLeft()
                Return If(cell Is Nothing, Nothing, cell.ValueOut())
            End Get
            Set(ByVal v As Object)
                If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then
                    ClearContents()
                Else
                    ' Every cell of the range gets the same v. An array is not spread over the
                    ' cells as Excel spreads it; it reaches the ToString branch of SetInput.
                    ForEachCell(Sub(cell) cell.SetInput(v))
                End If
            End Set
        End Property

        ''' <summary>The top left cell as shown: its value through its number format.</summary>
        Public ReadOnly Property Text As String
            Get
                ' Excel gives Null when the cells of a multi-cell range show different text. This
                ' stub reads the top left cell only.
                Dim cell As Cell = TopLeft()
                Return If(cell Is Nothing, "", cell.Text())
            End Get
        End Property

        ''' <summary>The formula text, or the constant as it would be typed.</summary>
        Public Property Formula As String
            Get
                Dim cell As Cell = TopLeft()
                Return If(cell Is Nothing, "", cell.FormulaText())
            End Get
            Set(ByVal f As String)
                Value = f
            End Set
        End Property

        Public Property NumberFormat As String
            Get
                Dim cell As Cell = TopLeft()
                Return If(cell Is Nothing, ws.AreaFormat(Row, Column), cell.NumberFormat)
            End Get
            Set(ByVal f As String)
                If f = "" Then f = "General"
                If Row = LastRow AndAlso Column = LastCol Then
                    ForEachCell(Sub(cell) cell.NumberFormat = f)
                    Return
                End If
                ws.FormatAreas.Add(Tuple.Create(Me, f))
                For Each found As Tuple(Of Integer, Integer, Cell) In StoredCells()
                    found.Item3.NumberFormat = f
                    If found.Item3.IsEmpty Then ws.CellStore.Remove(_Worksheet.KeyOf(found.Item1, found.Item2))
                Next
            End Set
        End Property

        Public Sub ClearContents()
            For Each found As Tuple(Of Integer, Integer, Cell) In StoredCells()
                found.Item3.SetInput(Nothing)
                If found.Item3.IsEmpty Then ws.CellStore.Remove(_Worksheet.KeyOf(found.Item1, found.Item2))
            Next
        End Sub

        ''' <summary>Clears everything: contents, formats, comments and hyperlinks.</summary>
        Public Sub Clear()
            ' Only stored cells go. Fonts, fills, borders and alignment kept per address stay, and
            ' so do number formats kept as format areas, whereas Excel's Clear removes formatting
            ' too.
            For Each found As Tuple(Of Integer, Integer, Cell) In StoredCells()
                ws.CellStore.Remove(_Worksheet.KeyOf(found.Item1, found.Item2))
            Next
        End Sub

        ''' <summary>Removes the range; the cells below it in its columns move up (whole rows for "4:6").</summary>
        Public Sub Delete(Optional ByVal Shift As Object = Nothing)
            ' Shift is ignored, and cells always move up. Formats kept per address and format
            ' areas do not move with the cells.
            Dim height As Integer = LastRow - Row + 1
            Dim kept As New Dictionary(Of Long, Cell)
            For Each kv As KeyValuePair(Of Long, Cell) In ws.CellStore
                Dim r As Integer = _Worksheet.RowOf(kv.Key), c As Integer = _Worksheet.ColOf(kv.Key)
                If c < Column OrElse c > LastCol OrElse r < Row Then
                    kept(kv.Key) = kv.Value
                ElseIf r > LastRow Then
                    kept(_Worksheet.KeyOf(r - height, c)) = kv.Value
                End If
            Next
            ws.CellStore.Clear()
            For Each kv As KeyValuePair(Of Long, Cell) In kept
                ws.CellStore(kv.Key) = kv.Value
            Next
        End Sub

        ''' <summary>Selects the range; only a range on the active sheet can be selected.</summary>
        Public Sub [Select]()
            If ws.Parent.ActiveSheet IsNot ws Then Throw New System.Runtime.InteropServices.COMException("Select method of Range class failed")
            ws.SelectedRange = Me
        End Sub

        ''' <summary>The sheet's last used cell (last used row, last used column).</summary>
        Public Function SpecialCells(ByVal Type As XlCellType) As Range
            ' Type is ignored; every call gives the last cell.
            Dim lastR As Integer = 1, lastC As Integer = 1
            For Each key As Long In ws.CellStore.Keys
                lastR = Math.Max(lastR, _Worksheet.RowOf(key))
                lastC = Math.Max(lastC, _Worksheet.ColOf(key))
            Next
            Return New Range(ws, lastR, lastC, lastR, lastC)
        End Function

        ''' <summary>
        ''' Sorts the rows of the range by up to three key columns, as Excel does: numbers before
        ''' text before logicals, text without regard to case, blank keys last either way; rows
        ''' with equal keys keep their order. Whole rows of the range move, comments included.
        ''' </summary>
        Public Sub Sort(Optional ByVal Key1 As Object = Nothing, Optional ByVal Order1 As XlSortOrder = XlSortOrder.xlAscending,
                        Optional ByVal Key2 As Object = Nothing, Optional ByVal Type As Object = Nothing,
                        Optional ByVal Order2 As XlSortOrder = XlSortOrder.xlAscending,
                        Optional ByVal Key3 As Object = Nothing, Optional ByVal Order3 As XlSortOrder = XlSortOrder.xlAscending)
            Dim keyCols As New List(Of Integer), orders As New List(Of XlSortOrder)
            For Each k As Tuple(Of Object, XlSortOrder) In {Tuple.Create(Key1, Order1), Tuple.Create(Key2, Order2), Tuple.Create(Key3, Order3)}
                If k.Item1 Is Nothing OrElse TypeOf k.Item1 Is System.Reflection.Missing OrElse (TypeOf k.Item1 Is String AndAlso CStr(k.Item1) = "") Then Continue For
                Dim keyRange As Range = If(TypeOf k.Item1 Is Range, DirectCast(k.Item1, Range), ws.Range(CStr(k.Item1)))
                keyCols.Add(keyRange.Column)
                orders.Add(k.Item2)
            Next
            ' Only cell contents, number formats and comments move with the rows. Fonts, fills,
            ' borders and alignment kept per address stay where they were, unlike in Excel, where
            ' cell formatting travels with the sorted rows.
            Dim byRow As New Dictionary(Of Integer, Dictionary(Of Integer, Cell))
            Dim lastUsed As Integer = Row
            For Each found As Tuple(Of Integer, Integer, Cell) In StoredCells()
                If Not byRow.ContainsKey(found.Item1) Then byRow(found.Item1) = New Dictionary(Of Integer, Cell)
                byRow(found.Item1)(found.Item2) = found.Item3
                ws.CellStore.Remove(_Worksheet.KeyOf(found.Item1, found.Item2))
                lastUsed = Math.Max(lastUsed, found.Item1)
            Next
            Dim keyOf = Function(r As Integer, col As Integer) As Object
                            Dim cell As Cell = Nothing
                            If byRow.ContainsKey(r) AndAlso byRow(r).TryGetValue(col, cell) Then Return cell.Value
                            Return Nothing
                        End Function
            Dim compareRows As Comparison(Of Integer) =
                Function(a, b)
                    For k As Integer = 0 To keyCols.Count - 1
                        Dim c As Integer = CompareKeys(keyOf(a, keyCols(k)), keyOf(b, keyCols(k)), orders(k))
                        If c <> 0 Then Return c
                    Next
                    Return 0
                End Function
            Dim sorted As List(Of Integer) = Enumerable.Range(Row, lastUsed - Row + 1).OrderBy(Function(r) r, Comparer(Of Integer).Create(compareRows)).ToList()
            For i As Integer = 0 To sorted.Count - 1
                If Not byRow.ContainsKey(sorted(i)) Then Continue For
                For Each kv As KeyValuePair(Of Integer, Cell) In byRow(sorted(i))
                    ws.CellStore(_Worksheet.KeyOf(Row + i, kv.Key)) = kv.Value
                Next
            Next
        End Sub

        Private Shared Function CompareKeys(ByVal a As Object, ByVal b As Object, ByVal order As XlSortOrder) As Integer
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, 1, 0) - If(b Is Nothing, 1, 0)
            Dim rank = Function(v As Object) If(TypeOf v Is Double, 0, If(TypeOf v Is String, 1, 2))
            Dim c As Integer = rank(a).CompareTo(rank(b))
            If c = 0 Then
                If TypeOf a Is String Then
                    c = String.Compare(CStr(a), CStr(b), StringComparison.CurrentCultureIgnoreCase)
                Else
                    c = DirectCast(a, IComparable).CompareTo(b)
                End If
            End If
            Return If(order = XlSortOrder.xlDescending, -c, c)
        End Function
#End Region

#Region "Comments"
        Public ReadOnly Property Comment As Comment
            Get
                Dim cell As Cell = TopLeft()
                Return If(cell Is Nothing, Nothing, cell.Comment)
            End Get
        End Property

        ''' <summary>Adds a comment to the top left cell; Excel refuses if it has one already.</summary>
        Public Function AddComment(Optional ByVal Text As Object = Nothing) As Comment
            Dim cell As Cell = ws.CellAt(Row, Column, True)
            If cell.Comment IsNot Nothing Then Throw New System.Runtime.InteropServices.COMException("AddComment method of Range class failed")
            cell.Comment = New Comment(If(Text Is Nothing, "", CStr(Text)))
            Return cell.Comment
        End Function

        Public Sub ClearComments()
            For Each found As Tuple(Of Integer, Integer, Cell) In StoredCells()
                found.Item3.Comment = Nothing
                If found.Item3.IsEmpty Then ws.CellStore.Remove(_Worksheet.KeyOf(found.Item1, found.Item2))
            Next
        End Sub
#End Region

#Region "Formats kept in memory"
        Private Function Look() As RangeLook
            Return ws.LookOf(Address())
        End Function

        Public ReadOnly Property Font As Font
            Get
                ' Kept per exact address text, so a font set on A1:C3 is not seen through B2. In
                ' Excel, formatting applies to each cell of the range.
                Return Look().Font
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return Look().Interior
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return Look().Borders
            End Get
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return Look().HorizontalAlignment
            End Get
            Set(ByVal v As Object)
                Look().HorizontalAlignment = v
            End Set
        End Property

        Public Property VerticalAlignment As Object
            Get
                Return Look().VerticalAlignment
            End Get
            Set(ByVal v As Object)
                Look().VerticalAlignment = v
            End Set
        End Property

        ''' <summary>The width of the range's columns (in characters), kept per column.</summary>
        Public Property ColumnWidth As Object
            Get
                Return ws.LookOf(New Range(ws, 1, Column, _Worksheet.MaxRows, Column).Address()).ColumnWidth
            End Get
            Set(ByVal v As Object)
                For c As Integer = Column To LastCol
                    ws.LookOf(New Range(ws, 1, c, _Worksheet.MaxRows, c).Address()).ColumnWidth = v
                Next
            End Set
        End Property

        ''' <summary>Sets each column of the range as wide as its longest shown text.</summary>
        Public Sub AutoFit()
            ' Width is the longest shown text's character count plus one, taken over every stored
            ' cell of the column, never below 8.43. Excel measures the rendered text in the
            ' column's font and can make a column narrower.
            For c As Integer = Column To LastCol
                Dim widest As Double = 8.43
                For Each kv As KeyValuePair(Of Long, Cell) In ws.CellStore
                    If _Worksheet.ColOf(kv.Key) = c Then widest = Math.Max(widest, kv.Value.Text().Length + 1)
                Next
                ws.LookOf(New Range(ws, 1, c, _Worksheet.MaxRows, c).Address()).ColumnWidth = widest
            Next
        End Sub

        Public Sub Group()
            Look().Grouped = True
        End Sub

        Public Sub Ungroup()
            Look().Grouped = False
        End Sub
#End Region
    End Class

    ''' <summary>One stored cell: a constant value or a formula's text, its number format, comment and hyperlink.</summary>
    Friend Class Cell
        Friend Value As Object
        Friend Formula As String
        Friend NumberFormat As String = "General"
        Friend Comment As Comment
        Friend Link As String

        Friend Function IsEmpty() As Boolean
            Return Value Is Nothing AndAlso Formula Is Nothing AndAlso Comment Is Nothing AndAlso Link Is Nothing AndAlso NumberFormat = "General"
        End Function

        ''' <summary>Takes a value as Excel takes one written to Range.Value.</summary>
        Friend Sub SetInput(ByVal v As Object)
            Value = Nothing
            Formula = Nothing
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return
            If TypeOf v Is Boolean Then
                Value = v
            ElseIf TypeOf v Is Date Then
                Value = CDate(v).ToOADate()
                ' Uses a fixed day/month/year format, whereas Excel picks the system's short date
                ' format.
                If NumberFormat = "General" Then NumberFormat = "dd/mm/yyyy"
            ElseIf TypeOf v Is String OrElse TypeOf v Is Char Then
                Dim s As String = CStr(v)
                If s = "" Then Return
                If NumberFormat = "@" Then
                    Value = s
                ElseIf s.StartsWith("'") Then
                    Value = s.Substring(1)
                ElseIf s.Length > 1 AndAlso s.StartsWith("=") Then
                    Formula = s
                Else
                    Value = Typed(s)
                End If
            ElseIf IsNumeric(v) Then
                Value = CDbl(v)
            Else
                Value = v.ToString()
            End If
        End Sub

        ''' <summary>A number or TRUE/FALSE when the text reads as one, otherwise the text itself.</summary>
        Private Shared Function Typed(ByVal s As String) As Object
            ' Only invariant-culture numbers and TRUE/FALSE are recognised. Excel also turns typed
            ' dates, percentages and currency into numbers, following the user's locale.
            Dim d As Double
            If Double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, d) AndAlso
               Not Double.IsNaN(d) AndAlso Not Double.IsInfinity(d) Then Return d
            If String.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(s, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
            Return s
        End Function

        ''' <summary>The content as a user would type it to get this cell back (used when saving).</summary>
        Friend Function Input() As String
            If TypeOf Value Is String Then
                Dim s As String = CStr(Value)
                If NumberFormat = "@" Then Return s
                If s = "" OrElse s.StartsWith("'") OrElse (s.Length > 1 AndAlso s.StartsWith("=")) OrElse Not TypeOf Typed(s) Is String Then Return "'" & s
                Return s
            End If
            Return FormulaText()
        End Function

        Friend Function FormulaText() As String
            If Formula IsNot Nothing Then Return Formula
            If Value Is Nothing Then Return ""
            If TypeOf Value Is Boolean Then Return If(CBool(Value), "TRUE", "FALSE")
            If TypeOf Value Is Double Then Return CDbl(Value).ToString("R", System.Globalization.CultureInfo.InvariantCulture)
            Return CStr(Value)
        End Function

        Friend Function ValueOut() As Object
            If TypeOf Value Is Double AndAlso IsDateFormat(NumberFormat) Then Return Date.FromOADate(CDbl(Value))
            Return Value
        End Function

        ''' <summary>What the cell shows: a formula shows nothing, as it is never calculated here.</summary>
        Friend Function Text() As String
            If Formula IsNot Nothing OrElse Value Is Nothing Then Return ""
            If TypeOf Value Is Boolean Then Return FormulaText()
            If Not TypeOf Value Is Double Then Return CStr(Value)
            Dim d As Double = CDbl(Value)
            Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
            ' Shows at most nine decimals and never switches to scientific notation, as Excel's
            ' General format can.
            If NumberFormat = "General" OrElse NumberFormat = "@" Then Return d.ToString("0.#########", culture)
            If IsDateFormat(NumberFormat) Then
                Try
                    Return Date.FromOADate(d).ToString(NumberFormat.Replace("m", "M"), culture)
                Catch ex As ArgumentException
                    Return d.ToString("0.#########", culture)
                End Try
            End If
            Return d.ToString(NumberFormat, culture)
        End Function

        Private Shared Function IsDateFormat(ByVal f As String) As Boolean
            Dim bare As String = System.Text.RegularExpressions.Regex.Replace(f, """[^""]*""", "").ToLowerInvariant()
            Return (bare.Contains("d") OrElse bare.Contains("y")) AndAlso Not bare.Contains("0") AndAlso Not bare.Contains("#")
        End Function
    End Class

    ''' <summary>Formats of one range address other than the number format.</summary>
    Friend Class RangeLook
        Friend ReadOnly Font As New Font
        Friend ReadOnly Interior As New Interior
        Friend ReadOnly Borders As New Borders
        Friend HorizontalAlignment As Object
        Friend VerticalAlignment As Object
        Friend ColumnWidth As Object = 8.43
        Friend Grouped As Boolean
    End Class

    Public Class Comment
        Private content As String

        Friend Sub New(ByVal text As String)
            content = text
        End Sub

        Public Function Text() As String
            Return content
        End Function

        Public Property Visible As Boolean
    End Class

    Public Class Font
        Public Property Bold As Boolean
    End Class

    Public Class Interior
        ''' <summary>-4142 is Excel's "no colour".</summary>
        Public Property ColorIndex As Object = -4142
    End Class

    Public Class Borders
        Private ReadOnly edges As New Dictionary(Of XlBordersIndex, Border)

        Default Public ReadOnly Property Item(ByVal Index As XlBordersIndex) As Border
            Get
                If Not edges.ContainsKey(Index) Then edges(Index) = New Border
                Return edges(Index)
            End Get
        End Property
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property Weight As Object
    End Class
End Namespace
