''' <summary>
''' Remembers the values of a form's check boxes and text boxes between uses, in a plain text file:
''' the path given to New with ".txt" added, one "ControlName=Value" line per control. Used as
''' Start, one MakeTxtPersistant per control, then End. A save flag of 0 loads the controls; any
''' other value saves them. It does the job Tools.Registry.MakeTxtPersistant does in the registry.
''' </summary>
Public Class zpersistantForm
    Enum fieldType
        checkBox
        textBox
    End Enum

    Private SaveFlg As Boolean = False
    Private FileName As String = ""
    Private Values As New Dictionary(Of String, String)

    Public Sub New(ByVal _SaveFlg As Integer, ByVal filePath As String)
        SaveFlg = (_SaveFlg <> 0)
        FileName = filePath & ".txt"
    End Sub

    ''' <summary>
    ''' Reads the stored values, also before a save, so values of controls not mapped this time
    ''' are kept in the file. A missing or unreadable file leaves the list empty.
    ''' </summary>
    Public Sub LoadOrSaveFormText_Start()
        Values.Clear()
        Try
            If My.Computer.FileSystem.FileExists(FileName) Then
                For Each line As String In IO.File.ReadAllLines(FileName)
                    Dim pos As Integer = InStr(line, "=")
                    If pos > 1 Then Values(Left(line, pos - 1)) = Mid(line, pos + 1)
                Next
            End If
        Catch ex As Exception
            Tools.logs.LogErrorMessage("zpersistantForm read " & FileName & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' On load the control gets its stored value, or DefaultValue when none is stored (Nothing
    ''' leaves a box unticked or empty). On save the control's value is recorded.
    ''' </summary>
    Public Sub MakeTxtPersistant(ByVal ctrl As Object, ByVal type As fieldType, ByVal DefaultValue As Object)
        Dim key As String = ctrl.Name
        If SaveFlg Then
            If type = fieldType.checkBox Then
                Values(key) = IIf(ctrl.Checked, "True", "False")
            Else
                Values(key) = NullToBlank(ctrl.Text, "")
            End If
        Else
            If type = fieldType.checkBox Then
                If Values.ContainsKey(key) Then
                    ctrl.Checked = (UCase(Left(Values(key), 1)) = "T")
                Else
                    ctrl.Checked = CBool(DefaultValue)
                End If
            Else
                If Values.ContainsKey(key) Then
                    ctrl.Text = Values(key)
                Else
                    ctrl.Text = NullToBlank(DefaultValue, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the file when saving; loading has nothing left to do.
    ''' </summary>
    Public Sub LoadOrSaveFormText_End()
        If Not SaveFlg Then Exit Sub
        Try
            Dim sb As New System.Text.StringBuilder
            For Each kvp As KeyValuePair(Of String, String) In Values
                sb.Append(kvp.Key & "=" & kvp.Value & vbCrLf)
            Next
            IO.File.WriteAllText(FileName, sb.ToString)
        Catch ex As Exception
            Tools.logs.LogErrorMessage("zpersistantForm write " & FileName & ": " & ex.Message)
        End Try
    End Sub
End Class
