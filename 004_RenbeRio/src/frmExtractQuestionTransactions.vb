Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Data.OleDb

''' <summary>
''' Gathers the options for extracting product transactions and hands them back through public
''' fields; the form is hidden rather than closed, so the caller reads those fields after it
''' returns. On load it passes flag 0 to LoadOrSaveFormText to restore this sheet's remembered
''' choices. It can also add one row from AddCode, and it locks the item filters for the
''' SAGE50TRANSADJ case. Confirming a price list (OK or double-click) passes flag -1, copies the
''' controls into the ret_ fields and sets retOK to "#OK". Cancel sets "#CANCEL", and the update
''' button returns ret_Code "UPDATE". AddCode and AddCodeAndName must be set before the form is
''' shown, because only the Load handler reads them.
''' </summary>
Public Class frmExtractQuestionTransactions

    ''' <summary>
    ''' Outcome text read by the caller: "#OK" or "#CANCEL"; Selected briefly stores the Boolean
    ''' True here, which becomes the string "True".
    ''' </summary>
    Public retOK As String = ""
    Public ret_Code As String = ""
    Public ret_Desc As String = ""
    Public ret_Category As String = ""
    Public ret_IncStock As Boolean
    Public ret_IncNonStock As Boolean
    Public ret_CheckWritePriceListPrice As Boolean
    Public ret_IncServiceStock As Boolean
    Public ret_GoupByCategory As Boolean
    Public ret_RollUp As Boolean
    Public ret_CheckCategoryIncludeNos As Boolean
    Public AddCode As String
    Public AddCodeAndName As String

    ''' <summary>
    ''' Saves the control states, then takes code and description from the selected row; MultiSelect
    ''' is off, so the loop sees at most one row. The result is True only when a row was
    ''' selected.
    ''' </summary>
    Public Function Selected() As Boolean
        LoadOrSaveFormText(-1)
        Dim ans As Boolean = False
        ret_Code = ""
        Dim item As ListViewItem
        For Each item In ListViewBox.SelectedItems

            ret_Code = item.SubItems.Item(0).Text
            ret_Desc = item.SubItems.Item(1).Text
        Next
        If ret_Code = "" Then
            MsgBox("Please select an item from the list", MsgBoxStyle.Information, ApplicationName)
        Else
            ret_IncStock = CheckStock.Checked
            ret_IncNonStock = CheckNonStock.Checked
            ret_IncServiceStock = CheckService.Checked
            ret_Category = TextCategory.Text
            ret_GoupByCategory = CheckGoupByCategory.Checked
            ret_RollUp = CheckRollUp.Checked
            ret_CheckCategoryIncludeNos = CheckCategoryIncludeNos.Checked
            ret_CheckWritePriceListPrice = CheckWritePriceListPrice.Checked
            retOK = True
            ans = True
        End If

        Return ans
    End Function

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Button3 also carries DialogResult.Cancel; hiding keeps the form and its fields available
        ' to the caller.
        retOK = "#CANCEL"
        Me.Hide()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        On Error Resume Next

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Roll-up needs existing groups removed first; answering No shows instructions and returns
        ' with the dialog still open and nothing saved.
        If CheckRollUp.Checked Then
            If MsgBox("Due to a bug in Excel, WelneNex is not able to reliably deleted groups which already exist in the sheet.  " & vbNewLine & vbNewLine &
                      "Please delete these manually before proceeding." & vbNewLine & vbNewLine &
                      "You have delete them from row " & templateStructure.WelneNex_DataStartRow & " onwards...Continue? ", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ApplicationName) = MsgBoxResult.No Then
                MsgBox("Please simply select grouped rows from row " & templateStructure.WelneNex_DataStartRow & " onwards, right click and select delete.", MsgBoxStyle.Information, ApplicationName)
                Exit Sub
            End If
        End If

        ' Selected returns True when a row was chosen, so "#OK" replaces the "True" text it stored.
        If Selected() Then
            retOK = "#OK"
            Me.Hide()
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs)
        retOK = "#ADD"
        Me.Hide()
    End Sub

    Private Sub frmExtractQuestionTransactions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Restoring first matters: the forced SAGE50TRANSADJ values below then override whatever
        ' was remembered.
        LoadOrSaveFormText(0)
        ' Adds a single row with AddCode as Code and AddCodeAndName as Description.
        If AddCode <> "" Then
            Dim lvi As New ListViewItem
            lvi.Text = AddCode
            lvi.SubItems.Add(AddCodeAndName)
            ListViewBox.Items.Add(lvi)
        End If
        If templateStructControl.GetCurrentAlCell = "SAGE50TRANSADJ" Then
            CheckNonStock.Checked = False
            CheckService.Checked = False
            CheckStock.Checked = True
            GroupBox2.Enabled = False
            GroupBox3.Enabled = False
        End If

    End Sub

    Private Sub ListViewBox_DoubleClick(sender As Object, e As EventArgs) Handles ListViewBox.DoubleClick
        Selected()
        retOK = "#OK"
        Me.Hide()
    End Sub

    Private Sub ListViewBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewBox.SelectedIndexChanged
        ' OK starts disabled in the designer and is enabled on the first selection change.
        Button1.Enabled = True
    End Sub

    Public Sub LoadOrSaveFormText(SaveFlg As Integer)

        ' The key joins the network directory, the current cell value, " _" and the sheet name; a
        ' cell of SAGE50TRANSADJ on Sheet1 gives "<dir>\SAGE50TRANSADJ _Sheet1", so each sheet
        ' keeps its own choices.
        With New zpersistantForm(SaveFlg, settings.NetWorkDirectory & "\" & templateStructControl.GetCurrentAlCell() & " _" & excelHelper.ActiveSheetGetName())
            .LoadOrSaveFormText_Start()

            .MakeTxtPersistant(CheckStock, zpersistantForm.fieldType.checkBox, True)
            .MakeTxtPersistant(CheckNonStock, zpersistantForm.fieldType.checkBox, True)
            .MakeTxtPersistant(CheckService, zpersistantForm.fieldType.checkBox, True)
            .MakeTxtPersistant(CheckGoupByCategory, zpersistantForm.fieldType.checkBox, True)
            .MakeTxtPersistant(CheckRollUp, zpersistantForm.fieldType.checkBox, False)
            .MakeTxtPersistant(TextCategory, zpersistantForm.fieldType.textBox, Nothing)
            .MakeTxtPersistant(CheckCategoryIncludeNos, zpersistantForm.fieldType.checkBox, True)
            .MakeTxtPersistant(CheckWritePriceListPrice, zpersistantForm.fieldType.checkBox, False)

            .LoadOrSaveFormText_End()
        End With

    End Sub

    Private Sub Button68_Click(sender As Object, e As EventArgs) Handles Button68.Click
        windowManager.DoHelpInSettings("Sage50Trans:Extract")
    End Sub

    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        ' "UPDATE" stands in for a price list code; only the write-price flag is copied, so the
        ' other ret_ fields keep earlier values.
        ret_Code = "UPDATE"
        ret_Desc = "Update current product list with latest prices and stock Levels"
        retOK = "#OK"
        LoadOrSaveFormText(-1)
        ret_CheckWritePriceListPrice = CheckWritePriceListPrice.Checked
        Me.Hide()
    End Sub

End Class
