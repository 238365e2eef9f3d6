Imports System.IO

Public Class zgetDatabaseConnection
    ''' <summary>
    ''' Candidate base folders keyed by path, each with a score; higher scores are listed first in
    ''' the picker, and network entries scoring above 1 are tagged as recommended.
    ''' </summary>
    Private DirectList As New Dictionary(Of String, Long)
    ''' <summary>
    ''' Full paths of the settings folder that already exist on disk, with how many times each was
    ''' met; any entry here skips the picker entirely.
    ''' </summary>
    Private DirectListAlreadyExists As New Dictionary(Of String, Long)
    ''' <summary>
    ''' Set on every pass of the search to the fixed prefix plus the account id, e.g.
    ''' "WelneNex4Sage50" for id 50; AddFolderToList appends it to each candidate.
    ''' </summary>
    Private folderName As String = ""
    ''' <summary>
    ''' Letters of the network drives found, joined together; a path's first character is tested
    ''' against it with InStr. It is not cleared before a retry, so letters can repeat, which does
    ''' not change those checks.
    ''' </summary>
    Private listOfNetworkLetters As String = ""
    Private ListOfNetworkDrivesUsed As String = ""

    ''' <summary>
    ''' Returns the chosen folder and creates it when missing; if creation throws, the user is told
    ''' and an empty string is returned, so callers must treat "" as no location.
    ''' </summary>
    Public Function getLocation(accId As String, WorkingDirectory As String) As String
        Dim folder As String = getLocationUsingInteligence(accId, WorkingDirectory)
        Try

            debugLogToAddinExpressFolder("getLocation1", "DirectoryExists=" & folder)

            If My.Computer.FileSystem.DirectoryExists(folder) = False Then

                debugLogToAddinExpressFolder("getLocation2", "CreateDirectory=" & folder)

                My.Computer.FileSystem.CreateDirectory(folder)

            End If
        Catch ex As Exception
            MsgBox(ex.ToString & " cannot create directory " & folderName & " do you have FULL access rights on this drive?   Please make sure you do, and install again.", MsgBoxStyle.Critical)
            folder = ""
        End Try
        Return folder
    End Function

    Private Function getLocationUsingInteligence(accId As String, WorkingDirectory As String) As String

' Every retry below jumps back here, where the dictionaries are cleared and the drives rescanned,
' so a newly mapped drive is picked up.
DoOver:

        On Error Resume Next
        folderName = "WelneNex4Sage" & accId
        DirectList.Clear()
        DirectListAlreadyExists.Clear()

        Dim drives As DriveInfo()
        drives = DriveInfo.GetDrives()

        ' Each network drive root enters with score 1 and is then scanned for folders whose names
        ' suggest accounts data.
        For Each drive As DriveInfo In drives

            If drive.DriveType = DriveType.Network Then

                Dim ss = drive.Name
                AddFolderToList(ss, 1)
                listOfNetworkLetters &= Left(ss, 1)

                getAllFolders(ss, 0, True)

            End If

        Next

        debugLogToAddinExpressFolder("getLocationUsingInteligence1", "network drives=" & listOfNetworkLetters)

        ' Only account id 50 adds company folders read from the accounts package.
        If accId = "50" Then
            getSage50Location(accId, folderName, ListOfNetworkDrivesUsed, listOfNetworkLetters)
        End If

        ' A settings folder already present on any candidate is reused without asking the user.
        If DirectListAlreadyExists.Count > 0 Then

            Dim RetX As String = processAlreadyExisting("PostTran" & accId & ".lic")

            debugLogToAddinExpressFolder("getLocationUsingInteligence2", "getLocationUsingInteligence=" & RetX)

            Return RetX

        End If

        debugLogToAddinExpressFolder("getLocationUsingInteligence3", "Showing list of directories to select from")


        'LAST RESORT     

        Dim t As New frmListDirectories
        With t

            Dim l As String = ""

            Dim tl As Long = 0
            tl = 10
            For Each v As Long In DirectList.Values
                If v > tl Then tl = v
            Next

            ' Walks scores from the highest score down to 1 and adds the entries whose score equals
            ' the current one, so the list comes out highest score first.
            Do
                For Each kvp As KeyValuePair(Of String, Long) In DirectList

                    If kvp.Value = tl Then

                        ' A path whose first letter is not a network drive and which is not a UNC
                        ' path is tagged as local; network entries scoring above 1 are recommended
                        ' unless they contain "any.0", which are left out, and score 1 gets no
                        ' tag.
                        If InStr(listOfNetworkLetters, Left(kvp.Key, 1), CompareMethod.Text) = False And Left(kvp.Key, 2) <> "\\" Then
                                l = " - LOCAL NOT RECOMMENDED"
                            Else
                                If kvp.Value > 1 Then
                                If InStr(kvp.Key, "any.0", CompareMethod.Text) > 0 Then
                                    Continue For
                                Else
                                    l = " **** RECOMMENDED ***"
                                End If
                            Else
                                l = ""
                            End If

                        End If

                        ' A drive root such as "Z:\" already ends in a backslash (length 3), so
                        ' the folder name is appended directly, giving "Z:\WelneNex4Sage50 1".
                        If Len(kvp.Key) > 3 Then
                            .ListBox1.Items.Add(kvp.Key & "\" & folderName & " " & kvp.Value & l)
                        Else
                            .ListBox1.Items.Add(kvp.Key & folderName & " " & kvp.Value & l)
                        End If


                    End If

                Next

                tl -= 1

            Loop Until tl < 1

            ' An earlier local install under the working directory is offered for relocation;
            ' answering Yes deletes it with all its contents and the search continues to the
            ' picker.
            If My.Computer.FileSystem.DirectoryExists(WorkingDirectory & "\" & folderName) Then
                If MsgBox("WelneNex has been installed locally on the is PC, and thus can only be used by a single user." & vbCrLf & vbCrLf &
                          "Would you like to relocate to the network, for a Multi user installation?" & vbCrLf & vbCrLf &
                          "if you are happy with current setup, select NO", vbQuestion + vbYesNo, "WelneNex Single User") = vbYes Then
                    My.Computer.FileSystem.DeleteDirectory(WorkingDirectory & "\" & folderName, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    debugLogToAddinExpressFolder("getLocationUsingInteligence4", "Delete local file DeleteDirectory=" & WorkingDirectory & "\" & folderName)
                Else
                    debugLogToAddinExpressFolder("getLocationUsingInteligence5", "Continue with local directory=" & WorkingDirectory & "\" & folderName)
                    Return WorkingDirectory & "\" & folderName
                End If
            End If


            Dim LocalInstallationText As String = "Install LOCAL user account - NOT RECOMENDED Single user"
            ' With no network drives the user either accepts a single-user local folder or maps a
            ' drive, after which the whole search restarts.
            If listOfNetworkLetters = "" Then
                If MsgBox("This computer appears to have NO network drives." & vbCrLf & vbCrLf &
                          "WelneNex needs to share settings, if you have more than one user, thus you should map a drive." & vbCrLf & vbCrLf &
                          "Continue with no network drive... SINGLE USER?", vbYesNo + vbQuestion, "WelneNex Install") = vbYes Then

                    debugLogToAddinExpressFolder("getLocationUsingInteligence6", "No Network drives, so go with=" & WorkingDirectory & "\" & folderName)

                    Return WorkingDirectory & "\" & folderName

                Else


                    MsgBox("Please map drive and press OK.  All user should see same drive and drive letter...", vbInformation, "WelneNex Install")

                    GoTo DoOver
                End If
            Else
                .ListBox1.Items.Add(LocalInstallationText)
                .ShowDialog()

                ' REFRESH from the picker reruns the scan from the top.
                If .Ret = "REFRESH" Then
                    GoTo DoOver
                End If
            End If
            ' Holding Ctrl as the picker closes lets the user type a network directory instead; an
            ' empty entry or a No at the confirmation restarts the search.
            If My.Computer.Keyboard.CtrlKeyDown Then

                Dim RetY As String

                Dim t1 As New frmSageNetworkDirectory
                t1.ShowDialog()
                RetY = t1.NetworkDirectory
                t1 = Nothing

                If RetY = "" Then
                    GoTo DoOver
                Else
                    If MsgBox("Use:" & RetY & " ?", vbQuestion + vbYesNo) = vbNo Then
                        GoTo DoOver
                    End If
                    Return RetY
                End If
            Else
                ' Picking the local entry needs a second confirmation; declining restarts the
                ' search.
                If .Ret = LocalInstallationText Then
                    If MsgBox("Are you sure you want to install shared information on local user acocunt.  No one else will be able to share the license.  Continue?", vbYesNo + vbQuestion, "Install SINGLE user") = vbNo Then
                        GoTo DoOver
                    Else
                        debugLogToAddinExpressFolder("getLocationUsingInteligence7", "Install Local directory=" & WorkingDirectory)

                        Return WorkingDirectory & "\" & folderName
                    End If
                Else
                    ' Any other choice is one of the list lines built above, which hold the path
                    ' followed by score and tag; the text helper's result is returned as the
                    ' folder.
                    Dim E As String = Tools.Text.ExtractCode(.Ret, False, " ")
                    Return E
                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' Folders whose upper-cased path contains BACKUP or " COPY" are passed over; if every existing
    ''' folder is one of these, an empty string is returned.
    ''' </summary>
    Public Function processAlreadyExisting(LicesceFilename As String) As String
        processAlreadyExisting = ""
        Dim stp As Long = 1
        For Each kvp As KeyValuePair(Of String, Long) In DirectListAlreadyExists
            If InStr(UCase(kvp.Key), "BACKUP", CompareMethod.Text) = 0 And InStr(UCase(kvp.Key), " COPY", CompareMethod.Text) = 0 Then
                If stp = 1 Then
                    processAlreadyExisting = kvp.Key
                Else
                    If My.Computer.FileSystem.FileExists(kvp.Key & "\" & LicesceFilename) Then
                        My.Computer.FileSystem.DeleteFile(kvp.Key & "\" & LicesceFilename)
                    End If
                End If
            End If
        Next
        Return processAlreadyExisting
    End Function

    ''' <summary>
    ''' Maps a version number to the data-objects engine of that release; any number outside 27 to
    ''' 33 returns Nothing, which the caller reads as not installed. LastErrorPosition2 records the
    ''' version being tried.
    ''' </summary>
    Private Function createSageDataObjectObject(AccountsAppVersion As Long)
        createSageDataObjectObject = Nothing
        LastErrorPosition2 = "createSageObject: " & AccountsAppVersion
        Select Case AccountsAppVersion
            Case 27
                createSageDataObjectObject = New SageDataObject270.SDOEngine
            Case 28
                createSageDataObjectObject = New SageDataObject280.SDOEngine
            Case 29
                createSageDataObjectObject = New SageDataObject290.SDOEngine
            Case 30
                createSageDataObjectObject = New SageDataObject300.SDOEngine
            Case 31
                createSageDataObjectObject = New SageDataObject310.SDOEngine
            Case 32
                createSageDataObjectObject = New SageDataObject320.SDOEngine
            Case 33
                createSageDataObjectObject = New SageDataObject330.SDOEngine
        End Select

    End Function

    Private Sub getSage50Location(accId As String, folderName As String, ByRef ListOfNetworkDrivesUsed As String, listOfNetworkLetters As String)
        Dim compPath As Object
        ' The settings folder is read from the 32-bit registry view first, then from the native
        ' key when that comes back empty.
        compPath = Tools.Registry.getLocalMachine("Software\Wow6432Node\Sage\Line 50\SettingsFolder", "", "")

        If compPath = "" Then
            compPath = Tools.Registry.getLocalMachine("Software\Sage\Line 50\SettingsFolder", "", "")
        End If

        Try
            Dim AccountsAppVersion As Long = 33
            Dim sdo As Object
            Dim EnumAllAccounts As Object
            ' Counts down from 33 and stops at the first version that yields an engine; if none
            ' does down to 17, sdo stays Nothing and the user is asked whether the package is
            ' installed.
            Do
                sdo = createSageDataObjectObject(AccountsAppVersion)
                If Not IsNothing(sdo) Then
                    Exit Do
                End If
                AccountsAppVersion -= 1
            Loop Until AccountsAppVersion < 17

            If IsNothing(sdo) Then
                MsgBox("Is Sage 50 installed?", vbCritical, "WelneNex for Sage 50")
                Exit Sub
            End If

            'Sage 5 or +
            Dim oWksp As Object
            oWksp = sdo.Workspaces.Add(My.Computer.Name)
            EnumAllAccounts = sdo.GetCompanies(compPath)
            Dim CurrentAccount As Object = EnumAllAccounts.MoveFirst()
            Dim AccountsFileName2 As String = ""
            ' Companies are walked with MoveFirst and MoveNext for Count steps; only those whose
            ' data path is on a network letter or a UNC share add candidates.
            For xv As Integer = 1 To EnumAllAccounts.Count
                Dim AccountsFileName As String = CurrentAccount.Path

                If InStr(listOfNetworkLetters, Left(AccountsFileName, 1), CompareMethod.Text) > 0 Or Left(AccountsFileName, 2) = "\\" Then

                    Try

                        ' Two parents up from the data path, e.g. "Z:\A\B\C" becomes "Z:\A",
                        ' scoring 2 on a network letter and 1 otherwise; a third parent, "Z:\", is
                        ' scored the same way. Errors from a path with no parent are swallowed.
                        AccountsFileName = My.Computer.FileSystem.GetParentPath(AccountsFileName)
                        AccountsFileName = My.Computer.FileSystem.GetParentPath(AccountsFileName)
                        If InStr(listOfNetworkLetters, Left(AccountsFileName, 1), CompareMethod.Text) > 0 Or Left(AccountsFileName, 2) = "\\" Then
                            AddFolderToList(AccountsFileName, 2)
                        Else
                            AddFolderToList(AccountsFileName)
                            If InStr(ListOfNetworkDrivesUsed, Left(AccountsFileName, 1), CompareMethod.Text) = 0 Then
                                ListOfNetworkDrivesUsed &= Left(AccountsFileName, 1)
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        AccountsFileName = My.Computer.FileSystem.GetParentPath(AccountsFileName)
                        If InStr(listOfNetworkLetters, Left(AccountsFileName, 1), CompareMethod.Text) > 0 Then
                            AddFolderToList(AccountsFileName, 2)
                        Else
                            AddFolderToList(AccountsFileName)
                        End If
                    Catch ex As Exception

                    End Try
                End If
                CurrentAccount = EnumAllAccounts.MoveNext()
            Next xv

            ' The workspace is disconnected once all companies have been read.
            If Not oWksp Is Nothing Then
                oWksp.Disconnect()
            End If
            sdo = Nothing

        Catch Ex As Exception
            MsgBox(Ex.ToString & " - Is Sage 50 installed?", vbCritical)

        End Try
    End Sub

    ''' <summary>
    ''' Adds the score to a candidate only while its current score is below 10, so 9 plus 4 gives 13
    ''' and later calls leave it there. It then checks whether the settings folder already exists
    ''' beneath that candidate.
    ''' </summary>
    Public Sub AddFolderToList(p As String, Optional score As Long = 1)

        If DirectList.ContainsKey(p) Then
            If DirectList(p) < 10 Then
                DirectList(p) += score
            End If
        Else
            DirectList.Add(p, score)
        End If

        p &= "\" & folderName
        ' Joining a root such as "Z:\" with "\" doubles the separator, which this collapses to
        ' one.
        p = Left(p, 2) & Mid(p, 3).Replace("\\", "\")
        If My.Computer.FileSystem.DirectoryExists(p) Then


            If DirectListAlreadyExists.ContainsKey(p) Then
                DirectListAlreadyExists(p) += 1
            Else
                DirectListAlreadyExists.Add(p, 1)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Scores the parent of a folder only when the parent lies on a network letter; a path with no
    ''' parent throws and is ignored.
    ''' </summary>
    Public Sub TryFoldaerAbove(p As String, listOfNetworkLetters As String, score As Long)

        Try
            p = My.Computer.FileSystem.GetParentPath(p)
            If InStr(listOfNetworkLetters, Left(p, 1), CompareMethod.Text) > 0 Then
                AddFolderToList(p, score)
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' On Error Resume Next keeps a failing directory call from raising out of the scan.
    ''' </summary>
    Private Function getAllFolders(directory As String, Optional level As Long = 0, Optional goOneLevelDeeper As Boolean = False) As String()

        On Error Resume Next

        For Each p As String In My.Computer.FileSystem.GetDirectories(directory)
            Dim Low As String = ""
            Dim plusPoint As Long = 0
            ' At the drive root the whole path is matched, drive letter included; deeper down only
            ' the last folder name is matched.
            If level = 0 Then
                Low = p
            Else
                'get only the part after the last "\"
                Low = Tools.Text.ExtractLastWord(p, "\", 0)
            End If
            ' Drives already marked as used by company data earn one bonus point on every match.
            If InStr(ListOfNetworkDrivesUsed, Left(p, 1), CompareMethod.Text) > 0 Then
                plusPoint = 1
            End If
            Dim FolderFound As Boolean = False

            ' Keyword scores stack: "Z:\Company Data" gets 1 for DATA and 2 for COMPAN, ending at
            ' 3 before any bonus, while its parent "Z:\" gains 3. Every match also recurses one
            ' level deeper.
            If InStr(UCase(Low), "ACC", CompareMethod.Text) > 0 Or
                    InStr(UCase(Low), "DATA", CompareMethod.Text) > 0 Then
                AddFolderToList(p, 1 + plusPoint)
                getAllFolders(p, level + 1)
                FolderFound = True
            End If

            If InStr(UCase(Low), "COMPAN", CompareMethod.Text) > 0 Then
                AddFolderToList(p, 2 + plusPoint)
                TryFoldaerAbove(p, listOfNetworkLetters, 3 + plusPoint)
                getAllFolders(p, level + 1)
                FolderFound = True
            End If



            If InStr(UCase(Low), "SAGE", CompareMethod.Text) > 0 Then
                AddFolderToList(p, 3 + plusPoint)
                getAllFolders(p, level + 1)
                FolderFound = True
            End If

            If InStr(UCase(Low), "POSTTRAN", CompareMethod.Text) > 0 Then
                AddFolderToList(p, 4 + plusPoint)
                getAllFolders(p, level + 1)
                FolderFound = True
            End If

            ' Only the root call passes goOneLevelDeeper, and recursive calls leave it False, so
            ' unmatched folders are opened just one level below the root.
            If (FolderFound = False) And goOneLevelDeeper Then
                getAllFolders(p, level + 1)
            End If
        Next

    End Function

End Class
