Imports Newtonsoft.Json

''' <summary>
''' Passes token data to and from a JSON file by copying arguments into and out of the details
''' shape.
''' </summary>
Public Class tokenSaveLoadClass

    Class details
        Public access_token As String = ""
        Public expiresAt As DateTime
        Public refresh_token As String = ""
        Public tenantId As String = ""
        Public version As Int64 = 0
        Public tempID As Int64 = 0
    End Class


    ''' <summary>
    ''' Outputs are assigned only on success, so on False the caller's ByRef variables keep their
    ''' prior values. Any exception, including malformed JSON, becomes False.
    ''' </summary>
    Function load(tokenFilename As String, ByRef accessToken As String, ByRef expiresAt As DateTime, ByRef refresh_token As String, ByRef tenantId As String, ByRef systemVersion As Int64, ByRef tempID As Int64) As Boolean

        Dim old As String = ""
        Try

            ' If the text deserializes to Nothing, such as the literal null, the next line throws
            ' and the Catch returns False.
            If Tools.file.ReadFileToText(tokenFilename, old) = True Then
                Dim oRes As details = JsonConvert.DeserializeObject(Of details)(old)
                accessToken = oRes.access_token
                expiresAt = oRes.expiresAt
                refresh_token = oRes.refresh_token
                tenantId = oRes.tenantId
                systemVersion = oRes.version
                tempID = oRes.tempID
                Return True
            Else
                Return False

            End If
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Always returns True, because the result of WriteTextToFile is not checked. A failure there
    ''' shows only if it throws, since this method has no Try.
    ''' </summary>
    Function save(tokenFilename As String, accessToken As String, expiresAt As DateTime, refresh_token As String, tenantId As String, systemVersion As Int64, tempID As Int64) As Boolean
        Dim st As New details
        With st
            .access_token = accessToken
            .expiresAt = expiresAt
            .refresh_token = refresh_token
            .tenantId = tenantId
            .version = systemVersion
            .tempID = tempID
        End With

        Dim JSS As New JsonSerializerSettings
        Dim serializeJSonStr As String = ""
        ' String fields that are Nothing are left out instead of written as null, so load gets the
        ' empty-string defaults for them.
        JSS.NullValueHandling = NullValueHandling.Ignore
        serializeJSonStr = JsonConvert.SerializeObject(st, Formatting.Indented, JSS)

        Tools.file.WriteTextToFile(tokenFilename, serializeJSonStr, -1, -1)

        Return True
    End Function
End Class
