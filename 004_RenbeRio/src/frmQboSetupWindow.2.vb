Partial Public Class frmQboSetupWindow
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Decides which tabs stay, based on the Ctrl key and the template type, then loads settings,
    ''' fills the company list and refreshes the registration and help text. Tabs are only ever
    ''' removed here and never added back, so calling this twice on the same form can only narrow
    ''' the tab set.
    ''' </summary>
    Public Sub populateWithData()
        ' The Misc tab, with its force-version box, survives only if Ctrl is held down at the
        ' moment this runs.
        If My.Computer.Keyboard.CtrlKeyDown = False Then
            TabControl1.TabPages.Remove(TabMisc)
        Else
            InpForceVersion.Text = settings.AccountsAppVersioForceVersionNo
        End If

        ' An empty template cell means no posting template is open. Almost every page is removed,
        ' leaving only Misc (if Ctrl was held) and whatever TabControl1 has that is not listed
        ' here.
        If templateStructControl.GetCurrentAlCell = "" Then
            DontSave = True 'don't allow saving
            TabControl2.TabPages.Remove(TabInCellOptions)

            TabControl2.TabPages.Remove(TabinCellStock)
            TabControl1.TabPages.Remove(TabSwitches)
            TabControl1.TabPages.Remove(TabDefaults)
            TabControl1.TabPages.Remove(TabJournalOLD)
            TabControl1.TabPages.Remove(TabOrder)
            TabControl2.TabPages.Remove(TabInCellOptions)
            TabControl1.TabPages.Remove(TabInCell)
            TabControl1.TabPages.Remove(TabPrinting)
            TabControl1.TabPages.Remove(TabImport)
            TabControl1.TabPages.Remove(TabRegister)
            TabControl1.TabPages.Remove(TabJournal)
            TabControl1.TabPages.Remove(TabMultiPost)
            TabControl1.TabPages.Remove(TabPro)


        Else
            ' The stock page is removed for every template kind, static or not.
            TabControl2.TabPages.Remove(TabinCellStock)
            switchTabVisible = switchTab.none
            ' A static template keeps only the in-cell, import and multi-post related pages. The
            ' cursor-route text box and its button and labels are hidden, but their caption text
            ' is still reset below.
            If templateStructControl.IsStaticTemplate Then
                TabControl1.TabPages.Remove(TabSwitches)
                TabControl1.TabPages.Remove(TabJournal)
                TabControl1.TabPages.Remove(TabRegister)
                TabControl1.TabPages.Remove(TabDefaults)
                TabControl1.TabPages.Remove(TabJournalOLD)
                TabControl1.TabPages.Remove(TabOrder)
                TabControl2.TabPages.Remove(TabSwitches)
                TabControl2.TabPages.Remove(TabInCellSwitches)
                TabControl2.TabPages.Remove(TabInCellOptions)
                TabControl1.TabPages.Remove(TabPrinting)
                txtA66.Visible = False
                Button39.Visible = False
                Label56.Visible = False
                Label61.Visible = False

                Label56.Text = "This is a list of COLUMN refs, comma delimited, which the cursor will follow in each row of the sheet.  The Last column ref will cause the cursor to go down one line and back to the start column."
                GroupBox19.Text = ""

            Else
                ' Any code other than the three handled below removes only the stock page, leaving
                ' every other tab visible with switchTabVisible set to none.
                Select Case templateStructControl.GetCurrentAlCell
                    ' The receipt template keeps Switches, Order and Import. In the second control
                    ' it keeps only the in-cell options page.
                    Case "XEROTRANSRECEIPT" 'sales invoice Receipt
                        TabControl1.TabPages.Remove(TabRegister)
                        TabControl1.TabPages.Remove(TabPrinting)
                        TabControl1.TabPages.Remove(TabDefaults)
                        TabControl1.TabPages.Remove(TabJournalOLD)
                        TabControl1.TabPages.Remove(TabJournal)
                        TabControl1.TabPages.Remove(TabMultiPost)
                        TabControl1.TabPages.Remove(TabInCell)
                        TabControl2.TabPages.Remove(TabInCellSwitches)
                        TabControl2.TabPages.Remove(TabinCellStock)
                        TabControl2.TabPages.Remove(TabinCellAddressLookup)
                        switchTabVisible = switchTab.otherTrans

                    ' The nominal template keeps the Journal and Order related pages and nothing
                    ' from the in-cell set. Removing a page that has already been removed leaves
                    ' the collection unchanged.
                    Case "XEROTRANSNOM" 'Nominal Ledger
                        TabControl1.TabPages.Remove(TabSwitches)
                        TabControl1.TabPages.Remove(TabRegister)
                        TabControl1.TabPages.Remove(TabPrinting)
                        TabControl1.TabPages.Remove(TabDefaults)
                        TabControl1.TabPages.Remove(TabJournalOLD)
                        TabControl1.TabPages.Remove(TabInCell)
                        TabControl2.TabPages.Remove(TabInCellSwitches)
                        TabControl2.TabPages.Remove(TabInCellOptions)
                        TabControl2.TabPages.Remove(TabinCellStock)
                        TabControl2.TabPages.Remove(TabinCellAddressLookup)
                        TabControl2.TabPages.Remove(TabInCellOptions)
                        switchTabVisible = switchTab.NOM


                    ' The invoice/bill template keeps Switches, Defaults, Order, In-cell (with
                    ' stock and address lookup) and Multi-post.
                    Case "XEROTRANS" 'Sales/purchase Invoice or Bill
                        TabControl1.TabPages.Remove(TabRegister)
                        TabControl1.TabPages.Remove(TabPrinting)
                        TabControl1.TabPages.Remove(TabJournalOLD)
                        TabControl1.TabPages.Remove(TabJournal)
                        TabControl2.TabPages.Remove(TabInCellSwitches)
                        TabControl2.TabPages.Remove(TabInCellOptions)
                        switchTabVisible = switchTab.otherTrans
                End Select
            End If
        End If
        ' Runs only after the final tab set is fixed, so settings load into the controls that
        ' remain on the form.
        SaveLoadSettings(0)
        If FirstTime Then SaveLoadSettings(-1)
        ' This may hide the form and prompt for a company change, so it comes after the settings
        ' have loaded.
        DisplayConnectedCompanyList()
        doRegText(False)
        updatetxtHelp(0, -1)
    End Sub


    Public Sub DisplayConnectedCompanyList()
        ' The current company code is read from the label before the list is rebuilt. The match
        ' below compares against this value.
        Dim curCompCode As String = txtA14.Text
        Dim Found As Boolean
        xeroOnLine.GetConnectedCompanyListToDisplay(CompanyListView, True, curCompCode)
        ' Visibility follows the item count. With 0 items both the group and Button3 are hidden.
        ' With 1 item only the group is shown. With 2 or more, Button3 also appears, since there
        ' is then another company to switch to.
        Button3.Visible = False
        GroupBox29.Visible = False
        If CompanyListView.Items.Count > 0 Then
            GroupBox29.Visible = True
        End If
        If CompanyListView.Items.Count > 1 Then
            Button3.Visible = True
        End If

        ' An empty list skips the check, so the user is never prompted to switch when no companies
        ' are connected.
        If CompanyListView.Items.Count > 0 Then
            Found = False
            For Each lvi As ListViewItem In CompanyListView.Items
                ' The first subitem is the item's own text, the company code. The comparison
                ' ignores case, so "ab12" matches "AB12".
                If lvi.SubItems(0).Text.Equals(curCompCode, StringComparison.OrdinalIgnoreCase) Then
                    Found = True
                End If
            Next
            ' The window is hidden while changeCompany(False) runs, then shown again through the
            ' base Form.Show.
            If Found = False Then
                Hide()
                changeCompany(False)
                MyBase.Show()
            End If
        End If
    End Sub


End Class
