' Stands in for Excel's Workbooks collection and Workbook object. A workbook is read from and saved
' to a plain UTF-8 text file that a person can write or read in any editor:
'
'   # a comment line (blank lines are skipped too)
'   Sheet1!                                   a sheet; sheets keep the order they first appear in
'   WelneNexSettings!<TAB>hidden              flags after the name: hidden, active, protected
'   Sheet1!B3<TAB>content<TAB>comment<TAB>number format<TAB>hyperlink
'                                             one cell; fields left off at the end are empty
'
' The content is what a user would type: =SUM(B4:B9) is a formula, 12.5 a number, TRUE or FALSE a
' logical, anything else text; a leading ' keeps the rest as text ('0012, '=not a formula).
' A formula is kept as its text and not calculated: the cell shows nothing. In every field \t, \n,
' \r and \\ stand for TAB, line feed, carriage return and backslash. Saving writes all sheets
' first, then the cells of each sheet row by row. Cell formats other than the number format
' (bold, colours, widths, borders, groups) live only in memory, as does the number format of an
' area of several cells (a column from a row down) for its cells that stay empty.
Namespace Microsoft.Office.Interop.Excel
    Public Class Workbooks
        Implements IEnumerable

        Private ReadOnly app As _Application
        Private ReadOnly books As New List(Of Workbook)
        Private newBookNo As Integer = 0

        Friend Sub New(ByVal app As _Application)
            Me.app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return books.Count
            End Get
        End Property

        ''' <summary>By position (from 1) or by name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    For Each wb As Workbook In books
                        If String.Equals(wb.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return wb
                    Next
                ElseIf CInt(Index) >= 1 AndAlso CInt(Index) <= books.Count Then
                    Return books(CInt(Index) - 1)
                End If
                Throw New System.Runtime.InteropServices.COMException("Subscript out of range")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return books.ToList().GetEnumerator()
        End Function

        ''' <summary>A new workbook, BookN with one sheet, made active; it has no file until saved.</summary>
        Public Function Add() As Workbook
            newBookNo += 1
            Dim wb As New Workbook(app, "Book" & newBookNo)
            wb.Worksheets.Add()
            books.Add(wb)
            wb.Activate()
            Return wb
        End Function

        ''' <summary>Opens a workbook file (or activates it if it is open already) and makes it active.</summary>
        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing) As Workbook
            Dim fullName As String = System.IO.Path.GetFullPath(Filename)
            For Each already As Workbook In books
                If String.Equals(already.FullName, fullName, StringComparison.OrdinalIgnoreCase) Then
                    already.Activate()
                    Return already
                End If
            Next
            If Not System.IO.File.Exists(fullName) Then Throw New System.Runtime.InteropServices.COMException("'" & Filename & "' could not be found.")
            Dim wb As New Workbook(app, System.IO.Path.GetFileName(fullName))
            wb.FullName = fullName
            wb.Load()
            books.Add(wb)
            wb.Activate()
            Return wb
        End Function

        Friend Sub Remove(ByVal wb As Workbook)
            books.Remove(wb)
            If app.ActiveWorkbook Is wb Then app.ActiveWorkbook = books.LastOrDefault()
        End Sub

        Friend Sub CloseAll()
            For Each wb As Workbook In books.ToList()
                wb.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbook
        Public ReadOnly Property Application As _Application
        Public ReadOnly Property Name As String
        ''' <summary>The file's full path; just the name while a new workbook is unsaved.</summary>
        Public Property FullName As String
        Public ReadOnly Property Sheets As Sheets
        Public Property ActiveSheet As Object

        Friend Sub New(ByVal app As _Application, ByVal name As String)
            Application = app
            Me.Name = name
            FullName = name
            Sheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Public Sub Activate()
            Application.ActiveWorkbook = Me
        End Sub

        ''' <summary>Writes the workbook to FullName (a new workbook lands in the current folder).</summary>
        Public Sub Save()
            Dim out As New System.Text.StringBuilder
            out.AppendLine("# Workbook " & Name)
            For Each ws As Worksheet In Sheets
                Dim line As String = ws.Name & "!"
                If ws.Visible = XlSheetVisibility.xlSheetHidden Then line &= vbTab & "hidden"
                If ws Is ActiveSheet Then line &= vbTab & "active"
                If ws.ProtectContents Then line &= vbTab & "protected"
                out.AppendLine(line)
            Next
            For Each ws As Worksheet In Sheets
                For Each kv As KeyValuePair(Of Long, Cell) In ws.CellStore.OrderBy(Function(k) k.Key)
                    Dim c As Cell = kv.Value
                    Dim fields As String() = {c.Input(), If(c.Comment Is Nothing, "", c.Comment.Text()),
                                              If(c.NumberFormat = "General", "", c.NumberFormat), If(c.Link, "")}
                    Dim used As Integer = fields.Length
                    While used > 1 AndAlso fields(used - 1) = ""
                        used -= 1
                    End While
                    out.Append(ws.Name & "!" & Range.CellName(Worksheet.RowOf(kv.Key), Worksheet.ColOf(kv.Key)))
                    For i As Integer = 0 To used - 1
                        out.Append(vbTab & Escape(fields(i)))
                    Next
                    out.AppendLine()
                Next
            Next
            System.IO.File.WriteAllText(FullName, out.ToString(), New System.Text.UTF8Encoding(False))
        End Sub

        Public Sub SaveAs(ByVal Filename As String)
            FullName = System.IO.Path.GetFullPath(Filename)
            _Name = System.IO.Path.GetFileName(FullName)
            Save()
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            Application.Workbooks.Remove(Me)
        End Sub

        Friend Sub Load()
            Dim lineNo As Integer = 0
            Dim hidden As New List(Of Worksheet)
            For Each line As String In System.IO.File.ReadAllLines(FullName, System.Text.Encoding.UTF8)
                lineNo += 1
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                Dim fields As String() = line.Split(ChrW(9))
                Dim bang As Integer = fields(0).LastIndexOf("!"c)
                If bang < 1 Then Throw New System.IO.InvalidDataException(FullName & " line " & lineNo & ": no Sheet! in front")
                Dim sheetName As String = fields(0).Substring(0, bang)
                Dim ws As Worksheet = Sheets.Find(sheetName)
                If ws Is Nothing Then ws = Sheets.AddNamed(sheetName)
                Dim cellRef As String = fields(0).Substring(bang + 1)
                If cellRef = "" Then
                    For Each flag As String In fields.Skip(1)
                        Select Case flag.Trim().ToLowerInvariant()
                            Case "hidden" : hidden.Add(ws)
                            Case "active" : ActiveSheet = ws
                            Case "protected" : ws.Protect()
                        End Select
                    Next
                    Continue For
                End If
                Dim cellRange As Range = ws.Range(cellRef)
                Dim value As String = Unescape(If(fields.Length > 1, fields(1), ""))
                If fields.Length > 3 AndAlso fields(3) <> "" Then cellRange.NumberFormat = Unescape(fields(3))
                cellRange.Formula = value
                If fields.Length > 2 AndAlso fields(2) <> "" Then cellRange.AddComment(Unescape(fields(2)))
                If fields.Length > 4 AndAlso fields(4) <> "" Then ws.CellAt(cellRange.Row, cellRange.Column, True).Link = Unescape(fields(4))
            Next
            If Sheets.Count = 0 Then Sheets.Add()
            For Each ws As Worksheet In hidden
                ws.Visible = XlSheetVisibility.xlSheetHidden
            Next
            If ActiveSheet Is Nothing Then ActiveSheet = Sheets.FirstVisible()
        End Sub

        Private Shared Function Escape(ByVal s As String) As String
            Return s.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n").Replace(vbCr, "\r")
        End Function

        Private Shared Function Unescape(ByVal s As String) As String
            Dim out As New System.Text.StringBuilder
            Dim i As Integer = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    i += 1
                    Select Case s(i)
                        Case "t"c : out.Append(vbTab)
                        Case "n"c : out.Append(vbLf)
                        Case "r"c : out.Append(vbCr)
                        Case Else : out.Append(s(i))
                    End Select
                Else
                    out.Append(s(i))
                End If
                i += 1
            End While
            Return out.ToString()
        End Function
    End Class
End Namespace
