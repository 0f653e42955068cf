' Stand-in for the vendor's web hosts (content manifest, content zips, subscribe form), which can't be
' reached here. Serves on loopback, from one folder:
'   GET  .../content_manifest.json  the newest content_<stamp>.zip in the folder and its stamp
'   GET  .../<file>.zip             that zip (HEAD answers whether it exists)
'   POST .../subscribe.php          appends the posted form, one line a post, to subscribers.txt
' Usage: mono ContentServer.exe <folder> [port]   (port 8090 unless given)
Imports System.IO
Imports System.Net
Imports System.Web.Script.Serialization

Module ContentServer

    Sub Main(args As String())
        Dim folder As String = Path.GetFullPath(If(args.Length > 0, args(0), "."))
        Dim port As String = If(args.Length > 1, args(1), "8090")
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Console.WriteLine($"serving {folder} on http://127.0.0.1:{port}/")
        Do
            Dim context = listener.GetContext()
            Try
                Serve(context, folder)
            Catch ex As Exception
                context.Response.StatusCode = 500
                Console.WriteLine(ex.Message)
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Serve(context As HttpListenerContext, folder As String)
        Dim request = context.Request
        Dim name As String = Path.GetFileName(Uri.UnescapeDataString(request.Url.AbsolutePath))
        Console.WriteLine($"{request.HttpMethod} {request.Url.AbsolutePath}")
        Dim body As Byte() = Nothing

        If request.HttpMethod = "POST" AndAlso name = "subscribe.php" Then
            Using reader As New StreamReader(request.InputStream)
                Dim form = Web.HttpUtility.ParseQueryString(reader.ReadToEnd())
                File.AppendAllText(Path.Combine(folder, "subscribers.txt"),
                                   String.Join(vbTab, form.AllKeys.Select(Function(k) $"{k}={form(k)}")) & vbLf)
            End Using
            body = Text.Encoding.UTF8.GetBytes("OK")
        ElseIf name = "content_manifest.json" Then
            Dim zips = Directory.GetFiles(folder, "content_*.zip")
            If zips.Length = 0 Then
                context.Response.StatusCode = 404
                Return
            End If
            Array.Sort(zips)
            Dim latest As String = Path.GetFileName(zips.Last())
            Dim stamp As String = Path.GetFileNameWithoutExtension(latest).Split("_"c)(1)
            Dim manifest As New Dictionary(Of String, String) From {{"latest_zip_name", latest}, {"date_stamp", stamp}}
            body = Text.Encoding.UTF8.GetBytes(New JavaScriptSerializer().Serialize(manifest))
            context.Response.ContentType = "application/json"
        ElseIf name.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(Path.Combine(folder, name)) Then
            body = File.ReadAllBytes(Path.Combine(folder, name))
            context.Response.ContentType = "application/zip"
        Else
            context.Response.StatusCode = 404
            Return
        End If

        context.Response.ContentLength64 = body.Length
        If request.HttpMethod <> "HEAD" Then context.Response.OutputStream.Write(body, 0, body.Length)
    End Sub

End Module
