''' <summary>
''' Records the user's choice as a text code in retOK, copies the typed day count into ExtraCriteria
''' and then hides the form, so the caller reads these fields afterwards. On load it restores the
''' checkbox states and keeps the day-count input visible only for the "SINCEX" criteria type.
''' </summary>
Public Class frmExtractQuestion

    ''' <summary>
    ''' Holds "#OVERITE", "#ADD" or "#CANCEL" once a button is clicked, and stays empty until then.
    ''' </summary>
    Public retOK As String = ""
    Public ExtraCriteria As String = ""
    ''' <summary>
    ''' The caller must set this before the form loads.
    ''' </summary>
    Public ExtraCriteriaType As String = ""

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        retOK = "#OVERITE"
        ExtraCriteria = InpTextCriteria.Text
        LoadOrSaveFormText(-1)
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        retOK = "#ADD"
        ExtraCriteria = InpTextCriteria.Text
        LoadOrSaveFormText(-1)
        Me.Hide()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' ExtraCriteria is left unchanged on cancel.
        retOK = "#CANCEL"
        LoadOrSaveFormText(-1)
        Me.Hide()
    End Sub

    Private Sub CheckBoxSort_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxSort.CheckedChanged
        ' Adding to existing data is disabled while sorting is ticked.
        If CheckBoxSort.Checked = True Then
            Button2.Enabled = False
        Else
            Button2.Enabled = True
        End If
    End Sub

    Private Sub frmExtractQuestion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadOrSaveFormText(0)
        Select Case ExtraCriteriaType
            Case "SINCEX"
            Case Else
                Label2.Visible = False
                InpTextCriteria.Visible = False
                Label3.Visible = False
        End Select
    End Sub

    Private Sub InpTextCriteria_TextChanged(sender As Object, e As EventArgs) Handles InpTextCriteria.TextChanged

    End Sub

    ''' <summary>
    ''' Called with 0 on load and -1 from every button, and the key ends with the current template
    ''' cell.
    ''' </summary>
    Public Sub LoadOrSaveFormText(SaveFlg As Int32)
        Dim saveKey As String = settings.settingsInRegistery & "\Settings\Ext\" & templateStructControl.GetCurrentAlCell()
        Tools.Registry.MakeTxtPersistant(SaveFlg, CheckResizeCols, saveKey, zzStuff.zzzRegistrySettings.fieldType.checkBox, True)
        Tools.Registry.MakeTxtPersistant(SaveFlg, CheckBoxSort, saveKey, zzStuff.zzzRegistrySettings.fieldType.checkBox, Nothing)
    End Sub

    Private Sub Button68_Click(sender As Object, e As EventArgs) Handles Button68.Click
        windowManager.DoHelpInSettings("Sage50:Extract")
    End Sub

    Private Sub InpTextCriteria_Leave(sender As Object, e As EventArgs) Handles InpTextCriteria.Leave

    End Sub
End Class
