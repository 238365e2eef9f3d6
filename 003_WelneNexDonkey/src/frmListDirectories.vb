''' <summary>
''' Picker of candidate settings folders filled by zgetDatabaseConnection. Ret is the selected line
''' after OK, or "REFRESH" to have the drives scanned again.
''' </summary>
Public Class frmListDirectories

    Public Ret As String = ""

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Ret = ListBox1.Text
        Me.Close()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Ret = "REFRESH"
        Me.Close()
    End Sub
End Class
