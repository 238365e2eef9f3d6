''' <summary>
''' Each button handler records the user's choice in RetOK and then calls Hide rather than Close, so
''' the caller can read RetOK and the gross fields once the dialog returns.
''' </summary>
Public Class frmSummary
    Public RetOK As String = ""
    Public grossAmnountForAdjustment As Double = 0
    Public grossAmnountForAdjustmentOriginalValue As Double = 0
    Public grossAmnountForAdjustmentTxt As String = ""
    ''' <summary>
    ''' Added to and subtracted from the original value directly, so it is in the same units as the
    ''' gross amount.
    ''' </summary>
    Public grossAmnountForAdjustmentLimit As Double = 0  'Peance

    ''' <summary>
    ''' Button2 is the form's CancelButton, so pressing Escape also arrives here.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        RetOK = "CANCEL"
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Button1 starts disabled in the designer, and it is the AcceptButton once enabled.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        RetOK = "OK"
        Me.Hide()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        RetOK = "CANCELALL"
        Me.Hide()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        RetOK = "OK"
        Me.Hide()
    End Sub

    Private Sub frmSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ButtonMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMinus.Click
        ' With original 10.00 and limit 0.05, the warning shows once the amount reaches 9.95;
        ' the decrement below is then skipped.
        If Math.Round(grossAmnountForAdjustment, 2) <= Math.Round(grossAmnountForAdjustmentOriginalValue - grossAmnountForAdjustmentLimit, 2) Then
            MsgBox("The maximum you are allowed to adjust is " & grossAmnountForAdjustmentLimit & " peance", MsgBoxStyle.Critical, ApplicationName)
            Exit Sub
        End If
        grossAmnountForAdjustment = Math.Round(grossAmnountForAdjustment - 0.01, 2)
        updateGrossAmnountForAdjustmentTxt()
    End Sub

    Private Sub ButtonPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPlus.Click
        If Math.Round(grossAmnountForAdjustment, 2) >= Math.Round(grossAmnountForAdjustmentOriginalValue + grossAmnountForAdjustmentLimit, 2) Then
            MsgBox("The maximum you are allowed to adjust is " & grossAmnountForAdjustmentLimit & " peance", MsgBoxStyle.Critical, ApplicationName)
            Exit Sub
        End If
        grossAmnountForAdjustment = Math.Round(grossAmnountForAdjustment + 0.01, 2)
        updateGrossAmnountForAdjustmentTxt()
    End Sub

    Public Sub updateGrossAmnountForAdjustmentTxt()
        ' Appends the Double with two decimals, so prefix "Gross: " and 12.5 show "Gross: 12.50".
        LabelGross.Text = grossAmnountForAdjustmentTxt & grossAmnountForAdjustment.ToString("0.00")
    End Sub

    Private Sub ButtonReview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReview.Click

        ' The designer gives this button DialogResult Cancel, so it also ends a modal show, with
        ' RetOK reading CANCELALL.
        RetOK = "CANCELALL"
        Tools.Internet.OpenURLInBrowser("https://apps.xero.com/app/welnenex-for-xl")
    End Sub

End Class
