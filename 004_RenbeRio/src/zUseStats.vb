Imports System.IO
Imports System.Threading
Public Class zUseStats
    Dim Directory As String = ""
    Dim FilenameUpdateDate As String = ""
    Shared MessgaeTreadBusy As Boolean = False
    Dim LicenseNo As Long = 0
    Public UseageURL As String = "https://www.usage-server.example/Reg/webservice/ZServerRegUsage.aspx?d="

    ''' <summary>
    ''' LicenseNo is later checked for being above zero before any upload thread is started, and
    ''' regUseLocalServer switches the upload address between the local development server and the
    ''' public one.
    ''' </summary>
    Public Sub New(ByVal _Directory As String, ByVal _LicenseNo As Long)
        Directory = _Directory
        LicenseNo = _LicenseNo
        If regUseLocalServer Then
            UseageURL = "http://localhost:55299/Reg/webservice/ZServerRegUsage.aspx?d="
        Else
            UseageURL = "https://www.usage-server.example/Reg/webservice/ZServerRegUsage.aspx?d="
        End If
    End Sub

    ''' <summary>
    ''' Adds this call's counts to the running totals for the current month and tag, rewrites the
    ''' month file, then may start a background upload. For example, a file holding 5,2,1 plus a
    ''' call with 3,0,4 leaves 8,2,5 on disk. Each month and tag pair gets its own file, named
    ''' WelneNex_yyyyMM_Tag.txt.
    ''' </summary>
    Public Sub postUseage(ByVal A1Tag As String, ByVal NewCount As Long, ByVal UpdateCount As Long, ByVal Count_Delete As Long)
        Dim currentNewCount As Long = 0
        Dim currentUpdateCount As Long = 0
        Dim currentCount_Delete As Long = 0
        Dim Filename As String = Directory & "\WelneNex_" & Format(Now(), "yyyyMM") & "_" & A1Tag & ".txt"
        Dim Contents As String = ""
        ' DoServerUpdate runs on another thread and reads this path, so the path must be set
        ' before the thread starts.
        FilenameUpdateDate = Directory & "\WelneNex_LastDate.txt"
        If My.Computer.FileSystem.FileExists(Filename) Then
            Tools.file.ReadFileToText(Filename, Contents)
            ' The fields are read in the same order SaveToFile writes them; the month and tag are
            ' read only to reach the three counts.
            Dim _YearMonth As String = Tools.Text.ExtractCode(Contents, True, ",")
            Dim _Tag As String = Tools.Text.ExtractCode(Contents, True, ",")
            currentNewCount = Tools.Text.ExtractCode(Contents, True, ",")
            currentUpdateCount = Tools.Text.ExtractCode(Contents, True, ",")
            currentCount_Delete = Tools.Text.ExtractCode(Contents, True, ",")
            NewCount += currentNewCount
            UpdateCount += currentUpdateCount
            Count_Delete += currentCount_Delete
        End If
        SaveToFile(Filename, Format(Now(), "yyyyMM"), A1Tag, NewCount, UpdateCount, Count_Delete)

        If LicenseNo > 0 Then
            ' The busy flag is set here before the thread starts, so a new upload thread is started
            ' only when no earlier one is still running.
            If MessgaeTreadBusy = False Then
                MessgaeTreadBusy = True
                Dim newThread As New Thread(AddressOf DoServerUpdate) ' start up a new thread to send the usage stats
                newThread.Start()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends the stored stats at most once per more-than-three-day window, tracked by the yyyyMMdd
    ''' value in WelneNex_LastDate.txt. A missing date file is only created with today's date, so
    ''' the first upload waits for a later call.
    ''' </summary>
    Private Sub DoServerUpdate()
        MessgaeTreadBusy = True
        Try
            ' Static keeps the attempt count for this instance across calls. After four attempts
            ' in one session, the date is simply moved forward without sending.
            Static DayNo As Long = 0
            LastErrorPosition2 = "DoServerUpdate " & FilenameUpdateDate
            If My.Computer.FileSystem.FileExists(FilenameUpdateDate) Then
                Dim ContentsForChk As String = ""
                Tools.file.ReadFileToText(FilenameUpdateDate, ContentsForChk)
                Dim FromDate As Long = Tools.Text.ExtractCode(ContentsForChk, False, ",")
                Dim FromDayNo As Double = ConvertStringToDouble(Format(Now(), "yyyyMMdd"))
                ' Both values are yyyyMMdd numbers, so within a month the gap is in days. Across a
                ' month end the gap jumps, so day 30 to day 2 of the next month gives 72, not 3.
                If (FromDayNo - FromDate) > 3 Then
                    If DayNo < 4 Then
                        DayNo += 1
                        ' The date is moved forward only when the server accepts the data. After a
                        ' failure, the next postUseage call tries again while attempts remain.
                        If SendDataToServer() = True Then
                            Update_UpdateDate(FilenameUpdateDate)
                        End If
                    Else
                        Update_UpdateDate(FilenameUpdateDate)
                    End If
                End If
            Else
                Update_UpdateDate(FilenameUpdateDate)
            End If
        Catch ex As Exception
            Dim tMsg = "ErrorMessage: " & Err.Description & vbCrLf & vbCrLf & "Sending Stats" & vbCrLf & vbCrLf & LastErrorPosition2
            MsgBox(tMsg, vbOKOnly + vbCritical, ApplicationName)
            Tools.logs.LogErrorMessage("ErrorMessage: " & Err.Description & " At Position:" & LastErrorPosition & ":" & LastErrorPosition2)
            Tools.logs.LogErrorMessage(ex.Message)
            Tools.logs.LogErrorMessage(ex.Source)
            Tools.logs.LogErrorMessage(ex.StackTrace)
        End Try

        MessgaeTreadBusy = False
    End Sub

    Private Sub SaveToFile(ByVal Filename As String, ByVal YearMonth As String, ByVal A1Tag As String, ByVal _NewCount As Long, ByVal _UpdateCount As Long, ByVal _Count_Delete As Long)
        ' Only the first comma-separated line is parsed back by postUseage and SendDataToServer.
        ' The two text lines after it are never read.
        Dim Data As String = YearMonth & "," & A1Tag & "," & _NewCount & "," & _UpdateCount & "," & _Count_Delete & "," & vbCrLf & "this file contains usage stats sent our server to allow us know who we should infrom of major changes to software which may affect you." & vbCrLf & "It simply sends Licience number, Month, Tag, new records count, Updated count and delete records.  NO financial infor is uploaded."
        Tools.file.WriteTextToFile(Filename, Data, -1, -1)
    End Sub

    ''' <summary>
    ''' The trailing comma lets ExtractCode read the date back as a single field.
    ''' </summary>
    Private Sub Update_UpdateDate(ByVal FilenameUpdateDate As String)
        Dim Contentsfordate As String = Format(Now(), "yyyyMMdd") & ","
        Tools.file.WriteTextToFile(FilenameUpdateDate, Contentsfordate, -1, -1)
    End Sub

    ''' <summary>
    ''' Reads a stats file back in the order SaveToFile writes it: the month and tag, then the new,
    ''' updated and deleted counts, which are returned.
    ''' </summary>
    Private Function ReadStatsFile(ByVal Filename As String, ByRef YearMonth As String, ByRef A1Tag As String) As Long()
        Dim Contnts As String = ""
        Tools.file.ReadFileToText(Filename, Contnts)
        YearMonth = Tools.Text.ExtractCode(Contnts, True, ",")
        A1Tag = Tools.Text.ExtractCode(Contnts, True, ",")
        Dim NewCount As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Contnts, True, ","))
        Dim UpdateCount As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Contnts, True, ","))
        Dim Count_Delete As Long = ConvertStringToDouble(Tools.Text.ExtractCode(Contnts, True, ","))
        Return New Long() {NewCount, UpdateCount, Count_Delete}
    End Function

    ''' <summary>
    ''' Gathers every WelneNex_*.txt file into one query string and deletes those files (keeping any
    ''' counts added meanwhile) only if the server answers exactly "YES". Returns False on any other
    ''' reply or exception, leaving the files in place for the next try.
    ''' </summary>
    Private Function SendDataToServer() As Boolean
        SendDataToServer = False
        Try
            LastErrorPosition2 = "SendDataToServer Dir:" & Directory
            Dim di As New IO.DirectoryInfo(Directory)
            ' This pattern also matches WelneNex_LastDate.txt. After a successful send it is
            ' deleted here and then rewritten by Update_UpdateDate in DoServerUpdate.
            Dim diar1 As IO.FileInfo() = di.GetFiles("WelneNex_*.txt")
            Dim DataToSend As String = ""
            Dim SentCounts As New Dictionary(Of String, Long())

            For Each dra As FileInfo In diar1
                If String.Equals(dra.Name, "WelneNex_LastDate.txt", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim YearMonth As String = ""
                Dim A1Tag As String = ""
                LastErrorPosition2 = "SendDataToServer Reading:" & dra.FullName.ToString
                Dim counts As Long() = ReadStatsFile(dra.FullName, YearMonth, A1Tag)
                SentCounts(dra.FullName) = counts
                ' Records stop being added once the payload reaches 2010 characters, though the
                ' last one added can push it past that. Files skipped this way are still deleted
                ' when the send succeeds.
                If Len(DataToSend) < 2010 Then
                    DataToSend &= YearMonth & "|" & A1Tag & "|" & counts(0) & "|" & counts(1) & "|" & counts(2) & "|"
                End If
            Next

            ' The final form is the URL, then the licence number, then records such as
            ' 42|yyyyMM|Tag|8|2|5|, all joined by pipes.
            DataToSend = UseageURL & LicenseNo & "|" & DataToSend
            LastErrorPosition2 = "SendDataToServer Sending:" & DataToSend
            Dim Result As String
            Result = Tools.Internet.GetURL(DataToSend, 30)
            If Result = "YES" Then
                SendDataToServer = True
                For Each dra As FileInfo In diar1
                    LastErrorPosition2 = "SendDataToServer Deleting:" & dra.FullName.ToString
                    If My.Computer.FileSystem.FileExists(dra.FullName.ToString) Then
                        If SentCounts.ContainsKey(dra.FullName) Then
                            Dim NowYearMonth As String = ""
                            Dim NowTag As String = ""
                            Dim NowCounts As Long() = ReadStatsFile(dra.FullName, NowYearMonth, NowTag)
                            Dim NowNew As Long = NowCounts(0) - SentCounts(dra.FullName)(0)
                            Dim NowUpdate As Long = NowCounts(1) - SentCounts(dra.FullName)(1)
                            Dim NowDelete As Long = NowCounts(2) - SentCounts(dra.FullName)(2)
                            If NowNew <> 0 OrElse NowUpdate <> 0 OrElse NowDelete <> 0 Then
                                SaveToFile(dra.FullName.ToString, NowYearMonth, NowTag, NowNew, NowUpdate, NowDelete)
                                Continue For
                            End If
                        End If
                        My.Computer.FileSystem.DeleteFile(dra.FullName.ToString)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Function

End Class

''' <summary>
''' Keeps an encrypted daily list of computer names in one file and refuses a new computer once the
''' day's count would pass the limit.
''' </summary>
Public Class zUserCount
    Dim Filename As String

    Public Sub New(ByVal _Filename As String)
        Filename = _Filename
    End Sub

    Const EncryptFile As Boolean = True
    ''' <summary>
    ''' Returns False when this computer is already listed, when it is added, or when the list is
    ''' from another day and gets restarted. It returns True only when adding this computer would
    ''' exceed the limit, and the file is then left unchanged.
    ''' </summary>
    Public Function IsUserCountExceeded(ByVal NoUsersLimit As Long) As Boolean
        Dim currentUserList As String = ""
        IsUserCountExceeded = False
        If My.Computer.FileSystem.FileExists(Filename) = True Then
            Tools.file.ReadFileToText(Filename, currentUserList)
            Dim _DateCreated As String
            Dim UseDMYDate As Boolean = True
            Dim UsersCount As Long
            If EncryptFile = True Then
                currentUserList = Tools.Encript.Dycript(currentUserList)
            End If
            _DateCreated = Tools.Text.ExtractCode(currentUserList, False, ",") ' Date of File
            If _DateCreated = Format(Now(), "yyyyMMdd") Then
                If InStr(currentUserList, My.Computer.Name & ",") > 0 Then ' Already in the list
                    Exit Function
                End If
                ' Each name is followed by a comma, and so is the date, so the comma count minus
                ' one gives the names. For example, "date,PC1,PC2," has 3 commas, giving 2 users;
                ' this machine makes 3, and with a limit of 2 the result is True.
                UsersCount = Tools.Text.CountCertainLetters(currentUserList, ",") - 1 ' Remove date
                UsersCount += 1
                If UsersCount > NoUsersLimit Then
                    IsUserCountExceeded = True
                    Exit Function ' Too many users
                Else
                    currentUserList &= My.Computer.Name & ","
                    Dim UseEncriptuion As Boolean = True
                    If EncryptFile = True Then
                        currentUserList = Tools.Encript.Encript(currentUserList)
                    End If
                    Tools.file.WriteTextToFile(Filename, currentUserList, -1, -1)
                    Tools.file.setFileDate(Filename)
                End If
            Else
                StartNewFile()
            End If
        Else
            StartNewFile()
        End If
    End Function

    ''' <summary>
    ''' Overwrites any older list with today's date and only this computer, so the count restarts
    ''' each day.
    ''' </summary>
    Private Sub StartNewFile()
        Dim currentUserList As String = Format(Now(), "yyyyMMdd") & "," & My.Computer.Name & ","
        Dim UseEncriptuion As Boolean = True
        If EncryptFile = True Then
            currentUserList = Tools.Encript.Encript(currentUserList)
        End If
        Tools.file.WriteTextToFile(Filename, currentUserList, -1, -1)
        Tools.file.setFileDate(Filename)
    End Sub

    ''' <summary>
    ''' Builds an HTML fragment with one computer name per line, separated by &lt;br&gt;. It returns
    ''' "No users today" when the file is missing or is dated for another day.
    ''' </summary>
    Public Function GetUserList() As String
        Dim currentUserList As String = ""
        GetUserList = ""
        If My.Computer.FileSystem.FileExists(Filename) = True Then
            Tools.file.ReadFileToText(Filename, currentUserList)
            Dim _DateCreated As String
            Dim UseDMYDate As Boolean = True
            If EncryptFile = True Then
                currentUserList = Tools.Encript.Dycript(currentUserList)
            End If
            _DateCreated = Tools.Text.ExtractCode(currentUserList, UseDMYDate, ",") ' Date of File
            If _DateCreated <> Format(Now(), "yyyyMMdd") Then
                GetUserList = "No users today"
            Else
                Dim UserName As String = ""
                UserName = Tools.Text.ExtractCode(currentUserList, UseDMYDate, ",")
                ' The loop ends at the first empty field, which comes after the final trailing
                ' comma.
                While UserName <> ""
                    GetUserList &= UserName & "<br>"
                    UserName = Tools.Text.ExtractCode(currentUserList, UseDMYDate, ",")
                End While
            End If
        Else
            GetUserList = "No users today"
        End If
    End Function

End Class
