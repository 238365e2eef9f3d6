''' <summary>
''' Collects an account ID or e-mail and a password, then reports the user's choice through ret as
''' "OK", "CANCEL", "NEW" or "FORGOT". Each button sets ret before hiding the form, so a caller can
''' read ret and the text boxes once the form is hidden. Only OK runs validation, and the load
''' handler pre-fills the ID from the current user's registry.
''' </summary>
Public Class frmRegistrationGetAccount
    ''' <summary>
    ''' Stays empty until one of the four buttons sets it.
    ''' </summary>
    Public ret As String = ""

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If ValidateStuff() = True Then
            ret = "OK"
            Hide()
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ret = "CANCEL"
        Hide()
    End Sub


    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ret = "NEW"
        Hide()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ret = "FORGOT"
        Hide()
    End Sub

    ''' <summary>
    ''' Both fields need at least five characters, so "abcd" fails. On failure the function exits
    ''' early, returning the default False.
    ''' </summary>
    Function ValidateStuff() As Boolean
        Dim Result As Boolean = False
        Button1.Enabled = True

        If Len(InpID.Text) < 5 Then
            MsgBox("Please enter either account ID or the email address used to open account", MsgBoxStyle.Information, "Sign in")
            InpID.Focus()
            Result = False
            Exit Function
        End If

        If Len(InpPassword1.Text) < 5 Then
            MsgBox("Please enter password", MsgBoxStyle.Information, "Sign in")
            InpPassword1.Focus()
            Result = False
            Exit Function
        End If


        Result = True
        Return Result


    End Function

    Private Sub frmRegistrationGetAccount_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' If the registry read fails, the ID box stays empty and the form still opens.
        On Error Resume Next
        InpID.Text = Tools.Registry.getLocalUser("Software\Gardetia\Settings\UserPass", "AccID", "")
    End Sub

    Private Sub Label9_Click(sender As Object, e As EventArgs) Handles Label9.Click

    End Sub


    Private Sub Button68_Click(sender As Object, e As EventArgs) Handles Button68.Click
        ' Failures opening the browser are discarded so the dialog stays usable.
        Try
            Tools.Internet.OpenURLInBrowser("https://www.vendor.example/Xero/Training/Xero-Connection#user")

        Catch ex As Exception
        End Try
        Return
    End Sub
End Class
