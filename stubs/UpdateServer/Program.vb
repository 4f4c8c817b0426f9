' Stands in for the vendor's content-update server (My.Settings.EndPointAddress): serves one site's
' content from a folder over HTTP on 127.0.0.1, answering only what Updater.Updater asks.
' Usage: UpdateServer <port> <content-folder> <site-id> <secret-key>
'   GET /sites/<site-id>/<part> with the header X-Secret-Key: <secret-key> answers
'       <content-folder>/<part>.json (a JSON array, [] when the file is missing) for the parts
'       characteristics, channels, songs, messagecategories, messages, wheels and schedule; every
'       item with an AudioFileName gets a PresignedURL to its file. Another site id answers 404,
'       another key 401.
'   GET /files/<name>?signature=<s> answers <content-folder>/<name>, for those URLs only.

Module Program
    Private ReadOnly Parts As String() = {"characteristics", "channels", "songs", "messagecategories", "messages", "wheels", "schedule"}
    ' Signs the file URLs this process hands out.
    Private ReadOnly Signature As String = Guid.NewGuid().ToString("N")
    Private _folder As String
    Private _siteId As Guid
    Private _secretKey As Guid
    Private _address As String

    Function Main(args As String()) As Integer
        If args.Length <> 4 Then
            Console.Error.WriteLine("usage: UpdateServer <port> <content-folder> <site-id> <secret-key>")
            Return 2
        End If
        _folder = Path.GetFullPath(args(1))
        _siteId = Guid.Parse(args(2))
        _secretKey = Guid.Parse(args(3))
        _address = $"http://127.0.0.1:{Integer.Parse(args(0))}/"
        Dim listener As New HttpListener
        listener.Prefixes.Add(_address)
        listener.Start()
        Console.WriteLine($"listening on {_address}")
        Console.Out.Flush()
        Do
            Dim context = listener.GetContext()
            Try
                Serve(context)
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                Answer(context, 500)
            End Try
        Loop
    End Function

    Private Sub Serve(context As HttpListenerContext)
        Dim request = context.Request
        Dim segments = request.Url.AbsolutePath.Trim("/"c).Split("/"c).Select(AddressOf Uri.UnescapeDataString).ToArray()
        If request.HttpMethod = "GET" AndAlso segments.Length = 3 AndAlso segments(0) = "sites" AndAlso Parts.Contains(segments(2)) Then
            Dim site, key As Guid
            If Not Guid.TryParse(segments(1), site) OrElse site <> _siteId Then
                Answer(context, 404)
            ElseIf Not Guid.TryParse(request.Headers("X-Secret-Key"), key) OrElse key <> _secretKey Then
                Answer(context, 401)
            Else
                Dim file = Path.Combine(_folder, segments(2) & ".json")
                Dim items = If(IO.File.Exists(file), JsonNode.Parse(IO.File.ReadAllText(file)).AsArray(), New JsonArray)
                For Each item In items
                    Dim name = item("AudioFileName")
                    If name IsNot Nothing Then item("PresignedURL") = $"{_address}files/{Uri.EscapeDataString(name.GetValue(Of String))}?signature={Signature}"
                Next
                Answer(context, 200, "application/json", Encoding.UTF8.GetBytes(items.ToJsonString()))
            End If
        ElseIf request.HttpMethod = "GET" AndAlso segments.Length = 2 AndAlso segments(0) = "files" AndAlso request.QueryString("signature") = Signature Then
            Dim file = Path.Combine(_folder, Path.GetFileName(segments(1)))
            If IO.File.Exists(file) Then
                Answer(context, 200, "application/octet-stream", IO.File.ReadAllBytes(file))
            Else
                Answer(context, 404)
            End If
        Else
            Answer(context, 404)
        End If
    End Sub

    Private Sub Answer(context As HttpListenerContext, status As Integer, Optional contentType As String = "text/plain", Optional body As Byte() = Nothing)
        Dim response = context.Response
        response.StatusCode = status
        response.ContentType = contentType
        body = If(body, Encoding.UTF8.GetBytes(status.ToString()))
        response.ContentLength64 = body.Length
        response.OutputStream.Write(body, 0, body.Length)
        response.Close()
    End Sub
End Module
