Imports System.IO
Partial Public Class frmQboSetupWindow
    Inherits System.Windows.Forms.Form

    Enum switchTab
        NOM
        ADJ
        otherTrans
        none
    End Enum

    Private Sub Button27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button27.Click
        ' On Error Resume Next
        Dim fileName As String
        Dim dirName As String
        ' Only files ending in .dat in the top level of the network directory are removed.
        ' GetFiles with a pattern does not search subfolders, and it throws if the directory does
        ' not exist.
        If MsgBox("Delete License details?", vbQuestion + vbYesNo, "License") = vbYes Then
            dirName = settings.NetWorkDirectory
            ' GetFiles returns full paths, so each name can be passed straight to File.Delete.
            For Each fileName In Directory.GetFiles(dirName, "*.dat")
                File.Delete(fileName)
            Next fileName
            MsgBox("Please restart excel", vbInformation, "License")
        End If

    End Sub

    Private Sub Button28_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button28.Click
        ' On Error Resume Next
        Tools.file.OpenDocument(settings.NetWorkDirectory)
        ' The network folder opens first, then the local working folder.
        Tools.file.OpenDocument(settings.LocalWokingDirectory)
    End Sub


    Private Sub Button30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button30.Click
        Dim companyID As String = ""
        Dim companyName As String = ""
        Dim firstName As String = ""
        Dim lastName As String = ""
        Dim userName As String = ""
        Dim email As String = ""
        Dim message As String = ""

        ' The profile fields are filled through ByRef arguments. Only when the call returns True
        ' are the id, company and first name shown; on False nothing appears.
        If xeroOnLine.getProfileIfPossible(companyID, companyName, firstName, lastName, userName, email, message) Then
            MsgBox(companyID & " " & companyName & " " & firstName, , )
        End If
    End Sub

    Private Sub Button31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button31.Click
        ' On Error Resume Next
        Dim companyName As String = ""
        Dim connectionName As String = ""
        Dim identifierName As String = ""
        Dim Prompt As String
        ' With no row selected, all three names stay empty, so the empty companyName sends control
        ' to the disconnect-all prompt in the Else branch.
        If CompanyListView.SelectedItems.Count > 0 Then
            With CompanyListView.SelectedItems.Item(0)
                identifierName = .SubItems(0).Text
                companyName = .SubItems(1).Text
                connectionName = .SubItems(2).Text
            End With
        End If
        ' This counts every row, not just the selected ones.
        Dim Count As Long = CompanyListView.Items.Count
        Me.Hide()
        Dim Reply As MsgBoxResult
        ' Disconnecting a single company is offered only when a row is selected and more than one
        ' company is listed. For example, one listed company that is selected still gets the
        ' disconnect-all prompt.
        If companyName <> "" And Count > 1 Then

            Reply = MsgBox("Disconnect '" & companyName & "' answer [YES]" & vbNewLine & "[NO] for Disconnect All" & vbNewLine & "[CANCEL] to cancel", MsgBoxStyle.YesNoCancel + vbQuestion, "Revoke Xero Token")
            If Reply = MsgBoxResult.Yes Then
                Dim errorMessage As String = ""
                xeroOnLine.DeleteSingleCompanyConnection(identifierName, connectionName, errorMessage, companyName)
                ' The list is rebuilt so that the removed company disappears from it.
                DisplayConnectedCompanyList()
                ' If the removed company is the one shown in txtA14, changeCompany(False) runs
                ' while the window is hidden, and the window is shown again afterwards.
                If txtA14.Text = identifierName Then
                    Me.Hide()
                    changeCompany(False)
                    Me.Show()
                End If

            End If
            ' Answering No asks for a second confirmation before all connections are revoked.
            ' Cancel matches neither branch, so nothing is done.
            If (Reply = MsgBoxResult.No) Then

                Reply = MsgBox("Disconnect All Xero Companies." & vbNewLine & vbNewLine & "This only needs doing if uninstalling WelneNex.  Continue?", MsgBoxStyle.YesNo + vbQuestion, "Revoke Xero Token")
                If (Reply = MsgBoxResult.Yes) Then
                    Dim errorMessage As String = ""
                    xeroOnLine.XeroRevokeTokenAndAllConnections(errorMessage)
                    DisplayConnectedCompanyList()
                End If
            End If
        Else
            ' This branch is reached with no selection or with one or fewer companies listed. Only
            ' the disconnect-all choice is offered here.
            Reply = MsgBox("Disconnect All Xero Companies." & vbNewLine & vbNewLine & "This only needs doing if uninstalling WelneNex.  Continue?" & vbNewLine & vbNewLine & "To disconnect a single company select it first from the list.", MsgBoxStyle.YesNo + vbQuestion, "Revoke Xero Token")
            If Reply = MsgBoxResult.Yes Then
                Dim errorMessage As String = ""
                xeroOnLine.XeroRevokeTokenAndAllConnections(errorMessage)
                DisplayConnectedCompanyList()
            End If

        End If

        Me.Show()
    End Sub

    Private Sub Button32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button32.Click
        ' On Error Resume Next
        Me.Hide()
        ' changeCompany(True) runs while the form is hidden. The list is refreshed after the form
        ' is shown, so a newly linked company appears in it.
        changeCompany(True)
        Me.Show()
        DisplayConnectedCompanyList()
    End Sub


    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        ' On Error Resume Next
        Dim fileName As String
        Dim dirName As String
        ' This deletes the same .dat files as Button27_Click, but asks the user to refresh the
        ' registration instead of restarting.
        If MsgBox("Delete License details?", vbQuestion + vbYesNo, "License") = vbYes Then
            dirName = settings.NetWorkDirectory
            For Each fileName In Directory.GetFiles(dirName, "*.dat")
                File.Delete(fileName)
            Next fileName
            MsgBox("Please press [Refresh Registration] and then log into XERO to connect you, to your license.", vbInformation, "License")
        End If

    End Sub

    Private Sub CheckForUpdatesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        ' The window is hidden before the update check runs.
        Me.Hide()
        windowManager.CheckForUpdates()
    End Sub


    Public Sub setTaxTypeText()
        ' UCase makes the match case-insensitive, so "Inclusive" gets the INCLUSIVE text. Any
        ' other value, including empty, leaves Label20 unchanged.
        Select Case UCase(ComboBoxTaxType.Text)
            Case "INCLUSIVE"
                Label20.Text = "INCLUSIVE-The line value is taken from column TLTotIncluOfTax. " & vbNewLine & "If product item, Xero will lookup Standard price and apply discount if different from the Net amount given." & vbNewLine
            Case "EXCLUSIVE"
                Label20.Text = "EXCLUSIVE-Line value is from TLUnitPrice or (TLQty*(TLUnitPrice-Discount)). " & vbNewLine & "Tax is then calculated OR total tax for line can be expressed in column TLTotIncluOfTax" & vbNewLine
            Case "NOTAX"
                Label20.Text = "NOTAX-Line value is from TLUnitPrice or (TLQty*(TLUnitPrice-Discount))." & vbNewLine
            Case Else
        End Select

    End Sub

    Public Sub setContactUpdateModeText()
        Dim InfoText As String

        ' InfoText is added only to the two update modes and not to the default text.
        InfoText = "See Help for explaination"
        Select Case ComboBoxContactUpdate.Text
            Case "Update"
                Label38.Text = "If Single Transaction, after Contact Selection populate fields Taged with 'Co' with Contact Data" + vbNewLine + "Single/Multiple, before Posting Transaction UPDATE contact with any 'Co' tagged values" & vbNewLine & InfoText

            Case "Create/Update"
                Label38.Text = "If Single Transaction, after Contact Selection populate fields Taged with 'Co' with Contact Data" + vbNewLine + "Single/Multiple, before Posting Transaction UPDATE contact with any 'Co' tagged values" & vbNewLine & "Create new Contact if need be if CoID (Xero ID) is blank. If CoID not mapped will create new account if new Company Name" & vbNewLine & InfoText
            ' Any other value, including an empty selection, gets the explanation that contacts
            ' are never updated.
            Case Else
                Label38.Text = "After Contact Selection populate fields Taged with 'Co' with Contact Data" + vbNewLine + "Do not Allow Contact Update"
        End Select

    End Sub

End Class
