Imports System.IO


''' <summary>
''' Shows, per company, how many records of each kind sit in the local cache and how long ago each
''' was refreshed, and lets the user change refresh intervals, force resyncs, copy records and clear
''' the cache. The company combo drives everything: changing it calls LoadCacheDetails, which walks
''' that company's cache settings and passes each object entry to UpdateDate. A ten-second timer
''' repeats the same walk through updateCacheDetails without blanking the rows first. UpdateDate
''' fills the age and count labels and enables Copy buttons, while clearData blanks every row and
''' disables every button. The LoadingCombo flag is shared state that stops the interval combos
''' saving values while the form itself is filling them, and resyncs always open the selected
''' company before reloading each checked kind in a fixed order.
''' </summary>
Public Class frmQboCacheSettings

    ''' <summary>
    ''' True while code is filling the interval combos or the labels; the SelectedIndexChanged
    ''' handlers check it so programmatic changes are not saved as user choices.
    ''' </summary>
    Private LoadingCombo As Boolean = False
    Public qboOnLine As qboOnLineClass
    ''' <summary>
    ''' In-memory company data that UpdateDate reads for record counts and last-read times;
    ''' UpdateDate dereferences it, so it has to be assigned before any refresh runs.
    ''' </summary>
    Public curDB As xeroCompanyClass

    ''' <summary>
    ''' This also fires when LoadCompanyList sets SelectedIndex, so filling the company list already
    ''' loads one set of details.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxCompanies.SelectedIndexChanged
        ' when ComboBoxCompanies select index changes - reset data to that company
        LoadCacheDetails()


    End Sub

    Private Sub frmCacheSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any failing step is skipped and the next one runs, so a broken settings file still
        ' leaves the window usable.
        On Error Resume Next

        ' DropDownList stops free typing, so the combo text always has the code-then-name form
        ' that getSelectedOLEcode splits.
        ComboBoxCompanies.DropDownStyle = ComboBoxStyle.DropDownList
        LoadCompanyList()
        LoadCacheDetails()

        Dim cache As cacheSettingsALLClass = Nothing
        cache = New cacheSettingsALLClass
        cache = xeroOnLine.cacheSettingsALL

        cache.loadIfNeedBe("")

        ' Raised before filling because loadComboBox setting a value fires each combo's
        ' SelectedIndexChanged, which would otherwise call UpdateComboChange and save the value
        ' straight back.
        LoadingCombo = True

        ' The designer's two entries are replaced here, so the text assigned below must match
        ' these strings exactly or no item is selected.
        itemRefreshModeComboBox.Items.Clear()
        itemRefreshModeComboBox.Items.Add("No Qty - Refresh Product changes - Qty not shown FASTER")
        itemRefreshModeComboBox.Items.Add("Qty - Refresh whole Product list - to show Qty during searching SLOWER")

        ' Each call selects the stored interval for one record kind, passing 900 as the third
        ' argument for every kind; the kind names here must match the names the UpdateComboChange
        ' handlers pass.
        cache.loadComboBox(accUpdateCombo, "Accounts", 900)
        cache.loadComboBox(contUpdateCombo, "Contacts", 900)
        cache.loadComboBox(CurUpdateCombo, "Currencies", 900)
        cache.loadComboBox(itemUpdateCombo, "Items", 900)
        cache.loadComboBox(taxUpdateCombo, "TaxRates", 900)
        cache.loadComboBox(catUpdateCombo, "TrackingCategories", 900)
        cache.loadComboBox(grpUpdateCombo, "ContactGroups", 900)
        cache.loadComboBox(docUpdateCombo, "BrandingThemes", 900)

        ' Only a stored value of 1 selects the whole-list mode; 0 or any other value falls back to
        ' the changes-only mode.
        If cache.settings.productRefreshMode_Qty = 1 Then
            itemRefreshModeComboBox.Text = "Qty - Refresh whole Product list - to show Qty during searching SLOWER"
        Else
            itemRefreshModeComboBox.Text = "No Qty - Refresh Product changes - Qty not shown FASTER"
        End If
        LoadingCombo = False

        cache = Nothing


        LabelAPICallLeft.Text = xeroOnLine.getAPIusageDetails("CACHCE_WINDOW")

        On Error Resume Next

        ' Runs the cheaper refresh once now so the window is filled before the first timer tick
        ' ten seconds later.
        updateCacheDetails()

        DisplayGLwarning()

    End Sub

    Public Sub LoadCompanyList()
        ' Cleared first so the running index in the loop equals each entry's position in the
        ' combo.
        ComboBoxCompanies.Items.Clear()
        Try
            ' Refreshes the list of connected companies before the display list is read from it.
            xeroOnLine.GetCompanyList(False, current_OLECode)

            Dim langList As String = xeroOnLine.GetCompanyCommaListToDisplay()
            ' Entries have the form code=name, separated by commas; empty pieces from doubled
            ' commas are dropped and never reach the combo.
            Dim langListArray() As String =
            langList.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)

            Dim index As Long = -1
            Dim SearchIndex As Long = -1

            For Each item As String In langListArray
                index = index + 1
                ' Trimmed before matching so the space after a comma does not stop StartsWith from
                ' finding the current code.
                item = Trim(item)
                ComboBoxCompanies.Items.Add(item.Replace("=", " - "))
                ' Matching on the code plus "=" avoids prefix hits. With current code AB and list
                ' "ABC=Acme, AB=Beta", the combo shows "ABC - Acme" and "AB - Beta", and
                ' SearchIndex ends at 1 rather than 0.
                If item.StartsWith(current_OLECode & "=") Then
                    SearchIndex = index
                End If

            Next

            ' Falls back to the first company when the open one is not listed; with an empty list
            ' nothing is selected and getSelectedOLEcode returns "".
            If SearchIndex > -1 Then

                ComboBoxCompanies.SelectedIndex = SearchIndex
            Else
                If ComboBoxCompanies.Items.Count > 0 Then
                    ComboBoxCompanies.SelectedIndex = 0
                End If
            End If

        Catch error_Renamed As Exception
            MsgBox("Error LoadCompanyList:" & error_Renamed.Message & " in " & cacheFolder)
        End Try
    End Sub

    Public Function getSelectedOLEcode() As String
        If ComboBoxCompanies.SelectedIndex = -1 Then
            Return ""
        End If
        ' LoadCompanyList built each entry as code, " - ", name, so the space delimiter separates
        ' the code from the rest of the text.
        Dim temp As String = CStr(ComboBoxCompanies.Items(ComboBoxCompanies.SelectedIndex))

        Return Tools.Text.ExtractCode(temp, False, " ")


    End Function

    Private Sub ClearAllCachedDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearAllCachedDataToolStripMenuItem.Click
        ' Close all loaded files for data (meta files : remove from memory)
        ' Delete cache file (*.cache.xml) and meta  (.meta)
        Dim text As String
        ' Asks first because the files are deleted outright; only the selected company's files are
        ' affected.
        text = "Delete all cached data for selected company.  Are you sure?"
        If MsgBox(text, MsgBoxStyle.YesNo + MsgBoxStyle.Question, ApplicationName) = vbYes Then

            Try

                Dim coCode As String = getSelectedOLEcode()
                With My.Computer.FileSystem
                    Dim cacheDir As New DirectoryInfo(cacheFolder)
                    ' Only files named with the company code followed by an underscore match: for
                    ' code ABC the pattern is "ABC_*.*". With no company selected the code is
                    ' empty and the pattern becomes "_*.*".
                    Dim cacheFiles As FileInfo() = cacheDir.GetFiles(coCode & "_*.*")
                    For Each cacheFile As FileInfo In cacheFiles
                        My.Computer.FileSystem.DeleteFile(cacheFile.FullName)
                    Next
                End With

                Me.Text = "Cached Data for : " & ComboBoxCompanies.Text

                ' After the files are gone, the in-memory cache for that code and the open
                ' company's cache settings are reset as well, so the display below does not show
                ' records from memory.
                xeroOnLine.ResetAllCache(coCode)
                xeroOnLine.curDB.cacheSettings.ResetAllCache()

            Catch ex As Exception

                MsgBox("Error ClearAllCachedDataToolStripMenu:" & ex.Message & " in " & cacheFolder)
            End Try

            DisplayGLwarning("You may need to restart Excel to reset your memory.")

            ' Lets the window repaint before the details are reloaded from the emptied cache.
            Application.DoEvents()
            LoadCacheDetails()
        End If
    End Sub

    ''' <summary>
    ''' Reads per-kind dates and counts from the company's cache settings and hands each entry to
    ''' UpdateDate. With duringArefresh True the rows are not blanked first, so rows already shown
    ''' stay visible while a resync works through one kind at a time.
    ''' </summary>
    Public Sub LoadCacheDetails(Optional ByVal duringArefresh As Boolean = False)
        'load form from current cache Objects loaded into data pts 
        If Not duringArefresh Then
            clearData()
        End If

        Try
            Dim coCode = getSelectedOLEcode()
            Dim cSettings As cacheSettingsCompanyClass


            ' When the selected company is the one already open and has settings, the live
            ' settings object is used so its latest in-memory dates show.
            If (coCode = current_OLECode) And Not IsNothing(xeroOnLine.curDB.cacheSettings) Then

                xeroOnLine.curDB.cacheSettings.loadIfNeedBe(getSelectedOLEcode())
                If Not IsNothing(xeroOnLine.curDB.cacheSettings.settings.objs) Then
                    For Each c As cacheSettingsCompanyClass.objectSettingsClass In xeroOnLine.curDB.cacheSettings.settings.objs
                        UpdateDate(c.LastUpdated, c.ObjectName, c.count)
                    Next
                End If


            Else
                ' For any other company a separate settings object is built and loaded for that
                ' code, leaving the open company's settings untouched.
                cSettings = New cacheSettingsCompanyClass(coCode)
                cSettings.loadIfNeedBe(coCode)
                If Not IsNothing(cSettings.settings.objs) Then
                    For Each c As cacheSettingsCompanyClass.objectSettingsClass In cSettings.settings.objs
                        UpdateDate(c.LastUpdated, c.ObjectName, c.count)
                    Next
                End If

            End If
            Me.Text = "Cached Data for :  " & ComboBoxCompanies.Text

        Catch error_Renamed As Exception
            ' The message carries the cache folder and company code so the failing cache can be
            ' identified.
            MsgBox("Error LoadCacheDetails:" & error_Renamed.Message & " in " & cacheFolder & " " & getSelectedOLEcode())
        End Try

        Application.DoEvents()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Hides rather than closes, so the form instance and its state stay available for the next
        ' show.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Called at load, after clearing the cache and after accounts are resynced, so the red label
    ''' follows the shared displayAccountWarning flag after each of those steps.
    ''' </summary>
    Private Sub DisplayGLwarning(Optional ByVal txt As String = "")
        ' ie populate data
        If xeroOnLine.cacheSettingsALL.settings.displayAccountWarning Then

            Me.LabelAccountWarning.Text = "Some of your GL Accounts have no account numbers assigned to them in Xero.  " _
                                          & "WelneNex automatically assigns the number based on the Xero ID. e.g '43470d'"

        Else
            Me.LabelAccountWarning.Text = ""

        End If

        If txt <> "" Then
            Me.LabelAccountWarning.Text = Trim(Me.LabelAccountWarning.Text & "  " & txt)
        End If

    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles ButtonRefreshAll.Click
        ' OK button - is now the re-sync button
        xeroOnLine.ChangeOrOpenCompany(getSelectedOLEcode())

        ' The selected company is opened first so curDB below points at it. Each checked kind is
        ' then force-reloaded, written to the open company's cache, shown through
        ' LoadCacheDetails(True) without blanking other rows, unchecked, and given its count from
        ' memory.
        If accCheckBox.Checked Then
            Me.Text = "ReSync:Account"
            xeroOnLine.curDB.account.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.account.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)

            ' Unchecking fires CheckStateChanged, which re-enables the refresh button; the disable
            ' at the end of the method undoes that.
            accCheckBox.Checked = False
            accCount.Text = xeroOnLine.curDB.account.GetCount()
            ' Accounts are the only kind whose resync rechecks the GL warning.
            DisplayGLwarning()

        End If

        If ContCheckBox.Checked Then
            Me.Text = "ReSync:Contact"
            xeroOnLine.curDB.contact.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.contact.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)
            ContCheckBox.Checked = False

            contCount.Text = xeroOnLine.curDB.contact.GetCount()
        End If

        If curCheckBox.Checked Then
            Me.Text = "ReSync:Currency"
            xeroOnLine.curDB.currency.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.currency.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)
            curCheckBox.Checked = False

            curCount.Text = xeroOnLine.curDB.currency.GetCount()
        End If

        If itemCheckBox.Checked Then
            Me.Text = "ReSync:Products"
            xeroOnLine.curDB.product.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.product.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)
            itemCheckBox.Checked = False

            itemCount.Text = xeroOnLine.curDB.product.GetCount()
        End If

        If taxCheckBox.Checked Then
            Me.Text = "ReSync:Tax"
            xeroOnLine.curDB.tax.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.tax.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)
            taxCheckBox.Checked = False

            taxCount.Text = xeroOnLine.curDB.tax.GetCount()
        End If

        If catCheckBox.Checked Then
            Me.Text = "ReSync:Tracking Category"
            xeroOnLine.curDB.trackingCategory.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.trackingCategory.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)
            catCheckBox.Checked = False

            catCount.Text = xeroOnLine.curDB.trackingCategory.GetCount()
        End If

        If grpCheckBox.Checked Then
            Me.Text = "ReSync:Contact Groups"
            xeroOnLine.curDB.ContactGroup.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.ContactGroup.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)
            grpCheckBox.Checked = False

            grpCount.Text = xeroOnLine.curDB.ContactGroup.GetCount()
        End If

        If docCheckBox.Checked Then
            Me.Text = "ReSync:Document Theme"
            xeroOnLine.curDB.docTheme.LoadRecsIfNeedBe(True)
            ' saves automaticlyally
            xeroOnLine.curDB.docTheme.asyncCacheWrite(current_OLECode)

            LoadCacheDetails(True)
            docCheckBox.Checked = False

            docCount.Text = xeroOnLine.curDB.docTheme.GetCount()
        End If

        ' Must stay after all the unchecks above, since each one re-enables the button through its
        ' CheckStateChanged handler.
        ButtonRefreshAll.Enabled = False


    End Sub

    ''' <summary>
    ''' Ticks every kind; each tick also fires that box's CheckStateChanged, so the refresh button
    ''' is already enabled before the last line runs.
    ''' </summary>
    Private Sub Button3_Click_2(sender As Object, e As EventArgs) Handles Button3.Click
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
    ''' Any change, checking or unchecking, enables the refresh button; only a resync disables it,
    ''' so unchecking every box by hand still leaves it enabled.
    ''' </summary>
    Private Sub accCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles accCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    Private Sub ContCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles ContCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    Private Sub curCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles curCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    Private Sub itemCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles itemCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    Private Sub taxCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles taxCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    Private Sub catCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles catCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    Private Sub grpCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles grpCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    Private Sub docCheckBox_CheckStateChanged(sender As Object, e As EventArgs) Handles docCheckBox.CheckStateChanged
        ButtonRefreshAll.Enabled = True

    End Sub

    ''' <summary>
    ''' Returns how long ago the newer of the two dates was, as text formatMins builds from elapsed
    ''' seconds. With an object date of 10:00, a settings date of 10:05 and now 10:07, the later
    ''' date 10:05 is used and 120 seconds are passed.
    ''' </summary>
    Public Function getLastTime(ByVal dateFromObject As Date, ByVal dateFromSyncSettings As Date) As String
        ' if different date possibilities - select most recent from the two
        ' as the cache update date might not be correct if cache manually updated

        Dim LastDate As String
        Dim usedate As Date
        ' Equal dates take the else branch, which yields the same value.
        If dateFromObject > dateFromSyncSettings Then
            usedate = dateFromObject
        Else
            usedate = dateFromSyncSettings
        End If

        ' A newer date of 1 Jan 1900 means neither source has a real read time, so the age label
        ' is left blank instead of showing an elapsed time.
        If usedate = DateSerial(1900, 1, 1) Then
            Return ""

        Else
            LastDate = Tools.DateManip.formatMins(DateDiff(DateInterval.Second, usedate, Now))
        End If

        Return LastDate

    End Function

    ''' <summary>
    ''' Fills one row from one cache settings entry. The count shown is the larger of the stored
    ''' count and the in-memory count: stored 40 with 42 in memory shows 42. Names that match no
    ''' Case change nothing.
    ''' </summary>
    Public Sub UpdateDate(ByVal fileDate As Date, ByVal name As String, ByVal count As Long)

        Dim count2 As Long = 0
        ' Set here and always cleared at the end, so the flag ends False even if a caller had
        ' raised it before calling.
        LoadingCombo = True

        Select Case name
            Case Is = "Accounts"
                accAge.Text = getLastTime(curDB.account.xeroLastReadDateTime, fileDate)

                count2 = curDB.account.GetCount
                If count2 > count Then count = count2
                accCount.Text = count
                ' The Copy button is only ever enabled here; a zero count leaves it as clearData
                ' left it, disabled after a full reload.
                If count <> 0 Then
                    ButtonAcc.Enabled = True
                End If

            Case Is = "Contacts"
                contAge.Text = getLastTime(curDB.contact.xeroLastReadDateTime, fileDate)

                count2 = curDB.contact.GetCount
                If count2 > count Then count = count2

                contCount.Text = count
                If count <> 0 Then
                    ButtonCont.Enabled = True
                End If

            Case Is = "Currencies"
                CurAge.Text = getLastTime(curDB.currency.xeroLastReadDateTime, fileDate)

                count2 = curDB.currency.GetCount
                If count2 > count Then count = count2


                curCount.Text = count
                If count <> 0 Then
                    ButtonCur.Enabled = True
                End If

            Case Is = "Items"
                itemAge.Text = getLastTime(curDB.product.xeroLastReadDateTime, fileDate)

                count2 = curDB.product.GetCount
                If count2 > count Then count = count2

                itemCount.Text = count
                If count <> 0 Then
                    ButtonItem.Enabled = True
                End If

            Case Is = "TaxRates"
                taxAge.Text = getLastTime(curDB.tax.xeroLastReadDateTime, fileDate)

                count2 = curDB.tax.GetCount
                If count2 > count Then count = count2

                taxCount.Text = count
                If count <> 0 Then
                    ButtonTax.Enabled = True
                End If


            Case Is = "TrackingCategories"
                catAge.Text = getLastTime(curDB.trackingCategory.xeroLastReadDateTime, fileDate)

                count2 = curDB.trackingCategory.GetCount
                If count2 > count Then count = count2


                catCount.Text = count
                If count <> 0 Then
                    ButtonTrackCat.Enabled = True
                End If

            Case Is = "ContactGroups"
                grpAge.Text = getLastTime(curDB.ContactGroup.xeroLastReadDateTime, fileDate)

                count2 = curDB.ContactGroup.GetCount
                If count2 > count Then count = count2

                grpCount.Text = count
                If count <> 0 Then
                    ButtonTrackgrp.Enabled = True
                End If

            Case Is = "BrandingThemes"
                docAge.Text = getLastTime(curDB.docTheme.xeroLastReadDateTime, fileDate)

                count2 = curDB.docTheme.GetCount
                If count2 > count Then count = count2

                docCount.Text = count
                If count <> 0 Then
                    Buttondoc.Enabled = True
                End If


        End Select
        LoadingCombo = False

    End Sub

    ''' <summary>
    ''' Refreshes rows from the open company's cache settings without blanking them first, so timer
    ''' ticks do not make the labels flicker. If no settings exist yet, new ones for the selected
    ''' code are created and attached to the open company. Errors are swallowed, so a failing tick
    ''' every ten seconds raises no message box.
    ''' </summary>
    Public Sub updateCacheDetails()
        ' almost same as loadCacheDetails but cheaper CPU wise
        ' list was from file date online, list was reading each time after 10secs so cheaper to use instance count
        ' any changes in two subs needs to go into both.
        Try
            Dim coCode = getSelectedOLEcode()
            ' Rows for any other company come from LoadCacheDetails; the open company's settings
            ' are only ever loaded with the open company's code.
            If coCode <> current_OLECode Then Exit Try
            If IsNothing(xeroOnLine.curDB.cacheSettings) Then
                xeroOnLine.curDB.cacheSettings = New cacheSettingsCompanyClass(coCode)
            End If

            xeroOnLine.curDB.cacheSettings.loadIfNeedBe(coCode)
            ' objs can be Nothing before anything has been cached; the loop is skipped then and
            ' the rows keep their current text.
            If Not IsNothing(xeroOnLine.curDB.cacheSettings.settings.objs) Then
                For Each c As cacheSettingsCompanyClass.objectSettingsClass In xeroOnLine.curDB.cacheSettings.settings.objs
                    UpdateDate(c.LastUpdated, c.ObjectName, c.count)
                Next
            End If

            Me.Text = "Cached Data for : " & ComboBoxCompanies.Text

        Catch ex As Exception

        End Try

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' A user's choice is saved through the shared settings under this kind's name; changes made
    ''' while LoadingCombo is raised are ignored.
    ''' </summary>
    Private Sub accUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles accUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("Accounts", accUpdateCombo)
        End If

    End Sub

    Private Sub contUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles contUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("Contacts", contUpdateCombo)
        End If

    End Sub

    Private Sub CurUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CurUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("Currencies", CurUpdateCombo)
        End If

    End Sub

    Private Sub itemUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles itemUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("Items", itemUpdateCombo)
        End If

    End Sub

    Private Sub taxUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles taxUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("TaxRates", taxUpdateCombo)
        End If

    End Sub

    Private Sub catUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles catUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("TrackingCategories", catUpdateCombo)
        End If

    End Sub

    Private Sub grpUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grpUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("ContactGroups", grpUpdateCombo)
        End If

    End Sub

    Private Sub docUpdateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles docUpdateCombo.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange("BrandingThemes", docUpdateCombo)
        End If

    End Sub

    Private Sub itemRefreshModeComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles itemRefreshModeComboBox.SelectedIndexChanged
        If LoadingCombo = False Then
            xeroOnLine.cacheSettingsALL.UpdateComboChange_StockRefresh(itemRefreshModeComboBox)
        End If

    End Sub

    ''' <summary>
    ''' Resets every row to blank and disables all Copy buttons; UpdateDate then re-enables only the
    ''' kinds that report records.
    ''' </summary>
    Public Sub clearData()
        ' on checkboxes clic - reset display to show not up to date - when re-sync button pressed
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

    ''' <summary>
    ''' Val of a blank label is 0, so nothing is copied until a count is shown; a label reading "42"
    ''' gives 42 and copies.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles ButtonAcc.Click
        If Val(accCount.Text) > 0 Then
            xeroOnLine.curDB.account.copyToClipBoard()
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles ButtonCont.Click
        If Val(contCount.Text) > 0 Then
            xeroOnLine.curDB.contact.copyToClipBoard()
        End If

    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles ButtonCur.Click
        If Val(curCount.Text) > 0 Then
            xeroOnLine.curDB.currency.copyToClipBoard()
        End If
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles ButtonItem.Click
        If Val(itemCount.Text) > 0 Then
            xeroOnLine.curDB.product.copyToClipBoard()
        End If
    End Sub


    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles ButtonTax.Click
        If Val(taxCount.Text) > 0 Then
            xeroOnLine.curDB.tax.copyToClipBoard()
        End If

    End Sub

    Private Sub Button3_Click_1(sender As Object, e As EventArgs) Handles ButtonTrackCat.Click
        If Val(catCount.Text) > 0 Then
            xeroOnLine.curDB.trackingCategory.copyToClipBoard()
        End If

    End Sub

    Private Sub ButtonTrackgrp_Click(sender As Object, e As EventArgs) Handles ButtonTrackgrp.Click
        If Val(grpCount.Text) > 0 Then
            xeroOnLine.curDB.ContactGroup.copyToClipBoard()
        End If
    End Sub


    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Buttondoc.Click
        If Val(docCount.Text) > 0 Then
            xeroOnLine.curDB.docTheme.copyToClipBoard()
        End If
    End Sub

    Private Sub OpenCacheDirectoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenCacheDirectoryToolStripMenuItem.Click
        ' A failure opening the folder is ignored.
        On Error Resume Next
        Tools.file.OpenDocument(cacheFolder)
    End Sub

    Private Sub itemRefreshModeComboBox_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles itemRefreshModeComboBox.SelectedIndexChanged

    End Sub

    Private Sub LabelAPICallLeft_Click(sender As Object, e As EventArgs) Handles LabelAPICallLeft.Click

    End Sub

    ''' <summary>
    ''' Opens the help page in the default browser; any failure is ignored.
    ''' </summary>
    Private Sub Button68_Click(sender As Object, e As EventArgs) Handles Button68.Click
        Try
            Tools.Internet.OpenURLInBrowser("https://www.vendor-help.example/Xero/Training/Xero-Connection#Cache")

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The timer is enabled with a 10000 ms interval, so this runs every ten seconds while the form
    ''' exists, whether shown or hidden.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' every 10 secs call the the update sub to get data back from qbauto online class and reload files if needed
        On Error Resume Next

        updateCacheDetails()


    End Sub

End Class
