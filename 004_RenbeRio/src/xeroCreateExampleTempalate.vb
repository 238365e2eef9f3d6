Imports System.Math
Imports System.Xml

''' <summary>
''' Builds a new worksheet for the template named by ALCellTag and leaves it ready for data entry.
''' MakeNewSheet first records the tag in the sheet settings and cell A1. It then reads the tag's
''' XML file to collect the recommended, non-hidden tag IDs and inserts them as columns. Next it
''' lays out either a transaction header block, using createAfield to stack label and value pairs
''' down a column, or a static-data layout. Finally it applies column widths from a letter,width
''' list, selects a starting cell and shows a modal tips dialog. Worksheet events are inhibited
''' while cells are written and released near the end. WelneNexCol carries the tag row from setup
''' through to the layout choice and the dialog text.
''' </summary>
Public Class xeroCreateExampleTempalate
    ''' <summary>
    ''' Chooses the number format createAfield applies to a value cell. tNone leaves the format
    ''' alone, tDouble and tCurrency get two decimals, tInteger gets whole numbers and tDate gets
    ''' day, short month and year. Every other member falls to the text format "@".
    ''' </summary>
    Enum dataType
        tNone
        tHeading
        tDate
        tDouble
        tYesNo10
        tInteger
        tText
        tCurrency
        tMemo
        tYesNoTF
        tDateBlank
    End Enum

    ''' <summary>
    ''' Writes one header field: a bold, right-aligned label in LabelCol and a styled value cell in
    ''' DataCol on the same row. It also inserts tag TagID and, when a value is given, writes it.
    ''' Because row is ByRef and always advances, calls stack down the sheet; with row 3 and columns
    ''' B/C, two calls fill B3/C3 and then B4/C4.
    ''' </summary>
    Private Sub createAfield(Title As String, LabelCol As String, DataCol As String, ByRef row As Long, TagID As Long, Optional FormulaOrValue As String = "", Optional Justify As zExcel.justificationType = zExcel.justificationType.xlLeft, Optional setToBold As Boolean = False, Optional OverideColour As Long = 0, Optional FormatAsDate As dataType = dataType.tNone)
        Dim rngAsString As String

        rngAsString = LabelCol & row
        Globals.excelHelper.ActiveSheetSetCellTextRange(rngAsString, Title)
        Globals.excelHelper.ActiveSheetSetCellJustification(rngAsString, zExcel.justificationType.xlRight, zExcel.justificationType.xlBottom)
        Globals.excelHelper.ActiveSheetCellBold(rngAsString, True)
        Globals.excelHelper.ActiveSheetCellWhite(DataCol & row, setToBold, OverideColour)
        Globals.excelHelper.ActiveSheetSelectCellRange(DataCol & row)
        ' The tag ID is sent as a comma-terminated list, the same form MakeNewSheet builds in
        ' Columntag. Total fields pass 0 here.
        Globals.templateStructure.tagDefinitions.DesignWindowInsertTagsSelected("Create new sheet", TagID & ",", False, True)
        Globals.excelHelper.ActiveSheetSetCellJustification(DataCol & row, Justify, zExcel.justificationType.xlBottom)

        ' With an empty value neither format nor content is written, so the cell keeps only its
        ' styling.
        If FormulaOrValue <> "" Then
            ' Events stay inhibited after this call; MakeNewSheet releases them later.
            Globals.SetInhibitEvent(True)

            ' Despite its name, FormatAsDate selects any format. The format is set before the
            ' value is written.
            Select Case FormatAsDate
                Case dataType.tNone
                Case dataType.tDouble, dataType.tCurrency
                    Globals.excelHelper.ActiveSheetCellFormatNumber(DataCol & row, "#,##0.00")
                Case dataType.tInteger
                    Globals.excelHelper.ActiveSheetCellFormatNumber(DataCol & row, "#,##0")
                Case dataType.tDate
                    Globals.excelHelper.ActiveSheetCellFormatNumber(DataCol & row, "dd MMM yyyy")
                Case Else
                    Globals.excelHelper.ActiveSheetCellFormatNumber(DataCol & row, "@")
            End Select

            Globals.excelHelper.ActiveSheetSetCellTFormulaRange(DataCol & row, FormulaOrValue)
        End If
        ' The row advances even for blank fields, so each field always uses its own row.
        row += 1
    End Sub

    Public Sub MakeNewSheet(ALCellTag As String)
        Dim Columntag As String = ""
        ' col ends as 1 plus the number of recommended tags. It bounds the autofit range and the
        ' final cell selection.
        Dim col As Long = 1
        Dim TabGoTo As String = ""
        ' Stays 1 unless the template is transactional. It then holds the tag row, and later
        ' decides both the layout branch (over 5) and the dialog video (under 20).
        Dim WelneNexCol As Long = 1
        Dim CurrentTagID As Long
        Dim TempTagStr As String
        Dim GoTo2Width As String
        Dim XmlFileTags As Xml.XmlDocument
        Dim XmlParentNode As XmlNodeList

        Dim ParentNode As String
        Dim DataNode As String
        Dim DataValue As String
        Dim nde As XmlNode
        Dim Recommended As Long
        Dim Hide As Long

        ' The settings sheet must be present before the template type and its tags can be queried.
        Globals.templateStructControl.testForSettingsSheetAndLoadifNeedBe()

        ' If the template lookup fails, A1 and the sheet settings are not written, but the XML
        ' read below still runs.
        If Globals.templateStructure.GetTypeOfTemplateAndLoadTagsFromDB(ALCellTag) Then
            If Globals.templateStructControl.IsTransactionTemplate Then
                ' Row numbers must be set before WelneNex_TagRow is read on the next line.
                Call Globals.templateStructure.SetWelneNexRowNumbers(True)
                WelneNexCol = Globals.templateStructure.WelneNex_TagRow

            Else
                'Static
                Call Globals.templateStructure.SetWelneNexRowNumbers(False)
            End If

            Call Globals.a1SheetSettings.SetA1Tag(ALCellTag)
            Call Globals.a1SheetSettings.Save("", "")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(1, 1, ALCellTag)
        End If

        Try
            ' The tag file is expected at LocalTagsDirectory\<tag>.xml.
            TempTagStr = Globals.settings.LocalTagsDirectory & "\" & ALCellTag & ".xml"

            ParentNode = "zzzExportTags"
            DataValue = ""

            XmlFileTags = New Xml.XmlDocument
            ' With no resolver, external DTDs and entities referenced by the file are not fetched.
            XmlFileTags.XmlResolver = Nothing
            XmlFileTags.Load(TempTagStr)
            ' Picks every zzzExportTags element directly under the dataroot root.
            XmlParentNode = XmlFileTags.DocumentElement.SelectNodes("/dataroot/" & ParentNode)

            DataNode = ""
            DataValue = ""

            For Each nde In XmlParentNode
                ' Val turns non-numeric text into 0. A missing child element makes
                ' SelectSingleNode return Nothing, and the exception ends the Try block before any
                ' columns are inserted.
                CurrentTagID = Val(nde.SelectSingleNode("TagID").InnerText)
                Hide = Val(nde.SelectSingleNode("Hide").InnerText)
                Recommended = Val(nde.SelectSingleNode("Recommended").InnerText)

                ' For example, rows (TagID 12, Hide 0, Recommended 1), (13, 1, 1) and (14, 0, 0)
                ' give Columntag "12," and col 2.
                If Recommended <> 0 And Hide = 0 Then
                    col += 1

                    Columntag = Columntag & CurrentTagID & ","
                End If

            Next

            ' Tags are inserted starting at column A of the first data row.
            Globals.excelHelper.ActiveSheetSelectCellRef(Globals.templateStructure.WelneNex_DataStartRow, 1)
            Globals.templateStructControl.ChgSheetDesignContentsHasChanged()

            Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe)
            Globals.SetInhibitEvent(True)
            ' A1 is blanked after the structure load and before the tag columns go in.
            Globals.excelHelper.ActiveSheetSetCellTextRef(1, 1, "")
            Globals.templateStructure.tagDefinitions.DesignWindowInsertTagsSelected("Create new sheet", Columntag, False, False)
            Globals.SetInhibitEvent(True)

            ' Autofit runs over columns 1 to col, the span the inserted tags occupy.
            Globals.excelHelper.ActiveSheetColsAutoFit(1, col)
            Globals.excelHelper.ActiveSheetColsAutoFit(1, col)

            Globals.excelHelper.ActiveSheetSelectCellRef(1, col)

        Catch ex As Exception

        End Try

        ' Re-inhibits events whether or not the Try block completed.
        Globals.SetInhibitEvent(True)

        GoTo2Width = ""

        ' Static templates keep WelneNexCol at 1 and take the Else layout. Only transaction
        ' templates whose tag row is above 5 get the header area.
        If WelneNexCol > 5 Then

            Dim ColumnMakeTxt As String = ""
            ' Colours every row from the top down to the tag row.
            Globals.excelHelper.ActiveSheetRowsMakeColour(1, Globals.templateStructure.WelneNex_TagRow)

            ' Matching is case-insensitive because of UCase. An unmatched tag adds no header
            ' fields and leaves GoTo2Width and TabGoTo empty, so no widths are set and no cell is
            ' selected later.
            Select Case UCase(ALCellTag)
                Case "SAGE50TRANSADJ"
                    Dim GoCol As Integer
                    Dim Tag As String
                    Dim PostTag As String
                    ' The first group goes in B3/C3 and B4/C4. The tip text becomes C3's initial
                    ' value.
                    GoCol = 3
                    Tag = "B"
                    PostTag = "C"


                    createAfield("Adjustment Type:", Tag, PostTag, GoCol, 25, "Tip:Press SPACE and TAB to search for code", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Ref:", Tag, PostTag, GoCol, 14, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)

                    GoCol = 3
                    Tag = "E"
                    PostTag = "F"

                    ' Tag 0 plus colour 40 gives a coloured total cell. If data started at row 30,
                    ' the formula would read =Sum(F30:F1500).
                    createAfield("Total Cost:", Tag, PostTag, GoCol, 0, "=Sum(F" & Globals.templateStructure.WelneNex_DataStartRow & ":F1500)", zExcel.justificationType.xlRight, False, 40, dataType.tNone)

                    Call Globals.excelHelper.ActiveSheetSetCellTextRef(34, 2, "Tip:Enter start of code and TAB to search for Product code, or SPACE + Words to search for any word in product description")
                    TabGoTo = "D3"
                    ' Column letter and width pairs parsed at the end: B at 15, C at 30.
                    GoTo2Width = "B,15,C,30"
                    Call Globals.a1SheetSettings.Save("D3,D4,B30", "B,D")
                    ColumnMakeTxt = "Adjustment"

                Case "XEROTRANSNOM" 'For Journals
                    Dim GoCol As Integer
                    Dim Tag As String
                    Dim PostTag As String
                    GoCol = 3
                    Tag = "C"
                    PostTag = "D"

                    ' The date cell gets =today() with the dd MMM yyyy format. Narration below it
                    ' in D4 is left blank.
                    createAfield("Date:", Tag, PostTag, GoCol, 102, "=today()", zExcel.justificationType.xlLeft, False, 0, dataType.tDate)
                    createAfield("Narration:", Tag, PostTag, GoCol, 101, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)

                    GoCol = 3
                    Tag = "E"
                    PostTag = "F"

                    ' Credit sums column F and Debit sums column E, each from the first data row
                    ' to row 1500.
                    createAfield("Credit:", Tag, PostTag, GoCol, 0, "=Sum(F" & Globals.templateStructure.WelneNex_DataStartRow & ":F1500)", zExcel.justificationType.xlRight, False, 40, dataType.tNone)
                    createAfield("Debit:", Tag, PostTag, GoCol, 0, "=Sum(E" & Globals.templateStructure.WelneNex_DataStartRow & ":E1500)", zExcel.justificationType.xlRight, False, 40, dataType.tNone)

                    GoCol = 3
                    Tag = "H"
                    PostTag = "I"

                    ' The defaults go in I3 to I7 as plain values, because tNone leaves the cell
                    ' format unchanged.
                    createAfield("Def Narration:", Tag, PostTag, GoCol, 116, "YES", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Show Cash:", Tag, PostTag, GoCol, 106, "NO", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Acc Desc:", Tag, PostTag, GoCol, 117, "NO", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Amounts Are:", Tag, PostTag, GoCol, 103, "NoTax", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Status:", Tag, PostTag, GoCol, 105, "DRAFT", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)

                    Call Globals.excelHelper.ActiveSheetSetCellTextRef(34, 2, "Tip:Enter start of code and TAB to search for nominal code, or SPACE + Words to search for any word in nominal description")
                    TabGoTo = "D4"
                    GoTo2Width = "D,30,F,10,G,10"
                    Call Globals.a1SheetSettings.Save("D4,B30", "B,C,E,F,G")
                    ColumnMakeTxt = "Journal"

                Case "XEROTRANS"
                    Dim GoCol As Integer
                    Dim Tag As String
                    Dim PostTag As String

                    ' Invoice headers start one row higher, at row 2, than the other two layouts.
                    GoCol = 2
                    Tag = "B"
                    PostTag = "C"

                    createAfield("Transaction Type:", Tag, PostTag, GoCol, 101, "Tip:Press SPACE and TAB to search for name", zExcel.justificationType.xlLeft, True, 0, dataType.tNone)
                    createAfield("Date:", Tag, PostTag, GoCol, 103, "=today()", zExcel.justificationType.xlLeft, False, 0, dataType.tDate)
                    createAfield("Contact DBL:", Tag, PostTag, GoCol, 102, "Tip:Start of code and TAB to search for name", zExcel.justificationType.xlLeft, True, 0, dataType.tNone)

                    createAfield("Ref:", Tag, PostTag, GoCol, 107, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)

                    GoCol = 2
                    ' Lower-case column letters still form valid A1 references.
                    Tag = "e"
                    PostTag = "f"
                    createAfield("Comp Name:", Tag, PostTag, GoCol, 4002, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("e-Name:", Tag, PostTag, GoCol, 4029, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    ' Skips a row, so Outstanding lands in f5 and Overdue in f6 after the names in
                    ' rows 2 and 3.
                    GoCol += 1
                    createAfield("Outstanding:", Tag, PostTag, GoCol, 4005, "", zExcel.justificationType.xlRight, False, 19, dataType.tNone)
                    createAfield("Overdue", Tag, PostTag, GoCol, 4006, "", zExcel.justificationType.xlRight, True, 19, dataType.tNone)


                    GoCol = 2
                    Tag = "H"
                    PostTag = "I"
                    ' Contact address fields fill H2/I2 down to H10/I10.
                    createAfield("AttentionTo:", Tag, PostTag, GoCol, 4010, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Add:", Tag, PostTag, GoCol, 4011, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Add:", Tag, PostTag, GoCol, 4012, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Add:", Tag, PostTag, GoCol, 4072, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Add:", Tag, PostTag, GoCol, 4073, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)

                    createAfield("City:", Tag, PostTag, GoCol, 4013, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Region:", Tag, PostTag, GoCol, 4014, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Postcode:", Tag, PostTag, GoCol, 4015, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Country:", Tag, PostTag, GoCol, 4016, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)

                    GoCol = 2
                    ' k and l are overwritten below before any use, so this group goes in columns
                    ' N and O from row 2.
                    Tag = "k"
                    PostTag = "l"
                    GoCol = 2

                    Tag = "N"
                    PostTag = "O"

                    createAfield("Status:", Tag, PostTag, GoCol, 109, "DRAFT", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Def Sales Acc:", Tag, PostTag, GoCol, 154, "200, Sales", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Def Purchase Acc:", Tag, PostTag, GoCol, 157, "300, Purchases", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    ' Leaves row 5 blank, so Contact ID starts at N6 and Def Tax ends at N11.
                    GoCol += 1
                    createAfield("Contact ID:", Tag, PostTag, GoCol, 4001, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Contact No:", Tag, PostTag, GoCol, 4070, "", zExcel.justificationType.xlRight, False, 19, dataType.tNone)
                    createAfield("Acc Code:", Tag, PostTag, GoCol, 4069, "", zExcel.justificationType.xlRight, False, 19, dataType.tNone)
                    createAfield("Post Ref:", Tag, PostTag, GoCol, 8007, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)
                    createAfield("Groups", Tag, PostTag, GoCol, 4059, "", zExcel.justificationType.xlRight, True, 19, dataType.tNone)
                    createAfield("Def Tax:", Tag, PostTag, GoCol, 108, "", zExcel.justificationType.xlLeft, False, 0, dataType.tNone)


                    Call Globals.excelHelper.ActiveSheetSetCellTextRef(34, 2, "Tip:Enter start of code and TAB to search for Product code, or SPACE + Words to search for any word in product description")
                    TabGoTo = "C2"
                    GoTo2Width = "C,30"
                    ' The cell list passed here includes cells outside the fields laid out above,
                    ' such as B30.
                    Call Globals.a1SheetSettings.Save("C2,C3,C4,C5,B30,F2,F3,i9,i2,i3,i4,i5,i6,i7,i8,i9", "B,C,D,E,F")
                    ColumnMakeTxt = "Header"
                Case Else
                    ColumnMakeTxt = "xxx"
            End Select

            ' Colour 40 on the tag row matches the total cells coloured by createAfield.
            Globals.excelHelper.ActiveSheetRowBackgroundColour(Globals.templateStructure.WelneNex_TagRow, 40)

            ' Tips sit in fixed rows 13 to 19, so the fixed group below begins at row 13.
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(13, 2, "Tip:This area is for the Transaction header values.  These are accessed from the under the 'Header' Tab on the Tags Pane --->")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(14, 3, "Tip:You should watch the training video, also available using the [Help] button, which explains all...")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(16, 2, "Tip:The cursor can be made to follow a path by going into [setup], 'Lookup' tab and recording the cell movement.")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(17, 2, "Tip:Tags beginning with 'TH' can put in this header section, for single transactions.  ")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(18, 3, "Or placed in row 28 to specify in data rows.")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(19, 2, "The data below can be imported from file [setup] >> File Import tab.  ")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(Globals.templateStructure.WelneNex_TagRow + 2, 3, "Transaction Line data will go here")
            ' These two tips are placed relative to the tag row, just above the grouped tag rows.
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(Globals.templateStructure.WelneNex_TagRow - 4, 2, "Tip:Unwanted rows can be hiddden, or grouped, use help to find the topic on this")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(Globals.templateStructure.WelneNex_TagRow - 3, 2, "So grouping can hide the Tags in row " & Globals.templateStructure.WelneNex_TagRow & ".  Putting and 'X' in row " & Globals.templateStructure.WelneNex_TagRow - 2 & " will cause the column to be cleared when [Clear] button is pressed.  Any other value is copied down the sheet, including formula.")
            ' Grouping rows 13 to TagRow-3 lets the tips block collapse. The next group covers the
            ' row above the tag row and the tag row itself.
            Call Globals.excelHelper.ActiveSheetRowGroup(13, Globals.templateStructure.WelneNex_TagRow - 3, True)
            Call Globals.excelHelper.ActiveSheetRowGroup(Globals.templateStructure.WelneNex_TagRow - 1, Globals.templateStructure.WelneNex_TagRow, True)
            ' A heading border goes on the row just below the tag row.
            Call Globals.excelHelper.ActiveSheetSetRowBorderForHeadings(Globals.templateStructure.WelneNex_TagRow + 1, False)

        Else
            'STATIC
            Globals.excelHelper.ActiveSheetRowBackgroundColour(1, 40)
            ' Static layout: rows 1 and 2 are coloured and grouped around the filter line.
            Call Globals.excelHelper.ActiveSheetRowBackgroundColour(2, 40)
            Globals.templateStructure.filterDefinitions.WriteFilterLine(False, False)

            Call Globals.excelHelper.ActiveSheetRowGroup(1, 2, True)

            ' WelneNexCol is normally 1 here, putting these notes in rows 4 and 5.
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(WelneNexCol + 3, 2, "Your data starts from this row...")
            Call Globals.excelHelper.ActiveSheetSetCellTextRef(WelneNexCol + 4, 3, "Tip:Add addition data using the tag to the right -->")

            Dim ColumnComment As String = "Double click on this line to sort Column"

            ' The sort hint is attached as a cell comment on A3.
            Call Globals.excelHelper.ActiveSheetSetCellCommentRef(3, 1, ColumnComment, False)

            Call Globals.excelHelper.ActiveSheetSetRowBorderForHeadings(3, True)
        End If

        ' The tags window is shown only when moreThanOneLoaded is False.
        If Not Globals.settings.moreThanOneLoaded Then
            Call Globals.windowManager.showTagsWindows(False, False)
        End If

        Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.loadAfterCreatingNewTemplateAutomatically)
        Call Globals.windowManager.SetIsWELNENEXsheet()

        ' Events are re-enabled before widths and selection change, so those actions raise events
        ' normally.
        Globals.SetInhibitEvent(False)

        Dim Fld As String
        Dim HidF As String
        Dim Lookat As String

        If GoTo2Width <> "" Then
            Fld = ""
            HidF = ""
            ' A trailing comma is appended to the list. Each pass reads a column letter, then a
            ' width; for "D,30,F,10,G,10" it sets D to 30, F to 10 and G to 10, and it stops once
            ' the column read comes back empty.
            Lookat = GoTo2Width & ","
            Fld = Globals.Tools.Text.ExtractCode(Lookat, True, ",")
            HidF = Globals.Tools.Text.ExtractCode(Lookat, True, ",")

            While Fld <> ""
                Call Globals.excelHelper.ActiveSheetColSetWidth(Fld, Globals.ConvertStringToDouble(HidF))
                Fld = Globals.Tools.Text.ExtractCode(Lookat, True, ",")
                HidF = Globals.Tools.Text.ExtractCode(Lookat, True, ",")
            End While
        End If

        Globals.SetInhibitEvent(False)

        ' Moves the cursor to the first header input, such as D4 for journals.
        If TabGoTo <> "" Then
            Globals.excelHelper.ActiveSheetSelectCellRange(TabGoTo)
        End If

        Dim frmEnd As New frmNoTagsInCellA1end

        With frmEnd
            .Label1.Text = "Tip 1 : Use the [Tags] button, on the toolbar, to add tags in row " & WelneNexCol & " to allocate the " & Globals.settings.AccountsAppName & " data to excel column."
            .Label2.Text = "Tip 2 : Use the help button, on the toolbar, which will list various web pages giving help, including training videos, relating to the type of data you have selected."

            .Text = "Tips and Training"

            ' This uses the same threshold pattern as above: a transaction template whose tag row
            ' is under 20 also gets the static video button and help tag.
            If WelneNexCol < 20 Then
                .Button1.Text = "Show training video on importing static data"
                .HelpTag = "TrainingVideo:Static"
            Else
                .Button1.Text = "Show training video on importing transactional data"
                .HelpTag = "TrainingVideo:Trans"
            End If

            ' The dialog is modal, so MakeNewSheet does not return until the user closes it.
            .ShowDialog()
        End With

        frmEnd.Dispose()
        frmEnd = Nothing

    End Sub

End Class
