Imports RenbeRio.Globals
Imports TelviVex


''' <summary>
''' Runs the update dialog. Once the form has loaded, one timer tick calls CheckForUpgrade, which
''' sends the installed version to the update server, shows the returned change list in the browser
''' pane, and stores download links and labels in the form's fields. The buttons then either open
''' the upgrade web page, or pass a link list and a prompt to downloadAndRunUpgrade. That routine
''' downloads the installers to the local working folder, moves them onto the network folder, keeps
''' the replaced installer as a _PREV copy, and starts the upgrade helper. Button5_Click reverses
''' that swap using the path saved in the registry.
''' </summary>
Public Class frmGetUpdate

    ''' <summary>
    ''' Filled from the server reply by CheckForUpgrade. It stays empty if the check fails or has
    ''' not run yet.
    ''' </summary>
    Dim LastUpdateUrlForNextVersion As String = ""

    Dim UpdateToDownload2 As String = ""
    Dim UpdateToDownloadDesc2 As String = ""

    ''' <summary>
    ''' The two URL and label pairs come from the server reply. Button3_Click and Button4_Click pass
    ''' them to downloadAndRunUpgrade, so both stay empty until CheckForUpgrade has succeeded.
    ''' </summary>
    Dim nextversiondownloadURL1 As String = ""
    Dim nextversiondownloadText1 As String = ""
    Dim nextversiondownloadURL2 As String = ""
    Dim nextversiondownloadText2 As String = ""


    ''' <summary>
    ''' Any failure, including a timeout or an unreadable reply, ends in the "Failed to contact
    ''' server" message. When that happens, Button2 stays disabled and the browser keeps the waiting
    ''' text set in Load.
    ''' </summary>
    Sub CheckForUpgrade()

        Try

            Dim VersionStrTmp = My.Application.Info.Version.ToString

            ' The three calls on the same string are used as the first, second and third
            ' dot-separated parts of the version.
            Dim SoftV = Tools.Text.ExtractCode(VersionStrTmp, True, ".")
            Dim MajV = Tools.Text.ExtractCode(VersionStrTmp, True, ".")
            Dim MinV = Tools.Text.ExtractCode(VersionStrTmp, True, ".")

            Dim getURL As String = "https://updates.example/Admin/WelneNexGetUpdateVersion.aspx?" &
                "accId=" & settings.settingsInRegistery &
                "&appV=" & settings.AccountsAppVersion &
                "&softV=" & SoftV &
                Format(Globals.ConvertStringToDouble(MajV), "000") &
                Format(Globals.ConvertStringToDouble(MinV), "000")

            ' Waits up to 30 for the reply. Every value below is cut out of the reply by its tag
            ' name, so a tag that is missing gives whatever HTMLGetSectionFromTag returns for it.
            Dim NewVersionInfo = Tools.Internet.GetURL(getURL, 30)
            Dim ListOfChanges = Tools.Tags.HTMLGetSectionFromTag("listofchanges", NewVersionInfo, "", 0)
            Dim DownloadURL = Tools.Tags.HTMLGetSectionFromTag("download", NewVersionInfo, "", 0)
            UpdateToDownload2 = DownloadURL
            Dim Flags = Tools.Tags.HTMLGetSectionFromTag("extraflags", NewVersionInfo, "", 0)
            Dim DateRelease = Tools.Tags.HTMLGetSectionFromTag("daterelease", NewVersionInfo, "", 0)
            Dim SoftVersion = Tools.Tags.HTMLGetSectionFromTag("softversion", NewVersionInfo, "", 0)
            Dim SoftVersionTxt = Tools.Tags.HTMLGetSectionFromTag("softversiontxt", NewVersionInfo, "", 0)

            nextversiondownloadURL1 = Tools.Tags.HTMLGetSectionFromTag("nextversiondownloadURL1", NewVersionInfo, "", 0)
            nextversiondownloadText1 = Tools.Tags.HTMLGetSectionFromTag("nextversiondownloadText1", NewVersionInfo, "", 0)

            nextversiondownloadURL2 = Tools.Tags.HTMLGetSectionFromTag("nextversiondownloadURL2", NewVersionInfo, "", 0)
            nextversiondownloadText2 = Tools.Tags.HTMLGetSectionFromTag("nextversiondownloadText2", NewVersionInfo, "", 0)

            UpdateToDownloadDesc2 = "Upgrade to V" & SoftVersionTxt & "?" & vbNewLine & vbNewLine & "Other machines, on network, will upgrade on opening MS Excel."

            Dim NewVersionLocationurl = Tools.Tags.HTMLGetSectionFromTag("nextversiondownloadURL", NewVersionInfo, "", 0)
            LastUpdateUrlForNextVersion = NewVersionLocationurl ' documentation url for upgrade to version



            ' A change list of 55 characters or fewer counts as no update. An empty reply
            ' therefore shows "None Found", and the Install Update button, which is also the
            ' form's AcceptButton, stays disabled.
            If Len(ListOfChanges) > 55 Then

                Me.Text = "Updates Available for " & settings.AccountsAppName & "..."

                ' The server's HTML is shown as sent, with the [heading] placeholder replaced by
                ' the accounts application name.
                Me.WebBrowser1.DocumentText = ListOfChanges.Replace("[heading]", "Upgrade for " & settings.AccountsAppName)
                Button2.Enabled = True

            Else

                Me.Text = "None Found"
                Me.WebBrowser1.DocumentText = "<font face='Arial'><b>No WelneNex updates were found for this version of " & settings.AccountsAppNameShort & "...</b></font>"

            End If
        Catch ex As Exception


            MsgBox("Failed to contact server", MsgBoxStyle.Critical, Globals.ApplicationName)


        End Try
    End Sub

    Private Sub frmGetUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = "Checking for updates... Please wait..."

        Me.WebBrowser1.DocumentText = "Checking for updates... Please wait..."

    End Sub

    ''' <summary>
    ''' Timer1 is enabled in the designer, so this tick fires shortly after the form is shown. It
    ''' turns itself off first so the server is queried only once and the waiting text has a chance
    ''' to paint.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Timer1.Enabled = False

        Try


            CheckForUpgrade()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Hides the form rather than closing it, so the form and the values it fetched are not
        ' disposed.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Shows the warning, then hands the first next-version pair to the download routine. Any
    ''' exception is swallowed here.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs)
        Try


            MsgBox("The following page will allow you to upgrade to a version for a newer version of your " & settings.AccountsAppNameShort & " system.  You should only apply the correct version for the version of WelneNex for the correct version of " & settings.AccountsAppNameShort & "." & vbNewLine & vbNewLine & "Otherwise you should use the [Install Update] button to upgrade for same version of " & settings.AccountsAppNameShort, MsgBoxStyle.Information, nextversiondownloadText1)
            downloadAndRunUpgrade(nextversiondownloadText1, nextversiondownloadURL1)
        Catch ex As Exception

        End Try


    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Opens the upgrade page in the default browser. No file is downloaded on this path.
        Tools.Internet.OpenURLInBrowser("http://www.vendor.example/Sage-50/Download-Install/Upgrade")
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Returns True when the user may install. On False it has already told the user why and opened
    ''' the download page. On Error Resume Next lets a failing role check fall through with success
    ''' still False.
    ''' </summary>
    Function checkForAdminRights() As Boolean

        On Error Resume Next

        Dim success As Boolean = False

        If My.User.IsAuthenticated Then
            If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                success = True

            End If

        Else
            ' A user who is not authenticated is let through without a role check.
            success = True
        End If


        If success = False Then
            MsgBox("You do not have Administrator rights, and thus cannot install an update." & vbNewLine & vbNewLine & "Please get those rights and try again, or download the install from the web page shown next, and run install as administrator.", MsgBoxStyle.Information, Globals.ApplicationName)
            Tools.Internet.OpenURLInBrowser("http://www.vendor.example/Sage-Line-50/Download")
        End If

        Return success
    End Function
    ''' <summary>
    ''' DownloadList is a comma-separated list. Its first item must be a full URL, and later items
    ''' may be bare file names that are resolved against the first item's folder. Nothing happens
    ''' unless the user answers Yes to Desc.
    ''' </summary>
    Sub downloadAndRunUpgrade(Desc As String, ByVal DownloadList As String)
        Try

            'True Download Update


            If MsgBox(Desc, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Globals.ApplicationName) = MsgBoxResult.Yes Then
                Dim dfile = ""
                LastErrorPosition = "Do Update : "
                LastErrorPosition2 = "Initilisation"
                Dim FileCount As Long = 0
                Dim dFileName = ""
                ' A trailing comma is added so the last item is also read before extraction
                ' returns empty. The first pass only counts the items, for the progress text and
                ' the final success check.
                Dim dFileList = DownloadList & ","
                dFileName = Tools.Text.ExtractCode(dFileList, True, ",")
                Do While dFileName <> ""


                    FileCount = FileCount + 1

                    dFileName = Tools.Text.ExtractCode(dFileList, True, ",")
                Loop

                Dim FileN As Long = 0

                Dim fileDownloaded As Long = 0
                Dim URLDir As String = ""
                Dim LocFile As String = ""
                Dim fileAllNames As String = ""
                dFileName = ""
                ' The list is rebuilt because the counting pass used up dFileList.
                dFileList = DownloadList & ","

                dFileName = Tools.Text.ExtractCode(dFileList, True, ",")

                Do While dFileName <> ""
                    FileN = FileN + 1

                    LastErrorPosition2 = "Downloading 1 " & dFileName
                    txtRegistration.Text = " Downloading file " & FileN & " of " & FileCount
                    ' Refresh and DoEvents repaint the label between downloads, since this loop
                    ' runs on the UI thread.
                    Me.Refresh()
                    Application.DoEvents()

                    Dim fName = Tools.Text.ExtractLastWord(dFileName, "/", 0)
                    ' For example, "base/dir/a.msi,b.msi" gives URLDir "base/dir/" from the first
                    ' item, and the second item becomes "base/dir/b.msi". LocFile is set only
                    ' here, and later it only marks that at least one item was read.
                    If FileN = 1 Then
                        URLDir = dFileName.Substring(0, Len(dFileName) - Len(fName))
                        LocFile = settings.LocalWokingDirectory & fName
                    Else
                        dFileName = URLDir & dFileName
                    End If
                    LastErrorPosition2 = "DownloadFile 2 " & dFileName
                    ' Only successful downloads are counted. The install step below runs only when
                    ' every listed item succeeded.
                    If DownloadFile(dFileName, settings.LocalWokingDirectory & "\" & fName) Then
                        fileDownloaded = fileDownloaded + 1
                    End If
                    fileAllNames = fileAllNames & fName & ","
                    dFileName = Tools.Text.ExtractCode(dFileList, True, ",")

                Loop

                LastErrorPosition2 = "Process"
                If fileDownloaded = FileCount Then
                    If LocFile <> "" Then
                        dFileName = ""

                        dFileName = Tools.Text.ExtractCode(fileAllNames, True, ",")
                        Do While dFileName <> ""

                            ' FileN is reused as a year counter. A name that contains "50_" plus a
                            ' year from ten years ago to next year has "50_" plus that year
                            ' removed, so "Setup50_YYYY.msi" becomes "Setup.msi". Any local file
                            ' that already has the new name is deleted first.
                            For FileN = Year(Now) - 10 To Year(Now) + 1
                                If InStr(dFileName, "50_" & FileN, CompareMethod.Text) Then
                                    Dim newName = dFileName.Replace("50_" & FileN, "")
                                    If My.Computer.FileSystem.FileExists(settings.LocalWokingDirectory & "\" & newName) Then

                                        My.Computer.FileSystem.DeleteFile(settings.LocalWokingDirectory & "\" & newName)
                                    End If
                                    My.Computer.FileSystem.RenameFile(settings.LocalWokingDirectory & "\" & dFileName, newName)

                                    dFileName = newName
                                    Exit For

                                End If
                            Next


                            ' These steps must run in this order. The old _PREV copy is deleted,
                            ' the live network installer is copied to _PREV and that path is saved
                            ' as PREV_Version for Button5_Click, then the live file is deleted and
                            ' replaced with the downloaded one.
                            Dim PrevVer = dFileName.Replace(".msi", "_PREV.msi")
                            LastErrorPosition2 = "DeleteFile 1 " & settings.NetWorkDirectory & "\" & PrevVer & " to " & settings.NetWorkDirectory & "\" & PrevVer
                            If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\" & PrevVer) Then
                                My.Computer.FileSystem.DeleteFile(settings.NetWorkDirectory & "\" & PrevVer)
                            End If
                            ' On a first install there is no live network file, so no _PREV copy
                            ' is made and PREV_Version keeps its earlier value.
                            If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\" & dFileName) Then
                                LastErrorPosition2 = "copy 2 " & settings.NetWorkDirectory & "\" & dFileName & " to " & settings.NetWorkDirectory & "\" & PrevVer

                                My.Computer.FileSystem.CopyFile(settings.NetWorkDirectory & "\" & dFileName, settings.NetWorkDirectory & "\" & PrevVer)
                                Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "PREV_Version", settings.NetWorkDirectory & "\" & PrevVer)

                            End If


                            LastErrorPosition2 = "delete 4 " & settings.NetWorkDirectory & "\" & dFileName
                            If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & "\" & dFileName) Then
                                My.Computer.FileSystem.DeleteFile(settings.NetWorkDirectory & "\" & dFileName)

                            End If

                            LastErrorPosition2 = "copy 3 " & settings.LocalWokingDirectory & "\" & dFileName & " to " & settings.NetWorkDirectory & "\" & dFileName
                            ' The local download is deleted once it has been copied, so only the
                            ' network folder holds the new installer.
                            My.Computer.FileSystem.CopyFile(settings.LocalWokingDirectory & "\" & dFileName, settings.NetWorkDirectory & "\" & dFileName)
                            LastErrorPosition2 = "delete 4 " & settings.LocalWokingDirectory & "\" & dFileName
                            If My.Computer.FileSystem.FileExists(settings.LocalWokingDirectory & "\" & dFileName) Then
                                My.Computer.FileSystem.DeleteFile(settings.LocalWokingDirectory & "\" & dFileName)

                            End If

                            dFileName = Tools.Text.ExtractCode(fileAllNames, True, ",")
                        Loop


                        ' The form is hidden before the helper starts. The helper is started with
                        ' /upgrade from the local working folder and is expected to apply the new
                        ' installer.
                        Me.Hide()

                        MsgBox("Please save your work and close Excel to apply upgrade...", MsgBoxStyle.Information, Globals.ApplicationName)
                        LastErrorPosition2 = "Run " & settings.LocalWokingDirectory & "\WelneNexDonkey.exe /upgrade"
                        Process.Start(settings.LocalWokingDirectory & "\WelneNexDonkey.exe", "/upgrade")

                    End If

                End If
            End If

        Catch ex As Exception

            ' Each step sets LastErrorPosition2 before it runs, so the message and log name the
            ' step that failed, for example "copy 3" followed by the file paths.
            Dim addmessage = "ErrorMessage: " & Err.Description & vbNewLine & vbNewLine & "At Position " & LastErrorPosition & ":" & LastErrorPosition2

            MsgBox(addmessage, MsgBoxStyle.Critical, Globals.ApplicationName)
            Tools.logs.LogErrorMessage("ErrorMessage: " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
        End Try


    End Sub


    Function DownloadFile(SourceUrl As String, ByVal Filename As String) As Boolean
        DownloadFile = False
    End Function

    ''' <summary>
    ''' Does the same as Button3_Click but uses the second next-version URL and label pair.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs)
        Try


            MsgBox("The following page will allow you to upgrade to a version for a newer version of your " & settings.AccountsAppNameShort & " system.  You should only apply the correct version for the version of WelneNex for the correct version of " & settings.AccountsAppNameShort & "." & vbNewLine & vbNewLine & "Otherwise you should use the [Install Update] button to upgrade for same version of " & settings.AccountsAppNameShort, MsgBoxStyle.Information, nextversiondownloadText2)

            downloadAndRunUpgrade(nextversiondownloadText2, nextversiondownloadURL2)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Requires admin rights, then asks once for all network users. Any file error after that is
    ''' shown to the user.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs)

        If checkForAdminRights() Then

            Try


                If MsgBox("Are you sure you, and all other network users, want to roll back to previous version?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, Globals.ApplicationName) = MsgBoxResult.Yes Then

                    ' PREV_Version holds the full network path of the _PREV installer written by
                    ' downloadAndRunUpgrade. An empty or missing value fails the FileExists check,
                    ' so nothing is changed.
                    Dim LastFile As String = Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "PREV_Version", "")

                    If My.Computer.FileSystem.FileExists(LastFile) Then


                        ' The live name is the _PREV path with "_PREV" removed. The current live
                        ' installer is deleted so the previous one can take its name.
                        Dim RollBackFile = LastFile.Replace("_PREV", "")
                        If My.Computer.FileSystem.FileExists(RollBackFile) Then

                            My.Computer.FileSystem.DeleteFile(RollBackFile)

                        End If

                        My.Computer.FileSystem.RenameFile(LastFile, RollBackFile)
                        ' PREV_Version is cleared so that a second rollback finds nothing to
                        ' restore.
                        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "PREV_Version", "")


                        Process.Start(settings.LocalWokingDirectory & "\WelneNexDonkey.exe", "/upgrade")

                    End If
                End If

            Catch ex As Exception

                MsgBox("Roll back failed: " & ex.Message, MsgBoxStyle.Critical, Globals.ApplicationName)

            End Try

        End If

    End Sub
End Class
