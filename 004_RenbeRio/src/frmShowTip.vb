Public Class frmShowTip
    ''' <summary>
    ''' Records which button closed the form: "OK", "NoMore" or "SHOW"; it stays empty if the form
    ''' is closed another way.
    ''' </summary>
    Public RetOK As String = ""
    Public tipno As Long = 0
    Public LineURL As String = ""
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        RetOK = "OK"
        Me.Hide()
    End Sub

    Private Sub ButtonDontShowAgain_Click(sender As Object, e As EventArgs) Handles ButtonDontShowAgain.Click
        On Error Resume Next
        RetOK = "NoMore"
        ' Writes "N" under this tip's number, which showTip checks to skip the tip on later calls.
        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings\tip", tipno, "N")
        Me.Hide()
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click
        On Error Resume Next
        RetOK = "SHOW"
        ' The form hides before the browser opens; On Error Resume Next ignores any failure to
        ' open the link.
        Me.Hide()
        Tools.Internet.OpenURLInBrowser(LineURL)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        RetOK = "OK"
        Me.Hide()
    End Sub
End Class
