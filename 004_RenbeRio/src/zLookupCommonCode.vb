''' <summary>
''' What the in-cell lookups of every back end share: queueing the cells a lookup fills in (they are
''' written by the PASTE command once Excel has finished the edit) and the pick lists for tags whose
''' conversion list holds the choices.
''' </summary>
Public Class zLookupCommonCode

    ''' <summary>
    ''' Queues value for the tag's column on row. Nothing happens when the tag has no column;
    ''' otherwise somethingMapped is set. With onlyIfBlank a cell that already holds text is kept.
    ''' </summary>
    Public Sub writeAssociatedColumn(ByRef somethingMapped As Boolean, ByVal row As Long, ByVal tagID As Integer, ByVal value As Object, ByVal onlyIfBlank As Boolean)
        Dim col As Long = templateStructure.tagDefinitions.GetTagColumnByID(tagID)
        If col = 0 Then Exit Sub
        If onlyIfBlank AndAlso excelHelper.ActiveSheetGetCellTextByRef(row, col) <> "" Then Exit Sub
        updateCellsAfterLookup.AddCellToWriteTo(row, col, value)
        somethingMapped = True
    End Sub

    ''' <summary>
    ''' Queues value for the header cell mapped to tagID; unmapped tags are ignored.
    ''' </summary>
    Public Sub WriteBackToHeaderTagData(ByVal tagID As Integer, ByVal value As Object)
        Dim r As Long = 0
        Dim c As Long = 0
        transHeaderMappings.GetHeaderCell_RC_ByTagID(tagID, r, c)
        If r > 0 And c > 0 Then updateCellsAfterLookup.AddCellToWriteTo(r, c, value)
    End Sub

    ''' <summary>
    ''' ListOfPairs is "code,name,code,name,". Entries whose code starts with the typed text, or
    ''' whose name contains it, are offered; a single match is taken without asking. The result is
    ''' "code,name" when andReturnCommaName is set, else the code; "" when nothing was chosen.
    ''' A blank or "$" typed text (see settings.ShouldDoAFullNameSearch) lists everything.
    ''' </summary>
    Public Function DisplayList(ByVal ListOfPairs As String, ByVal TypedSoFar As String, ByVal andReturnCommaName As Boolean, ByVal forceDisplayFullList As Boolean) As String
        Dim entries As New List(Of String())
        Do While Replace(ListOfPairs, ",", "") <> ""
            Dim code As String = Trim(Tools.Text.ExtractCode(ListOfPairs, True, ","))
            Dim name As String = Trim(Tools.Text.ExtractCode(ListOfPairs, True, ","))
            If code <> "" Or name <> "" Then entries.Add({code, name})
        Loop
        Dim chosen() As String = ChooseFromList(entries, TypedSoFar, forceDisplayFullList, True)
        If chosen Is Nothing Then Return ""
        If andReturnCommaName And chosen(1) <> "" Then Return chosen(0) & "," & chosen(1)
        Return chosen(0)
    End Function

    ''' <summary>
    ''' The same for a list of single values, "value,value,".
    ''' </summary>
    Public Function DisplaySimpleList(ByVal ListOfValues As String, ByVal TypedSoFar As String) As String
        Dim entries As New List(Of String())
        Do While Replace(ListOfValues, ",", "") <> ""
            Dim value As String = Trim(Tools.Text.ExtractCode(ListOfValues, True, ","))
            If value <> "" Then entries.Add({value, ""})
        Loop
        Dim chosen() As String = ChooseFromList(entries, TypedSoFar, False, False)
        If chosen Is Nothing Then Return ""
        Return chosen(0)
    End Function

    Private Function ChooseFromList(entries As List(Of String()), TypedSoFar As String, forceDisplayFullList As Boolean, twoCols As Boolean) As String()
        Dim searchOnName As Boolean = False
        settings.ShouldDoAFullNameSearch(TypedSoFar, forceDisplayFullList, searchOnName)
        Dim typed As String = UCase(Trim(TypedSoFar))
        If typed = "" Then forceDisplayFullList = True

        Dim matches As New List(Of String())
        For Each e As String() In entries
            If forceDisplayFullList OrElse UCase(e(0)).StartsWith(typed) OrElse UCase(e(1)).Contains(typed) Then matches.Add(e)
        Next
        If matches.Count = 0 Then Return Nothing
        If matches.Count = 1 Then Return matches(0)

        ' The list takes the focus from the sheet, so the PASTE that follows selects the user's
        ' cell again.
        Dim r As Long = 0
        Dim c As Long = 0
        excelHelper.ActiveGetCellAddressRef(r, c)
        updateCellsAfterLookup.SetFocusAfterUpdate(r, c)

        Dim frm As New frmDisplayList2Col
        frm.Text = "Select"
        If Not twoCols Then frm.SetColWidth(1, "", 0)
        For Each e As String() In matches
            Dim item As New ListViewItem(e(0))
            item.SubItems.Add(e(1))
            frm.ListViewBox.Items.Add(item)
        Next
        frm.ShowDialog()
        Dim chosen() As String = Nothing
        If frm.retOk Then chosen = {frm.ret_Code, frm.ret_Desc}
        frm.Dispose()
        Return chosen
    End Function

End Class
