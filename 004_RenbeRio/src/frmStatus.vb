Public Class frmStatus
    ''' <summary>
    ''' Only the Stop button sets this; nothing here clears it.
    ''' </summary>
    Public StopFlg As Boolean = False

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        StopFlg = True
    End Sub
End Class
