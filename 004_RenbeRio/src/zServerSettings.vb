Public Class zServerSettings

    ''' <summary>
    ''' Both file names begin with a backslash because they are appended directly to directory
    ''' paths: the settings file to the network directory, the log to the local working directory.
    ''' </summary>
    Const settingsFilename As String = "\ServerSettings.txt"
    Const settingsCustomError As String = "\Definitions_CustomErrors.txt"

    ''' <summary>
    ''' Accumulates every log line for the lifetime of this instance; LogWrite writes the whole text
    ''' out each time.
    ''' </summary>
    Private LogTxt As String = ""
    ''' <summary>
    ''' Set only by LogAddError; processUserDefineFields checks it after applying the settings to
    ''' decide whether to warn the user.
    ''' </summary>
    Private HasError As Boolean = False

    ''' <summary>
    ''' Saves the new settings text to the shared network file, then clears the record of which type
    ''' code was last warned about, so errors in the new settings are reported again. It also tells
    ''' the sheet design and installation code about the change.
    ''' </summary>
    Public Function processServerSettings(NewData As String) As Boolean

        Tools.file.WriteTextToFile(settings.NetWorkDirectory & settingsFilename, NewData, -1, -1)
        zServer_SettingsErrorShownForTypeCode = ""
        templateStructControl.ChgSheetDesignContentsHasChanged()
        installation.setCommonNetworkPath(NewData)

    End Function

    ''' <summary>
    ''' Reads the network settings file, if it exists, and applies its rules for one type code. It
    ''' logs the raw file, writes the log locally and, if any line logged an error, warns the user
    ''' once per type code.
    ''' </summary>
    Public Function processUserDefineFields(TypeCode As String)

        If My.Computer.FileSystem.FileExists(settings.NetWorkDirectory & settingsFilename) Then

            Dim tmp As String = ""
            Tools.file.ReadFileToText(settings.NetWorkDirectory & settingsFilename, tmp)

            LogAdd("============== Settings on Server ================ ")
            LogAdd(tmp)
            LogAdd(" ============== Applying customised settings " & Now & " ================")

            ' This is a cheap case-insensitive pre-check: if the type code appears nowhere in the
            ' file, no line is parsed, but the log is still written.
            If InStr(tmp, UCase(TypeCode), CompareMethod.Text) > 0 Then
                ApplyNewChanges(tmp, TypeCode)
            End If

            LogWrite()

            If HasError Then
                ' The shared variable holds the last type code warned about. Repeated calls for
                ' the same type code stay silent until processServerSettings resets it to "".
                If zServer_SettingsErrorShownForTypeCode <> UCase(TypeCode) Then
                    zServer_SettingsErrorShownForTypeCode = UCase(TypeCode)
                    If MsgBox("An Error has occurred When setting customised fields." & vbNewLine & vbNewLine &
                              "A log of errors will be shown, And the web page which explains this setup." & vbNewLine & vbNewLine &
                              "WelneNex will work fine, but any customised fields specified may Not function properly until setting issues are resolved.",
                        vbCritical, ApplicationName) Then
                        LogShow(True)
                    End If
                End If
            End If
        End If
    End Function

    Private Sub ApplyNewChanges(NewData As String, TypeCode As String)
        ' Only the text inside the customTags section is treated as rules. Each line is split on
        ' carriage returns and passed through StripHidden, and lines of four characters or fewer
        ' are skipped.
        Dim Ss As String = Tools.Tags.HTMLGetSectionFromTag("customTags", NewData, "", 0)
        Dim fields() As String = Ss.Split(New String() {vbCr}, StringSplitOptions.RemoveEmptyEntries)
        For Each line In fields
            line = Tools.Text.StripHidden(line, 0)
            If Len(line) > 4 Then
                ' Padding with twelve pipes gives short lines empty trailing columns. For example,
                ' "COPY|ALL|INV|xxUser1|New" splits into seventeen entries: 0-4 filled and 5-16 empty.
                line = line & "||||||||||||"
                Dim FieldsToProces() As String = line.Split(New String() {"|"}, StringSplitOptions.None)
                LogAdd("")
                ' Column 1 limits a line to one company: it must match the current company code,
                ' or be blank or "ALL", otherwise the line is ignored without logging.
                If UCase(FieldsToProces(1)) = renbeRio.getCurrentCompanyOLECode() Or FieldsToProces(1) = "" Or UCase(FieldsToProces(1)) = "ALL" Then
                    Select Case UCase(FieldsToProces(0))
                        Case "EDIT"
                            processEDIT(FieldsToProces, line, TypeCode)
                        Case "COPY"
                            processCOPY(FieldsToProces, line, TypeCode)
                        Case Else
                            ' Any command starting with REM is a comment and is skipped without
                            ' raising an error.
                            If Not Left(UCase(FieldsToProces(0)), 3) = "REM" Then
                                LogAddError("ERROR: Line command not recognised '" & FieldsToProces(0) & "'")
                            End If
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies one EDIT line to an existing tag when column 2 matches the type code. Columns 3-11
    ''' give the tag name, data type, size, field name, short name, description, options, lookup ID
    ''' and lookup list.
    ''' </summary>
    Private Function processEDIT(FieldsToProces() As String, line As String, TypeCode As String)
        setLastPos("", "processEDIT line '" & line & "'")
        Dim TypeCodeAction As String = Trim(FieldsToProces(2))
        LogAdd("   Line:" & line)
        If UCase(TypeCode) = UCase(TypeCodeAction) Then
            Dim typeAttributeTxt As String = Trim(FieldsToProces(3))
            Dim typeDataTypeTxt As String = Trim(FieldsToProces(4))
            ' Val returns 0 for non-numeric text, so a blank or invalid size becomes 0.
            Dim propertySize As Long = CLng(Val(Trim(FieldsToProces(5))))
            Dim propertySageName As String = Trim(FieldsToProces(6))
            Dim propertyShortName As String = Trim(FieldsToProces(7))
            Dim propertyDescription As String = Trim(FieldsToProces(8))
            Dim propertyOptions As String = Trim(FieldsToProces(9))
            Dim propertyConversion As String = Trim(FieldsToProces(10))
            Dim propertyLookupList As String = Trim(FieldsToProces(11))
            Dim propertyConversionID As Long = CLng(Val(propertyConversion))
            Dim typeDataTypeID As Long = 0

            Dim tmp As zTag = templateStructure.tagDefinitions.GetTagByName(typeAttributeTxt, True)
            If Not IsNothing(tmp) Then
                ' Only the first two letters of the data type text matter, so "Date" and "DAT"
                ' both map to the same ID.
                Select Case Left(UCase(typeDataTypeTxt), 2)
                    Case "DA"
                        typeDataTypeID = 2
                    Case "DO"
                        typeDataTypeID = 3
                    Case "IN"
                        typeDataTypeID = 5
                    Case "TE"
                        typeDataTypeID = 6
                    Case "YE"
                        typeDataTypeID = 9
                    Case "ME"
                        typeDataTypeID = 8
                    Case Else
                        LogAddError("ERROR: DataType not recognised " & typeDataTypeTxt)
                        Exit Function
                End Select
                With tmp
                    .TextLength = propertySize
                    .ConID = propertyConversionID
                    .DataTypeID = typeDataTypeID
                    .Description = propertyDescription
                    .SQLName = propertySageName
                    .ShortName = propertyShortName
                    .ConversionList = propertyLookupList
                End With
            Else
                LogAddError("ERROR: Failed to find type '" & typeAttributeTxt & "'")
                ' Leaving here skips the detail log, so only the line and the error are recorded.
                Exit Function
            End If
            LogAdd("      DataType:" & typeDataTypeTxt)
            LogAdd("      Size:" & propertySize)
            LogAdd("      Sage200FieldName:" & propertySageName)
            LogAdd("      ShortName:" & propertyShortName)
            LogAdd("      Description:" & propertyDescription)
            LogAdd("      Options:" & propertyOptions)
            LogAdd("      LookupID:" & propertyConversion)
            LogAdd("      LookupString:" & propertyLookupList)
        Else
            ' This logs the type code being processed, not the type code in the line.
            LogAdd("      Not:" & TypeCode)
        End If
    End Function

    ''' <summary>
    ''' Clones an existing tag under a new name and ID when column 2 matches the type code. Column 3
    ''' is the source tag and column 4 the new name.
    ''' </summary>
    Private Function processCOPY(FieldsToProces() As String, line As String, TypeCode As String)

        setLastPos("", "processCOPY line '" & line & "'")
        Dim TypeCodeAction As String = Trim(FieldsToProces(2))
        Dim AttributeTxt As String = Trim(FieldsToProces(3))
        Dim AttributeNewTxt As String = Trim(FieldsToProces(4))

        ' This check runs before the type code test, so a non-USER source is logged as an error
        ' even on lines for other type codes.
        If InStr(AttributeTxt, "USER", CompareMethod.Text) = 0 Then
            LogAddError("ERROR: You can only copy xxUserX fields")
            Exit Function
        End If

        If UCase(TypeCode) = UCase(TypeCodeAction) Then
            Dim typeObj As zTag = templateStructure.tagDefinitions.GetTagByName(AttributeTxt, True)
            LogAdd("   Line:" & line)
            If Not IsNothing(typeObj) Then
                Dim NewTagID As Long = 0
                Dim newTag As zTag = typeObj.clone
                ' The new ID comes from GetNextTagIDinRun, based on the source tag's ID, and is
                ' also used as the key in tagList.
                NewTagID = templateStructure.tagDefinitions.GetNextTagIDinRun(newTag.TagID)
                With newTag
                    .PostransName = AttributeNewTxt
                    .TagID = NewTagID
                End With
                templateStructure.tagDefinitions.tagList.Add(NewTagID, newTag)

                LogAdd("COPY " & TypeCodeAction & ":" & AttributeTxt & "->" & AttributeNewTxt)
            Else
                LogAddError("ERROR: Failed to find type '" & AttributeTxt & "' to copy")
            End If
        Else
            LogAdd("      Not:" & TypeCode)
        End If
    End Function

    Private Sub LogAdd(t As String)
        LogTxt = LogTxt & t & vbNewLine
    End Sub
    ''' <summary>
    ''' Same as LogAdd but also sets HasError, which triggers the user warning.
    ''' </summary>
    Private Sub LogAddError(t As String)
        LogTxt = LogTxt & t & vbNewLine
        HasError = True
    End Sub

    Private Sub LogWrite()
        ' Overwrites the local log file with the full accumulated text.
        Tools.file.WriteTextToFile(settings.LocalWokingDirectory & settingsCustomError, LogTxt, -1, -1)
    End Sub

    Public Sub LogShow(showWebPage As Boolean)
        ' Failures to open the browser or the log file are ignored, so showing help never raises
        ' an error.
        On Error Resume Next
        If showWebPage Then Tools.Internet.OpenURLInBrowser("http://www.support.example/b/id/49/Define-Sage-200-ObjectStore-Builder-customisations")
        If My.Computer.FileSystem.FileExists(settings.LocalWokingDirectory & settingsCustomError) Then
            ' Process.Start on a file path opens it with the application associated with its
            ' extension.
            System.Diagnostics.Process.Start(settings.LocalWokingDirectory & settingsCustomError)
        End If
    End Sub

End Class
