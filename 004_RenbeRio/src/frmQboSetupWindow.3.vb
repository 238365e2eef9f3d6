Partial Public Class frmQboSetupWindow
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each call runs one direction for every setting: a nonzero _SaveFlg writes the form's
    ''' controls to storage, and zero loads storage into the controls. The mapSetting, mapA1Setting,
    ''' mapCheckedList and mapA1CheckedList helpers all branch on the shared SaveFlg field, so that
    ''' field must be set before any of them is called.
    ''' </summary>
    Public Sub SaveLoadSettings(_SaveFlg As Integer)
        setLastPos("SaveLoadSettings : save " & _SaveFlg, "")
        Try
            SetInhibitEvent(True)
            ' FirstTime is cleared on every call so that only a load that finds no defaults marker
            ' below makes the map helpers return default values instead of stored ones.
            FirstTime = False
            SaveFlg = _SaveFlg
            Dim Index As Long = 0
            ' RightMostCol starts at zero so the save pass recomputes, from scratch, the highest
            ' column number found in any text, checkbox or combo setting.
            Me.RightMostCol = 0
            If SaveFlg Then
                templateStructControl.SetSettingsHasChanged()
            Else
                ' A6 holds the marker "X" once defaults have been written. A blank or other value
                ' means first use: FirstTime makes every later map call in this load return its
                ' default, and the marker is set so that the next load reads stored values.
                mapSetting("A6", "Defaults Set", "", txtA6.Text, zSheetSettings.dataType.Text, TabGeneral)
                If txtA6.Text <> "X" Then
                    FirstTime = True
                    txtA6.Text = "X"
                    a1SheetSettings.SetDefaults()
                End If
                ' The header and line cursor paths are re-read here and written back together by
                ' a1SheetSettings.Save on the save path.
                a1SheetSettings.ReRead()
                txtA66.Text = a1SheetSettings.HeaderCursorPath
                txtA67.Text = a1SheetSettings.LineCursorPath
            End If

            mapSetting("A1", "CompanyName", "", txtA1.Text, zSheetSettings.dataType.Text, TabGeneral)
            mapSetting("A13", "CompanyPATH", "", txtA13.Text, zSheetSettings.dataType.Text, TabGeneral)
            mapSetting("A14", "CompanyCode", "", txtA14.Text, zSheetSettings.dataType.Text, TabGeneral)
            SetCompanyConnectionsTxtState()


            mapSetting("A4", "MultiPost Comp list", "", txtA4.Text, zSheetSettings.dataType.Text, TabMultiPost)
            mapSetting("A5", "MultiPost Post List", "", txtA5.Text, zSheetSettings.dataType.Text, TabMultiPost)

            If SaveFlg Then
                a1SheetSettings.SetSettingA1(63, ComboBoxTaxType.Text, zA1SheetSettings.a1DataTypes.a1String, False)
            Else
                ' ID 63 holds the tax type. When it is empty, the load falls back to "Exclusive".
                ComboBoxTaxType.Text = a1SheetSettings.GetSettingA1(63, zA1SheetSettings.a1DataTypes.a1String, False)
                If ComboBoxTaxType.Text = "" Then
                    ComboBoxTaxType.Text = "Exclusive"
                End If
                setTaxTypeText()
            End If

            If SaveFlg Then
                Dim _TaxTypeFrmText As String = ComboBoxTaxType.Text
                a1SheetSettings.SetSettingA1(64, ComboBoxContactUpdate.Text, zA1SheetSettings.a1DataTypes.a1String, False)
            Else
                ' ID 64 holds the contact update mode. When it is empty, the load falls back to
                ' "Read Only".
                ComboBoxContactUpdate.Text = a1SheetSettings.GetSettingA1(64, zA1SheetSettings.a1DataTypes.a1String, False)
                If ComboBoxContactUpdate.Text = "" Then
                    ComboBoxContactUpdate.Text = "Read Only"
                End If
                setContactUpdateModeText()
            End If

            ' The default passed here only applies when FirstTime is set. The blank check below
            ' also covers later loads that find an empty cell.
            mapSetting("A7", "Contact Search", "2-Search by Name match", ComboContactSearch.Text, zSheetSettings.dataType.Text, TabInCellOptions)
            If Not SaveFlg Then
                If ComboContactSearch.Text = "" Then
                    ComboContactSearch.Text = "2-Search by Name match"
                End If
                setContactSearchText()
            End If

            If SaveFlg Then
                Dim _ClearTrans As String = ComboBoxTaxType.Text
                a1SheetSettings.SetSettingA1(25, CheckBoxClearTrans.Checked, zA1SheetSettings.a1DataTypes.a1boolean, False)
            Else
                ' The value returned for the boolean type is assigned directly to Checked, relying
                ' on VB's implicit conversion.
                CheckBoxClearTrans.Checked = a1SheetSettings.GetSettingA1(25, zA1SheetSettings.a1DataTypes.a1boolean, False)
            End If

            If Not SaveFlg Then
                ' Loading appends one item per mapped option, so the list is emptied first to
                ' avoid duplicates. Saving leaves the items in place, because it reads their check
                ' states by position.
                CheckedListBoxHeaderOptions.Items.Clear()
            End If
            ' Index is passed ByRef and advanced by every map call. The save pass therefore relies
            ' on the same calls, in the same order, as the load that filled the list.
            Index = 0
            ' This option is only shown for the other-transactions or no-tab views.
            ' switchTabVisible must be the same at save as at load, or Index would point at the
            ' wrong item.
            If switchTabVisible = switchTab.otherTrans Or switchTabVisible = switchTab.none Then
                mapA1CheckedList(35, "Turn off all Cell Lookups", CheckedListBoxHeaderOptions, Index)
            End If




            If Not SaveFlg Then
                CheckedListBoxLineOptions.Items.Clear()
            End If
            Index = 0
            ' IDs 8 and 9 are mapped here and again in CheckedListJournal. When the NOM tab is
            ' visible, the journal list is saved later in this method, so its values overwrite
            ' these.
            mapA1CheckedList(4, "Read Product description from spreadsheet", CheckedListBoxLineOptions, Index)
            mapA1CheckedList(7, "Qty : Ignore 0 qty Transactions", CheckedListBoxLineOptions, Index)
            mapA1CheckedList(8, "Enforce Tracking entry 1", CheckedListBoxLineOptions, Index)
            mapA1CheckedList(9, "Enforce Tracking entry 2", CheckedListBoxLineOptions, Index)
            mapA1CheckedList(10, "Allow zero sales price", CheckedListBoxLineOptions, Index)
            mapA1CheckedList(11, "   with warning (allowed to continue)", CheckedListBoxLineOptions, Index)
            mapA1CheckedList(6, "THPayAmt:add up if in Lines (Else take last value)", CheckedListBoxLineOptions, Index)


            If Not SaveFlg Then
                CheckedListBoxConformation.Items.Clear()
            End If
            Index = 0
            ' ID 14 is also written by the journal and ADJ lists further down. For example, on the
            ' NOM tab the save writes ID 14 here and then again at the journal list, so the
            ' journal checkbox decides the stored value.
            mapA1CheckedList(14, "Show Summary before posting transaction", CheckedListBoxConformation, Index)
            mapA1CheckedList(13, "  if ABOVE OFF don't show warnings SILENT", CheckedListBoxConformation, Index)
            mapA1CheckedList(15, "    Show Nominal breakdown", CheckedListBoxConformation, Index)
            mapA1CheckedList(16, "    Show Cost Tracking breakdown", CheckedListBoxConformation, Index)
            mapA1CheckedList(18, "    Show Product Item breakdown", CheckedListBoxConformation, Index)
            mapA1CheckedList(34, "        include Margin and Cost", CheckedListBoxConformation, Index)


            If Not SaveFlg Then
                CheckedPrintingOptions.Items.Clear()
            End If
            Index = 0

            If Not SaveFlg Then
                CheckedListJournal.Items.Clear()
            End If
            Index = 0
            ' Journal options are only built for the NOM view, so on other views this list stays
            ' empty and writes nothing.
            If switchTabVisible = switchTab.NOM Then
                mapA1CheckedList(14, "Show Summary before posting transaction", CheckedListJournal, Index)
                mapA1CheckedList(13, "  if ABOVE OFF don't show warnings", CheckedListJournal, Index)
                mapA1CheckedList(35, "Turn off all Cell Lookups", CheckedListJournal, Index)
                mapA1CheckedList(8, "Enforce Tracking entry 1", CheckedListJournal, Index)
                mapA1CheckedList(9, "Enforce Tracking entry 2", CheckedListJournal, Index)
            End If

            If Not SaveFlg Then
                CheckedListBoxStockLookup.Items.Clear()
            End If
            Index = 0
            ' Only one stock lookup option exists, so it always sits at index 0.
            mapA1CheckedList(30, "Show In Stock Qty in search", CheckedListBoxStockLookup, Index)

            If Not SaveFlg Then
                CheckedPostcodeOptions.Items.Clear()
            End If
            Index = 0
            ' These two options are stored in workbook cells A23 and A24 rather than by numeric
            ' ID. They default to checked on first use.
            mapCheckedList("A23", "Write Company name into Name", CheckedPostcodeOptions, Index, True)
            mapCheckedList("A24", "  else Write Company name into AttentionTo", CheckedPostcodeOptions, Index, True)

            ' The numeric defaults of 30 and 10000 are only used on first use. Later loads take
            ' whatever the cells A26 and A12 hold.
            mapSetting("A26", "Data starts at row", "30", txtA26.Text, zSheetSettings.dataType.Number, TabMisc)
            mapSetting("A12", "Max Transaction rows", "10000", txtA12.Text, zSheetSettings.dataType.Number, TabMisc)


            If Not SaveFlg Then
                CheckedListADJ.Items.Clear()
            End If
            Index = 0
            ' Only the ADJ view adds items. IDs 35 and 14 are shared with the header, journal and
            ' confirmation lists, so which list is visible decides who writes them last.
            If switchTabVisible = switchTab.ADJ Then
                mapA1CheckedList(35, "Turn off all Cell Lookups", CheckedListADJ, Index)
                mapA1CheckedList(14, "Show Summary before posting transaction", CheckedListADJ, Index)
            End If

            mapA1Setting(41, "Import: Run BAT", "", txtA27.Text, zSheetSettings.dataType.Text, TabImport)
            mapA1Setting(42, "Import: From Dir", "", txtA28.Text, zSheetSettings.dataType.Text, TabImport)
            mapA1Setting(43, "Import: Extension", "", txtA29.Text, zSheetSettings.dataType.Text, TabImport)
            mapA1Setting(44, "Import: Move to Director", "", txtA30.Text, zSheetSettings.dataType.Text, TabImport)
            mapA1Setting(45, "Import: Import Col   ", "", txtA31.Text, zSheetSettings.dataType.Text, TabImport)
            mapA1Setting(46, "Import: Delimited with", "", txtA32.Text, zSheetSettings.dataType.Text, TabImport)
            mapA1Setting(47, "Import: EndOfLine", "", txtA33.Text, zSheetSettings.dataType.Text, TabImport)
            mapA1Setting(48, "Import: Skip x Lines", "", txtA34.Checked, zSheetSettings.dataType.CheckBox, TabImport)
            mapA1Setting(49, "Import: Text Quilifier", "", txtA35.Text, zSheetSettings.dataType.Text, TabImport)
            ' The fixed spec is the only import setting stored with CommaDelimited set.
            mapA1Setting(50, "Import: Fixed Spec", "", txtA36.Text, zSheetSettings.dataType.Text, TabImport, True)
            mapA1Setting(51, "Import: Run Bat first time only", "", txtA37.Checked, zSheetSettings.dataType.CheckBox, TabImport)


            ' This instance is only needed for its mode helpers, which fill the ModeNo combo and
            ' its label.
            Dim _zfileImport As New zfileImport
            If SaveFlg Then
                ' Only the first character of the combo text is stored. For example, "2-..."
                ' stores "2". An empty combo makes Substring throw, which ends in the Catch
                ' handler below.
                mapA1Setting(53, "Import: ModeNo", "", txtModeNoCombo.Text.Substring(0, 1), zSheetSettings.dataType.Text, TabImport)
            Else
                Dim _Val As String
                ' The stored mode is read into _Val ByRef, then used to select the matching combo
                ' entry and set Label11.
                mapA1Setting(53, "Import: ModeNo", "", _Val, zSheetSettings.dataType.Text, TabImport)
                _zfileImport.mode.loadAndSetOption(txtModeNoCombo, _Val)
                _zfileImport.mode.SetOptionLabel(txtModeNoCombo, Label11)
            End If


            _zfileImport = Nothing

            ' This runs on both load and save. The file import button is shown only when the
            ' Import Col setting (txtA31) is filled in.
            If txtA31.Text = "" Then
                windowManager.showFileImportButton(False)
            Else
                windowManager.showFileImportButton(True)
            End If
            If SaveFlg Then
                ' The register path, cash account and data key live in global settings, not in the
                ' workbook. They are only persisted by the globalSettings.save call that follows.
                settings.globalSettings.setRegisterPath(InpRegisterPath.Text)
                settings.globalSettings.setRegisterCASHAccount(InpCashAccount.Text)
                settings.globalSettings.setSimply_DataKey(txtA11.Text)

                settings.globalSettings.save()

                ' The file find button follows the register path just saved. It is shown only when
                ' that path is non-blank.
                If InpRegisterPath.Text = "" Then
                    windowManager.showFileFindButton(False)
                Else
                    windowManager.showFileFindButton(True)
                End If

                ' The "X" marker in txtA6 is written back to A6, so the next load skips the
                ' defaults branch.
                mapSetting("A6", "FirstTime", "", txtA6.Text, zSheetSettings.dataType.Text, TabGeneral)
                a1SheetSettings.Save(txtA66.Text, txtA67.Text)
                SetInhibitEvent(False)
            Else
                ' On load, these three fields are filled from global settings, so they show the
                ' same values regardless of which workbook is open.
                txtA11.Text = settings.globalSettings.getSimply_DataKey()
                InpRegisterPath.Text = settings.globalSettings.getRegisterPath()
                InpCashAccount.Text = settings.globalSettings.getRegisterCASHAccount()
            End If



            ' This runs on both load and save, refreshing the list of pro features in use.
            InpProFeat.Text = registration.profeaturesList.proversionGetFeaturesUsed()


        Catch Exception As System.Exception
            ' LastErrorPosition2 is overwritten by each map helper, so the message names the last
            ' setting being processed when the error occurred.
            MsgBox("ErrorMessage: " & Err.Description & vbCrLf & vbCrLf &
                   "At Position " & LastErrorPosition & ":" & LastErrorPosition2, MsgBoxStyle.Critical, ApplicationName)
            Tools.logs.LogErrorMessage("ErrorMessage: " & Err.Description & " At Position " & LastErrorPosition & ":" & LastErrorPosition2)
        Finally
            If _SaveFlg Then SetInhibitEvent(False)
        End Try
    End Sub

    ''' <summary>
    ''' This helper maps one setting stored by numeric ID in a1SheetSettings. Text is ByRef, so when
    ''' a control property is passed, VB copies the value assigned here back into that property
    ''' after the call.
    ''' </summary>
    Public Sub mapA1Setting(ID As Long, ByVal Desc As String, ByVal DefaultValue As Object, ByRef Text As Object, ByVal datatype As zSheetSettings.dataType, ByVal Tab As TabPage,
                           Optional ByVal CommaDelimited As Boolean = False)
        LastErrorPosition2 = "mapSetting : Get/Set " & ID & " " & Desc
        If SaveFlg Then
            Select Case datatype
                Case zSheetSettings.dataType.Text, zSheetSettings.dataType.CheckBox, zSheetSettings.dataType.ComboBox
                    ' When the value contains column letters, its column number is compared
                    ' against RightMostCol, so after a save RightMostCol holds the furthest column
                    ' referenced by any setting.
                    Dim __Letter As String = Tools.Text.ExtractLetters(Text, 0, 0, 0)
                    If __Letter <> "" Then
                        Dim ColNo As Long = excelHelper.FuncGetColNoFromLetter(__Letter)
                        If ColNo > RightMostCol Then
                            RightMostCol = ColNo
                        End If
                    End If
            End Select
            ' Checkbox settings are stored with the boolean type. All others are stored as
            ' strings, and CommaDelimited is passed through only for strings.
            If datatype = zSheetSettings.dataType.CheckBox Then
                a1SheetSettings.SetSettingA1(ID, Text, zA1SheetSettings.a1DataTypes.a1boolean, False)
            Else
                a1SheetSettings.SetSettingA1(ID, Text, zA1SheetSettings.a1DataTypes.a1String, CommaDelimited)
            End If
        Else
            If FirstTime Then
                If datatype = zSheetSettings.dataType.CheckBox Then
                    Text = False

                    ' A checkbox default counts as checked when its first letter is T in any case,
                    ' for example "True" or "t". Anything else, including an empty default, gives
                    ' False.
                    If Strings.Left(UCase(DefaultValue), 1) = "T" Then
                        Text = True
                    End If
                Else
                    Text = DefaultValue

                End If
            Else
                If datatype = zSheetSettings.dataType.CheckBox Then
                    ' The stored boolean is normalised to a literal True or False before it is
                    ' copied back to the caller.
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
    ''' This works the same way as mapA1Setting, but the setting is addressed by a workbook cell
    ''' reference through sheetSettings. The description is saved alongside the value.
    ''' </summary>
    Public Sub mapSetting(ByVal Ref As String, ByVal Desc As String, ByVal DefaultValue As Object, ByRef Text As Object, ByVal datatype As zSheetSettings.dataType, ByVal Tab As TabPage)
        LastErrorPosition2 = "mapSetting : Get/Set " & Ref & " " & Desc
        If SaveFlg Then
            Select Case datatype
                Case zSheetSettings.dataType.Text, zSheetSettings.dataType.CheckBox, zSheetSettings.dataType.ComboBox
                    Dim __Letter As String = Tools.Text.ExtractLetters(Text, 0, 0, 0)
                    If __Letter <> "" Then
                        Dim ColNo As Long = excelHelper.FuncGetColNoFromLetter(__Letter)
                        If ColNo > RightMostCol Then
                            RightMostCol = ColNo
                        End If
                    End If
            End Select
            sheetSettings.SettingSaveToSheet(Ref, Text, Desc, datatype)
        Else
            If FirstTime Then
                If datatype = zSheetSettings.dataType.CheckBox Then
                    Text = False

                    If Strings.Left(UCase(DefaultValue), 1) = "T" Then
                        Text = True
                    End If
                Else
                    Text = DefaultValue
                End If

            Else
                ' Checkbox cells are read as raw text. A blank cell falls back to the default, and
                ' otherwise a first letter of T in any case means checked. For example, "true"
                ' gives True and "FALSE" gives False.
                Text = sheetSettings.GetSettingByRangeNoConversion(Ref)
                If datatype = zSheetSettings.dataType.CheckBox Then
                    If Text = "" Then
                        Text = False

                        If Strings.Left(UCase(DefaultValue), 1) = "T" Then
                            Text = True
                        End If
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
    ''' This maps one checklist item to a workbook cell. On save it reads the item at Index, and on
    ''' load it appends an item, so load and save calls must come in the same order.
    ''' </summary>
    Public Function mapCheckedList(ByVal Ref As String, ByVal Desc As String, ByVal CheckedList As Object, ByRef Index As Long, ByVal DefaultValue As Boolean) As Boolean
        LastErrorPosition2 = "mapCheckedList : " & Ref & " " & Desc
        If SaveFlg Then
            ' A value of 1 is CheckState.Checked. Unchecked and indeterminate items are both saved
            ' as False.
            If CheckedList.GetItemCheckState(Index) = 1 Then
                sheetSettings.SettingSaveToSheet(Ref, True, Desc, zSheetSettings.dataType.CheckBox)
            Else
                sheetSettings.SettingSaveToSheet(Ref, False, Desc, zSheetSettings.dataType.CheckBox)
            End If
        Else
            If FirstTime Then
                CheckedList.Items.Add(Desc, DefaultValue)
            Else
                ' On later loads, only the exact text "TRUE" in the cell produces a checked item.
                If sheetSettings.GetSettingByRangeNoConversion(Ref) = "TRUE" Then
                    CheckedList.Items.Add(Desc, True)
                Else
                    CheckedList.Items.Add(Desc, False)
                End If
            End If
        End If
        Index = Index + 1
    End Function
    ''' <summary>
    ''' This does the same job as mapCheckedList, but the value is stored by numeric ID in
    ''' a1SheetSettings, and there is no default parameter.
    ''' </summary>
    Public Function mapA1CheckedList(ByVal ID As Long, ByVal Desc As String, ByVal CheckedList As Object, ByRef Index As Long) As Boolean
        LastErrorPosition2 = "mapA1CheckedList : " & ID & " " & Desc
        If SaveFlg Then
            If CheckedList.GetItemCheckState(Index) = 1 Then
                a1SheetSettings.SetSettingA1(ID, True, zA1SheetSettings.a1DataTypes.a1boolean, False)
            Else
                a1SheetSettings.SetSettingA1(ID, False, zA1SheetSettings.a1DataTypes.a1boolean, False)
            End If
        Else
            Dim _s As String = a1SheetSettings.GetSettingA1(ID, zA1SheetSettings.a1DataTypes.a1boolean, False)
            ' On load, the stored value counts as checked when its first letter is T in any case.
            ' Anything else, including an empty value, adds an unchecked item.
            If UCase(Strings.Left(_s, 1)) = "T" Then
                CheckedList.Items.Add(Desc, True)
            Else
                CheckedList.Items.Add(Desc, False)
            End If
        End If
        ' Index advances on both load and save, so each call moves on to the next item position.
        Index = Index + 1
    End Function
End Class
