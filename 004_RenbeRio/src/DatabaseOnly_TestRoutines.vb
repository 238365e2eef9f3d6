''' <summary>
''' Builds fragments of SQL text from one tagged cell value at a time, either as a bare value for an
''' insert's value list or as a name=value assignment for an update's set list.
''' </summary>
Public Class zTestDatabaseSundryItems

    ''' <summary>
    ''' Returns the value formatted for the tag's data type, led by a comma unless FieldCount is 0,
    ''' so a caller can append fields in order with the count of fields already written; for example
    ''' FieldCount 2 with a number tag and "12.5" gives ",12.5". A data type not listed below
    ''' returns an empty string with no comma.
    ''' </summary>
    Public Function AddSQLfield(ByVal ValueToSave As Object, ByVal Tag As zTag, ByVal FieldCount As Long) As String

        Dim result As String = ""
        Dim Comma As String = ""

        ' Only the first field (FieldCount 0) is written without a leading comma; any positive
        ' count adds one.
        If FieldCount > 0 Then Comma = ","

        Select Case Tag.DataTypeID

            ' Memo values are handled as text here, passing the tag's text length and True to
            ' Tools.SQL.CleanTextForSQL, which supplies the whole value text.
            Case dataType.tText,
                 dataType.tMemo

                '================================================================================================ Text
                LastErrorPosition2 = "AddSQLfield : Text : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                result = Comma &
                    Tools.SQL.CleanTextForSQL(ValueToSave,
                                              Tag.TextLength,
                                              True) & ""

            Case dataType.tYesNo10

                '================================================================================================ Yes/No
                LastErrorPosition2 = "AddSQLfield : Yes/No : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                ' Only the first character decides: it is upper-cased, and "Y" or "T" means true,
                ' so "yes", "True" and "t" all give 1, while "No", "0", "-1" or an empty value
                ' give 0.
                If Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "Y" Or
                   Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "T" Then

                    result = Comma & "1"
                Else
                    result = Comma & "0"
                End If

            ' Same test as above, but true is written as -1 rather than 1; false is still 0.
            Case dataType.tYesNo_10

                '================================================================================================ Yes/No
                LastErrorPosition2 = "AddSQLfield : Yes/No : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                If Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "Y" Or
                   Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "T" Then

                    result = Comma & "-1"
                Else
                    result = Comma & "0"
                End If

            ' In this method the T/F type writes 1 or 0, the same as the 1/0 type; UpdateSQLfield
            ' writes True or False for it instead.
            Case dataType.tYesNoTF

                '================================================================================================ Yes/No
                LastErrorPosition2 = "AddSQLfield : Yes/No : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                If Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "Y" Or
                   Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "T" Then

                    result = Comma & "1"
                Else
                    result = Comma & "0"
                End If


            Case dataType.tDouble,
                 dataType.tInteger,
                 dataType.tCurrency

                '================================================================================================ Number
                LastErrorPosition2 = "AddSQLfield : Number : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                ' Text, integer and currency values all go through Globals.ConvertStringToDouble,
                ' and the returned number is concatenated straight into the string.
                result = Comma & Globals.ConvertStringToDouble(ValueToSave)

            ' When the value is Nothing no date is written and the result stays empty, with no
            ' leading comma, so the caller gets nothing for this field.
            Case dataType.tDate,
                 dataType.tDateBlank

                '================================================================================================ Date
                If Not IsNothing(ValueToSave) Then

                    LastErrorPosition2 = "AddSQLfield : Date : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                    ' Tools.SQL.QueryDate is passed 0 and False along with the value and returns
                    ' the date text used in the statement.
                    result = Comma & Tools.SQL.QueryDate(ValueToSave,
                                                         0,
                                                         False)

                End If

        End Select

        Return result

    End Function


    ''' <summary>
    ''' Builds one assignment for an update's set list in the form [comma]prefix+VF_Name=value,
    ''' using the same data type rules as AddSQLfield. For example prefix "t.", VF_Name "Amount",
    ''' FieldCount 1 and a number tag with "3" gives ",t.Amount=3".
    ''' </summary>
    Public Function UpdateSQLfield(ByVal VF_Name As String,
                                   ByVal ValueToSave As Object,
                                   ByVal Tag As zTag,
                                   ByVal prefix As String,
                                   ByVal FieldCount As Long) As String


        Dim result As String = ""

        ' An empty field name returns an empty string straight away, whatever the value or type,
        ' so no assignment is written for that field.
        If VF_Name <> "" Then

            Dim Comma As String = ""

            If FieldCount > 0 Then Comma = ","

            Select Case Tag.DataTypeID

                ' Memo values are handled as text here, the same as in AddSQLfield.
                Case dataType.tText,
                     dataType.tMemo

                    '================================================================================================ Text
                    LastErrorPosition2 = "UpdateSQLfield : Text : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                    result = Comma &
                            prefix &
                            VF_Name & "=" &
                            Tools.SQL.CleanTextForSQL(ValueToSave,
                                                      Tag.TextLength,
                                                      True) & ""

                Case dataType.tYesNo10
                    '================================================================================================ Yes/No
                    LastErrorPosition2 = "UpdateSQLfield : Yes/No : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                    ' A first letter of "Y" or "T", in either case, means true.
                    If Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "Y" Or
                       Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "T" Then

                        result = Comma &
                            prefix &
                            VF_Name & "=1"
                    Else
                        result = Comma &
                            prefix &
                            VF_Name & "=0"
                    End If

                Case dataType.tYesNo_10
                    '================================================================================================ Yes/No
                    LastErrorPosition2 = "UpdateSQLfield : Yes/No : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                    ' True is written as =-1 for this type and false as =0.
                    If Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "Y" Or
                       Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "T" Then

                        result = Comma &
                            prefix &
                            VF_Name & "=-1"
                    Else
                        result = Comma &
                            prefix &
                            VF_Name & "=0"
                    End If

                Case dataType.tDouble,
                     dataType.tInteger,
                     dataType.tCurrency

                    '================================================================================================ Number
                    LastErrorPosition2 = "UpdateSQLfield : Number : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                    ' The prefix is placed in front of the field name, not the value.
                    result = Comma &
                            prefix &
                            VF_Name & "=" & Globals.ConvertStringToDouble(ValueToSave)

                Case dataType.tDate,
                     dataType.tDateBlank

                    '================================================================================================ Date
                    If Not IsNothing(ValueToSave) Then

                        LastErrorPosition2 = "UpdateSQLfield : Date : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                        result = Comma &
                            prefix &
                            VF_Name & "=" &
                            Tools.SQL.QueryDate(ValueToSave,
                                                0,
                                                False)

                    End If

                ' Unlike AddSQLfield, this type writes the words True and False rather than 1 and
                ' 0.
                Case dataType.tYesNoTF

                    '================================================================================================ Yes/No
                    LastErrorPosition2 = "UpdateSQLfield : Yes/No : " & Tag.PostransName & " : " & Tag.SQLName & " = " & ValueToSave

                    If Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "Y" Or
                       Microsoft.VisualBasic.UCase(Left$(ValueToSave, 1)) = "T" Then

                        result = Comma &
                            prefix &
                            VF_Name & "=True"
                    Else
                        result = Comma &
                            prefix &
                            VF_Name & "=False"
                    End If

            End Select

        End If

        Return result

    End Function

End Class

''' <summary>
''' Reads codes from the active sheet for the current template row, either as a run down one column
''' or as a single given item.
''' </summary>
Public Class extractCommon
    'Collection of common template_relative extraction subroutines 
    'which are not coupled to the rest of the classes and main form

    'New method used to obtain single values from a list (e.g. from item code, account code, etc)
    'If the required row no (Supplier Code in example below) is obtained from a column in the WelneNex table
    'and we wish to obtain ALL of the data from the list on that row (e.g. If we are processing a list of invoices with multiple transactions for each invoice)
    'select where ListNoColumnID (e.g. RowColumnSupplierInvoiceRowNo) is in a column and GetDataFromListFlg is true
    'The routine will read all of the consecutive codes in the list starting with the currently selected row in the WelneNex spreadsheet.
    'A zero length string must be in the column which follows the last relevent row in the list
    Public Function GetCodeList(ByVal ListNoColumnID As Long,
                                ByVal GetDataFromListFlg As Boolean,
                                ByRef result() As String,
                                Optional ByVal GetSingleItem As String = "",
                                Optional ByVal TestToSeeIfWeHaveAList As Boolean = False) As Boolean

        ' Stays False unless one of the two branches below fills result; the caller gets False
        ' with result untouched otherwise.
        Dim found As Boolean = False

        ' A column number of 0 means the tag ID has no column and stops list reading below.
        Dim ListNoColumnNo As Long = templateStructure.tagDefinitions.GetTagColumnByID(ListNoColumnID)

        'Get the current spreadsheet row number
        Dim RowNoRef As Long = templateStructure.RowCurrent

        'If we are just testing to see if we have a valid list before we start and then process each item of that list individually then:
        If TestToSeeIfWeHaveAList Then
            ' List mode is forced only when the tag has a column, no single item was asked for,
            ' and the current row's cell in that column is not empty.
            If ListNoColumnNo > 0 And GetSingleItem = "" Then
                Dim possibleList As String = excelHelper.ActiveSheetGetCellTextByRef(RowNoRef, ListNoColumnNo)
                'If we have a valid list then set GetDataFromListFlg to true 
                'so we read the whole list below
                If possibleList <> "" Then GetDataFromListFlg = True
            End If
        End If

        'if there is already a value in the filter (which we will not change) then write out the current line of existing filters to VBA file
        templateStructure.filterDefinitions.WriteFilterLine(False, True)

        ' Filter writing is done in both modes, before any codes are read.
        If GetDataFromListFlg Then
            'If we wish to obtain all of the codes from a list in the spreadsheet
            'set GetListFlg = TRUE

            'extract all of the consequtive code numbers from the list
            'into the result() array
            'if we find a blank then exit

            'the ListNoColumnNo is the column in the currently selected row which contains the row number of the start of the current list
            If ListNoColumnNo = 0 Then Exit Function

            ' The first code comes from the current row, so the list starts at the selected row
            ' and runs downward.
            Dim Code As String = excelHelper.ActiveSheetGetCellTextByRef(RowNoRef, ListNoColumnNo)
            Call Tools.Text.ExtractCodeIfNeedBe(Code, ",")

            Dim List As String = ""
            ' Reading stops at the first empty cell; for rows "A1", "B2", "" the list becomes
            ' "A1,B2," and the loop ends after three reads.
            While Code <> ""
                List = List + Code + ","
                RowNoRef = RowNoRef + 1
                Code = excelHelper.ActiveSheetGetCellTextByRef(RowNoRef, ListNoColumnNo)
                Call Tools.Text.ExtractCodeIfNeedBe(Code, ",")
            End While
            Dim separators(0) As String
            separators(0) = ","
            ' RemoveEmptyEntries drops the trailing empty piece, so "A1,B2," gives {"A1","B2"}; a
            ' code that itself holds a comma is split into separate entries.
            result = List.Split(separators, StringSplitOptions.RemoveEmptyEntries)

            ' Found is True even when the first cell was empty, in which case result is an empty
            ' array.
            found = True

        Else
            'We don't wish to extract all of the code numbers in a list

            'If GetSingleItem is not-blank then we have been asked to particularly process a single item row no so
            'simply extract this value into the results() array
            If GetSingleItem <> "" Then
                ' The single item goes through the same split, so "X" gives {"X"} and "X,Y" gives
                ' two entries.
                Dim List As String = GetSingleItem + ","
                Dim separators(0) As String
                separators(0) = ","
                result = List.Split(separators, StringSplitOptions.RemoveEmptyEntries)

                found = True

            End If
        End If

        ' Returns False when neither list mode nor a single item applies, leaving result
        ' unchanged.
        Return found
    End Function

End Class
