Imports System.Web
Imports System.Text.Encoding
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection.Assembly
Imports Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices.Marshal
Imports System.Linq

Partial Public Class frmXeroSetupWindow
    Inherits System.Windows.Forms.Form

    Sub populateWithData()
        ' The Misc tab stays only if Ctrl is held while the window is populated, and only then is
        ' the forced version number loaded into InpForceVersion.
        If Not My.Computer.Keyboard.CtrlKeyDown Then
            TabControl1.TabPages.Remove(TabMisc)
        Else
            InpForceVersion.Text = Globals.settings.AccountsAppVersioForceVersionNo
        End If
        ' An empty AlCell means the sheet has no template, so almost every tab is removed.
        ' Removing a page that is already gone, as on the repeated TabInCellOptions line, leaves
        ' the collection unchanged.
        If templateStructControl.GetCurrentAlCell = "" Then
            'set modular tab off
            DontSave = True
            TabControl2.TabPages.remove(TabInCellOptions)
            TabControl2.TabPages.remove(TabinCellStock)

            ' Remove in cell stuff
            TabControl1.TabPages.remove(TabSwitches)
            TabControl1.TabPages.remove(TabDefaults)
            TabControl1.TabPages.remove(TabJournalOLD)
            TabControl1.TabPages.remove(TabOrder)
            TabControl2.TabPages.remove(TabInCellOptions)
            TabControl1.TabPages.remove(TabInCell)
            TabControl1.TabPages.remove(TabPrinting)
            TabControl1.TabPages.remove(TabImport)
            TabControl1.TabPages.remove(TabRegister)
            TabControl1.TabPages.remove(TabJournal)
            TabControl1.TabPages.remove(TabMultiPost)
            TabControl1.TabPages.remove(TabPro)

        Else

            TabControl2.TabPages.remove(TabinCellStock)
            ' This default holds for static templates and for AlCell values not listed below.
            switchTabVisible = switchTab.none
            ' A static template keeps only a few pages. The cursor-path controls on GroupBox19 are
            ' hidden, but their label text is still set.
            If templateStructControl.IsStaticTemplate Then
                TabControl1.TabPages.remove(TabSwitches)
                TabControl1.TabPages.remove(TabJournal)
                TabControl1.TabPages.remove(TabRegister)
                TabControl1.TabPages.remove(TabDefaults)
                TabControl1.TabPages.remove(TabJournalOLD)
                TabControl1.TabPages.remove(TabOrder)
                TabControl2.TabPages.remove(TabSwitches)
                TabControl2.TabPages.remove(TabInCellSwitches)
                TabControl2.TabPages.remove(TabInCellOptions)
                TabControl1.TabPages.remove(TabPrinting)
                txtA66.Visible = False
                Button39.Visible = False
                Label56.Visible = False
                Label61.Visible = False
                Label56.Text = "This is a list of COLUMN refs, comma delimited, which the cursor will follow in each row of the sheet.  The Last column ref will cause the cursor to go down one line and back to the start column."
                GroupBox19.Text = ""
            Else
                ' Each transaction template type removes the pages it does not use. Receipt and
                ' plain XEROTRANS templates share the otherTrans switch layout, and XEROTRANSNOM
                ' keeps only the journal-related pages.
                Select Case templateStructControl.GetCurrentAlCell
                    Case "XEROTRANSRECEIPT"
                        TabControl1.TabPages.remove(TabRegister)
                        TabControl1.TabPages.remove(TabPrinting)
                        TabControl1.TabPages.remove(TabDefaults)
                        TabControl1.TabPages.remove(TabJournalOLD)
                        TabControl1.TabPages.remove(TabJournal)
                        TabControl1.TabPages.remove(TabMultiPost)
                        TabControl1.TabPages.remove(TabInCell)
                        TabControl2.TabPages.remove(TabInCellSwitches)
                        TabControl2.TabPages.remove(TabinCellStock)
                        TabControl2.TabPages.remove(TabinCellAddressLookup)
                        switchTabVisible = switchTab.otherTrans
                    Case "XEROTRANSNOM"
                        TabControl1.TabPages.remove(TabSwitches)
                        TabControl1.TabPages.remove(TabRegister)
                        TabControl1.TabPages.remove(TabPrinting)
                        TabControl1.TabPages.remove(TabDefaults)
                        TabControl1.TabPages.remove(TabJournalOLD)
                        'JOURNALS ONLY
                        TabControl1.TabPages.remove(TabInCell)
                        TabControl2.TabPages.remove(TabInCellSwitches)
                        TabControl2.TabPages.remove(TabInCellOptions)
                        TabControl2.TabPages.remove(TabinCellStock)
                        TabControl2.TabPages.remove(TabinCellAddressLookup)
                        TabControl2.TabPages.remove(TabInCellOptions)
                        switchTabVisible = switchTab.NOM
                    Case "XEROTRANS"
                        TabControl1.TabPages.remove(TabRegister)
                        TabControl1.TabPages.remove(TabPrinting)
                        TabControl1.TabPages.remove(TabJournalOLD)
                        TabControl1.TabPages.remove(TabJournal)
                        TabControl2.TabPages.remove(TabInCellSwitches)
                        TabControl2.TabPages.remove(TabInCellOptions)
                        switchTabVisible = switchTab.otherTrans
                End Select
            End If
        End If

        ' Runs after the tabs are trimmed, so it sees the final page set. The -1 call follows only
        ' on the FirstTime path.
        SaveLoadSettings(0)

        If FirstTime Then
            SaveLoadSettings(-1)
        End If

        ' May hide this window and start a company change if the current company is no longer
        ' connected.
        DisplayConnectedCompanyList()

        doRegText(False)

        updatetxtHelp(0, -1)
    End Sub

    Sub DisplayConnectedCompanyList()

        ' The current company ID is read from the label before the list is refilled, so it can be
        ' compared with the new entries.
        Dim CompID As String = txtA14.Text

        ' Refills CompanyListView with the connected companies and passes the current ID for the
        ' call to use.
        xeroOnLine.GetConnectedCompanyListToDisplay(CompanyListView, True, CompID)

        ' Both controls start hidden. With 0 companies both stay hidden, with 1 only the group
        ' shows, and with 2 or more the Button3 change button also appears.
        Button3.Visible = False
        GroupBox29.Visible = False
        ' Pointless to have select company when there is only one
        If CompanyListView.Items.Count > 0 Then
            GroupBox29.Visible = True
        End If
        If CompanyListView.Items.Count > 1 Then
            Button3.Visible = True
        End If


        ' we need to redo the tokens if the current Company is not in the list
        If CompanyListView.Items.Count > 0 Then
            Dim CurrentCompanyFound As Boolean = False
            For Each item As ListViewItem In CompanyListView.Items
                ' Compares the first column with the stored ID, ignoring case, so an ID that
                ' differs only in letter case still counts as found. The loop visits every item
                ' even after a match.
                If String.Equals(item.SubItems(0).Text, CompID, StringComparison.OrdinalIgnoreCase) Then
                    CurrentCompanyFound = True
                End If
            Next
            If Not CurrentCompanyFound Then
                ' The window is hidden during changeCompany(False) and, if it was showing, shown again
                ' afterwards (while it is being filled before ShowDialog it must stay hidden).
                Dim wasShowing As Boolean = Me.Visible
                Me.Hide()
                changeCompany(False)
                If wasShowing Then Me.Show()

            End If
        End If



    End Sub

End Class
