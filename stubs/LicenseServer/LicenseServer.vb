' Stand-in for the licence web service (SOAP 1.1, contract ServiceWeb.IpGetSoap). It serves at the
' URL it is given, on this machine; UpdateUserIp always refuses (account type -12), IpActual and
' GetIp answer the caller's address as this server sees it, and the other operations answer
' False. Each call is printed as "CALL <operation> <request values>".
'
' Usage: mono LicenseServer.exe http://127.0.0.1:8089/
Module Program
    ReadOnly Ns As XNamespace = "http://ipservice.example/"
    ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    Sub Main(args As String())
        Dim prefix As String = If(args.Length > 0, args(0), "http://127.0.0.1:8089/")
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("READY " & prefix)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context)
            Catch ex As Exception
                Console.WriteLine("ERROR " & ex.Message)
                context.Response.StatusCode = 500
                context.Response.Close()
            End Try
        End While
    End Sub

    Sub Answer(context As HttpListenerContext)
        Dim request As XDocument
        Using reader As New StreamReader(context.Request.InputStream)
            request = XDocument.Parse(reader.ReadToEnd())
        End Using
        Dim operation As XElement = request.Root.Element(Soap + "Body").Elements().First()
        Dim name As String = operation.Name.LocalName
        Console.WriteLine("CALL " & name & " " & String.Join(" ", operation.Elements().Select(Function(e) e.Name.LocalName & "=" & e.Value)))
        Dim caller As String = context.Request.RemoteEndPoint.Address.ToString()
        Dim result As String
        Select Case name
            Case "UpdateUserIp" : result = "-12"
            Case "IpActual", "GetIp" : result = caller
            Case "HelloWorld" : result = "Hello World"
            Case Else : result = "false"
        End Select
        Dim response As New XDocument(New XElement(Soap + "Envelope",
            New XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName),
            New XElement(Soap + "Body",
                New XElement(Ns + (name & "Response"), New XElement(Ns + (name & "Result"), result)))))
        Dim body As Byte() = Encoding.UTF8.GetBytes(response.Declaration?.ToString() & response.ToString(SaveOptions.DisableFormatting))
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = body.Length
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
    End Sub
End Module
