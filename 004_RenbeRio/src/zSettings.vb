Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Environment

''' <summary>
''' Holds the add-in's paths, connection strings and display constants as public fields. initialise
''' fills them once per session: it finds the definitions database, prepares helper files, offers an
''' installer upgrade, and then starts a background check of the registration server.
''' </summary>
Public Class zSettings
    '***********************************************************************************************************************
    ' Description: a Class to deal with the local settings, which directories
    '   IMPORTANTLY: The secure network server and registration database
    ' Created: 2012
    ' Modified: 08 Jan 2013 -  Added a clear Local cache. Directory - remember setting file may be modified but for ever in cache
    '***********************************************************************************************************************
    Dim init As Boolean = False

    '****************** Directories ********************************************************
    Public LocalWokingDirectory As String = "" '    where the executables program files live  - Might not be needed?
    ''' <summary>
    ''' The directory fields begin empty and stay empty until initialise or the second-stage
    ''' start-up assigns them, so code that reads them before initialise runs gets "".
    ''' </summary>
    Public LocalTagsDirectory As String = ""   '   A user maintained list of category TAGS
    Public CacheDirectory As String = ""       '     Holds copies of templates and output which user might be modifying
    Public NetWorkDirectory_Examples As String = "" '   where the templates and other example files live
    Public AccountsAppName As String = ""
    Public AccountsAppNameShort As String = "" 'Sage50 out Sage 50c for now.
    Public NetWorkDirectory As String = ""     '       The real secure incomming mail directory.
    Public CommonNetworkPath As String = ""     '       into my general network folder, where all programs get some information
    ''' <summary>
    ''' Shared CSS block placed at the top of generated HTML reports so every report uses the same
    ''' fonts; htmlStyleSmaller is the same rules one pixel smaller for table and body.
    ''' </summary>
    Public htmlStyle = "<style>table {font-size:13px;font-family:arial;} body {font-size:13px;font-family:arial;} small {font-size:11px;font-family:arial;} strong {font-family:arial;color:red;font-weight: bold;} </style>" '        use for all html report
    Public htmlStyleSmaller = "<style>table {font-size:12px;font-family:arial;} body {font-size:12px;font-family:arial;} small {font-size:11px;font-family:arial;} strong {font-family:arial;color:red;font-weight: bold;} </style>"
    Public DefinitionsConnectionStr As String = ""
    Public RegisterConnectionStr As String = ""
    ''' <summary>
    ''' Default accounts application code; overideAccountsAppID returns this value unless the
    ''' current cell is the tags sheet.
    ''' </summary>
    Public AccountsAppID = "50"
    Public AccountsAppVersion As Long = 0
    Public AccountsAppVersioForceVersionNo As Long = 0


    Public systemSettingsInColumn = 1 ' the tag search column in the screen, Top, Left To the right are all the SageApplications Names in the tag search.
    Public settingsSheetRange = "A1:C200"
    Public settingsSheetName = "WelneNexSettings"
    Public AccountsName As String = "Sage 50"
    Public LicenseName As String = "PostTran50"
    ''' <summary>
    ''' Registry key segment: all per-user values here are read and written under
    ''' Software\POSTTRANONLINE\Settings, and the log switch is pointed at the same key.
    ''' </summary>
    Public settingsInRegistery = "POSTTRANONLINE"
    ''' <summary>
    ''' Comma-separated licence names passed unchanged to zRegistrationV2 when the warm-up thread
    ''' creates it.
    ''' </summary>
    Public settingsRegNameAll = "PostTran50,POSTTRAN50EXTRA"

    ''' <summary>
    ''' Base address used to build web links.
    ''' </summary>
    Public webSiteBaseURL = "http://www.vendor.example/"

    'search all vaiables for templates
    Public LookupSearchAllCode = "$"
    ''' <summary>
    ''' A single space is the second search-all code, so a lone space or a leading space typed in a
    ''' lookup changes how ShouldDoAFullNameSearch treats the text.
    ''' </summary>
    Public LookupSearchAllCode2 = " "

    ' each new variable should be of type zGlobalsetting variable, ensures thread safe,
    Public globalSettings As New zglobalSettings()
#Region "WelneNex online Settings for GUI"

    ''' <summary>
    ''' Caches the shared global settings file in NetWorkDirectory. Every getter and every setter
    ''' loads the file on first use, so a later save writes back the
    ''' values read from disk instead of the defaults.
    ''' </summary>
    Public Class zglobalSettings
        Private Simply_DataKey As String = ""
        Private RegisterPath As String = ""
        ''' <summary>
        ''' Default cash account kept only when the settings file cannot be read; a successful load
        ''' overwrites it with whatever the tag lookup returns.
        ''' </summary>
        Private CASHAccount As String = "CASH001"
        ''' <summary>
        ''' Set after the first load attempt, including when the file is missing, so a missing file
        ''' is not re-read on every getter call.
        ''' </summary>
        Private readIn As Boolean = False
        Private LockOutSettings As Boolean = False
        ''' <summary>
        ''' Returns True when the file was read and parsed, False when it is missing or an exception
        ''' occurs.
        ''' </summary>
        Public Function load()
            Try
                Dim fullSettings As String = ""
                load = True
                Dim filename As String = settings.NetWorkDirectory & "\WelneNex_Global_Settings.txt"
                If Tools.file.ReadFileToText(filename, fullSettings) Then
                    ' Turns the HTML pound entity back into the pound sign before the tags are
                    ' parsed, so values saved through HTML show the real symbol.
                    fullSettings = Replace(fullSettings, "&pound;", "£")
                    Dim tmp As String
                    ' Only the exact text "Y" turns lockout on; an absent tag, "N" or any other
                    ' value leaves it off.
                    tmp = Tools.Tags.HTMLGetSectionFromTag("LockOutSettings", fullSettings, , 0)
                    If tmp = "Y" Then
                        LockOutSettings = True
                    Else
                        LockOutSettings = False
                    End If

                    Simply_DataKey = Tools.Tags.HTMLGetSectionFromTag("simplypostDataKey", fullSettings, , 0)
                    RegisterPath = Tools.Tags.HTMLGetSectionFromTag("RegisterPath", fullSettings, , 0)
                    CASHAccount = Tools.Tags.HTMLGetSectionFromTag("CASHAccount", fullSettings, , 0)
                Else
                    load = False
                End If
                ' Not reached when an exception is thrown, so readIn stays False and the next
                ' getter tries the load again.
                readIn = True
            Catch e As Exception
                load = False

            End Try
        End Function

        ''' <summary>
        ''' Rewrites the whole file from the four in-memory values, replacing its previous contents;
        ''' returns False only if an exception escapes the write.
        ''' </summary>
        Public Function save()
            save = True
            Try
                Dim filename As String = settings.NetWorkDirectory & "\WelneNex_Global_Settings.txt"
                Dim fullSettings As String = "<simplypostDataKey>" & Simply_DataKey & "</simplypostDataKey>"
                fullSettings = fullSettings & "<RegisterPath>" & RegisterPath & "</RegisterPath>" & vbNewLine
                fullSettings = fullSettings & "<CASHAccount>" & CASHAccount & "</CASHAccount>" & vbNewLine
                If LockOutSettings Then
                    ' Writes Y or N so that load, which checks only for "Y", reads back the same
                    ' boolean.
                    fullSettings = fullSettings & "<LockOutSettings>Y</LockOutSettings>" & vbNewLine
                Else
                    fullSettings = fullSettings & "<LockOutSettings>N</LockOutSettings>" & vbNewLine
                End If
                Tools.file.WriteTextToFile(filename, fullSettings)
            Catch e As Exception
                save = False

            End Try
        End Function


        Public Function getSimply_DataKey() As String
            If Not readIn Then
                load()
            End If
            Return Simply_DataKey
        End Function
        Public Sub setSimply_DataKey(ByVal t As String)
            If Not readIn Then
                load()
            End If
            Simply_DataKey = t
        End Sub
        Public Function getRegisterPath() As String
            If Not readIn Then
                load()
            End If
            Return RegisterPath
        End Function
        ''' <summary>
        ''' Loads first; otherwise a later save would write default values for the fields that were
        ''' never read.
        ''' </summary>
        Public Sub setRegisterPath(ByVal t As String)
            If Not readIn Then
                load()
            End If
            RegisterPath = t
        End Sub
        Public Function getRegisterCASHAccount() As String
            If Not readIn Then
                load()
            End If
            Return CASHAccount
        End Function
        Public Sub setRegisterCASHAccount(ByVal t As String)
            If Not readIn Then
                load()
            End If
            CASHAccount = t
        End Sub
        Public Function isLockOutSettingsON() As Boolean
            If Not readIn Then
                load()
            End If
            Return LockOutSettings
        End Function

        Public Sub setLockOutSettings(ByVal t As Boolean)
            If Not readIn Then
                load()
            End If
            LockOutSettings = t
        End Sub


    End Class

    ''' <summary>
    ''' Decides whether the example files in NetWorkDirectory belong to an older release by
    ''' comparing a stored version tag with the running add-in's version.
    ''' </summary>
    Public Class zexampleVersion
        Public Function shouldExamplesBeUpgraded() As Boolean
            ' The False default is also the result when an exception is caught, so a read failure
            ' never triggers an upgrade.
            shouldExamplesBeUpgraded = False
            Try
                Dim fullSettings As String = ""
                Dim filename As String = settings.NetWorkDirectory & "\WelneNex_example_version.xml"
                If Tools.file.ReadFileToText(filename, fullSettings) Then
                    fullSettings = Replace(fullSettings, "&pound;", "£")
                    Dim tmp As String
                    tmp = Tools.Tags.HTMLGetSectionFromTag("version", fullSettings, , 0)
                    ' Plain string inequality: any difference, older or newer, counts as needing
                    ' an upgrade.
                    If tmp <> My.Application.Info.Version.ToString Then
                        shouldExamplesBeUpgraded = True
                    End If
                Else
                    ' A missing version file means the examples have never been marked, so an
                    ' upgrade is requested.
                    shouldExamplesBeUpgraded = True
                End If
            Catch e As Exception


            End Try
        End Function
        ''' <summary>
        ''' Stamps the version file with the running version so the next shouldExamplesBeUpgraded
        ''' returns False until the add-in version changes.
        ''' </summary>
        Public Function markExamplesBeenUpgraded()
            markExamplesBeenUpgraded = True
            Try
                Dim filename As String = settings.NetWorkDirectory & "\WelneNex_example_version.xml"
                Dim fullSettings As String = "<version>" & My.Application.Info.Version.ToString & "</version>"
                Tools.file.WriteTextToFile(filename, fullSettings)
            Catch e As Exception
                markExamplesBeenUpgraded = False

            End Try
        End Function


    End Class

#End Region
    ''' <summary>
    ''' Set to True during the first initialise and never reset in the code shown here.
    ''' </summary>
    Public moreThanOneLoaded As Boolean = False
    Public Sub setMoreThanOneLoaded()
        moreThanOneLoaded = True
    End Sub
    ''' <summary>
    ''' Runs the one-time start-up only while init is False. An exception anywhere before init is
    ''' set leaves it False, so the next call repeats the whole sequence. The warm-up thread starts
    ''' on every call, including calls after start-up has finished.
    ''' </summary>
    Public Sub initialise(ByRef menuTitle As String)
        Try
            If Not init Then
                ' LastErrorPosition2 is updated at each stage so the catch block can report how
                ' far start-up got.
                LastErrorPosition2 = "Settings.initialise : Initialisation settings." ' 000
                Globals.ApplicationName = "WelneNex for Online Accounts"
                renbeRio.initialisation_setIdentity(menuTitle)
                ' Holding Ctrl while the add-in loads turns on message-box logging for the
                ' session.
                If My.Computer.Keyboard.CtrlKeyDown Then
                    Tools.logs.showMessageBox = True
                End If

                ' Each marker file in the root of drive C only needs to exist; its contents are
                ' never read, and its presence switches on the matching global flag.
                If My.Computer.FileSystem.FileExists("C:\WelneNex_excelRunSlow.flg") Then
                    globals.excelRunSlow = True
                End If

                If My.Computer.FileSystem.FileExists("C:\ThisIsAdevMachine.flg") Then
                    globals.runningOnDevMachine = True
                End If
                If My.Computer.FileSystem.FileExists("C:\WelneNex_noDemoFlag.flg") Then
                    globals.noDemoFlag = True
                End If
                If My.Computer.FileSystem.FileExists("C:\WelneNex_regUseLocalServer.flg") Then
                    globals.regUseLocalServer = True
                End If
                If My.Computer.FileSystem.FileExists("C:\WelneNex_regByPass.flg") Then
                    globals.regByPass = True
                End If


                setMoreThanOneLoaded()

                ' read in where the latest netowrk installation is
                Dim WorkingDirectory As String = Tools.Registry.getLocalUser("Software\" & settingsInRegistery & "\Settings", "WorkingDirectory")
                ' A stored path that points at the Examples subfolder is reduced to its parent, so
                ' the tag definitions are looked for in the installation folder itself.
                WorkingDirectory = WorkingDirectory.Replace("\Examples", "")
                Tools.logs.registeryLogSwitch = "Software\" & settingsInRegistery & "\Settings"
                Dim filename As String = WorkingDirectory & "\RenbeRio_0_Tags\ATemplateType.xml"
                Tools.logs.debugPrintLine("initialise", "WorkingDirectory=" & WorkingDirectory)
                Tools.logs.debugPrintLine("initialise", "Definitionfilename=" & filename)
                If DebugOpen Then
                    MsgBox("Settings:initialise" & filename)
                End If
                ' Search order: the registry path first, then
                ' LocalApplicationData\renbeRio, and finally a file picker.
                If Not My.Computer.FileSystem.FileExists(filename) Then

                    Dim appPath As String
                    appPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
                    filename = appPath & "\renbeRio\RenbeRio_0_Tags\ATemplateType.xml"
                    If Not My.Computer.FileSystem.FileExists(filename) Then
                        MsgBox("Cannot find definitions database, " & filename & " please locate...", vbInformation, Globals.ApplicationName)
                        WorkingDirectory = ""
                    Else
                        WorkingDirectory = appPath & "\renbeRio"
                        ' Saving the fallback path means the next start finds the database at the
                        ' first check.
                        Tools.Registry.SaveLocalUser("Software\" & settingsInRegistery & "\Settings", "WorkingDirectory", WorkingDirectory)
                        Tools.logs.debugPrintLine("initialise", "Found WorkingDirectory=" & WorkingDirectory & " using  GetFolderPath(SpecialFolder.LocalApplicationData)")
                    End If
                End If
                If WorkingDirectory = "" Then
                    Dim loopf As Boolean = True
                    ' The loop has no exit except a chosen file; cancelling the dialog shows the
                    ' warning and opens the dialog again.
                    While loopf
                        LastErrorPosition2 = "Settings.initialise : WrkDir is blank" ' 001
                        Dim files As New OpenFileDialog
                        files.Title = "Select Definitions File"
                        files.InitialDirectory = "C:\"
                        files.Filter = "Tag definitions|ATemplateType.xml"
                        files.FilterIndex = 1
                        files.RestoreDirectory = True

                        If files.ShowDialog = DialogResult.OK Then
                            WorkingDirectory = files.FileName
                        End If
                        If WorkingDirectory <> "" Then
                            loopf = False
                        Else
                            MsgBox("This file must be selected")
                        End If
                    End While

                    ' The registry stores the folder that holds the chosen file's tags folder, not
                    ' the file path, to match the form read at start-up.
                    WorkingDirectory = My.Computer.FileSystem.GetParentPath(My.Computer.FileSystem.GetParentPath(WorkingDirectory))

                    Tools.Registry.SaveLocalUser("Software\" & settingsInRegistery & "\Settings", "WorkingDirectory", WorkingDirectory)
                    Tools.logs.debugPrintLine("initialise", "ASked for WorkingDirectory=" & WorkingDirectory)
                End If

                ' On non-development machines the Chilkat library is copied into the working
                ' folder when it is missing, taken from the 64-bit or 32-bit subfolder to match
                ' the running process.
                If Not runningOnDevMachine Then

                    ' these methods called for windows 10 for chilkat Locl issue
                    If Not My.Computer.FileSystem.FileExists(WorkingDirectory & "\ChilkatDotNet46.dll") Then
                        If Is64BitProcess() Then
                            ' do 64 bits
                            My.Computer.FileSystem.CopyFile(WorkingDirectory & "\OtherFiles\ChillKat64\ChilkatDotNet46.dll", WorkingDirectory & "\ChilkatDotNet46.dll")
                        Else
                            My.Computer.FileSystem.CopyFile(WorkingDirectory & "\OtherFiles\ChillKat32\ChilkatDotNet46.dll", WorkingDirectory & "\ChilkatDotNet46.dll")
                        End If
                    End If

                    ' Turns any pending .lck files in the working folder into .exe files before
                    ' anything else runs; the returned flag is not used here.
                    Dim upgradeManager As New GardetiaUpgradeManager()
                    Dim started As Boolean = upgradeManager.CheckIfGardetiaUpgradeManagerNeedsUpgrading(WorkingDirectory)

                End If

                ' have all the settings found, such as network path etc. 
                ' con the user never sees this code, users have just got to expect success.
                ' does the main external connections, to download registry and get a user registered name?
                ' more work is needed here - lets get going to see if it works, any fall over mean server is down
                ' but server is cloud based so should not do. but we are dealing with firewalls etc so code has to be robust
                If Not renbeRio.initialisation_secondStage(WorkingDirectory) Then
                    ' fail silently - never tell a client
                End If

                If NetWorkDirectory = "" Then
                    MsgBox("The Network Path is '' this has not been set in Software\" & settingsInRegistery & "\Settings\NetworkDirectory, if on dev machine then turn back ON dev flag")

                End If
                ' Logs are written to the network directory, so an empty NetWorkDirectory after
                ' the warning above affects logging too.
                Tools.logs.LogDirectory = NetWorkDirectory


                LastErrorPosition2 = "Settings.initialise : Initialisation settings 3" ' 002

                Tools.logs.debugPrintLine("initialise", "WorkingDirectory=" & WorkingDirectory)
                Tools.logs.debugPrintLine("initialise", "NetWorkDirectory=" & NetWorkDirectory, "NetWorkDirectory_Examples=" & NetWorkDirectory_Examples)
                If runningOnDevMachine Then '   ability to over ride settings on my own machine
                    DefinitionsConnectionStr = "provider=Microsoft.Jet.OLEDB.4.0; data source=D:\Sage\WelneNex\Definitions.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
                End If
                ' Built from NetWorkDirectory, so it must come after the second stage; with an
                ' empty network path it points at \register.mdb.
                RegisterConnectionStr = "provider=Microsoft.Jet.OLEDB.4.0; data source=" & NetWorkDirectory & "\register.mdb;"


                Dim myversion As String = My.Application.Info.Version.ToString
                Dim major As String = Tools.Text.ExtractCode(myversion, True, ".")
                Dim minor As String = Tools.Text.ExtractCode(myversion, True, ".")
                Dim build As String = Tools.Text.ExtractCode(myversion, True, ".")

                ' Minor and build are zero-padded to three digits, so version parts 1, 2 and 34
                ' give V1002034.
                ApplicationVersion = "V" & major & Format(ConvertStringToDouble(minor), "000") & Format(ConvertStringToDouble(build), "000")

                LastErrorPosition2 = "Settings.initialise : Check for Updates " & NetWorkDirectory & "\WelneNexSetup.msi"
                ' An installer placed in the network folder is compared by creation time with the
                ' install stamp stored in the registry.
                If My.Computer.FileSystem.FileExists(NetWorkDirectory & "\WelneNexSetup.msi") Then

                    Dim File As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(NetWorkDirectory & "\WelneNexSetup.msi")
                    Dim filedate As Date = File.CreationTime ' or LastWriteTime

                    Dim show As String = ""
                    ' Both sides are fixed-width yyyyMMddHHmm strings, so string order matches
                    ' time order; a missing stored stamp is "", which is lower than any stamp, so
                    ' the upgrade prompt is shown.
                    If FormatDate(filedate) > Tools.Registry.getLocalUser("Software\" & settingsInRegistery & "\Settings", "LastInstallDate", "") Then
                        Tools.logs.debugPrintLine("initialise", "Inform user of update avaiable.  Install?")
                        If MsgBox("A newser version of WelneNex exists on the network, please upgrade to new version..." & vbNewLine & vbNewLine & "It should be a simple case of allowing the upgrade program to run." & vbNewLine & vbNewLine & "Do upgrade?" & vbNewLine & vbNewLine & "New Version:" & FormatDate(filedate) & " your current version V" & Tools.Registry.getLocalUser("Software\" & settingsInRegistery & "\Settings", "LastInstallDate", "") & vbNewLine & NetWorkDirectory & "\" & "WelneNexSetup.msi", MsgBoxStyle.Question + vbYesNo, Globals.ApplicationName) = vbYes Then
                            LastErrorPosition2 = "Settings.initialise : Run " & Globals.settings.LocalWokingDirectory & "\WelneNexDonkey.exe /upgrade" ' 003
                            Tools.logs.debugPrintLine("initialise", "Start  Install", Globals.settings.LocalWokingDirectory & "\WelneNexDonkey.exe", "/upgrade")
                            ' The upgrade helper is started from LocalWokingDirectory with
                            ' /upgrade and runs separately; initialise does not wait for it or
                            ' update LastInstallDate here. It finds the installer's folder under NetworkDirectory.
                            Tools.Registry.SaveLocalUser("Software\" & settingsInRegistery & "\Settings", "NetworkDirectory", NetWorkDirectory)
                            System.Diagnostics.Process.Start(Globals.settings.LocalWokingDirectory & "\WelneNexDonkey.exe", "/upgrade")

                        End If
                    End If
                Else
                    LastErrorPosition2 = "Settings.initialise : Set InstallDate" ' 003
                    ' Without an installer on the network, the first run records the current time
                    ' as the install stamp, so only an installer created later triggers the
                    ' prompt.
                    If Tools.Registry.getLocalUser("Software\" & settingsInRegistery & "\Settings", "LastInstallDate", "") = "" Then
                        Tools.Registry.SaveLocalUser("Software\" & settingsInRegistery & "\Settings", "LastInstallDate", FormatDate(Now))
                        Tools.logs.debugPrintLine("initialise", "Save", "LastInstallDate=" & FormatDate(Now))

                    End If
                End If
                ' Set only when every step above finished without an exception.
                init = True
            End If


            ' The registration check runs on its own thread, so a slow or blocked server does not
            ' hold up the spreadsheet while it loads.
            Dim oThread As New System.Threading.Thread(AddressOf warmUpServer)
            ' Start the thread 
            oThread.Start()


        Catch ex As Exception
            Dim ErrorMessage As String
            ' Err.Description holds the message of the caught exception, and both error positions
            ' show the last stage reached.
            ErrorMessage = ("ErrorMessage: " & Err.Description & vbNewLine & vbNewLine & "At Position " & LastErrorPosition & ":" & LastErrorPosition2)
            MsgBox(ErrorMessage, MsgBoxStyle.Critical, ApplicationName)
            Tools.logs.LogErrorMessage(("ErrorMessage: " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2))
        End Try


    End Sub
    ''' <summary>
    ''' IntPtr.Size is 8 bytes in a 64-bit process and 4 in a 32-bit one, which decides which
    ''' Chilkat DLL is copied.
    ''' </summary>
    Private Function Is64BitProcess() As Boolean
        ' This is the runtime solution. When compiling make sure that
        ' the Platformtarget is NOT x86.
        Return IntPtr.Size = 8
    End Function
    ''' <summary>
    ''' Runs on the background thread: it creates the shared registration object if none exists,
    ''' tests the connection and warns the user if it fails, then always calls
    ''' installation.afterInitialise.
    ''' </summary>
    Private Sub warmUpServer()
        If IsNothing(registrationV2) Then
            registrationV2 = New zRegistrationV2(settings.NetWorkDirectory, "WELNENEX", settings.settingsRegNameAll, Globals.ApplicationName)
        End If
        If Not registrationV2.warmUpConnection Then
            MsgBox("WelneNex cannot connect to Registration Server... Please connect to the internet or unblock firewall..." & vbNewLine & vbNewLine & "Please allow firewall, ports 80 or 443 to domain 'registration-server.example'.  The domain should resolve to IP 203.0.113.20 or 172.24.16.97 if we switch to backup server. ", MsgBoxStyle.Information, "WelneNex Registration")

        End If
        'to stop order of user screens, as this will mess up printing of screens to excel on license screen for excel 2010
        ' this prevents the need to call Globals.installation.setScreenSize,
        installation.afterInitialise(False) ' dont displayUserScreen buzilt ok.

    End Sub
    ''' <summary>
    ''' Stamps are precise to the minute, so two times within the same minute compare as equal.
    ''' </summary>
    Public Function FormatDate(ByVal filedate As Date) As String
        FormatDate = Format(filedate, "yyyyMMddHHmm")

    End Function
    ''' <summary>
    ''' Returns the accounts code to use for the current cell; the name check is case-insensitive
    ''' because it is compared in upper case.
    ''' </summary>
    Public Function overideAccountsAppID()
        overideAccountsAppID = settings.AccountsAppID
        ' when using tags document use "our tagname account to hold our header tag information
        If UCase(templateStructControl.GetCurrentAlCell) = "PTTAGS" Then
            overideAccountsAppID = "DB"
        End If

    End Function
    ''' <summary>
    ''' Rewrites the typed text in place and sets the two flags. Traces: "$" sets IncludeAll, then
    ''' the "$" is removed, leaving "" with DoNameSearch set; " " sets IncludeAll and is trimmed to
    ''' "", so DoNameSearch stays unchanged; " abc" becomes "abc" with DoNameSearch set; "ab$"
    ''' becomes "ab" with DoNameSearch set.
    ''' </summary>
    Public Sub ShouldDoAFullNameSearch(ByRef TyedSoFar As String, ByRef IncludeAll As Boolean, ByRef DoNameSearch As Boolean)

        ' When the text contains a comma, it is reduced by ExtractCode around the comma before any
        ' other checks.
        If InStr(TyedSoFar, ",", CompareMethod.Text) > 0 Then ' possible name
            TyedSoFar = Tools.Text.ExtractCode(TyedSoFar, False, ",")

        End If
        If TyedSoFar = LookupSearchAllCode Or TyedSoFar = LookupSearchAllCode2 Then
            IncludeAll = True
        End If
        ' Only one trailing space is removed; because this runs after the search-all test, a lone
        ' space is still recognised as a search-all request.
        If Right(TyedSoFar, 1) = " " Then ' possible name
            TyedSoFar = Left(TyedSoFar, Len(TyedSoFar) - 1)
        End If


        If InStr(TyedSoFar, LookupSearchAllCode, CompareMethod.Text) > 0 Then ' possible name
            TyedSoFar = TyedSoFar.Replace(LookupSearchAllCode, "")
            DoNameSearch = True

        End If
        ' A leading space that is still present after the trim means the search matches from the
        ' start of the name.
        If Left(TyedSoFar, 1) = LookupSearchAllCode2 Then ' possible name
            ' drwi from start of word
            TyedSoFar = Right(TyedSoFar, Len(TyedSoFar) - 1)
            DoNameSearch = True

        End If
    End Sub

    ''' <summary>
    ''' Returns True when the running add-in's composed version is greater than the file's, and
    ''' hands back the file's FileVersion through VersionNo.
    ''' </summary>
    Private Function IsNewVersionOfFile(ByVal filename As String, ByRef VersionNo As String) As Boolean
        IsNewVersionOfFile = False
        ' version numbers are like V1.0.21.0  get current version and most recent server version...
        Dim fileVersionNumber As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(filename).FileVersion
        VersionNo = fileVersionNumber
        Dim currentVersion As String = My.Application.Info.Version.ToString
        Dim major As String = Tools.Text.ExtractCode(currentVersion, True, ".")
        Dim minor As String = Tools.Text.ExtractCode(currentVersion, True, ".")
        Dim build As String = Tools.Text.ExtractCode(currentVersion, True, ".")
        Dim f_major As String = Tools.Text.ExtractCode(fileVersionNumber, True, ".")
        Dim f_minor As String = Tools.Text.ExtractCode(fileVersionNumber, True, ".")
        Dim f_build As String = Tools.Text.ExtractCode(fileVersionNumber, True, ".")


        ' Compared as strings: the running version 1.2.34 gives "1002034" and a file at 1.2.5
        ' gives "1002005", so the result is True. The major part is not padded, so majors with
        ' different digit counts compare by text.
        If major & Format(ConvertStringToDouble(minor), "000") & Format(ConvertStringToDouble(build), "000") > f_major & Format(ConvertStringToDouble(f_minor), "000") & Format(ConvertStringToDouble(f_build), "000") Then
            IsNewVersionOfFile = True
        End If

    End Function


End Class
