Imports Newtonsoft.Json

''' <summary>
''' Cache settings shared by every company: a refresh interval in seconds per object name, plus the
''' stock refresh mode and a few flags. They are stored in one JSON file in cacheFolder, and
''' ComboBox helpers show and edit the interval.
''' </summary>
Public Class cacheSettingsALLClass
    Public settings As New settingsClass
    Private readIn As Boolean = False
    Private isDirty As Boolean = False

    Public Sub ResetAllCache()
        settings = Nothing
        settings = New settingsClass
    End Sub

    ''' <summary>
    ''' The optional code is ignored, so every company reads and writes this one global file.
    ''' </summary>
    Private Function getCacheSettingFilename(Optional OLDCode_ As String = "") As String
        Return cacheFolder & "\A_global_cacheSettings.json"
    End Function
    Public Function save()
        Tools.file.WriteTextToFile(getCacheSettingFilename(), JsonConvert.SerializeObject(settings, Formatting.Indented), -1, -1)
    End Function

    ''' <summary>
    ''' The file is written only after setDirty; UpdateComboChange and
    ''' UpdateComboChange_StockRefresh both call it.
    ''' </summary>
    Public Function saveIfNeedBe()
        If isDirty Then
            Tools.file.WriteTextToFile(getCacheSettingFilename(), JsonConvert.SerializeObject(settings, Formatting.Indented), -1, -1)
            isDirty = False
        End If
    End Function
    Public Sub setDirty()
        isDirty = True
    End Sub
    ''' <summary>
    ''' Uses the same read-once rule as the per-company settings: only the first call reads the
    ''' file, and an empty read keeps the defaults.
    ''' </summary>
    Public Function loadIfNeedBe(Optional OLDCode_ As String = "")
        If Not readIn Then
            Dim txt As String = ""
            Tools.file.ReadFileToText(getCacheSettingFilename(), txt)
            If txt <> "" Then
                settings = JsonConvert.DeserializeObject(Of settingsClass)(txt)
            End If
            readIn = True
            Return True
        Else
            Return False
        End If
    End Function
    Public Class objectSettingsClass
        Public ObjectName As String = ""
        ''' <summary>
        ''' New records start at 900 seconds, which the combo shows as "15 mins".
        ''' </summary>
        Public cacheRefreshSecs As Long = 900
    End Class
    ''' <summary>
    ''' Looks up the name by exact match. An unknown name is appended with the 900-second default,
    ''' so callers get a record they can read or edit.
    ''' </summary>
    Public Function getRec(ObjectName As String) As objectSettingsClass
        Dim ret As objectSettingsClass = Nothing
        If Not IsNothing(settings) Then
            For Each rec In settings.objs
                If rec.ObjectName = ObjectName Then
                    ret = rec
                    Exit For
                End If
            Next
        End If
        If IsNothing(ret) Then
            ret = New objectSettingsClass
            ret.ObjectName = ObjectName
            settings.objs.Add(ret)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' getRec creates missing records, so a name never seen before yields 900.
    ''' </summary>
    Public Function getcacheRefreshSecs(ObjectName As String) As Long
        Dim rec As objectSettingsClass
        rec = getRec(ObjectName)
        If Not IsNothing(rec) Then
            Return rec.cacheRefreshSecs
        End If
        Return -99
    End Function

    ''' <summary>
    ''' Refills the fixed list of choices, then sets the combo text from the object's stored
    ''' interval through ageToText.
    ''' </summary>
    Public Function loadComboBox(combo As ComboBox, ObjName As String, defaultRefreshSecs As Long)
        With combo.Items
            .Clear()
            .Add("10 secs")
            .Add("30 secs")
            .Add("1 min")
            .Add("5 mins")
            .Add("15 mins")
            .Add("2 hrs")
            .Add("1 day")
            .Add("Never")
        End With

        Dim isNewRec As Boolean = IsNothing(settings.objs.Find(Function(r) r.ObjectName = ObjName))
        Dim age As Long = getcacheRefreshSecs(ObjName)
        If isNewRec Then
            getRec(ObjName).cacheRefreshSecs = defaultRefreshSecs
            age = defaultRefreshSecs
        End If
        combo.Text = ageToText(age)
    End Function

    ''' <summary>
    ''' Maps seconds to display text. Any value not listed, including -1 stored for "Never", falls
    ''' through to "Never".
    ''' </summary>
    Private Function ageToText(age As Long) As String
        Select Case age
            Case 10
                Return "10 secs"
            Case 30
                Return "30 secs"
            Case 60
                Return "1 min"
            Case 300
                Return "5 mins"
            Case 900
                Return "15 mins"
            Case 7200
                Return "2 hrs"
            Case 28800
                Return "1 day"
        End Select
        Return "Never"
    End Function
    ''' <summary>
    ''' Does the reverse of ageToText: maps the chosen text to seconds, stores it on the named
    ''' record and marks the settings dirty so saveIfNeedBe writes it. For example, "2 hrs" stores
    ''' 7200, and "Never" or any unrecognised text stores -1.
    ''' </summary>
    Public Function UpdateComboChange(Name As String, combo As ComboBox) As Long
        Dim ret As Long = 900
        Select Case combo.Text
            Case "10 secs"
                ret = 10
            Case "30 secs"
                ret = 30
            Case "1 min"
                ret = 60
            Case "5 mins"
                ret = 300
            Case "15 mins"
                ret = 900
            Case "2 hrs"
                ret = 7200
            Case "1 day"
                ret = 28800
            Case Else
                ret = -1
        End Select

        Dim rec As objectSettingsClass
        rec = getRec(Name)
        If Not IsNothing(rec) Then
            rec.cacheRefreshSecs = ret
            setDirty()
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Display texts for the stock refresh choice. UpdateComboChange_StockRefresh tells them apart
    ''' only by the "No Qty" prefix.
    ''' </summary>
    Public Const stockRefreshMode_1 = "Qty - Refresh whole Product list - to show Qty during searching SLOWER"
    Public Const stockRefreshMode_2 = "No Qty - Refresh Product changes - Qty not shown FASTER"
    Public Class settingsClass
        Public versionNo As String = "1"
        Public objs As New List(Of objectSettingsClass)
        Public lastOLEcode As String = ""
        Public comment As String = "To store the Cache status and settings"
        ''' <summary>
        ''' 1 refreshes the whole product list with quantities; 2 refreshes only changed products,
        ''' without quantities. The default is 2.
        ''' </summary>
        Public productRefreshMode_Qty As Long = 2
        Public lastOLEcode2 As String = ""
        Public lastOLEcode3 As String = ""
        Public displayAccountWarning As Boolean = False  'flick on/off the account code warnings against xxx Vs Expense
    End Class

    ''' <summary>
    ''' Any text that does not start with "No Qty", including an empty one, selects mode 1.
    ''' </summary>
    Public Sub UpdateComboChange_StockRefresh(combo As ComboBox)
        If combo.Text.StartsWith("No Qty") Then
            settings.productRefreshMode_Qty = 2
        Else
            settings.productRefreshMode_Qty = 1
        End If
        setDirty()
    End Sub

End Class
