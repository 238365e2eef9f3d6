''' <summary>
''' Keeps a list of code-to-tenant pairs in settings and stores it as one indented JSON file under
''' cacheFolder. Lookups reload that file first, and add appends a pair and then saves.
''' </summary>
Public Class oleCodeStoageClass
    Class settingsClass
        Public versionNo As String = "1"
        Public comment As String = "A list of Tenent IDs and OLE codes assigned to make sure they are always allocated to the same tenent"
        Public objs As New List(Of objectSettingsClass)
    End Class
    Class objectSettingsClass
        Public oleCode As String = ""
        Public tenantId As String = ""

    End Class
    ''' <summary>
    ''' loadIfNeedBe replaces this whole object whenever the file has text, so in-memory changes
    ''' that were never saved are lost at the next lookup.
    ''' </summary>
    Public settings As New settingsClass
    Public Sub ResetAllCache()
        settings = Nothing
        settings = New settingsClass()
    End Sub
    ''' <summary>
    ''' Returns the same file name inside cacheFolder on every call, so all codes and tenants share
    ''' one list.
    ''' </summary>
    Private Function getCacheSettingFilename(Optional ByVal OLDCode_ As String = "") As String
        getCacheSettingFilename = cacheFolder & "\" & "A_global_OLE_tenantID_List.json"
    End Function
    Function save()
        Dim jsonStr As String = Newtonsoft.Json.JsonConvert.SerializeObject(settings, Newtonsoft.Json.Formatting.Indented)

        Tools.file.WriteTextToFile(getCacheSettingFilename(), jsonStr, -1, -1)
    End Function

    ''' <summary>
    ''' Reads the file on every call, despite the name. When the read yields an empty string,
    ''' settings keep their current value. The function always returns True.
    ''' </summary>
    Function loadIfNeedBe()
        Dim old As String = ""
        Tools.file.ReadFileToText(getCacheSettingFilename(), old)

        If old <> "" Then settings = Newtonsoft.Json.JsonConvert.DeserializeObject(Of settingsClass)(old)
        loadIfNeedBe = True
    End Function

    ''' <summary>
    ''' Scans the rows in order and returns the code of the first one whose tenant matches. It
    ''' returns an empty string when no row matches or when settings is Nothing.
    ''' </summary>
    Function getOLEcodeByTenantID(tenantId As String) As String
        Call loadIfNeedBe()

        If Not IsNothing(settings) Then
            For Each row In settings.objs
                If row.tenantId = tenantId Then
                    getOLEcodeByTenantID = row.oleCode
                    Exit Function
                End If
            Next
        End If
        getOLEcodeByTenantID = ""
    End Function
    Function getTenantIDbyOLEcode(OLEcode As String) As String
        Call loadIfNeedBe()

        If Not IsNothing(settings) Then
            For Each row In settings.objs
                If row.oleCode = OLEcode Then
                    getTenantIDbyOLEcode = row.tenantId
                    Exit Function
                End If
            Next
        End If
        getTenantIDbyOLEcode = ""
    End Function
    ''' <summary>
    ''' True only when the code maps to a non-empty tenant, so a row stored with an empty tenantId
    ''' counts as unused.
    ''' </summary>
    Function IsCodeAlreadyUsed(TryCode As String) As Boolean
        Return (getTenantIDbyOLEcode(TryCode) <> "")

    End Function


    ''' <summary>
    ''' Reloads the file, then appends to the in-memory list without checking for duplicates,
    ''' then save rewrites the whole file from that list. A repeated code keeps resolving to its
    ''' first-added tenant, because lookups stop at the first match.
    ''' </summary>
    Sub add(OLEcode As String, tenantId As String)
        Call loadIfNeedBe()
        Dim ent As New objectSettingsClass
        ent.oleCode = OLEcode
        ent.tenantId = tenantId
        settings.objs.Add(ent)
        Call save()
    End Sub

End Class
