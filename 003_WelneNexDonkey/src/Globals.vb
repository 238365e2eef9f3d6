Module Globals
    Public Const Setup_file As String = "WelneNexSetup.msi"


    Public ApplicationName As String

    Public LastErrorPosition As String 'The code tries to identify the last line that errored

    ''' <summary>
    ''' Holds the step last attempted, such as the engine version being created.
    ''' </summary>
    Public LastErrorPosition2 As String


    Public StopFlg As Boolean = False

    ''' <summary>
    ''' Shared helper instance used for file, log, registry and text work.
    ''' </summary>
    Public Tools As New zzStuff
    Public Const SupportSendEMailAlsoTO As String = "support@softwarevendor.example"
    Public Const FromEmail As String = "admin@softwarevendor.example"
    Public Const SMTPServer As String = "localhost"

    ''' <summary>
    ''' Appends a message and up to ten values to a log under My Documents, passing MaxFileSize
    ''' (default 1024000) to the logger. On Error Resume Next keeps logging failures from reaching
    ''' callers.
    ''' </summary>
    Public Sub debugLogToAddinExpressFolder(Message As String, Optional AccountID As String = "", Optional AccountID2 As String = "",
                                            Optional AccountID3 As String = "", Optional AccountID4 As String = "", Optional AccountID5 As String = "",
                                            Optional AccountID6 As String = "", Optional AccountID7 As String = "", Optional AccountID8 As String = "",
                                            Optional AccountID9 As String = "", Optional AccountID10 As String = "", Optional MaxFileSize As Long = 1024000)

        On Error Resume Next
        ' Static, so the path is built on the first call and reused for the rest of the process;
        ' the folder is still checked on every call.
        Static LogFile As String = ""
        Tools.file.CheckDirectoryExistsOrCreate(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Add-in Express")
        If LogFile = "" Then
            LogFile = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Add-in Express\RenbeRio update.log"
        End If
        Tools.logs.LogToActualFile(LogFile, Message, AccountID, AccountID2, AccountID3, AccountID4, AccountID5, AccountID6, AccountID7, AccountID8, AccountID9, AccountID10, MaxFileSize)
    End Sub

End Module

Module getSage50InstallDirectory

    Sub TestGetSaeg50InstallDirectory()

    End Sub

End Module
