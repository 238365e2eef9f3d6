Option Explicit On
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Xml

''' <summary>
''' Opens, positions, hides and queries the add-in's Windows Forms windows for the rest of the
''' program, working through Globals and the add-in module. Each window lives in a private field
''' that is created lazily, reused while it exists, and set to Nothing when closed, so the next show
''' builds a fresh form. Screen positions are derived from the Excel window rectangle returned by
''' Globals.excelHelper.ExcelGetPosAndSize. Summary dialogs share Globals.dontShowAgainList: once a
''' code is added there through a ticked box, later calls with that code return OK without showing
''' anything. Long-running work calls frmStatusShow first, then frmStatusUpdate and frmStatusIsStop
''' in its loop, and frmStatusClose at the end.
''' </summary>
Public Class zWindowManager
    ''' <summary>
    ''' Set only by SetHandleToAddinModule.
    ''' </summary>
    Private addinModule As AddinModule
    ''' <summary>
    ''' Set to True when a summary dialog returns "CANCELAll", and reset to False by frmStatusShow
    ''' at the start of each status run.
    ''' </summary>
    Private cancelAll As Boolean = False
    ''' <summary>
    ''' Records whether a no-tags window was shown; ALLClose and AllHide test this flag rather than
    ''' the form's Visible property.
    ''' </summary>
    Private frmNoTagsInCellA1IsShowen As Boolean = False
    ''' <summary>
    ''' Unlike the other forms, this one is created together with the manager; showfrmNoTagsInCellA1
    ''' rebuilds it after ALLClose sets it to Nothing.
    ''' </summary>
    Private frmNoTagsInCellA1 As New frmNoTagsInCellA1
    Private frmStatus As frmStatus
    Private taskPane As frmTagsWindow
    Private frmNoTagsInCellA1end As frmNoTagsInCellA1end
    Private frmHelpWindow As frmHelp
    Private frmSetupWindow As frmXeroSetupWindow
    Private frmQboSetupWindow As frmQboSetupWindow
    Public frmStatusUpdateEvery As Long = 50
    ''' <summary>
    ''' Holds the state that showTagsWindows last applied to the tag pane.
    ''' </summary>
    Public frmTagsWindowsIsVisible As Boolean = False




    ''' <summary>
    ''' Makes sure the tag pane exists before enabling its Timer1, so this can run before the pane
    ''' has ever been shown.
    ''' </summary>
    Public Sub TurnOnTimer()
        checkRefanceToTaskPain()

        taskPane.Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Ensures taskPane refers to a live form. A new frmTagsWindow replaces both a missing
    ''' reference and a form that was closed and disposed, because a disposed form cannot be shown
    ''' again.
    ''' </summary>
    Public Sub checkRefanceToTaskPain()
        If IsNothing(taskPane) Then
            taskPane = New frmTagsWindow()
        End If
        If taskPane.IsDisposed Then
            taskPane = New frmTagsWindow()
        End If
    End Sub


    ''' <summary>
    ''' Showing resets the size to 215 by 658, clears the search box, shows the pane, and only then
    ''' repopulates the tags and the current-cell properties. showTagProperties switches to the
    ''' second tab. Hiding keeps the form, so the next show reuses it.
    ''' </summary>
    Public Sub showTagsWindows(Optional VisibleState As Boolean = True, Optional showTagProperties As Boolean = False)

        ' Because this is Static, it survives across calls: the pane is placed relative to Excel
        ' only on the very first show, and later shows keep wherever the user moved it, even after
        ' the pane is recreated.
        Static FirstRun As Boolean = True
        checkRefanceToTaskPain()

        If VisibleState = True Then
            With taskPane
                .Width = 215
                .Height = 658
                If FirstRun = True Then

                    Dim xpos As Integer, ypos As Integer
                    Dim height As Long, width As Long
                    Globals.excelHelper.ExcelGetPosAndSize(xpos, ypos, width, height)
                    ' Adds the value written into height to Excel's x. For example, xpos 100 and
                    ' 800 returned in height put the pane at x 900, and 20 pixels below Excel's
                    ' top.
                    xpos = xpos + height
                    ypos = ypos + 20
                    .Location = New Point(xpos, ypos)

                    FirstRun = False
                End If
                .InpSearch.Text = ""
                .Show()

                .populateWithTags()
                .updateCurrentCellProp()

                frmTagsWindowsIsVisible = True
                .Timer3.Enabled = True

                If showTagProperties Then
                    .TabControl2.SelectedIndex = 1
                End If

            End With
        Else

            taskPane.Hide()
            frmTagsWindowsIsVisible = False
        End If

    End Sub

    ''' <summary>
    ''' Forwards a selection change to the tag pane if one exists. Any exception from the pane is
    ''' swallowed, so the selection handler never propagates it.
    ''' </summary>
    Public Sub frmTagsWindowsRefreshMeWhenCellChanges(selection As Excel.Range)

        Try
            If Not IsNothing(taskPane) Then
                taskPane.RefreshMeWhenCellChanges(selection)
            End If
        Catch e As Exception
        End Try

    End Sub

    ''' <summary>
    ''' GetAsyncKeyState returns a 16-bit state, and CBool is True for any nonzero value. That
    ''' includes the low bit Windows sets when the key was pressed since the last query, so the
    ''' result is not limited to Enter being held down now.
    ''' </summary>
    Public Function IsEnterPressed() As Boolean

        Return CBool(GetAsyncKeyState(Keys.Enter))

    End Function
    ''' <summary>
    ''' Win32 declaration. Keys values equal virtual-key codes, so Keys.Enter can be passed
    ''' directly.
    ''' </summary>
    Public Declare Function GetAsyncKeyState Lib "user32.dll" (ByVal vKey As Keys) As Int16

    ''' <summary>
    ''' Hides and releases the status, setup, help, no-tags and tag pane windows, so each later show
    ''' creates a new form. frmQboSetupWindow and frmNoTagsInCellA1end keep their references.
    ''' </summary>
    Public Sub ALLClose()

        If Not IsNothing(frmStatus) Then
            frmStatus.Hide()
            frmStatus.Dispose()
            frmStatus = Nothing
        End If
        If Not IsNothing(frmSetupWindow) Then
            If Not IsNothing(frmSetupWindow) Then frmSetupWindow.Hide()
            frmSetupWindow = Nothing
        End If
        If Not IsNothing(frmHelpWindow) Then
            frmHelpWindow.Hide()
            frmHelpWindow = Nothing
        End If

        ' After this branch the field is Nothing, and showfrmNoTagsInCellA1 recreates the form on
        ' its next call.
        If frmNoTagsInCellA1IsShowen = True Then
            frmNoTagsInCellA1IsShowen = False
            If Not IsNothing(frmNoTagsInCellA1) Then frmNoTagsInCellA1.Hide()
            frmNoTagsInCellA1 = Nothing
        End If

        If Not IsNothing(taskPane) Then
            taskPane.Hide()
            taskPane = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Hides windows without releasing them. Status and help are always hidden; setup and the
    ''' no-tags window are hidden only when AtStartOfProcesss is True. On Error Resume Next sends
    ''' any failing Hide on to the next statement.
    ''' </summary>
    Public Sub AllHide(AtStartOfProcesss As Boolean)

        On Error Resume Next


        If Not IsNothing(frmStatus) Then
            frmStatus.Hide()
        End If

        If Not IsNothing(frmHelpWindow) Then
            frmHelpWindow.Hide()
        End If


        If AtStartOfProcesss = True Then

            If Not IsNothing(frmSetupWindow) Then
                frmSetupWindow.Hide()
            End If
            If frmNoTagsInCellA1IsShowen = True Then
                frmNoTagsInCellA1.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' True when ImportType has been added to the shared list through a ticked "don't show again"
    ''' box; the code must equal the one that was added.
    ''' </summary>
    Public Function frmSummaryDisplayIsDonShowAgain(ImportType As Object) As Boolean

        Return Globals.dontShowAgainList.Contains(ImportType)

    End Function

    ''' <summary>
    ''' Removes the code if it is present, so that summary appears again. No return value is
    ''' assigned, so callers always get False.
    ''' </summary>
    Public Function frmSummaryDisplayRemoveDontShowAgain(ImportType As Object) As Boolean

        If Globals.dontShowAgainList.Contains(ImportType) Then
            Globals.dontShowAgainList.Remove(ImportType)
        End If
    End Function

    ''' <summary>
    ''' Shows an HTML summary in a modal frmSummary and returns the form's RetOK string, such as
    ''' "OK" or "CANCELAll". The form is configured before the don't-show-again test, so a listed
    ''' ImportType still builds a form but returns "OK" before it is displayed.
    ''' </summary>
    Public Function frmSummaryDisplay(ImportType As String, DisplayOKButton As Boolean, Title As String, SummaryText As String, options As SummaryDisplayOptionsClass) As String

        Dim frm = New frmSummary
        frmSummaryDisplay = False

        With frm
            .Text = Title
            ' The style prefix from settings is placed before every summary, so all summaries
            ' share the same HTML styling.
            .WebBrowser1.DocumentText = Globals.settings.htmlStyle & SummaryText
            ' With DisplayOKButton the dialog gets a plain OK button and no tick box; otherwise
            ' the button text and the tick box visibility come from options.
            If DisplayOKButton Then
                .Button1.Text = "OK"
                .InpDontShowAgain.Visible = False
            Else
                .Button1.Text = options.ProceedButtonText
                .InpDontShowAgain.Visible = options.InpDontShowAgain
            End If
            ' Any error text disables the proceed button and appears in Label2; when the error
            ' text is empty, Label2 is hidden instead.
            If options.ErrorText <> "" Then
                .Button1.Enabled = False
            Else
                .Button1.Enabled = True
            End If

            If options.ErrorText <> "" Then
                .Label2.Text = options.ErrorText
            Else
                .Label2.Visible = False
            End If

            If options.HideCancelALLBut Then
                .Button3.Visible = False
            End If

            ' HideCancelALLBut switches to the single-Button4 layout, hiding Cancel All, Button1
            ' and Button2.
            If options.HideCancelALLBut Then
                .Button1.Visible = False
                .Button2.Visible = False
                .Button4.Visible = True
            End If

            If ImportType <> "" Then
                If Globals.dontShowAgainList.Contains(ImportType) Then
                    frmSummaryDisplay = "OK"
                    .Dispose()
                    Exit Function
                End If
            End If
            ' The VAT gross adjuster appears only for a positive amount with no error. The form
            ' receives the amount, the same value as its original, and a limit of 0.03, and then
            ' updateGrossAmnountForAdjustmentTxt draws the label.
            If options.grossAmnountForAdjustment > 0 And options.ErrorText = "" Then
                .LabelGross.Visible = True
                .ButtonMinus.Visible = True
                .ButtonPlus.Visible = True
                .grossAmnountForAdjustmentTxt = "Adjust VAT Gross:"
                .grossAmnountForAdjustment = options.grossAmnountForAdjustment
                .grossAmnountForAdjustmentOriginalValue = options.grossAmnountForAdjustment
                .grossAmnountForAdjustmentLimit = 0.03
                .updateGrossAmnountForAdjustmentTxt()
            Else
                .LabelGross.Visible = False
                .ButtonMinus.Visible = False
                .ButtonPlus.Visible = False
            End If

            ' Blocks until the dialog closes. Afterwards the adjusted gross is copied back into
            ' options, which is how the caller receives the value chosen with the plus and minus
            ' buttons.
            .ShowDialog()
            If options.grossAmnountForAdjustment > 0 And options.ErrorText = "" Then
                options.grossAmnountForAdjustment = .grossAmnountForAdjustment
            End If

            ' A ticked box registers ImportType, so the next call with that code returns "OK"
            ' without showing; frmSummaryDisplayRemoveDontShowAgain reverses this.
            If ImportType <> "" Then
                If .InpDontShowAgain.Checked Then
                    Globals.dontShowAgainList.Add(ImportType)
                End If
            End If
            ' Only the exact string "CANCELAll" sets cancelAll.
            If .RetOK = "CANCELAll" Then
                cancelAll = True
            End If

            frmSummaryDisplay = .RetOK

        End With
        frm.Dispose()

    End Function

    ''' <summary>
    ''' Options passed into frmSummaryDisplay. The defaults give a "Post Transaction" button, a
    ''' visible tick box, no error text and no gross adjuster.
    ''' </summary>
    Public Class SummaryDisplayOptionsClass
        Public ErrorText As String = ""
        Public HideCancelALLBut As Boolean = False
        Public hideCancelAndAgainTick As Boolean = False
        Public ProceedButtonText As String = "Post Transaction"
        Public InpDontShowAgain As Boolean = True
        Public grossAmnountForAdjustment As Double = 0
    End Class

    ''' <summary>
    ''' Settings object that the caller fills in before calling showModal. showModal maps
    ''' frmSummary's string result to windowReturnType, and grossAmnountForAdjustment is also
    ''' written back after the dialog closes.
    ''' </summary>
    Public Class SummaryDisplayWindow

        Public Title As String = ""
        Public HTMLText As String = ""
        Public ErrorTextAtBottom As String = ""
        Public ProceedButtonText As String = "Post Transaction"
        Public DontShowAgainCode As String = ""
        Public OKButtonText = "OK"
        Public CancelButtonText = "Cancel"
        Public CancelAllButtonText = "CancelAll"
        Public showReviewBut As Boolean = False
        Public showCancelALLBut As Boolean = False
        Public showDontShowAgainTick As Boolean = False
        Public showButtonType As windowButtonType = windowButtonType.Ok
        Public ReturnDontShowAgain As Boolean = True
        Public grossAmnountForAdjustment As Double = 0

        Public Enum windowButtonType
            OkAndCancel
            Ok
        End Enum

        Public Enum windowReturnType
            OK
            Cancel
            CancelAll
        End Enum

        ''' <summary>
        ''' Checks the don't-show-again list before creating any form, so a listed code returns OK
        ''' with no window. Otherwise the result defaults to OK and is replaced after the dialog by
        ''' mapping RetOK: "OK" becomes OK, "CANCELAll" becomes CancelAll, and any other string
        ''' becomes Cancel.
        ''' </summary>
        Public Function showModal() As windowReturnType
            If DontShowAgainCode <> "" Then
                If Globals.dontShowAgainList.Contains(DontShowAgainCode) Then
                    showModal = windowReturnType.OK
                    Exit Function
                End If
            End If

            Dim frm = New frmSummary
            showModal = windowReturnType.OK
            With frm
                .Text = Title
                .WebBrowser1.DocumentText = Globals.settings.htmlStyle & HTMLText
                ' Button1 and Button4 both get the OK text because showButtonType makes only one
                ' of them visible: Ok shows Button4 alone, and OkAndCancel shows Button1 and
                ' Button2.
                .Button1.Text = OKButtonText
                .Button4.Text = OKButtonText
                .Button2.Text = CancelButtonText
                .Button3.Text = CancelAllButtonText
                Select Case showButtonType
                    Case windowButtonType.Ok
                        .Button1.Visible = False
                        .Button2.Visible = False
                        .Button4.Visible = True
                    Case windowButtonType.OkAndCancel
                        .Button1.Visible = True
                        .Button2.Visible = True
                        .Button4.Visible = False
                End Select
                .InpDontShowAgain.Visible = showDontShowAgainTick
                .Button3.Visible = showCancelALLBut
                .Label2.Text = ErrorTextAtBottom
                ' A non-empty error message disables both OK buttons, whichever one is visible.
                If ErrorTextAtBottom <> "" Then
                    .Button1.Enabled = False
                    .Button4.Enabled = False
                Else
                    .Button1.Enabled = True
                    .Button4.Enabled = True
                End If
                'gross
                If grossAmnountForAdjustment > 0 And ErrorTextAtBottom = "" Then
                    .LabelGross.Visible = True
                    .ButtonMinus.Visible = True
                    .ButtonPlus.Visible = True
                    .grossAmnountForAdjustmentTxt = "Adjust VAT Gross:"
                    .grossAmnountForAdjustment = grossAmnountForAdjustment
                    .grossAmnountForAdjustmentOriginalValue = grossAmnountForAdjustment
                    .grossAmnountForAdjustmentLimit = 0.03
                    .updateGrossAmnountForAdjustmentTxt()
                Else
                    .LabelGross.Visible = False
                    .ButtonMinus.Visible = False
                    .ButtonPlus.Visible = False
                End If
                ' The review button is placed at Button3's location with a fixed size of 122 by
                ' 24.
                If showReviewBut = True Then
                    .ButtonReview.Visible = True
                    .ButtonReview.Location = .Button3.Location
                    .ButtonReview.Width = 122
                    .ButtonReview.Height = 24
                    .ButtonReview.Text = "Leave a Review"
                End If
                .ShowDialog()
                ' Copies the user's adjusted gross back into this object, where the caller reads
                ' it once showModal returns.
                If grossAmnountForAdjustment > 0 And ErrorTextAtBottom = "" Then
                    grossAmnountForAdjustment = .grossAmnountForAdjustment
                End If
                If DontShowAgainCode <> "" Then
                    If .InpDontShowAgain.Checked Then
                        Globals.dontShowAgainList.Add(DontShowAgainCode)
                    End If
                End If

                Select Case .RetOK
                    Case "OK"
                        showModal = windowReturnType.OK
                    Case "CANCELAll"
                        showModal = windowReturnType.CancelAll
                    Case Else
                        showModal = windowReturnType.Cancel
                End Select


            End With
            frm.Dispose()

        End Function

    End Class

    ''' <summary>
    ''' Passes the local working directory and the "/fromPT" argument to the upgrade manager's
    ''' OpenUpgradeManager.
    ''' </summary>
    Public Sub CheckForUpdates()

        Dim upgradeManager As New GardetiaUpgradeManager

        upgradeManager.OpenUpgradeManager(Globals.settings.LocalWokingDirectory, "/fromPT")

    End Sub

    ''' <summary>
    ''' Creates frmNoTagsInCellA1end when missing or disposed and shows it modelessly; a call made
    ''' while it is visible does nothing. It sets the same shown flag that ALLClose and AllHide use
    ''' for frmNoTagsInCellA1.
    ''' </summary>
    Public Sub frmNoTagsInCellA1endShow()

        If IsNothing(frmNoTagsInCellA1end) OrElse frmNoTagsInCellA1end.IsDisposed Then
            frmNoTagsInCellA1end = New frmNoTagsInCellA1end()
        End If

        If frmNoTagsInCellA1end.Visible = True Then
            Exit Sub
        End If

        With frmNoTagsInCellA1end
            .Show()
        End With
        frmNoTagsInCellA1IsShowen = True
    End Sub
    ''' <summary>
    ''' Modal template chooser. If the user picks a code, ret_A1Code is non-empty and a new sheet is
    ''' created from it. Globals.SetInhibitEvent(False) runs afterwards whatever the user chose.
    ''' </summary>
    Public Sub showfrmNoTagsInCellA1()

        If IsNothing(frmNoTagsInCellA1) Then
            frmNoTagsInCellA1 = New frmNoTagsInCellA1()
        End If

        ' Skipping a form that is already visible avoids calling ShowDialog on a shown form, which
        ' Windows Forms rejects with an exception.
        If frmNoTagsInCellA1.Visible = True Then
            Exit Sub
        End If

        With frmNoTagsInCellA1
            .StartPosition = FormStartPosition.CenterParent
            .Text = "Select new template type or Example"
            .populateWithData("")
            .ShowDialog()

            If .ret_A1Code <> "" Then
                Globals.renbeRio.createNewSheet(.ret_A1Code)
            End If

        End With
        frmNoTagsInCellA1IsShowen = True
        Globals.SetInhibitEvent(False)

    End Sub

    ''' <summary>
    ''' Forwards a selection change to frmSetupWindow only. Exceptions are swallowed, as in the tag
    ''' pane version.
    ''' </summary>
    Public Sub frmSetupRefreshMeWhenCellChanges(selection As Excel.Range)

        Try
            If Not IsNothing(frmSetupWindow) Then
                frmSetupWindow.RefreshMeWhenCellChanges(selection)
            End If
        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds a fresh, unshown setup form for the current accounts app and populates it: "QBO" gets
    ''' frmQboSetupWindow, and any other ID gets frmXeroSetupWindow. The field is cleared first, so
    ''' the IsNothing test always passes and a new form replaces any existing one.
    ''' </summary>
    Public Sub SetupWindowCreateNew()
        Dim APPID = Globals.settings.AccountsAppID

        Select Case APPID
            Case "QBO"
                frmQboSetupWindow = Nothing
                If IsNothing(frmQboSetupWindow) Then
                    frmQboSetupWindow = New frmQboSetupWindow
                End If
                With frmQboSetupWindow
                    .populateWithData()
                End With
            Case Else
                frmSetupWindow = Nothing
                If IsNothing(frmSetupWindow) Then
                    frmSetupWindow = New frmXeroSetupWindow
                End If
                With frmSetupWindow
                    .populateWithData()
                End With
        End Select

    End Sub


    ''' <summary>
    ''' Loads the template structure if needed, then chooses a setup form by the override app ID:
    ''' "50" and "0" use frmXeroSetupWindow, "QBO" uses frmQboSetupWindow, and any other value shows
    ''' nothing. Each branch returns early if its form is visible; otherwise it replaces the form,
    ''' positions it, populates it and shows it.
    ''' </summary>
    Public Sub showSetupWindow(ShowAsDialogue As Boolean)

        Globals.templateStructControl.LoadStructure(zStructureControl.loadTypes.loadStructureIfNeeedBe)
        Dim APPID = Globals.settings.overideAccountsAppID


        If APPID = "50" Then
            If Not IsNothing(frmSetupWindow) Then
                If frmSetupWindow.Visible Then Exit Sub
                frmSetupWindow.Dispose()
            End If

            frmSetupWindow = Nothing
            If IsNothing(frmSetupWindow) Then
                frmSetupWindow = New frmXeroSetupWindow
            End If
            If frmSetupWindow.Visible Then Exit Sub

            Dim xpos As Long
            Dim ypos As Long
            Dim height As Long
            Dim width As Long

            ' Fills the four variables by reference; the placement below uses the values as they
            ' are returned into height and width.
            Globals.excelHelper.ExcelGetPosAndSize(xpos, ypos, height, width)
            Debug.Print("x=" & xpos & " y=" & ypos & " h=" & height & " w=" & width)

            With frmSetupWindow
                .StartPosition = FormStartPosition.Manual
                Dim x As Long
                Dim y As Long

                ' The left edge is Excel's x plus half of width. The top centres the form on half
                ' of height but is never above 150. For example, ypos 0, height 400 and a form 500
                ' high give y = 200 - 250 = -50, which is raised to 150.
                x = xpos + ((width / 2))
                y = ypos + (height / 2) - (.Height / 2)
                .Left = x
                If y < 150 Then
                    y = 150
                End If
                .Top = y
                Debug.Print("x=" & x & " y=" & y)

                .Text = "System Setup : " & Globals.ApplicationName

                .populateWithData()
                ' As a dialog, Button2 is disabled and the call blocks until the form closes;
                ' otherwise the form shows modelessly and the call returns at once.
                If ShowAsDialogue Then
                    .Button2.Enabled = False
                    .ShowDialog()
                Else
                    .Show()
                End If

            End With
        ElseIf APPID = "0" Then
            ' Same steps as the "50" branch, for ID "0".
            If Not IsNothing(frmSetupWindow) Then
                If frmSetupWindow.Visible Then Exit Sub
                frmSetupWindow.Dispose()
            End If

            frmSetupWindow = Nothing
            If IsNothing(frmSetupWindow) Then
                frmSetupWindow = New frmXeroSetupWindow
            End If
            If frmSetupWindow.Visible Then Exit Sub

            Dim xpos As Long
            Dim ypos As Long
            Dim height As Long
            Dim width As Long

            Globals.excelHelper.ExcelGetPosAndSize(xpos, ypos, height, width)
            Debug.Print("x=" & xpos & " y=" & ypos & " h=" & height & " w=" & width)

            With frmSetupWindow
                .StartPosition = FormStartPosition.Manual
                Dim x As Long
                Dim y As Long

                x = xpos + ((width / 2))
                y = ypos + (height / 2) - (.Height / 2)
                .Left = x
                If y < 150 Then
                    y = 150
                End If
                .Top = y
                Debug.Print("x=" & x & " y=" & y)

                .Text = "System Setup : " & Globals.ApplicationName

                .populateWithData()
                If ShowAsDialogue Then
                    .Button2.Enabled = False
                    .ShowDialog()
                Else
                    .Show()
                End If

            End With
        ElseIf APPID = "QBO" Then
            ' Same steps as the "50" branch, using the QBO setup form.
            If Not IsNothing(frmQboSetupWindow) Then
                If frmQboSetupWindow.Visible Then Exit Sub
                frmQboSetupWindow.Dispose()
            End If

            frmQboSetupWindow = Nothing
            If IsNothing(frmQboSetupWindow) Then
                frmQboSetupWindow = New frmQboSetupWindow
            End If
            If frmQboSetupWindow.Visible Then Exit Sub

            Dim xpos As Long
            Dim ypos As Long
            Dim height As Long
            Dim width As Long

            Globals.excelHelper.ExcelGetPosAndSize(xpos, ypos, height, width)
            Debug.Print("x=" & xpos & " y=" & ypos & " h=" & height & " w=" & width)

            With frmQboSetupWindow
                .StartPosition = FormStartPosition.Manual
                Dim x As Long
                Dim y As Long

                x = xpos + ((width / 2))
                y = ypos + (height / 2) - (.Height / 2)
                .Left = x
                If y < 150 Then
                    y = 150
                End If
                .Top = y
                Debug.Print("x=" & x & " y=" & y)

                .Text = "System Setup : " & Globals.ApplicationName

                .populateWithData()
                If ShowAsDialogue Then
                    .Button2.Enabled = False
                    .ShowDialog()
                Else
                    .Show()
                End If

            End With

        End If
    End Sub


    ''' <summary>
    ''' The help window, titled Examples, is reused across calls. Each open clears the search box,
    ''' repopulates the list, starts Timer1 and blocks as a modal dialog. The Visible check prevents
    ''' calling ShowDialog on a form that is already shown.
    ''' </summary>
    Public Sub showHelpWindow()

        If IsNothing(frmHelpWindow) Then
            frmHelpWindow = New frmHelp
        End If

        If frmHelpWindow.Visible Then
            Exit Sub
        End If

        With frmHelpWindow
            .Text = "Examples "
            .inpSearch.Text = ""
            .populateWithData()
            .Timer1.Enabled = True
            .ShowDialog()
        End With

    End Sub
    ''' <summary>
    ''' Hides the status window without releasing it, so frmStatusTempShowAgain can bring the same
    ''' form back; does nothing when no status window exists.
    ''' </summary>
    Public Sub frmStatusTempHide()
        If Not IsNothing(frmStatus) Then
            frmStatus.Hide()
        End If
    End Sub

    Public Sub frmStatusTempShowAgain()
        If Not IsNothing(frmStatus) Then
            frmStatus.Show()
        End If
    End Sub


    ''' <summary>
    ''' Joins the caption and both labels into one string ending in a pipe. For example, caption
    ''' "Posting" with labels "Row 5" and "" gives "Posting|Row 5||". Returns an empty string when
    ''' no status window exists.
    ''' </summary>
    Public Function frmStatusGetTxt() As String
        If Not IsNothing(frmStatus) Then
            frmStatusGetTxt = frmStatus.Text & "|" & frmStatus.txtLable1.Text & "|" & frmStatus.txtLable2.Text & "|"
        Else
            frmStatusGetTxt = ""
        End If
    End Function

    ''' <summary>
    ''' Starts a status run: clears cancelAll, creates the form if needed, and places it 100 pixels
    ''' right of and below Excel's top-left corner. It also resets StopFlg, so an earlier Stop press
    ''' does not carry over into this run.
    ''' </summary>
    Public Sub frmStatusShow(Caption As String, Optional t1 As String = "", Optional t2 As String = "")
        cancelAll = False
        If IsNothing(frmStatus) Then
            frmStatus = New frmStatus
        End If

        Dim xpos As Long
        Dim ypos As Long
        Dim height As Long
        Dim width As Long

        Globals.excelHelper.ExcelGetPosAndSize(xpos, ypos, width, height)


        With frmStatus
            .Top = ypos + 100
            .Left = xpos + 100
            .Text = Caption
            .StopFlg = False
            .txtLable1.Text = t1
            .txtLable2.Text = t2
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' Releases the status form, so the next frmStatusShow creates a new one; On Error Resume Next
    ''' ignores a failing Hide.
    ''' </summary>
    Public Sub frmStatusClose()
        On Error Resume Next


        If Not IsNothing(frmStatus) Then
            frmStatus.Hide()
            frmStatus.Dispose()
        End If
        frmStatus = Nothing

    End Sub

    ''' <summary>
    ''' Only non-empty texts replace the labels, so passing "" keeps the current line. Refresh
    ''' repaints immediately, without waiting for the message loop. frmStatusShow must have run
    ''' first, because frmStatus is used here directly. Every update also calls
    ''' Globals.templateStructControl.oneMinTock.
    ''' </summary>
    Public Sub frmStatusUpdate(t1 As String, Optional t2 As String = "")
        With frmStatus
            If t1 <> "" Then
                .txtLable1.Text = t1
            End If

            If t2 <> "" Then
                .txtLable2.Text = t2
            End If

            .Refresh()
        End With
        Globals.templateStructControl.oneMinTock()
    End Sub

    ''' <summary>
    ''' DoEvents processes queued UI messages before StopFlg is read, so a Stop press handled on the
    ''' UI thread can set the flag in time. Returns False when no status window exists.
    ''' </summary>
    Public Function frmStatusIsStop() As Boolean
        Dim ret As Boolean
        ret = False
        System.Windows.Forms.Application.DoEvents()
        If Not IsNothing(frmStatus) Then
            ret = frmStatus.StopFlg
        End If
        frmStatusIsStop = ret

    End Function
    ''' <summary>
    ''' Sets the flag that frmStatusIsStop reports; has no effect when no status window exists.
    ''' </summary>
    Public Sub frmStatusPRESS_STOP()

        If Not IsNothing(frmStatus) Then
            frmStatus.StopFlg = True
        End If

    End Sub
    ''' <summary>
    ''' Asks how to extract data using a modal frmExtractQuestion. The filter tick, the resize tick
    ''' and the criteria text come back through the ByRef arguments. ExtraCriteria goes in as the
    ''' form's criteria type and comes back as the criteria the user entered. The return value is
    ''' the form's retOK string, which is compared with "#CANCEL".
    ''' </summary>
    Public Function ExtractAskAddData(ByRef AndFilterUsingCodes As Boolean, ByRef CheckResizeCols As Boolean, ByRef ExtraCriteria As String) As String

        Dim frmEQ = New frmExtractQuestion
        ExtractAskAddData = False

        Dim xpos As Long
        Dim ypos As Long
        Dim height As Long
        Dim width As Long

        Globals.excelHelper.ExcelGetPosAndSize(xpos, ypos, width, height)

        With frmEQ
            .Label1.Text = Globals.templateStructure.filterDefinitions.GetWhereText
            .Text = "Extract Data : " & Globals.renbeRio.getCurrentCompanyName & " (Changed in [Setup] window)"

            ' Static, so it remembers the A1 cell of the last extract that was not cancelled.
            ' Button2 is enabled only when the current A1 cell matches it, which means Button2
            ' starts disabled on the first call.
            Static LastCell As String = ""
            If LastCell <> Globals.templateStructControl.GetCurrentAlCell Then
                .Button2.Enabled = False
            Else
                .Button2.Enabled = True
            End If


            ' The previous-codes tick box appears only when the template offers previous codes and
            ' its filter has a primary key. When it is hidden, its Checked state is still
            ' returned.
            If (Globals.templateStructure.TemplateType_ExtractOfferPrevCodes = True) And _
                    (Globals.templateStructure.filterDefinitions.PrimaryKeyDoesExist = True) Then
                .CheckBoxSort.Visible = True
                .CheckBoxSort.Text = "Filter using previous " & Globals.templateStructure.LastExtractTable & " codes"
            Else
                .CheckBoxSort.Visible = False
            End If

            .ExtraCriteria = ""
            .ExtraCriteriaType = ExtraCriteria
            .ShowDialog()
            ExtraCriteria = .ExtraCriteria

            ExtractAskAddData = .retOK
            AndFilterUsingCodes = .CheckBoxSort.Checked
            CheckResizeCols = .CheckResizeCols.Checked
            If .retOK <> "#CANCEL" Then
                LastCell = Globals.templateStructControl.GetCurrentAlCell
            End If


        End With

    End Function

    Public Sub showFindWindow()
    End Sub

    ''' <summary>
    ''' Passes an OpenExample command with the file name, the sheet name and two empty trailing
    ''' arguments to Globals.message.sendCommand.
    ''' </summary>
    Public Sub OpenExample(openFilename As String, SheetName As String)

        Globals.message.sendCommand("OpenExample", openFilename, SheetName, "", "")

    End Sub

    ''' <summary>
    ''' Looks up an example's file name by ID in AExamples.xml under the local tags directory. It
    ''' checks the file in the network examples directory, then passes only the bare name to the
    ''' string overload. IDs go through Val, so a non-numeric ID counts as 0. If several nodes
    ''' match, the last one with a non-empty Filename wins. With no match the path ends in a
    ''' backslash and the "Cannot find" message appears. doc.Load sits outside the Try, so an
    ''' unreadable XML file raises to the caller.
    ''' </summary>
    Public Sub OpenExample(ID As Long)

        Dim Filename As String = ""
        Dim PathAndFilename As String
        Dim XMLfilePath As String = Globals.settings.LocalTagsDirectory & "\" & "AExamples.xml"
        Dim XMLnameOfCollection As String = "zzzExportExamples"
        Dim tSize As Long = 0

        Dim doc As New XmlDocument()
        doc.Load(XMLfilePath)
        Dim nodes As XmlNodeList = doc.DocumentElement.SelectNodes("/dataroot/" & XMLnameOfCollection)
        Dim Level As String = ""
        Dim Name As String = ""
        Dim Tag As String = ""

        For Each node As XmlNode In nodes
            Dim ExistingNo As Long = Val(node.SelectSingleNode("ID").InnerText)
            If ExistingNo = ID Then
                Dim old = node.SelectSingleNode("Filename").InnerText
                If old <> "" Then
                    Filename = old
                End If
            End If

        Next

        PathAndFilename = Globals.settings.NetWorkDirectory_Examples & "\" & Filename

        Try
            If My.Computer.FileSystem.FileExists(PathAndFilename) Then
                OpenExample(Filename, "")
            Else
                MsgBox("Cannot find " & PathAndFilename & " to open", vbCritical, Globals.ApplicationName)
            End If

        Catch ex As Exception
            MsgBox("Cannot open " & PathAndFilename & " in Excel", vbCritical, Globals.ApplicationName)
        End Try


    End Sub

    ''' <summary>
    ''' This method and the ones after it forward to the add-in module, so SetHandleToAddinModule
    ''' must have been called before any of them.
    ''' </summary>
    Public Sub SetIsWELNENEXsheet()
        addinModule.IsWELNENEXsheet = True
    End Sub

    Public Sub ShowHideSetupButton()
        addinModule.ShowHideSetupButton()
    End Sub
    Public Sub ActivateWelneNexTab()
        addinModule.ActivateWelneNexTab()
    End Sub

    Public Sub showFileFindButton(state As Object)
        addinModule.showFileFindButton(state)
    End Sub
    Public Sub showFileImportButton(state As Object)
        addinModule.showFileImportButton(state)
    End Sub

    Public Sub CommandWelneNexaction()

        addinModule.ButtonImport()

    End Sub

    Public Sub SetHandleToAddinModule(_addinModule As AddinModule)
        addinModule = _addinModule
    End Sub

    ''' <summary>
    ''' Opens the help URL whose TagTxt exactly equals Tag, reading AHelpInSettings.xml from the
    ''' local tags directory. The first URL that opens ends the loop. If opening throws, the error
    ''' is swallowed and later nodes with the same tag are tried. When nothing matches, the method
    ''' does nothing.
    ''' </summary>
    Public Sub DoHelpInSettings(Tag As String)


        Dim XMLfilePath As String = Globals.settings.LocalTagsDirectory & "\" & "AHelpInSettings.xml"
        Dim XMLnameOfCollection As String = "zzzHelpInSettings"
        Dim tSize As Long = 0

        Dim doc As New XmlDocument()
        doc.Load(XMLfilePath)
        Dim nodes As XmlNodeList = doc.DocumentElement.SelectNodes("/dataroot/" & XMLnameOfCollection)
        Dim Level As String = ""
        Dim Name As String = ""
        Dim RecTag As String = ""

        For Each node As XmlNode In nodes
            RecTag = node.SelectSingleNode("TagTxt").InnerText
            If RecTag = Tag Then
                Try
                    Globals.Tools.Internet.OpenURLInBrowser(node.SelectSingleNode("URLtxt").InnerText)
                    Exit For
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

End Class
