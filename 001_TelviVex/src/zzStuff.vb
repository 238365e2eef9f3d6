' zzStuff: the shared toolbox every part reaches as Tools (files, logs, text, tags, registry,
' internet, dialogs, timing, SQL text, dates and data-file encryption). Written once here and
' linked as-is into ClientInstall and WelneNexDonkey.
Public Class zzStuff

    Public file As New zzzFile
    Public logs As New zzzLogs
    Public Text As New zzzText
    Public Tags As New zzzTags
    Public Registry As New zzzRegistrySettings
    Public Internet As New zzzInternet
    Public Visual As New zzzVisual
    Public Windows As New zzzWindows
    Public timer As New zzzTimer
    Public SQL As New zzzSQL
    Public DateManip As New zzzDateManip
    Public Encrypt As New zzzEncrypt
    Public Encrypt2 As New zzzEncrypt2
    Public Encript As New zzzEncript

    ' The sub-objects that log their failures reach the logs through this toolbox.
    Public Sub New()
        file.Owner = Me
        logs.Owner = Me
        Internet.Owner = Me
    End Sub

    ' Blocks for the given seconds while the message loop keeps running.
    Public Sub WaitFor(ByVal Seconds As Double)
        Dim untilTime As Date = Now.AddSeconds(Seconds)
        Do While Now < untilTime
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop
    End Sub

    Public Function IsThisDevMachine() As Boolean
        Return System.IO.File.Exists("C:\ThisIsAdevMachine.flg")
    End Function

    ' Passphrase the data-file key is derived from; the key arguments of the callers are not used,
    ' as every decrypt is called with a blank key.
    Private Const DataPassphrase As String = "TelviVex data files - local store"

    ' AES-256 with a random IV in front of the cipher text, all as Base64. Bad input gives "".
    Private Shared Function CryptText(ByVal s As String, ByVal doEncrypt As Boolean) As String
        Try
            If s Is Nothing Then s = ""
            Using aes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
                Using sha As System.Security.Cryptography.SHA384 = System.Security.Cryptography.SHA384.Create()
                    Dim hash() As Byte = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(DataPassphrase))
                    Dim key(31) As Byte
                    Array.Copy(hash, key, 32)
                    aes.Key = key
                End Using
                If doEncrypt Then
                    aes.GenerateIV()
                    Dim plain() As Byte = System.Text.Encoding.UTF8.GetBytes(s)
                    Dim cipher() As Byte = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)
                    Dim all(aes.IV.Length + cipher.Length - 1) As Byte
                    aes.IV.CopyTo(all, 0)
                    cipher.CopyTo(all, aes.IV.Length)
                    Return Convert.ToBase64String(all)
                Else
                    Dim all() As Byte = Convert.FromBase64String(s.Trim)
                    If all.Length < 32 Then Return ""
                    Dim iv(15) As Byte
                    Array.Copy(all, iv, 16)
                    aes.IV = iv
                    Dim plain() As Byte = aes.CreateDecryptor().TransformFinalBlock(all, 16, all.Length - 16)
                    Return System.Text.Encoding.UTF8.GetString(plain)
                End If
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    '============================================================================ file
    Public Class zzzFile
        Friend Owner As zzStuff

        Public Sub CheckDirectoryExistsOrCreate(ByVal Path As String)
            If Not System.IO.Directory.Exists(Path) Then System.IO.Directory.CreateDirectory(Path)
        End Sub

        ' Drops the characters Windows does not allow in a file name.
        Public Function CleanIlegalChrsInPath(ByVal Name As String) As String
            Dim sb As New System.Text.StringBuilder
            For Each ch As Char In Name
                If AscW(ch) >= 32 AndAlso "\/:*?""<>|".IndexOf(ch) < 0 Then sb.Append(ch)
            Next
            Return sb.ToString
        End Function

        ' Returns True when the file was read; Text is left as it was otherwise.
        Public Function ReadFileToText(ByVal FileName As String, ByRef Text As String) As Boolean
            Try
                If Not System.IO.File.Exists(FileName) Then Return False
                Text = System.IO.File.ReadAllText(FileName)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ' Overwrite False appends; ReportError logs a failed write (the callers that pass 0 report it themselves).
        Public Function WriteTextToFile(ByVal FileName As String, ByVal Text As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal ReportError As Boolean = True) As Boolean
            Try
                If Overwrite Then
                    System.IO.File.WriteAllText(FileName, Text)
                Else
                    System.IO.File.AppendAllText(FileName, Text)
                End If
                Return True
            Catch ex As Exception
                If ReportError Then Owner.logs.LogErrorMessage("WriteTextToFile failed: " & FileName, ex.Message)
                Return False
            End Try
        End Function

        ' Stamps the file as created and written now.
        Public Sub setFileDate(ByVal FileName As String)
            If Not System.IO.File.Exists(FileName) Then Exit Sub
            Dim n As Date = Now
            System.IO.File.SetCreationTime(FileName, n)
            System.IO.File.SetLastWriteTime(FileName, n)
            System.IO.File.SetLastAccessTime(FileName, n)
        End Sub

        Public Sub ExecuteProcess(ByVal FileName As String, Optional ByVal WindowStyle As AppWinStyle = AppWinStyle.NormalFocus, Optional ByVal WaitToFinish As Boolean = False)
            RunProcess(FileName, "", WindowStyle, WaitToFinish, False)
        End Sub

        Public Sub ExecuteProcessWithArg(ByVal FileName As String, ByVal Arguments As String, Optional ByVal WindowStyle As AppWinStyle = AppWinStyle.NormalFocus, Optional ByVal WaitToFinish As Boolean = False)
            RunProcess(FileName, Arguments, WindowStyle, WaitToFinish, False)
        End Sub

        ' For a program whose path holds spaces; waits for the end. The path goes in unquoted (any quotes
        ' are dropped), as ProcessStartInfo quotes it in the command line itself.
        Public Sub ExecuteProcessWithLongName(ByVal FileName As String, ByVal Arguments As String)
            RunProcess(FileName.Trim(Chr(34)), Arguments, AppWinStyle.NormalFocus, True, False)
        End Sub

        ' Opens a document or folder with the program the system has for it (on Unix the desktop's opener,
        ' as Mono's shell start runs only programs).
        Public Sub OpenDocument(ByVal FileName As String)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                RunProcess("xdg-open", """" & FileName.Replace("\", "/") & """", AppWinStyle.NormalFocus, False, False)
            Else
                RunProcess(FileName, "", AppWinStyle.NormalFocus, False, True)
            End If
        End Sub

        ' Starts a file (an .msi, a .bat) through the shell without waiting.
        Public Sub startProcess(ByVal FileName As String)
            RunProcess(FileName, "", AppWinStyle.NormalFocus, False, True)
        End Sub

        ' Failures are logged, never thrown.
        Private Function RunProcess(ByVal FileName As String, ByVal Arguments As String, ByVal WindowStyle As AppWinStyle, ByVal WaitToFinish As Boolean, ByVal ShellExecute As Boolean) As Boolean
            Try
                Dim psi As New ProcessStartInfo(FileName, Arguments)
                psi.UseShellExecute = ShellExecute
                Select Case WindowStyle
                    Case AppWinStyle.Hide
                        psi.WindowStyle = ProcessWindowStyle.Hidden
                        psi.CreateNoWindow = Not ShellExecute
                    Case AppWinStyle.MinimizedFocus, AppWinStyle.MinimizedNoFocus
                        psi.WindowStyle = ProcessWindowStyle.Minimized
                    Case AppWinStyle.MaximizedFocus
                        psi.WindowStyle = ProcessWindowStyle.Maximized
                End Select
                Dim p As Process = Process.Start(psi)
                If WaitToFinish AndAlso p IsNot Nothing Then p.WaitForExit()
                Return True
            Catch ex As Exception
                Owner.logs.LogErrorMessage("Could not start " & FileName & " " & Arguments, ex.Message)
                Return False
            End Try
        End Function
    End Class

    '============================================================================ logs
    Public Class zzzLogs
        Friend Owner As zzStuff
        Public showMessageBox As Boolean = False
        Public LogDirectory As String = ""
        Private _registeryLogSwitch As String = ""
        Private debugOn As Boolean = False

        ' HKCU key holding the "debug" value; it is read when the key is set, so a change needs a restart.
        Public Property registeryLogSwitch As String
            Get
                Return _registeryLogSwitch
            End Get
            Set(ByVal value As String)
                _registeryLogSwitch = value
                debugOn = Val(Owner.Registry.getLocalUser(value, "debug", "0")) <> 0
            End Set
        End Property

        ' Appends a timestamped line with the non-blank extra fields; a file past MaxFileSize starts again.
        Public Sub LogToActualFile(ByVal FileName As String, ByVal Message As String, Optional ByVal AccountID As String = "", Optional ByVal AccountID2 As String = "", Optional ByVal AccountID3 As String = "", Optional ByVal AccountID4 As String = "", Optional ByVal AccountID5 As String = "", Optional ByVal AccountID6 As String = "", Optional ByVal AccountID7 As String = "", Optional ByVal AccountID8 As String = "", Optional ByVal AccountID9 As String = "", Optional ByVal AccountID10 As String = "", Optional ByVal MaxFileSize As Long = 1024000)
            Dim line As String = Format(Now, "yyyy-MM-dd HH:mm:ss") & vbTab & Message
            For Each extra As String In New String() {AccountID, AccountID2, AccountID3, AccountID4, AccountID5, AccountID6, AccountID7, AccountID8, AccountID9, AccountID10}
                If extra <> "" Then line &= vbTab & extra
            Next
            Try
                Dim fi As New System.IO.FileInfo(FileName)
                If fi.Exists AndAlso MaxFileSize > 0 AndAlso fi.Length > MaxFileSize Then fi.Delete()
                System.IO.File.AppendAllText(FileName, line & vbCrLf)
            Catch ex As Exception
            End Try
            If showMessageBox Then MsgBox(line, MsgBoxStyle.Information)
        End Sub

        ' Error log in LogDirectory, shared by the computers using it, so each line names the computer and user.
        Public Sub LogErrorMessage(ByVal Message As String, Optional ByVal Extra As String = "")
            LogToActualFile(LogFileName("error", False), Message, Environment.MachineName, Environment.UserName, Extra)
        End Sub

        ' Written only when the "debug" switch under registeryLogSwitch is on; one file per computer.
        Public Sub debugPrintLine(ByVal Routine As String, Optional ByVal Message As String = "", Optional ByVal Value1 As String = "", Optional ByVal Value2 As String = "", Optional ByVal Value3 As String = "", Optional ByVal Value4 As String = "", Optional ByVal Value5 As String = "", Optional ByVal Value6 As String = "", Optional ByVal Value7 As String = "", Optional ByVal Value8 As String = "", Optional ByVal Value9 As String = "", Optional ByVal MaxFileSize As Long = 1024000)
            If Not debugOn Then Exit Sub
            LogToActualFile(LogFileName("debugLog", True), Routine & ": " & Message, Value1, Value2, Value3, Value4, Value5, Value6, Value7, Value8, Value9, "", MaxFileSize)
        End Sub

        ' Opens a log of LogDirectory by name ("error", "debugLog", ...); PerComputer picks this computer's file.
        Public Sub OpenLogByName(ByVal Name As String, ByVal PerComputer As Boolean)
            Dim f As String = LogFileName(Name, PerComputer)
            If System.IO.File.Exists(f) Then
                Owner.file.OpenDocument(f)
            Else
                MsgBox("There is no " & Name & " log yet." & vbCrLf & f, MsgBoxStyle.Information)
            End If
        End Sub

        Private Function LogFileName(ByVal Name As String, ByVal PerComputer As Boolean) As String
            Dim folder As String = LogDirectory
            If folder = "" Then folder = System.IO.Path.GetTempPath()
            If PerComputer Then Name &= "_" & Environment.MachineName
            Return System.IO.Path.Combine(folder, Name & ".log")
        End Function
    End Class

    '============================================================================ Text
    Public Class zzzText

        ' Text before the first Delimiter (all of it when there is none); Remove also cuts it and the delimiter from s.
        Public Function ExtractCode(ByRef s As String, ByVal Remove As Boolean, ByVal Delimiter As String) As String
            If s Is Nothing Then s = ""
            Dim p As Integer = InStr(s, Delimiter)
            If p = 0 OrElse Delimiter = "" Then
                ExtractCode = s
                If Remove Then s = ""
            Else
                ExtractCode = Left(s, p - 1)
                If Remove Then s = Mid(s, p + Len(Delimiter))
            End If
        End Function

        ' In place: "code,name" becomes "code"; Nothing becomes "".
        Public Sub ExtractCodeIfNeedBe(ByRef s As String, Optional ByVal Delimiter As String = ",")
            If s Is Nothing Then s = ""
            If InStr(s, Delimiter) > 0 Then s = Trim(ExtractCode(s, False, Delimiter))
        End Sub

        Public Function ExtractFirstWord(ByVal s As String, ByVal Delimiter As String) As String
            Return ExtractCode(s, False, Delimiter)
        End Function

        ' Text after the last Delimiter (all of it when there is none); Remove also cuts it and the delimiter from s.
        Public Function ExtractLastWord(ByRef s As String, ByVal Delimiter As String, Optional ByVal Remove As Boolean = False) As String
            If s Is Nothing Then s = ""
            Dim p As Integer = InStrRev(s, Delimiter)
            If p = 0 OrElse Delimiter = "" Then
                ExtractLastWord = s
                If Remove Then s = ""
            Else
                ExtractLastWord = Mid(s, p + Len(Delimiter))
                If Remove Then s = Left(s, p - 1)
            End If
        End Function

        ' "1.2.3.4" gives "1.2.3"; without a delimiter the text is returned unchanged.
        Public Function RemoveLastWord(ByVal s As String, ByVal Delimiter As String) As String
            Dim p As Integer = InStrRev(s, Delimiter)
            If p = 0 OrElse Delimiter = "" Then Return s
            Return Left(s, p - 1)
        End Function

        ' Appends a non-blank item, with the separator when the list already holds something.
        Public Sub addToList(ByRef List As String, ByVal Item As String, ByVal Separator As String)
            If Trim(Item) = "" Then Exit Sub
            If List <> "" Then List &= Separator
            List &= Item
        End Sub

        Public Function AddPrefixIfNotBlank(ByVal s As String, ByVal Prefix As String) As String
            If Trim(s) = "" Then Return ""
            Return Prefix & s
        End Function

        Public Function CountCertainLetters(ByVal s As String, ByVal Letters As String) As Long
            If s = "" OrElse Letters = "" Then Return 0
            Return (Len(s) - Len(Replace(s, Letters, ""))) \ Len(Letters)
        End Function

        ' Keeps letters, digits, spaces and the Allowed characters; any other character becomes ReplaceWith.
        Public Function ExtractChrsSpaceAndNumbers(ByVal s As String, ByVal Allowed As String, Optional ByVal ReplaceWith As String = "") As String
            Dim sb As New System.Text.StringBuilder
            For Each ch As Char In If(s, "")
                If Char.IsLetterOrDigit(ch) OrElse ch = " "c OrElse InStr(Allowed, ch) > 0 Then
                    sb.Append(ch)
                Else
                    sb.Append(ReplaceWith)
                End If
            Next
            Return sb.ToString
        End Function

        ' Letters only ("$AB$12" gives "AB"); the flags (-1) also keep spaces, digits or other characters.
        Public Function ExtractLetters(ByVal s As Object, Optional ByVal KeepSpaces As Boolean = False, Optional ByVal KeepDigits As Boolean = False, Optional ByVal KeepOthers As Boolean = False) As String
            Dim sb As New System.Text.StringBuilder
            For Each ch As Char In CStr(If(s, ""))
                If Char.IsLetter(ch) OrElse (KeepSpaces AndAlso ch = " "c) OrElse (KeepDigits AndAlso Char.IsDigit(ch)) OrElse
                    (KeepOthers AndAlso Not Char.IsLetterOrDigit(ch) AndAlso ch <> " "c) Then sb.Append(ch)
            Next
            Return sb.ToString
        End Function

        ' Line LineNo (from 1) of s split on Separator; "" when there is no such line.
        Public Function ExtractLine(ByVal s As String, ByVal LineNo As Integer, ByVal Separator As String) As String
            Dim lines() As String = Split(If(s, ""), Separator)
            If LineNo < 1 OrElse LineNo > lines.Length Then Return ""
            Return lines(LineNo - 1)
        End Function

        Public Function NullToBlank(ByVal Value As Object, Optional ByVal NullValue As String = "") As String
            If Value Is Nothing OrElse IsDBNull(Value) Then Return NullValue
            Return CStr(Value)
        End Function

        ' Drops control characters; KeepLineBreaks keeps CR and LF.
        Public Function StripHidden(ByVal s As String, Optional ByVal KeepLineBreaks As Boolean = False) As String
            Dim sb As New System.Text.StringBuilder
            For Each ch As Char In If(s, "")
                If Not Char.IsControl(ch) OrElse (KeepLineBreaks AndAlso (ch = vbCr OrElse ch = vbLf)) Then sb.Append(ch)
            Next
            Return sb.ToString
        End Function
    End Class

    '============================================================================ Tags
    Public Class zzzTags

        ' Text between StartTag and EndTag ("</x>" for "<x>" when omitted), searched without case from
        ' StartPos; DefaultValue when either tag is missing.
        Public Function HTMLGetSection(ByVal StartTag As String, ByVal Text As String, Optional ByVal EndTag As String = "", Optional ByVal DefaultValue As String = "", Optional ByVal StartPos As Integer = 0) As String
            If Text = "" OrElse StartTag = "" Then Return DefaultValue
            If EndTag = "" Then EndTag = If(StartTag.StartsWith("<"), "</" & Mid(StartTag, 2), "/" & StartTag)
            If StartPos < 1 Then StartPos = 1
            If StartPos > Len(Text) Then Return DefaultValue
            Dim p As Integer = InStr(StartPos, Text, StartTag, CompareMethod.Text)
            If p = 0 Then Return DefaultValue
            p += Len(StartTag)
            Dim e As Integer = InStr(p, Text, EndTag, CompareMethod.Text)
            If e = 0 Then Return DefaultValue
            Return Mid(Text, p, e - p)
        End Function

        ' The same with a bare tag name: "version" reads <version>...</version>.
        Public Function HTMLGetSectionFromTag(ByVal TagName As String, ByVal Text As String, Optional ByVal DefaultValue As String = "", Optional ByVal StartPos As Integer = 0) As String
            Return HTMLGetSection("<" & TagName & ">", Text, "</" & TagName & ">", DefaultValue, StartPos)
        End Function
    End Class

    '============================================================================ Registry
    Public Class zzzRegistrySettings

        Public Enum fieldType
            checkBox
            textBox
        End Enum

        Public Function getLocalUser(ByVal SubKey As String, ByVal Name As String, Optional ByVal DefaultValue As String = "") As String
            Return ReadValue(Microsoft.Win32.Registry.CurrentUser, SubKey, Name, DefaultValue)
        End Function

        ' Name "" reads the key's default value.
        Public Function getLocalMachine(ByVal SubKey As String, ByVal Name As String, Optional ByVal DefaultValue As String = "") As String
            Return ReadValue(Microsoft.Win32.Registry.LocalMachine, SubKey, Name, DefaultValue)
        End Function

        ' Creates the key when missing; an Integer is stored as a DWORD, anything else as text.
        Public Sub SaveLocalUser(ByVal SubKey As String, ByVal Name As String, ByVal Value As Object)
            Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(SubKey)
                If TypeOf Value Is Integer Then
                    k.SetValue(Name, Value, Microsoft.Win32.RegistryValueKind.DWord)
                Else
                    k.SetValue(Name, If(Value Is Nothing, "", CStr(Value)))
                End If
            End Using
        End Sub

        ' Deletes the key with everything under it.
        Public Sub DeleteLocalUserSubKey(ByVal SubKey As String)
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(SubKey, False)
        End Sub

        ' SaveFlg (-1) stores the control's state under HKCU\Software\Key, 0 loads it (DefaultValue when never saved).
        Public Sub MakeTxtPersistant(ByVal SaveFlg As Boolean, ByVal Ctl As Control, ByVal Key As String, ByVal Kind As fieldType, ByVal DefaultValue As Object)
            Dim subKey As String = "Software\" & Key
            If SaveFlg Then
                Select Case Kind
                    Case fieldType.checkBox : SaveLocalUser(subKey, Ctl.Name, CStr(CType(Ctl, CheckBox).Checked))
                    Case Else : SaveLocalUser(subKey, Ctl.Name, Ctl.Text)
                End Select
            Else
                Dim dflt As String = If(DefaultValue Is Nothing, "", CStr(DefaultValue))
                Dim v As String = getLocalUser(subKey, Ctl.Name, dflt)
                Select Case Kind
                    Case fieldType.checkBox : CType(Ctl, CheckBox).Checked = (v = CStr(True))
                    Case Else : Ctl.Text = v
                End Select
            End If
        End Sub

        Private Function ReadValue(ByVal Root As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal Name As String, ByVal DefaultValue As String) As String
            Try
                Using k As Microsoft.Win32.RegistryKey = Root.OpenSubKey(SubKey)
                    If k Is Nothing Then Return DefaultValue
                    Dim v As Object = k.GetValue(Name)
                    If v Is Nothing Then Return DefaultValue
                    Return CStr(v)
                End Using
            Catch ex As Exception
                Return DefaultValue
            End Try
        End Function
    End Class

    '============================================================================ Internet
    Public Class zzzInternet
        Friend Owner As zzStuff

        ' HTTP GET returning the body; "TimeOut" when the server did not answer in time, "" on other failures.
        Public Function GetURL(ByVal URL As String, Optional ByVal TimeoutSeconds As Integer = 30) As String
            Try
                Dim req As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(URL), System.Net.HttpWebRequest)
                req.Timeout = TimeoutSeconds * 1000
                req.ReadWriteTimeout = TimeoutSeconds * 1000
                Using resp As System.Net.WebResponse = req.GetResponse()
                    Using sr As New System.IO.StreamReader(resp.GetResponseStream())
                        Return sr.ReadToEnd()
                    End Using
                End Using
            Catch ex As System.Net.WebException When ex.Status = System.Net.WebExceptionStatus.Timeout
                Return "TimeOut"
            Catch ex As Exception
                Owner.logs.LogErrorMessage("GetURL failed: " & ex.Message)
                Return ""
            End Try
        End Function

        ' Percent-encodes s, cut to MaxLength without splitting an escape.
        Public Function URLEncode(ByVal s As String, Optional ByVal MaxLength As Long = 2048) As String
            Dim r As String = Uri.EscapeDataString(If(s, ""))
            If Len(r) > MaxLength Then
                r = Left(r, CInt(MaxLength))
                Dim p As Integer = InStrRev(r, "%")
                If p > 0 AndAlso p > Len(r) - 2 Then r = Left(r, p - 1)
            End If
            Return r
        End Function

        ' Mono cannot hand a URL to the shell, so there the desktop's opener (xdg-open on PATH) gets it.
        Public Sub OpenURLInBrowser(ByVal URL As String)
            Try
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    Process.Start(New ProcessStartInfo("xdg-open", """" & URL & """") With {.UseShellExecute = False})
                Else
                    Process.Start(New ProcessStartInfo(URL) With {.UseShellExecute = True})
                End If
            Catch ex As Exception
                Owner.logs.LogErrorMessage("Could not open " & URL, ex.Message)
            End Try
        End Sub
    End Class

    '============================================================================ Visual
    Public Class zzzVisual
        Public Sub HourGlass(ByVal Show As Boolean)
            Cursor.Current = If(Show, Cursors.WaitCursor, Cursors.Default)
        End Sub
    End Class

    '============================================================================ Windows
    Public Class zzzWindows
        ' A message box that stays above every window (Excel included), owned by a hidden topmost form.
        Public Function TopMessageBoxOK(ByVal Text As String, ByVal Caption As String, Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.None) As DialogResult
            Using owner As New Form
                owner.TopMost = True
                owner.ShowInTaskbar = False
                owner.StartPosition = FormStartPosition.CenterScreen
                Return MessageBox.Show(owner, Text, Caption, Buttons, Icon)
            End Using
        End Function
    End Class

    '============================================================================ timer
    Public Class zzzTimer
        Private watch As New Stopwatch

        Public Sub start()
            watch.Restart()
        End Sub

        ' Seconds since start, e.g. "1.234 secs".
        Public Function getTimeElapsed() As String
            Return Format(watch.Elapsed.TotalSeconds, "0.000") & " secs"
        End Function
    End Class

    '============================================================================ SQL
    Public Class zzzSQL
        ' Cut to MaxLength (when above 0), quotes doubled, and wrapped in quotes when asked.
        Public Function CleanTextForSQL(ByVal Value As Object, ByVal MaxLength As Long, ByVal AddQuotes As Boolean) As String
            Dim s As String = If(Value Is Nothing OrElse IsDBNull(Value), "", CStr(Value))
            If MaxLength > 0 AndAlso Len(s) > MaxLength Then s = Left(s, CInt(MaxLength))
            s = Replace(s, "'", "''")
            Return If(AddQuotes, "'" & s & "'", s)
        End Function

        ' Date literal: #yyyy-MM-dd# for Jet, 'yyyy-MM-dd' for SQL Server; IncludeTime adds the time; Null when not a date.
        Public Function QueryDate(ByVal Value As Object, Optional ByVal IncludeTime As Boolean = False, Optional ByVal SQLServer As Boolean = False) As String
            If Value Is Nothing OrElse IsDBNull(Value) OrElse Not IsDate(Value) Then Return "Null"
            Dim s As String = Format(CDate(Value), If(IncludeTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"))
            Return If(SQLServer, "'" & s & "'", "#" & s & "#")
        End Function
    End Class

    '============================================================================ DateManip
    Public Class zzzDateManip
        ' A readable age from seconds: "45 secs", "15 mins", "3 hrs 5 mins", "2 days 4 hrs".
        Public Function formatMins(ByVal Seconds As Long) As String
            If Seconds < 0 Then Seconds = 0
            If Seconds < 60 Then Return Seconds & " secs"
            Dim mins As Long = Seconds \ 60
            If mins < 60 Then Return mins & " mins"
            Dim hrs As Long = mins \ 60
            If hrs < 24 Then Return hrs & " hrs " & (mins Mod 60) & " mins"
            Return (hrs \ 24) & " days " & (hrs Mod 24) & " hrs"
        End Function

        ' "20240131" gives 31 Jan 2024; anything else gives Nothing (1 Jan 0001).
        Public Function ConvertYYYMMDDtoDate(ByVal s As String) As Date
            Dim d As Date
            If Date.TryParseExact(Trim(s), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
            Return Nothing
        End Function
    End Class

    '============================================================================ encryption of data files
    Public Class zzzEncrypt
        Public Function Encrypt(ByVal s As String) As String
            Return CryptText(s, True)
        End Function
        Public Function Decrypt(ByVal s As String) As String
            Return CryptText(s, False)
        End Function
    End Class

    Public Class zzzEncrypt2
        Public Function EncryptSHA384(ByVal s As String, ByVal Key As String) As String
            Return CryptText(s, True)
        End Function
        Public Function DecryptSHA384(ByVal s As String, ByVal Key As String) As String
            Return CryptText(s, False)
        End Function
    End Class

    Public Class zzzEncript
        Public Function Encript(ByVal s As String) As String
            Return CryptText(s, True)
        End Function
        Public Function Dycript(ByVal s As String) As String
            Return CryptText(s, False)
        End Function
    End Class

End Class
