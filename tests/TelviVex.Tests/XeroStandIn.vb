Imports System.IO
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' Starts the Xero stand-in (stubs/XeroServer) on a free port with an empty store, and points the
''' library at it the way the add-in does: xeroOnLineClass.initialise with the server setting. The
''' browser step of the sign-in goes through browser/xdg-open, which follows the stand-in's redirect
''' back to the library's local listener.
''' </summary>
Public Class XeroStandIn
    Implements IDisposable

    Public ReadOnly Url As String
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "TelviVex.StandIn." & Process.GetCurrentProcess().Id)
    Private ReadOnly server As Process
    Private online As xeroOnLineClass

    Public Sub New()
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Environment.SetEnvironmentVariable("PATH", Path.Combine(bin, "browser") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim port As Integer = LocalListener.FreePort()
        Url = "http://127.0.0.1:" & port
        server = LocalListener.StartServer("XeroServer.exe", port, Path.Combine(folder, "store"))
    End Sub

    ''' <summary>
    ''' Initialises the library on this fixture's cache folder when another session took its place
    ''' (or after Forget), then opens the company, signing in first when there is no connection.
    ''' </summary>
    Public Function Open(Optional code As String = "HARB01") As xeroOnLineClass
        If online Is Nothing OrElse xeroOnLine IsNot online Then
            online = New xeroOnLineClass
            online.initialise("TelviVex.Tests", Path.Combine(folder, "cache"), Path.Combine(folder, "cache"), False, False, Url)
            online.CloseDatabaseALL()
        End If
        Assert.True(online.ChangeOrOpenCompany(code), DataErrorText)
        Return online
    End Function

    ''' <summary>Drops the session and its token file, so the next Open signs in again.</summary>
    Public Sub Forget()
        File.Delete(Path.Combine(folder, "cache", "A_xero_token2.json"))
        online = Nothing
    End Sub

    ''' <summary>The stand-in's store file.</summary>
    Public Function Store() As JObject
        Return JObject.Parse(File.ReadAllText(Path.Combine(folder, "store", "store.json")))
    End Function

    ''' <summary>One collection of the open company in the store, e.g. Tenant("Invoices").</summary>
    Public Function Tenant(collection As String) As JArray
        Return CType(Store()("Tenants")(xeroOnLine.curDB.tenantId)(collection), JArray)
    End Function

    Public Function Record(collection As String, field As String, value As String) As JObject
        Return CType(Tenant(collection).FirstOrDefault(Function(r) CStr(r(field)) = value), JObject)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
        Directory.Delete(folder, True)
    End Sub
End Class

<CollectionDefinition("Xero stand-in")>
Public Class XeroStandInCollection
    Implements ICollectionFixture(Of XeroStandIn)
End Class
