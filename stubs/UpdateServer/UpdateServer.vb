' Stand-in for the update server, a plain static file host that cannot be had here.
' UpdateServer <folder> <port> serves http://127.0.0.1:<port>/ until it is stopped: GET /<name> answers
' the bytes of that file in the folder, or 404; GET /required_files.json, when the folder holds no such
' file, answers the list of the folder's files at that moment, as FileListWrapper reads it.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Module UpdateServer
    Sub Main(args As String())
        Dim folder As String = Path.GetFullPath(args(0))
        Dim prefix As String = $"http://127.0.0.1:{args(1)}/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine($"UpdateServer: serving {folder} at {prefix}")

        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Dim name As String = Uri.UnescapeDataString(context.Request.Url.AbsolutePath.TrimStart("/"c))
                Dim filePath As String = Path.Combine(folder, name)
                Dim body As Byte() = Nothing
                If File.Exists(filePath) Then
                    body = File.ReadAllBytes(filePath)
                ElseIf name = "required_files.json" Then
                    body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(FileList(folder, prefix)))
                End If

                If body Is Nothing Then
                    context.Response.StatusCode = 404
                Else
                    context.Response.ContentLength64 = body.Length
                    context.Response.OutputStream.Write(body, 0, body.Length)
                End If
            Catch ex As Exception
                Console.WriteLine($"UpdateServer: {ex.Message}")
                context.Response.StatusCode = 500
            Finally
                context.Response.Close()
            End Try
        End While
    End Sub

    Private Function FileList(folder As String, prefix As String) As FileListWrapper
        Dim files As New List(Of FileMetadata)
        For Each filePath As String In Directory.GetFiles(folder).OrderBy(Function(f) f)
            Dim name As String = Path.GetFileName(filePath)
            Dim version As String = FileVersionInfo.GetVersionInfo(filePath).FileVersion
            Using md5 As MD5 = MD5.Create(), stream As FileStream = File.OpenRead(filePath)
                files.Add(New FileMetadata With {
                    .name = name,
                    .url = prefix & Uri.EscapeDataString(name),
                    .version = If(String.IsNullOrEmpty(version), "0.0.0.0", version),
                    .size = stream.Length,
                    .md5 = BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "").ToLowerInvariant()
                })
            End Using
        Next
        Return New FileListWrapper With {.files = files}
    End Function
End Module
