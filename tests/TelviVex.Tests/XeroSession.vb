Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the library as the add-in does (xeroOnLineClass.initialise) on a fresh cache folder and
''' opens the connection from an unexpired token file, so no sign-in is needed. Opens again when
''' another session (the stand-in's) has taken its place.
''' </summary>
Public Module XeroSession
    Public Const AccessToken As String = "test-access-token"
    Public Const TenantId As String = "tenant-1"
    Private opened As xeroOnLineClass

    Public Sub Open()
        If opened IsNot Nothing AndAlso xeroOnLine Is opened Then Return
        Dim folder As String = Path.Combine(Path.GetTempPath(), "TelviVex.Tests")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim online As New xeroOnLineClass
        online.initialise("TelviVex.Tests", folder, folder, False, False)
        Dim tokenFile As String = cacheFolder & "\A_xero_token2.json"
        Dim saver As New tokenSaveLoadClass
        saver.save(tokenFile, AccessToken, Now.AddHours(1), "test-refresh-token", TenantId, 1, 0)
        Assert.True(online.xeroConnection.openOnlineConnection(tokenFile), DataErrorText)
        opened = online
    End Sub
End Module
