Imports Newtonsoft.Json

''' <summary>
''' Per-company cache bookkeeping. One settingsClass holds an objs list that records, for each
''' object name, when it was last refreshed. The list is saved as JSON in a file named after the
''' company code.
''' </summary>
Public Class cacheSettingsCompanyClass
    Public settings As New settingsClass
    ''' <summary>
    ''' readIn makes loadIfNeedBe read the file at most once per instance. isDirty lets saveIfNeedBe
    ''' skip the write when nothing was marked changed.
    ''' </summary>
    Private readIn As Boolean = False
    Private isDirty As Boolean = False
    Private OLDCode As String = ""

    ''' <summary>
    ''' Only the in-memory settings are replaced with an empty set; the file on disk keeps its
    ''' contents until save or saveIfNeedBe writes again.
    ''' </summary>
    Public Sub ResetAllCache()
        settings = Nothing
        settings = New settingsClass
    End Sub

    Public Sub New(ByVal OLDCode_ As String)
        OLDCode = OLDCode_
    End Sub

    Private Function getCacheSettingFilename(Optional OLDCode_ As String = "") As String
        Dim cod As String = OLDCode
        If OLDCode_ <> "" Then
            OLDCode = OLDCode_
            cod = OLDCode_
        End If
        ' For company code "ABC" the path is cacheFolder\ABC_cacheSettings.json.
        Return cacheFolder & "\" & cod & "_cacheSettings.json"
    End Function
    Public Function save()
        Tools.file.WriteTextToFile(getCacheSettingFilename(), JsonConvert.SerializeObject(settings, Formatting.Indented), -1, -1)
    End Function

    Public Function saveIfNeedBe()
        If isDirty Then
            Tools.file.WriteTextToFile(getCacheSettingFilename(), JsonConvert.SerializeObject(settings, Formatting.Indented), -1, -1)
            isDirty = False
        End If
    End Function

    ''' <summary>
    ''' Callers that change a record must call this, or saveIfNeedBe will not write the change.
    ''' </summary>
    Public Sub setDirty()
        isDirty = True
    End Sub

    ''' <summary>
    ''' Only the first call reads the file and returns True; later calls return False. An empty or
    ''' missing file keeps the default empty settings.
    ''' </summary>
    Public Function loadIfNeedBe(Optional OLDCode_ As String = "")
        If Not readIn Then
            Dim txt As String = ""
            Tools.file.ReadFileToText(getCacheSettingFilename(OLDCode_), txt)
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
        ''' 1 Jan 1900 stands for "never updated", so any real refresh time compares as newer.
        ''' </summary>
        Public LastUpdated As Date = DateSerial(1900, 1, 1)
        Public count As Long = 0
    End Class
    ''' <summary>
    ''' Looks up the name by exact, case-sensitive match. A missing name is appended as a new record
    ''' with the 1900 default, so later lookups find that same record. Adding it does not mark the
    ''' settings dirty.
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
            ret = New cacheSettingsCompanyClass.objectSettingsClass
            ret.ObjectName = ObjectName
            settings.objs.Add(ret)
        End If
        Return ret
    End Function

    Public Function getLastUpdated(ObjectName As String) As Date
        Dim rec As objectSettingsClass
        rec = getRec(ObjectName)
        If Not IsNothing(rec) Then
            Return rec.LastUpdated
        End If
        Return DateSerial(1900, 1, 1)
    End Function

    Public Class settingsClass
        Public versionNo As String = "1"
        Public objs As New List(Of objectSettingsClass)

    End Class
End Class
