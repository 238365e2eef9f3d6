''' <summary>
''' Shown while WaitForExcelToClose polls for Excel; Stop sets StopFlg so the wait ends and the
''' upgrade is abandoned.
''' </summary>
Public Class frmWaitForExcel

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        Globals.StopFlg = True
    End Sub
End Class
