Public Class zPostFeedBackHelper
    ''' <summary>
    ''' Only one position form is in use at a time: lastRef, lastRow alone, or lastRow with
    ''' lastColNo. Each setter calls Reset first.
    ''' </summary>
    Dim lastRef As String = ""
    Dim lastRow As Long = 0
    Dim lastColNo As Long = 0

    Public Sub New()

    End Sub

    Public Sub Reset()
        lastRef = ""
        lastColNo = 0
        lastRow = 0
    End Sub

    ''' <summary>
    ''' Tries row and column first, then the saved reference, then column A of lastRow. Selection
    ''' errors are ignored, and the position is always cleared afterwards, so it is used only once.
    ''' </summary>
    Public Sub PostionToLastCell()
        Try
            If lastColNo > 0 Then
                excelHelper.ActiveSheetSelectCellRef(lastRow, lastColNo)
            Else
                If lastRef <> "" Then
                    excelHelper.ActiveSheetSelectCellRange(lastRef)
                Else
                    If lastRow > 0 Then
                        excelHelper.ActiveSheetSelectCellRange("A" & lastRow)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        Reset()
    End Sub

    ''' <summary>
    ''' Writes to the POSTED column and remembers that cell, so PostionToLastCell returns there.
    ''' </summary>
    Public Sub MarkAsPosted(row As Long, Optional txt As String = "")
        If txt <> "" Then
            excelHelper.ActiveSheetSetCellTextRef(row, templateStructure.MainColumnPOSTEDNo, "POSTED:" & txt)
        Else
            excelHelper.ActiveSheetSetCellTextRef(row, templateStructure.MainColumnPOSTEDNo, "POSTED")
        End If

        SaveLastPosition(row, templateStructure.MainColumnPOSTEDNo)
    End Sub

    ''' <summary>
    ''' Marks the row and moves to the column mapped to the given tag when that column number is
    ''' above 0, otherwise to column A of the row.
    ''' </summary>
    Public Sub MarkAsError(row As Long, Optional txt As String = "", Optional moveToColTagID As Long = 0)
        If txt <> "" Then
            excelHelper.ActiveSheetSetCellTextRef(row, templateStructure.MainColumnPOSTEDNo, "ERROR:" & txt)
        Else
            excelHelper.ActiveSheetSetCellTextRef(row, templateStructure.MainColumnPOSTEDNo, "ERROR")
        End If

        If moveToColTagID > 0 Then
            Dim colNo As Long = templateStructure.tagDefinitions.GetTagByID(moveToColTagID).ExcelColumnNo
            If colNo > 0 Then
                excelHelper.ActiveSheetSelectCellRef(row, colNo)
                SaveLastPosition(row, colNo)
            Else
                excelHelper.ActiveSheetSelectCellRange("A" & row)
                SaveLastPosition("A" & row)
            End If

        Else
            excelHelper.ActiveSheetSelectCellRange("A" & row)
            SaveLastPosition("A" & row)
        End If
    End Sub

    ''' <summary>
    ''' With only a row saved, PostionToLastCell selects column A of that row.
    ''' </summary>
    Public Sub SetLastRow(row As Long)
        Reset()
        lastRow = row
    End Sub
    Public Sub SaveLastPosition(lastRef_ As String)
        Reset()
        lastRef = lastRef_
    End Sub
    Public Sub SaveLastPosition(row As Long, colNo As Long)
        Reset()
        lastColNo = colNo
        lastRow = row
    End Sub

    ''' <summary>
    ''' Points the next PostionToLastCell at the POSTED column of the first data row.
    ''' </summary>
    Public Sub GoToStartRow()
        Reset()
        lastColNo = templateStructure.MainColumnPOSTEDNo
        lastRow = templateStructure.WelneNex_DataStartRow
    End Sub
End Class
