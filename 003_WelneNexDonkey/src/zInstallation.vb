Imports System.IO

Public Class zInstallation

    ''' <summary>
    ''' Local per-user install folder: set by initForClientInstall to the local application data
    ''' folder plus appDataDirectory, or read from the registry by init.
    ''' </summary>
    Public LocalWokingDirectory As String = ""
    ''' <summary>
    ''' In initForClientInstall this already ends in appDataDirectory, but when init reads it from
    ''' the registry it is the parent folder, and the upgrade methods append appDataDirectory
    ''' themselves.
    ''' </summary>
    Public CommonNetworkPath As String = ""
    ''' <summary>
    ''' Sub-folder name for the add-in's files; init picks it from appID, and it is appended both to
    ''' the local application data folder and to CommonNetworkPath.
    ''' </summary>
    Public appDataDirectory As String = ""
    ''' <summary>
    ''' Folder name created under the current user's Start-menu Programs folder to hold the add-in's
    ''' shortcuts.
    ''' </summary>
    Public startMenuDirectory As String = ""

    ''' <summary>
    ''' Finds the product folder next to the running executable and fills CommonNetworkPath,
    ''' LocalWokingDirectory and the folder names from it. It returns "POSTTRANONLINE", because when
    ''' the "WelneNex Online" sub-folder is missing the process ends before returning.
    ''' </summary>
    Public Function initForClientInstall() As String

        Dim NetworkProductFolder1 As String = My.Application.Info.DirectoryPath

        Dim usingLong As Boolean = False
        Dim appLocation As String = My.Application.Info.AssemblyName

        debugLogToAddinExpressFolder("Run from " & NetworkProductFolder1)

        ' When a debugger is attached, the executable's folder is replaced by a fixed local test
        ' folder, so later paths are built from that instead.
        If Debugger.IsAttached = True Then
            NetworkProductFolder1 = "D:\SageInstallTest\Test\commonNetworkFolder"
        End If
        Dim isRenbeRio As Boolean = False
        If My.Computer.FileSystem.DirectoryExists(NetworkProductFolder1 & "\" & "WelneNex Online") Then
            isRenbeRio = True
            usingLong = True
        End If
        ' End stops the whole process at once, so no caller code after this method runs when the
        ' sub-folder is missing.
        If usingLong = False Then
            MsgBox("This network install program expects to find either a sub directory called 'WelneNex for Sage Line 200' or 'WelneNex for Sage Line 50' in same folder.  Please run from correct network location.", MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Critical, _
                        ApplicationName & " " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))
            End
        End If

        Dim appId As String = ""
        If isRenbeRio Then
            appDataDirectory = "WelneNex Online"
            startMenuDirectory = "PWelneNex Online"
            CommonNetworkPath = NetworkProductFolder1 & "\" & appDataDirectory
            appId = "POSTTRANONLINE"
        End If

        ' Builds the per-user local path, for example the local application data folder plus
        ' "\WelneNex Online".
        LocalWokingDirectory = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & appDataDirectory

        debugLogToAddinExpressFolder("Set local Directory to " & LocalWokingDirectory)

        Return appId
    End Function

    ''' <summary>
    ''' Adds up the top-level file counts of the network root and six of its sub-folders, giving a
    ''' total for install progress. It relies on initForClientInstall having already set
    ''' CommonNetworkPath to the product folder.
    ''' </summary>
    Public Function GetNoInstallFiles() As Long
        Dim total As Long = 0
        total += countFiles(CommonNetworkPath)
        total += countFiles(CommonNetworkPath & "\Examples")
        total += countFiles(CommonNetworkPath & "\RenbeRio_0_Examples")
        total += countFiles(CommonNetworkPath & "\RenbeRio_0_Tags")
        total += countFiles(CommonNetworkPath & "\RenbeRio_Quick_Examples")
        total += countFiles(CommonNetworkPath & "\RenbeRio_Quick_Tags")
        total += countFiles(CommonNetworkPath & "\Network")
        Return total
    End Function
    Private Function countFiles(ByVal directory As String) As Long
        ' GetFiles lists only files directly in this folder, not in sub-folders, and throws if the
        ' folder does not exist, so every folder counted by GetNoInstallFiles must be present.
        Dim source As New IO.DirectoryInfo(directory)
        Dim files() As IO.FileInfo = source.GetFiles

        Dim count As Long = 0
        For Each file In files
            count += 1
        Next

        Return count
    End Function


    ''' <summary>
    ''' Reads both paths from the current user's registry key
    ''' "Software\&lt;settingsRegName&gt;\Settings", using "" when a value is missing. It then sets
    ''' the folder names for one of three product IDs; for any other appID, appDataDirectory and
    ''' startMenuDirectory keep whatever they held before.
    ''' </summary>
    Private Sub init(ByVal appID As String, settingsRegName As String)
        LocalWokingDirectory = Tools.Registry.getLocalUser("Software\" & settingsRegName & "\Settings", "WorkingDirectory", "")
        CommonNetworkPath = Tools.Registry.getLocalUser("Software\" & settingsRegName & "\Settings", "ClientInstallDirectory", "")
        Select Case appID
            Case "POSTTRANONLINE"
                appDataDirectory = "WelneNex Online"
                startMenuDirectory = "WelneNex Online"
                Return
            Case "50"
                appDataDirectory = "WelneNex for Sage Line 50"
                startMenuDirectory = "WelneNex for Sage 50"
                Return
            Case "200"
                appDataDirectory = "WelneNex for Sage Line 200"
                startMenuDirectory = "WelneNex for Sage 200"
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Upgrades one user's local install from the shared network folder. It closes Excel so its
    ''' files can be replaced, then copies newer or missing files from each network sub-folder into
    ''' the matching local folder, with a progress window showing steps 1 to 7.
    ''' </summary>
    Public Sub upgradeFromCommonNetworkPath(ByVal appID As String, settingsRegName As String)
        init(appID, settingsRegName)
        debugLogToAddinExpressFolder("upgradeFromCommonNetworkPath: LocalWokingDirectory = " & LocalWokingDirectory)
        debugLogToAddinExpressFolder("upgradeFromCommonNetworkPath: CommonNetworkPath = " & CommonNetworkPath)
        ' An empty CommonNetworkPath means the registry value was missing, so nothing is copied
        ' and only a message is shown.
        If CommonNetworkPath <> "" Then
            MsgBox("WelneNex is about to be upgraded, Please close Excel." & vbCrLf & vbCrLf & "Thanks.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, _
                   "WelneNex Upgrade " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))

            ' Any running Excel process is killed without saving, after the message box has asked
            ' the user to close Excel.
            If IsExcelProcessRunning() Then
                TerminateExcelByKillProcess()
            End If

            Tools.WaitFor(1) 'Allow Excel itme to close again

            ' A second check after the pause kills any Excel process that was still running or had
            ' started again.
            If IsExcelProcessRunning() Then
                TerminateExcelByKillProcess()
            End If

            Dim total As Long = 0
            Dim myWait As New pleaseWait
            myWait.Label1.Text = "WelneNex is copying new files...1/7"
            myWait.Show()
            ' The copies run on the UI thread, so DoEvents lets the wait form repaint its new
            ' label before the next blocking copy.
            Application.DoEvents()
            ' WelneNexDonkey.exe is excluded, so this sync never replaces that file in the local
            ' folder.
            syncFolder(CommonNetworkPath & "\" & appDataDirectory, LocalWokingDirectory, "WelneNexDonkey.exe")

            myWait.Label1.Text = "WelneNex is copying new files...2/7"
            Application.DoEvents()
            syncFolder(CommonNetworkPath & "\" & appDataDirectory & "\Examples", LocalWokingDirectory & "\Examples")

            myWait.Label1.Text = "WelneNex is copying new files...3/7"
            Application.DoEvents()
            syncFolder(CommonNetworkPath & "\" & appDataDirectory & "\OtherFiles", LocalWokingDirectory & "\OtherFiles")
            ' The ChillKat32 and ChillKat64 folders sit directly under CommonNetworkPath rather
            ' than under appDataDirectory.
            syncFolder(CommonNetworkPath & "\OtherFiles\ChillKat32", LocalWokingDirectory & "\OtherFiles\ChillKat32")
            syncFolder(CommonNetworkPath & "\OtherFiles\ChillKat64", LocalWokingDirectory & "\OtherFiles\ChillKat64")

            myWait.Label1.Text = "WelneNex is copying new files...4/7"
            Application.DoEvents()
            syncFolder(CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_0_Examples", LocalWokingDirectory & "\RenbeRio_0_Examples")

            myWait.Label1.Text = "WelneNex is copying new files...5/7"
            Application.DoEvents()
            syncFolder(CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_0_Tags", LocalWokingDirectory & "\RenbeRio_0_Tags")

            myWait.Label1.Text = "WelneNex is copying new files...6/7"
            Application.DoEvents()
            syncFolder(CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_Quick_Examples", LocalWokingDirectory & "\RenbeRio_Quick_Examples")

            myWait.Label1.Text = "WelneNex is copying new files...7/7"
            Application.DoEvents()
            syncFolder(CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_Quick_Tags", LocalWokingDirectory & "\RenbeRio_Quick_Tags")

            myWait.Close()
            myWait = Nothing


            MsgBox("WelneNex has been upgraded please restart Excel." & vbCrLf & vbCrLf & "Thanks.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, _
                   "WelneNex Upgrade " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))
        Else
            MsgBox("CommonNetworkPath Is Not defined.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, _
                  "WelneNex Upgrade " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))

        End If

    End Sub
    ''' <summary>
    ''' Publishes the local install to the shared network folder so other users receive it on their
    ''' next upgrade. It mirrors upgradeFromCommonNetworkPath with source and destination swapped,
    ''' and also pushes the Network data files and ClientInstall.exe.
    ''' </summary>
    Public Sub upgradeToCommonNetworkPath(ByVal appID As String, settingsRegName As String)
        init(appID, settingsRegName)

        If CommonNetworkPath <> "" Then
            Dim myWait As New pleaseWait
            myWait.Label1.Text = "WelneNex is copying new files...1/7"
            myWait.Show()
            Application.DoEvents()
            ' Unlike the download direction, no file is excluded here, so WelneNexDonkey.exe is
            ' copied to the network too.
            syncFolder(LocalWokingDirectory, CommonNetworkPath & "\" & appDataDirectory)

            myWait.Label1.Text = "WelneNex is copying new files...2/7"
            Application.DoEvents()
            syncFolder(LocalWokingDirectory & "\Examples", CommonNetworkPath & "\" & appDataDirectory & "\Examples")

            myWait.Label1.Text = "WelneNex is copying new files...3/7"
            Application.DoEvents()
            syncFolder(LocalWokingDirectory & "\OtherFiles", CommonNetworkPath & "\" & appDataDirectory & "\OtherFiles")
            syncFolder(LocalWokingDirectory & "\OtherFiles\ChillKat32", CommonNetworkPath & "\OtherFiles\ChillKat32")
            syncFolder(LocalWokingDirectory & "\OtherFiles\ChillKat64", CommonNetworkPath & "\OtherFiles\ChillKat64")

            myWait.Label1.Text = "WelneNex is copying new files...4/7"
            Application.DoEvents()
            syncFolder(LocalWokingDirectory & "\RenbeRio_0_Examples", CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_0_Examples")

            myWait.Label1.Text = "WelneNex is copying new files...5/7"
            Application.DoEvents()
            syncFolder(LocalWokingDirectory & "\RenbeRio_0_Tags", CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_0_Tags")

            myWait.Label1.Text = "WelneNex is copying new files...5/7"
            Application.DoEvents()
            syncFolder(LocalWokingDirectory & "\RenbeRio_Quick_Examples", CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_Quick_Examples")

            myWait.Label1.Text = "WelneNex is copying new files...6/7"
            Application.DoEvents()
            syncFolder(LocalWokingDirectory & "\RenbeRio_Quick_Tags", CommonNetworkPath & "\" & appDataDirectory & "\RenbeRio_Quick_Tags")

            myWait.Label1.Text = "WelneNex is copying new files...7/7"
            Application.DoEvents()
            ' Only files whose upper-cased name contains ".DAT" are copied from the Network
            ' folder.
            syncFolder(LocalWokingDirectory & "\Network", CommonNetworkPath & "\" & appDataDirectory & "\Network", , , ".DAT")

            ' ClientInstall.exe goes to the CommonNetworkPath root, not into the appDataDirectory
            ' sub-folder, and only when it exists locally.
            If My.Computer.FileSystem.FileExists(LocalWokingDirectory & "\ClientInstall.exe") Then
                compareAndCopyIfNewer("ClientInstall.exe", LocalWokingDirectory, CommonNetworkPath, True, True)
            End If


            myWait.Close()
            myWait = Nothing


            MsgBox("The New version of WelneNex has been released to your users." & vbCrLf & vbCrLf & "They will be upgraded next time they open Excel.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, _
                   "WelneNex Upgrade " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))
        Else
            MsgBox("CommonNetworkPath Is Not defined.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, _
                   "WelneNex Upgrade " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, "."))
        End If

    End Sub
    ''' <summary>
    ''' Calls compareAndCopyIfNewer for every top-level file of Source, copying it when it is
    ''' missing from Destination or newer than the copy there. Names equal to ExcludeFile or
    ''' ExcludeFile2 are skipped, ignoring case.
    ''' </summary>
    Public Sub syncFolder(Source As String, Destination As String, Optional ExcludeFile As String = "", Optional ExcludeFile2 As String = "", Optional mustContain As String = "")
        Dim sourceFolder As New IO.DirectoryInfo(Source)
        Dim files() As IO.FileInfo = sourceFolder.GetFiles

        For Each file In files
            ' Both exclusion tests compare upper-cased names, so "welneNexDonkey.EXE" is skipped
            ' just like "WelneNexDonkey.exe".
            If file.Name.ToUpper <> ExcludeFile.ToUpper = True And file.Name.ToUpper <> ExcludeFile2.ToUpper = True Then
                If mustContain <> "" Then
                    ' Only the file name is upper-cased, so mustContain matches only if it is
                    ' passed in upper case, as ".DAT" is.
                    If file.Name.ToUpper.Contains(mustContain) Then
                        compareAndCopyIfNewer(file.Name, Source, Destination, True, True)
                    End If
                Else
                    compareAndCopyIfNewer(file.Name, Source, Destination, True, True)
                End If

            End If
        Next

    End Sub
    ''' <summary>
    ''' Asks a running Excel instance to quit through COM automation; any failure, including no
    ''' running instance, is swallowed.
    ''' </summary>
    Public Sub TerminateExcelByCOM()
        Try
            ' Get Excel if it is running, so we can access it with the VB Object namespace,
            ' if not running, then GetObject raises an error which is caught in the Catch block.
            ' That tells us that there is no instance of Excel running.
            Dim objExcel As Object
            objExcel = GetObject(, "Excel.Application")
            ' With alerts on, Excel can show its usual prompts, such as save prompts, so Quit may
            ' wait for the user.
            objExcel.Application.DisplayAlerts = True
            'Quitting the Excel Application. 
            objExcel.Application.Quit()
            objExcel = Nothing
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Kills every process named EXCEL; unsaved workbooks are lost.
    ''' </summary>
    Public Sub TerminateExcelByKillProcess()
        ' On Error Resume Next lets the loop continue when one process cannot be killed, for
        ' example because it has already exited.
        On Error Resume Next
        Dim objProcess As Process
        For Each objProcess In Process.GetProcessesByName("EXCEL")
            objProcess.Kill()
        Next
    End Sub
    ''' <summary>
    ''' Returns True as soon as one process named EXCEL is found, and False when none is found or
    ''' the lookup throws.
    ''' </summary>
    Public Function IsExcelProcessRunning() As Boolean
        Dim t As Boolean = False
        Try
            Dim objProcess As Process
            For Each objProcess In Process.GetProcessesByName("EXCEL")
                '''' An Excel process was found therefore Excel is running
                t = True
                Exit For

            Next
        Catch ex As Exception
            t = False
        End Try
        Return t
    End Function
    ''' <summary>
    ''' Copies source\filename over Destination\filename when both exist and the source's last write
    ''' time is strictly later, or copies it when only the source exists and andIfnoExist is set.
    ''' Errors are logged, not thrown. It returns True only in the newer-source case; copies of
    ''' missing files, equal or older times, and errors all return False.
    ''' </summary>
    Public Function compareAndCopyIfNewer(filename As String, source As String, Destination As String, andIfNewerCopy As Boolean, andIfnoExist As Boolean) As Boolean
        Dim t As Boolean = False
        Try
            With My.Computer.FileSystem
                If .FileExists(Destination & "\" & filename) And .FileExists(source & "\" & filename) Then
                    ' For example, a source written at 10:05 and a destination written at 10:00
                    ' give a copy and True, while equal times copy nothing and return False.
                    If .GetFileInfo(source & "\" & filename).LastWriteTime > .GetFileInfo(Destination & "\" & filename).LastWriteTime Then


                        If andIfNewerCopy Then
                            ' The new file is copied beside the old one first, so a failed copy
                            ' leaves the existing file in place.
                            .CopyFile(source & "\" & filename, Destination & "\" & filename & ".tmp", True)
                            If .FileExists(Destination & "\" & filename) Then My.Computer.FileSystem.DeleteFile(Destination & "\" & filename)
                            .MoveFile(Destination & "\" & filename & ".tmp", Destination & "\" & filename)
                            debugLogToAddinExpressFolder("Copied newer " & source & "\" & filename & " to " & Destination & "\" & filename)
                        End If
                        Return True
                    End If
                Else
                    ' This branch also runs when the destination exists but the source does not;
                    ' the FileExists check below then skips the copy.
                    If andIfnoExist Then
                        If .FileExists(source & "\" & filename) Then
                            .CopyFile(source & "\" & filename, Destination & "\" & filename)
                            debugLogToAddinExpressFolder("Copied missing " & source & "\" & filename & " to " & Destination & "\" & filename)
                        End If
                    End If

                End If
            End With

        Catch ex As Exception
            debugLogToAddinExpressFolder("ERROR Failed Copied " & source & "\" & filename & " to " & Destination & "\" & filename)

        End Try

        Return t
    End Function
    ''' <summary>
    ''' Creates three Start-menu shortcuts that run WelneNexDonkey.exe from the local folder with
    ''' /OFF, /ON and /LOCAL. They are created only when the shortcut folder did not exist yet, so
    ''' running this again does not recreate or update them.
    ''' </summary>
    Public Sub createShortCuts(ByVal appID As String, ByVal settingsRegName As String)

        init(appID, settingsRegName)

        Dim shortCutFolder As String = ""
        ' CheckShortCutFolderExists leaves shortCutFolder empty only when the Start-menu Programs
        ' folder is missing.
        If CheckShortCutFolderExists(startMenuDirectory, shortCutFolder) Then
            debugLogToAddinExpressFolder("Adding shourtcuts " & Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs" & shortCutFolder)
            CreateShortCut(shortCutFolder, LocalWokingDirectory & "\WelneNexDonkey.exe", "Disable add-in in Excel", "/OFF")
            CreateShortCut(shortCutFolder, LocalWokingDirectory & "\WelneNexDonkey.exe", "Enable add-in in Excel", "/ON")
            CreateShortCut(shortCutFolder, LocalWokingDirectory & "\WelneNexDonkey.exe", "Show Local Install Directory", "/LOCAL")
            debugLogToAddinExpressFolder("Created shortcuts")
        Else
            If shortCutFolder = "" Then
                debugLogToAddinExpressFolder("Cannot Add shourtcuts Pre Windows 8?")
            Else
                debugLogToAddinExpressFolder("shourtcuts already exist in " & shortCutFolder)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True and the new path only after creating the folder; it returns False with the path
    ''' when the folder already exists, or with an empty path when the current user's Start-menu
    ''' Programs folder is missing.
    ''' </summary>
    Private Function CheckShortCutFolderExists(ByVal folderName As String, ByRef shortCutFolder As String) As Boolean
        Dim CurrentUserFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs"
        Dim newFolder = CurrentUserFolder & "\" & folderName
        If My.Computer.FileSystem.DirectoryExists(CurrentUserFolder) Then
            shortCutFolder = newFolder
            If Not My.Computer.FileSystem.DirectoryExists(newFolder) Then
                My.Computer.FileSystem.CreateDirectory(newFolder)
                Return True
            Else
                Return False
            End If
        Else
            shortCutFolder = ""
            Return False
        End If
    End Function
    ''' <summary>
    ''' Uses the Windows Script Host shell to write "&lt;Title&gt;.lnk" in shortCutFolder, pointing
    ''' at FileName with CommndOptions as arguments. An existing shortcut with the same title is
    ''' overwritten when saved.
    ''' </summary>
    Private Sub CreateShortCut(ByVal shortCutFolder As String, ByVal FileName As String, ByVal Title As String, ByVal CommndOptions As String)
        Try
            Dim WshShell As New IWshRuntimeLibrary.WshShell
            Dim shortcut As IWshRuntimeLibrary.IWshShortcut
            shortcut = WshShell.CreateShortcut( _
           shortCutFolder & _
           "\" & Title & ".lnk")
            With shortcut
                .TargetPath = FileName
                .WindowStyle = 1  'Normal window
                .Description = Title
                .Arguments = CommndOptions
                .Save()
            End With
        Catch ex As Exception
            ' A failure is both logged and shown to the user, and the next shortcut is still
            ' attempted by createShortCuts.
            debugLogToAddinExpressFolder("ERROR Could not create the shortcut for '" & Title & "'" & System.Environment.NewLine & ex.Message)
            MessageBox.Show( _
           "Could not create the shortcut for '" & Title & "'" & System.Environment.NewLine & ex.Message, ApplicationName, _
           MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

End Class
