''' <summary>
''' One tag definition of a template type, loaded from the type's tag file by
''' templateStructure.loadTagsFromDB. ExcelColumnNo is filled when the tag row is read: 0 means the
''' tag is not on the sheet.
''' </summary>
Public Class zTag

    ''' <summary>
    ''' How ConversionList is read (ConID). Lookup lists are "Caption,LOOKUPCODE"; pair lists are
    ''' "CODE,Description,CODE,Description"; simple lists are "value,value". The BLANK variants
    ''' also accept an empty cell.
    ''' </summary>
    Public Enum conversionType
        none = 0
        Lookup = 1
        LookupBlank = 2
        StringPairList = 3
        StringPairListBlank = 4
        StringPairListnoDesc = 5
        StrParListBLANKnoDesc = 6
        SimpleList = 7
        SimpleListBLANK = 8
        SimpleListBLANKboolean = 9
        Calc = 10
    End Enum

    Public Property TagID As Long = 0
    Public Property PostransName As String = ""
    Public Property ShortName As String = ""
    Public Property SQLName As String = ""
    Public Property Description As String = ""
    Public Property ConversionList As String = ""
    Public Property TextLength As Long = 0
    Public Property ConID As Long = 0
    ''' <summary>
    ''' A value of the global dataType enum.
    ''' </summary>
    Public Property DataTypeID As Long = dataType.tText
    Public Property LookupAssociated As String = ""
    Public Property ModuleCode As String = ""
    Public Property DevNote As String = ""
    ''' <summary>
    ''' "Title|link" of the help page for the tag, as frmHelp lists it.
    ''' </summary>
    Public Property CellCommentWebSite As String = ""

    Public Property EOF As Boolean = False
    Public Property HeaderOnly As Boolean = False
    Public Property HeaderTab As Boolean = False
    Public Property ProVersion As Boolean = False
    Public Property SQLPrimaryKey As Boolean = False
    Public Property STOPcode As Boolean = False
    Public Property ProcessManuallyImport As Boolean = False
    ''' <summary>
    ''' Extract-only values (IDs, balances); imports never send them.
    ''' </summary>
    Public Property ReadOnlyValue As Boolean = False
    Public Property Hide As Boolean = False
    ''' <summary>
    ''' Tags window list: 1 Tab1, 2 Tab2, 3 Tab3; 0 lets header tags go to Tab3 and the rest to Tab1.
    ''' </summary>
    Public Property TabNo As Long = 0

    Public Property ExcelColumnNo As Long = 0

    Public ReadOnly Property ExcelColumnLetter As String
        Get
            If ExcelColumnNo <= 0 Then Return ""
            Return excelHelper.FuncGetColumnLetterFromNumber(ExcelColumnNo)
        End Get
    End Property

    Public Function clone() As zTag
        Return DirectCast(Me.MemberwiseClone(), zTag)
    End Function

    ''' <summary>
    ''' The type name shown in the Tags window, with the text length when one is set.
    ''' </summary>
    Public Function GetDataTypeNameExtendedTxt(ByVal showLength As Boolean) As String
        Dim txt As String
        Select Case DataTypeID
            Case dataType.tHeading : txt = "Heading"
            Case dataType.tDate, dataType.tDateBlank : txt = "Date"
            Case dataType.tDouble : txt = "Number"
            Case dataType.tCurrency : txt = "Money"
            Case dataType.tInteger : txt = "Whole number"
            Case dataType.tMemo : txt = "Memo"
            Case dataType.tYesNo10, dataType.tYesNoTF, dataType.tYesNo_10 : txt = "Yes/No"
            Case Else : txt = "Text"
        End Select
        If showLength And TextLength > 0 Then txt = txt & " (" & TextLength & ")"
        Return txt
    End Function

    ''' <summary>
    ''' The tag's switches as one line; the developer switches only while Ctrl is latched.
    ''' </summary>
    Public Function GetOptionsTxt(ByVal showDevOptions As Boolean, ByVal asHTML As Boolean) As String
        Dim opts As String = ""
        If HeaderOnly Then Tools.Text.addToList(opts, "Header only", ", ")
        If HeaderTab And Not HeaderOnly Then Tools.Text.addToList(opts, "Header or line", ", ")
        If ReadOnlyValue Then Tools.Text.addToList(opts, "Extract only", ", ")
        If SQLPrimaryKey Then Tools.Text.addToList(opts, "Key", ", ")
        If EOF Then Tools.Text.addToList(opts, "End of data", ", ")
        If showDevOptions Then
            If ProcessManuallyImport Then Tools.Text.addToList(opts, "Manual import", ", ")
            If STOPcode Then Tools.Text.addToList(opts, "STOP", ", ")
            Tools.Text.addToList(opts, "ID " & TagID, ", ")
        End If
        If opts = "" Then Return ""
        If asHTML Then Return "<small>" & opts & "</small>"
        Return opts
    End Function

    Public Function getModuleCodeDesc() As String
        Select Case UCase(ModuleCode)
            Case "" : Return ""
            Case "PRO" : Return "Needs the PRO licence"
            Case Else : Return "Needs module " & ModuleCode
        End Select
    End Function

    ''' <summary>
    ''' HTML listing of the values the tag accepts, or of the list it searches.
    ''' </summary>
    Public Function GetComversionListToText() As String
        If ConversionList = "" Then Return ""
        Dim list As String = ConversionList & ","
        Dim txt As String = ""
        Select Case ConID
            Case conversionType.Lookup, conversionType.LookupBlank
                Return "<b>Search</b>:" & Tools.Text.ExtractCode(list, True, ",") & "<br>" & vbCrLf
            Case conversionType.StringPairList, conversionType.StringPairListBlank, conversionType.StringPairListnoDesc, conversionType.StrParListBLANKnoDesc
                Do While Replace(list, ",", "") <> ""
                    Dim code As String = Trim(Tools.Text.ExtractCode(list, True, ","))
                    Dim desc As String = Trim(Tools.Text.ExtractCode(list, True, ","))
                    txt = txt & code & " <small>" & desc & "</small><br>"
                Loop
            Case conversionType.Calc
                Return "<b>Calculated</b>:" & ConversionList & "<br>" & vbCrLf
            Case Else
                Do While Replace(list, ",", "") <> ""
                    txt = txt & Trim(Tools.Text.ExtractCode(list, True, ",")) & "<br>"
                Loop
        End Select
        Return "<b>Values</b>:<br>" & txt & vbCrLf
    End Function

    Public Sub GetWebSiteCommentTxt(ByRef title As String, ByRef link As String)
        Dim t As String = CellCommentWebSite
        title = Trim(Tools.Text.ExtractCode(t, True, "|"))
        link = Trim(t)
    End Sub

    ''' <summary>
    ''' The description paired with code in a pair list, as "CODE,Description" when withCode is
    ''' set; "#INVALID" when the code is not in the list.
    ''' </summary>
    Public Function GetStringPairDescription(ByVal code As String, ByVal withCode As Boolean) As String
        Dim list As String = ConversionList & ","
        Do While Replace(list, ",", "") <> ""
            Dim c As String = Trim(Tools.Text.ExtractCode(list, True, ","))
            Dim desc As String = Trim(Tools.Text.ExtractCode(list, True, ","))
            If c <> "" And UCase(c) = UCase(Trim(NullToBlank(code))) Then
                If withCode Then Return c & "," & desc
                Return desc
            End If
        Loop
        Return "#INVALID"
    End Function

    ''' <summary>
    ''' Checks a cell value ("CODE" or "CODE,Description") against the pair list. When valid and
    ''' returnCode is set, value becomes the list's code.
    ''' </summary>
    Public Function GetStringPair_Validate(ByRef value As Object, ByVal returnCode As Boolean, ByRef Errors As String) As Boolean
        Dim code As String = Trim(NullToBlank(value))
        Tools.Text.ExtractCodeIfNeedBe(code, ",")
        Dim desc As String = GetStringPairDescription(code, True)
        If desc <> "#INVALID" Then
            If returnCode Then value = Tools.Text.ExtractCode(desc, False, ",")
            Return True
        End If
        Dim allowed As String = ""
        Dim list As String = ConversionList & ","
        Do While Replace(list, ",", "") <> ""
            Tools.Text.addToList(allowed, Trim(Tools.Text.ExtractCode(list, True, ",")), ", ")
            Tools.Text.ExtractCode(list, True, ",")
        Loop
        Errors = "'" & code & "' is not valid for " & PostransName & " (" & allowed & ")"
        Return False
    End Function

End Class
