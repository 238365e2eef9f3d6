Imports System.ComponentModel
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Windows

Partial Public Class frmQboSetupWindow
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Applies the form. When multi-post fields were edited, they must pass setupValidate first, or
    ''' the click exits with the form still open and nothing saved. After that the settings are
    ''' saved, the company controls are refreshed, the sheet cache is reloaded, recording stops, the
    ''' form hides and the cursor is moved in the sheet.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' multiPostNeedsValidation is only set True by the txtA4 and txtA5 TextChanged handlers.
        ' While it is still Nothing, the late-bound If treats it as False and validation is
        ' skipped.
        If multiPostNeedsValidation Then
            ' The same five fields are checked by Button24_Click. Here a failure also stops the
            ' save and close steps below.
            If Not multiPost.setupValidate(txtA4.Text, txtA5.Text, txtA13.Text, txtA14.Text, txtA1.Text) Then Exit Sub
        End If


        SaveLoadSettings(-1)
        SetCompanyConnectionsTxtState()

        sheetSettings.CacheLoad()

        ' Recording is turned off before hiding. Otherwise, cell selections made after the window
        ' closes would keep being appended to txtA66 or txtA67 by RefreshMeWhenCellChanges.
        StopRecord()

        Me.Hide()

        ' Runs after Hide, so the cursor move happens in the sheet once the window is out of the
        ' way.
        templateStructure.MoveCursorToFirstCell(True)

    End Sub

    ''' <summary>
    ''' Clears both flags that RefreshMeWhenCellChanges checks. It does not touch the Record button
    ''' captions or SetInhibitEvent; closeForm adds the SetInhibitEvent call.
    ''' </summary>
    Sub StopRecord()
        frmSetupTrackCellMovement = False
        frmSetupTrackColumnMovement = False
    End Sub

    ''' <summary>
    ''' Closes through closeForm, which hides the form without the SaveLoadSettings step that
    ''' Button1_Click runs. Edited values stay in the controls of the hidden instance.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.closeForm()
    End Sub

    Private Sub Button64_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button64.Click

        ' A Static local keeps its value between clicks on this form instance. Each click flips
        ' it, so clicks alternate between the two WorkbookHideSheet states.
        Static bShowSheet As Boolean = False
        bShowSheet = Not bShowSheet

        excelHelper.WorkbookHideSheet(settings.settingsSheetName, bShowSheet)
        ' On the clicks where the flag is True, the settings sheet is also selected so the user
        ' lands on it.
        If bShowSheet Then
            excelHelper.WorkbookSelectSheet(settings.settingsSheetName)
        End If

        closeForm()

    End Sub

    ''' <summary>
    ''' Works as a toggle on the passed field. A non-empty field is cleared and nothing else
    ''' happens. An empty field gets the active cell's reference, and the selection then steps on:
    ''' right in column mode, down in cell mode. Because fieldText is ByRef, a TextBox.Text argument
    ''' is written back to the control when the call returns.
    ''' </summary>
    Sub SetCellRef(ByRef fieldText As String, Optional ByVal ReturnOnlyColRef As Boolean = False)

        ' A second press on a filled field empties it, which lets the user pick the cell again.
        If fieldText <> "" Then fieldText = "" : Exit Sub

        ' The address is read before the selection moves, so the stored value is the cell that was
        ' active when the button was pressed.
        Dim sref As String = excelHelper.ActiveGetCellAddress()

        Dim row As Long = 0
        Dim col As Long = 0
        excelHelper.ActiveGetCellAddressRef(row, col)

        ' Example: with the active cell at row 5, column 2, and ActiveGetCellAddress returning
        ' "B5", column mode selects row 5, column 3 and stores "B". Cell mode selects row 6,
        ' column 2 and stores "B5".
        If ReturnOnlyColRef Then
            excelHelper.ActiveSheetSelectCellRef(row, col + 1)
            ' The leading letters of the address are taken as the column reference.
            fieldText = Regex.Match(sref, "[A-Za-z]+").Value
        Else
            excelHelper.ActiveSheetSelectCellRef(row + 1, col)
            fieldText = sref
        End If


    End Sub

    Private Sub Button28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' txtA31.Text is passed ByRef, so VB copies the property in and assigns the changed value
        ' back after SetCellRef returns.
        SetCellRef(txtA31.Text)
    End Sub

    'TabControl1 = Main tabs
    'TabControl2 = Sub Tabs under 1
    Sub updatetxtHelp(ByVal ID As Long, Optional ID2 As Long = -1)

        ' Fills the two help labels for the selected tab. ID is the main tab index and ID2 the
        ' sub-tab index. Any pair without a case, such as ID 4 with ID2 2 or an ID above 5, leaves
        ' both strings empty.
        Dim Line1, Line2 As String
        Line1 = "" : Line2 = ""

        Select Case ID

            ' Tab 0 shows the working directory instead of fixed text. The value is read each
            ' time, so it reflects the current setting.
            Case 0
                Line1 = "Working Dir:" & settings.LocalWokingDirectory
                Line2 = ""

            Case 1  'Trans details, and confirm msgbox
                Line1 = "This tab allows you to set various options on the Transaction Header/Line and the confirmation windows displayed before posting transaction"
                Line2 = "These settings are stored in sheet, thus unique to sheet"

            Case 2  'Trans Path
                Line1 = "This tab allows you to set the cursor path in the sheet.  Simple press record and move the cursor with mose to set path."
                Line2 = "These settings are stored in sheet, thus unique to sheet"

            Case 3

                ' ID2 comes from TabControl2 or TabControl3, depending on which handler called.
                ' The same number therefore selects text for whichever sub-tab set is shown under
                ' main tab 3 or 4.
                Select Case ID2
                    Case 0
                        Line1 = "This tab allows you to set cursor path, or order of cells, as the user enters data in a Transaction Header, and Transaction lines."
                        Line2 = "These settings are stored in sheet, thus unique to sheet"
                    Case 1
                        Line1 = "This tab allows you switch on Address Lookup when entering Customer, Supplier or Delivery Address in Transaction"
                        Line2 = "This key is stored globally for you installation. Switches in sheet"

                    Case 2
                        Line1 = "This tab allows define cells to be updated with account information after entering an account code."

                    Case 3
                        Line1 = "This tab allows define columns to be updated with stock information after selecting a stock code."

                    Case Else

                End Select

            Case 4

                Select Case ID2
                    Case 0
                        Line1 = "This tab allows you to printing options in PRO version of WelneNex."
                        Line2 = "Tick Options are stores in sheet, Email text in Workbook"
                    Case 1
                        Line1 = "This tab allows you to printing options in PRO version of WelneNex."
                        Line2 = "This key is stored globally for you installation. Switches in sheet"
                    Case 2
                    Case Else

                End Select

            Case 5  'Import file

                Line1 = "This tab allows you to import file into WelneNex Template, and rename after sucessful import. "
                Line2 = "PRO Version - These settings are stored in sheet, thus unique to sheet"

        End Select

        ' Both labels are always assigned, so moving to a tab without text clears the previous
        ' tab's help.
        txtSmallHelp.Text = Line1
        txtSmallHelp2.Text = Line2

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' A main-tab change still passes TabControl2's index as ID2, so the sub-tab text matches
        ' whatever TabControl2 currently shows.
        updatetxtHelp(TabControl1.SelectedIndex, TabControl2.SelectedIndex)
    End Sub

    Private Sub TabControl2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl2.SelectedIndexChanged
        updatetxtHelp(TabControl1.SelectedIndex, TabControl2.SelectedIndex)
    End Sub


    Sub RefreshMeWhenCellChanges(ByVal Range As Excel.Range)

        ' The False, False arguments give a relative A1 address without $ signs, for example "C5"
        ' rather than "$C$5". That form is what gets stored in the path fields.
        Dim address As String = Range.AddressLocal(False, False, Excel.XlReferenceStyle.xlA1)

        Dim currentText As String = ""

        ' Cell recording is checked first, so if both flags were set only txtA66 would grow.
        ' Example: txtA66 holds "B5" and the user selects C5, giving "B5,C5". In column mode,
        ' selecting D5 after "B" gives "B,D".
        If frmSetupTrackCellMovement Then
            currentText = txtA66.Text
            If currentText = "" Then
                txtA66.Text = address
            Else
                txtA66.Text = currentText & "," & address
            End If
        ElseIf frmSetupTrackColumnMovement Then
            currentText = txtA67.Text
            If currentText = "" Then
                txtA67.Text = Regex.Match(address, "[A-Za-z]+").Value
            Else
                txtA67.Text = currentText & "," & Regex.Match(address, "[A-Za-z]+").Value
            End If

        End If

    End Sub

    ''' <summary>
    ''' The button caption is the recording state. "Record" starts recording and anything else stops
    ''' it. Any exception is swallowed, and the caption is only changed as the last step of each
    ''' branch.
    ''' </summary>
    Private Sub Button39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button39.Click

        Try

            If Button39.Text = "Record" Then
                MsgBox("Now move with the mouse through the cells you require the user to enter data into, to record the cursor path through spreadsheet." & vbNewLine & vbNewLine & "Then press [stop] when finished", MsgBoxStyle.Information, ApplicationName)
                frmSetupTrackCellMovement = True
                ' Recording calls SetInhibitEvent(False) and stopping calls SetInhibitEvent(True).
                ' closeForm also passes False.
                SetInhibitEvent(False)
                Button39.Text = "Stop"

                ' Starting a recording replaces any earlier path with the current cell. The user's
                ' moves then append to it.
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
    ''' Records the column order for transaction lines into txtA67. It works the same way as
    ''' Button39_Click but stores only column letters.
    ''' </summary>
    Private Sub Button62_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button62.Click
        Try

            ' A running cell recording is stopped first. RefreshMeWhenCellChanges favours cell
            ' mode, so column moves would otherwise go into txtA66.
            If Button39.Text <> "Record" Then
                frmSetupTrackCellMovement = False
                SetInhibitEvent(True)
                Button39.Text = "Record"
            End If


            If Button62.Text = "Record" Then
                MsgBox("Now move with the mouse through the columns, in transaction line you require the user to enter data into, to record the cursor path through transaction lines." & vbNewLine & vbNewLine & "When the user moves passed the last cell you record, WelneNex will move down one row, and back to start column." & vbNewLine & vbNewLine & "Then press [stop] when finished", MsgBoxStyle.Information, ApplicationName)
                frmSetupTrackColumnMovement = True
                SetInhibitEvent(False)
                Button62.Text = "Stop"

                ' Seeds the path with the column letters of the active cell's address, for
                ' example "C" from "C7".
                txtA67.Text = Regex.Match(excelHelper.ActiveGetCellAddress, "[A-Za-z]+").Value

            Else
                frmSetupTrackColumnMovement = False
                SetInhibitEvent(True)
                Button62.Text = "Record"
            End If
        Catch ex As Exception

        End Try
    End Sub




    Private Sub txtSmallHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSmallHelp.Click

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The form is hidden while changeCompany runs its selection dialog, then shown again. The
        ' connected company list is then redrawn to reflect any new choice.
        Me.Hide()
        changeCompany(False)
        Me.Show()
        DisplayConnectedCompanyList()



    End Sub

    ''' <summary>
    ''' Picks the company for the connection. It refuses when the multi-post company list in txtA5
    ''' is non-empty, because that list decides the company. The branch is chosen by
    ''' settings.AccountsAppID; any other ID changes nothing except the state refresh. Errors are
    ''' shown in a message box before the state refresh.
    ''' </summary>
    Sub changeCompany(forceXeroLogOnAnPermissions As Boolean)

        If Trim(txtA5.Text) <> "" Then
            MsgBox("The company has been set in 'Companies to Update List' field of the 'Multi Post' tab", MsgBoxStyle.Information, ApplicationName)
            Return
        End If

        Try

            Select Case settings.AccountsAppID

                Case "DB"
                    Dim zTest As New zTestDatabase
                    ' Only a non-empty result overwrites txtA1, so an empty return leaves the
                    ' current data file shown.
                    Dim s As String = zTest.changeDataFile()
                    If s <> "" Then
                        txtA1.Text = s
                    End If
                    zTest = Nothing

                Case "0"

                    Dim fieldname, companycode, companyname As String
                    fieldname = ""
                    companycode = ""
                    companyname = ""

                    ' The three strings are filled ByRef by ShowCompanySelection. They are copied
                    ' to the fields only when it returns True, and the current company name in
                    ' txtA13 is passed in.
                    If xeroOnLine.ShowCompanySelection(fieldname, companycode, companyname, forceXeroLogOnAnPermissions, False, txtA13.Text, True) Then
                        txtA1.Text = fieldname
                        txtA13.Text = companyname
                        txtA14.Text = companycode
                    End If


            End Select
            SetCompanyConnectionsTxtState()


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, ApplicationName)
            SetCompanyConnectionsTxtState()
        End Try


    End Sub

    ''' <summary>
    ''' Switches the company controls on whether the token file exists. Without it, Label43 is shown
    ''' and the company field, code and change button are hidden. With it they are shown, and an
    ''' empty txtA1 gets a prompt text.
    ''' </summary>
    Sub SetCompanyConnectionsTxtState()

        ' On Error Resume Next means a failing step is skipped and the remaining visibility
        ' changes still run.
        On Error Resume Next

        If (Not xeroOnLine.ShowDoesTokenFileExist) Then
            Label43.Visible = True
            txtA1.Visible = False
            txtA14.Visible = False
            Button3.Visible = False

        Else
            Label43.Visible = False
            txtA1.Visible = True
            txtA14.Visible = True
            Button3.Visible = True
            If txtA1.Text = "" Then
                txtA1.Text = "Connected to Xero... Select Company ===>"
            End If


        End If


    End Sub

    ''' <summary>
    ''' Every help button goes through here. The tag string is passed unchanged to DoHelpInSettings,
    ''' so editing a tag changes what is requested.
    ''' </summary>
    Sub doHelp(ByVal Tag As String)
        windowManager.DoHelpInSettings(Tag)
    End Sub

    Private Sub Button68_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button68.Click

        doHelp("0_General:Company")

    End Sub

    Private Sub Button69_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("General:Operator")
    End Sub

    Private Sub Button70_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button70.Click
        doHelp("General:Register")
    End Sub

    Private Sub Button71_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button71.Click
        doHelp("0_Trans:Switches")
    End Sub

    Private Sub Button74_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Header:Main")


    End Sub

    Private Sub Button75_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Header:Other")
    End Sub

    Private Sub Button76_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button76.Click
        doHelp("Sage50Trans:Print")
    End Sub

    Private Sub Button81_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Posting:Before:Trigger")
    End Sub

    Private Sub Button82_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Posting:Before:Validation")
    End Sub

    Private Sub Button77_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Posting:After:PostAfter")
    End Sub

    Private Sub Button78_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Posting:After:Update")
    End Sub

    Private Sub Button79_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Posting:After:NextProcess")
    End Sub

    Private Sub Button65_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Posting:After:AutoSave")
    End Sub

    Private Sub Button80_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Posting:After:Print")
    End Sub

    Private Sub Button83_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button83.Click
        doHelp("Cursor Path")
    End Sub

    Private Sub Button84_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Lookup:Swithches")
    End Sub

    Private Sub Button86_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button86.Click
        doHelp("Lookup:Account")
    End Sub

    Private Sub Button87_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button87.Click
        doHelp("Lookup:Stock")
    End Sub

    Private Sub Button88_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button88.Click
        doHelp("Lookup:Address Lookup")
    End Sub

    Private Sub Button89_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        doHelp("Misc")
    End Sub

    Private Sub frmSetupWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Sets the lock menu caption and the push-upgrade visibility from current state. The
        ' tag-update menu item is hidden unless runningOnDevMachine is set.
        updateDesignState()

        If Not runningOnDevMachine Then
            UpdateAllTagsInExamplesToolStripMenuItem.Visible = False
        End If



    End Sub


    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' A wait cursor is shown during the registration check and put back afterwards. The
        ' licence text is refreshed in place without a message box, then the menu state is
        ' refreshed.
        Me.Cursor = Cursors.WaitCursor
        registration.IsRegisteredSetupButton(True)
        doRegText(False)
        Me.Cursor = Cursors.Default

        updateDesignState()

    End Sub

    ''' <summary>
    ''' Builds the licence text from the registration text, the version with its last "." segment
    ''' passed through RemoveLastWord, the accounts app name and the installation text. The two
    ''' branches differ only in whether SageCompileVersion is appended, which happens only when it
    ''' is above zero. txtRegistration is set in both modes; showInMessage only adds a message box.
    ''' </summary>
    Sub doRegText(ByVal showInMessage As Boolean)

        Dim txt As String = ""

        If SageCompileVersion > 0 Then
            txt = registration.setupWindowTxt & vbNewLine & vbNewLine & ApplicationName & " V" & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".") & vbNewLine & "for " & settings.AccountsAppName & " " & SageCompileVersion & vbNewLine & vbNewLine & "When used to import data, a user license is taken for one working day." & vbNewLine & installation.SetupWindowText
        Else
            txt = registration.setupWindowTxt & vbNewLine & vbNewLine & ApplicationName & " V" & Tools.Text.RemoveLastWord(My.Application.Info.Version.ToString, ".") & vbNewLine & "for " & settings.AccountsAppName & vbNewLine & vbNewLine & "When used to import data, a user license is taken for one working day." & vbNewLine & installation.SetupWindowText
        End If
        If showInMessage Then
            MsgBox("License:" & vbNewLine & txt, MsgBoxStyle.Information, ApplicationName)
            txtRegistration.Text = txt
        Else
            txtRegistration.Text = txt
        End If

    End Sub

    Private Sub Button94_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button94.Click
        doHelp("0_Defaults")

    End Sub

    Private Sub Button95_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button95.Click
        doHelp("Sage50Trans:Print")
    End Sub

    Private Sub Button141_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button141.Click
        ' Launches the test executable with arguments 0 and -1. On a development machine it comes
        ' from a fixed build folder, otherwise from the local working directory. The form is
        ' closed before the message is shown.
        If Tools.IsThisDevMachine() Then

            Tools.file.ExecuteProcess("D:\Projects\vbnet\Projects\WelneNexV2\WelneNex50_vAny\SageTestCode\SDOTA\bin\Debug\TestSage50.exe", 0, -1)

        Else
            Tools.file.ExecuteProcess(settings.LocalWokingDirectory & "\TestSage50.exe", 0, -1)

        End If

        Me.closeForm()

        MsgBox("Please close Excel, as browser will attempt to log into Sage 50 with same users as WelneNex")


    End Sub

    Private Sub Button63_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button63.Click
        ' Sets ResellerID on a fresh zSimplyPostcode object, asks it to open an account, then
        ' drops the object and closes the form.
        Dim postcodeLookup As New zSimplyPostcode
        postcodeLookup.ResellerID = 329
        postcodeLookup.OpenAnAccountAndLinkToResellerForInternalUse()
        postcodeLookup = Nothing
        Me.closeForm()
    End Sub

    ''' <summary>
    ''' The shared way the form leaves the screen. It stops recording, calls SetInhibitEvent(False)
    ''' and hides rather than disposes. The instance and its field values remain for the next Show.
    ''' </summary>
    Sub closeForm()
        StopRecord()
        SetInhibitEvent(False)
        Me.Hide()
    End Sub

    Private Sub TabPrinting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPrinting.Click

    End Sub

    Private Sub TextBox34_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtA38.TextChanged

    End Sub

    Private Sub Button28_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TabControl3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl3.SelectedIndexChanged
        ' Sub-tab changes under TabControl3 pass TabControl3's index as ID2, so updatetxtHelp
        ' picks text for that sub-tab set.
        updatetxtHelp(TabControl1.SelectedIndex, TabControl3.SelectedIndex)
    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        ' Uses column mode, so txtA31 receives a single column letter and the selection moves one
        ' cell right.
        SetCellRef(txtA31.Text, True)
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        doHelp("Lookup:Simply Postcode")
        Me.closeForm()
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        ' Only a confirmed choice writes to txtA27. Cancelling leaves the current batch file path
        ' as it is.
        Dim open As New OpenFileDialog
        open.Title = "Open File Dialog"
        open.InitialDirectory = "C:\"
        open.Filter = "Batch files|*.BAT"
        open.FilterIndex = 2
        open.RestoreDirectory = True
        If open.ShowDialog() = DialogResult.OK Then
            Me.txtA27.Text = open.FileName
        End If
    End Sub

    Private Sub FolderBrowserDialog1_HelpRequest(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderBrowserDialog1.HelpRequest

    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Dim open As New FolderBrowserDialog
        ' SelectedPath is copied into txtA28 only when the dialog is confirmed.
        If open.ShowDialog() = DialogResult.OK Then
            txtA28.Text = open.SelectedPath
        End If
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        Dim open As New FolderBrowserDialog
        If open.ShowDialog() = DialogResult.OK Then
            txtA30.Text = open.SelectedPath
        End If
    End Sub

    Private Sub txtSmallHelp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSmallHelp2.Click

    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        doHelp("ImportFile")
    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CheckedListJournal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button19.Click
        ' Same pattern as Button12_Click, writing the chosen folder into InpRegisterPath.
        Dim open As New FolderBrowserDialog
        If open.ShowDialog() = DialogResult.OK Then
            InpRegisterPath.Text = open.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Toggles the design lock using the saved global flag. Locking asks for confirmation, then
    ''' sets and saves the flag, updates the setup button and refreshes the menu caption. Unlocking
    ''' clears and saves the flag and refreshes the caption. Answering No changes nothing.
    ''' </summary>
    Private Sub LockDesignToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockDesignToolStripMenuItem.Click

        Dim message As String
        If Not settings.globalSettings.isLockOutSettingsON Then
            message = "This will hide the setup button...  The Password to access it again, using the [Unlock] button is UNLOCK_PASSWORD_PLACEHOLDER."
            If MsgBox(message, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
                MsgBox("Save the sheet, and then reopen it.  You will find that the [Setup] and [Tags] button will be disabled until [Unlock] button pressed, and password UNLOCK_PASSWORD_PLACEHOLDER.", MsgBoxStyle.Information, ApplicationName)
                settings.globalSettings.setLockOutSettings(True)
                settings.globalSettings.save()
                windowManager.ShowHideSetupButton()
                updateDesignState()
            End If
        Else
            message = "Unlock setup button... "
            If MsgBox(message, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
                settings.globalSettings.setLockOutSettings(False)
                settings.globalSettings.save()
                updateDesignState()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The caption names the action the next click will take: "Unlock" while locked and "Lock"
    ''' while unlocked. The &amp; marks the keyboard mnemonic letter.
    ''' </summary>
    Sub updateDesignState()
        If settings.globalSettings.isLockOutSettingsON Then
            LockDesignToolStripMenuItem.Text = "&Unlock Design"
        Else
            LockDesignToolStripMenuItem.Text = "&Lock Design"
        End If

        ' Push Upgrade is offered only while installation reports a newer version.
        ' PushUpgradeToOtherUsersToolStripMenuItem_Click resets that state after pushing.
        If installation.thisIsNewerVersion Then
            PushUpgradeToOtherUsersToolStripMenuItem.Visible = True
        Else
            PushUpgradeToOtherUsersToolStripMenuItem.Visible = False
        End If

    End Sub

    Private Sub ResetTipsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetTipsToolStripMenuItem.Click
        ' A new Ztips object is made for each click and released after one call. No tip state is
        ' held by this form.
        Dim tt As New Ztips
        tt.ClearAllTips()
        tt = Nothing
    End Sub

    Private Sub SuppressTipsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SuppressTipsToolStripMenuItem.Click
        Dim tt As New Ztips
        tt.SuppressAllTips()
        tt = Nothing
    End Sub

    Private Sub ExceptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExceptionsToolStripMenuItem.Click
        ' Errors are ignored, so a missing log does not raise from the menu. The form is hidden
        ' before the "error" log is opened.
        On Error Resume Next
        Me.Hide()
        Tools.logs.OpenLogByName("error", False)


    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' After the reset, the list of used pro features is read again so InpProFeat shows the
        ' state after the reset.
        registration.profeaturesList.proVersionReset()
        InpProFeat.Text = registration.profeaturesList.proversionGetFeaturesUsed()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button6_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        ' Writes debug = 1 under Software\<settingsInRegistery>\Settings. Button18_Click_1 writes
        ' 0 to the same value. Per the message, the change applies only after Excel restarts.
        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "debug", 1)
        MsgBox("You must restart excel for this change to take affect.")

    End Sub

    Private Sub Button21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button21.Click
        doHelp("0_PRO")
    End Sub

    Private Sub ListTagsUsedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListTagsUsedToolStripMenuItem.Click
        ' TagsList is called with False, then the form closes through closeForm.
        templateStructure.TagsList(False)
        closeForm()
    End Sub

    Private Sub SdfsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SdfsToolStripMenuItem.Click
        templateStructure.TagsUpdate()
        StopRecord()
        Me.Hide()
    End Sub

    Private Sub UpdateAllTagsInExamplesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateAllTagsInExamplesToolStripMenuItem.Click

        ' A No answer does nothing. On Yes the form hides before the long run, and "done!" appears
        ' once TagsUpdateAllExamples returns.
        If MsgBox("This will open all examples And update tag comments.  This will take a few minutes.  Continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ApplicationName) = MsgBoxResult.Yes Then
            Me.Hide()
            templateStructure.TagsUpdateAllExamples()
            MsgBox("done!")
        End If

    End Sub

    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        ' Val reads the leading number of the text, so "12abc" gives 12 and "abc" or an empty box
        ' gives 0. That value is kept in settings and in the forceVersionNo registry value.
        settings.AccountsAppVersioForceVersionNo = Val(InpForceVersion.Text)
        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "forceVersionNo", settings.AccountsAppVersioForceVersionNo)

        MsgBox("Please close excel and reopen to start Sage 50 version")

    End Sub

    Private Sub Button7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        registrationV2.openAccountInBrowser()
    End Sub

    Private Sub ServerSettingsLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServerSettingsLogToolStripMenuItem.Click
        On Error Resume Next
        Tools.logs.OpenLogByName("serverSettings", False)

    End Sub

    Private Sub UpdateAllTagCommentsInWorkbookToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateAllTagCommentsInWorkbookToolStripMenuItem.Click
        Me.Hide()
        templateStructure.TagsUpdateWorkbook()
    End Sub

    Private Sub TagsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TagsToolStripMenuItem.Click

    End Sub

    Private Sub Button24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button24.Click

        ' Runs the same multi-post check as Apply without saving anything. Only success is
        ' reported here; any failure message is left to setupValidate.
        If multiPost.setupValidate(txtA4.Text, txtA5.Text, txtA13.Text, txtA14.Text, txtA1.Text) Then
            MsgBox("All Multi-Post data is OK", MsgBoxStyle.Information, ApplicationName)
        End If

    End Sub

    Private Sub GroupBox23_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox23.Enter

    End Sub

    Private Sub Button26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button26.Click
        multiPost.setupListAllPaths()


    End Sub

    Private Sub txtA5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtA5.TextChanged
        multiPostNeedsValidation = True
    End Sub

    Private Sub txtA4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtA4.TextChanged
        multiPostNeedsValidation = True
    End Sub

    Private Sub Button25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button25.Click
        doHelp("Sage50MultiPost")
    End Sub

    Private Sub txtModeNoCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtModeNoCombo.SelectedIndexChanged
        ' A new zfileImport is created on each change just to reach its mode object.
        ' SetOptionLabel receives the combo and Label11 to show the option for the chosen mode.
        With New zfileImport
            .mode.SetOptionLabel(txtModeNoCombo, Label11)
        End With
    End Sub

    Private Sub PushUpgradeToOtherUsersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PushUpgradeToOtherUsersToolStripMenuItem.Click

        ' On Yes the new version is pushed to the common folder and the newer-version state is
        ' reset, which hides this menu item on the next updateDesignState. Close is used here
        ' rather than the Hide-based closeForm.
        If MsgBox("Push new version to CommonFolder for other users to upgrade to?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ApplicationName) = MsgBoxResult.Yes Then
            installation.pushUpdatesToCommonFolder()
            installation.thisIsNewerVersionReset()
            Close()

        End If

    End Sub

    Private Sub ComboContactSearch_SelectedIndexChanged(sender As Object, e As EventArgs)
        setContactSearchText()
    End Sub

    Private Sub Button18_Click_1(sender As Object, e As EventArgs) Handles Button18.Click
        ' Writes debug = 0 to the same registry value that Button6_Click_1 sets to 1.
        Tools.Registry.SaveLocalUser("Software\" & settings.settingsInRegistery & "\Settings", "debug", 0)
        MsgBox("You must restart excel for this change to take affect.")

    End Sub


    Private Sub ComboBoxTaxType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTaxType.SelectedIndexChanged
        setTaxTypeText()

    End Sub

    Private Sub Button20_Click(sender As Object, e As EventArgs) Handles Button20.Click
        On Error Resume Next
        ' Errors are ignored. Unlike the error and server settings logs, the debug log is opened
        ' with True as the second argument.
        Tools.logs.OpenLogByName("debugLog", True)
    End Sub

    ''' <summary>
    ''' Shows a description of the chosen contact search mode. ExtractCode takes the code from the
    ''' combo text using "-" as the separator. Only the codes "1", "2" and "3" have text; any other
    ''' code leaves ComboContactSearchTxt as it was.
    ''' </summary>
    Sub setContactSearchText()

        Dim txt As String = ComboContactSearch.Text
        Dim code As String = Tools.Text.ExtractCode(txt, False, "-")

        Select Case code

            Case "1"
                ComboContactSearchTxt.Text = "Search primarily by Account Number" & vbNewLine & "SPACE+CHARS = Name contains" & vbNewLine & "But if Xero ID, or Contact Number (from external system) will match by that" & vbNewLine & "Searching Writes back - Account number/Xero ContactID + Comma + Name"

            Case "2"
                ComboContactSearchTxt.Text = "Search Contact Name" & vbNewLine & "SPACE+CHARS = Name contains" & vbNewLine & "But if Xero ID, or Contact Number (from external system) will match by that" & vbNewLine & "Searching Writes back - Name"

            Case "3"
                ComboContactSearchTxt.Text = "Search Contact Number (from external system)" & vbNewLine & "SPACE+CHARS = Name contains" & vbNewLine & "But if Xero ID will match by that" & vbNewLine & "Searching Writes back - Contact Number + Name"

        End Select

    End Sub

    Private Sub ComboBoxContactUpdate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxContactUpdate.SelectedIndexChanged
        ' The update mode and update match combos share setContactUpdateModeText, so either change
        ' rebuilds the same description.
        setContactUpdateModeText()

    End Sub

    Private Sub ComboBoxContactUpdateMatch_SelectedIndexChanged(sender As Object, e As EventArgs)
        setContactUpdateModeText()

    End Sub


End Class
