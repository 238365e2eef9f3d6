Imports IWshRuntimeLibrary
Imports System.IO

Public Class Form1
    Private AppId As String = ""
    ''' <summary>
    ''' Expected total file count, read at the start of each install; updateProgress divides by it
    ''' and leaves the bar untouched while it is zero.
    ''' </summary>
    Private noFiles As Long = 0
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If My.Computer.FileSystem.FileExists("C:\ThisIsAdevMachine.flg") Then
            runningOnDevMachine = True
        End If
        ApplicationName = "WelneNex Online Client Install"
        Me.Text = ApplicationName & " " & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".")
        ' The returned identifier is used only to label the log's opening banner line.
        AppId = Installation.initForClientInstall

        Label1.Text = "Install " & Installation.startMenuDirectory & "?" & vbCrLf &
            "IMPORTANT: Please make sure Excel is closed"
        debugLogToAddinExpressFolder("============ Client install for WelneNex " & AppId & " =============", "", "", "", "", "", "", "", "", "", "")

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        LastErrorPosition = ApplicationName
        Try
            noFiles = Installation.GetNoInstallFiles

            ' Running file counter, passed ByRef through every syncFolder call, so the progress
            ' bar and the final logged count accumulate across all folders.
            Dim r As Long = 0
            Me.ProgressBar1.Visible = True
            Me.ProgressBar1.Value = 0

            debugLogToAddinExpressFolder("install started", "", "", "", "", "", "", "", "", "", "")
            Application.DoEvents()

            Dim cnt As Long = 0
            ' Each pass shows a blocking message while Excel is still running; the fourth
            ' detection, when cnt reaches 4, ends the whole program instead of waiting further.
            Do While True
                If Installation.IsExcelProcessRunning() = False Then
                    Exit Do
                Else
                    cnt += 1
                    If cnt > 3 Then
                        MsgBox("Please close Excel.exe process by rebooting.  This install program will close.", MsgBoxStyle.Critical, Globals.ApplicationName)
                        End
                    End If
                    MsgBox("Please close Excel.", MsgBoxStyle.Critical, Globals.ApplicationName)
                End If
            Loop
            ' GetFiles returns only top-level files, so the root and every nested folder must each
            ' be listed as their own sync call.
            syncFolder(r, Installation.CommonNetworkPath, Installation.LocalWokingDirectory)
            syncFolder(r, Installation.CommonNetworkPath & "\RenbeRio_0_Examples", Installation.LocalWokingDirectory & "\RenbeRio_0_Examples")
            syncFolder(r, Installation.CommonNetworkPath & "\RenbeRio_0_Tags", Installation.LocalWokingDirectory & "\RenbeRio_0_Tags")

            syncFolder(r, Installation.CommonNetworkPath & "\RenbeRio_Quick_Examples", Installation.LocalWokingDirectory & "\RenbeRio_Quick_Examples")
            syncFolder(r, Installation.CommonNetworkPath & "\RenbeRio_Quick_Tags", Installation.LocalWokingDirectory & "\RenbeRio_Quick_Tags")

            syncFolder(r, Installation.CommonNetworkPath & "\Examples", Installation.LocalWokingDirectory & "\Examples")
            syncFolder(r, Installation.CommonNetworkPath & "\OtherFiles", Installation.LocalWokingDirectory & "\OtherFiles")
            syncFolder(r, My.Computer.FileSystem.GetParentPath(Installation.CommonNetworkPath) & "\OtherFiles\ChillKat32", Installation.LocalWokingDirectory & "\OtherFiles\ChillKat32")
            syncFolder(r, My.Computer.FileSystem.GetParentPath(Installation.CommonNetworkPath) & "\OtherFiles\ChillKat64", Installation.LocalWokingDirectory & "\OtherFiles\ChillKat64")
            syncFolder(r, Installation.CommonNetworkPath & "\Network", Installation.LocalWokingDirectory & "\Network")

            Globals.debugLogToAddinExpressFolder("install finished " & r & " files", "", "", "", "", "", "", "", "", "", "")

            Dim TheExe = Installation.LocalWokingDirectory & "\WelneNexDonkey.exe"
            LastErrorPosition2 = "run donkey  /install " & TheExe
            debugLogToAddinExpressFolder("run " & TheExe & " /install", "", "", "", "", "", "", "", "", "", "")
            Label1.Text = "Installing into Excel"
            Application.DoEvents()
            Tools.WaitFor(3)
            ' Process.Start returns without waiting, so the installer exits right after launching
            ' the helper with its /install switch.
            System.Diagnostics.Process.Start(TheExe, "/install")
        Catch ex As Exception
            ' Err.Description carries the caught exception's message; the two breadcrumbs show
            ' which step failed, and for copies which folder pair.
            Dim errString = "ErrorMessage: " & Err.Description & vbCrLf & vbCrLf & "At Position " & LastErrorPosition & ":" & LastErrorPosition2
            ' The form is TopMost, so it is hidden first to keep it from covering the error box.
            Me.Hide()
            MsgBox(errString, MsgBoxStyle.Critical, ApplicationName)
            Globals.debugLogToAddinExpressFolder("ErrorMessage: " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2, "", "", "", "", "", "", "", "", "", "")
        End Try
        End

    End Sub

    ''' <summary>
    ''' Maps the running count to a 0-100 bar value: with noFiles = 8 and c = 3, 37.5 rounds to 38
    ''' by CLng, and counts past noFiles are clipped to 100.
    ''' </summary>
    Sub updateProgress(c As Long)
        If noFiles > 0 Then
            Dim cD = CDbl(c) / CDbl(noFiles) * 100
            Dim cL = CLng(cD)
            If cL > 100 Then cL = 100
            Me.ProgressBar1.Value = CInt(cL)
        End If

        Application.DoEvents()
        ' Adds 50 ms per file, so 200 files add about 10 seconds to the install.
        Threading.Thread.Sleep(50)
    End Sub

    ''' <summary>
    ''' Copies each top-level file of Source to Destination through compareAndCopyIfNewer, skipping
    ''' names equal to either exclusion without regard to case; the empty defaults exclude nothing.
    ''' </summary>
    Sub syncFolder(ByRef c As Long, Source As String, Destination As String, Optional ExcludeFile As String = "", Optional ExcludeFile2 As String = "", Optional mustContain As String = "")
        LastErrorPosition2 = "sync " & Source & " to " & Destination
        Dim dirInfo As New DirectoryInfo(Source)
        Dim fInfos As FileInfo() = dirInfo.GetFiles()
        For Each f In fInfos
            If f.Name.ToUpper <> ExcludeFile.ToUpper And f.Name.ToUpper <> ExcludeFile2.ToUpper Then
                If mustContain <> "" Then
                    ' The name is uppercased before the test, so mustContain must itself be
                    ' uppercase to ever match.
                    If f.Name.ToUpper.Contains(mustContain) Then
                        Installation.compareAndCopyIfNewer(f.Name,
                                                       Source, Destination, True, True)
                    End If
                Else
                    Installation.compareAndCopyIfNewer(f.Name,
                                                       Source, Destination, True, True)
                End If

            End If

            ' Excluded and filtered files still advance the counter, so the bar reaches its end
            ' even when files are skipped.
            c += 1
            Label1.Text = "Install " & f.Name
            updateProgress(c)

        Next

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub
End Class
