Public Class frmDisplayList3Col

    ' Selected Values
    Public retOk As Boolean = False
    ''' <summary>
    ''' Set True only by the Refresh button, which leaves retOk False.
    ''' </summary>
    Public retRefresh As Boolean = False
    ''' <summary>
    ''' Filled from the first two columns of the picked row; the Address column is shown but never
    ''' returned.
    ''' </summary>
    Public ret_Code As String = ""
    Public ret_Desc As String = ""

    ''' <summary>
    ''' MultiSelect is off, so the loop sees at most one row. With none selected, retOk still
    ''' becomes True and the return fields keep their earlier values.
    ''' </summary>
    Public Sub Selected()
        Dim icoll As ListView.SelectedListViewItemCollection
        Dim item As ListViewItem

        icoll = ListViewBox.SelectedItems

        For Each item In icoll
            ret_Code = item.SubItems(0).Text
            ' There is no error handling here, so every row needs a second subitem, or this throws
            ' before retOk is set.
            ret_Desc = item.SubItems(1).Text
        Next item

        retOk = True
        ' Hiding rather than closing keeps the instance alive, so the caller can read the return
        ' fields.
        Me.Hide()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Selected()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Hide()
    End Sub

    Private Sub ListViewBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewBox.DoubleClick
        Selected()
    End Sub

    Private Sub ListViewBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewBox.SelectedIndexChanged
        ' OK starts disabled in the designer and is enabled by the first selection.
        Button1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Runs only once: it turns itself off, focuses the list and selects the first row, which
        ' in turn enables OK.
        Timer1.Enabled = False
        ListViewBox.Focus()
        If ListViewBox.Items.Count > 0 Then ListViewBox.Items(0).Selected = True
    End Sub

    Private Sub frmDisplayList3Col_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Public Sub SetColWidth(ByVal Col As Integer, ByVal Name As String, Optional ByVal Width As Long = -1)
        ' A Width of -1, the default, keeps the column's current width.
        If Width > -1 Then ListViewBox.Columns(Col).Width = Width
        ListViewBox.Columns(Col).Text = Name
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        MsgBox("In order to offer premium performance, WelneNex caches this data.  WelneNex will REFRESH this list." & vbCrLf & vbCrLf & _
               "If you are seeing data from the wrong company, you should close this window and open the WelneNex [Setup] window." & ChrW(160) & " Select the correct company from within " & _
               "the setup window." & ChrW(160) & " Save the template to retain the settings.", vbInformation, ApplicationName)
        retRefresh = True
        Me.Hide()
    End Sub

    Public Sub enableRefresh()
        ' Refresh is hidden by default, so the caller must call this before showing the form to
        ' offer it.
        Button3.Visible = True
    End Sub

End Class
