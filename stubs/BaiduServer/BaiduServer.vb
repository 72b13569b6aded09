' Stand-in for the relay (api1.php) and the song catalogue that it asks: one small HTTP server that
' the phone reaches as its proxy, answering both from a song list. Nothing leaves the machine.
Public Module BaiduServer
    ' name|singer|album|seconds, one song a line; a song's ID is its line's index.
    Private Songs As String()()

    Sub Main(args As String())
        Start(If(args.Length > 0, CInt(args(0)), 8080), If(args.Length > 1, args(1), Path.Combine(AppContext.BaseDirectory, "songs.txt")))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Listens on every address at the port and answers in the background.</summary>
    Public Sub Start(port As Integer, songsFile As String)
        Songs = File.ReadAllLines(songsFile).Where(Function(line) line <> "").Select(Function(line) line.Split("|"c)).ToArray()
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://*:{port}/")
        listener.Start()
        Task.Run(Sub()
                     While True
                         Dim context = listener.GetContext()
                         Task.Run(Sub() Reply(context))
                     End While
                 End Sub)
    End Sub

    Private Sub Reply(context As HttpListenerContext)
        Dim address = context.Request.RawUrl
        Console.WriteLine($"{context.Request.HttpMethod} {address}")
        Dim body As Byte() = Nothing
        Try
            body = Answer(address)
        Catch ex As Exception
            ' A request that isn't well formed is answered 404.
        End Try
        If body Is Nothing Then
            context.Response.StatusCode = 404
        Else
            context.Response.ContentType = If(address.EndsWith(".wav"), "audio/wav", "text/html; charset=utf-8")
            context.Response.OutputStream.Write(body)
        End If
        context.Response.Close()
    End Sub

    Private Function Answer(address As String) As Byte()
        Dim url As New Uri(address)
        ' Each value is decoded once.
        Dim query = HttpUtility.ParseQueryString(url.Query)
        Dim id As Integer
        If url.Authority = "api.example:8080" AndAlso url.AbsolutePath = "/api1.php" Then
            ' The relay: words is still encoded once, and the catalogue decodes it.
            Return Answer(query("url") & "&words=" & query("words"))
        ElseIf url.Host <> "mp3.baidu.com" Then
            Return Nothing
        ElseIf url.AbsolutePath = "/m" Then
            Return Encoding.UTF8.GetBytes(Search(If(query("words"), ""), query("rn"), query("pn")))
        ElseIf url.AbsolutePath.StartsWith("/song/") AndAlso Integer.TryParse(url.AbsolutePath.Substring(6), id) AndAlso id < Songs.Length Then
            Return Encoding.UTF8.GetBytes(SongPage(id))
        ElseIf url.AbsolutePath.StartsWith("/file/") AndAlso url.AbsolutePath.EndsWith(".wav") AndAlso Integer.TryParse(url.AbsolutePath.Substring(6, url.AbsolutePath.Length - 10), id) AndAlso id < Songs.Length Then
            Return Wave(CInt(Songs(id)(3)))
        End If
        Return Nothing
    End Function

    ' The songs whose name, singer or album holds the words, skipping pn rows, at most rn (30 when empty).
    Private Function Search(words As String, rn As String, pn As String) As String
        Dim skip, take As Integer
        Integer.TryParse(pn, skip)
        If Not Integer.TryParse(rn, take) Then take = 30
        Dim found = Enumerable.Range(0, Songs.Length).Where(Function(id) Songs(id).Take(3).Any(Function(text) text.Contains(words, StringComparison.OrdinalIgnoreCase))).Skip(skip).Take(take)
        Dim page As New StringBuilder("<html><body><table>")
        Dim row = skip
        For Each id In found
            Dim song = Songs(id)
            Dim name = HttpUtility.HtmlEncode(song(0))
            If words <> "" Then name = Regex.Replace(name, Regex.Escape(HttpUtility.HtmlEncode(words)), "<em>$0</em>", RegexOptions.IgnoreCase)
            row += 1
            page.Append($"<tr><td class=""first"">{row}</td><td class=""second""><a href=""#"">{name}</a></td><td class=""third""><a href=""#"">{HttpUtility.HtmlEncode(song(1))}</a></td>")
            page.Append($"<td class=""fourth""><a href=""#"">{HttpUtility.HtmlEncode(song(2))}</a></td><td class=""fifth""><a class=""btn_replace st"" href=""http://mp3.baidu.com/song/{id}"" target=""_blank"">试听</a></td></tr>")
        Next
        Return page.Append("</table></body></html>").ToString()
    End Function

    ' mU holds the file's address, each character's code XOR (sT Mod 256) in two hex digits.
    Private Function SongPage(id As Integer) As String
        Dim key = Random.Shared.Next()
        Dim hex = String.Concat($"http://mp3.baidu.com/file/{id}.wav".Select(Function(c) (AscW(c) Xor (key Mod 256)).ToString("x2")))
        Dim title = Convert.ToHexString(Encoding.UTF8.GetBytes(Songs(id)(0)))
        Return $"<html><script>var mU = ""{hex}"", sT = ""{key}"", Tit = ""{title}"", an = ""{Songs(id)(1)}"";</script></html>"
    End Function

    ' A silent WAV: PCM, 8000 Hz, 8-bit, mono.
    Private Function Wave(seconds As Integer) As Byte()
        Dim size = seconds * 8000
        Dim file As New MemoryStream()
        Dim writer As New BinaryWriter(file)
        writer.Write(Encoding.ASCII.GetBytes("RIFF"))
        writer.Write(36 + size)
        writer.Write(Encoding.ASCII.GetBytes("WAVEfmt "))
        writer.Write(16)
        writer.Write(1S)
        writer.Write(1S)
        writer.Write(8000)
        writer.Write(8000)
        writer.Write(1S)
        writer.Write(8S)
        writer.Write(Encoding.ASCII.GetBytes("data"))
        writer.Write(size)
        writer.Write(Enumerable.Repeat(CByte(128), size).ToArray())
        Return file.ToArray()
    End Function
End Module
