Option Explicit On
Imports TelviVex
Imports System.IO

Public Class zInstallationVersionFile
	Public localVersionNoStr As String = ""
	Public CommonNetworkPathVersionNoStr As String = ""
	Public localVersionNo As Long = 0
	Public CommonNetworkPathVersionNo As Long = 0

	Public hasbeenRead As Boolean = False


	Public Sub writeVersion()



		Dim fileName As String = settings.LocalWokingDirectory & "\README.txt"
		Dim FileData As String = "DO NOT EDIT -" & _
			"->" & "<version>" _
		& Format(My.Application.Info.Version.Major, "000") & Format(My.Application.Info.Version.Minor, "000") & Format(My.Application.Info.Version.Build, "000") & Format(My.Application.Info.Version.Revision, "000") & "</version>" & _
		"<versionStr>" & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".") & _
		"</versionStr>" & vbCrLf & _
		vbCrLf & _
		"This file is used by WelneNex to do network updates" & vbCrLf
		If Not Tools.file.WriteTextToFile(fileName, FileData, -1, 0) Then
			MsgBox("WelneNex failed to write to the repository directory at " & fileName & ".  It needs full access to this directory." & vbCrLf & vbCrLf & _
		   "Other users will not get the message to upgrade until this file has been updated." & vbCrLf & vbCrLf & _
			   "Please give rights and try again.", MsgBoxStyle.Critical, ApplicationName)
		End If

	End Sub
	Public Sub readBothVersions(ByVal CommonNetworkPath As String)
		Dim fileName As String = settings.LocalWokingDirectory & "\README.txt"

		hasbeenRead = False
		Dim FileData As String = ""
		Tools.file.ReadFileToText(fileName, FileData)
		localVersionNoStr = Tools.tags.HTMLGetSectionFromTag("versionStr", FileData, "", 0)
		localVersionNo = CLng(Val(Tools.tags.HTMLGetSectionFromTag("version", FileData, "", 0)))
		debugLogToAddinExpressFolder("readBothVersions local " & localVersionNoStr, "", "", "", "", "", "", "", "", "", "", 1024000)
		fileName = CommonNetworkPath & "\README.txt"

		If My.Computer.FileSystem.FileExists(fileName) Then
			Tools.file.ReadFileToText(fileName, FileData)
			CommonNetworkPathVersionNoStr = Tools.tags.HTMLGetSectionFromTag("versionStr", FileData, "", 0)
			CommonNetworkPathVersionNo = CLng(Val(Tools.tags.HTMLGetSectionFromTag("version", FileData, "", 0)))
			debugLogToAddinExpressFolder("readBothVersions network " & CommonNetworkPathVersionNoStr, "", "", "", "", "", "", "", "", "", "", 1024000)
			hasbeenRead = True
		End If


	End Sub
End Class
Public Class zInstallation
	Private versionFile As New zInstallationVersionFile
	Private thisIsNewerVersionFlg As Boolean = False
	Public SetupWindowText As String = ""

	Public Sub setCommonNetworkPath(ByVal NewData As String)
		Dim newfolder As String = Tools.tags.HTMLGetSectionFromTag("commonNetworkFolder", NewData, "", 0)
		Dim needToDoLater As Boolean = False
        If newfolder = "" Then newfolder = CStr(Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "ClientInstallDirectory", ""))

        If newfolder <> settings.CommonNetworkPath Then
            LastErrorPosition2 = "setCommonNetworkPath changed"

            If UCase(newfolder) = "BLANK" Then
                settings.CommonNetworkPath = ""

                SetupWindowText = "Repository Directory = DISABLED "

            ElseIf My.Computer.FileSystem.DirectoryExists(newfolder) Then
                settings.CommonNetworkPath = newfolder
                needToDoLater = True
                SetupWindowText = "Repository Directory =" & settings.CommonNetworkPath

            Else
                SetupWindowText = "Repository Directory =" & newfolder & " NOT VISIBLE"

            End If


            LastErrorPosition2 = "setCommonNetworkPath changed2"

            Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "ClientInstallDirectory", settings.CommonNetworkPath)
            If needToDoLater Then afterInitialise(True)
            debugLogToAddinExpressFolder("commonNetworkFolder = " & newfolder, "", "", "", "", "", "", "", "", "", "", 1024000)
        End If
    End Sub
    Public Function afterInitialise(Optional ByVal dontDoUpgrade As Boolean = False) As Boolean
        afterInitialise = False
        Dim CommonNetworkPath As String
        Try
            LastErrorPosition2 = "afterInitialise versionFile.writeVersion()"
            afterInitialise = True
            versionFile.writeVersion()

            LastErrorPosition2 = "afterInitialise Stage2"
            settings.CommonNetworkPath = CStr(Tools.Registry.getLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "ClientInstallDirectory", ""))

            CommonNetworkPath = settings.CommonNetworkPath & "\"

            LastErrorPosition2 = "afterInitialise Stage3"
            If compareAndCopyIfNewer("WelneNexDonkey.exe",
                settings.LocalWokingDirectory & "\Tags", settings.LocalWokingDirectory, True) Then debugLogToAddinExpressFolder("Tags/WelneNexDonkey.exe  is newer and was updated", "", "", "", "", "", "", "", "", "", "", 1024000)

            LastErrorPosition2 = "afterInitialise Stage6"

            Dim sLinkDir As String = ""
            Select Case settings.AccountsAppID
                Case "50"
                    sLinkDir = "WelneNex for Sage 50"
                Case "200"
                    sLinkDir = "WelneNex for Sage 200"
                Case Else
                    sLinkDir = "WelneNex Online"
            End Select

            LastErrorPosition2 = "afterInitialise Stage7"

            If Not CheckShortCutFolderExists(sLinkDir) Then
                debugLogToAddinExpressFolder("/createShortCuts cause no folder " & Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs\" & sLinkDir, "", "", "", "", "", "", "", "", "", "", 1024000)

                If My.Computer.FileSystem.FileExists(settings.LocalWokingDirectory & "\WelneNexDonkey.exe") Then
                    Tools.file.ExecuteProcessWithArg(settings.LocalWokingDirectory & "\WelneNexDonkey.exe", "/createShortCuts", 0, -1)
                End If

            Else
                debugLogToAddinExpressFolder("check /createShortCuts folder exists " & Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs\" & sLinkDir, "", "", "", "", "", "", "", "", "", "", 1024000)
            End If


            If settings.CommonNetworkPath.Length > 5 Then
                Dim RestartExcel As Boolean = False
                SetupWindowText = "Repository Directory =" & settings.CommonNetworkPath

                LastErrorPosition2 = "afterInitialise Stage4"
                If My.Computer.FileSystem.DirectoryExists(settings.CommonNetworkPath) Then

                    If compareAndCopyIfNewer("WelneNexDonkey.exe",
                    CommonNetworkPath, settings.LocalWokingDirectory, False) Then
                        debugLogToAddinExpressFolder("CommonNetworkPath WelneNexDonkey is newer", "", "", "", "", "", "", "", "", "", "", 1024000)
                    End If
                    LastErrorPosition2 = "afterInitialise Stage5"

                    versionFile.readBothVersions(CommonNetworkPath)

                    'if file not visible
                    If versionFile.hasbeenRead Then
                        If versionFile.CommonNetworkPathVersionNo > versionFile.localVersionNo Then
                            RestartExcel = True
                            debugLogToAddinExpressFolder("CommonNetworkPath version is newer " & versionFile.CommonNetworkPathVersionNoStr, "", "", "", "", "", "", "", "", "", "", 1024000)
                        Else
                            If versionFile.CommonNetworkPathVersionNo < versionFile.localVersionNo Then
                                thisIsNewerVersionFlg = True
                            End If
                        End If
                    Else	'file not readable when upgrading must be the newest.
                        thisIsNewerVersionFlg = True
                    End If

                    uploadRegfilesIfNeedBe()

                    LastErrorPosition2 = "afterInitialise Stage8"

                    If RestartExcel Then
                        If dontDoUpgrade Then	'called on opening
                            MsgBox("WelneNex has a newer version available.  Please reboot Excel to upgrade.", MsgBoxStyle.Information, ApplicationName)
                        Else	 'called on connect
                            If compareAndCopyIfNewer("WelneNexDonkey.exe",
                                 CommonNetworkPath, settings.LocalWokingDirectory, True) Then debugLogToAddinExpressFolder("WelneNexDonkey.exe updated", "", "", "", "", "", "", "", "", "", "", 1024000)
                            If compareAndCopyIfNewer("readme.txt",
                                 CommonNetworkPath, settings.LocalWokingDirectory, True) Then debugLogToAddinExpressFolder("readme.txt updated", "", "", "", "", "", "", "", "", "", "", 1024000)

                            LastErrorPosition2 = "afterInitialise Stage9"
                            Tools.file.ExecuteProcessWithArg(settings.LocalWokingDirectory & "\WelneNexDonkey.exe", "/upgradeFromCommonNetworkPath", 0, -1)

                            afterInitialise = False
                            debugLogToAddinExpressFolder("run " & settings.LocalWokingDirectory & "\WelneNexDonkey.exe /upgradeFromCommonNetworkPath", "", "", "", "", "", "", "", "", "", "", 1024000)
                            excelHelper.ApplicationClose()
                        End If
                    End If
                Else
                    SetupWindowText = "Repository Directory =" & settings.CommonNetworkPath & " NOT VISIBLE"

                End If
            End If
        Catch ex As Exception
            Dim txt As String = "ErrorMessage: " & Err.Description & vbCrLf & vbCrLf & _
                        "At Position " & LastErrorPosition & ":" & LastErrorPosition2
            Tools.logs.LogErrorMessage("ErrorMessage: " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
            debugLogToAddinExpressFolder("ErrorMessage: " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2, "", "", "", "", "", "", "", "", "", "", 1024000)
        End Try
    End Function
    Private Function CheckShortCutFolderExists(folderName As String) As Boolean
        CheckShortCutFolderExists = False
        Try
            Dim SMPrograms As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) & "\Programs"
            If My.Computer.FileSystem.DirectoryExists(SMPrograms) Then
                Dim SCFolder As String = SMPrograms & "\" & folderName
                Return My.Computer.FileSystem.DirectoryExists(SCFolder)
            End If
        Catch ex As Exception

        End Try
    End Function

    Public Sub pushUpdatesToCommonFolder()
		Try
			Tools.file.ExecuteProcessWithArg(settings.LocalWokingDirectory & "\WelneNexDonkey.exe", "/upgradeToCommonNetworkPath", 0, -1)
		Catch ex As Exception

		End Try

	End Sub
	Public Function thisIsNewerVersion() As Boolean

		Return thisIsNewerVersionFlg
	End Function
	Public Sub thisIsNewerVersionReset()
		thisIsNewerVersionFlg = False
	End Sub

	Private Function compareAndCopyIfNewer(ByVal filename As String, ByVal source As String, ByVal Destination As String, ByVal andCopy As Boolean) As Boolean
		Try
			With My.Computer.FileSystem
				If .FileExists(Destination & "\" & filename) And _
							   .FileExists(source & "\" & filename) Then
					If .GetFileInfo(source & "\" & filename).LastWriteTime > .GetFileInfo(Destination & "\" & filename).LastWriteTime Then
						If andCopy Then
							.CopyFile(source & "\" & filename, Destination & "\" & filename & ".tmp", True)
							If .FileExists(Destination & "\" & filename) Then My.Computer.FileSystem.DeleteFile(Destination & "\" & filename)
							.MoveFile(Destination & "\" & filename & ".tmp", Destination & "\" & filename)
							debugLogToAddinExpressFolder("Copied " & source & "\" & filename & " to " & Destination & "\" & filename, "", "", "", "", "", "", "", "", "", "", 1024000)
						End If
						Return True
					End If
				End If
			End With
		Catch ex As Exception
			debugLogToAddinExpressFolder("ERROR Failed Copied " & source & "\" & filename & " to " & Destination & "\" & filename, "", "", "", "", "", "", "", "", "", "", 1024000)

		End Try
	End Function
	Public Sub uploadRegfilesIfNeedBe()
		Dim CommonNetworkPath = settings.CommonNetworkPath & "\"
		Dim Nwd As String = CommonNetworkPath & "Network"
		Try
			Select Case settings.AccountsAppID
				Case "50"
					If Not My.Computer.FileSystem.FileExists(Nwd & "\POSTTRAN50.DAT") Then
						Tools.file.CheckDirectoryExistsOrCreate(Nwd)
						debugLogToAddinExpressFolder("CommonNetworkPath copy registration " & Nwd & "\POSTTRAN50.DAT " & _
									  " to " & CommonNetworkPath & "\Network\POSTTRAN50.DAT", "", "", "", "", "", "", "", "", "", "", 1024000)
						My.Computer.FileSystem.CopyFile(settings.LocalWokingDirectory & "\Network\POSTTRAN50.DAT", CommonNetworkPath & "\Network\POSTTRAN50.DAT")
						My.Computer.FileSystem.CopyFile(settings.LocalWokingDirectory & "\Network\POSTTRAN50EXTRA.DAT", CommonNetworkPath & "\Network\POSTTRAN50EXTRA.DAT")
					End If

				Case "200"
					If Not My.Computer.FileSystem.FileExists(Nwd & "\POSTTRAN200.DAT") Then
						Tools.file.CheckDirectoryExistsOrCreate(Nwd)

						debugLogToAddinExpressFolder("CommonNetworkPath copy registration " & Nwd & "\POSTTRAN200.DAT " & _
								  " to " & CommonNetworkPath & "\Network\POSTTRAN200.DAT", "", "", "", "", "", "", "", "", "", "", 1024000)
						My.Computer.FileSystem.CopyFile(settings.LocalWokingDirectory & "\Network\POSTTRAN200.DAT", CommonNetworkPath & "\Network\POSTTRAN200.DAT")
						My.Computer.FileSystem.CopyFile(settings.LocalWokingDirectory & "\Network\POSTTRAN200EXTRA.DAT", CommonNetworkPath & "\Network\POSTTRAN200EXTRA.DAT")
						My.Computer.FileSystem.CopyFile(settings.LocalWokingDirectory & "\Network\POSTTRAN200MAN.DAT", CommonNetworkPath & "\Network\POSTTRAN200MAN.DAT")
						My.Computer.FileSystem.CopyFile(settings.LocalWokingDirectory & "\Network\POSTTRAN200PROJ.DAT", CommonNetworkPath & "\Network\POSTTRAN200PROJ.DAT")
					End If

				Case Else
			End Select
		Catch ex As Exception

		End Try

	End Sub

End Class
