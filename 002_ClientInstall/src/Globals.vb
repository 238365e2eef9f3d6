''' <summary>
''' Shared state for both forms: the helper objects are created once, and the two error breadcrumbs
''' are set before risky steps and read by Form1's error handler.
''' </summary>
Module Globals
    Public Tools As New zzStuff
    Public Installation As New zInstallation
    Public ApplicationName As String = ""
    Public runningOnDevMachine As Boolean = False
    Public LastErrorPosition As String
    Public LastErrorPosition2 As String
    Public Const SupportSendEMailAlsoTO = "support@company.example"
    Public Const FromEmail = "admin@company.example"
    Public Const SMTPServer = "localhost"
    Public Sub debugLogToAddinExpressFolder(Message As String, Optional AccountID As String = "", Optional AccountID2 As String = "", Optional AccountID3 As String = "",
                                            Optional AccountID4 As String = "", Optional AccountID5 As String = "",
                                            Optional AccountID6 As String = "", Optional AccountID7 As String = "", Optional AccountID8 As String = "",
                                            Optional AccountID9 As String = "", Optional AccountID10 As String = "",
                                            Optional MaxFileSize As Long = 1024000)

        ' Logging failures are ignored here, so a missing Documents folder or a locked log never
        ' interrupts the install.
        On Error Resume Next
        ' The log path is built on the first call and kept for the process, while the folder check
        ' still runs on every call.
        Static StaticUpdateLogname As String = ""
        Tools.file.CheckDirectoryExistsOrCreate(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Add-in Express")
        If StaticUpdateLogname = "" Then

            StaticUpdateLogname = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Add-in Express\RenbeRio update.log"
        End If
        ' MaxFileSize, default 1024000, is passed straight to LogToActualFile along with the
        ' message and the ten account fields.
        Tools.logs.LogToActualFile(StaticUpdateLogname, Message, AccountID, AccountID2, AccountID3, AccountID4, AccountID5, AccountID6, AccountID7, AccountID8, AccountID9, AccountID10, MaxFileSize)
    End Sub

End Module
