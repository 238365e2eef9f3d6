''' <summary>
''' The template's own settings, kept in the comment of cell A1 so they travel with the sheet. The
''' comment is plain text, one item per line (CR LF between lines):
'''   line 1   the template type code, e.g. XEROTRANS (read alone by GetTemplateTypeInCellA1 and
'''            by the [Support] button, which takes the comment up to the first CR LF)
'''   H=...    HeaderCursorPath, a comma list of header cells, e.g. H=C2,C3,C4
'''   L=...    LineCursorPath, a comma list of line columns, e.g. L=B,C,D
'''   nn=...   numbered setting nn, e.g. 14=True, 63=Exclusive, 50=1,10,20
''' Booleans are written True/False. A setting not present reads as "" or False. Values are read
''' once per sheet into a cache; SetSettingA1 changes the cache and Save writes the comment back.
''' </summary>
Public Class zA1SheetSettings
    Enum a1DataTypes
        a1boolean
        a1String
    End Enum

    ''' <summary>
    ''' Numbered settings known by name. XE_INPUT_XML_SERVER is the file-import column
    ''' ("Import: Import Col", setting 45): when it is set the [File] button is shown.
    ''' </summary>
    Enum cellA1Settings
        XE_INPUT_XML_SERVER = 45
    End Enum

    ''' <summary>
    ''' Journal (NOM tab) settings, valued with the IDs the setup window stores them under.
    ''' </summary>
    Enum SETTINGS
        _5SILENT_MODE = 13
        _6SHOW_TRANSACTION_SUMMARY = 14
        _10MUSTHAVETRACKING1 = 8
        _11MUSTHAVETRACKING2 = 9
    End Enum

    Private Const HeaderPathKey As String = "H"
    Private Const LinePathKey As String = "L"

    Private CacheLoaded As Boolean = False
    ''' <summary>
    ''' Workbook!sheet the cache was read from; a different active sheet makes the next read reload.
    ''' </summary>
    Private CacheSheetName As String = ""
    Private TemplateType As String = ""
    Private _HeaderCursorPath As String = ""
    Private _LineCursorPath As String = ""
    Private Values As New SortedDictionary(Of Long, String)

    ''' <summary>
    ''' The type code on the first line of A1's comment. A sheet without the comment gives the text
    ''' typed in A1 itself, which is how a new template names its type before Save writes it.
    ''' </summary>
    Public Function GetTemplateTypeInCellA1() As String
        Dim comment As String = NullToBlank(excelHelper.ActiveSheetGetCellCommentRef(1, 1), "")
        If comment <> "" Then
            Return Trim(comment.Replace(vbCr, "").Split(CChar(vbLf))(0))
        End If
        Return Trim(NullToBlank(excelHelper.ActiveSheetGetCellTextByRef(1, 1), ""))
    End Function

    Private Sub LoadIfNeedBe()
        Dim SheetName As String = excelHelper.Excel.ActiveWorkbook.Name & "!" & excelHelper.ActiveSheetGetName()
        If CacheLoaded And SheetName = CacheSheetName Then Exit Sub

        LastErrorPosition2 = "zA1SheetSettings load"
        Values.Clear()
        _HeaderCursorPath = ""
        _LineCursorPath = ""
        TemplateType = GetTemplateTypeInCellA1()

        Dim comment As String = NullToBlank(excelHelper.ActiveSheetGetCellCommentRef(1, 1), "")
        Dim lines() As String = comment.Replace(vbCr, "").Split(CChar(vbLf))
        ' Line 0 is the type code; every later line is key=value, split at the first "=".
        For i As Integer = 1 To lines.Length - 1
            Dim pos As Integer = InStr(lines(i), "=")
            If pos > 1 Then
                Dim key As String = Trim(Left(lines(i), pos - 1))
                Dim value As String = Mid(lines(i), pos + 1)
                Select Case UCase(key)
                    Case HeaderPathKey
                        _HeaderCursorPath = value
                    Case LinePathKey
                        _LineCursorPath = value
                    Case Else
                        If IsNumeric(key) Then Values(CLng(key)) = value
                End Select
            End If
        Next
        CacheSheetName = SheetName
        CacheLoaded = True
    End Sub

    Public Sub ClearCache()
        CacheLoaded = False
    End Sub

    Public Sub ReRead()
        ClearCache()
        LoadIfNeedBe()
    End Sub

    ''' <summary>
    ''' Booleans come back as a Boolean (False when not set). Strings come back as the stored text.
    ''' CommaDelimited marks a value that is itself a comma list (the fixed-width spec); one line
    ''' per setting keeps its commas intact, so it is stored as typed.
    ''' </summary>
    Public Function GetSettingA1(ByVal ID As Long, ByVal dataType As a1DataTypes, Optional ByVal CommaDelimited As Boolean = False) As Object
        LoadIfNeedBe()
        Dim value As String = ""
        If Values.ContainsKey(ID) Then value = Values(ID)
        If dataType = a1DataTypes.a1boolean Then
            Return IsTrueText(value)
        End If
        Return value
    End Function

    Public Sub SetSettingA1(ByVal ID As Long, ByVal value As Object, ByVal dataType As a1DataTypes, Optional ByVal CommaDelimited As Boolean = False)
        LoadIfNeedBe()
        If dataType = a1DataTypes.a1boolean Then
            Values(ID) = IIf(IsTrueText(NullToBlank(value, "")), "True", "False")
        Else
            ' A value must stay on its own line of the comment.
            Values(ID) = NullToBlank(value, "").Replace(vbCr, "").Replace(vbLf, "")
        End If
    End Sub

    ''' <summary>
    ''' "True", "T", "Yes", "Y", "1" and "-1" (any case; a Boolean True arrives as "True") count as
    ''' set; anything else, and blank, as not set.
    ''' </summary>
    Private Function IsTrueText(ByVal value As String) As Boolean
        Select Case UCase(Trim(value))
            Case "TRUE", "T", "YES", "Y", "1", "-1"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Names the template type for the next Save; MakeNewSheet calls it before the first Save.
    ''' </summary>
    Public Sub SetA1Tag(ByVal TypeCode As String)
        LoadIfNeedBe()
        TemplateType = Trim(TypeCode)
    End Sub

    Public ReadOnly Property HeaderCursorPath As String
        Get
            LoadIfNeedBe()
            Return _HeaderCursorPath
        End Get
    End Property

    Public ReadOnly Property LineCursorPath As String
        Get
            LoadIfNeedBe()
            Return _LineCursorPath
        End Get
    End Property

    ''' <summary>
    ''' Writes the type code, cursor paths and all numbered settings back into A1's comment. A path
    ''' left out (Nothing) keeps its current value; "" clears it.
    ''' </summary>
    Public Sub Save(Optional ByVal headerPath As String = Nothing, Optional ByVal linePath As String = Nothing)
        LoadIfNeedBe()
        If Not IsNothing(headerPath) Then _HeaderCursorPath = Trim(headerPath)
        If Not IsNothing(linePath) Then _LineCursorPath = Trim(linePath)

        Dim sb As New System.Text.StringBuilder
        sb.Append(TemplateType)
        sb.Append(vbCrLf & HeaderPathKey & "=" & _HeaderCursorPath)
        sb.Append(vbCrLf & LinePathKey & "=" & _LineCursorPath)
        For Each kvp As KeyValuePair(Of Long, String) In Values
            sb.Append(vbCrLf & kvp.Key & "=" & kvp.Value)
        Next
        LastErrorPosition2 = "zA1SheetSettings save"
        excelHelper.ActiveSheetSetCellCommentRef(1, 1, sb.ToString, False)
    End Sub

    ''' <summary>
    ''' First-time values for a sheet whose setup has never been saved, written straight to A1:
    ''' the summary before posting, with its nominal, tracking and item breakdowns.
    ''' </summary>
    Public Sub SetDefaults()
        LoadIfNeedBe()
        SetSettingA1(SETTINGS._6SHOW_TRANSACTION_SUMMARY, True, a1DataTypes.a1boolean)
        SetSettingA1(settingsUI.a15_overrideSettingShowNominal, True, a1DataTypes.a1boolean)
        SetSettingA1(settingsUI.a16_overrideSettingShowTracking, True, a1DataTypes.a1boolean)
        SetSettingA1(settingsUI.a18_overrideSettingShowProductItem, True, a1DataTypes.a1boolean)
        Save()
    End Sub
End Class
