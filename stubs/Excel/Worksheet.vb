' Stands in for Excel's Sheets collection, Worksheet (interop _Worksheet / Worksheet) and the
' sheet's Hyperlinks. A worksheet keeps only its non-empty cells, each with its value or formula
' text, number format, comment and hyperlink (see Range.vb for how they are read and written).
Namespace Microsoft.Office.Interop.Excel
    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly book As Workbook
        Private ReadOnly list As New List(Of Worksheet)

        Friend Sub New(ByVal book As Workbook)
            Me.book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>By position (from 1) or by name, as Excel does; anything else fails.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Dim ws As Worksheet = Nothing
                If TypeOf Index Is String Then
                    ws = Find(CStr(Index))
                ElseIf CInt(Index) >= 1 AndAlso CInt(Index) <= list.Count Then
                    ws = list(CInt(Index) - 1)
                End If
                If ws Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Subscript out of range")
                Return ws
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToList().GetEnumerator()
        End Function

        ''' <summary>A new sheet SheetN, put in front of the active sheet and made active.</summary>
        Public Function Add() As Object
            Dim n As Integer = list.Count + 1
            While Find("Sheet" & n) IsNot Nothing
                n += 1
            End While
            Dim ws As New Worksheet(book, "Sheet" & n)
            Dim before As Integer = list.IndexOf(TryCast(book.ActiveSheet, Worksheet))
            list.Insert(If(before < 0, list.Count, before), ws)
            book.ActiveSheet = ws
            Return ws
        End Function

        Friend Function AddNamed(ByVal name As String) As Worksheet
            Dim ws As New Worksheet(book, name)
            list.Add(ws)
            Return ws
        End Function

        Friend Function Find(ByVal name As String) As Worksheet
            Return list.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function FirstVisible(Optional ByVal except As Worksheet = Nothing) As Worksheet
            Return list.FirstOrDefault(Function(s) s IsNot except AndAlso s.Visible = XlSheetVisibility.xlSheetVisible)
        End Function
    End Class

    Public Class _Worksheet
        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxCols As Integer = 16384

        Public ReadOnly Property Parent As Workbook
        Public Property Name As String

        ''' <summary>The non-empty cells, keyed by position so that key order is row by row.</summary>
        Friend ReadOnly CellStore As New Dictionary(Of Long, Cell)
        ''' <summary>Formats other than the number format, kept per range address.</summary>
        Private ReadOnly looks As New Dictionary(Of String, RangeLook)
        Private visibility As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        Friend SelectedRange As Range

        Friend Sub New(ByVal book As Workbook, ByVal name As String)
            Parent = book
            Me.Name = name
            SelectedRange = Range("A1")
        End Sub

        Friend Shared Function KeyOf(ByVal row As Integer, ByVal col As Integer) As Long
            Return CLng(row - 1) * MaxCols + (col - 1)
        End Function

        Friend Shared Function RowOf(ByVal key As Long) As Integer
            Return CInt(key \ MaxCols) + 1
        End Function

        Friend Shared Function ColOf(ByVal key As Long) As Integer
            Return CInt(key Mod MaxCols) + 1
        End Function

        ''' <summary>
        ''' Number formats given to areas of more than one cell (e.g. a column from a row down), latest
        ''' last: as in Excel, a cell written inside one later takes its format. Kept in memory only.
        ''' </summary>
        Friend ReadOnly FormatAreas As New List(Of Tuple(Of Range, String))

        Friend Function AreaFormat(ByVal row As Integer, ByVal col As Integer) As String
            Dim area = FormatAreas.LastOrDefault(Function(a) row >= a.Item1.Row AndAlso row <= a.Item1.LastRow AndAlso col >= a.Item1.Column AndAlso col <= a.Item1.LastCol)
            Return If(area Is Nothing, "General", area.Item2)
        End Function

        Friend Function CellAt(ByVal row As Integer, ByVal col As Integer, ByVal create As Boolean) As Cell
            Dim c As Cell = Nothing
            If Not CellStore.TryGetValue(KeyOf(row, col), c) AndAlso create Then
                c = New Cell With {.NumberFormat = AreaFormat(row, col)}
                CellStore(KeyOf(row, col)) = c
            End If
            Return c
        End Function

        Friend Function LookOf(ByVal address As String) As RangeLook
            Dim look As RangeLook = Nothing
            If Not looks.TryGetValue(address, look) Then
                look = New RangeLook
                looks(address) = look
            End If
            Return look
        End Function

        ''' <summary>One cell or area by address ("B3", "$A$1:C9", "4:6", "D:D"), or the area two cells span.</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = If(TypeOf Cell1 Is Range, DirectCast(Cell1, Range), Excel.Range.Parse(Me, CStr(Cell1)))
                If Cell2 Is Nothing Then Return first
                Dim second As Range = If(TypeOf Cell2 Is Range, DirectCast(Cell2, Range), Excel.Range.Parse(Me, CStr(Cell2)))
                Return New Range(Me, Math.Min(first.Row, second.Row), Math.Min(first.Column, second.Column),
                                 Math.Max(first.LastRow, second.LastRow), Math.Max(first.LastCol, second.LastCol))
            End Get
        End Property

        ''' <summary>All cells of the sheet; Cells(row, col) picks one.</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols)
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property

        ''' <summary>Hiding the active sheet makes the next visible one active; the last visible sheet can't be hidden.</summary>
        Public Property Visible As XlSheetVisibility
            Get
                Return visibility
            End Get
            Set(ByVal value As XlSheetVisibility)
                If value = XlSheetVisibility.xlSheetHidden AndAlso visibility <> value Then
                    Dim other As Worksheet = Parent.Sheets.FirstVisible(Me)
                    If other Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Unable to set the Visible property of the Worksheet class")
                    If Parent.ActiveSheet Is Me Then Parent.ActiveSheet = other
                End If
                visibility = value
            End Set
        End Property

        Public ReadOnly Property ProtectContents As Boolean

        Public Sub Protect(Optional ByVal Password As Object = Nothing)
            _ProtectContents = True
        End Sub

        Public Sub Unprotect(Optional ByVal Password As Object = Nothing)
            _ProtectContents = False
        End Sub

        ''' <summary>Makes this the active sheet of its workbook; a hidden sheet can't be selected.</summary>
        Public Sub [Select]()
            If visibility <> XlSheetVisibility.xlSheetVisible Then Throw New System.Runtime.InteropServices.COMException("Select method of Worksheet class failed")
            Parent.ActiveSheet = Me
        End Sub
    End Class

    Public Class Worksheet
        Inherits _Worksheet

        Friend Sub New(ByVal book As Workbook, ByVal name As String)
            MyBase.New(book, name)
        End Sub
    End Class

    ''' <summary>The hyperlinks of a sheet, in cell order.</summary>
    Public Class Hyperlinks
        Implements IEnumerable

        Private ReadOnly links As New List(Of Hyperlink)

        Friend Sub New(ByVal ws As _Worksheet)
            For Each kv As KeyValuePair(Of Long, Cell) In ws.CellStore.OrderBy(Function(k) k.Key)
                If kv.Value.Link IsNot Nothing Then links.Add(New Hyperlink(kv.Value.Link))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return links.GetEnumerator()
        End Function
    End Class

    Public Class Hyperlink
        Public ReadOnly Property Address As String

        Friend Sub New(ByVal address As String)
            Me.Address = address
        End Sub
    End Class
End Namespace
