' Stand-in for the model version service that pvUtilities.CheckModelVersion asks which versions of
' a model are current. POST .../ModelCartVersion/SF_current?MODEL_ID=<id> answers the header line of
' the versions file and the file's rows whose first column is <id>, each line ended by CR.
' Usage: mono VersionService.exe [port, default 3001] [versions file, default versions.tsv beside it]
Module VersionService

    Sub Main(ByVal args As String())
        Dim port As String = If(args.Length > 0, args(0), "3001")
        Dim table As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "versions.tsv"))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Model version service stand-in on http://127.0.0.1:" & port & "/, table " & table)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Dim body As String = ""
                If context.Request.HttpMethod = "POST" AndAlso context.Request.Url.AbsolutePath.EndsWith("/ModelCartVersion/SF_current") Then
                    ' The file is read on each request, so edits show without a restart.
                    Dim lines As String() = File.ReadAllLines(table)
                    Dim id As String = context.Request.QueryString("MODEL_ID")
                    body = String.Concat(lines.Take(1).Concat(lines.Skip(1).Where(Function(l) l.Split(vbTab(0))(0) = id)).Select(Function(l) l & vbCr))
                Else
                    context.Response.StatusCode = 404
                End If
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
                context.Response.ContentType = "text/plain"
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Catch ex As ObjectDisposedException
                ' The listener has answered this request itself (411 for a POST with no Content-Length).
            End Try
        Loop
    End Sub

End Module
