Imports System.Windows.Forms
Imports GenericParsing

Partial Public Class frmXeroSetupWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies every option between the window's controls and storage in one direction: a nonzero
    ''' _SaveFlg writes controls out, zero reads them in. The map helpers below take their direction
    ''' from the shared SaveFlg field and read FirstTime and RightMostCol from it too, so all three
    ''' are reset here before any helper runs. Events are inhibited at the start and are switched
    ''' back on only after a save, even one that fails.
    ''' </summary>
    Public Sub SaveLoadSettings(_SaveFlg As Integer)
        setLastPos("SaveLoadSettings : save " & _SaveFlg, "")
        Dim ColNo As Long
        Dim mode As zfileImport
        Dim Index As Long
        Dim taxMode As String
        Dim contactUpdateMode As String
        Dim modeNo As String

        Try
            SetInhibitEvent(True)
            FirstTime = False
            ' SaveFlg has to be set before the first map helper call, because each helper branches
            ' on it rather than on a parameter.
            SaveFlg = (_SaveFlg <> 0)
            ColNo = 0
            RightMostCol = 0

            If SaveFlg Then
                templateStructControl.SetSettingsHasChanged()
            Else
                ' On load, the A6 marker is read first. Any value other than "X" means the
                ' workbook has no saved options yet. FirstTime then makes every later mapSetting,
                ' mapA1Setting and mapCheckedList call fill in its default instead of reading
                ' storage, and SetDefaults seeds the A1 settings.
                mapSetting("A6", "Defaults Set", "", txtA6.Text, zSheetSettings.dataType.Text, Me.TabGeneral)
                If txtA6.Text <> "X" Then
                    FirstTime = True
                    txtA6.Text = "X"
                    a1SheetSettings.SetDefaults()
                End If
                ' ReRead runs after the possible SetDefaults, so the cursor paths shown come from
                ' the refreshed A1 settings.
                a1SheetSettings.ReRead()
                txtA66.Text = a1SheetSettings.HeaderCursorPath
                txtA67.Text = a1SheetSettings.LineCursorPath
            End If
            mapSetting("A1", "CompanyName", "", txtA1.Text, zSheetSettings.dataType.Text, Me.TabGeneral)
            ' NEW
            mapSetting("A13", "CompanyPATH", "", txtA13.Text, zSheetSettings.dataType.Text, Me.TabGeneral)
            mapSetting("A14", "CompanyCode", "", txtA14.Text, zSheetSettings.dataType.Text, Me.TabGeneral)
            SetCompanyConnectionsTxtState()

            mapSetting("A4", "MultiPost Comp list", "", txtA4.Text, zSheetSettings.dataType.Text, Me.TabMultiPost)
            mapSetting("A5", "MultiPost Post List", "", txtA5.Text, zSheetSettings.dataType.Text, Me.TabMultiPost)

            If SaveFlg Then
                ' Tax type is kept as A1 setting 63. An empty stored value loads as "Exclusive"
                ' before its description text is updated.
                a1SheetSettings.SetSettingA1(63, ComboBoxTaxType.Text, zA1SheetSettings.a1DataTypes.a1String, False)
            Else
                ComboBoxTaxType.Text = a1SheetSettings.GetSettingA1(63, zA1SheetSettings.a1DataTypes.a1String, False)
                If ComboBoxTaxType.Text = "" Then ComboBoxTaxType.Text = "Exclusive"
                setTaxTypeText()
            End If
            If SaveFlg Then
                taxMode = ComboBoxTaxType.Text
                a1SheetSettings.SetSettingA1(64, ComboBoxContactUpdate.Text, zA1SheetSettings.a1DataTypes.a1String, False)
            Else
                ' Contact update mode is A1 setting 64. An empty stored value loads as "Read
                ' Only".
                ComboBoxContactUpdate.Text = a1SheetSettings.GetSettingA1(64, zA1SheetSettings.a1DataTypes.a1String, False)
                If ComboBoxContactUpdate.Text = "" Then ComboBoxContactUpdate.Text = "Read Only"
                setContactUpdateModeText()
            End If
            ' The "2-Search by Name match" default passed here only applies on a first-time load,
            ' so the empty check below also covers workbooks where A7 was saved blank.
            mapSetting("A7", "Contact Search", "2-Search by Name match", ComboContactSearch.Text, zSheetSettings.dataType.Text, Me.TabInCellOptions)
            If Not SaveFlg Then
                If ComboContactSearch.Text = "" Then ComboContactSearch.Text = "2-Search by Name match"
                setContactSearchText()
            End If


            If SaveFlg Then
                contactUpdateMode = ComboBoxTaxType.Text
                a1SheetSettings.SetSettingA1(25, CheckBoxClearTrans.Checked, zA1SheetSettings.a1DataTypes.a1boolean, False)
            Else
                ' On load the stored boolean setting 25 is assigned straight to the checkbox.
                CheckBoxClearTrans.Checked = a1SheetSettings.GetSettingA1(25, zA1SheetSettings.a1DataTypes.a1boolean, False)
            End If
            ' On load each checked list is cleared because the helpers add one item per call. On
            ' save the lists are not cleared, because the helpers read check state by position.
            ' Load and save must therefore make the same calls in the same order, with Index reset
            ' to 0 for each list.
            If Not SaveFlg Then CheckedListBoxHeaderOptions.Items.Clear()
            Index = 0
            ' The same switchTabVisible test guards both directions, so the header list only holds
            ' this item when it was also shown on load.
            If switchTabVisible = switchTab.otherTrans Or switchTabVisible = switchTab.none Then
                mapA1CheckedList(35, "Turn off all Cell Lookups", CheckedListBoxHeaderOptions, Index)
            End If

            If Not SaveFlg Then CheckedListBoxLineOptions.Items.Clear()
            Index = 0
            ' Positions follow call order. Setting 4 is item 0, setting 7 is item 1, and so on,
            ' ending with setting 6 at item 6, regardless of ID order.
            mapA1CheckedList(4, "Read Product description from spreadsheet", CheckedListBoxLineOptions, Index)
                mapA1CheckedList(7, "Qty : Ignore 0 qty Transactions", CheckedListBoxLineOptions, Index)
                mapA1CheckedList(8, "Enforce Tracking entry 1", CheckedListBoxLineOptions, Index)
                mapA1CheckedList(9, "Enforce Tracking entry 2", CheckedListBoxLineOptions, Index)
                mapA1CheckedList(10, "Allow zero sales price", CheckedListBoxLineOptions, Index)
                mapA1CheckedList(11, "   with warning (allowed to continue)", CheckedListBoxLineOptions, Index)
                mapA1CheckedList(6, "THPayAmt:add up if in Lines (Else take last value)", CheckedListBoxLineOptions, Index)

            ' gui/confirmation
            If Not SaveFlg Then CheckedListBoxConformation.Items.Clear()
            Index = 0
                ' Settings 14 and 13 are shared with the journal and ADJ lists below. When those
                ' lists are mapped on save, their later SetSettingA1 calls overwrite the values
                ' written here.
                mapA1CheckedList(14, "Show Summary before posting transaction", CheckedListBoxConformation, Index)
                mapA1CheckedList(13, "  if ABOVE OFF don't show warnings SILENT", CheckedListBoxConformation, Index)
                mapA1CheckedList(15, "    Show Nominal breakdown", CheckedListBoxConformation, Index)
                mapA1CheckedList(16, "    Show Cost Tracking breakdown", CheckedListBoxConformation, Index)
                mapA1CheckedList(18, "    Show Product Item breakdown", CheckedListBoxConformation, Index)
                mapA1CheckedList(34, "        include Margin and Cost", CheckedListBoxConformation, Index)

            ' The printing options list is only cleared. No items are mapped into it.
            If Not SaveFlg Then CheckedPrintingOptions.Items.Clear()
            Index = 0


            If Not SaveFlg Then CheckedListJournal.Items.Clear()
            Index = 0
            ' The journal list is filled only for the NOM tab. It reuses A1 IDs 14, 13, 35, 8 and
            ' 9, so it shows and edits the same stored values as the confirmation, header and line
            ' lists.
            If switchTabVisible = switchTab.NOM Then
                mapA1CheckedList(14, "Show Summary before posting transaction", CheckedListJournal, Index)
                mapA1CheckedList(13, "  if ABOVE OFF don't show warnings", CheckedListJournal, Index)
                mapA1CheckedList(35, "Turn off all Cell Lookups", CheckedListJournal, Index)
                mapA1CheckedList(8, "Enforce Tracking entry 1", CheckedListJournal, Index)
                mapA1CheckedList(9, "Enforce Tracking entry 2", CheckedListJournal, Index)
            End If 'End If Tranid.NOM


            'OTHER OPTIONS
            If Not SaveFlg Then CheckedListBoxStockLookup.Items.Clear()
            Index = 0
            mapA1CheckedList(30, "Show In Stock Qty in search", CheckedListBoxStockLookup, Index)


            If Not SaveFlg Then CheckedPostcodeOptions.Items.Clear()
            Index = 0
            ' These two cell-based options default to checked on a first-time load.
            mapCheckedList("A23", "Write Company name into Name", CheckedPostcodeOptions, Index, True)
            mapCheckedList("A24", "  else Write Company name into AttentionTo", CheckedPostcodeOptions, Index, True)
            ' A5 Style
            mapSetting("A26", "Data starts at row", "30", txtA26.Text, zSheetSettings.dataType.Number, Me.TabMisc)
            mapSetting("A12", "Max Transaction rows", "10000", txtA12.Text, zSheetSettings.dataType.Number, Me.TabMisc)

            If Not SaveFlg Then CheckedListADJ.Items.Clear()
            Index = 0
            ' Like the journal list, the ADJ list is mapped only for its own tab. On save it
            ' overwrites settings 35 and 14, since it runs after the other lists.
            If switchTabVisible = switchTab.ADJ Then
                mapA1CheckedList(35, "Turn off all Cell Lookups", CheckedListADJ, Index)
                mapA1CheckedList(14, "Show Summary before posting transaction", CheckedListADJ, Index)
            End If
            ' Import options are A1 settings 41 to 51. Each text control's value is also checked
            ' for column letters on save, which can raise RightMostCol.
            mapA1Setting(41, "Import: Run BAT", "", txtA27.Text, zSheetSettings.dataType.Text, Me.TabImport)
            mapA1Setting(42, "Import: From Dir", "", txtA28.Text, zSheetSettings.dataType.Text, Me.TabImport)
            ' NEW
            mapA1Setting(43, "Import: Extension", "", txtA29.Text, zSheetSettings.dataType.Text, Me.TabImport)
            mapA1Setting(44, "Import: Move to Director", "", txtA30.Text, zSheetSettings.dataType.Text, Me.TabImport)
            mapA1Setting(45, "Import: Import Col   ", "", txtA31.Text, zSheetSettings.dataType.Text, Me.TabImport)
            mapA1Setting(46, "Import: Delimited with", "", txtA32.Text, zSheetSettings.dataType.Text, Me.TabImport)
            mapA1Setting(47, "Import: EndOfLine", "", txtA33.Text, zSheetSettings.dataType.Text, Me.TabImport)
            mapA1Setting(48, "Import: Skip x Lines", "", txtA34.Checked, zSheetSettings.dataType.CheckBox, Me.TabImport)
            mapA1Setting(49, "Import: Text Quilifier", "", txtA35.Text, zSheetSettings.dataType.Text, Me.TabImport)
            ' The fixed spec is passed with CommaDelimited set, so it is stored and read through
            ' the comma-delimited form of the A1 setting.
            mapA1Setting(50, "Import: Fixed Spec", "", txtA36.Text, zSheetSettings.dataType.Text, Me.TabImport, True)
            mapA1Setting(51, "Import: Run Bat first time only", "", txtA37.Checked, zSheetSettings.dataType.CheckBox, Me.TabImport)

            ' The zfileImport instance is only needed to fill the mode combo and its label, and is
            ' released straight after.
            mode = New zfileImport ' Get Modes Function....
            If SaveFlg Then
                ' Only the first character of the combo text is stored as the mode number. An
                ' empty combo stores an empty mode number.
                mapA1Setting(53, "Import: ModeNo", "", Strings.Left(txtModeNoCombo.Text, 1), zSheetSettings.dataType.Text, Me.TabImport)
            Else
                ' On load, modeNo receives the stored value through the ByRef parameter and is
                ' then used to select the matching combo option and set the label text.
                mapA1Setting(53, "Import: ModeNo", "", modeNo, zSheetSettings.dataType.Text, Me.TabImport)
                mode.mode.loadAndSetOption(txtModeNoCombo, modeNo)
                mode.mode.SetOptionLabel(txtModeNoCombo, Label11)
            End If
            mode = Nothing

            ' The file-import button is shown only when an import column is set, on both load and
            ' save.
            If txtA31.Text <> "" Then windowManager.showFileImportButton(True) Else windowManager.showFileImportButton(False)
            ' 51 skipxlines
            ' 52 single based status... no point to set
            ' 53 mode 
            If SaveFlg Then
                ' The register path, cash account and data key belong to the global settings
                ' rather than the workbook, and are written out immediately.
                settings.globalSettings.setRegisterPath(InpRegisterPath.Text)
                settings.globalSettings.setRegisterCASHAccount(InpCashAccount.Text)
                settings.globalSettings.setSimply_DataKey(txtA11.Text)
                settings.globalSettings.save()

                If InpRegisterPath.Text <> "" Then  windowManager.showFileFindButton(True) Else windowManager.showFileFindButton(False)
                If True Then
                    ' Writing A6 back on every save stores the "X" set during a first-time load,
                    ' so the next load reads stored values instead of defaults.
                    mapSetting("A6", "FirstTime", "", txtA6.Text, zSheetSettings.dataType.Text, Me.TabGeneral)
                End If 'Not Inhibite Settings on change

                ' The A1 settings are persisted last, together with the cursor paths, after every
                ' SetSettingA1 call above has updated them.
                a1SheetSettings.Save(txtA66.Text, txtA67.Text)
                SetInhibitEvent(False)
            Else
                txtA11.Text = settings.globalSettings.getSimply_DataKey
                InpRegisterPath.Text = settings.globalSettings.getRegisterPath()
                InpCashAccount.Text = settings.globalSettings.getRegisterCASHAccount
            End If


            ' The list of pro features in use is refreshed on both load and save.
            InpProFeat.Text = registration.profeaturesList.proversionGetFeaturesUsed
        Catch ex As Exception
            ' LastErrorPosition2 is overwritten by each map helper with the setting it is
            ' handling, so the message names the last setting reached before the failure.
            MsgBox("ErrorMessage: " & Err.Description & vbCrLf & vbCrLf & "At Position " & LastErrorPosition & ":" & LastErrorPosition2, MsgBoxStyle.Critical, ApplicationName)

            Tools.logs.LogErrorMessage("ErrorMessage: " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
        Finally
            If _SaveFlg Then SetInhibitEvent(False)
        End Try
    End Sub

    ''' <summary>
    ''' Maps one A1 setting by numeric ID in the direction given by SaveFlg, using Text as the ByRef
    ''' control value. On save, letters extracted from text, number or money values are converted to
    ''' a column number, and RightMostCol keeps the largest seen. For example, a value whose letters
    ''' give column 4 raises RightMostCol from 3 to 4.
    ''' </summary>
    Public Sub mapA1Setting(ID As Long,
                            Desc As String,
                            DefaultValue As Object,
                            ByRef Text As Object,
                            datatype As zSheetSettings.dataType,
                            Tab As TabPage,
                            Optional CommaDelimited As Boolean = False)
        LastErrorPosition2 = "mapSetting : Get/Set " & ID & " " & Desc
        ' NOt same, but I want to calculate the right most col used 
        If SaveFlg Then
            Select Case datatype
                Case zSheetSettings.dataType.Number, zSheetSettings.dataType.Text, zSheetSettings.dataType.Money
                    Dim ReturnColStr As String = Tools.Text.ExtractLetters(Text, 0, 0, 0)
                    If ReturnColStr <> "" Then
                        Dim ReturnColLng As Long = excelHelper.FuncGetColNoFromLetter(ReturnColStr)
                        If ReturnColLng > RightMostCol Then RightMostCol = ReturnColLng
                    End If
            End Select
            ' Checkbox values are stored as A1 booleans. Everything else is stored as a string,
            ' comma-delimited when requested.
            If datatype = zSheetSettings.dataType.CheckBox Then
                ' Replace 40_Processing!$A$7 => V7 = A1
                a1SheetSettings.SetSettingA1(ID, Text, zA1SheetSettings.a1DataTypes.a1boolean, False)
            Else
                ' Replace 40_Processing!$A$7 => V7 = A1
                a1SheetSettings.SetSettingA1(ID, Text, zA1SheetSettings.a1DataTypes.a1String, CommaDelimited)
            End If
        Else
            ' On a first-time load a checkbox takes its default from the first letter of
            ' DefaultValue. "True" or "t" gives True, while "" or "False" gives False.
            If FirstTime Then
                If datatype = zSheetSettings.dataType.CheckBox Then
                    Text = False
                    If Strings.Left(UCase(DefaultValue), 1) = "T" Then Text = True
                Else
                    Text = DefaultValue
                End If
            Else
                If datatype = zSheetSettings.dataType.CheckBox Then
                    ' The stored boolean is copied as True or False rather than assigned directly,
                    ' so the control always receives a Boolean.
                    If a1SheetSettings.GetSettingA1(ID, zA1SheetSettings.a1DataTypes.a1boolean, False) Then
                        Text = True
                    Else
                        Text = False
                    End If
                Else
                    Text = a1SheetSettings.GetSettingA1(ID, zA1SheetSettings.a1DataTypes.a1String, CommaDelimited)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Works like mapA1Setting but addresses a sheet cell reference such as "A7". The description
    ''' is passed along when saving, and the raw text is read back on load.
    ''' </summary>
    Public Sub mapSetting(Ref As String,
                          Desc As String,
                          DefaultValue As Object,
                          ByRef Text As Object,
                          datatype As zSheetSettings.dataType,
                          Tab As TabPage)
        LastErrorPosition2 = "mapSetting : Get/Set " & Ref & " " & Desc
        ' NOt same, but I want to calculate the right most col used 
        If SaveFlg Then
            Select Case datatype
                Case zSheetSettings.dataType.Number, zSheetSettings.dataType.Text, zSheetSettings.dataType.Money
                    Dim ReturnColStr As String = Tools.Text.ExtractLetters(Text, 0, 0, 0)
                    If ReturnColStr <> "" Then
                        Dim ReturnColLng As Long = excelHelper.FuncGetColNoFromLetter(ReturnColStr)
                        If ReturnColLng > RightMostCol Then RightMostCol = ReturnColLng
                    End If
            End Select
            sheetSettings.SettingSaveToSheet(Ref, Text, Desc, datatype)
        Else
            If FirstTime Then
                If datatype = zSheetSettings.dataType.CheckBox Then
                    Text = False
                    If Strings.Left(UCase(DefaultValue), 1) = "T" Then Text = True
                Else
                    Text = DefaultValue
                End If
            Else
                ' A stored checkbox value is read as text. An empty cell falls back to
                ' DefaultValue, and otherwise only a leading "T" in any case counts as True.
                Text = sheetSettings.GetSettingByRangeNoConversion(Ref)
                If datatype = zSheetSettings.dataType.CheckBox Then
                    If Text = "" Then
                        Text = False
                        If Strings.Left(UCase(DefaultValue), 1) = "T" Then Text = True
                    Else
                        If Strings.Left(UCase(Text), 1) = "T" Then
                            Text = True
                        Else
                            Text = False
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps one cell-based option to the item at Index in a checked list. Index always advances by
    ''' one, so consecutive calls fill consecutive slots. The return value is always False.
    ''' </summary>
    Public Function mapCheckedList(Ref As String, Desc As String, CheckedList As Object, ByRef Index As Long, DefaultValue As Boolean) As Boolean
        LastErrorPosition2 = "mapCheckedList : " & Ref & " " & Desc
        Dim ret As Boolean = False
        If SaveFlg Then
            ' State 1 is Checked. Unchecked and indeterminate items are both saved as False.
            Select Case CheckedList.GetItemCheckState(Index)
                Case 1
                    sheetSettings.SettingSaveToSheet(Ref, True, Desc, zSheetSettings.dataType.CheckBox)
                Case Else
                    sheetSettings.SettingSaveToSheet(Ref, False, Desc, zSheetSettings.dataType.CheckBox)
            End Select
        Else
            If FirstTime Then
                CheckedList.Items.Add(Desc, DefaultValue)
            Else
                ' On load, only the exact text "TRUE" checks the item. Unlike mapSetting, a value
                ' such as "True" loads unchecked.
                Select Case sheetSettings.GetSettingByRangeNoConversion(Ref)
                    Case "TRUE"
                        CheckedList.Items.Add(Desc, True)
                    Case Else
                        CheckedList.Items.Add(Desc, False)
                End Select
            End If
        End If
        Index += 1
        Return ret
    End Function
    ''' <summary>
    ''' Maps one A1 boolean setting to the item at Index. It has no first-time branch, so it always
    ''' reads storage, and SetDefaults provides the initial values instead.
    ''' </summary>
    Public Function mapA1CheckedList(ID As Long, Desc As String, CheckedList As Object, ByRef Index As Long) As Boolean
        LastErrorPosition2 = "mapA1CheckedList : " & ID & " " & Desc
        Dim ret As Boolean = False
        If SaveFlg Then
            Select Case CheckedList.GetItemCheckState(Index)
                Case 1
                    a1SheetSettings.SetSettingA1(ID, True, zA1SheetSettings.a1DataTypes.a1boolean, False)
                Case Else
                    a1SheetSettings.SetSettingA1(ID, False, zA1SheetSettings.a1DataTypes.a1boolean, False)
            End Select
        Else
            ' The stored boolean is read as text, and a leading "T" in any case checks the item.
            ' So "True" checks it, while "False" or "" leaves it unchecked.
            Dim Temp As String = a1SheetSettings.GetSettingA1(ID, zA1SheetSettings.a1DataTypes.a1boolean, False)
            Select Case UCase(Strings.Left(Temp, 1))
                Case "T"
                    CheckedList.Items.Add(Desc, True)
                Case Else
                    CheckedList.Items.Add(Desc, False)
            End Select
        End If
        Index += 1
        Return ret
    End Function
End Class
