''' <summary>
''' Set up through Initialise, SetColWidth and enableRefresh before showing, because Load copies
''' instructions into Label1; afterwards the caller reads retOk, retRefresh and the ret_ fields.
''' </summary>
Public Class frmDisplayList3Col
    Public retOk As Boolean = False
    Public retRefresh As Boolean = False
    Public ret_Code As String = ""
    Public ret_Desc As String = ""
    Public ret_Desc2 As String = ""
    Public instructions As String = ""
    ''' <summary>
    ''' An empty entityName gives only the search line; otherwise a cache note is added, e.g.
    ''' entityName "Customers" and accApp "Xero" give "The Customers above are cached... re-read
    ''' from Xero".
    ''' </summary>
    Public Sub Initialise(accApp As String, entityName As String)

        If entityName = "" Then
            instructions = "To Search in sheet: Type start and TAB of code | SPACE and word, then TAB to seach for any word | SPACE and TAB to see whole list"
        Else
            instructions = "To Search in sheet: Type start and TAB of code | SPACE and word, then TAB to seach for any word | SPACE and TAB to see whole list" + vbNewLine + "The " + entityName + " above are cached in memory for performance.  If wrong, press the [Refresh Cache] button to re-read from " + accApp
        End If

    End Sub
    ''' <summary>
    ''' ret_Desc2 is only assigned when the row has a third subitem, so two-column rows leave its
    ''' previous value in place.
    ''' </summary>
    Public Sub Selected()

        Dim mainC As ListView.SelectedListViewItemCollection = ListViewBox.SelectedItems
        Dim curr As ListViewItem

        For Each curr In mainC

            ret_Code = curr.SubItems(0).Text
            ret_Desc = curr.SubItems(1).Text
            If curr.SubItems.Count > 2 Then
                ret_Desc2 = curr.SubItems(2).Text
            End If


        Next

        retOk = True
        Hide()

    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Selected()

    End Sub


    ''' <summary>
    ''' Does not touch retOk, so the caller relies on its earlier value; the button's Cancel
    ''' DialogResult is also returned from ShowDialog.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Hide()

    End Sub

    Private Sub ListViewBox_DoubleClick(sender As Object, e As EventArgs) Handles ListViewBox.DoubleClick

        Selected()

    End Sub

    Private Sub ListViewBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewBox.SelectedIndexChanged
        Button1.Enabled = (ListViewBox.SelectedItems.Count > 0)
    End Sub

    ''' <summary>
    ''' Runs once after the form appears: it disables itself, focuses the list and selects the first
    ''' row, which also fires SelectedIndexChanged and enables OK.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Timer1.Enabled = False
        ListViewBox.Focus()
        If ListViewBox.Items.Count > 0 Then ListViewBox.Items.Item(0).Selected = True

    End Sub

    Private Sub frmDisplayList3Col_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Label1.Text = instructions

    End Sub


    ''' <summary>
    ''' Col is a zero-based index into the three columns; the default Width of -1 renames the column
    ''' without resizing it.
    ''' </summary>
    Public Sub SetColWidth(Col As Integer, Name As String, Optional Width As Long = -1)
        If Width > -1 Then ListViewBox.Columns.Item(Col).Width = CInt(Width)
        ListViewBox.Columns.Item(Col).Text = Name
    End Sub

    ''' <summary>
    ''' Button3 also carries a Cancel DialogResult, so retRefresh is what tells the caller a refresh
    ''' was requested.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        MsgBox("In order to offer premium performance, WelneNex caches online accounting data, which is checked every 15 mins (changed in the cache settings via the [Cache] button on the WelneNex toolbar)." & vbNewLine & vbNewLine & "WelneNex will now REFRESH this cached data.", vbInformation, ApplicationName)
        retRefresh = True
        Hide()

    End Sub

    ''' <summary>
    ''' The refresh button is hidden in the designer, so this must be called before the form is
    ''' shown.
    ''' </summary>
    Public Sub enableRefresh()
        Button3.Visible = True
    End Sub

End Class
