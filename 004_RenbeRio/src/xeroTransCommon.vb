Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports TelviVex
''' <summary>
''' Holds the import type and a transaction-functions helper for one import run. doHeaderError
''' reports a header problem by selecting the last mapped header cell and showing a message.
''' ShouldUseValue filters out blank cells. The two override-header methods use the shared
''' templateStructure to compare the current row's tag values against the stored header values, or
''' to record a new header value.
''' </summary>
Public Class xeroTransCommon
    Friend transFunctions As New zTransactionFunctions





    Public Sub New(_importType As zXeroimportType)
        importType = _importType
    End Sub

    Public importType As zXeroimportType


    ''' <summary>
    ''' Always returns True and clears ImportHeaderValues through ByRef, so a caller can flag the
    ''' error and stop importing header values in one statement; an empty DataErrorText selects the
    ''' cell without showing a message box.
    ''' </summary>
    Public Function doHeaderError(ByRef ImportHeaderValues As Boolean, DataErrorText As String) As Boolean
        excelHelper.ActiveSheetSelectCellRange(transHeaderMappings.LastCellRef)
        ImportHeaderValues = False
        If DataErrorText <> "" Then MsgBox(DataErrorText, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, ApplicationName)
        doHeaderError = True
    End Function

    ''' <summary>
    ''' Nothing and empty text both count as unusable.
    ''' </summary>
    Public Function ShouldUseValue(CellValue As Object) As Boolean
        If Not IsNothing(CellValue) Then
            If CellValue.ToString() <> "" Then Return True
        End If
        Return False
    End Function

    Public Function Import_ReadOverideHeaderValuesHaveChanged() As Boolean
        LastErrorPosition2 = "Import_ReadOverideHeaderValuesHaveChanged "
        Import_ReadOverideHeaderValuesHaveChanged = False

        Dim KeyVal As KeyValuePair(Of Long, zTagOverideHeader)
        Dim TagID As Long
        TagID = 0

        For Each KeyVal In templateStructure.PointerToTagsOverideHeader
            TagID = KeyVal.Key
            Dim tagdef As zTag = templateStructure.tagDefinitions.GetTagByID(TagID)
            If (tagdef.ExcelColumnNo > 0) Then
                LastErrorPosition2 = "Import_ReadOverideHeaderValuesHaveChanged  Excel col " & tagdef.ExcelColumnNo
                Dim CellValue As String = templateStructure.TagRowImportGet(TagID, False)
                ' Blank and "0" row values never count as a change; every tag is still checked
                ' after the first difference is found.
                If CellValue <> "" And CellValue <> "0" Then
                    If KeyVal.Value.HeaderValue <> CellValue Then Import_ReadOverideHeaderValuesHaveChanged = True
                End If
            End If
            tagdef = Nothing
        Next

    End Function

    ''' <summary>
    ''' Empty values and tags without an override entry are ignored, so a stored header value is
    ''' never cleared here.
    ''' </summary>
    Public Function Import_ReadOverideHeaderValuesHaveChanged_Set(TagID As Long, Value As String) As Boolean
        If Value <> "" Then
            If templateStructure.PointerToTagsOverideHeader.ContainsKey(TagID) = True Then
                templateStructure.PointerToTagsOverideHeader(TagID).HeaderValue = Value
            End If
        End If
    End Function

End Class
