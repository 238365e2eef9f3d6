''' <summary>
''' The add-in's one door to Excel (Globals.excelHelper). Every cell read and write of the add-in
''' goes through here, addressed by row and column numbers (from 1) or by an A1 reference, and
''' always on the active sheet of the active workbook. ExcelInitialise hands it the Application
''' object; until then it works on the add-in's host. Excel's own errors (a bad reference, no open
''' workbook, a sheet that does not exist) are passed on to the caller, as the callers expect.
''' </summary>
Public Class zExcel
    ''' <summary>
    ''' Values are Excel's alignment constants, so they can be handed straight to Excel.
    ''' </summary>
    Public Enum justificationType
        xlLeft = -4131
        xlRight = -4152
        xlBottom = -4107
    End Enum

    ''' <summary>
    ''' Values are Excel's sort order constants.
    ''' </summary>
    Public Enum xlSortOrder
        xlAscending = 1
        xlDescending = 2
    End Enum

    ''' <summary>
    ''' Excel colour indexes: white for input cells, light grey for the header rows of a new template.
    ''' </summary>
    Private Const colourWhite As Long = 2
    Private Const colourHeaderRows As Long = 15

    Private xlApp As Excel._Application

    ''' <summary>
    ''' Keeps the module's Excel application for all later calls. Returns False without one.
    ''' </summary>
    Public Function ExcelInitialise(ByVal addinModule As AddinModule, ByVal XL As Excel._Application) As Boolean
        xlApp = XL
        Return xlApp IsNot Nothing
    End Function

    ''' <summary>
    ''' Drops the references taken in ExcelInitialise; the next call falls back to the host.
    ''' </summary>
    Public Sub ExcelRelease()
        xlApp = Nothing
    End Sub

    Private ReadOnly Property App As Excel._Application
        Get
            If xlApp Is Nothing AndAlso AddinModule.CurrentInstance IsNot Nothing Then xlApp = AddinModule.CurrentInstance.ExcelApp
            Return xlApp
        End Get
    End Property

    ''' <summary>
    ''' The Application object itself, for callers that go to Excel directly.
    ''' </summary>
    Public ReadOnly Property Excel As Object
        Get
            Return App
        End Get
    End Property

    ''' <summary>
    ''' Excel is not Ready while the user is typing in a cell, and then takes no changes from outside.
    ''' </summary>
    Public Function ExcelIsEditing() As Boolean
        Return Not App.Ready
    End Function

    Public Sub ExcelEnableAutoComplete(ByVal enable As Boolean)
        App.EnableAutoComplete = enable
    End Sub

    ''' <summary>
    ''' Turns screen updating off (False or 0) while a long job writes to the sheet, and back on
    ''' (True or -1) afterwards.
    ''' </summary>
    Public Sub ExcelSpeedScreenUpdating(ByVal screenUpdating As Boolean)
        App.ScreenUpdating = screenUpdating
    End Sub

    ''' <summary>
    ''' Position and size of the Excel window, for placing the add-in's own windows beside it.
    ''' </summary>
    Public Sub ExcelGetPosAndSize(ByRef x As Long, ByRef y As Long, ByRef width As Long, ByRef height As Long)
        x = CLng(App.Left)
        y = CLng(App.Top)
        width = CLng(App.Width)
        height = CLng(App.Height)
    End Sub

    ''' <summary>
    ''' Closes Excel, so that an upgrade can replace the add-in's files.
    ''' </summary>
    Public Sub ApplicationClose()
        App.Quit()
    End Sub

#Region "Active sheet and cells"
    Private Function ActiveSheet() As Excel.Worksheet
        Return CType(App.ActiveSheet, Excel.Worksheet)
    End Function

    Private Function CellRef(ByVal row As Long, ByVal col As Long) As Excel.Range
        Return CType(ActiveSheet().Cells(row, col), Excel.Range)
    End Function

    Private Function CellRange(ByVal rangeRef As String) As Excel.Range
        Return ActiveSheet().Range(rangeRef)
    End Function

    Public Function ActiveSheetGetName() As String
        Return ActiveSheet().Name
    End Function

    ''' <summary>
    ''' The cell as Excel shows it, so a number comes back in its number format.
    ''' </summary>
    Public Function ActiveSheetGetCellTextByRef(ByVal row As Long, ByVal col As Long) As String
        Return CStr(CellRef(row, col).Text)
    End Function

    ''' <summary>
    ''' The cell's number; text that holds a number is read as one, other text gives 0.
    ''' </summary>
    Public Function ActiveSheetGetCellTextByRefNumber(ByVal row As Long, ByVal col As Long) As Double
        Dim cell As Excel.Range = CellRef(row, col)
        If TypeOf cell.Value Is Double Then Return CDbl(cell.Value)
        Return ConvertStringToDouble(CStr(cell.Text))
    End Function

    Public Function ActiveSheetGetCellTextByRange(ByVal rangeRef As String) As String
        Return CStr(CellRange(rangeRef).Text)
    End Function

    ''' <summary>
    ''' The formula as typed ("=SUM(F6:F20)"); a cell holding a constant gives that constant.
    ''' </summary>
    Public Function ActiveSheetGetCellFormulaByRef(ByVal row As Long, ByVal col As Long) As String
        Return CStr(CellRef(row, col).Formula)
    End Function

    ''' <summary>
    ''' The cell comment's text, "" when the cell has none. Tag cells keep the tag name on its first line.
    ''' </summary>
    Public Function ActiveSheetGetCellCommentRef(ByVal row As Long, ByVal col As Long) As String
        Dim note As Excel.Comment = CellRef(row, col).Comment
        If note Is Nothing Then Return ""
        Return note.Text()
    End Function

    ''' <summary>
    ''' Walks up the column from the row (or, with lookFromRowAbove, from the row above it) to
    ''' minRow, and gives the first text found; value is left as it was when all are blank.
    ''' </summary>
    Public Sub ActiveSheetGetValueFromColumnAndLookAbove(ByVal col As Long, ByRef value As String, ByVal row As Long, ByVal minRow As Long, ByVal lookFromRowAbove As Boolean)
        Dim foundRow As Long = 0
        Call ActiveSheetGetValueFromColumnAndLookAboveAndReturnRow(col, value, row, minRow, foundRow, lookFromRowAbove)
    End Sub

    ''' <summary>
    ''' As ActiveSheetGetValueFromColumnAndLookAbove, and also gives the row the text was found on
    ''' (foundRow is left as it was when all are blank). For example, with "ACME" in D7 and D8:D9
    ''' blank, column 4 from row 10 up to row 6 gives "ACME" and row 7.
    ''' </summary>
    Public Sub ActiveSheetGetValueFromColumnAndLookAboveAndReturnRow(ByVal col As Long, ByRef value As String, ByVal row As Long, ByVal minRow As Long, ByRef foundRow As Long, ByVal lookFromRowAbove As Boolean)
        Dim onRow As Long = If(lookFromRowAbove, row - 1, row)
        Do While onRow >= minRow AndAlso onRow >= 1
            Dim txt As String = ActiveSheetGetCellTextByRef(onRow, col)
            If txt <> "" Then
                value = txt
                foundRow = onRow
                Exit Sub
            End If
            onRow -= 1
        Loop
    End Sub

    Private Function LastCell() As Excel.Range
        Return ActiveSheet().Cells.SpecialCells(Global.Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeLastCell)
    End Function

    ''' <summary>
    ''' The last used column of the sheet, as a letter ("F") or, without asLetter, its number ("6").
    ''' </summary>
    Public Function ActiveSheetGetLastCol(ByVal asLetter As Boolean) As String
        Dim col As Long = LastCell().Column
        If asLetter Then Return FuncGetColumnLetterFromNumber(col)
        Return CStr(col)
    End Function

    Public Function ActiveSheetGetLastRow() As String
        Return CStr(LastCell().Row)
    End Function

    ''' <summary>
    ''' Writes as if typed: "=..." becomes a formula and numbers become numbers.
    ''' </summary>
    Public Sub ActiveSheetSetCellTextRef(ByVal row As Long, ByVal col As Long, ByVal value As Object)
        CellRef(row, col).Value = value
    End Sub

    Public Sub ActiveSheetSetCellTextRange(ByVal rangeRef As String, ByVal value As Object)
        CellRange(rangeRef).Value = value
    End Sub

    Public Sub ActiveSheetSetCellTFormulaRange(ByVal rangeRef As String, ByVal formula As String)
        CellRange(rangeRef).Formula = formula
    End Sub

    ''' <summary>
    ''' Replaces any comment on the cell; visible shows it permanently instead of on hover.
    ''' </summary>
    Public Sub ActiveSheetSetCellCommentRef(ByVal row As Long, ByVal col As Long, ByVal commentText As String, ByVal visible As Boolean)
        Dim cell As Excel.Range = CellRef(row, col)
        cell.ClearComments()
        cell.AddComment(commentText).Visible = visible
    End Sub

    Public Sub ActiveSheetClearCellCommentRef(ByVal row As Long, ByVal col As Long)
        CellRef(row, col).ClearComments()
    End Sub

    ''' <summary>
    ''' Clears the block from (row1, col1) to (row2, col2): only values and formulas when
    ''' contentsOnly, otherwise formats and comments too.
    ''' </summary>
    Public Sub ActiveSheetClearCellsContentsRef(ByVal row1 As Long, ByVal col1 As Long, ByVal row2 As Long, ByVal col2 As Long, ByVal contentsOnly As Boolean)
        Dim block As Excel.Range = ActiveSheet().Range(CellRef(row1, col1), CellRef(row2, col2))
        If contentsOnly Then
            block.ClearContents()
        Else
            block.Clear()
        End If
    End Sub

    Public Sub ActiveSheetCopyFormulaToCell(ByVal fromRow As Long, ByVal fromCol As Long, ByVal toRow As Long, ByVal toCol As Long)
        CellRef(toRow, toCol).Formula = CellRef(fromRow, fromCol).Formula
    End Sub

    ''' <summary>
    ''' Deletes a range such as "15:17" (whole rows); what is below moves up.
    ''' </summary>
    Public Sub ActiveSheetDeleteRange(ByVal rangeRef As String)
        CellRange(rangeRef).Delete()
    End Sub
#End Region

#Region "Formatting"
    Public Sub ActiveSheetCellBold(ByVal rangeRef As String, ByVal bold As Boolean)
        CellRange(rangeRef).Font.Bold = bold
    End Sub

    ''' <summary>
    ''' Marks an input cell: white, or the given colour index when overideColour is not 0.
    ''' </summary>
    Public Sub ActiveSheetCellWhite(ByVal rangeRef As String, ByVal bold As Boolean, ByVal overideColour As Long)
        Dim cell As Excel.Range = CellRange(rangeRef)
        cell.Interior.ColorIndex = If(overideColour <> 0, overideColour, colourWhite)
        cell.Font.Bold = bold
    End Sub

    Public Sub ActiveSheetCellFormatNumber(ByVal rangeRef As String, ByVal numberFormat As String)
        CellRange(rangeRef).NumberFormat = numberFormat
    End Sub

    Public Sub ActiveSheetSetCellJustification(ByVal rangeRef As String, ByVal horizontal As justificationType, ByVal vertical As justificationType)
        Dim cell As Excel.Range = CellRange(rangeRef)
        cell.HorizontalAlignment = horizontal
        cell.VerticalAlignment = vertical
    End Sub

    ''' <summary>
    ''' Fits the widths of columns fromCol to toCol to their contents.
    ''' </summary>
    Public Sub ActiveSheetColsAutoFit(ByVal fromCol As Long, ByVal toCol As Long)
        ActiveSheet().Range(CellRef(1, fromCol), CellRef(1, toCol)).EntireColumn.AutoFit()
    End Sub

    Public Sub ActiveSheetColSetWidth(ByVal colLetter As String, ByVal width As Double)
        CellRange(colLetter & ":" & colLetter).ColumnWidth = width
    End Sub

    Public Sub ActiveSheetRowBackgroundColour(ByVal row As Long, ByVal colourIndex As Long)
        CellRange(row & ":" & row).Interior.ColorIndex = colourIndex
    End Sub

    ''' <summary>
    ''' Gives the header area of a new template (rows fromRow to toRow) its background colour.
    ''' </summary>
    Public Sub ActiveSheetRowsMakeColour(ByVal fromRow As Long, ByVal toRow As Long)
        CellRange(fromRow & ":" & toRow).Interior.ColorIndex = colourHeaderRows
    End Sub

    ''' <summary>
    ''' Groups rows fromRow to toRow into one outline group, or ungroups them.
    ''' </summary>
    Public Sub ActiveSheetRowGroup(ByVal fromRow As Long, ByVal toRow As Long, ByVal group As Boolean)
        If group Then
            CellRange(fromRow & ":" & toRow).Group()
        Else
            CellRange(fromRow & ":" & toRow).Ungroup()
        End If
    End Sub

    ''' <summary>
    ''' Underlines a row of headings, with a thicker line when thickLine.
    ''' </summary>
    Public Sub ActiveSheetSetRowBorderForHeadings(ByVal row As Long, ByVal thickLine As Boolean)
        With CellRange(row & ":" & row).Borders(Global.Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
            .LineStyle = Global.Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
            .Weight = If(thickLine, Global.Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium, Global.Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin)
        End With
    End Sub

    ''' <summary>
    ''' Sorts the rows of rangeRef ("A6:F40") by up to three key cells ("C5"); only their columns
    ''' count. An empty key is not used.
    ''' </summary>
    Public Sub ActiveSheetSortRange(ByVal rangeRef As String, ByVal key1 As String, ByVal order1 As xlSortOrder, ByVal key2 As String, ByVal order2 As xlSortOrder, ByVal key3 As String, ByVal order3 As xlSortOrder)
        Dim ws As Excel.Worksheet = ActiveSheet()
        Dim keyOf = Function(key As String) As Object
                        If key = "" Then Return System.Type.Missing
                        Return ws.Range(key)
                    End Function
        ws.Range(rangeRef).Sort(Key1:=keyOf(key1), Order1:=CType(order1, Excel.XlSortOrder),
                                Key2:=keyOf(key2), Order2:=CType(order2, Excel.XlSortOrder),
                                Key3:=keyOf(key3), Order3:=CType(order3, Excel.XlSortOrder))
    End Sub
#End Region

#Region "Selection and addresses"
    Public Sub ActiveSheetSelectCellRange(ByVal rangeRef As String)
        If rangeRef = "" Then Exit Sub ' LastCellRef of a tag without a header cell
        CellRange(rangeRef).Select()
    End Sub

    Public Sub ActiveSheetSelectCellRef(ByVal row As Long, Optional ByVal col As Long = 1)
        CellRef(row, col).Select()
    End Sub

    ''' <summary>
    ''' The active cell without dollar signs, e.g. "C7".
    ''' </summary>
    Public Function ActiveGetCellAddress() As String
        Return App.ActiveCell.Address(False, False)
    End Function

    Public Sub ActiveGetCellAddressRef(ByRef row As Long, ByRef col As Long)
        Dim cell As Excel.Range = App.ActiveCell
        row = cell.Row
        col = cell.Column
    End Sub

    ''' <summary>
    ''' Splits a reference such as "C5" or "$C$5" (the first cell of "C5:D9") into row 5 and column 3.
    ''' </summary>
    Public Sub FuncGetColRowFromRange(ByVal address As String, ByRef row As Long, ByRef col As Long)
        Dim cellName As String = Replace(address, "$", "")
        If InStr(cellName, ":") > 0 Then cellName = Left(cellName, InStr(cellName, ":") - 1)
        Dim letters As Integer = 0
        Do While letters < Len(cellName) AndAlso Char.IsLetter(cellName(letters))
            letters += 1
        Loop
        col = FuncGetColNoFromLetter(Left(cellName, letters))
        row = CLng(Val(Mid(cellName, letters + 1)))
    End Sub

    ''' <summary>
    ''' 1 gives "A", 26 "Z", 27 "AA"; 0 or less gives "".
    ''' </summary>
    Public Function FuncGetColumnLetterFromNumber(ByVal col As Long) As String
        Dim letters As String = ""
        Do While col > 0
            letters = Chr(Asc("A") + CInt((col - 1) Mod 26)) & letters
            col = (col - 1) \ 26
        Loop
        Return letters
    End Function

    ''' <summary>
    ''' "A" gives 1, "AA" 27, in either case; "" gives 0, and so does text longer than a column name (XFD).
    ''' </summary>
    Public Function FuncGetColNoFromLetter(ByVal letters As String) As Long
        Dim col As Long = 0
        If Len(Trim(letters)) > 3 Then Return 0
        For Each ch As Char In UCase(Trim(letters))
            col = col * 26 + (Asc(ch) - Asc("A") + 1)
        Next
        Return col
    End Function
#End Region

#Region "Sheet lock and workbooks"
    ''' <summary>
    ''' True when the active sheet is protected; False with no sheet open.
    ''' </summary>
    Public ReadOnly Property FuncIsSheetLocked As Boolean
        Get
            If Not WorkbookIsASheetOpen() Then Return False
            Return ActiveSheet().ProtectContents
        End Get
    End Property

    ''' <summary>
    ''' Protects (True) or unprotects (False) the active sheet.
    ''' </summary>
    Public Sub funcSheetLocked(ByVal locked As Boolean)
        If locked Then
            ActiveSheet().Protect()
        Else
            ActiveSheet().Unprotect()
        End If
    End Sub

    Public Function WorkbookIsASheetOpen() As Boolean
        Return App IsNot Nothing AndAlso App.ActiveSheet IsNot Nothing
    End Function

    ''' <summary>
    ''' Adds a sheet to the active workbook, or starts a new workbook when none is open.
    ''' </summary>
    Public Sub WorkbookCreateNewSheet()
        If App.ActiveWorkbook Is Nothing Then
            App.Workbooks.Add()
        Else
            App.ActiveWorkbook.Worksheets.Add()
        End If
    End Sub

    ''' <summary>
    ''' Makes the named sheet of the active workbook active; Excel refuses a missing or hidden sheet.
    ''' </summary>
    Public Sub WorkbookSelectSheet(ByVal sheetName As String)
        CType(App.ActiveWorkbook.Sheets(sheetName), Excel.Worksheet).Select()
    End Sub

    ''' <summary>
    ''' Shows (showSheet True) or hides a sheet of the active workbook, given by name or as the sheet.
    ''' </summary>
    Public Sub WorkbookHideSheet(ByVal sheet As Object, ByVal showSheet As Boolean)
        Dim ws As Excel.Worksheet
        If TypeOf sheet Is String Then
            ws = CType(App.ActiveWorkbook.Sheets(sheet), Excel.Worksheet)
        Else
            ws = CType(sheet, Excel.Worksheet)
        End If
        ws.Visible = If(showSheet, Global.Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible, Global.Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden)
    End Sub

    ''' <summary>
    ''' Activates an open workbook given by file name or full path. Excel never has two workbooks
    ''' of one name open, so the file name decides. Returns False when it is not open.
    ''' </summary>
    Public Function WorkBookIsOpenAlreadyAndSelect(ByVal workbookName As String) As Boolean
        Dim fileName As String = Mid(workbookName, InStrRev(Replace(workbookName, "/", "\"), "\") + 1)
        For Each wb As Excel.Workbook In App.Workbooks
            If String.Equals(wb.Name, fileName, StringComparison.OrdinalIgnoreCase) Then
                wb.Activate()
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub WorkBookOpenExisting(ByVal fileName As String, ByVal updateLinks As Boolean)
        App.Workbooks.Open(fileName, updateLinks)
    End Sub
#End Region
End Class
