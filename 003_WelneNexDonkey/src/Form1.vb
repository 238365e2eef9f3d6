''' <summary>
''' Form1_Load acts on the command-line switch. The form is shown only for switches whose case does
''' not call End. Button1_Click then does the follow-up work and always ends the process.
''' </summary>
Public Class Form1

    Private DevWorkingDirectory As String = "D:\Sage\WelneNex"

    ''' <summary>
    ''' Root of every registry path used here: values live under Software\POSTTRANONLINE\Settings
    ''' for the current user, and uninstallMe deletes the whole Software\POSTTRANONLINE tree.
    ''' </summary>
    Dim settingsRegNameOnServer As String = "POSTTRANONLINE"
    ''' <summary>
    ''' Starts with a backslash because Button1_Click appends it directly to the
    ''' LocalApplicationData folder path.
    ''' </summary>
    Dim onFinishOpenExample As String = "\WelneNex Online\RenbeRio_0_Examples\Opening Sheet.xlsx"
    Dim AccountsName As String = "Online Accounts"
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Long
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As Long) As Long
    ''' <summary>
    ''' Empty means OK opens nothing, but Form1_Load always sets it to non-empty text, so OK tries
    ''' to open the example whenever that file exists.
    ''' </summary>
    Dim OpenOnOK As String = ""
    ''' <summary>
    ''' The switch Form1_Load acts on: the command line, or the switch chosen in the picker. The OK
    ''' button acts on it too.
    ''' </summary>
    Dim argument As String = ""

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        OpenOnOK = "dummy text"

        Button1.Text = "OK"

        Dim msg As String = ""


        ' Command() is the raw command line after the executable name, so a switch matches a case
        ' only when it is the sole argument and its case matches exactly.
        argument = Command()

        ' Holding Ctrl while the program starts turns on message boxes in the shared log settings
        ' for the rest of the run.
        If My.Computer.Keyboard.CtrlKeyDown = True Then
            Globals.Tools.logs.showMessageBox = True
        End If

        debugLogToAddinExpressFolder("Donkey1", "Command=" & Command())

        Me.Text = "Install WelneNex Online " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString(), ".")

        Try
' Jump target for the option-selection dialog, which re-enters the Select Case with the switch the
' user picked.
step2:
            debugLogToAddinExpressFolder("=============== WelneNexDonkey run with  '" & argument & "' " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString(), ".") & " ========================")

            Select Case argument

                Case "/install"
                    Dim actualAccountsPackageToWorkWith As String
                    ' An empty LastInstallDateTemp marks a first install. The /upgrade case writes
                    ' this value before it launches the msi, so an install run started by that msi
                    ' takes the "upgraded" branch instead.
                    If Tools.Registry.getLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "LastInstallDateTemp", "") = "" Then

                        actualAccountsPackageToWorkWith = SetAccountsPackageToWorkWith()
                        Tools.Registry.SaveLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "accID", actualAccountsPackageToWorkWith)

                        debugLogToAddinExpressFolder("Donkey3", settingsRegNameOnServer & "=" & actualAccountsPackageToWorkWith)

                        Dim WorkingDirectory As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                        ' Running from an Examples subfolder maps to the parent, e.g.
                        ' C:\App\Examples becomes C:\App. Replace is case-sensitive and removes
                        ' every occurrence of \Examples anywhere in the path.
                        WorkingDirectory = WorkingDirectory.Replace("\Examples", "")
                        Tools.Registry.SaveLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "WorkingDirectory", WorkingDirectory)
                        debugLogToAddinExpressFolder("Donkey4", "WorkingDirectory=" & WorkingDirectory)

                        msg = msg & vbCrLf & vbCrLf & "WelneNex for " & AccountsName & " has been installed." _
                                & vbCrLf & vbCrLf & "It can be accessed from the WelneNex toolbar within Excel." _
                                & vbCrLf & vbCrLf & "To uninstall use windows uninstaller."

                        ' Only the constructor's effects matter, because the instance is dropped
                        ' on the next line.
                        Dim x As New zgetDatabaseConnection
                        x = Nothing
                        installInExcel()


                        debugLogToAddinExpressFolder("WelneNexDonkey WrkDir = " & WorkingDirectory)
                    Else
                        msg = msg & vbCrLf & vbCrLf & "WelneNex for " & AccountsName & " has been upgraded."
                        Dim LastInstallDate As String = Tools.Registry.getLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "LastInstallDateTemp", "")
                        debugLogToAddinExpressFolder("Donkey7", "LastInstallDate=" & LastInstallDate)

                        Dim accID As String = Tools.Registry.getLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "accID", "")
                        debugLogToAddinExpressFolder("Donkey8", "accID=" & accID)

                    End If

                Case "/upgrade"
                    Dim networkDir As String = Tools.Registry.getLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "NetworkDirectory", "")
                    debugLogToAddinExpressFolder("Donkey9", "NetworkDirectory=" & networkDir)
                    ' Blocks until no Excel process remains; a True result means the user stopped
                    ' waiting, and the process ends without upgrading.
                    If WaitForExcelToClose("WelneNex Upgrade") = True Then
                        End
                    End If

                    debugLogToAddinExpressFolder("Donkey10", "InstallSetup=" & networkDir & "\WelneNexSetup.msi")
                    If My.Computer.FileSystem.FileExists(networkDir & "\WelneNexSetup.msi") = True Then

                        Dim FInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(networkDir & "\WelneNexSetup.msi")
                        Dim fileDateCreated As DateTime = FInfo.CreationTime

                        ' The msi's creation time is stored before the msi starts, because End
                        ' follows immediately and the msi's own install run relies on this value
                        ' being non-empty.
                        Tools.Registry.SaveLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "LastInstallDateTemp", FormatDate(fileDateCreated))

                        Tools.file.startProcess(networkDir & "\WelneNexSetup.msi")
                        End
                    Else
                        MsgBox("Cannot find " & networkDir & "\WelneNexSetup.msi")
                    End If
                    ' Reached only when the msi is missing, so the add-in is registered again from
                    ' the current folder after the warning.
                    installInExcel()


                Case "/uninstall"
                    msg = "WelneNex has been uninstalled"
                    unInstallInExcel()

                Case "/LOCAL"
                    Dim pass As String, ret As String
                    ret = InputBox("Password:", "WelneNex")
                    pass = UCase(ret)

                    ' The input is upper-cased first, so the comparison ignores the case the user
                    ' typed. Either way the case ends the process, so msg is never shown.
                    If pass = "CHANGE_ME_PASSWORD" Then
                        Dim WorkingDirectory As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                        WorkingDirectory = WorkingDirectory.Replace("\Examples", "")
                        System.Diagnostics.Process.Start("explorer.exe", WorkingDirectory)
                        msg = "The WelneNex Local directory should have been shown"
                    End If
                    End

                Case "/NETWORK"
                    Dim pass As String, ret As String
                    ret = InputBox("Password:", "WelneNex")
                    pass = UCase(ret)

                    If pass = "CHANGE_ME_PASSWORD" Then
                        Dim networkDir As String = Tools.Registry.getLocalUser("Software\" & settingsRegNameOnServer & "\Settings", "NetworkDirectory", "")
                        System.Diagnostics.Process.Start("explorer.exe", networkDir)
                        msg = "The WelneNex Network directory should have been shown"
                    End If
                    End

                ' Answering No ends the process with no change; Yes registers the add-in and
                ' leaves the form open showing the result.
                Case "/ON"
                    If MsgBox("Enable WelneNex for " & AccountsName & " Add-in in Excel?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "WelneNex for " & AccountsName) = vbYes Then
                        installInExcel()
                        msg = "WelneNex add-in has been Enabled"
                    Else
                        End
                    End If

                Case "/OFF"
                    If MsgBox("Disable WelneNex for " & AccountsName & " Add-in in Excel?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "WelneNex for " & AccountsName) = vbYes Then
                        unInstallInExcel()
                        msg = "WelneNex add-in has been Disabled"
                    Else
                        End
                    End If


                Case "/upgradeFromCommonNetworkPath"
                    debugLogToAddinExpressFolder("================ Upgrade From common network PATH ==================")

                    ' The three zInstallation cases pass the same name for both arguments and end
                    ' the process without showing the form.
                    Dim x As New zInstallation
                    x.upgradeFromCommonNetworkPath("POSTTRANONLINE", settingsRegNameOnServer)
                    x = Nothing

                    End

                Case "/upgradeToCommonNetworkPath"
                    debugLogToAddinExpressFolder("================ Publish Upgrade to common network PATH ==================")

                    Dim x As New zInstallation
                    x.upgradeToCommonNetworkPath("POSTTRANONLINE", settingsRegNameOnServer)
                    x = Nothing

                    End

                Case "/createShortCuts"

                    Dim x As New zInstallation
                    x.createShortCuts("POSTTRANONLINE", settingsRegNameOnServer)
                    x = Nothing

                    End

                Case Else

                    Dim frmOptionSelection As New optionSelection
                    frmOptionSelection.ShowDialog()
                    ' A ret other than 1 ends the process. Otherwise the first space-separated
                    ' word of the selected item becomes the switch, e.g. an item "/ON enable" runs
                    ' the /ON case.
                    If frmOptionSelection.ret = 1 Then
                        argument = Tools.Text.ExtractFirstWord(frmOptionSelection.ListBox1.Text, " ")
                        GoTo step2
                    End If
                    End
            End Select

        Catch ex As Exception
            ' Err.Description reflects the caught exception; after the message box the form still
            ' opens with whatever msg held when the error occurred.
            Dim strMsg As String = "ErrorMessage: " & Err.Description & vbNewLine & vbNewLine & "At Position " & Globals.LastErrorPosition & ":" & LastErrorPosition2
            debugLogToAddinExpressFolder(strMsg)
            MsgBox(strMsg, vbCritical, ApplicationName)
        End Try

        ' Reached only by cases without End, and it replaces the designer's placeholder text. The
        ' first-install message begins with two blank lines.
        txtRegistration.Text = msg

    End Sub

    ''' <summary>
    ''' Uses the same working-directory rule as Form1_Load, so adxregistrator.exe and
    ''' RenbeRio.dll must sit in the executable's folder, or in its parent when run from
    ''' Examples.
    ''' </summary>
    Public Sub installInExcel()
        Dim WorkingDirectory As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        WorkingDirectory = WorkingDirectory.Replace("\Examples", "")

        Dim AppFile As String = WorkingDirectory & "\adxregistrator.exe"

        ' Registers for the current user only, matching the per-user registry values this program
        ' writes.
        Dim argument As String = "/install=""RenbeRio.dll"" /privileges=user"
        debugLogToAddinExpressFolder("Donkey installInExcel ", AppFile & " " & argument)

        Tools.file.ExecuteProcessWithLongName(AppFile, argument)


        ' Written after registration so the add-in loads at Excel startup; 3 is the Office value
        ' for load at startup, which also re-enables an add-in Office had switched off.
        Tools.Registry.SaveLocalUser("Software\Microsoft\Office\Excel\Addins\WelneNex.AddinModule", "LoadBehavior", 3)

    End Sub

    ''' <summary>
    ''' Only unregisters; it leaves LoadBehavior and the program's settings in place, and
    ''' uninstallMe deletes the settings later.
    ''' </summary>
    Public Sub unInstallInExcel()
        Dim WorkingDirectory As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        WorkingDirectory = WorkingDirectory.Replace("\Examples", "")

        Dim AppFile As String = WorkingDirectory & "\adxregistrator.exe"

        Dim argument As String = "/uninstall=""RenbeRio.dll"" /privileges=user"
        debugLogToAddinExpressFolder("Donkey unInstallInExcel", AppFile & " " & argument)
        Tools.file.ExecuteProcessWithLongName(AppFile, argument)

    End Sub

    ''' <summary>
    ''' Produces a fixed 12-digit sortable text of year, month, day, 24-hour hour and minute; for
    ''' example, 9:05 PM on the 3rd of January gives the year followed by 01032105.
    ''' </summary>
    Public Function FormatDate(filedate As Date) As String
        Return Format(filedate, "yyyyMMddHHmm")
    End Function

    Public Function WaitForExcelToClose(ByVal Title As String) As Boolean

        WaitForExcelToClose = False

        ' Reset before polling so a stop from an earlier wait does not end this one at once.
        StopFlg = False

        Dim frmDialog As frmWaitForExcel = New frmWaitForExcel
        frmDialog.Text = Title

        frmDialog.Show()
        frmDialog.Refresh()

        Dim i As Long = 0

        ' Polls every half second. DoEvents keeps the wait dialog responsive, so something outside
        ' the loop can set StopFlg; otherwise the loop runs until every Excel process has exited.
        While isExcelOpen(Title) = True And StopFlg = False
            Application.DoEvents()
            Threading.Thread.Sleep(500)
            i = i + 1
        End While

        frmDialog.Hide()
        frmDialog = Nothing

        ' True only when the wait ended through StopFlg; if Excel closed first, the result stays
        ' False.
        If StopFlg = True Then
            WaitForExcelToClose = True
            Exit Function
        End If
    End Function

    Public Function isExcelOpen(ByVal Title As String) As Boolean
        Dim AppList() As Process

        ' Matches any process named EXCEL on the local machine, whatever workbook or window it
        ' shows.
        AppList = Process.GetProcessesByName("EXCEL")

        If AppList.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Debug.Print writes only in builds that define DEBUG.
    ''' </summary>
    Public Sub PrintProcesses()
        Dim pr As Process() = Process.GetProcesses()
        For Each p As Process In pr
            Debug.Print(p.ProcessName)
        Next
    End Sub

    Public Sub uninstallMe()
        ' Errors are ignored, so a missing key, or one that cannot be deleted, ends the uninstall
        ' quietly.
        On Error Resume Next
        Tools.Registry.DeleteLocalUserSubKey("Software\" & settingsRegNameOnServer)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try

            If OpenOnOK <> "" Then
                ' Hidden first so the form is gone before Excel or the upgrade manager appears,
                ' since the process ends right after.
                Me.Hide()
                Dim onFinishOpenFile As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & onFinishOpenExample
                If My.Computer.FileSystem.FileExists(onFinishOpenFile) = True Then
                    debugLogToAddinExpressFolder("Donkey", "Open file", onFinishOpenFile)
                    Tools.file.OpenDocument(onFinishOpenFile)
                Else
                    debugLogToAddinExpressFolder("Donkey", "Cannot open file", onFinishOpenFile)
                End If
            Else
                debugLogToAddinExpressFolder("Donkey", "No open file set")
            End If

            debugLogToAddinExpressFolder("OK Button: " & Command())

            Select Case argument
                Case "/ON", "/upgrade", "/install"
                    debugLogToAddinExpressFolder("OK Button: DO Something")
                    Dim WorkingDirectory As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                    WorkingDirectory = WorkingDirectory.Replace("\Examples", "")
                    debugLogToAddinExpressFolder("OK Button:WrkDir=" & WorkingDirectory)
                    ' The install, upgrade and enable paths hand over to the upgrade manager,
                    ' telling it the start came from an install.
                    OpenUpgradeManager(WorkingDirectory, "/fromInstall")
                Case "/uninstall"
                    debugLogToAddinExpressFolder("OK Button: /uninstall")
                    ' Settings are deleted only when the user presses OK after an uninstall, not
                    ' during Form1_Load.
                    uninstallMe()
                Case Else
            End Select

        Catch exp As System.Exception
            debugLogToAddinExpressFolder("OK Button: Error " & exp.Message)
        End Try

        End

    End Sub

    ''' <summary>
    ''' Returns False when the executable is absent from the folder or fails to start, and True once
    ''' it has been started. The caller ignores the result.
    ''' </summary>
    Public Function OpenUpgradeManager(folder As String, arguments As String) As Boolean
        Try
            Dim exePath As String = System.IO.Path.Combine(folder, "GardetiaUpgradeManager.exe")
            debugLogToAddinExpressFolder("OK Button:OpenUpgradeManager " & exePath)

            If Not System.IO.File.Exists(exePath) Then
                Return False
            End If
            Dim startInfo As New System.Diagnostics.ProcessStartInfo()
            startInfo.FileName = exePath
            startInfo.Arguments = arguments
            startInfo.WorkingDirectory = folder
            ' Started through the shell in its own folder, so it runs independently of this
            ' process, which ends right after.
            startInfo.UseShellExecute = True
            System.Diagnostics.Process.Start(startInfo)
            Return True
        Catch exp As System.Exception
            debugLogToAddinExpressFolder("OK Button:OpenUpgradeManager Error " & exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Always returns the same package id that Form1_Load stores as accID. It resets
    ''' onFinishOpenExample to the same value as its initializer.
    ''' </summary>
    Public Function SetAccountsPackageToWorkWith() As String
        SetAccountsPackageToWorkWith = "POSTTRANONLINE"
        onFinishOpenExample = "\WelneNex Online\RenbeRio_0_Examples\Opening Sheet.xlsx"
    End Function

End Class
