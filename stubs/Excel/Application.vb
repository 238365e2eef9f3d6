' Stands in for Excel's Application object (interop _Application / Application) and its Window: a
' plain in-memory Excel that holds open workbooks (see Workbook.vb for the file they are read from
' and saved to), the active workbook, sheet and selection, and the few switches the add-in sets.
' A host program creates it with New Application and plays the user's part through it.
Namespace Microsoft.Office.Interop.Excel
    Public Class _Application
        Public ReadOnly Property Workbooks As Workbooks

        ''' <summary>Set by Workbook.Activate; the last open workbook takes over when it closes.</summary>
        Public Property ActiveWorkbook As Workbook

        Public Property ScreenUpdating As Boolean = True
        Public Property EnableAutoComplete As Boolean = True
        ''' <summary>False while the user is typing in a cell; a host sets it to play that.</summary>
        Public Property Ready As Boolean = True

        ''' <summary>Position and size of the Excel window, in points.</summary>
        Public Property Left As Double = 0
        Public Property Top As Double = 0
        Public Property Width As Double = 1024
        Public Property Height As Double = 768

        Protected Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        ''' <summary>The active workbook's active sheet, Nothing when no workbook is open.</summary>
        Public ReadOnly Property ActiveSheet As Object
            Get
                If ActiveWorkbook Is Nothing Then Return Nothing
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                If ActiveWorkbook Is Nothing Then Return Nothing
                Return ActiveWorkbook.Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                If ActiveWorkbook Is Nothing Then Return Nothing
                Return New Window(Me)
            End Get
        End Property

        ''' <summary>The selected range of the active sheet.</summary>
        Public ReadOnly Property Selection As Object
            Get
                Dim ws As Worksheet = TryCast(ActiveSheet, Worksheet)
                If ws Is Nothing Then Return Nothing
                Return ws.SelectedRange
            End Get
        End Property

        ''' <summary>The top left cell of the selection.</summary>
        Public ReadOnly Property ActiveCell As Range
            Get
                Dim sel As Range = TryCast(Selection, Range)
                If sel Is Nothing Then Return Nothing
                Return sel.Cells(1, 1)
            End Get
        End Property

        ''' <summary>Closes every workbook without saving, as Excel does once its prompts are answered No.</summary>
        Public Sub Quit()
            Workbooks.CloseAll()
        End Sub
    End Class

    Public Class Application
        Inherits _Application

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>The window showing the active workbook.</summary>
    Public Class Window
        Public ReadOnly Property Application As _Application

        Friend Sub New(ByVal app As _Application)
            Application = app
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Application.ActiveSheet
            End Get
        End Property
    End Class
End Namespace
