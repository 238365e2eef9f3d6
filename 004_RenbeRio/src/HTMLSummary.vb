''' <summary>
''' Builds the HTML fragment that frmSummary shows (zWindowManager puts settings.htmlStyle in front
''' of it). Lines go in as they are, so callers may embed their own markup. Tables take up to ten
''' columns; column settings are 1-based, are read when each header or row is written, and "L"/"R"
''' are the only alignments.
''' </summary>
Public Class HTMLSummary

    Private Const MaxCols As Integer = 10

    Private html As New System.Text.StringBuilder

    ''' <summary>
    ''' Percent of the window; 0 leaves the width to the browser.
    ''' </summary>
    Public TableWidth As Integer = 100
    Public TableBorder As Integer = 0

    Private headingBold As Boolean = False
    Private alignHeading(MaxCols) As String
    Private alignRow(MaxCols) As String
    Private widthPercent(MaxCols) As Long

    Public Sub New()
        For i As Integer = 1 To MaxCols
            alignHeading(i) = "L"
            alignRow(i) = "L"
        Next
    End Sub

    Public Property colAlignmentHeading(ByVal col As Integer) As String
        Get
            Return alignHeading(col)
        End Get
        Set(value As String)
            alignHeading(col) = UCase(value)
        End Set
    End Property

    Public Property colAlignmentRow(ByVal col As Integer) As String
        Get
            Return alignRow(col)
        End Get
        Set(value As String)
            alignRow(col) = UCase(value)
        End Set
    End Property

    ''' <summary>
    ''' 0 (the default) writes no width for the column.
    ''' </summary>
    Public Property colWidthsPercent(ByVal col As Integer) As Long
        Get
            Return widthPercent(col)
        End Get
        Set(value As Long)
            widthPercent(col) = value
        End Set
    End Property

    Public Sub StartSummary()
        html.Append("<div>")
    End Sub

    Public Sub EndSummary()
        html.Append("</div>")
    End Sub

    ''' <summary>
    ''' An empty line gives a blank line, which callers use as a spacer.
    ''' </summary>
    Public Sub AppendLine(ByVal txt As String)
        html.Append(txt & "<br>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' The title is bold and the value follows it, e.g. "<b>Date:</b> 01 Jan 2024".
    ''' </summary>
    Public Sub AppendLineWithTitle(ByVal title As String, ByVal value As Object)
        AppendLine("<b>" & title & "</b> " & CStr(value))
    End Sub

    Public Sub AddHTML(ByVal txt As String)
        html.Append(txt)
    End Sub

    Public Sub SetAllHeadingsBOLD()
        headingBold = True
    End Sub

    Public Sub SetAllColsRIGHT()
        For i As Integer = 1 To MaxCols
            alignHeading(i) = "R"
            alignRow(i) = "R"
        Next
    End Sub

    Public Sub TableStart()
        Dim widthTxt As String = ""
        If TableWidth > 0 Then widthTxt = " width=""" & TableWidth & "%"""
        html.Append("<table border=""" & TableBorder & """" & widthTxt & " cellspacing=""0"" cellpadding=""2"">" & vbCrLf)
    End Sub

    Public Sub TableEnd()
        html.Append("</table>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Columns are written up to the last non-empty heading, so callers pad with "".
    ''' </summary>
    Public Sub TableHeader(ByVal c1 As String, ByVal c2 As String, ByVal c3 As String, ByVal c4 As String, ByVal c5 As String,
                           ByVal c6 As String, ByVal c7 As String, ByVal c8 As String, ByVal c9 As String, ByVal c10 As String)
        Dim cells() As String = {c1, c2, c3, c4, c5, c6, c7, c8, c9, c10}
        headerCols = UsedCols(cells)
        html.Append("<tr>")
        For i As Integer = 1 To headerCols
            Dim txt As String = cells(i - 1)
            If headingBold Then txt = "<b>" & txt & "</b>"
            html.Append("<th" & CellAttributes(alignHeading(i), i) & ">" & txt & "</th>")
        Next
        html.Append("</tr>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' A row is as wide as the header (or its own last non-empty cell, if wider). isError shows the
    ''' row in red.
    ''' </summary>
    Public Sub TableRow(ByVal c1 As String, ByVal c2 As String, ByVal c3 As String, ByVal c4 As String, ByVal c5 As String,
                        ByVal c6 As String, ByVal c7 As String, ByVal c8 As String, ByVal c9 As String, ByVal c10 As String,
                        ByVal isError As Boolean)
        Dim cells() As String = {c1, c2, c3, c4, c5, c6, c7, c8, c9, c10}
        Dim cols As Integer = Math.Max(headerCols, UsedCols(cells))
        If isError Then html.Append("<tr style=""color:red;"">") Else html.Append("<tr>")
        For i As Integer = 1 To cols
            html.Append("<td" & CellAttributes(alignRow(i), i) & ">" & cells(i - 1) & "</td>")
        Next
        html.Append("</tr>" & vbCrLf)
    End Sub

    Public Function GetText() As String
        Return html.ToString
    End Function

    Private headerCols As Integer = 0

    Private Function UsedCols(cells() As String) As Integer
        For i As Integer = MaxCols To 1 Step -1
            If cells(i - 1) <> "" Then Return i
        Next
        Return 0
    End Function

    Private Function CellAttributes(alignment As String, col As Integer) As String
        Dim attr As String = " align=""left"""
        If alignment = "R" Then attr = " align=""right"""
        If widthPercent(col) > 0 Then attr &= " width=""" & widthPercent(col) & "%"""
        Return attr
    End Function

End Class
