Imports System
Imports System.IO
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Windows.Forms
''' <summary>
''' Shows, for each company, how many records of each cached type are held and how old each type is,
''' and lets the user change refresh intervals, force a refresh, copy records and wipe the cache
''' folder. Load fills the company list, and the resulting selection triggers LoadCacheDetails; that
''' method and the timer-driven updateCacheDetails both walk the stored cache-settings objects and
''' hand each one to UpdateDate, which fills the count and age labels and enables the matching Copy
''' button. The LoadingCombo flag must be raised whenever combos are filled in code, so their
''' SelectedIndexChanged handlers don't save those values back as if the user had changed them.
''' Refresh Selected works through the checked types in a fixed order, re-reading each one and
''' rewriting its cache before showing the new count.
''' </summary>
Public Class frmCacheSettings
    ''' <summary>
    ''' Guard flag: True while combos or labels are being filled in code, so the change handlers
    ''' return without saving settings.
    ''' </summary>
    Dim LoadingCombo As Boolean = False
    ''' <summary>
    ''' Owns the global cache settings, the open company database and the API usage text; it must be
    ''' set before the form loads, because Load and nearly every handler use it directly.
    ''' </summary>
    Public xeroOnLine As xeroOnLineClass
    ''' <summary>
    ''' Company database whose record counts and last-read times UpdateDate reads; the refresh and
    ''' copy handlers use xeroOnLine.curDB instead.
    ''' </summary>
    Public curDB As xeroCompanyClass
    ''' <summary>
    ''' Set by the Debug Cache menu item and copied onto the connection for the length of one
    ''' Refresh Selected run.
    ''' </summary>
    Dim LogCacheDirectory As Boolean = False

    ''' <summary>
    ''' Every selection change, including those made in code by LoadCompanyList, reloads the labels
    ''' for the newly chosen company.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxCompanies.SelectedIndexChanged
        LoadCacheDetails()
    End Sub

    Private Sub frmCacheSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A failing statement below is skipped and the next one runs, so a missing settings file
        ' or combo key leaves that control at its designer default instead of stopping the load.
        On Error Resume Next

        ' DropDownList blocks typed text, so the combo text is always one of the listed entries
        ' that getSelectedOLEcode parses.
        ComboBoxCompanies.DropDownStyle = ComboBoxStyle.DropDownList
        LoadCompanyList()
        LoadCacheDetails()
        ' The global settings, loaded with an empty company code, hold the refresh interval for
        ' each record type and the product refresh mode.
        With xeroOnLine.cacheSettingsALL
            .loadIfNeedBe("")
            ' Raised before the combos are filled so their SelectedIndexChanged handlers don't
            ' save the loaded values straight back.
            LoadingCombo = True
            itemRefreshModeComboBox.Items.Clear()
            itemRefreshModeComboBox.Items.Add("No Qty - Refresh Product changes - Qty not shown FASTER")
            itemRefreshModeComboBox.Items.Add("Qty - Refresh whole Product list - to show Qty during searching SLOWER")
            ' Each call pairs a settings key with its combo; 15 * 60 = 900 seconds is passed as
            ' the default interval for every type.
            .loadComboBox(accUpdateCombo, "Accounts", 15 * 60)
            .loadComboBox(contUpdateCombo, "Contacts", 15 * 60)
            .loadComboBox(CurUpdateCombo, "Currencies", 15 * 60)
            .loadComboBox(itemUpdateCombo, "Items", 15 * 60)
            .loadComboBox(taxUpdateCombo, "TaxRates", 15 * 60)
            .loadComboBox(catUpdateCombo, "TrackingCategories", 15 * 60)
            .loadComboBox(grpUpdateCombo, "ContactGroups", 15 * 60)
            .loadComboBox(docUpdateCombo, "BrandingThemes", 15 * 60)
            ' A stored mode of 1 selects the full-list-with-quantities entry; any other value
            ' selects the faster changes-only entry.
            If .settings.productRefreshMode_Qty = 1 Then
                itemRefreshModeComboBox.Text = "Qty - Refresh whole Product list - to show Qty during searching SLOWER"
            Else
                itemRefreshModeComboBox.Text = "No Qty - Refresh Product changes - Qty not shown FASTER"
            End If
            LoadingCombo = False
        End With
        LabelAPICallLeft.Text = xeroOnLine.getAPIusageDetails("CACHCE_WINDOW")
        On Error Resume Next
        ' Shows the details through the open company's cache settings, creating them if they are
        ' missing.
        updateCacheDetails()

        DisplayGLwarning()
    End Sub

    ''' <summary>
    ''' Fills the company combo from a comma-separated list of code=name entries and selects the
    ''' current company, or the first entry when the current one is not found.
    ''' </summary>
    Sub LoadCompanyList()

        ComboBoxCompanies.Items.Clear()
        Try
            ' Asks the connection to build its company list for the current company before the
            ' display string is read.
            xeroOnLine.GetCompanyList(False, globals.current_OLECode)
            Dim a = xeroOnLine.GetCompanyCommaListToDisplay()
            ' RemoveEmptyEntries skips blanks such as a trailing comma, so companyCode counts only
            ' entries that are really added and stays equal to each item's index.
            Dim sList = a.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            Dim companyCode As Long = -1
            Dim curCode As Long = -1

            For Each s In sList
                ' Starts at -1 and is incremented before each add, so the first entry gets index
                ' 0.
                companyCode += 1
                s = Trim(s)
                ' For example, "ABC=Demo Ltd" is shown as "ABC - Demo Ltd".
                ComboBoxCompanies.Items.Add(s.Replace("=", " - "))
                ' Matching the code followed by "=" stops a code such as "12" from matching the
                ' entry "123=...".
                If s.StartsWith(globals.current_OLECode & "=") Then
                    curCode = companyCode
                End If
            Next
            If curCode > -1 Then
                ' Setting SelectedIndex raises SelectedIndexChanged, which runs LoadCacheDetails
                ' for that company.
                ComboBoxCompanies.SelectedIndex = curCode
            Else
                If ComboBoxCompanies.Items.Count > 0 Then
                    ComboBoxCompanies.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            ' On error the combo may be left empty, and getSelectedOLEcode then returns "".
            MsgBox("Error LoadCompanyList:" + ex.Message + " in " + cacheFolder)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the company code of the selected entry, or "" when nothing is selected; the
    ''' displayed "code - name" text is passed to Tools.Text.ExtractCode with a space separator.
    ''' </summary>
    Function getSelectedOLEcode() As String
        If ComboBoxCompanies.SelectedIndex = -1 Then
            Return ""
        End If
        getSelectedOLEcode = Tools.Text.ExtractCode(ComboBoxCompanies.Items(ComboBoxCompanies.SelectedIndex), False, " ")
    End Function

    Private Sub ClearAllCachedDataToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearAllCachedDataToolStripMenuItem.Click
        ' Only a Yes answer deletes anything; No leaves the files and the display untouched.
        If MsgBox("Delete all cached data for selected company.  Are you sure?", vbYesNo + vbQuestion, ApplicationName) = vbYes Then
            Try
                With My.Computer.FileSystem
                    Dim di As New IO.DirectoryInfo(cacheFolder)
                    Dim aryFi As IO.FileInfo() = di.GetFiles("*.*")
                    Dim fi As IO.FileInfo

                    ' Deletes every file in the cache folder except those whose names start with
                    ' "A_"; subfolders are not touched, because GetFiles lists only top-level
                    ' files.
                    For Each fi In aryFi
                        If Not fi.Name.StartsWith("A_") Then
                            My.Computer.FileSystem.DeleteFile(fi.FullName)
                        End If
                    Next fi
                End With
                Me.Text = "Cached Data for : " & ComboBoxCompanies.Text
                ' The in-memory caches are reset as well, so they are cleared along with the files
                ' on disk.
                xeroOnLine.ResetAllCaches()
            Catch ex As Exception
                MsgBox("Error ClearAllCachedDataToolStripMenu:" + ex.Message + " in " + cacheFolder)
            End Try
            DisplayGLwarning("You may need to restart Excel to reset your memory.")
            ' DoEvents lets the form repaint before the labels are reloaded.
            Application.DoEvents()
            LoadCacheDetails()
        End If
    End Sub

    ''' <summary>
    ''' Refills the count and age labels from the selected company's stored cache settings. With
    ''' duringArefresh False, the labels are blanked and the Copy buttons disabled first, so a type
    ''' with no stored entry shows empty. During a refresh they are kept, so counts already shown
    ''' stay visible.
    ''' </summary>
    Sub LoadCacheDetails(Optional ByVal duringArefresh As Boolean = False)
        If Not duringArefresh Then
            clearData()
        End If
        Try
            Dim olecode = getSelectedOLEcode()
            ' The already-open company reuses its loaded cache settings; any other company gets a
            ' new settings object read for its own code.
            If olecode = current_OLECode And Not IsNothing(xeroOnLine.curDB.cacheSettings) Then
                With xeroOnLine.curDB.cacheSettings
                    .loadIfNeedBe(getSelectedOLEcode())
                    If Not IsNothing(.settings.objs) Then
                        For Each ob In .settings.objs
                            ' Each stored entry supplies the last write time, the type key and the
                            ' record count saved with it.
                            UpdateDate(ob.LastUpdated, ob.ObjectName, ob.count)
                        Next
                    End If
                End With

            Else
                Dim a As New cacheSettingsCompanyClass(olecode)
                With a
                    .loadIfNeedBe(olecode)
                    If Not IsNothing(.settings.objs) Then
                        For Each ob In .settings.objs
                            UpdateDate(ob.LastUpdated, ob.ObjectName, ob.count)
                        Next
                    End If
                End With

            End If
            ' The title is set even when no entries were found, so after a successful load it
            ' always names the selected company.
            Me.Text = "Cached Data for :  " & ComboBoxCompanies.Text

        Catch ex As Exception
            MsgBox("Error LoadCacheDetails:" + ex.Message + " in " + cacheFolder + " " + getSelectedOLEcode())
        End Try
        Application.DoEvents()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Hide keeps the form instance and its state, so the caller can show it again; Timer1
        ' keeps ticking while the form is hidden.
        Me.Hide()
    End Sub

    Private Sub DisplayGLwarning(Optional ByVal txt As String = "")
        ' The warning text depends on the displayAccountWarning flag in the global settings, with
        ' any txt passed appended; an empty string hides the message.
        If xeroOnLine.cacheSettingsALL.settings.displayAccountWarning Then
            LabelAccountWarning.Text = "Some of your GL Accounts have no account numbers assigned to them in Xero.  WelneNex automatically assigns the number based on the Xero ID. e.g '43470d'"
        Else
            LabelAccountWarning.Text = ""
        End If
        If txt <> "" Then LabelAccountWarning.Text = Trim(LabelAccountWarning.Text & " " & txt)
    End Sub

    ''' <summary>
    ''' Refreshes each checked record type in a fixed order: accounts, contacts, currencies,
    ''' products, tax rates, tracking categories, contact groups, then document themes.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRefreshAll.Click
        ' Switches the connection to the selected company first, because every step below works on
        ' xeroOnLine.curDB and writes using current_OLECode.
        xeroOnLine.ChangeOrOpenCompany(getSelectedOLEcode())
        ' Logging applies only to this run; the connection flag is set back to False at the end of
        ' the method.
        xeroOnLine.xeroConnection.LogCacheDirectory = LogCacheDirectory
        If accCheckBox.Checked Then
            Me.Text = "ReSync:Account"
            ' The True argument requests a forced reload rather than one only when needed;
            ' asyncCacheWrite then writes that type's cache for current_OLECode.
            xeroOnLine.curDB.account.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.account.asyncCacheWrite(current_OLECode)
            ' Reloads the labels without clearing them; the count label is then overwritten with
            ' the count of the records just read into memory.
            LoadCacheDetails(True)
            ' Unchecking raises CheckStateChanged, which enables the button again; only the
            ' Enabled = False after all the types leaves it disabled.
            accCheckBox.Checked = False
            accCount.Text = xeroOnLine.curDB.account.GetCount()
            ' Only the account step re-evaluates the GL warning label.
            DisplayGLwarning()
        End If
        If ContCheckBox.Checked Then
            Me.Text = "ReSync:Contact"
            xeroOnLine.curDB.contact.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.contact.asyncCacheWrite(current_OLECode)
            LoadCacheDetails(True)
            ContCheckBox.Checked = False
            contCount.Text = xeroOnLine.curDB.contact.GetCount()
        End If
        If curCheckBox.Checked Then
            Me.Text = "ReSync:Currency"
            xeroOnLine.curDB.currency.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.currency.asyncCacheWrite(current_OLECode)
            LoadCacheDetails(True)
            curCheckBox.Checked = False
            curCount.Text = xeroOnLine.curDB.currency.GetCount()
        End If
        If itemCheckBox.Checked Then
            Me.Text = "ReSync:Products"
            xeroOnLine.curDB.product.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.product.asyncCacheWrite(current_OLECode)
            LoadCacheDetails(True)
            itemCheckBox.Checked = False
            itemCount.Text = xeroOnLine.curDB.product.GetCount()
        End If
        If taxCheckBox.Checked Then
            Me.Text = "ReSync:Tax"
            xeroOnLine.curDB.tax.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.tax.asyncCacheWrite(current_OLECode)
            LoadCacheDetails(True)
            taxCheckBox.Checked = False
            taxCount.Text = xeroOnLine.curDB.tax.GetCount()
        End If
        If catCheckBox.Checked Then
            Me.Text = "ReSync:Tracking Category"
            xeroOnLine.curDB.trackingCategory.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.trackingCategory.asyncCacheWrite(current_OLECode)
            LoadCacheDetails(True)
            catCheckBox.Checked = False
            catCount.Text = xeroOnLine.curDB.trackingCategory.GetCount()
        End If
        If grpCheckBox.Checked Then
            Me.Text = "ReSync:Contact Groups"
            xeroOnLine.curDB.ContactGroup.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.ContactGroup.asyncCacheWrite(current_OLECode)
            LoadCacheDetails(True)
            grpCheckBox.Checked = False
            grpCount.Text = xeroOnLine.curDB.ContactGroup.GetCount()
        End If
        If docCheckBox.Checked Then
            Me.Text = "ReSync:Document Theme"
            xeroOnLine.curDB.docTheme.LoadRecsIfNeedBe(True)
            xeroOnLine.curDB.docTheme.asyncCacheWrite(current_OLECode)
            LoadCacheDetails(True)
            docCheckBox.Checked = False
            docCount.Text = xeroOnLine.curDB.docTheme.GetCount()
        End If
        ' This must stay after every uncheck above, or the CheckStateChanged handlers would leave
        ' the button enabled.
        ButtonRefreshAll.Enabled = False
        xeroOnLine.xeroConnection.LogCacheDirectory = False
        LogCacheDirectory = False
    End Sub

    ''' <summary>
    ''' Checks all eight types; each check also fires a handler that enables Refresh Selected.
    ''' </summary>
    Private Sub Button3_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        accCheckBox.Checked = True
        ContCheckBox.Checked = True
        curCheckBox.Checked = True
        itemCheckBox.Checked = True
        taxCheckBox.Checked = True
        catCheckBox.Checked = True
        grpCheckBox.Checked = True
        docCheckBox.Checked = True
        ButtonRefreshAll.Enabled = True
    End Sub

    ''' <summary>
    ''' Any check or uncheck, whether by the user or in code, enables Refresh Selected; the button
    ''' is disabled only at the end of a refresh run.
    ''' </summary>
    Private Sub accCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles accCheckBox.CheckStateChanged

        ButtonRefreshAll.Enabled = True
    End Sub

    Private Sub ContCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True
    End Sub

    Private Sub curCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles curCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True
    End Sub

    Private Sub itemCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True
    End Sub

    Private Sub taxCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles taxCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True
    End Sub

    Private Sub catCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles catCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True
    End Sub

    Private Sub grpCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True
    End Sub

    Private Sub docCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles docCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns the age of the later of the two timestamps, formatted by Tools.DateManip.formatMins,
    ''' or "" when that later date is 1 January 1900. Example: object read at 10:00, settings
    ''' written at 10:05, now 10:20 gives d = 10:05, and 900 seconds are passed to formatMins.
    ''' </summary>
    Function getLastTime(ByVal dateFromObject As Date, ByVal dateFromSyncSettings As Date) As String

        Dim d As Date
        If dateFromObject > dateFromSyncSettings Then
            d = dateFromObject
        Else
            d = dateFromSyncSettings
        End If
        If d = DateSerial(1900, 1, 1) Then Return ""
        getLastTime = Tools.DateManip.formatMins(DateDiff(DateInterval.Second, d, Now))

    End Function

    ''' <summary>
    ''' Fills one type's row: the age comes from getLastTime, and the count is the larger of the
    ''' stored count and curDB's live record count. The Copy button is enabled when that count is
    ''' non-zero. Example: stored 40 and live 42 shows 42; stored 40 and live 0 shows 40. A name
    ''' that matches no case changes nothing.
    ''' </summary>
    Private Sub UpdateDate(ByVal fileDate As Date, ByVal name As String, ByVal count As Long)
        Dim objRecordCount As Long = 0
        ' Set while the labels are updated and always reset to False at the end, whatever its
        ' value was on entry.
        LoadingCombo = True
        Select Case name
            Case "Accounts"
                accAge.Text = getLastTime(curDB.account.xeroLastReadDateTime, fileDate)
                objRecordCount = curDB.account.GetCount()
                If objRecordCount > count Then count = objRecordCount
                accCount.Text = count
                If count <> 0 Then ButtonAcc.Enabled = True
            Case "Contacts"
                contAge.Text = getLastTime(curDB.contact.xeroLastReadDateTime, fileDate)
                objRecordCount = curDB.contact.GetCount()
                If objRecordCount > count Then count = objRecordCount
                contCount.Text = count
                If count <> 0 Then ButtonCont.Enabled = True
            Case "Currencies"
                CurAge.Text = getLastTime(curDB.currency.xeroLastReadDateTime, fileDate)
                objRecordCount = curDB.currency.GetCount()
                If objRecordCount > count Then count = objRecordCount
                curCount.Text = count
                If count <> 0 Then ButtonCur.Enabled = True
            Case "Items"
                itemAge.Text = getLastTime(curDB.product.xeroLastReadDateTime, fileDate)
                objRecordCount = curDB.product.GetCount()
                If objRecordCount > count Then count = objRecordCount
                itemCount.Text = count
                If count <> 0 Then ButtonItem.Enabled = True
            Case "TaxRates"
                taxAge.Text = getLastTime(curDB.tax.xeroLastReadDateTime, fileDate)
                objRecordCount = curDB.tax.GetCount()
                If objRecordCount > count Then count = objRecordCount
                taxCount.Text = count
                If count <> 0 Then ButtonTax.Enabled = True
            Case "TrackingCategories"
                catAge.Text = getLastTime(curDB.trackingCategory.xeroLastReadDateTime, fileDate)
                objRecordCount = curDB.trackingCategory.GetCount()
                If objRecordCount > count Then count = objRecordCount
                catCount.Text = count
                If count <> 0 Then ButtonTrackCat.Enabled = True
            Case "ContactGroups"
                grpAge.Text = getLastTime(curDB.ContactGroup.xeroLastReadDateTime, fileDate)

                objRecordCount = curDB.ContactGroup.GetCount()
                If objRecordCount > count Then count = objRecordCount
                grpCount.Text = count
                If count <> 0 Then ButtonTrackgrp.Enabled = True
            Case "BrandingThemes"
                docAge.Text = getLastTime(curDB.docTheme.xeroLastReadDateTime, fileDate)
                objRecordCount = curDB.docTheme.GetCount()
                If objRecordCount > count Then count = objRecordCount
                docCount.Text = count
                If count <> 0 Then Buttondoc.Enabled = True
        End Select
        LoadingCombo = False
    End Sub

    ''' <summary>
    ''' Refreshes the labels through the open company's cache settings, creating them for the
    ''' selected code when they are absent. Labels are not cleared first, so values and enabled Copy
    ''' buttons persist between timer ticks. Every exception is swallowed, so a failing tick stays
    ''' silent.
    ''' </summary>
    Sub updateCacheDetails()
        Try
            Dim olecode = getSelectedOLEcode()
            If olecode <> current_OLECode Then Exit Try
            If IsNothing(xeroOnLine.curDB.cacheSettings) Then
                xeroOnLine.curDB.cacheSettings = New cacheSettingsCompanyClass(olecode)
            End If
            xeroOnLine.curDB.cacheSettings.loadIfNeedBe(olecode)

            ' A new settings object may have no objs list; in that case only the title changes.
            If Not IsNothing(xeroOnLine.curDB.cacheSettings.settings.objs) Then
                For Each ob In xeroOnLine.curDB.cacheSettings.settings.objs
                    UpdateDate(ob.LastUpdated, ob.ObjectName, ob.count)
                Next
            End If
            Me.Text = "Cached Data for : " & ComboBoxCompanies.Text
        Catch ex As Exception
        End Try
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Saves the newly chosen interval under its key, unless LoadingCombo shows the change came
    ''' from code.
    ''' </summary>
    Private Sub accUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles accUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("Accounts", accUpdateCombo)
    End Sub

    Private Sub contUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles contUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("Contacts", contUpdateCombo)
    End Sub

    Private Sub CurUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("Currencies", CurUpdateCombo)
    End Sub

    Private Sub itemUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("Items", itemUpdateCombo)
    End Sub



    Private Sub taxUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles taxUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("TaxRates", taxUpdateCombo)
    End Sub

    Private Sub catUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles catUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("TrackingCategories", catUpdateCombo)
    End Sub

    Private Sub grpUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("ContactGroups", grpUpdateCombo)
    End Sub

    Private Sub docUpdateCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles docUpdateCombo.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange("BrandingThemes", docUpdateCombo)
    End Sub

    Private Sub itemRefreshModeComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemRefreshModeComboBox.SelectedIndexChanged
        If LoadingCombo = True Then Exit Sub
        xeroOnLine.cacheSettingsALL.UpdateComboChange_StockRefresh(itemRefreshModeComboBox)
    End Sub

    ''' <summary>
    ''' Blanks every count and age label and disables every Copy button; UpdateDate re-enables only
    ''' the rows it finds with records.
    ''' </summary>
    Sub clearData()
        accAge.Text = ""
        accCount.Text = ""
        contAge.Text = ""
        contCount.Text = ""
        CurAge.Text = ""
        curCount.Text = ""
        itemAge.Text = ""
        itemCount.Text = ""
        taxAge.Text = ""
        taxCount.Text = ""
        catAge.Text = ""
        catCount.Text = ""
        grpAge.Text = ""
        grpCount.Text = ""
        docAge.Text = ""
        docCount.Text = ""

        ButtonAcc.Enabled = False
        ButtonCont.Enabled = False
        ButtonCur.Enabled = False
        ButtonItem.Enabled = False
        ButtonTax.Enabled = False
        ButtonTrackCat.Enabled = False
        ButtonTrackgrp.Enabled = False
        Buttondoc.Enabled = False

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAcc.Click
        ' Val of a blank label is 0, so a row cleared by clearData copies nothing.
        If Val(accCount.Text) > 0 Then
            xeroOnLine.curDB.account.copyToClipBoard()
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCont.Click
        If Val(contCount.Text) > 0 Then
            xeroOnLine.curDB.contact.copyToClipBoard()
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCur.Click
        If Val(curCount.Text) > 0 Then
            xeroOnLine.curDB.currency.copyToClipBoard()
        End If
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem.Click
        If Val(itemCount.Text) > 0 Then
            xeroOnLine.curDB.product.copyToClipBoard()
        End If
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTax.Click
        If Val(taxCount.Text) > 0 Then
            xeroOnLine.curDB.tax.copyToClipBoard()
        End If
    End Sub

    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTrackCat.Click
        If Val(catCount.Text) > 0 Then
            xeroOnLine.curDB.trackingCategory.copyToClipBoard()
        End If
    End Sub

    Private Sub ButtonTrackgrp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTrackgrp.Click
        If Val(grpCount.Text) > 0 Then
            xeroOnLine.curDB.ContactGroup.copyToClipBoard()
        End If
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttondoc.Click
        If Val(docCount.Text) > 0 Then
            xeroOnLine.curDB.docTheme.copyToClipBoard()
        End If
    End Sub

    Private Sub OpenCacheDirectoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenCacheDirectoryToolStripMenuItem.Click
        ' A failure to open the folder is ignored.
        On Error Resume Next
        Tools.file.OpenDocument(cacheFolder)
    End Sub

    Private Sub itemRefreshModeComboBox_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemRefreshModeComboBox.SelectedIndexChanged
    End Sub

    Private Sub LabelAPICallLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelAPICallLeft.Click
    End Sub

    Private Sub Button68_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button68.Click
        ' Opens the help page in the default browser; any failure is ignored.
        Try
            Tools.Internet.OpenURLInBrowser("https://www.vendor.example/Xero/Training/Xero-Connection#Cache")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fires every 10 seconds (Interval 10000, enabled in the designer), so the ages keep counting
    ''' up while the form exists.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        updateCacheDetails()
    End Sub

    Private Sub DebugCacheToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DebugCacheToolStripMenuItem.Click
        Dim m As String = "Next time the cache is refreshed the Xero data will be logged to the Cache folder." + Environment.NewLine + Environment.NewLine +
                            "Proceed?"
        ' Button2 is the default, so pressing Enter declines.
        If MessageBox.Show(m, "Enable Cache Logging", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            m = "The cache directory will now be opened." + Environment.NewLine + Environment.NewLine +
                "Refresh the Xero data to generate log files in this directory."
            MessageBox.Show(m, "Cache Logging Enabled", MessageBoxButtons.OK, MessageBoxIcon.Information)
            On Error Resume Next
            Tools.file.OpenDocument(cacheFolder)


            ' Only the form's flag is set here. It reaches the connection at the next Refresh
            ' Selected run from this form, which resets it afterwards.
            LogCacheDirectory = True
        End If
    End Sub

End Class
