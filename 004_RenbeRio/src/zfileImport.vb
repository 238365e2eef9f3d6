Imports GenericParsing
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Imports text files into the active sheet, one row per parsed line. ImportFile is the entry point
''' and chooses the mode. importActualFile writes the rows and moves a ByRef row counter forward, so
''' several files can follow one another without gaps. columnCount is shared by these methods.
''' </summary>
Public Class zfileImport
    ''' <summary>
    ''' All settings are read once, when the instance is created. A settings change only takes
    ''' effect in a new zfileImport.
    ''' </summary>
    Dim runBatfile As String = a1SheetSettings.GetSettingA1(41, zA1SheetSettings.a1DataTypes.a1String)
    Dim ImportDirectory As Object = a1SheetSettings.GetSettingA1(42, zA1SheetSettings.a1DataTypes.a1String)
    Dim ImportExtenstion As Object = a1SheetSettings.GetSettingA1(43, zA1SheetSettings.a1DataTypes.a1String)
    Dim moveDirectory As Object = a1SheetSettings.GetSettingA1(44, zA1SheetSettings.a1DataTypes.a1String)
    Dim importInToColumn As String = a1SheetSettings.GetSettingA1(45, zA1SheetSettings.a1DataTypes.a1String)

    Dim fileDelimitWith As String = a1SheetSettings.GetSettingA1(46, zA1SheetSettings.a1DataTypes.a1String)
    Dim fileEndOfLine As String = a1SheetSettings.GetSettingA1(47, zA1SheetSettings.a1DataTypes.a1String)
    Dim fileSkipXlines As Boolean = a1SheetSettings.GetSettingA1(48, zA1SheetSettings.a1DataTypes.a1boolean)
    Dim fileTextQuailifier As String = a1SheetSettings.GetSettingA1(49, zA1SheetSettings.a1DataTypes.a1String)
    ''' <summary>
    ''' When this is not empty, importActualFile reads files as fixed-width and ignores the
    ''' delimiter and qualifier settings. It holds comma-separated column widths.
    ''' </summary>
    Dim fileFixedSpec As String = a1SheetSettings.GetSettingA1(50, zA1SheetSettings.a1DataTypes.a1String, True)

    ''' <summary>
    ''' When True, the batch file runs only while importfileBAThasBeenRun is False. ImportFile then
    ''' sets that flag, even if no batch file is configured.
    ''' </summary>
    Dim runBatFirstTimeOnly As Boolean = a1SheetSettings.GetSettingA1(51, zA1SheetSettings.a1DataTypes.a1boolean)
    ''' <summary>
    ''' "1" imports every matching file sorted by name, and "2" sorts them by creation time. Any
    ''' other value lets the user pick one file, and only that mode moves the file afterwards.
    ''' </summary>
    Dim fileImportModeNoStr As String = a1SheetSettings.GetSettingA1(53, zA1SheetSettings.a1DataTypes.a1String)
    Public mode As New zfileImportMode
    ''' <summary>
    ''' Holds the last column index of the most recent parsed line. ImportBatchOfFiles reads it to
    ''' place the file name: with 5 columns it is 4, so the name goes to col + 5, the first column
    ''' after the data.
    ''' </summary>
    Dim columnCount As Long = 0

    ''' <summary>
    ''' Moves the file path stored under header tag 1038 into moveDirectory and keeps its name.
    ''' ImportFile writes that path after a successful single-file import.
    ''' </summary>
    Public Sub anyThingToDoAfterImport()
        Select Case fileImportModeNoStr
            Case "1"
                Exit Sub
            Case "2"
                Exit Sub
        End Select
        Dim oneFile As String = transHeaderMappings.GetHeaderCellValueByTagID(1038)
        Dim newFile As String = My.Computer.FileSystem.GetName(oneFile)
        Dim moveToFolderAndFileName As String = moveDirectory & "\" & newFile
        ' If the recorded file no longer exists, nothing happens, so a second call does not try to
        ' move it again.
        If My.Computer.FileSystem.FileExists(oneFile) Then
            Try
                ' A file of the same name is deleted first, because MoveFile without overwrite
                ' fails when the destination exists.
                If My.Computer.FileSystem.FileExists(moveToFolderAndFileName) Then
                    My.Computer.FileSystem.DeleteFile(moveToFolderAndFileName)
                End If
            Catch ex As Exception
                MsgBox("Error trying To delete file:" & moveToFolderAndFileName)
            End Try
            Try
                My.Computer.FileSystem.MoveFile(oneFile, moveToFolderAndFileName)
            Catch ex As Exception
                MsgBox("Error trying to move file:" & oneFile & " to " & moveToFolderAndFileName)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' This exit comes before events and screen updating are switched off, so nothing needs
    ''' restoring.
    ''' </summary>
    Public Sub ImportFile()
        LastErrorPosition2 = "Initialise: stage 1"

        If importInToColumn = "" Then
            MsgBox("Please set the column in which to place data under the 'Import File' tab in system settings.", vbInformation, ApplicationName)
            Exit Sub
        End If
        Dim Row As Long = templateStructure.WelneNex_DataStartRow
        Dim Col As Long = 0

        SetInhibitEvent(True)
        Call excelHelper.ExcelSpeedScreenUpdating(0)
        ' With importInToColumn "C" and a data start row of 10, this selects C10. The next call is
        ' the only place where Col can get a value other than 0 before it is passed on.
        Call excelHelper.ActiveSheetSelectCellRange(importInToColumn & Row)
        excelHelper.ActiveGetCellAddressRef(Row, Col)

        LastErrorPosition2 = "Initialise: Run batch files.  Does it Exist? " & runBatfile

        ' The batch file runs before any dialog or folder scan. This happens in every mode.
        If runBatFirstTimeOnly = True Then
            If importfileBAThasBeenRun = False Then
                If runBatfile <> "" Then
                    Tools.file.startProcess(runBatfile)
                End If
                importfileBAThasBeenRun = True
            End If
        Else


            If runBatfile <> "" Then
                Tools.file.startProcess(runBatfile)
            End If
        End If

        LastErrorPosition2 = "Initialise: stage 2"

        ' The fallback folder is used both as the dialog's start folder and as the folder scanned
        ' in modes 1 and 2.
        If ImportDirectory = "" Then
            ImportDirectory = settings.NetWorkDirectory_Examples
        End If

        Try
            Select Case fileImportModeNoStr
                Case "1"
                    ImportBatchOfFiles(False, Row, Col)
                Case "2"
                    ImportBatchOfFiles(True, Row, Col)
                Case Else
                    Dim fd As OpenFileDialog = New OpenFileDialog()
                    fd.Title = "Open File Dialog"
                    fd.InitialDirectory = ImportDirectory
                    ' With ImportExtenstion "*.csv", the dialog shows a single "Import files" entry
                    ' that matches that pattern.
                    fd.Filter = "Import files|" & ImportExtenstion
                    fd.RestoreDirectory = True
                    If fd.ShowDialog() = DialogResult.OK Then
                        Dim cleard As New zClearData
                        ' The sheet lines are cleared only after the user confirms with OK, so Cancel
                        ' leaves the sheet untouched.
                        cleard.ClearData(True, zClearData.clearDataOtion.LinesOnly)
                        ' Row is passed ByRef, so after the call it is one past the last row written.
                        If importActualFile(fd.FileName, Row, Col) Then
                            ' The path and name are stored only when the import succeeded. Tag 1038 is
                            ' what anyThingToDoAfterImport later moves.
                            transHeaderMappings.WriteToCellValueByTagID(1038, fd.FileName)
                            transHeaderMappings.WriteToCellValueByTagID(1039, My.Computer.FileSystem.GetName(fd.FileName))

                        End If
                        ' When the data ran past WelneNex_DataEndRow, ClearData is called again with
                        ' the first row after the data.
                        If Row > templateStructure.WelneNex_DataEndRow Then
                            cleard.ClearData(True, zClearData.clearDataOtion.LinesOnly, Row)
                        End If
                        cleard = Nothing
                    End If
            End Select
        Finally
            Call excelHelper.ExcelSpeedScreenUpdating(-1)
            SetInhibitEvent(False)
        End Try
    End Sub

    ''' <summary>
    ''' row is ByVal here, so the caller's Row stays unchanged. Within the loop it is passed ByRef,
    ''' and each file's rows follow straight after the previous file's.
    ''' </summary>
    Public Sub ImportBatchOfFiles(sortByDate As Boolean, row As Long, col As Long)
        Dim SortList As SortedList = New SortedList()
        Dim displacement As Long = 0

        Dim msg As String = "Are you sure you want to clear sheet and import all files from:" & vbCrLf & ImportDirectory & "\" & ImportExtenstion & "?"
        If MsgBox(msg, vbQuestion + vbYesNo, ApplicationName) = vbNo Then
            Exit Sub
        End If


        Dim cleard As New zClearData
        cleard.ClearData(True, zClearData.clearDataOtion.LinesOnly)

        Dim dirInfo As New DirectoryInfo(ImportDirectory)
        Dim aryFi As FileInfo() = dirInfo.GetFiles(ImportExtenstion)
        Dim fi As FileInfo
        For Each fi In aryFi
            If sortByDate = True Then
                ' SortedList.Add throws on a duplicate key, so a running counter is appended to
                ' the 14-digit creation time. This keeps files created in the same second apart.
                SortList.Add(Format(fi.CreationTime, "yyyyMMddHHmmss") & displacement, fi)
            Else
                ' File names within one folder are distinct, so the name alone serves as a unique
                ' key.
                SortList.Add(fi.Name, fi)
            End If
            displacement += 1
        Next
        Dim de As IDictionaryEnumerator = SortList.GetEnumerator()
        Dim DoList As Object
        Dim actualRow As Long
        While de.MoveNext()
            DoList = de.Current

            ' Saves the first row of this file before importActualFile advances row. The file name
            ' then goes on that first row.
            actualRow = row

            ' The file name is written only for files that imported successfully. Its column comes
            ' from columnCount as set by this file's last line.
            If importActualFile(ImportDirectory & "\" & DoList.Value.name, row, col) Then
                excelHelper.ActiveSheetSetCellTextRef(actualRow, col + columnCount + 1, DoList.Value.name)
            End If
        End While

        If row > templateStructure.WelneNex_DataEndRow Then
            cleard.ClearData(True, zClearData.clearDataOtion.LinesOnly, row)
        End If
        cleard = Nothing
    End Sub


    ''' <summary>
    ''' Returns True only when the whole read loop ends without an exception. It returns False when
    ''' the fixed-width spec is longer than the first line, or when reading fails.
    ''' </summary>
    Public Function importActualFile(FileName As String, ByRef row As Long, col As Long)
        importActualFile = False

        LastErrorPosition2 = "importActualFile: stage 1 " & FileName

        Dim parser As GenericParsing.GenericParser = New GenericParsing.GenericParser()
        With parser
            .SetDataSource(FileName)
            .StripControlChars = True
            .TrimResults = True
            If fileSkipXlines = True Then
                ' When the setting is on, exactly one leading row is skipped, whatever its value.
                .SkipStartingDataRows = 1
            End If
        End With


        ' Settings delimited options
        Dim doDelimited As Boolean = True
        If Not IsNothing(fileFixedSpec) Then
            If fileFixedSpec <> "" Then
                doDelimited = False
            End If
        End If
        If doDelimited = True Then
            LastErrorPosition2 = "importActualFile: stage 2 Settings delimited options"
            parser.TextFieldType = FieldType.Delimited

            Dim settingsByRange As String
            settingsByRange = sheetSettings.GetSettingByRangeWithConversion("A33")
            Dim settingsByRange_fileDelimitWith As String = settingsByRange
            settingsByRange = sheetSettings.GetSettingByRangeWithConversion("A35")
            Dim settingsByRange_fileTextQuailifier As String = settingsByRange

            ' Only these exact setting values are recognised, and any other value falls back to a
            ' comma.
            Select Case fileDelimitWith
                Case "|"
                    parser.ColumnDelimiter = CChar("|")
                Case "Semicolon"
                    parser.ColumnDelimiter = CChar(";")
                Case "Tab"
                    parser.ColumnDelimiter = CChar(vbTab)
                Case Else
                    parser.ColumnDelimiter = CChar(",")
            End Select

            Select Case fileTextQuailifier
                Case """"
                    parser.TextQualifier = CChar("""")
                Case "'"
                    parser.TextQualifier = CChar("'")
                Case Else

                    parser.TextQualifier = CChar("")
            End Select
        Else
            LastErrorPosition2 = "importActualFile: stage 3 Settings Fixed Liength options"
            parser.TextFieldType = FieldType.FixedWidth
            ' Only the first line is read, and only to measure its length against the fixed-width
            ' spec.
            Dim sr As New StreamReader(FileName)
            Dim line As String = ""
            line = sr.ReadLine
            sr.Close()
            Dim actalLen As Long = Len(line)
            Dim Total As Long = 0
            ' The comma count sets the array's upper bound. For "5,10,3" there are 2 commas,
            ' giving 3 slots.
            Dim ParamCount As Long = Tools.Text.CountCertainLetters(fileFixedSpec, ",")
            Dim fileFixedSpec_vals() As Integer = New Integer(CInt(ParamCount)) {}

            Dim singleParam As String = ""
            Dim parseParams As String = ""
            Dim ParamIndex As Long = 0
            ' A trailing comma is appended so that the last width is also followed by a delimiter.
            ' The loop stops when ExtractCode returns an empty string.
            parseParams = fileFixedSpec & ","
            singleParam = Tools.Text.ExtractCode(parseParams, True, ",")
            Do While singleParam <> ""
                fileFixedSpec_vals(ParamIndex) = CInt(ConvertStringToDouble(singleParam))
                ' Total is the sum of the widths, so "5,10,3" gives 18.
                Total += ConvertStringToDouble(singleParam)
                ParamIndex += 1
                singleParam = Tools.Text.ExtractCode(parseParams, True, ",")
            Loop

            If actalLen > Total Then
                ReDim Preserve fileFixedSpec_vals(ParamCount + 1)
                fileFixedSpec_vals(ParamIndex) = CInt(actalLen - Total)
            End If

            ' A first line of 15 characters against a Total of 18 stops the import here, before
            ' any row is written, and the function returns False.
            If actalLen < Total Then
                MsgBox("The fixed length specification in system settings (" & Total & ") is longer than the actual file line length of " & actalLen)
                Exit Function
            End If
            parser.ColumnWidths = fileFixedSpec_vals
        End If

        Try
            While parser.Read()
                Try
                    Dim startCol As Long = col
                    ' This is recalculated for every line, so lines of different lengths each
                    ' write all of their own fields.
                    columnCount = parser.ColumnCount - 1
                    For i2 As Integer = 0 To columnCount
                        Dim val As String
                        val = parser(i2)
                        val = val.Replace("�", "£")
                        excelHelper.ActiveSheetSetCellTextRef(row, startCol, val)
                        startCol += 1
                    Next i2
                    ' The row advances only after the whole line is written. If a line throws
                    ' partway, the cells already written stay, and the next line is written over
                    ' the same row.
                    row += 1

                Catch ex As Exception
                    MsgBox("Line " & ex.Message & " is invalid.  Skipping.  File:" & FileName)
                End Try
            End While

            importActualFile = True
        Catch ex As Exception
            MsgBox("Error " & ex.Message & " is invalid format.  File:" & FileName & vbCrLf & vbCrLf & "Check fixed file specification in [Setup] and  against the actual file.")

        End Try

        parser = Nothing


    End Function
End Class
