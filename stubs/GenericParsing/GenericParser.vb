' Stands in for the GenericParsing library's GenericParser: the members zfileImport calls, reading
' delimited or fixed-width text through Microsoft.VisualBasic.FileIO.TextFieldParser.
Namespace GenericParsing
    Public Enum FieldType
        Delimited
        FixedWidth
    End Enum

    Public Class GenericParser
        Private fileName As String
        Private reader As Microsoft.VisualBasic.FileIO.TextFieldParser
        Private fields As String() = {}

        Public Property TextFieldType As FieldType = FieldType.Delimited
        Public Property ColumnDelimiter As Char = ","c
        ''' <summary>Fields wrapped in this character may hold the delimiter; Chr(0) means none.</summary>
        Public Property TextQualifier As Char = """"c
        Public Property ColumnWidths As Integer()
        Public Property SkipStartingDataRows As Integer
        Public Property TrimResults As Boolean
        ''' <summary>Drops characters below a space (tabs, stray CRs) from every field.</summary>
        Public Property StripControlChars As Boolean

        Public Sub SetDataSource(ByVal fileName As String)
            Me.fileName = fileName
        End Sub

        ''' <summary>Moves to the next row; False (and the file closed) at the end. Blank lines are skipped.</summary>
        Public Function Read() As Boolean
            If reader Is Nothing Then
                reader = New Microsoft.VisualBasic.FileIO.TextFieldParser(fileName)
                If TextFieldType = FieldType.FixedWidth Then
                    reader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.FixedWidth
                    reader.SetFieldWidths(ColumnWidths)
                Else
                    reader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                    reader.SetDelimiters(CStr(ColumnDelimiter))
                    reader.HasFieldsEnclosedInQuotes = (TextQualifier = """"c)
                End If
                reader.TrimWhiteSpace = TrimResults
                For i As Integer = 1 To SkipStartingDataRows
                    If reader.EndOfData Then Exit For
                    reader.ReadFields()
                Next
            End If
            If reader.EndOfData Then
                reader.Close()
                fields = {}
                Return False
            End If
            fields = reader.ReadFields()
            For i As Integer = 0 To fields.Length - 1
                fields(i) = Clean(fields(i))
            Next
            Return True
        End Function

        ''' <summary>The parser itself only understands double quotes; another qualifier is taken off here.</summary>
        Private Function Clean(ByVal field As String) As String
            If StripControlChars Then field = New String(field.Where(Function(ch) ch >= " "c).ToArray())
            If TextQualifier <> """"c AndAlso TextQualifier <> ChrW(0) AndAlso field.Length >= 2 AndAlso
               field(0) = TextQualifier AndAlso field(field.Length - 1) = TextQualifier Then
                field = field.Substring(1, field.Length - 2)
            End If
            If TrimResults Then field = field.Trim()
            Return field
        End Function

        ''' <summary>Fields in the current row.</summary>
        Public ReadOnly Property ColumnCount As Integer
            Get
                Return fields.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal columnIndex As Integer) As String
            Get
                Return fields(columnIndex)
            End Get
        End Property
    End Class
End Namespace
