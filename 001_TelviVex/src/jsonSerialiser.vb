Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' Builds the JSON text of one record field by field. add writes "name": value with a comma
''' before every field but the first of the record (New or StartNewRecord starts one). The caller
''' appends nested parts itself as raw text (addAppend/addAppendLine), with their own brackets and
''' leading comma; a leading comma is dropped while the record is still empty. getJson wraps the
''' text in braces as one object, getJsonSimple returns it as it is (e.g. array members).
''' </summary>
Public Class jsonSerialiser
    Private ReadOnly sb As New StringBuilder
    Private indentLevel As Integer = 0
    Private recordHasContent As Boolean = False

    ''' <summary>
    ''' Strings are quoted and escaped, Dates written as "yyyy-MM-dd", numbers and Booleans as JSON
    ''' values. With isRawJson the value is already JSON text and is written as given.
    ''' </summary>
    Public Sub add(name As String, value As Object, Optional isRawJson As Boolean = False)
        Dim valueText As String
        If isRawJson Then
            valueText = CStr(value)
        ElseIf TypeOf value Is Date Then
            valueText = JsonConvert.ToString(Format(value, "yyyy-MM-dd"))
        Else
            valueText = JsonConvert.ToString(value)
        End If
        startLine()
        If recordHasContent Then sb.Append(",")
        sb.Append(JsonConvert.ToString(name)).Append(": ").Append(valueText)
        recordHasContent = True
    End Sub

    Public Sub addAppend(rawText As String)
        sb.Append(dropLeadingComma(rawText))
        recordHasContent = True
    End Sub

    Public Sub addAppendLine(rawText As String)
        startLine()
        sb.Append(dropLeadingComma(rawText)).AppendLine()
        recordHasContent = True
    End Sub

    Public Sub indent()
        indentLevel += 1
    End Sub

    Public Sub indentBack()
        If indentLevel > 0 Then indentLevel -= 1
    End Sub

    Public Sub StartNewRecord()
        recordHasContent = False
    End Sub

    Public Function getJson() As String
        Return "{" & vbCrLf & getJsonSimple().TrimEnd(ControlChars.Cr, ControlChars.Lf) & vbCrLf & "}"
    End Function

    Public Function getJsonSimple() As String
        Return sb.ToString
    End Function

    Private Sub startLine()
        If sb.Length > 0 AndAlso sb(sb.Length - 1) <> ControlChars.Lf Then sb.AppendLine()
        sb.Append(Space(indentLevel * 2))
    End Sub

    Private Function dropLeadingComma(rawText As String) As String
        If Not recordHasContent AndAlso rawText.StartsWith(",") Then Return rawText.Substring(1)
        Return rawText
    End Function
End Class
