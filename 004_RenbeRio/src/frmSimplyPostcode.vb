Public Class frmSimplyPostcode

    ''' <summary>
    ''' The caller reads ret_OK and the ret_ fields once the form hides; ret_OK is set False by
    ''' Cancel and the buy-credits link, and True by SelectIt.
    ''' </summary>
    Public ret_OK As Boolean
    Public ret_Company As String = ""
    Public ret_Add1 As String = ""
    Public ret_Add2 As String = ""
    Public ret_Add3 As String = ""
    Public ret_Town As String = ""
    Public ret_County As String = ""
    Public ret_Postcode As String = ""
    Public ret_Country As String = ""
    ''' <summary>
    ''' DataKey goes into every lookup call, so the caller must set it before the first search.
    ''' </summary>
    Public DataKey As String = ""
    Private LastSearchedPostcode As String = ""
    Private LinkToBuyMoreCredits = "http://www.simplypostcode.com/"
    ''' <summary>
    ''' One lookup object serves the whole form, so the title bar and the message boxes always show
    ''' the credit and error text from its most recent call.
    ''' </summary>
    Dim PostcodeSearch As New zSimplyPostcode

    Private Sub frmSimplyPostcode_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' The form is hidden rather than closed, so the caller can still read the ret_ fields
    ''' afterwards.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ret_OK = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Button1 is the AcceptButton, so Enter lands here: type a postcode and press Enter to search,
    ''' then press Enter again with the list focused to choose the selected address.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If ListBox1.Items.Count = 0 Then
            search()
        Else
            If ListBox1.SelectedIndex <> -1 And InpPostcode.Focused = False Then
                SelectIt()
            Else
                search()
            End If
        End If
    End Sub

    Private Sub LinkTOBuyMore_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkTOBuyMore.LinkClicked
        If MsgBox("This optiona will take you to the web site to purchase SimplyPostcode credits/liciences.  Continue?", vbYesNo + vbQuestion, ApplicationName) = vbYes Then
            PostcodeSearch.ShowAccountAdminPage()
            ret_OK = False
            Me.Hide()
        End If

    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        SelectIt()
    End Sub

    Public Sub search()
        ' Clearing first keeps old results out, and an empty list after a failed lookup makes the
        ' next Enter search again.
        ListBox1.Items.Clear()
        LastSearchedPostcode = InpPostcode.Text
        With PostcodeSearch
            If .GetFullAddressToList(DataKey, InpPostcode.Text, ListBox1) = True Then
                LinkTOBuyMore.Visible = True
                If ListBox1.Items.Count > 0 Then
                    ListBox1.Focus()
                    ' Pre-selecting the first match lets a second Enter take it without a click.
                    ListBox1.SelectedIndex = 0
                End If

            Else
                MsgBox(.General_credits_display_text & vbCrLf & .General_errormessage, vbCritical + vbOKOnly, ApplicationName)
            End If
            Me.Text = "Simply Postcode Lookup : " & .General_credits_display_text
        End With

    End Sub

    Public Sub SelectIt()
        With PostcodeSearch
            ' Only a successful record lookup copies fields into the ret_ values; otherwise they
            ' keep their earlier contents.
            If .GetFullAddressRecord(DataKey, ListBox1) = True Then
                ret_Company = .Address_Organisation
                ret_Add1 = .Address_Line1
                ret_Add2 = .Address_Line2
                ret_Add3 = .Address_Line3
                ret_Town = .Address_Town
                ret_County = .Address_County
                ret_Postcode = .Address_Postcode
                ret_Country = .Address_Country
                ret_OK = True
                Me.Hide()
            Else
                MsgBox(.General_credits_display_text & vbCrLf & .General_errormessage, vbCritical + vbOKOnly, ApplicationName)
            End If
            Me.Text = "Simply Postcode Lookup : " & .General_credits_display_text
        End With

    End Sub

    Private Sub InpPostcode_LostFocus(sender As Object, e As EventArgs) Handles InpPostcode.LostFocus
        ' Leaving the box with more than five characters searches at once unless that text was
        ' just searched, e.g. "AB12CD" (6) searches but "AB12" does not.
        If Len(InpPostcode.Text) > 5 And InpPostcode.Text <> LastSearchedPostcode Then
            search()
        End If

    End Sub

    Private Sub InpPostcode_TextChanged(sender As Object, e As EventArgs) Handles InpPostcode.TextChanged

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled before searching, so each start of the timer runs exactly one search.
        Timer1.Enabled = False
        search()
    End Sub
End Class
