' Stands in for the Chilkat library's JsonObject class: loads JSON text (Newtonsoft.Json) and reads values.
Imports Newtonsoft.Json.Linq

Namespace Chilkat
    Public Class JsonObject
        Public Property LastErrorText As String = ""
        Private root As JObject

        Public Function Load(json As String) As Boolean
            LastErrorText = ""
            Try
                root = JObject.Parse(json)
                Return True
            Catch ex As Exception
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>The value at a (dotted) path as text; Nothing when it is missing.</summary>
        Public Function StringOf(jsonPath As String) As String
            Dim t As JToken = If(root Is Nothing, Nothing, root.SelectToken(jsonPath))
            If t Is Nothing Then Return Nothing
            Return t.ToString()
        End Function
    End Class
End Namespace
