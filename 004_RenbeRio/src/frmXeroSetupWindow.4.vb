Imports System.ComponentModel
Imports System.Threading

Partial Public Class frmXeroSetupWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drives the add-in's settings window: button and menu handlers read and write its text boxes
    ''' and pass the values to shared helpers for saving, validation, company connection, help,
    ''' registry flags and logs. Two module-level flags, frmSetupTrackCellMovement and
    ''' frmSetupTrackColumnMovement, are switched on by the Record buttons and read by
    ''' RefreshMeWhenCellChanges, which appends each cell address it receives to the path boxes.
    ''' Edits to txtA4 or txtA5 set multiPostNeedsValidation, which gates the save path. Saving
    ''' validates, writes settings, refreshes the connection display, reloads the sheet cache, stops
    ''' recording and hides the form, in that order. Every close path also stops recording before
    ''' hiding.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Multi-post checks run only after txtA4 or txtA5 has been edited, because their
        ' TextChanged handlers set this flag. A failed check returns before anything is saved, so
        ' the window stays open with the user's input intact.
        If multiPostNeedsValidation Then
            ' The validator gets both multi-post fields plus the company ID, name and identifier
            ' boxes. A False result aborts the whole save.
            If Not multiPost.setupValidate(txtA4.Text, txtA5.Text, txtA13.Text, txtA14.Text, txtA1.Text) Then Exit Sub
        End If

        ' Settings are written first, before the connection text, the sheet cache and the
        ' recording flags are refreshed.
        SaveLoadSettings(-1)
        SetCompanyConnectionsTxtState()
        sheetSettings.CacheLoad()
        ' Recording is turned off before the window hides, so later cursor moves in the sheet no
        ' longer extend the recorded path boxes.
        StopRecord()
        Me.Hide()


        ' Runs after the form is hidden, so the sheet has focus when the cursor is placed on the
        ' template's first cell.
        templateStructure.MoveCursorToFirstCell(True)
    End Sub
    ''' <summary>
    ''' Clears both flags that RefreshMeWhenCellChanges checks. The Record button captions and the
    ''' inhibit-event state are left as they are.
    ''' </summary>
    Public Sub StopRecord()
        ' Stop recording cursor pathh
        frmSetupTrackCellMovement = False
        frmSetupTrackColumnMovement = False
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        closeForm()
    End Sub

    Private Sub Button64_Click(sender As Object, e As EventArgs) Handles Button64.Click
        ' A Static local keeps its value between clicks for the life of the form. The first click
        ' passes True, the next False, and so on.
        Static hideSheet As Boolean = False
        hideSheet = Not hideSheet
        excelHelper.WorkbookHideSheet(settings.settingsSheetName, hideSheet)
        ' Only the True case selects the settings sheet afterwards.
        If hideSheet Then excelHelper.WorkbookSelectSheet(settings.settingsSheetName)
        closeForm()
    End Sub
    ''' <summary>
    ''' Works as a toggle. A non-empty field is cleared. An empty one receives the active cell's
    ''' address, and the selection then moves one cell on: down a row for a full reference, or right
    ''' a column when ReturnOnlyColRef is set. Repeated clicks therefore walk across the sheet.
    ''' Because fieldText is ByRef, VB writes the result back when a TextBox's Text property is
    ''' passed in.
    ''' </summary>
    Sub SetCellRef(ByRef fieldText As String, Optional ReturnOnlyColRef As Boolean = False)
        If fieldText <> "" Then
            fieldText = ""
        Else
            Dim addr As String = excelHelper.ActiveGetCellAddress
            Dim row As Long = 0
            Dim col As Long = 0
            ' Row and column are filled in by reference, so the next selection can be worked out
            ' from the current cell.
            excelHelper.ActiveGetCellAddressRef(row, col)
            Dim addr2 As String
            If ReturnOnlyColRef Then
                excelHelper.ActiveSheetSelectCellRef(row, col + 1)
                ' Keeps the column letters of the address. For example,
                ' "C7" gives "C".
                addr2 = addr.TrimEnd("0123456789".ToCharArray())
            Else
                excelHelper.ActiveSheetSelectCellRef(row + 1, col)
                addr2 = addr
            End If

            fieldText = addr2

        End If
    End Sub
    Private Sub Button28_Click(sender As Object, e As EventArgs)
        ' Fills txtA31 with a full cell reference, where Button15 stores only the column letter.
        SetCellRef(txtA31.Text)
    End Sub
    ''' <summary>
    ''' Sets the two small help labels from the top tab index. For tabs 3 and 4 it also uses the
    ''' sub-tab index. Any index not matched leaves both labels empty, and sub-tabs 3:2 and 3:3 set
    ''' only the first line.
    ''' </summary>
    Public Sub updatetxtHelp(ID As Long, Optional ID2 As Long = -1)
        Dim txt1 As String = ""
        Dim txt2 As String = ""
        Select Case ID
            Case 0
                ' Tab 0 shows the add-in's local working directory instead of guidance text.
                txt1 = "Working Dir:" & settings.LocalWokingDirectory
                txt2 = ""
            Case 1
                txt1 = "This tab allows you to set various options on the Transaction Header/Line and the confirmation windows displayed before posting transaction"
                txt2 = "These settings are stored in sheet, thus unique to sheet"
            Case 2
                txt1 = "This tab allows you to set the cursor path in the sheet.  Simple press record and move the cursor with mose to set path."
                txt2 = "These settings are stored in sheet, thus unique to sheet"
            Case 3
                ' ID2 is the index from whichever inner tab control raised the change, so the text
                ' is picked by sub-tab position alone.
                Select Case ID2
                    Case 0
                        txt1 = "This tab allows you to set cursor path, or order of cells, as the user enters data in a Transaction Header, and Transaction lines."
                        txt2 = "These settings are stored in sheet, thus unique to sheet"
                    Case 1
                        txt1 = "This tab allows you switch on Address Lookup when entering Customer, Supplier or Delivery Address in Transaction"
                        txt2 = "This key is stored globally for you installation. Switches in sheet"
                    Case 2
                        txt1 = "This tab allows define cells to be updated with account information after entering an account code."
                    Case 3
                        txt1 = "This tab allows define columns to be updated with stock information after selecting a stock code."
                End Select
            Case 4
                Select Case ID2
                    Case 0
                        txt1 = "This tab allows you to printing options in PRO version of WelneNex."
                        txt2 = "Tick Options are stores in sheet, Email text in Workbook"
                    Case 1
                        txt1 = "This tab allows you to printing options in PRO version of WelneNex."
                        txt2 = "This key is stored globally for you installation. Switches in sheet"
                    Case 2
                End Select
            Case 5
                txt1 = "This tab allows you to import file into WelneNex Template, and rename after sucessful import. "
                txt2 = "PRO Version - These settings are stored in sheet, thus unique to sheet"

        End Select

        txtSmallHelp.Text = txt1
        txtSmallHelp2.Text = txt2
    End Sub
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Both TabControl1 and TabControl2 changes pass TabControl2's index as the sub-tab.
        ' TabControl3's handler passes its own index.
        updatetxtHelp(TabControl1.SelectedIndex, TabControl2.SelectedIndex)
    End Sub
    Private Sub TabControl2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl2.SelectedIndexChanged
        updatetxtHelp(TabControl1.SelectedIndex, TabControl2.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Builds a comma-separated list in the path boxes. For example, with txtA66 = "B3", a range at
    ''' C3 makes it "B3,C3". Column mode keeps the column letters, so D5 appends "D". Cell recording
    ''' wins when both flags are set, and with neither set nothing changes.
    ''' </summary>
    Public Sub RefreshMeWhenCellChanges(Range As Microsoft.Office.Interop.Excel.Range)
        ' AddressLocal(False, False) gives a relative A1 address without $ signs, for example "C3"
        ' rather than "$C$3".
        Dim txt As String = Range.AddressLocal(False, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)
        Dim t As String = ""

        If frmSetupTrackCellMovement Then
            t = txtA66.Text
            ' An empty box gets the address without a leading comma.
            If t = "" Then
                txtA66.Text = txt
            Else
                txtA66.Text = t + "," + txt
            End If

        ElseIf frmSetupTrackColumnMovement Then
            t = txtA67.Text
            Dim colTxt As String = txt.Split(":"c)(0).TrimEnd("0123456789".ToCharArray())
            If t = "" Then
                txtA67.Text = colTxt
            Else
                txtA67.Text = t + "," + colTxt
            End If
        End If
    End Sub

    ''' <summary>
    ''' The button's caption decides whether this click starts or stops cell recording. Starting
    ''' seeds txtA66 with the current cell, so a new recording replaces any earlier path and begins
    ''' where the cursor stands. Any exception is swallowed, which leaves whatever steps ran before
    ''' it in effect.
    ''' </summary>
    Private Sub Button39_Click(sender As Object, e As EventArgs) Handles Button39.Click
        Try
            If Button39.Text = "Record" Then
                MsgBox("Now move with the mouse through the cells you require the user to enter data into, to record the cursor path through spreadsheet." & vbCrLf & vbCrLf & "Then press [stop] when finished", MsgBoxStyle.Information, ApplicationName)
                frmSetupTrackCellMovement = True ' Start Recording
                ' Recording start calls SetInhibitEvent(False) and stop calls
                ' SetInhibitEvent(True). The two always come as a pair with the flag change.
                SetInhibitEvent(False)
                Button39.Text = "Stop"
                txtA66.Text = excelHelper.ActiveGetCellAddress
            Else
                frmSetupTrackCellMovement = False
                SetInhibitEvent(True)
                Button39.Text = "Record"
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stops any cell recording first. Only one flag is then live, and the column list can't be
    ''' displaced by the cell-path branch in RefreshMeWhenCellChanges.
    ''' </summary>
    Private Sub Button62_Click(sender As Object, e As EventArgs) Handles Button62.Click
        Try
            If Not Button39.Text = "Record" Then
                frmSetupTrackCellMovement = False
                SetInhibitEvent(True)
                Button39.Text = "Record"
            End If

            If Button62.Text = "Record" Then
                MsgBox("Now move with the mouse through the columns, in transaction line you require the user to enter data into, to record the cursor path through transaction lines." & vbCrLf & vbCrLf & "When the user moves passed the last cell you record, WelneNex will move down one row, and back to start column." & vbCrLf & vbCrLf & "Then press [stop] when finished", MsgBoxStyle.Information, ApplicationName)
                frmSetupTrackColumnMovement = True ' Start Recording
                SetInhibitEvent(False)
                Button62.Text = "Stop"
                ' The column path is seeded with the column letters of the active cell, matching the
                ' format RefreshMeWhenCellChanges appends.
                txtA67.Text = excelHelper.ActiveGetCellAddress.TrimEnd("0123456789".ToCharArray())
            Else
                frmSetupTrackColumnMovement = False
                SetInhibitEvent(True)
                Button62.Text = "Record"
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub txtSmallHelp_Click(sender As Object, e As EventArgs) Handles txtSmallHelp.Click

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' The settings window is hidden while company selection runs, then shown again and its
        ' company list redrawn.
        Me.Hide()
        changeCompany(False)
        Me.Show()
        DisplayConnectedCompanyList()

    End Sub
    ''' <summary>
    ''' Refuses to change company when txtA5 has text, since the multi-post list then names the
    ''' companies. For "DB" it writes the chosen data file to txtA1, but only when one is returned.
    ''' For "0" it runs the Xero picker, seeded with the current txtA13 value, and fills three boxes
    ''' only when the picker returns True. Other IDs only refresh the display, and exceptions are
    ''' reported before the display is refreshed.
    ''' </summary>
    Public Sub changeCompany(forceXeroLogOnAnPermissions As Boolean) ' Change Company as selecte on Multi Post Tab
        If Trim(txtA5.Text) <> "" Then
            MsgBox("The company has been set in 'Companies to Update List' field of the 'Multi Post' tab", MsgBoxStyle.Information, ApplicationName)
            Exit Sub
        End If

        Try
            Select Case settings.AccountsAppID
                Case "DB" ' sage 50
                    Dim test = New zTestDatabase
                    Dim dataFile As String = test.changeDataFile
                    If dataFile <> "" Then txtA1.Text = dataFile
                    test = Nothing
                Case "0" ' xeroOnline
                    Dim c As String = ""
                    Dim n As String = ""
                    Dim o As String = ""
                    ' The values in c, n and o are read back after the call. They go to txtA1,
                    ' txtA14 and txtA13, which the multi-post validator also reads.
                    If xeroOnLine.ShowCompanySelection(c, n, o, forceXeroLogOnAnPermissions, False, txtA13.Text, True) Then
                        txtA1.Text = c ' identifier
                        txtA13.Text = o ' ID used for various purposes
                        txtA14.Text = n ' name
                    End If


            End Select
            ' Runs after either branch, so control visibility always follows the current
            ' token-file state.
            SetCompanyConnectionsTxtState()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
            SetCompanyConnectionsTxtState()
        End Try

    End Sub
    ''' <summary>
    ''' With no token file, Label43 is shown and the company box, name box and change button are
    ''' hidden. With one, this is reversed, and an empty txtA1 gets a prompt. On Error Resume Next
    ''' skips any failing line and runs the rest.
    ''' </summary>
    Public Sub SetCompanyConnectionsTxtState()
        On Error Resume Next

        If xeroOnLine.ShowDoesTokenFileExist = False Then
            Label43.Visible = True
            txtA1.Visible = False
            txtA14.Visible = False
            Button3.Visible = False
        Else
            Label43.Visible = False
            txtA1.Visible = True
            txtA14.Visible = True
            Button3.Visible = True
            If txtA1.Text = "" Then txtA1.Text = "Connected to Xero... Select Company ===>"
        End If
        Exit Sub

    End Sub
    ''' <summary>
    ''' Every help button sends its topic tag through here, so help lookup is changed in one place.
    ''' </summary>
    Public Sub doHelp(Tag As String)
        windowManager.DoHelpInSettings(Tag)
    End Sub

    Private Sub Button68_Click(sender As Object, e As EventArgs) Handles Button68.Click
        doHelp("0_General:Company")
    End Sub

    Private Sub Button69_Click(sender As Object, e As EventArgs)
        doHelp("General:Operator")
    End Sub

    Private Sub Button70_Click(sender As Object, e As EventArgs) Handles Button70.Click
        doHelp("General:Register")
    End Sub

    Private Sub Button71_Click(sender As Object, e As EventArgs) Handles Button71.Click
        doHelp("0_Trans:Switches")
    End Sub

    Private Sub Button74_Click(sender As Object, e As EventArgs)
        doHelp("Header:Main")
    End Sub

    Private Sub Button75_Click(sender As Object, e As EventArgs)
        doHelp("Header:Other")
    End Sub

    Private Sub Button76_Click(sender As Object, e As EventArgs) Handles Button76.Click
        doHelp("Sage50Trans:Print")
    End Sub

    Private Sub Button81_Click(sender As Object, e As EventArgs)
        doHelp("Posting:Before:Trigger")
    End Sub

    Private Sub Button82_Click(sender As Object, e As EventArgs)
        doHelp("Posting:Before:Validation")
    End Sub

    Private Sub Button77_Click(sender As Object, e As EventArgs)
        doHelp("Posting:After:PostAfter")
    End Sub

    Private Sub Button78_Click(sender As Object, e As EventArgs)
        doHelp("Posting:After:Update")
    End Sub

    Private Sub Button79_Click(sender As Object, e As EventArgs)
        doHelp("Posting:After:NextProcess")
    End Sub

    Private Sub Button65_Click(sender As Object, e As EventArgs)
        doHelp("Posting:After:AutoSave")
    End Sub

    Private Sub Button80_Click(sender As Object, e As EventArgs)
        doHelp("Posting:After:Print")
    End Sub

    Private Sub Button83_Click(sender As Object, e As EventArgs) Handles Button83.Click
        doHelp("Cursor Path")
    End Sub

    Private Sub Button84_Click(sender As Object, e As EventArgs)
        doHelp("Lookup:Swithches")
    End Sub

    Private Sub Button86_Click(sender As Object, e As EventArgs) Handles Button86.Click
        doHelp("Lookup:Account")
    End Sub

    Private Sub Button87_Click(sender As Object, e As EventArgs) Handles Button87.Click
        doHelp("Lookup:Stock")
    End Sub

    Private Sub Button88_Click(sender As Object, e As EventArgs) Handles Button88.Click
        doHelp("Lookup:Address Lookup")
    End Sub

    Private Sub Button89_Click(sender As Object, e As EventArgs)
        doHelp("Misc")
    End Sub

    Private Sub frmSetupWindow_Load(sender As Object, e As EventArgs)
        ' Sets the lock menu caption and upgrade item visibility before the form is used. The
        ' tag-update item stays visible only when runningOnDevMachine is set.
        updateDesignState()
        If Not runningOnDevMachine Then UpdateAllTagsInExamplesToolStripMenuItem.Visible = False
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' A wait cursor covers the registration check, which runs before the licence text and
        ' design state are refreshed.
        Cursor = Cursors.WaitCursor
        registration.IsRegisteredSetupButton(True)
        doRegText(False)
        Cursor = Cursors.Default
        updateDesignState()


    End Sub
    ''' <summary>
    ''' Builds the licence text shown in txtRegistration and, when asked, in a message box. The
    ''' version string is passed through RemoveLastWord with "." as the separator.
    ''' SageCompileVersion is appended only when it is above zero; otherwise the text is the same.
    ''' </summary>
    Sub doRegText(showInMessage As Boolean)
        Dim txt As String = ""
        If SageCompileVersion > 0 Then
            txt = registration.setupWindowTxt + vbCrLf + vbCrLf + ApplicationName + " V" + Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".") + vbCrLf + "for " + settings.AccountsAppName + " " & SageCompileVersion & vbCrLf + vbCrLf + "When used to import data, a user license is taken for one working day." + vbCrLf + installation.SetupWindowText

        Else
            txt = registration.setupWindowTxt + vbCrLf + vbCrLf + ApplicationName + " V" + Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".") + vbCrLf + "for " + settings.AccountsAppName + vbCrLf + vbCrLf + "When used to import data, a user license is taken for one working day." + vbCrLf + installation.SetupWindowText
        End If

        If showInMessage = True Then MsgBox("License:" + vbCrLf + txt, MsgBoxStyle.Information, ApplicationName)

        txtRegistration.Text = txt

    End Sub
    Private Sub Button94_Click(sender As Object, e As EventArgs) Handles Button94.Click
        doHelp("0_Defaults")
    End Sub

    Private Sub Button95_Click(sender As Object, e As EventArgs) Handles Button95.Click
        doHelp("Sage50Trans:Print")
    End Sub

    Private Sub Button141_Click(sender As Object, e As EventArgs) Handles Button141.Click
        ' The test executable is started hidden (vbHide). Its location depends on
        ' Tools.IsThisDevMachine; otherwise it is taken from the local working directory.
        If Tools.IsThisDevMachine Then
            Tools.file.ExecuteProcess("D:\Projects\vbnet\Projects\WelneNexV2\WelneNex50_vAny\SageTestCode\SDOTA\bin\Debug\TestSage50.exe", vbHide, -1)
        Else
            Tools.file.ExecuteProcess(settings.LocalWokingDirectory + "\TestSage50.exe", vbHide, -1)
        End If
        closeForm()
        ' The user is told to close Excel, as the message explains, because the started program
        ' logs into Sage 50 with the same users.
        MsgBox("Please close Excel, as browser will attempt to log into Sage 50 with same users as WelneNex")
    End Sub

    Private Sub Button63_Click(sender As Object, e As EventArgs) Handles Button63.Click
        Dim syncSimplyPostcode As New zSimplyPostcode
        ' The reseller ID is set before the account-opening call, then the form closes.
        syncSimplyPostcode.ResellerID = 329
        syncSimplyPostcode.OpenAnAccountAndLinkToResellerForInternalUse()

        syncSimplyPostcode = Nothing
        closeForm()
    End Sub
    ''' <summary>
    ''' Every close path goes through here: recording stops, SetInhibitEvent(False) is called, then
    ''' the form is hidden. Hiding rather than closing keeps the control values for the next show.
    ''' </summary>
    Sub closeForm()
        StopRecord()
        SetInhibitEvent(False)

        Me.Hide()
    End Sub

    Private Sub TabPrinting_Click(sender As Object, e As EventArgs) Handles TabPrinting.Click

    End Sub
    Private Sub TextBox34_TextChanged(sender As Object, e As EventArgs) Handles txtA38.TextChanged

    End Sub
    Private Sub Button28_Click_1(sender As Object, e As EventArgs)

    End Sub

    Private Sub TabControl3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl3.SelectedIndexChanged
        updatetxtHelp(TabControl1.SelectedIndex, TabControl3.SelectedIndex)
    End Sub

    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        ' Stores only the column letter in txtA31, then selects the cell to the right.
        SetCellRef(txtA31.Text, True)
    End Sub

    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        ' Help is shown first, then the settings window is hidden.
        doHelp("Lookup:Simply Postcode")
        closeForm()
    End Sub

    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click
        Dim openFileDialog1 As New OpenFileDialog()

        openFileDialog1.Title = "Open File Dialog"
        openFileDialog1.InitialDirectory = "C:\"
        openFileDialog1.Filter = "Batch files|*.BAT"
        openFileDialog1.FilterIndex = 2
        openFileDialog1.RestoreDirectory = True

        ' txtA27 changes only when the user confirms with OK.
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            txtA27.Text = openFileDialog1.FileName
        End If
    End Sub

    Private Sub FolderBrowserDialog1_HelpRequest(sender As Object, e As EventArgs) Handles FolderBrowserDialog1.HelpRequest

    End Sub

    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        Dim FolderBrowserDialog1 As New FolderBrowserDialog()
        If FolderBrowserDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' Puts the chosen folder into txtA28. Button13 does the same for txtA30, and Button19 for
        ' InpRegisterPath.
        txtA28.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click
        Dim FolderBrowserDialog1 As New FolderBrowserDialog()
        If FolderBrowserDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        txtA30.Text = FolderBrowserDialog1.SelectedPath

    End Sub
    Private Sub txtSmallHelp2_Click(sender As Object, e As EventArgs) Handles txtSmallHelp2.Click

    End Sub
    Private Sub Button17_Click(sender As Object, e As EventArgs) Handles Button17.Click
        doHelp("ImportFile")
    End Sub

    Private Sub Button18_Click(sender As Object, e As EventArgs)

    End Sub
    Private Sub CheckedListJournal_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Button19_Click(sender As Object, e As EventArgs) Handles Button19.Click
        Dim FolderBrowserDialog1 As New FolderBrowserDialog()
        If FolderBrowserDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        InpRegisterPath.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    ''' <summary>
    ''' Toggles the global lockout. Locking asks for Yes, saves global settings, hides the setup
    ''' button and updates the menu caption. Unlocking asks for Yes, then only saves and refreshes
    ''' the caption.
    ''' </summary>
    Private Sub LockDesignToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LockDesignToolStripMenuItem.Click
        If settings.globalSettings.isLockOutSettingsON = False Then
            If MsgBox("This will hide the setup button...  The Password to access it again, using the [Unlock] button is <LOCKOUT_PASSWORD>.", MsgBoxStyle.YesNo + MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
                MsgBox("Save the sheet, and then reopen it.  You will find that the [Setup] and [Tags] button will be disabled until [Unlock] button pressed, and password <LOCKOUT_PASSWORD>.", MsgBoxStyle.Information, ApplicationName)
                settings.globalSettings.setLockOutSettings(True)
                settings.globalSettings.save()
                windowManager.ShowHideSetupButton()
                updateDesignState()
            End If

        Else
            If MsgBox("Unlock setup button... ", MsgBoxStyle.YesNo + MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
                settings.globalSettings.setLockOutSettings(False)
                settings.globalSettings.save()
                updateDesignState()
            End If

        End If

    End Sub
    ''' <summary>
    ''' The menu caption shows the opposite of the current lockout state. The push-upgrade item is
    ''' visible only while installation.thisIsNewerVersion is True.
    ''' </summary>
    Sub updateDesignState()
        If settings.globalSettings.isLockOutSettingsON = True Then
            LockDesignToolStripMenuItem.Text = "&Unlock Design"
        Else
            LockDesignToolStripMenuItem.Text = "&Lock Design"
        End If

        If installation.thisIsNewerVersion Then
            PushUpgradeToOtherUsersToolStripMenuItem.Visible = True
        Else
            PushUpgradeToOtherUsersToolStripMenuItem.Visible = False
        End If

    End Sub


    Private Sub ResetTipsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ResetTipsToolStripMenuItem.Click
        ' Each tips action uses a fresh Ztips instance and drops it at once.
        Dim tips As New Ztips
        tips.ClearAllTips()
        tips = Nothing
    End Sub

    Private Sub SuppressTipsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SuppressTipsToolStripMenuItem.Click
        Dim tips As New Ztips
        tips.SuppressAllTips()
        tips = Nothing
    End Sub

    Private Sub ExceptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExceptionsToolStripMenuItem.Click
        ' The form hides before the error log opens, so the log isn't covered. On Error Resume
        ' Next keeps a failed open from raising.
        On Error Resume Next
        Me.Hide()
        Tools.logs.OpenLogByName("error", False)

    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Resets the PRO feature usage, then shows the list of features used, read back after the
        ' reset.
        registration.profeaturesList.proVersionReset()
        InpProFeat.Text = registration.profeaturesList.proversionGetFeaturesUsed
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub Button6_Click_1(sender As Object, e As EventArgs) Handles Button6.Click
        ' Writes debug = 1 under the current-user key built from settings.settingsInRegistery.
        ' Button18 writes 0 to the same value, and the message says a restart is needed.
        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "debug", 1)
        MsgBox("You must restart excel for this change to take affect.")
    End Sub

    Private Sub Button21_Click(sender As Object, e As EventArgs) Handles Button21.Click
        doHelp("0_PRO")
    End Sub

    Private Sub ListTagsUsedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ListTagsUsedToolStripMenuItem.Click
        ' Lists the tags, then closes the form through closeForm, which also stops recording.
        templateStructure.TagsList(False)
        closeForm()
    End Sub

    Private Sub SdfsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SdfsToolStripMenuItem.Click
        templateStructure.TagsUpdate()
        StopRecord()
        Me.Hide()

    End Sub

    Private Sub UpdateAllTagsInExamplesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateAllTagsInExamplesToolStripMenuItem.Click
        ' Asks for Yes before the long run over all example workbooks, and hides the form while it
        ' works.
        If MsgBox("This will open all examples And update tag comments.  This will take a few minutes.  Continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
            Me.Hide()

            templateStructure.TagsUpdateAllExamples()
            MsgBox("done!")
        End If

    End Sub

    Private Sub Button22_Click(sender As Object, e As EventArgs) Handles Button22.Click
        ' Val reads the leading number in the box. For example, "24abc" gives 24, and non-numeric
        ' text gives 0. The same value is kept in settings and saved to the registry.
        settings.AccountsAppVersioForceVersionNo = Val(InpForceVersion.Text)
        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "forceVersionNo", settings.AccountsAppVersioForceVersionNo)

        MsgBox("Please close excel and reopen to start Sage 50 version")

    End Sub


    Private Sub Button7_Click_1(sender As Object, e As EventArgs) Handles Button7.Click
        registrationV2.openAccountInBrowser()
    End Sub

    Private Sub ServerSettingsLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ServerSettingsLogToolStripMenuItem.Click
        On Error Resume Next

        Tools.logs.OpenLogByName("serverSettings", False)

    End Sub

    Private Sub UpdateAllTagCommentsInWorkbookToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdateAllTagCommentsInWorkbookToolStripMenuItem.Click
        Me.Hide()

        templateStructure.TagsUpdateWorkbook()

    End Sub

    Private Sub TagsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TagsToolStripMenuItem.Click
    End Sub

    Private Sub Button24_Click(sender As Object, e As EventArgs) Handles Button24.Click
        ' Runs the same validation as the save path but only reports success here. It does not
        ' change multiPostNeedsValidation.
        If multiPost.setupValidate(txtA4.Text, txtA5.Text, txtA13.Text, txtA14.Text, txtA1.Text) Then MsgBox("All Multi-Post data is OK", MsgBoxStyle.Information, ApplicationName)

    End Sub

    Private Sub GroupBox23_Enter(sender As Object, e As EventArgs) Handles GroupBox23.Enter

    End Sub

    Private Sub Button26_Click(sender As Object, e As EventArgs) Handles Button26.Click
        multiPost.setupListAllPaths()
    End Sub

    Private Sub txtA5_TextChanged(sender As Object, e As EventArgs) Handles txtA5.TextChanged
        ' Any edit to the multi-post fields forces validation on the next save. Changes to the
        ' company boxes don't set the flag.
        multiPostNeedsValidation = True

    End Sub
    Private Sub txtA4_TextChanged(sender As Object, e As EventArgs) Handles txtA4.TextChanged
        multiPostNeedsValidation = True

    End Sub

    Private Sub Button25_Click(sender As Object, e As EventArgs) Handles Button25.Click
        doHelp("Sage50MultiPost")

    End Sub

    Private Sub txtModeNoCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtModeNoCombo.SelectedIndexChanged
        ' A zfileImport instance is created only to reach mode.SetOptionLabel, which sets Label11
        ' from the combo's selection.
        Dim importFile As New zfileImport
        importFile.mode.SetOptionLabel(txtModeNoCombo, Label11)
        importFile = Nothing
    End Sub

    Private Sub PushUpgradeToOtherUsersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PushUpgradeToOtherUsersToolStripMenuItem.Click
        If MsgBox("Push new version to CommonFolder for other users to upgrade to?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
            ' The pushed state is reset after pushing, and the form is closed outright rather than
            ' hidden.
            installation.pushUpdatesToCommonFolder()
            installation.thisIsNewerVersionReset()
            Me.Close()
        End If
    End Sub

    Private Sub ComboContactSearch_SelectedIndexChanged(sender As Object, e As EventArgs)
        setContactSearchText()
    End Sub

    Private Sub Button18_Click_1(sender As Object, e As EventArgs) Handles Button18.Click
        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "debug", 0)
        MsgBox("You must restart excel for this change to take affect.")
    End Sub
    Private Sub ComboBoxTaxType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTaxType.SelectedIndexChanged
        setTaxTypeText()
    End Sub

    Private Sub Button20_Click(sender As Object, e As EventArgs) Handles Button20.Click
        On Error Resume Next
        ' Opens the debug log with True as the second argument, where the other log buttons pass
        ' False.
        Tools.logs.OpenLogByName("debugLog", True)


    End Sub
    ''' <summary>
    ''' Takes the code from the selected item with ExtractCode, using "-" as the separator. Codes
    ''' "1", "2" and "3" each set the explanation text. Any other code leaves ComboContactSearchTxt
    ''' unchanged.
    ''' </summary>
    Public Sub setContactSearchText()
        Dim txt As String = ComboContactSearch.Text
        Dim code As String = Tools.Text.ExtractCode(txt, False, "-")
        Select Case code
            Case "1"
                ComboContactSearchTxt.Text = "Search primarily by Account Number" & vbCrLf & "SPACE+CHARS = Name contains" & vbCrLf & "But if Xero ID, or Contact Number (from external system) will match by that" & vbCrLf & "Searching Writes back - Account number/Xero ContactID + Comma + Name"
            Case "2"
                ComboContactSearchTxt.Text = "Search Contact Name" & vbCrLf & "SPACE+CHARS = Name contains" & vbCrLf & "But if Xero ID, or Contact Number (from external system) will match by that" & vbCrLf & "Searching Writes back - Name"
            Case "3"
                ComboContactSearchTxt.Text = "Search Contact Number (from external system)" & vbCrLf & "SPACE+CHARS = Name contains" & vbCrLf & "But if Xero ID will match by that" & vbCrLf & "Searching Writes back - Contact Number + Name"
        End Select

    End Sub
    Private Sub ComboBoxContactUpdate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxContactUpdate.SelectedIndexChanged
        ' Both contact-update combos route to setContactUpdateModeText, so its text follows
        ' whichever one changed.
        setContactUpdateModeText()
    End Sub

    Private Sub ComboBoxContactUpdateMatch_SelectedIndexChanged(sender As Object, e As EventArgs)
        setContactUpdateModeText()
    End Sub

End Class
