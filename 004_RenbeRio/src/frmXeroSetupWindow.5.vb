Imports System.IO
Imports TelviVex

Partial Public Class frmXeroSetupWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Members take default numbering, so NOM is 0, ADJ is 1, otherTrans is 2 and none is 3.
    ''' </summary>
    Enum switchTab
        NOM
        ADJ
        otherTrans
        none
    End Enum

    ''' <summary>
    ''' Asks first, then deletes every .dat file directly inside settings.NetWorkDirectory;
    ''' subfolders are not searched. On Error Resume Next means a file that cannot be deleted does
    ''' not stop the loop, and the later files are still tried.
    ''' </summary>
    Private Sub Button27_Click(sender As System.Object, e As System.EventArgs) Handles Button27.Click ' "Delete License details"
        On Error Resume Next
        If MsgBox("Delete License details?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "License") = MsgBoxResult.Yes Then
            Dim onefile As String
            Dim files() As String
            Dim myPath As String
            myPath = settings.NetWorkDirectory
            files = Directory.GetFiles(myPath, "*.dat")
            For Each onefile In files
                File.Delete(onefile)
            Next
            ' This message appears after the loop however many deletes succeeded, because errors
            ' are not reported.
            MsgBox("Please restart excel", MsgBoxStyle.Information, "License")
        End If
    End Sub

    ''' <summary>
    ''' Each folder is opened separately under On Error Resume Next, so if the network directory
    ''' fails to open, the local working directory is still tried.
    ''' </summary>
    Private Sub Button28_Click_2(sender As System.Object, e As System.EventArgs) Handles Button28.Click ' open license dirs
        On Error Resume Next
        Tools.file.OpenDocument(settings.NetWorkDirectory)
        Tools.file.OpenDocument(settings.LocalWokingDirectory)
    End Sub

    ''' <summary>
    ''' Seven empty strings are handed to getProfileIfPossible. A message built from the first three
    ''' is shown only when the call returns True, so a False result gives the user no feedback.
    ''' </summary>
    Private Sub Button30_Click(sender As System.Object, e As System.EventArgs) Handles Button30.Click ' test access token
        Dim firstName As String = ""
        Dim lastName As String = ""
        Dim emailAddress As String = ""
        Dim userGuid As String = ""
        Dim subscriberGuid As String = ""
        Dim CompanyName As String = ""
        Dim CompanyCountry As String = ""

        If xeroOnLine.getProfileIfPossible(firstName, lastName, emailAddress, userGuid, subscriberGuid, CompanyName, CompanyCountry) Then
            MsgBox(firstName & " " & lastName & " " & emailAddress)
        End If
    End Sub

    ''' <summary>
    ''' Reads the selected row, if any, then picks a prompt. Example: two companies listed and one
    ''' selected gives the Yes/No/Cancel choice. One company listed, or no selection, falls to the
    ''' disconnect-all prompt only.
    ''' </summary>
    Private Sub Button31_Click(sender As System.Object, e As System.EventArgs) Handles Button31.Click
        On Error Resume Next
        Dim CompanyId As String = ""
        Dim CompanyName As String = ""
        Dim xeroDateFormat As String = ""
        Dim lvi As ListViewItem
        If CompanyListView.SelectedItems.Count > 0 Then
            lvi = CompanyListView.SelectedItems(0)
            ' Sub-items 0, 1 and 2 go in turn to xeroDateFormat, the name and the id. Changing the
            ' list's column order changes what is passed to DeleteSingleCompanyConnection.
            xeroDateFormat = lvi.SubItems(0).Text
            CompanyName = lvi.SubItems(1).Text
            CompanyId = lvi.SubItems(2).Text
        End If
        ' The count is taken before anything is disconnected, so the branch is chosen from the
        ' list as it stood when the button was pressed.
        Dim count As Long = CompanyListView.Items.Count

        Me.Hide()
        If CompanyName <> "" And count > 1 Then
            ' Yes removes one company and No leads to disconnect-all. Cancel matches neither If
            ' below, so nothing happens.
            Dim resp As MsgBoxResult = MsgBox("Disconnect '" & CompanyName & "' answer [YES]" & vbCrLf & "[NO] for Disconnect All" & vbCrLf & "[CANCEL] to cancel", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, "Revoke Xero Token")

            If resp = MsgBoxResult.Yes Then
                Dim CompanyCountry As String = ""
                ' remove a single company from the company list and revoke it's connection
                xeroOnLine.DeleteSingleCompanyConnection(xeroDateFormat, CompanyId, CompanyCountry, CompanyName)
                ' The list is redrawn straight after the single removal, so the deleted company no
                ' longer appears.
                DisplayConnectedCompanyList()
                ' The removed row's first column is compared with txtA14's text. Only when they
                ' are equal is changeCompany(False) run between Hide and Show.
                If txtA14.Text = xeroDateFormat Then

                    ' now see if company is still valid
                    Me.Hide()
                    changeCompany(False)
                    Me.Show()
                End If
            End If

            If resp = MsgBoxResult.No Then
                ' A second Yes is required before the token and all connections are revoked.
                If MsgBox("Disconnect All Xero Companies." & vbCrLf & vbCrLf & "This only needs doing if uninstalling WelneNex.  Continue?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Revoke Xero Token") = MsgBoxResult.Yes Then
                    Dim UserContext As String = ""
                    xeroOnLine.XeroRevokeTokenAndAllConnections(UserContext)
                    DisplayConnectedCompanyList()
                End If
            End If
        Else
            ' Reached when no company is selected or when at most one is listed; here the only
            ' choice is to revoke everything.
            If MsgBox("Disconnect All Xero Companies." & vbCrLf & vbCrLf & "This only needs doing if uninstalling WelneNex.  Continue?" & vbCrLf & vbCrLf & "To disconnect a single company select it first from the list.", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Revoke Xero Token") = MsgBoxResult.Yes Then
                Dim UserContext As String = ""
                xeroOnLine.XeroRevokeTokenAndAllConnections(UserContext)
                DisplayConnectedCompanyList()
            End If
        End If
        Me.Show()

    End Sub

    ''' <summary>
    ''' The form stays hidden while changeCompany(True) runs. It is shown again and the company list
    ''' is redrawn afterwards, so the list reflects whatever changeCompany changed.
    ''' </summary>
    Private Sub Button32_Click(sender As System.Object, e As System.EventArgs) Handles Button32.Click ' company selector
        On Error Resume Next
        Me.Hide()
        changeCompany(True)
        Me.Show()
        DisplayConnectedCompanyList()
    End Sub

    ''' <summary>
    ''' Deletes the same .dat files as Button27, with the same confirmation and error skipping; only
    ''' the closing message differs.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem2.Click
        On Error Resume Next
        If MsgBox("Delete License details?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "License") = MsgBoxResult.Yes Then
            Dim onefile As String
            Dim files() As String
            Dim myPath As String
            myPath = settings.NetWorkDirectory
            files = Directory.GetFiles(myPath, "*.dat")
            For Each onefile In files
                File.Delete(onefile)
            Next
            MsgBox("Please press [Refresh Registration] and then log into XERO to connect you, to your license.", MsgBoxStyle.Information, "License")
        End If
    End Sub

    Private Sub CheckForUpdatesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        ' The form is hidden before the update check and is not shown again here.
        Me.Hide()
        windowManager.CheckForUpdates()
    End Sub



    Public Sub setTaxTypeText()
        ' UCase makes the match case-insensitive, so "Inclusive" and "inclusive" both select the
        ' first case. Any other value, including empty text, leaves Label20 as it was.
        Select Case UCase(ComboBoxTaxType.Text)
            Case "INCLUSIVE"
                Label20.Text = "INCLUSIVE-The line value is taken from column TLTotIncluOfTax. " & vbCrLf & _
                    "If product item, Xero will lookup Standard price and apply discount if different from the Net amount given." & vbCrLf

            Case "EXCLUSIVE"
                Label20.Text = "EXCLUSIVE-Line value is from TLUnitPrice or (TLQty*(TLUnitPrice-Discount)). " & vbCrLf & _
                "Tax is then calculated OR total tax for line can be expressed in column TLTotIncluOfTax" & vbCrLf

            Case "NOTAX"
                Label20.Text = "NOTAX-Line value is from TLUnitPrice or (TLQty*(TLUnitPrice-Discount))." & vbCrLf
        End Select

    End Sub
    ''' <summary>
    ''' Unlike setTaxTypeText, this match is case-sensitive. Only exactly "Update" or
    ''' "Create/Update" get the update texts, and every other value, empty included, falls to Case
    ''' Else.
    ''' </summary>
    Public Sub setContactUpdateModeText()
        ' Added as the last line of the two update texts only; the Case Else text does not include
        ' it.
        Dim noData As String = "See Help for explaination"
        Select Case ComboBoxContactUpdate.Text
            Case "Update"
                Label38.Text = "If Single Transaction, after Contact Selection populate fields Taged with 'Co' with Contact Data" & vbCrLf &
                               "Single/Multiple, before Posting Transaction UPDATE contact with any 'Co' tagged values" & vbCrLf &
                               noData
            Case "Create/Update"
                Label38.Text = "If Single Transaction, after Contact Selection populate fields Taged with 'Co' with Contact Data" & vbCrLf &
                "Single/Multiple, before Posting Transaction UPDATE contact with any 'Co' tagged values" & vbCrLf &
                "Create new Contact if need be if CoID (Xero ID) is blank. If CoID not mapped will create new account if new Company Name" & vbCrLf &
                noData

            Case Else
                Label38.Text = "After Contact Selection populate fields Taged with 'Co' with Contact Data" & vbCrLf &
                "Do not Allow Contact Update"

        End Select
    End Sub
End Class
