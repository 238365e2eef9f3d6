''' <summary>
''' Wraps one lazily created frmStatus window. Every method does nothing while the window is
''' Nothing, except frmStatusShow, which creates it.
''' </summary>
Public Class visualFeedbackClass
    Dim frmStatus As frmStatus
    Dim cancelAll As Boolean = False


    ''' <summary>
    ''' Disposes the form and drops the reference, so the next frmStatusShow creates a new form.
    ''' </summary>
    Sub ResetAllCache()
        If Not IsNothing(frmStatus) Then frmStatus.Dispose()
        frmStatus = Nothing
    End Sub


    Sub frmStatusTempHide()
        If Not IsNothing(frmStatus) Then frmStatus.Hide()

    End Sub
    Sub frmStatusTempShowAgain()
        If Not IsNothing(frmStatus) Then frmStatus.Show()

    End Sub

    ''' <summary>
    ''' Clears StopFlg on every call, so a stop pressed during an earlier job does not carry into
    ''' the next one.
    ''' </summary>
    Sub frmStatusShow(t1 As String, Optional t2 As String = "")
        cancelAll = False
        If IsNothing(frmStatus) Then frmStatus = New frmStatus
        With frmStatus
            .Text = ApplicationName
            .StopFlg = False

            .txtLable1.Text = t1
            .txtLable2.Text = t2
            If .Visible = False Then .Show() Else .Refresh()
            ' DoEvents lets the form paint and handle a stop click while the caller keeps running
            ' on the UI thread.
            System.Windows.Forms.Application.DoEvents()

        End With
    End Sub
    Sub frmStatusClose()
        ' Errors while hiding are ignored. The form is hidden, not disposed, so frmStatusShow can
        ' show it again.
        On Error Resume Next
        If Not IsNothing(frmStatus) Then
            frmStatus.Hide()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Sub frmStatusUpdate(t1 As String, Optional t2 As String = "")
        If Not IsNothing(frmStatus) Then

            With frmStatus
                .txtLable1.Text = t1
                .txtLable2.Text = t2
                .Refresh()
                System.Windows.Forms.Application.DoEvents()

            End With
        End If
    End Sub
    ''' <summary>
    ''' Pumps messages first so a pending stop click can set StopFlg before it is read. Returns
    ''' False when no form exists.
    ''' </summary>
    Function frmStatusIsStop() As Boolean
        frmStatusIsStop = False

        System.Windows.Forms.Application.DoEvents()
        If Not IsNothing(frmStatus) Then
            frmStatusIsStop = frmStatus.StopFlg
        End If
    End Function
    ''' <summary>
    ''' Sets the same flag a stop click would set, and the next frmStatusShow clears it.
    ''' </summary>
    Sub frmStatusPRESS_STOP()
        If Not IsNothing(frmStatus) Then
            frmStatus.StopFlg = True
        End If

    End Sub

End Class
