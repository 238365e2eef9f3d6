Namespace My

    ' The program starts through My.Application, which shows Form1 and runs until it closes.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ClientInstall.Form1
        End Sub

    End Class

End Namespace
