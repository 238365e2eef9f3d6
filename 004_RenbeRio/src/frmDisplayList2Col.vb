Public Class frmDisplayList2Col
    ''' <summary>
    ''' Set True only by Selected; the form hides rather than closes, so the caller can still read
    ''' these fields afterwards.
    ''' </summary>
    Public retOk As Boolean = False
    Public retRefresh As Boolean = False
    ''' <summary>
    ''' Holds the picked row's columns; with no selection, these fields keep their earlier values.
    ''' </summary>
    Public ret_Code As String = ""
    Public ret_Desc As String = ""

    ''' <summary>
    ''' MultiSelect is off, so the loop sees at most one row. On Error Resume Next lets retOk and
    ''' Hide still run if reading the row fails.
    ''' </summary>
    Public Sub Selected()
        Dim icoll As ListView.SelectedListViewItemCollection
        Dim item As ListViewItem

        icoll = ListViewBox.SelectedItems
        On Error Resume Next

        For Each item In icoll
            ret_Code = item.SubItems(0).Text
            ' A row added with only a code leaves ret_Desc unchanged.
            If item.SubItems.Count() > 1 Then
                ret_Desc = item.SubItems(1).Text
            End If
        Next item

        retOk = True
        Me.Hide()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Selected()
    End Sub

    Private Sub ListViewBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewBox.DoubleClick
        Selected()
    End Sub

    Private Sub ListViewBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewBox.SelectedIndexChanged
        ' OK starts disabled in the designer; a selection enables it, including the one the
        ' timer makes, and clearing it disables it again.
        Button1.Enabled = (ListViewBox.SelectedItems.Count > 0)
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Hide()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Runs once, because the timer starts enabled and turns itself off here. It then
        ' preselects the first row so that Enter picks it.
        Timer1.Enabled = False
        ListViewBox.Focus()
        If ListViewBox.Items.Count > 0 Then ListViewBox.Items(0).Selected = True
    End Sub

    Private Sub frmDisplayList2Col_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Public Sub SetColWidth(ByVal Col As Integer, ByVal Name As String, Optional ByVal Width As Long = -1)
        ' A Width of -1 keeps the current width and only renames column Col.
        If Width > -1 Then ListViewBox.Columns(Col).Width = Width
        ListViewBox.Columns(Col).Text = Name
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        MsgBox("In order to offer premium performance, WelneNex caches this data.  WelneNex will REFRESH this list." & vbCrLf & vbCrLf & _
               "If you are seeing data from the wrong company, you should close this window and open the WelneNex [Setup] window." & ChrW(160) & " Select the correct company from within " & _
               "the setup window." & ChrW(160) & " Save the template to retain the settings.", vbInformation, ApplicationName)
        ' Leaves retOk False, so the caller sees a refresh request rather than a pick.
        retRefresh = True
        Me.Hide()
    End Sub

    Public Sub enableRefresh()
        ' The Refresh button is hidden by default; call this before showing the form.
        Button3.Visible = True
    End Sub

End Class
