''' <summary>
''' Empties a template ready for new data: the data lines and, with All on a transaction template,
''' the header values too.
''' On a transaction template each column's cell in the row just above the tag line says what
''' [Clear] does to it (the Tags window's "On [Clear] button" options): "X" blanks the column, a
''' value or a formula is cleared and then put back in the first data line, an empty cell leaves
''' the column as it is. Header cells are blanked unless their tag carries the don't-clear marker
''' "!" or they hold a formula. Static templates have every data line cleared.
''' </summary>
Public Class zClearData
    Enum clearDataOtion
        All
        LinesOnly
    End Enum

    ''' <summary>
    ''' calledFromImport: a file import has already frozen the screen and restores it itself;
    ''' otherwise screen updating is turned off here while clearing. Lines are cleared from fromRow
    ''' (0 is the first data row) to toRow (-1 is the last used row). selectFirstCell then puts the
    ''' cursor on the template's first input cell.
    ''' </summary>
    Public Sub ClearData(ByVal calledFromImport As Boolean, ByVal clearOption As clearDataOtion, Optional ByVal fromRow As Long = 0, Optional ByVal selectFirstCell As Boolean = False, Optional ByVal toRow As Integer = -1)
        LastErrorPosition2 = "ClearData stage 1"
        Dim InhibitIsOnAlready As Boolean = IsInhibitEvent()
        SetInhibitEvent(True)
        If Not calledFromImport Then excelHelper.ExcelSpeedScreenUpdating(0)
        Try
            Dim dataStartRow As Long = templateStructure.WelneNex_DataStartRow
            Dim startRow As Long = dataStartRow
            If fromRow > startRow Then startRow = fromRow
            Dim endRow As Long = toRow
            If endRow < 0 Then endRow = CLng(Val(excelHelper.ActiveSheetGetLastRow))
            Dim lastCol As Long = excelHelper.FuncGetColNoFromLetter(excelHelper.ActiveSheetGetLastCol(True))

            If templateStructControl.IsTransactionTemplate() Then
                If clearOption = clearDataOtion.All Then
                    LastErrorPosition2 = "ClearData header"
                    ClearHeader()
                End If

                LastErrorPosition2 = "ClearData lines"
                Dim markerRow As Long = templateStructure.WelneNex_TagRow - 1
                For c As Long = 1 To lastCol
                    Dim formula As String = NullToBlank(excelHelper.ActiveSheetGetCellFormulaByRef(markerRow, c), "")
                    Dim marker As String = NullToBlank(excelHelper.ActiveSheetGetCellTextByRef(markerRow, c), "")
                    If formula <> "" Or marker <> "" Then
                        If endRow >= startRow Then excelHelper.ActiveSheetClearCellsContentsRef(startRow, c, endRow, c, True)

                        ' Defaults go back only into the first data line; later lines take values
                        ' from above when they are read.
                        If startRow = dataStartRow And UCase(marker) <> "X" Then
                            If Left(formula, 1) = "=" Then
                                excelHelper.ActiveSheetCopyFormulaToCell(markerRow, c, dataStartRow, c)
                            Else
                                excelHelper.ActiveSheetSetCellTextRef(dataStartRow, c, marker)
                            End If
                        End If
                    End If
                Next
            Else
                LastErrorPosition2 = "ClearData static lines"
                If endRow >= startRow Then excelHelper.ActiveSheetClearCellsContentsRef(startRow, 1, endRow, lastCol, True)
            End If

            If selectFirstCell Then templateStructure.MoveCursorToFirstCell(True)
        Finally
            If Not calledFromImport Then excelHelper.ExcelSpeedScreenUpdating(-1)
            If Not InhibitIsOnAlready Then SetInhibitEvent(False)
        End Try
    End Sub

    Private Sub ClearHeader()
        transHeaderMappings.ActiveSheetLoadHeaderx(False, True, True)
        For Each hc As zHeaderMappings.headerCell In transHeaderMappings.headerCells.Values
            If hc.InHeader And Not hc.DontClear Then
                If Left(NullToBlank(excelHelper.ActiveSheetGetCellFormulaByRef(hc.Row, hc.Col), ""), 1) <> "=" Then
                    excelHelper.ActiveSheetSetCellTextRef(hc.Row, hc.Col, "")
                End If
            End If
        Next
    End Sub
End Class
