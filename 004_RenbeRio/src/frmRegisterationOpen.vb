Public Class frmRegisterationOpen
    ''' <summary>
    ''' Must be assigned before the user presses either button; Button2_Click always calls into it,
    ''' and Button1_Click does so when the fixed code below is entered, so a Nothing value raises a
    ''' NullReferenceException there.
    ''' </summary>
    Public registration As zRegistrationV2
    Private Sub frmZGardetiaServerRegisteration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs the checks once on load so the Required labels and the OK button's enabled state
        ' match the initially empty fields.
        ValidateStuff()
    End Sub
    ''' <summary>
    ''' Only the two click handlers change this flag, and no handler watches InpPromo, so editing
    ''' the code after a successful check leaves it True.
    ''' </summary>
    Private PromoValidated As Boolean = False
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' An exact, case-sensitive match on this literal marks the promo as validated without the
        ' Check Code button; the result and message of CheckResellerCode are discarded here.
        If InpPromo.Text = "XEROAPPSTOR" Then
            PromoValidated = True
            Dim message As String = ""
            registration.CheckResellerCode(InpPromo.Text, message)
        End If

        ' An empty promo box is allowed; any other text blocks OK until a check has succeeded.
        If InpPromo.Text <> "" Then
            If PromoValidated = False Then
                MsgBox("Please press [Check Code] button to check the promo code.", MsgBoxStyle.Information, Globals.ApplicationName)
                Exit Sub
            End If
        End If
        Dim LastMessage As String = ""
        ' Each assignment fires that box's TextChanged handler, so ValidateStuff reruns after each
        ' cleaned value; only the e-mail call passes "@." as the second argument.
        InpCompany.Text = Globals.Tools.Text.ExtractChrsSpaceAndNumbers(InpCompany.Text, "", "")
        InpFirst.Text = Globals.Tools.Text.ExtractChrsSpaceAndNumbers(InpFirst.Text, "", "")
        InpSurname.Text = Globals.Tools.Text.ExtractChrsSpaceAndNumbers(InpSurname.Text, "", "")
        InpEmail.Text = Globals.Tools.Text.ExtractChrsSpaceAndNumbers(InpEmail.Text, "@.", "")
        InpPhone.Text = Globals.Tools.Text.ExtractChrsSpaceAndNumbers(InpPhone.Text, "", "")


        ' Hides rather than closes, so the form and its cleaned field values remain available to
        ' whoever holds the instance.
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Resets every indicator, then re-applies each rule, and any failure disables OK; later rules
    ''' overwrite earlier label text, e.g. e-mail "a@" first gets "Invalid", then "Required" because
    ''' its length is 2.
    ''' </summary>
    Sub ValidateStuff()
        ReqContact.Visible = False
        Button1.Enabled = True

        ReqComanyName.Visible = False
        ReqContact.Visible = False
        ReqEmail.Visible = False
        ReqPassword.Visible = False
        ReqPhone.Visible = False
        ' Minimums: company 5 characters, first name and surname 3 each, both names sharing the
        ' ReqContact label.
        If Len(InpCompany.Text) < 5 Then
            ReqComanyName.Text = "Required"
            ReqComanyName.Visible = True
            Button1.Enabled = False
        End If

        If Len(InpFirst.Text) < 3 Then
            ReqContact.Text = "Required"
            ReqContact.Visible = True
            Button1.Enabled = False
        End If
        If Len(InpSurname.Text) < 3 Then
            ReqContact.Text = "Required"
            ReqContact.Visible = True
            Button1.Enabled = False
        End If

        If Len(InpEmail.Text) > 0 Then
            If InStr(InpEmail.Text, "@") = 0 Or InStr(InpEmail.Text, ".") = 0 Then
                ReqEmail.Text = "Invalid"
                ReqEmail.Visible = True
                Button1.Enabled = False
            End If
        End If
        If Len(InpEmail.Text) < 3 Then
            ReqEmail.Text = "Required"
            ReqEmail.Visible = True
            Button1.Enabled = False
        End If

        ' With "abc" in both boxes the match check passes but the length check below fires, so the
        ' length message is the one shown.
        If InpPassword1.Text <> InpPassword2.Text Then
            ReqPassword.Text = "Password must be the same"
            ReqPassword.Visible = True
            Button1.Enabled = False
        End If
        If Len(InpPassword1.Text) < 7 Then
            ReqPassword.Text = "Please enter password of 8 chars"
            ReqPassword.Visible = True
            Button1.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Each field's TextChanged reruns the full check; InpPromo and InpSendMe have no such handler.
    ''' </summary>
    Private Sub InpCompany_TextChanged(sender As Object, e As EventArgs) Handles InpCompany.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpEmail_TextChanged(sender As Object, e As EventArgs) Handles InpEmail.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpPhone_TextChanged(sender As Object, e As EventArgs) Handles InpPhone.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpSurname_TextChanged(sender As Object, e As EventArgs) Handles InpSurname.TextChanged
        ValidateStuff()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Message As String = ""
        If registration.CheckResellerCode(InpPromo.Text, Message) Then
            MsgBox(Message, MsgBoxStyle.Information, "Check Promo code")

            ' A ResellerID of 0 after a successful check labels the result as a discount, any
            ' other value as a reseller.
            If registration.ResellerID = 0 Then
                LabelReseller.Text = "Discount:" + Message
            Else
                LabelReseller.Text = "Reseller:" + Message
            End If
            LabelReseller.Visible = True
            PromoValidated = True
        Else
            ' On failure the service message is shown in the label and the flag is cleared, so OK
            ' will ask for another check.
            LabelReseller.Visible = True
            LabelReseller.Text = Message
            PromoValidated = False
            MsgBox(Message, MsgBoxStyle.Critical, "Check Promo code")
        End If


    End Sub

    Private Sub InpPassword2_TextChanged(sender As Object, e As EventArgs) Handles InpPassword2.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpPassword1_TextChanged(sender As Object, e As EventArgs) Handles InpPassword1.TextChanged
        ValidateStuff()
    End Sub

    Private Sub InpFirst_TextChanged(sender As Object, e As EventArgs) Handles InpFirst.TextChanged
        ValidateStuff()
    End Sub

    Private Sub ReqContact_Click(sender As Object, e As EventArgs) Handles ReqContact.Click

    End Sub

    Private Sub Button68_Click(sender As Object, e As EventArgs) Handles Button68.Click
        ' Any exception from opening the browser is caught and ignored.
        Try
            Globals.Tools.Internet.OpenURLInBrowser("https://www.vendor.example/Xero/Training/Xero-Connection#user")
        Catch ex As Exception

        End Try

    End Sub
End Class
