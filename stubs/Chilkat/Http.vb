' Stands in for the Chilkat library's Http class: the few members TelviVex calls, sent through
' System.Net.HttpWebRequest.
Imports System.Net
Imports System.Text

Namespace Chilkat
    Public Class Http
        ''' <summary>Sent as "Authorization: Bearer ..." when not blank.</summary>
        Public Property AuthToken As String = ""
        Public Property Accept As String = ""
        ''' <summary>False when no HTTP response was had at all; LastErrorText then says why.</summary>
        Public Property LastMethodSuccess As Boolean
        Public Property LastErrorText As String = ""

        Private ReadOnly requestHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetRequestHeader(name As String, value As String)
            requestHeaders(name) = value
        End Sub

        Public Function PostJson(url As String, jsonText As String) As HttpResponse
            Return Send("POST", url, jsonText, "application/json")
        End Function

        ''' <summary>Any verb with a text body of the given content type and charset.</summary>
        Public Function PText(verb As String, url As String, textData As String, charset As String, contentType As String, md5 As Boolean, gzip As Boolean) As HttpResponse
            Return Send(verb, url, textData, contentType & "; charset=" & charset)
        End Function

        ''' <summary>A request without a body (GET, DELETE).</summary>
        Public Function QuickRequest(verb As String, url As String) As HttpResponse
            Return Send(verb, url, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' A Content-Type set with SetRequestHeader wins over the method's own. Any status counts as a
        ''' response; Nothing is returned only when the request could not be made.
        ''' </summary>
        Friend Function Send(verb As String, url As String, body As String, contentType As String) As HttpResponse
            LastMethodSuccess = False
            LastErrorText = ""
            Try
                Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
                req.Method = verb
                If Accept <> "" Then req.Accept = Accept
                If AuthToken <> "" Then req.Headers("Authorization") = "Bearer " & AuthToken
                For Each h In requestHeaders
                    Select Case h.Key.ToLower
                        Case "content-type" : contentType = h.Value
                        Case "accept" : req.Accept = h.Value
                        ' The callers pass a UTC time ("s" format); it goes out as an HTTP date.
                        Case "if-modified-since" : req.IfModifiedSince = DateTime.Parse(h.Value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal Or Globalization.DateTimeStyles.AdjustToUniversal)
                        Case Else : req.Headers(h.Key) = h.Value
                    End Select
                Next
                If body IsNot Nothing Then
                    req.ContentType = contentType
                    Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
                    req.ContentLength = bytes.Length
                    Using s = req.GetRequestStream()
                        s.Write(bytes, 0, bytes.Length)
                    End Using
                End If

                Dim webResp As HttpWebResponse
                Try
                    webResp = CType(req.GetResponse(), HttpWebResponse)
                Catch ex As WebException When ex.Response IsNot Nothing
                    webResp = CType(ex.Response, HttpWebResponse)
                End Try
                Using webResp
                    Send = New HttpResponse(webResp)
                End Using
                LastMethodSuccess = True
            Catch ex As Exception
                LastErrorText = verb & " " & url & ": " & ex.Message
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
