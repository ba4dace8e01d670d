' Stand-in for the vendor's licensing service: SOAP 1.1 over HttpListener at http://localhost:port/
' (namespace http://licensing.example/), answering from catalog.txt beside it, and serving the
' files of its Downloads folder at /Downloads/<file>. A licence server stand-in: it refuses every
' activation.
Imports System.Net
Imports System.Xml

Module Program
    Private Const Ns As String = "http://licensing.example/"
    Private ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Private Class Entry
        Public Id, Name, Version, ProductUrl, DownloadUrl As String
    End Class

    Sub Main(args() As String)
        Dim port = If(args.Length > 0, args(0), "8080")
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Console.WriteLine("LicensingService listening on http://localhost:" & port & "/")
        Do
            Dim context = listener.GetContext()
            Try
                Handle(context)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Handle(context As HttpListenerContext)
        Dim request = context.Request
        If request.HttpMethod = "GET" AndAlso request.Url.AbsolutePath.StartsWith("/Downloads/") Then
            Dim file = Path.Combine(Folder, "Downloads", Path.GetFileName(request.Url.AbsolutePath))
            Console.WriteLine("GET " & request.Url.AbsolutePath)
            If Not IO.File.Exists(file) Then
                context.Response.StatusCode = 404
                Exit Sub
            End If
            Dim data = IO.File.ReadAllBytes(file)
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            Exit Sub
        End If

        Dim operation = (If(request.Headers("SOAPAction"), "")).Trim(""""c).Split("/"c).Last()
        Dim envelope As New XmlDocument
        Using reader As New StreamReader(request.InputStream)
            envelope.LoadXml(reader.ReadToEnd())
        End Using
        Dim values As New Dictionary(Of String, String)
        Dim call_ = envelope.GetElementsByTagName(operation, Ns)
        If call_.Count > 0 Then
            For Each e As XmlNode In call_(0).ChildNodes
                If TypeOf e Is XmlElement Then values(e.LocalName) = e.InnerText
            Next
        End If
        Dim argument = Function(name As String) If(values.ContainsKey(name), values(name), "")

        Dim result As String
        Select Case operation
            Case "TestSum"
                result = CStr(CLng(argument("number1")) + CLng(argument("number2")))
            Case "GetWebServiceVersion"
                result = GetType(Program).Assembly.GetName().Version.ToString()
            Case "ActivateTrial", "Activate"
                result = ""
            Case "IsUpgradeAvailable"
                result = NewerVersion(argument("addInName"), argument("addInVersion"))
            Case "UpgradeLocation"
                Dim found = Catalog().FirstOrDefault(Function(c) argument("addInName").StartsWith(c.Name & "-", StringComparison.OrdinalIgnoreCase))
                result = If(found Is Nothing, "", found.DownloadUrl)
            Case "SendMessage"
                result = SendMessage(argument("cmd"), argument("msg1"), argument("msg2"))
            Case Else
                Console.WriteLine("Unknown operation: " & operation)
                context.Response.StatusCode = 500
                Reply(context, "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>Unknown operation " & Global.System.Security.SecurityElement.Escape(operation) & "</faultstring></soap:Fault>")
                Exit Sub
        End Select

        Console.WriteLine(operation & "(" & String.Join(", ", values.Select(Function(v) v.Key & "=" & v.Value)) & ") -> """ & result & """")
        Reply(context, "<" & operation & "Response xmlns=""" & Ns & """><" & operation & "Result>" & Global.System.Security.SecurityElement.Escape(result) & "</" & operation & "Result></" & operation & "Response>")
    End Sub

    Private Sub Reply(context As HttpListenerContext, body As String)
        Dim data = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & body & "</soap:Body></soap:Envelope>")
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = data.Length
        context.Response.OutputStream.Write(data, 0, data.Length)
    End Sub

    Private Function SendMessage(cmd As String, msg1 As String, msg2 As String) As String
        Select Case cmd
            Case "FetchURL"
                Dim found = Catalog().FirstOrDefault(Function(c) c.Id = msg1)
                Return If(found Is Nothing, "", found.ProductUrl)
            Case "IsNewUpgradeAvailableEx"
                Dim version = NewerVersion(msg1, msg2)
                Return If(version = "No", "UpgradeAvailable=No", "UpgradeAvailable=Yes;Version=" & version)
        End Select
        Return ""
    End Function

    ' The catalogue's version of the add-in when it is newer than the one given, else "No".
    Private Function NewerVersion(name As String, current As String) As String
        Dim found = Catalog().FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        Dim have As Version = Nothing
        If found Is Nothing OrElse Not Version.TryParse(current, have) Then Return "No"
        Return If(Version.Parse(found.Version) > have, found.Version, "No")
    End Function

    Private Function Catalog() As List(Of Entry)
        Return (From line In File.ReadAllLines(Path.Combine(Folder, "catalog.txt"))
                Let f = line.Split("|"c)
                Where f.Length = 5
                Select New Entry With {.Id = f(0), .Name = f(1), .Version = f(2), .ProductUrl = f(3), .DownloadUrl = f(4)}).ToList()
    End Function
End Module
