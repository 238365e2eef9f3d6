Imports Newtonsoft.Json

''' <summary>
''' Shared state of the library. xeroOnLineClass.initialise (or qboOnLineClass.initialise) fills the
''' folders and options; the classes read them bare through Imports TelviVex.globals.
''' </summary>
Public Module globals
    Public xeroOnLine As xeroOnLineClass
    Public qboOnLine As qboOnLineClass
    Public Tools As New zzStuff

    ''' <summary>
    ''' Last error of a call, read by the caller after a False return.
    ''' </summary>
    Public DataErrorText As String = ""
    ''' <summary>
    ''' Code of the company now open; cache file names start with it.
    ''' </summary>
    Public current_OLECode As String = ""
    Public cacheFolder As String = ""
    Public lastWriteFolder As String = ""
    Public ApplicationName As String = ""
    Public LastErrorPosition As String = ""

    Public logJson As Boolean = False
    Public encryptContactCache As Boolean = False
    ''' <summary>
    ''' Formatting of the cache files; initialise sets it to Indented when logging is on.
    ''' </summary>
    Public indentJson_ As Formatting = Formatting.None

    ''' <summary>
    ''' Scheme and host (e.g. "http://127.0.0.1:5590") put in place of those of the service's fixed
    ''' addresses; blank keeps them. initialise takes it from the add-in's settings.
    ''' </summary>
    Public xeroServer As String = ""

    Public Function xeroServerURL(url As String) As String
        Return serverURL(url, xeroServer)
    End Function

    ''' <summary>The url with server's scheme and host in place of its own; a blank server keeps them.</summary>
    Public Function serverURL(url As String, server As String) As String
        If server = "" Then Return url
        Return Text.RegularExpressions.Regex.Replace(url, "^\w+://[^/]+", server.TrimEnd("/"c))
    End Function

    ' The app's keys as registered with Xero go here.
    Public xeroClientId As String = "YOUR_XERO_CLIENT_ID"
    Public xeroClientSecret As String = "YOUR_XERO_CLIENT_SECRET"
    Public xeroScope As String = "openid profile email offline_access accounting.transactions accounting.contacts accounting.settings"

    ''' <summary>
    ''' True when a response or cache file holds something to read: not blank and not a markup
    ''' (HTML/XML) error page. The contact cache may be encrypted text, so it is not parsed here.
    ''' </summary>
    Public Function isValidJSONresponse(json As String) As Boolean
        If json Is Nothing Then Return False
        json = json.Trim
        Return json <> "" AndAlso Not json.StartsWith("<")
    End Function

    ''' <summary>
    ''' The HTTP library in use needs no unlock code, so this always succeeds; the request paths
    ''' keep calling it before each request.
    ''' </summary>
    Public Function UnlockChilcatIfNeedBe(ByRef errorText As String) As Boolean
        Return True
    End Function
End Module
