''' <summary>
''' Lists the template's tags in up to three list boxes, shows the selected tag's description and
''' inserts the selection into the current column. populateWithTags rebuilds the lists and tabs.
''' Each list's selection change records its number in LastNo and fills the description labels. A
''' double-click, or Button3 using LastNo, calls insertTags, which joins the selected items into a
''' comma list, shows a tip and passes the list to the tag definitions. The timers forward a
''' periodic tick and show a one-off tip.
''' </summary>
Public Class frmTaskPainDesign
    Inherits AddinExpress.XL.ADXExcelTaskPane
    ''' <summary>
    ''' Set only while insertTags clears the selections, so the SelectedIndexChanged handlers do not
    ''' overwrite LastNo or the description labels.
    ''' </summary>
    Dim inhibitSelectedEvent As Boolean = False
    ''' <summary>
    ''' The list (1 to 3) whose selection last changed, which Button3 passes to insertTags. While it
    ''' is 0, insertTags collects no items from any list.
    ''' </summary>
    Dim LastNo As Long = 0
    ''' <summary>
    ''' Set in populateWithTags; insertTags reads the active cell address for list 2 when this is
    ''' not empty.
    ''' </summary>
    Dim DontAllowTab3InLines As String
    ''' <summary>
    ''' Passed to the description lookup on each selection change; ClickOnExtraHelp appends it to
    ''' the website base URL.
    ''' </summary>
    Dim LastExtraInforLink As String = ""
    Dim HidesAtStartUp As Boolean = True
    ''' <summary>
    ''' The pane is made invisible on its first show only; later shows leave visibility alone.
    ''' </summary>
    Private Sub frmTaskPainDesign_ADXBeforeTaskPaneShow(ByVal sender As Object, ByVal e As AddinExpress.XL.ADXBeforeTaskPaneShowEventArgs) Handles MyBase.ADXBeforeTaskPaneShow
        If HidesAtStartUp = True Then
            Visible = False
            HidesAtStartUp = False
        End If
    End Sub
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Safe to call repeatedly: tabs 2 and 3 are removed before the lists are refilled and are
    ''' added back only for lists that have items.
    ''' </summary>
    Public Sub populateWithTags()

        'called from page design checked changed procedures and or a row is selected
        TabControl1.TabPages.Remove(TabPage3)
        TabControl1.TabPages.Remove(TabPage2)


        templateStructure.tagDefinitions.DesignWindowPopulateList(False, ListBox1, ListBox2, ListBox3, "")

        txtLine1.Text = ""
        txtLine2e.Text = "Select a tag from list above, double click to add WelneNex Tag into current column."
        TabPage1.Text = templateStructure.Tab1
        TabPage2.Text = templateStructure.Tab3
        TabPage3.Text = templateStructure.Tab2
        DontAllowTab3InLines = ""


        If templateStructControl.IsTransactionTemplate = True Then DontAllowTab3InLines = "These Tags should be placed in the Header of the transaction."
        ' TabPage3 is added before TabPage2, so with both present the tab order is Tab1, then
        ' TabPage3 (labelled Tab2), then TabPage2 (labelled Tab3).
        If ListBox3.Items.Count > 0 Then TabControl1.TabPages.Add(TabPage3)
        If ListBox2.Items.Count > 0 Then TabControl1.TabPages.Add(TabPage2)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Hide()
    End Sub

    Private Sub ListBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick
        insertTags(1)
    End Sub

    ''' <summary>
    ''' Each list's handler follows the same pattern: record the list number for Button3 and show
    ''' the tag's description.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If inhibitSelectedEvent = False Then
            LastNo = 1
            templateStructure.tagDefinitions.DesignWindowLookupComment(False, ListBox1, txtLine1, txtLine2e, txtExtraInfo, LastExtraInforLink)
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        insertTags(LastNo)
    End Sub
    ''' <summary>
    ''' Builds cListText from the raw item texts and cListNameText from their trimmed codes, both
    ''' comma-terminated. For example, selecting items X and Y gives "X,Y,". Any exception is
    ''' shown in a message box, and a failed insert leaves the sheet unmarked.
    ''' </summary>
    Public Sub insertTags(ByVal ListNo As Long)
        Try
            Dim cListText As String = ""
            Dim cListNameText As String = ""
            If ListNo = 1 Then
                Dim itmChecked, itm As String, desc As String
                For Each itm In ListBox1.SelectedItems
                    itmChecked = itm.ToString : desc = Tools.Text.ExtractCode(itmChecked, True, "|")
                    cListText = cListText + itmChecked + ","
                    cListNameText = cListNameText + Trim(desc) + ","
                Next
            End If
            If ListNo = 2 Then
                Dim rowCurent, colCurrent As Long
                If DontAllowTab3InLines <> "" Then excelHelper.ActiveGetCellAddressRef(rowCurent, colCurrent)
                Dim itmChecked, itm As String, desc As String
                For Each itmChecked In ListBox2.SelectedItems
                    itm = itmChecked.ToString : desc = Tools.Text.ExtractCode(itm, True, "|")
                    cListText = cListText + itm + ","
                    cListNameText = cListNameText + Trim(desc) + ","
                Next
            End If

            If ListNo = 3 Then
                Dim itmChecked, itm As String, desc As String
                For Each itmChecked In ListBox3.SelectedItems
                    itm = itmChecked.ToString : desc = Tools.Text.ExtractCode(itm, True, "|")
                    cListText = cListText + itm + ","
                    cListNameText = cListNameText + Trim(desc) + ","
                Next
            End If
            ' The flag stays set while all three lists are cleared; without it each clear would
            ' run the lookup and reset LastNo.
            inhibitSelectedEvent = True
            ListBox1.ClearSelected()
            ListBox2.ClearSelected()
            ListBox3.ClearSelected()
            inhibitSelectedEvent = False

            ' Chooses the tip: a transaction template gets a header tip above WelneNex_TagRow and
            ' a line tip at or below it, and a static template gets the static-line tip.
            If templateStructControl.IsTransactionTemplate = True Then
                Dim activeRow As Long = 0, colNoReturn As Long = 0
                excelHelper.ActiveGetCellAddressRef(activeRow, colNoReturn)

                If activeRow < templateStructure.WelneNex_TagRow Then 'then a header tag is expected
                    Dim cds As Ztips
                    ' A leading comma is prepended so the first name is matched too. For "AB,THX,"
                    ' the search string ",AB,THX," contains ",TH", so the header tip shows.
                    If InStr("," & cListNameText, ",TH") > 0 Then
                        cds = New Ztips
                        cds.showTip(Ztips.TipType.Tags_firstTransHeaderTagAdded) : cds = Nothing
                    End If
                Else
                    Dim cds As Ztips
                    cds = New Ztips
                    cds.showTip(Ztips.TipType.Tags_firstTransLineTagAdded) : cds = Nothing
                End If
            Else
                Dim cds As Ztips = New Ztips
                cds.showTip(Ztips.TipType.Tags_firstStaticLineTagAdded) : cds = Nothing
            End If

            ' Only a True result from the insert leads to the follow-up steps. Static templates
            ' also rewrite the filter line, and then the sheet design is marked as changed.
            If templateStructure.tagDefinitions.DesignWindowInsertTagsSelected(templateStructure.TemplateType_TypeName, cListText, True, True) = True Then
                If templateStructControl.IsTransactionTemplate = False Then templateStructure.filterDefinitions.WriteFilterLine(True, True)
                templateStructControl.ChgSheetDesignContentsHasChanged()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
        End Try
    End Sub

    Private Sub txtLine2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLine2e.Click

    End Sub

    Private Sub ListBox2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox2.DoubleClick
        insertTags(2)
    End Sub

    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
        If inhibitSelectedEvent = False Then
            LastNo = 2
            templateStructure.tagDefinitions.DesignWindowLookupComment(False, ListBox2, txtLine1, txtLine2e, txtExtraInfo, LastExtraInforLink)
        End If
    End Sub
    Private Sub frmTaskPainDesign_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub ListBox3_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox3.DoubleClick
        insertTags(3)
    End Sub

    Private Sub ListBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox3.SelectedIndexChanged
        If inhibitSelectedEvent = False Then
            LastNo = 3
            templateStructure.tagDefinitions.DesignWindowLookupComment(False, ListBox3, txtLine1, txtLine2e, txtExtraInfo, LastExtraInforLink)
        End If
    End Sub

    Private Sub Button86_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button86.Click
        ' Opens the help page for the current template type, found by matching each row's TYPEId
        ' against the current A1 cell value.
        Dim url As String = "" : Dim htm As String = settings.LocalTagsDirectory & "\AHelp.xml"
        Dim dataRoot As String = "zzzExportHelp"
        Dim counter As Long = 0
        Try
            Dim doc As New Xml.XmlDocument
            doc.Load(htm)
            Dim listRows As Xml.XmlNodeList = doc.DocumentElement.SelectNodes("/dataroot/" & dataRoot)
            Dim cHelpID As String = "", cHelpName As String = "", cTopHToC As String = ""
            ' The loop does not stop at a match, so if several rows match, the URL of the last one is
            ' used.
            For Each xnodeRow As Xml.XmlNode In listRows
                Dim xnodeVal As Xml.XmlNode = xnodeRow.SelectSingleNode("TYPEId")
                Dim cHelpIDtest As String = xnodeVal.InnerText
                If cHelpIDtest = templateStructControl.GetCurrentAlCell() Then
                    Dim cURL As String = xnodeRow.SelectSingleNode("URL").InnerText
                    url = cURL
                End If
            Next
            If url <> "" Then
                ' Every '#' is stripped so that the single "#tags" anchor added below is the only
                ' fragment.
                url = url.Replace("#", "")

                Call Tools.Internet.OpenURLInBrowser(url + "#tags")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs every 60000 ms, the interval set in the designer.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        templateStructControl.tenSecTick()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtExtraInfo.Click
        ClickOnExtraHelp()
    End Sub
    ''' <summary>
    ''' Public so it can be called from outside the label click. Browser errors are swallowed.
    ''' </summary>
    Public Sub ClickOnExtraHelp()
        Try
            Call Tools.Internet.OpenURLInBrowser(settings.webSiteBaseURL & LastExtraInforLink)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Disables itself first, so it fires only once per enabling. It then shows the first-shown tip
    ''' that matches the template kind.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        Dim tempType As String = UCase(a1SheetSettings.GetTemplateTypeInCellA1)
        Dim cds As Ztips = New Ztips
        If templateStructControl.IsTransactionTemplate = True Then
            cds.showTip(Ztips.TipType.Tags_FirstShownTransaction)
        Else
            cds.showTip(Ztips.TipType.Tags_FirstShownStatic)
        End If
        cds = Nothing
    End Sub
End Class
