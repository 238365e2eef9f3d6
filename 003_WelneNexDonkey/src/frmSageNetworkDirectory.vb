Public Class frmSageNetworkDirectory

    ''' <summary>
    ''' Stays empty unless a folder is confirmed, so the caller can test it after the form hides.
    ''' </summary>
    Public NetworkDirectory As String = ""

    ''' <summary>
    ''' Per instance, so the warning appears only on the first click.
    ''' </summary>
    Dim notshown As Boolean = True
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If notshown Then
            MsgBox("If WelneNex is already installed, on your network, then this must point to the existing directory." + vbCrLf + vbCrLf +
                   "To find this location, go to an existing WelneNex machine, press [Setup] button on the Excel WelneNex Toolbar.  This will display the designated network directory.",
                   MsgBoxStyle.Critical, "WelneNex for Sage")
            notshown = False
        End If

        Dim dlg As New FolderBrowserDialog
        dlg.ShowNewFolderButton = True
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            NetworkDirectory = dlg.SelectedPath
            Dim root As Environment.SpecialFolder = dlg.RootFolder
            ' Hiding keeps this instance and NetworkDirectory readable by the caller; cancelling
            ' leaves the form open.
            Me.Hide()
        End If
    End Sub
End Class
