' Stands in for the Chilkat library's HttpResponse class: status, body and headers of one reply.
Imports System.IO
Imports System.Net
Imports System.Text

Namespace Chilkat
    Public Class HttpResponse
        Public ReadOnly Property StatusCode As Integer
        Public ReadOnly Property BodyStr As String
        Private ReadOnly responseHeaders As WebHeaderCollection

        Friend Sub New(webResp As HttpWebResponse)
            StatusCode = CInt(webResp.StatusCode)
            responseHeaders = webResp.Headers
            ' UTF-8 unless the reply names another charset.
            Dim enc As Encoding = Encoding.UTF8
            Dim ct As String = If(webResp.ContentType, "")
            Dim at As Integer = ct.IndexOf("charset=", StringComparison.OrdinalIgnoreCase)
            Try
                If at >= 0 Then enc = Encoding.GetEncoding(ct.Substring(at + 8).Split(";"c)(0).Trim(""""c, " "c))
            Catch ex As ArgumentException
            End Try
            Using reader As New StreamReader(webResp.GetResponseStream(), enc)
                BodyStr = reader.ReadToEnd()
            End Using
        End Sub

        ''' <summary>Nothing when the reply has no such header.</summary>
        Public Function GetHeaderField(name As String) As String
            Return responseHeaders(name)
        End Function
    End Class
End Namespace
