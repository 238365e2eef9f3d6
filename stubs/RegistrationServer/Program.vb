' Stands in for the licence/registration server (Reg/WebService/XMLfunctions.aspx) and ALWAYS REFUSES:
' every request gets the error reply the add-in reads as a refusal (an errorcode other than 0).
'     mono stubs/RegistrationServer/bin/Debug/net48/RegistrationServer.exe [port]
' port defaults to 5591; registry value RegistrationServer = http://127.0.0.1:<port> points the add-in here.
Module Program
    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 5591)
        Dim listener As New System.Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Registration stand-in (always refuses) on http://127.0.0.1:" & port & "/")
        Dim refusal As Byte() = System.Text.Encoding.UTF8.GetBytes("<errorcode>1</errorcode><errortxt>No licence server here: refused.</errortxt>")
        Do
            Dim ctx As System.Net.HttpListenerContext = listener.GetContext()
            Console.WriteLine(Now.ToString("HH:mm:ss") & " " & ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " func=" & ctx.Request.QueryString("func") & " -> refused")
            ctx.Response.ContentType = "text/xml"
            ctx.Response.OutputStream.Write(refusal, 0, refusal.Length)
            ctx.Response.Close()
        Loop
    End Sub
End Module
