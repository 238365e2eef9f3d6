Public Class frmTagsWindow
    ''' <summary>
    ''' Set around the ClearSelected calls in insertTags, so the SelectedIndexChanged handlers
    ''' return early instead of overwriting LastNo and the description labels while the selections
    ''' are being cleared.
    ''' </summary>
    Dim inhibitSelectedEvent As Boolean = False
    ''' <summary>
    ''' Number of the list (1, 2 or 3) that last raised a selection change. The Insert Tags button
    ''' passes it to insertTags. It starts at 0, which matches no list.
    ''' </summary>
    Dim LastNo As Long = 0
    ''' <summary>
    ''' Non-empty only for transaction templates. insertTags compares it with "" when it inserts
    ''' from list 2.
    ''' </summary>
    Dim DontAllowTab3InLines As String
    ''' <summary>
    ''' Passed to DesignWindowLookupComment on each selection change. ClickOnExtraHelp later appends
    ''' it to settings.webSiteBaseURL.
    ''' </summary>
    Dim LastExtraInforLink As String = ""
    ''' <summary>
    ''' True while UpdateCellProperties fills in the option controls. Their CheckedChanged handlers
    ''' then return at once, so values that are only being displayed are not written back into the
    ''' sheet.
    ''' </summary>
    Dim inhibitOptionEvents As Boolean = False

    ''' <summary>
    ''' Refills the three tag lists from the tag definitions with no search filter. It then shows
    ''' only the optional tabs whose lists came back non-empty.
    ''' </summary>
    Sub populateWithTags()
        ' Both optional pages are removed first, so the Adds below can never duplicate a page and
        ' always append in the same order.
        TabControl1.TabPages.Remove(TabPage3)
        TabControl1.TabPages.Remove(TabPage2)


        ' Holding Ctrl on any call forces the shared Ctrl latch on. Otherwise only the first call
        ' samples the key, and tagWindowgotctrlIsDown stops later calls from changing the value.
        ' Nothing in this form turns the latch back off.
        If My.Computer.Keyboard.CtrlKeyDown Then
            tagWindowCtrlIsDown = True ' stop single pass of control key down flag 
            tagWindowgotctrlIsDown = True
        End If
        ' dont allow recall from the "control key down
        If tagWindowgotctrlIsDown = False Then
            tagWindowCtrlIsDown = My.Computer.Keyboard.CtrlKeyDown
            tagWindowgotctrlIsDown = True
        End If


        ' The same latch goes to DesignWindowLookupComment and GetOptionsTxt. In
        ' UpdateCellProperties it also adds the SQL and Dev lines to the panel.
        templateStructure.tagDefinitions.DesignWindowPopulateList(tagWindowCtrlIsDown, ListBox1, ListBox2, ListBox3, "")
        txtLine1.Text = ""
        txtLine2e.Text = "Select a tag from list above, double click to add WelneNex Tag into current column."

        ' The captions are crossed: TabPage2 gets Tab3 and TabPage3 gets Tab2. TabPage3 is added
        ' back before TabPage2, so the tab strip still reads Tab1, Tab2, Tab3 from left to right.
        TabPage1.Text = templateStructure.Tab1
        TabPage2.Text = templateStructure.Tab3
        TabPage3.Text = templateStructure.Tab2

        DontAllowTab3InLines = ""
        If templateStructControl.IsTransactionTemplate() Then
            DontAllowTab3InLines = "These Tags should be placed in the Header of the transaction."

        End If
        ' A list with no items leaves its page removed. For example, if ListBox3 is empty and
        ' ListBox2 has items, only the first page and the page captioned Tab3 are shown.
        If ListBox3.Items.Count > 0 Then
            TabControl1.TabPages.Add(TabPage3)
        End If
        If ListBox2.Items.Count > 0 Then
            TabControl1.TabPages.Add(TabPage2)
        End If
    End Sub

    ''' <summary>
    ''' The close is cancelled and the form is only hidden. The same instance, with its lists and
    ''' latched Ctrl state, is reused when it is shown again, and windowManager is told it is no
    ''' longer visible.
    ''' </summary>
    Private Sub frmTagsWindow_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Visible = False
        e.Cancel = True
        windowManager.frmTagsWindowsIsVisible = False
    End Sub

    ''' <summary>
    ''' A double-click inserts every selected item of the list, not just the clicked one, because
    ''' insertTags walks SelectedItems.
    ''' </summary>
    Private Sub ListBox1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick
        insertTags(1)
    End Sub
    ''' <summary>
    ''' Records list 1 as the source for the Insert Tags button and shows the selected tag's
    ''' description in the labels under the lists.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If inhibitSelectedEvent = True Then Exit Sub
        LastNo = 1
        templateStructure.tagDefinitions.DesignWindowLookupComment(tagWindowCtrlIsDown, ListBox1, txtLine1, txtLine2e, txtExtraInfo, LastExtraInforLink)
    End Sub

    Private Sub ListBox2_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListBox2.MouseDoubleClick
        insertTags(2)
    End Sub


    ''' <summary>
    ''' Same as list 1, recording list 2 as the source for the Insert Tags button.
    ''' </summary>
    Private Sub ListBox2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
        If inhibitSelectedEvent = True Then Exit Sub
        LastNo = 2
        templateStructure.tagDefinitions.DesignWindowLookupComment(tagWindowCtrlIsDown, ListBox2, txtLine1, txtLine2e, txtExtraInfo, LastExtraInforLink)

    End Sub
    Private Sub ListBox3_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListBox3.MouseDoubleClick
        insertTags(3)
    End Sub

    ''' <summary>
    ''' Same as list 1, recording list 3 as the source for the Insert Tags button.
    ''' </summary>
    Private Sub ListBox3_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBox3.SelectedIndexChanged
        If inhibitSelectedEvent = True Then Exit Sub
        LastNo = 3
        templateStructure.tagDefinitions.DesignWindowLookupComment(tagWindowCtrlIsDown, ListBox3, txtLine1, txtLine2e, txtExtraInfo, LastExtraInforLink)
    End Sub
    ''' <summary>
    ''' Builds two comma-terminated strings from the chosen list's selection. The raw item texts go
    ''' to DesignWindowInsertTagsSelected. The trimmed codes from ExtractCode are used only for the
    ''' header-tag test. Any exception is shown in a message box, and the property panel is
    ''' refreshed afterward in either case.
    ''' </summary>
    Sub insertTags(ListNo As Long)
        Try
            Dim AllTagsListFormatted As String = ""
            Dim allTagsList As String = ""
            If ListNo = 1 Then
                For Each item As String In ListBox1.SelectedItems
                    Dim temp As String = item.ToString
                    Dim UserTxt As String = Tools.Text.ExtractCode(temp, True, "|")
                    AllTagsListFormatted = AllTagsListFormatted & temp & ","
                    allTagsList = allTagsList & Trim(UserTxt) & ","
                Next
            End If
            If ListNo = 2 Then
                If DontAllowTab3InLines <> "" Then
                    Dim pretransRow As Long = 0
                    Dim pretransCol As Long = 0
                    excelHelper.ActiveGetCellAddressRef(pretransRow, pretransCol)
                End If
                For Each item As String In ListBox2.SelectedItems
                    Dim temp As String = item.ToString
                    Dim UserTxt As String = Tools.Text.ExtractCode(temp, True, "|")
                    AllTagsListFormatted = AllTagsListFormatted & temp & ","
                    allTagsList = allTagsList & Trim(UserTxt) & ","
                Next
            End If
            If ListNo = 3 Then
                For Each item As String In ListBox3.SelectedItems
                    Dim temp As String = item.ToString
                    Dim UserTxt As String = Tools.Text.ExtractCode(temp, True, "|")
                    AllTagsListFormatted = AllTagsListFormatted & temp & ","
                    allTagsList = allTagsList & Trim(UserTxt) & ","
                Next
            End If
            ' Clearing the selections fires SelectedIndexChanged on each list. The flag makes
            ' those handlers return early, so LastNo and the labels keep their values.
            inhibitSelectedEvent = True
            ListBox1.ClearSelected()
            ListBox2.ClearSelected()
            ListBox3.ClearSelected()
            inhibitSelectedEvent = False

            ' Tip choice: in a transaction template with the cursor above the tag row, the header
            ' tip is shown only if a TH code was chosen. With the cursor on or below the tag row,
            ' the line tip is shown. Static templates always get the static tip.
            If templateStructControl.IsTransactionTemplate Then
                Dim pretransRow As Long = 0
                Dim pretransCol As Long = 0
                excelHelper.ActiveGetCellAddressRef(pretransRow, pretransCol)
                If pretransRow < templateStructure.WelneNex_TagRow Then
                    ' The leading comma lets the first code match too. For example, "AB,THREF,"
                    ' becomes ",AB,THREF,", and ",TH" is found because one code starts with TH.
                    ' Any code beginning with TH counts.
                    If InStr("," & allTagsList, ",TH") Then
                        Dim msg As New Ztips
                        msg.showTip(Ztips.TipType.Tags_firstTransHeaderTagAdded)
                        msg = Nothing
                    End If
                Else
                    Dim msg As New Ztips
                    msg.showTip(Ztips.TipType.Tags_firstTransLineTagAdded)
                    msg = Nothing
                End If
            Else
                Dim msg As New Ztips
                msg.showTip(Ztips.TipType.Tags_firstStaticLineTagAdded)
                msg = Nothing
            End If
            ' Only when the insert reports True: static templates also rewrite their filter line,
            ' and the sheet design is then flagged as changed.
            If templateStructure.tagDefinitions.DesignWindowInsertTagsSelected(templateStructure.TemplateType_TypeName, AllTagsListFormatted, True, True) Then

                If templateStructControl.IsTransactionTemplate() = False Then
                    templateStructure.filterDefinitions.WriteFilterLine(True, True)
                End If
                templateStructControl.ChgSheetDesignContentsHasChanged()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
        End Try
        ' Runs even after a reported exception, so the panel always reflects the cell that is
        ' active now.
        updateCurrentCellProp()
    End Sub
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs)
        insertTags(LastNo)
    End Sub

    ''' <summary>
    ''' First shows the tip for the template kind. Then it looks up a help page for the type code in
    ''' cell A1, using AHelp.xml in the local tags directory, and falls back to training help if
    ''' none is found.
    ''' </summary>
    Private Sub Button86_Click(sender As System.Object, e As System.EventArgs) Handles Button86.Click
        Dim TypeName As String = UCase(a1SheetSettings.GetTemplateTypeInCellA1)
        Dim msg As New Ztips

        If templateStructControl.IsTransactionTemplate Then
            If TypeName = "SAGE200TRANS" Then
                msg.showTip(Ztips.TipType.Tags_Sage200TransactionIO)
            Else
                msg.showTip(Ztips.TipType.Tags_FirstShownTransaction)
            End If

        Else
            msg.showTip(Ztips.TipType.Tags_FirstShownStatic)
        End If
        ' get the ahelp xml file - new one available as BTR.
        Dim configFileURL1 As String = ""
        Dim configFileHelpfile As String = settings.LocalTagsDirectory & "\AHelp.xml"

        Dim xmlTableName As String = "zzzExportHelp"
        Dim xmlTablePrefx As String = "/dataroot/"
        Dim objectIDX As Long = 0
        Dim XmlDoc As Xml.XmlDocument
        XmlDoc = New Xml.XmlDocument
        ' With no resolver, XmlDocument does not fetch external DTDs or entities while loading the
        ' file.
        XmlDoc.XmlResolver = Nothing
        Try
            XmlDoc.Load(configFileHelpfile)
            Dim nodes As Xml.XmlNodeList
            ' Each /dataroot/zzzExportHelp record pairs a TYPEId with a URL. The match ignores case
            ' because both sides are upper-cased. The loop does not stop at a match, so the last
            ' matching record wins.
            nodes = XmlDoc.DocumentElement.SelectNodes(xmlTablePrefx & xmlTableName)
            Dim DataEntryCode As String = ""
            Dim NewHeaderId As String = ""
            Dim NewNumber As String = ""
            For Each n As Xml.XmlNode In nodes
                Dim NewCode As String = UCase(n.SelectSingleNode("TYPEId").InnerText)
                If NewCode = TypeName Then
                    Dim NewUrl As String = n.SelectSingleNode("URL").InnerText
                    configFileURL1 = NewUrl
                End If
            Next
        Catch ex As Exception
            configFileURL1 = ""
        End Try

        Try
            If configFileURL1 <> "" Then
                ' Any "#" in the stored URL is removed before "#tags" is appended, so the result
                ' has exactly one fragment marker. For example, "page#intro" becomes
                ' "pageintro#tags".
                configFileURL1 = configFileURL1.Replace("#", "")
                Tools.Internet.OpenURLInBrowser(configFileURL1 & "#tags")

            Else
                ' With no matching record, training help is opened instead, keyed by the accounts
                ' app ID plus ":Trans" or ":Static".
                If templateStructControl.IsTransactionTemplate() Then
                    windowManager.DoHelpInSettings("TrainingVideo" & settings.AccountsAppID & ":Trans")
                Else
                    windowManager.DoHelpInSettings("TrainingVideo" & settings.AccountsAppID & ":Static")
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


    Private Sub txtExtraInfo_Click(sender As System.Object, e As System.EventArgs)
        ClickOnExtraHelp()
    End Sub
    ''' <summary>
    ''' Opens the site base URL joined to the link saved from the last list selection. Any failure
    ''' is ignored.
    ''' </summary>
    Sub ClickOnExtraHelp()
        Try

            Tools.Internet.OpenURLInBrowser(settings.webSiteBaseURL & LastExtraInforLink)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The timer disables itself, so each enabling gives exactly one message.timerCall. If the
    ''' inhibit flag was already on at the start, it is left on. Otherwise Finally switches it off,
    ''' even when timerCall throws.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Dim InhibitIsOnAlready As Boolean = False
        Try
            If (IsInhibitEvent() = True) Then
                InhibitIsOnAlready = True
            End If
            Timer1.Enabled = False
            message.timerCall()
        Catch ex As Exception
        Finally
            If InhibitIsOnAlready = False Then
                SetInhibitEvent(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The designer enables this timer with a 10000 ms interval, so tenSecTick runs every ten
    ''' seconds for as long as the form exists, whether it is visible or not.
    ''' </summary>
    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        templateStructControl.tenSecTick()
    End Sub

    ''' <summary>
    ''' One-shot: the timer disables itself, then shows the same template-kind tip that Button86
    ''' chooses from cell A1.
    ''' </summary>
    Private Sub Timer3_Tick(sender As System.Object, e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        Dim TypeName As String = UCase(a1SheetSettings.GetTemplateTypeInCellA1)
        Dim msg As New Ztips
        If templateStructControl.IsTransactionTemplate Then
            If TypeName = "SAGE200TRANS" Then
                msg.showTip(Ztips.TipType.Tags_Sage200TransactionIO)
            Else
                msg.showTip(Ztips.TipType.Tags_FirstShownTransaction)
            End If

        Else
            msg.showTip(Ztips.TipType.Tags_FirstShownStatic)
        End If
        msg = Nothing
    End Sub

    ''' <summary>
    ''' The search runs on every key release, including keys that do not change the text. On Error
    ''' Resume Next ignores any failure.
    ''' </summary>
    Private Sub InpSearch_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles InpSearch.KeyUp
        On Error Resume Next
        Dosearch()
    End Sub
    ''' <summary>
    ''' Empty text restores the full lists, tabs and captions through populateWithTags. Otherwise
    ''' the lists are refilled using the search text, and only the first tab stays, captioned
    ''' "Results".
    ''' </summary>
    Sub Dosearch()
        If InpSearch.Text = "" Then
            populateWithTags()
        Else
            templateStructure.tagDefinitions.DesignWindowPopulateList(tagWindowCtrlIsDown, ListBox1, ListBox2, ListBox3, InpSearch.Text)
            txtLine1.Text = ""
            txtLine2e.Text = "Results of search."
            TabControl1.TabPages.Remove(TabPage3)
            TabControl1.TabPages.Remove(TabPage2)
            TabPage1.Text = "Results"
        End If
    End Sub

    Private Sub InpSearch_TextChanged(sender As System.Object, e As System.EventArgs) Handles InpSearch.TextChanged
        'Searching text is changed on KeyUP
    End Sub

    ''' <summary>
    ''' Clearing InpSearch raises TextChanged, which does nothing, and not KeyUp. Dosearch is
    ''' therefore called directly to restore the full lists.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As System.EventArgs) Handles PictureBox1.Click
        InpSearch.Clear()
        Dosearch()
    End Sub
    ''' <summary>
    ''' Reads the active cell's row and column and refreshes the property panel for them. Errors are
    ''' ignored.
    ''' </summary>
    Public Sub updateCurrentCellProp()
        Try
            Dim onRow As Long = 0
            Dim onCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)
            UpdateCellProperties(onRow, onCol)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the top-left cell of the changed range is used, so a multi-cell change refreshes the
    ''' panel for its first cell.
    ''' </summary>
    Public Sub RefreshMeWhenCellChanges(ByVal Range As Microsoft.Office.Interop.Excel.Range)

        Dim ChangedRow As Object = Range.Cells(1, 1).Row
        Dim ChangedColumn As Long = Range.Cells(1, 1).Column

        UpdateCellProperties(ChangedRow, ChangedColumn)

    End Sub

    ''' <summary>
    ''' Fills the Current Tag Properties page for one cell: an HTML summary of its tag in
    ''' WebBrowser1, plus the option controls that apply to it. The tag is found from the comment's
    ''' first line, and options from the cell's visible text.
    ''' </summary>
    Sub UpdateCellProperties(ByVal r As Long, ByVal c As Long)
        Try
            Dim features As New zTagNameOption
            Dim optionTxt As New zTagNameOption
            Dim msg As String = "<b>No tag</b>"
            Dim ShowingTagData As Boolean = False
            ' Every option control starts hidden. The branches below show only those that apply to
            ' the tag found, so an untagged cell shows just "No tag".
            CheckBoxInCell.Visible = False
            CheckBlank.Visible = False
            CheckSetValue.Visible = False
            TextBoxSetValue.Visible = False
            CheckSetFormula.Visible = False
            ButtonDeleteTag.Visible = False
            ButtonCopyFormula.Visible = False
            LabelSearchTitle.Visible = False
            LabelOnClearTitle.Visible = False
            inhibitOptionEvents = True
            CheckBoxDontTrim.Visible = False
            ButtonSetValue.Visible = False
            ' Rows below the tag row are data rows and are read as the column's tag row. With
            ' WelneNex_TagRow 8, an r of 12 becomes 8.
            If r > templateStructure.WelneNex_TagRow Then
                r = templateStructure.WelneNex_TagRow
            End If
            Dim IsHeaderShown As Boolean = False
            Dim inTagArea As Boolean = False
            If templateStructControl.IsStaticTemplate Then
                IsHeaderShown = False
                LabelOnClearTitle.Text = "On [Clear] button"
            Else
                ' Worked example with tag row 8: r of 6 or less gives the title without a row.
                ' Both r 7 and r 8 give "(row 7)", the header row that these options edit.
                If r < templateStructure.WelneNex_TagRow - 1 Then
                    LabelOnClearTitle.Text = "On [Clear] button: "
                Else
                    LabelOnClearTitle.Text = "On [Clear] button: (row " & templateStructure.WelneNex_TagRow - 1 & ")"
                End If

            End If
            ' A header area exists only when the tag row is below row 5, and this holds for static
            ' templates too. inTagArea is then true for any r above the tag row. With tag row 8, r
            ' 3 shows "Cell:C3" while r 8 shows "Column:C".
            If templateStructure.WelneNex_TagRow > 5 Then
                IsHeaderShown = True
            End If
            If IsHeaderShown = True And r < templateStructure.WelneNex_TagRow Then
                inTagArea = True
            End If

            Dim strCellText As String
            ' Each source string is parsed into its own zTagNameOption. features holds what was
            ' read from the comment line, and optionTxt holds what was read from the cell text.
            strCellText = excelHelper.ActiveSheetGetCellCommentRef(r, c)
            Dim testLine As String = Tools.Text.ExtractLine(strCellText, 1, vbLf)

            Dim TagName As String = features.getTagName(testLine, 0)
            strCellText = excelHelper.ActiveSheetGetCellTextByRef(r, c)
            Dim TagNameWithOption As String = optionTxt.getTagName(strCellText, 0)

            Dim selectedTag As zTag
            selectedTag = templateStructure.tagDefinitions.GetTagByName(TagName, False)

            ' An unknown tag name leaves selectedTag as Nothing, and the panel then shows only "No
            ' tag".
            If IsNothing(selectedTag) = False Then
                With selectedTag
                    msg = "<b>Tag:" & testLine & "</b><br>" & vbCrLf & _
                        "<b>Type</b>:" & .GetDataTypeNameExtendedTxt(True) & vbCrLf

                    If .ProVersion Then
                        ' no longer filter out pro tags
                        msg = msg & " <strong>PRO</strong>" & vbCrLf
                    End If

                    ' base on client selection
                    msg = msg & "<br>"
                    If inTagArea = True Then
                        msg = msg & "<b>Cell</b>:" & excelHelper.FuncGetColumnLetterFromNumber(c) & r & "<br>" & vbCrLf
                    Else
                        msg = msg & "<b>Column</b>:" & excelHelper.FuncGetColumnLetterFromNumber(c) & "<br>" & vbCrLf
                    End If
                    msg = msg & "<b>Desc</b>:<small>" & .Description & "</small><br><b>" & vbCrLf & .GetOptionsTxt(tagWindowCtrlIsDown, True) & "</b><br>" & vbCrLf
                    Dim webSiteCommentTitle As String = ""
                    Dim webSiteCommentLink As String = ""
                    selectedTag.GetWebSiteCommentTxt(webSiteCommentTitle, webSiteCommentLink)
                    If webSiteCommentTitle <> "" Then
                        msg = msg & "<a href='" & webSiteCommentLink & "'>" & webSiteCommentTitle & "</a><br>"
                    End If

                    ' IN tag templates - must duplicate to make it pretty.
                    If .ModuleCode <> "" Then
                        msg = msg & "<strong>" & .getModuleCodeDesc() & "</strong><br>"
                    End If

                    If templateStructControl.IsStaticTemplate Then
                        If selectedTag.EOF Then
                            msg = msg & "<b>EOF:</b><small>If blank cell then end import</small><br>" & vbCrLf
                        End If
                    Else
                        If selectedTag.EOF Then
                            msg = msg & "<b>EOF:</b><small>If 5 blank cells then end import</small><br>" & vbCrLf

                        End If
                    End If
                    If templateStructControl.IsStaticTemplate And .SQLPrimaryKey = True Then
                        If selectedTag.EOF = True Then
                            msg = msg & "<b>Key</b><small>:ID for record</small><br>" & vbCrLf
                        End If
                    End If
                    msg = msg & .GetComversionListToText()
                    ' The SQL name and developer note appear only while the Ctrl latch is on.
                    If tagWindowCtrlIsDown Then
                        msg = msg & "<b>SQL</b>:" & .SQLName & "<br>" & vbCrLf
                        msg = msg & "<b>Dev</b>:<small>" & .DevNote & "</small><br>" & vbCrLf
                    End If
                    CheckBoxInCell.Visible = True
                    CheckBoxDontTrim.Visible = True
                    ButtonDeleteTag.Visible = True
                    CheckBoxDontTrim.Checked = features.doNotTrim

                    CheckBoxDontTrim.Enabled = True
                    ' Don't Trim stays visible but is greyed out for every data type other than
                    ' memo and text.
                    If selectedTag.DataTypeID <> dataType.tMemo And selectedTag.DataTypeID <> dataType.tText Then
                        CheckBoxDontTrim.Enabled = False
                    End If

                    ' A conversion list enables in-cell searching. Without one, the same checkbox
                    ' is relabelled "Lookup Associated Value" when LookupAssociated is set.
                    ' Otherwise it stays disabled and unchecked.
                    If .ConversionList <> "" Then
                        CheckBoxInCell.Enabled = True
                        CheckBoxInCell.Checked = optionTxt.InCellSearchingEnabled
                        msg = msg & "<b>In cell Searching</b>:Type code in cell, or partial code to perform search.  Use [SPACE] + TEXT to search on name/description."
                        LabelSearchTitle.Visible = True
                        CheckBoxInCell.Text = "Allow in-Cell Searching"
                    Else
                        CheckBoxInCell.Enabled = False
                        CheckBoxInCell.Checked = False
                        LabelSearchTitle.Visible = True
                        If selectedTag.LookupAssociated <> "" Then
                            CheckBoxInCell.Enabled = True
                            CheckBoxInCell.Checked = optionTxt.InCellSearchingEnabled
                            msg = msg & "<b>Lookup Associated Value</b> in other columns"
                            LabelSearchTitle.Visible = True
                            CheckBoxInCell.Text = "Lookup Associated Value"
                        End If
                    End If
                    ' Here r equals the tag row, so r - 1 is the header row whose content decides
                    ' the clear behaviour. A formula starting with "=" checks Set to Formula
                    ' first. Otherwise "X" in any case checks Blank, and any other text fills the
                    ' value box. An empty cell leaves all three unchecked.
                    If IsHeaderShown = True And inTagArea = False Then
                        Dim HeaderCellText As String = excelHelper.ActiveSheetGetCellTextByRef(r - 1, c)
                        Dim HeaderCellFormula As String = excelHelper.ActiveSheetGetCellFormulaByRef(r - 1, c)
                        CheckBlank.Visible = True
                        CheckSetValue.Visible = True
                        TextBoxSetValue.Visible = True
                        ButtonSetValue.Visible = True
                        CheckSetFormula.Visible = True
                        ButtonCopyFormula.Visible = True
                        CheckBlank.Enabled = True ' want to be able to turn the blank on and off
                        CheckSetValue.Enabled = True ' want to be able to turn the blank on and off
                        TextBoxSetValue.Enabled = False
                        ButtonSetValue.Enabled = False
                        CheckSetFormula.Enabled = True
                        CheckBlank.Checked = False
                        CheckSetValue.Checked = False
                        TextBoxSetValue.Text = ""
                        CheckSetFormula.Checked = False
                        LabelOnClearTitle.Visible = True

                        If HeaderCellFormula.StartsWith("=") Then
                            CheckSetFormula.Checked = True
                            ButtonCopyFormula.Visible = True
                        Else
                            If UCase(HeaderCellText) = "X" Then
                                CheckBlank.Checked = True

                            Else
                                If HeaderCellText <> "" Then
                                    CheckSetValue.Checked = True
                                    TextBoxSetValue.Text = HeaderCellText ' not formula as it already failed
                                    TextBoxSetValue.Enabled = True
                                    ButtonSetValue.Enabled = True
                                    CheckSetValue.Enabled = True
                                End If

                            End If
                        End If
                    Else
                        ' Reached for cells above the tag row. Blank is shown checked unless the
                        ' parsed don't-clear flag is set.
                        If IsHeaderShown = True Then
                            LabelOnClearTitle.Visible = True


                            CheckBlank.Visible = True
                            If inTagArea = True Then
                                CheckBlank.Checked = Not features.headerCellDontClearEnabled
                            Else
                                CheckBlank.Checked = Not optionTxt.headerCellDontClearEnabled
                            End If
                        Else

                        End If
                    End If
                    ShowingTagData = True


                End With
            End If
            ' Setting DocumentText loads a new document. That raises DocumentCompleted, which
            ' attaches the link handlers again.
            WebBrowser1.DocumentText = settings.htmlStyleSmaller & msg
            If ShowingTagData = True Then
                ButtonDeleteTag.Visible = True
            End If
            optionTxt = Nothing
            features = Nothing
        Catch ex As Exception
        Finally
            inhibitOptionEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Stores the active cell's formula in the header row of the same column. The Checked
    ''' assignments below run with inhibitOptionEvents off, so each one that changes state fires its
    ''' own handler before the copy.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles ButtonCopyFormula.Click
        ' copy current cell to the tag row.
        Try
            CheckBlank.Checked = False
            TextBoxSetValue.Text = ""
            TextBoxSetValue.Enabled = True
            ButtonSetValue.Enabled = True
            CheckSetValue.Checked = False
            CheckSetFormula.Checked = True

            Dim onRow As Long = 0
            Dim onCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)
            If Not templateStructControl.IsStaticTemplate Then
                Dim HeaderCellFormula As String = excelHelper.ActiveSheetGetCellFormulaByRef(onRow, onCol)

                If HeaderCellFormula.StartsWith("=") Then
                    ' With tag row 8 and the cursor on C12 holding a formula, the formula is
                    ' copied into C7. Static templates do nothing here.
                    excelHelper.ActiveSheetCopyFormulaToCell(onRow, onCol, templateStructure.WelneNex_TagRow - 1, onCol)
                Else
                    MsgBox("Please define a formula To row " & excelHelper.FuncGetColumnLetterFromNumber(onCol) & onRow & " To store.", vbInformation, ApplicationName)
                End If
            Else

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the comment and text of the column's tag cell, clamped to the tag row, and then
    ''' reselects the row the user was on.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDeleteTag.Click
        Try
            Dim onRow As Long = 0
            Dim onCol As Long = 0
            Dim pretransRow As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)
            pretransRow = onRow
            If onRow > templateStructure.WelneNex_TagRow Then
                onRow = templateStructure.WelneNex_TagRow
            End If

            excelHelper.ActiveSheetClearCellCommentRef(onRow, onCol)
            excelHelper.ActiveSheetSetCellTextRef(onRow, onCol, "")
            excelHelper.ActiveSheetSelectCellRef(pretransRow, onCol)

            ' For a tag placed above the tag row, a left-hand neighbour ending in ":" is treated
            ' as its caption and cleared too. For example, deleting the tag at D3 also blanks
            ' "Date:" in C3.
            If onCol > 1 And templateStructure.WelneNex_TagRow > onRow Then
                Dim tmp As String = ""
                tmp = excelHelper.ActiveSheetGetCellTextByRef(onRow, onCol - 1)
                If tmp.EndsWith(":") Then
                    excelHelper.ActiveSheetSetCellTextRef(onRow, onCol - 1, "")
                End If
            End If
        Catch ex As Exception
        Finally
            updateCurrentCellProp()
        End Try
    End Sub

    ''' <summary>
    ''' Each load of DocumentText makes a fresh document, so every load has to attach the onclick
    ''' handlers again.
    ''' </summary>
    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        For Each link As HtmlElement In WebBrowser1.Document.Links
            link.AttachEventHandler("onclick", AddressOf LinkClicked)
        Next
    End Sub

    ''' <summary>
    ''' The active element is taken to be the clicked link. A relative href in a DocumentText page
    ''' reads back with an "about:" prefix, which is stripped before the guide site address is
    ''' added. Reloading the panel afterward restores its content.
    ''' </summary>
    Private Sub LinkClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim element As HtmlElement = WebBrowser1.Document.ActiveElement

        Dim href As String = element.GetAttribute("href")
        Tools.Internet.OpenURLInBrowser("http://www.tagguide.example/" & href.Replace("about:", ""))
        updateCurrentCellProp()
    End Sub

    ''' <summary>
    ''' Toggles the "^" marker. Only in transaction templates above the tag row is the comment
    ''' changed alone; elsewhere the cell text is changed too. The selection then returns to the
    ''' user's original row.
    ''' </summary>
    Private Sub CheckBoxInCell_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxInCell.CheckedChanged
        Try

            If inhibitOptionEvents = True Then Exit Sub
            Dim onRow As Long = 0
            Dim onCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)
            Dim userRow As Long = onRow
            If onRow > templateStructure.WelneNex_TagRow Then
                onRow = templateStructure.WelneNex_TagRow
            End If

            If templateStructControl.IsStaticTemplate Then
                addRemoveTagProperty(onRow, onCol, "^", CheckBoxInCell.Checked, False)
            Else
                If onRow = templateStructure.WelneNex_TagRow Then
                    addRemoveTagProperty(onRow, onCol, "^", CheckBoxInCell.Checked, False)
                Else
                    addRemoveTagProperty(onRow, onCol, "^", CheckBoxInCell.Checked, True)
                End If

            End If


            excelHelper.ActiveSheetSelectCellRef(userRow, onCol)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds or removes a one-character option marker on a tag cell. The marker goes on the end of
    ''' the cell text unless justComment is set, and always on the comment's first line. Other
    ''' options are left untouched.
    ''' </summary>
    Sub addRemoveTagProperty(ByVal r As Long, ByVal c As Long, ByVal OptionTxt As String, ByVal enableOptions As Boolean, ByVal justComment As Boolean)
        Dim onComment As String = excelHelper.ActiveSheetGetCellCommentRef(r, c)
        Dim testLine As String = Tools.Text.ExtractCode(onComment, True, vbLf)

        Dim ontext As String = excelHelper.ActiveSheetGetCellTextByRef(r, c)

        Dim requestedFeatures As New zTagNameOption

        Dim TagName As String = requestedFeatures.getTagName(testLine, 0)
        Dim selectedTag As zTag
        selectedTag = templateStructure.tagDefinitions.GetTagByName(TagName, False)


        ' Any existing copy of the marker is stripped before it is appended, so it appears once at
        ' most. With cell text "ACC^", enabling "^" gives "ACC^", never "ACC^^", and disabling
        ' gives "ACC".
        If enableOptions = True Then
            If justComment = False Then
                ' dont tack text OntOnOff on the end of texts
                ontext = ontext.Replace(OptionTxt, "")
                excelHelper.ActiveSheetSetCellTextRef(r, c, ontext & OptionTxt)
            End If

            testLine = testLine.Replace(OptionTxt, "")
            ' The first comment line, with any earlier marker removed and the marker appended, is
            ' written ahead of the text now held in onComment.
            onComment = testLine + OptionTxt & vbLf & onComment
            excelHelper.ActiveSheetSetCellCommentRef(r, c, onComment, False)
        Else
            ' remove it.
            If justComment = False Then
                excelHelper.ActiveSheetSetCellTextRef(r, c, ontext.Replace(OptionTxt, ""))
            End If
            Dim tmp As String = testLine.Replace(OptionTxt, "") & vbLf & onComment

            excelHelper.ActiveSheetSetCellCommentRef(r, c, tmp, False)
        End If
        requestedFeatures = Nothing
    End Sub

    ''' <summary>
    ''' Sets whether the header value is blanked on Clear. Static templates write nothing to the
    ''' sheet here.
    ''' </summary>
    Private Sub CheckBlank_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBlank.CheckedChanged
        If inhibitOptionEvents = True Then Exit Sub

        ' These assignments run with inhibitOptionEvents off, so turning off Set to Value or Set
        ' to Formula also fires their handlers.
        CheckSetValue.Checked = False
        TextBoxSetValue.Text = ""
        TextBoxSetValue.Enabled = False
        ButtonSetValue.Enabled = False
        CheckSetFormula.Checked = False

        Try
            Dim onRow As Long = 0
            Dim onCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)
            If onRow > templateStructure.WelneNex_TagRow Then
                onRow = templateStructure.WelneNex_TagRow
            End If

            If templateStructControl.IsStaticTemplate Then


            Else

                ' On the tag row, the header cell one row up gets "X" when Blank is checked. When
                ' it is unchecked, the header cell gets the value box text, which was cleared
                ' above, so the header cell ends up empty. Above the tag row, only the comment
                ' changes: "!" is added when Blank is unchecked and removed when it is checked.
                If onRow = templateStructure.WelneNex_TagRow Then
                    ' header cells
                    If CheckBlank.Checked = True Then
                        excelHelper.ActiveSheetSetCellTextRef(onRow - 1, onCol, "X")
                    Else

                        excelHelper.ActiveSheetSetCellTextRef(onRow - 1, onCol, TextBoxSetValue.Text)

                    End If
                Else

                    addRemoveTagProperty(onRow, onCol, "!", Not CheckBlank.Checked, True)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' The value box is cleared before it is written, so checking Set to Value first empties the
    ''' header cell. The typed value arrives later through TextBoxSetValue_Leave. Nothing is written
    ''' above the tag row or in static templates.
    ''' </summary>
    Private Sub CheckSetValue_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckSetValue.CheckedChanged
        If inhibitOptionEvents = True Then Exit Sub
        CheckBlank.Checked = False
        TextBoxSetValue.Text = ""
        TextBoxSetValue.Enabled = True
        ButtonSetValue.Enabled = True
        CheckSetFormula.Checked = False
        Try
            Dim onRow As Long = 0
            Dim onCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)
            If onRow > templateStructure.WelneNex_TagRow Then
                onRow = templateStructure.WelneNex_TagRow
            End If

            If templateStructControl.IsStaticTemplate Then


            Else

                If onRow = templateStructure.WelneNex_TagRow Then
                    ' header cells
                    excelHelper.ActiveSheetSetCellTextRef(onRow - 1, onCol, TextBoxSetValue.Text)
                Else


                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the box text into the row above the tag row in the active column, whatever row the
    ''' cursor is on, in transaction templates only. Leaving the box commits the value, for example
    ''' by clicking Set, which takes the focus.
    ''' </summary>
    Private Sub TextBoxSetValue_Leave(sender As Object, e As System.EventArgs) Handles TextBoxSetValue.Leave
        If inhibitOptionEvents = True Then Exit Sub
        Try

            Dim onRow As Long = 0
            Dim onCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)

            ' row 1 = row 2 content.

            If Not templateStructControl.IsStaticTemplate Then
                excelHelper.ActiveSheetSetCellTextRef(templateStructure.WelneNex_TagRow - 1, onCol, TextBoxSetValue.Text)


            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only resets the other choices and writes nothing to the sheet. The formula itself is stored
    ''' with Store Current Formula.
    ''' </summary>
    Private Sub CheckSetFormula_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckSetFormula.CheckedChanged
        If inhibitOptionEvents = True Then Exit Sub

        CheckBlank.Checked = False
        CheckSetValue.Checked = False
        TextBoxSetValue.Text = ""
        TextBoxSetValue.Enabled = True
        ButtonSetValue.Enabled = True


    End Sub

    ''' <summary>
    ''' Toggles the "'" marker for Don't Trim, following the same comment-only rule as the in-cell
    ''' option.
    ''' </summary>
    Private Sub CheckBoxDontTrim_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxDontTrim.CheckedChanged
        Try

            If inhibitOptionEvents = True Then Exit Sub
            Dim onRow As Long = 0
            Dim onCol As Long = 0
            excelHelper.ActiveGetCellAddressRef(onRow, onCol)
            Dim UserRow As Long = onRow
            If onRow > templateStructure.WelneNex_TagRow Then
                onRow = templateStructure.WelneNex_TagRow
            End If

            If templateStructControl.IsStaticTemplate Then
                addRemoveTagProperty(onRow, onCol, "'", CheckBoxDontTrim.Checked, False)
            Else
                If onRow = templateStructure.WelneNex_TagRow Then
                    addRemoveTagProperty(onRow, onCol, "'", CheckBoxDontTrim.Checked, False)
                Else
                    addRemoveTagProperty(onRow, onCol, "'", CheckBoxDontTrim.Checked, True)
                End If

            End If


            excelHelper.ActiveSheetSelectCellRef(UserRow, onCol)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the help for tag properties.
    ''' </summary>
    Private Sub Button2_Click_1(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        windowManager.DoHelpInSettings("TrainingVideo:TagProp")
    End Sub

    ''' <summary>
    ''' Inserts from the list recorded in LastNo. While LastNo is still 0, no list branch runs and
    ''' an empty tag string is passed on.
    ''' </summary>
    Private Sub Button3_Click_1(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        insertTags(LastNo)
    End Sub

    Private Sub frmTagsWindow_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Hides the form without disposing it, keeping the instance for reuse, as the cancelled close
    ''' does.
    ''' </summary>
    Private Sub Button1_Click_1(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        'hide me
        Me.Hide()

    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs)
        'hide me
        Me.Hide()
    End Sub
End Class
