''' <summary>
''' Fills a combo box with three fixed import-mode choices and selects one from a stored code, then
''' sets a label's help text from the first character of the chosen entry.
''' </summary>
Public Class zfileImportMode
    ''' <summary>
    ''' Each option text begins with its mode digit, which SetOptionLabel reads back as the code.
    ''' </summary>
    Private Const opt0 As String = "0 Single file at a time"
    Private Const opt1 As String = "1 All files in dir. in Name order + Archive to Move dir."
    Private Const opt2 As String = "2 All files In dir. In Date order + Archive to Move dir."



    Public Sub loadAndSetOption(ByVal l As ComboBox, ByVal t As String)
        l.Items.Clear()
        l.Items.Add(opt0)
        l.Items.Add(opt1)
        l.Items.Add(opt2)
        ' Any code other than "1" or "2", including an empty string, selects the single-file
        ' option.
        Select Case t
            Case "1"
                l.Text = opt1
            Case "2"
                l.Text = opt2
            Case Else
                l.Text = opt0
        End Select
    End Sub
    Public Sub SetOptionLabel(ByVal l As ComboBox, label As Label)
        Select Case l.Text.Substring(0, 1)
            Case "1"
                label.Text = "Import all files matching file criteria.  Last column has file name appended, And move to Move Directory after import to sheet."
            Case "2"
                label.Text = "Import all files matching file criteria.  Last column has file name appended, And move to Move Directory after import to sheet."
            ' Every other first character, including "0", gets the single-file move text.
            Case Else
                label.Text = "If the Tag THImportFullName Is In the header Of template, Then WelneNex will move this file To the following directory On successful import."

        End Select
    End Sub
End Class
