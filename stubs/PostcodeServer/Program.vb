' Stands in for the SimplyPostcode address service that 004_RenbeRio's zSimplyPostcode calls: its two
' GET calls, xmlservice/FullAddressList.aspx?datakey=&postcode= (the addresses at a postcode, as Record
' elements with id and line) and xmlservice/FullAddressRecord.aspx?datakey=&id= (one Address element),
' each reply XML with a General section (credits_display_text, errormessage).
'
' How to start it:
'     mono stubs/PostcodeServer/bin/Debug/net48/PostcodeServer.exe [port] [dataFolder]
' port defaults to 5591 and dataFolder to ./postcode-data; it listens on http://127.0.0.1:<port>/.
' On its first start addresses.json (copied beside the exe) is copied into the data folder; from then on
' that file is its data: the data keys with their credits, and the addresses. Each address record read
' takes one credit from its key.
Module Program
    Dim data As JObject
    Dim dataFile As String

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 5591)
        Dim folder As String = If(args.Length > 1, args(1), "postcode-data")
        Directory.CreateDirectory(folder)
        dataFile = Path.Combine(folder, "addresses.json")
        If Not File.Exists(dataFile) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "addresses.json"), dataFile)
        data = JObject.Parse(File.ReadAllText(dataFile))
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Postcode stand-in listening on http://127.0.0.1:" & port & "/, data " & Path.GetFullPath(dataFile))
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.RawUrl)
            Try
                Handle(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                Try
                    Reply(ctx, 500, New XElement("Reply", General("", ex.Message)))
                Catch
                End Try
            End Try
        Loop
    End Sub

    Sub Handle(ctx As HttpListenerContext)
        Dim q = ctx.Request.QueryString
        Dim page As String = ctx.Request.Url.AbsolutePath.ToLowerInvariant
        If ctx.Request.HttpMethod <> "GET" OrElse (page <> "/xmlservice/fulladdresslist.aspx" AndAlso page <> "/xmlservice/fulladdressrecord.aspx") Then
            Reply(ctx, 404, New XElement("Reply", General("", "No such page")))
            Return
        End If
        Dim key As String = If(q("datakey"), "")
        Dim keyCredits As JValue = TryCast(data("DataKeys")(key), JValue)
        If key = "" OrElse keyCredits Is Nothing Then
            Reply(ctx, 200, New XElement("Reply", General("", "Data key not recognised: " & key)))
            Return
        End If
        Dim addresses As JArray = CType(data("Addresses"), JArray)
        If page.EndsWith("list.aspx") Then
            Dim wanted As String = Normalise(q("postcode"))
            Dim found = Enumerable.Range(0, addresses.Count).Where(Function(i) Normalise(CStr(addresses(i)("Postcode"))) = wanted).ToList()
            If wanted = "" OrElse found.Count = 0 Then
                Reply(ctx, 200, New XElement("Reply", General(CreditsText(CLng(keyCredits)), "Postcode not found: " & q("postcode"))))
                Return
            End If
            Reply(ctx, 200, New XElement("Reply", General(CreditsText(CLng(keyCredits)), ""),
                found.Select(Function(i) New XElement("Record", New XElement("id", i), New XElement("line", Line(addresses(i)))))))
        Else
            Dim id As Integer
            If Not Integer.TryParse(q("id"), id) OrElse id < 0 OrElse id >= addresses.Count Then
                Reply(ctx, 200, New XElement("Reply", General(CreditsText(CLng(keyCredits)), "Address not found: " & q("id"))))
            ElseIf CLng(keyCredits) <= 0 Then
                Reply(ctx, 200, New XElement("Reply", General(CreditsText(0), "No credits left on this data key")))
            Else
                data("DataKeys")(key) = CLng(keyCredits) - 1
                File.WriteAllText(dataFile, data.ToString(Formatting.Indented))
                Dim a As JObject = CType(addresses(id), JObject)
                Reply(ctx, 200, New XElement("Reply", General(CreditsText(CLng(keyCredits) - 1), ""),
                    New XElement("Address", {"Organisation", "Line1", "Line2", "Line3", "Town", "County", "Postcode", "Country"}.Select(Function(f) New XElement(f, CStr(a(f)))))))
            End If
        End If
    End Sub

    Function General(creditsText As String, errorMessage As String) As XElement
        Return New XElement("General", New XElement("credits_display_text", creditsText), New XElement("errormessage", errorMessage))
    End Function

    Function CreditsText(n As Long) As String
        Return n & " credits left"
    End Function

    ' Postcodes match without spaces and case: "bs16ux" finds "BS1 6UX".
    Function Normalise(postcode As String) As String
        Return If(postcode, "").Replace(" ", "").ToUpperInvariant
    End Function

    ' The list line of an address: its filled fields up to the town, and the postcode.
    Function Line(a As JToken) As String
        Return String.Join(", ", {"Organisation", "Line1", "Line2", "Line3", "Town", "Postcode"}.Select(Function(f) CStr(a(f))).Where(Function(s) s <> ""))
    End Function

    Sub Reply(ctx As HttpListenerContext, status As Integer, body As XElement)
        Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(New XDocument(New XDeclaration("1.0", "utf-8", Nothing), body).Declaration.ToString() & body.ToString())
        With ctx.Response
            .StatusCode = status
            .ContentType = "text/xml; charset=utf-8"
            .ContentLength64 = bytes.Length
            .OutputStream.Write(bytes, 0, bytes.Length)
            .Close()
        End With
    End Sub
End Module
