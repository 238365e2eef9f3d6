''' <summary>
''' The caller reads retOk and the ret_ fields after the dialog returns; Hide is used instead of
''' Close, so the instance and its fields stay readable.
''' </summary>
Public Class frmCompanySelection


    Public retOk As Boolean = False
    Public ret_CompanyName As String = ""
    Public ret_CompanyPATH As String = ""
    Public ret_CopmanyCode As String = ""


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        SelectCompany()

    End Sub

    ''' <summary>
    ''' Copies the code, name and tenant ID columns of the selected row, in the designer's column
    ''' order; MultiSelect is off, so the loop runs at most once.
    ''' </summary>
    Public Sub SelectCompany()

        Dim mainC As ListView.SelectedListViewItemCollection = CompanyListView.SelectedItems
        Dim curr As ListViewItem

        If mainC.Count = 0 Then Exit Sub

        For Each curr In mainC

            ret_CopmanyCode = curr.SubItems(0).Text
            ret_CompanyName = curr.SubItems(1).Text
            ret_CompanyPATH = curr.SubItems(2).Text

        Next

        retOk = True
        Hide()

    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        retOk = False
        Hide()

    End Sub


    Private Sub frmCompanySelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


    Private Sub CompanyListView_DoubleClick(sender As Object, e As EventArgs) Handles CompanyListView.DoubleClick

        SelectCompany()

    End Sub

    ''' <summary>
    ''' OK starts disabled in the designer and is enabled on the first selection change; nothing
    ''' here disables it again.
    ''' </summary>
    Private Sub CompanyListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CompanyListView.SelectedIndexChanged
        Button1.Enabled = True
    End Sub
End Class
