''' <summary>
''' Splits the text of a tag cell, or the first line of its comment, into the tag name and the
''' option markers the Tags window appends to it: "^" in-cell searching, "'" don't trim and
''' NoClearChar ("!") don't clear the header cell on [Clear]. For example "TLAcc^'" gives the name
''' "TLAcc" with InCellSearchingEnabled and doNotTrim set.
''' </summary>
Public Class zTagNameOption
    Private Const InCellSearchChar As String = "^"
    Private Const DoNotTrimChar As String = "'"

    Public InCellSearchingEnabled As Boolean = False
    Public headerCellDontClearEnabled As Boolean = False
    Public doNotTrim As Boolean = False

    ''' <summary>
    ''' Reads the markers into the flags, then returns part idx: 0 is the tag name with the markers
    ''' removed, any other index returns the markers found, in the order ^ ' !.
    ''' </summary>
    Public Function getTagName(ByVal cellText As String, ByVal idx As Integer) As String
        Dim TagName As String = NullToBlank(cellText, "")
        Dim markers As String = ""

        InCellSearchingEnabled = TagName.Contains(InCellSearchChar)
        doNotTrim = TagName.Contains(DoNotTrimChar)
        headerCellDontClearEnabled = TagName.Contains(NoClearChar)

        If InCellSearchingEnabled Then markers = markers & InCellSearchChar
        If doNotTrim Then markers = markers & DoNotTrimChar
        If headerCellDontClearEnabled Then markers = markers & NoClearChar

        TagName = TagName.Replace(InCellSearchChar, "").Replace(DoNotTrimChar, "").Replace(NoClearChar, "")
        ' A comment line read from Excel may still end in a carriage return.
        TagName = Trim(TagName.Replace(vbCr, "").Replace(vbLf, ""))

        If idx = 0 Then Return TagName
        Return markers
    End Function
End Class
