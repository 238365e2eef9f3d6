''' <summary>
''' Switch picker shown when Donkey runs without a known switch. Each ListBox1 item starts with the
''' switch, then a space and a description; ret is 1 after OK and 0 after Cancel or closing.
''' </summary>
Public Class optionSelection

    Public ret As Long = 0

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ret = 1
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ret = 0
        Me.Close()
    End Sub
End Class
