' Stands in for the Excel interop enumerations that the add-in and its zExcel helper use; the
' values are Excel's own.
Namespace Microsoft.Office.Interop.Excel
    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum

    Public Enum XlSortOrder
        xlAscending = 1
        xlDescending = 2
    End Enum

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
    End Enum

    Public Enum XlCellType
        xlCellTypeLastCell = 11
    End Enum

    Public Enum XlBordersIndex
        xlEdgeBottom = 9
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
        xlMedium = -4138
    End Enum
End Namespace
