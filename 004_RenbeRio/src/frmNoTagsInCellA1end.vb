Public Class frmNoTagsInCellA1end
    Public HelpTag As String
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Button2 is also the form's Cancel button, so Esc hides the dialog too.
        Me.Hide()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' HelpTag must be set by the caller before this is clicked; it selects the help shown.
        windowManager.DoHelpInSettings(HelpTag)
        Me.Hide()

    End Sub
End Class
