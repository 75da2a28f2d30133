' Stands in for the product's web site (www.autoplayer.example: MYNET0 = /, MYNET = /AutoMv/) and
' for the music, lyric and image search services the program calls; the program reaches it through
' http_proxy=http://127.0.0.1:<port>.   Start: mono SiteServer.exe [port, 8088] [site folder, stubs/site]
' Files of the site folder are served by request path for any host (HEAD and GET, 404 otherwise).
' The searches answer GB2312 pages from what the folder holds (names containing the word):
'   http://cgi.music.soso.com/fcgi-bin/m.q?w=<word>&p=n   <a href> links to AutoMv/music/*.wma|mp3
'   <音乐搜索 of up.txt><word>&lm=0&pn=n                    the same as "<span>NN</span><a href=" lines
'   <歌词搜索 of up.txt><word>&pn=n                         "歌手：<singer> … LRC歌词来自：<url>.lrc</a>"
'   <图片搜索 of up.txt><word>&pn=n                         links to tp/*.jpg
' At start AutoMv/musi.txt (the catalogue, in the text form of musi.mdb) becomes AutoMv/musi.rar
' through the program's own ClsZip.ZipDir and JmjmFile(…, "in"), and the program's GetFileHashCode of
' it goes into AutoMv/up.txt (数据库校验), so site and program never drift apart.
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web

Module Program
    Const Site As String = "http://www.autoplayer.example/"
    Const PageSize As Integer = 10
    Private root As String
    Private ReadOnly gb As Encoding = Encoding.GetEncoding("gb2312")
    Private ReadOnly singers As New Dictionary(Of String, String)

    Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8088)
        root = Path.GetFullPath(If(args.Length > 1, args(1), FindSite()))
        BuildCatalogue()
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SiteServer on 127.0.0.1:" & port & ", site " & root)
        Do
            ThreadPool.QueueUserWorkItem(AddressOf Serve, listener.AcceptTcpClient())
        Loop
    End Sub

    ' The "site" folder beside one of the exe's parent folders (stubs/site from the build output).
    Private Function FindSite() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        Do Until d Is Nothing OrElse Directory.Exists(Path.Combine(d, "site"))
            d = Path.GetDirectoryName(d)
        Loop
        Return Path.Combine(If(d, ".."), "site")
    End Function

    Private Sub BuildCatalogue()
        Dim am As String = Path.Combine(root, "AutoMv"), tmp As String = Path.Combine(Path.GetTempPath(), "musi" & Guid.NewGuid().ToString("N"))
        Dim mdb As String = Path.Combine(tmp, "musi.mdb"), zip As String = Path.Combine(am, "musime.rar"), rar As String = Path.Combine(am, "musi.rar")
        Directory.CreateDirectory(tmp)
        File.Copy(Path.Combine(am, "musi.txt"), mdb)
        File.SetLastWriteTime(mdb, New DateTime(2020, 1, 1)) 'same archive on every start
        If Not AutoMV.ClsZip.ZipDir(tmp, zip) OrElse Not AutoMV.ModFunction.JmjmFile(zip, "33251577", "in") Then
            Throw New IOException("musi.rar not built")
        End If
        File.Delete(zip)
        Directory.Delete(tmp, True)
        Dim up As String = Path.Combine(am, "up.txt"), text As String = File.ReadAllText(up, Encoding.UTF8)
        Dim newText As String = Regex.Replace(text, "(?m)^数据库校验=[^\r\n]*", "数据库校验=" & AutoMV.ModFunction.GetFileHashCode(rar))
        If newText <> text Then File.WriteAllText(up, newText, New UTF8Encoding(False))
        ' song name -> singers, for the lyric search results (rows "name-singers<TAB>intro<TAB>type")
        For Each s As String In File.ReadAllLines(Path.Combine(am, "musi.txt"), Encoding.UTF8)
            Dim m As Match = Regex.Match(s, "^([^\t-]+)-([^\t]+)\t")
            If m.Success Then singers(m.Groups(1).Value) = m.Groups(2).Value
        Next
    End Sub

    Private Sub Serve(ByVal o As Object)
        Using c As TcpClient = o, s As NetworkStream = c.GetStream()
            Try
                Dim req() As String = Split(Split(ReadHead(s), vbCrLf)(0), " ")
                If req.Length < 2 Then Return
                Dim target As String = req(1)
                If target.StartsWith("http://") Then 'proxy-style absolute URL
                    Dim i As Integer = target.IndexOf("/", 7)
                    target = If(i < 0, "/", target.Substring(i))
                End If
                Dim qi As Integer = target.IndexOf("?")
                Dim p As String = Regex.Replace(Uri.UnescapeDataString(If(qi < 0, target, target.Substring(0, qi))), "/+", "/")
                Dim q As New Dictionary(Of String, String)
                If qi >= 0 Then
                    For Each kv As String In target.Substring(qi + 1).Split("&"c)
                        Dim e As Integer = kv.IndexOf("=")
                        If e > 0 Then q(kv.Substring(0, e)) = HttpUtility.UrlDecode(kv.Substring(e + 1), gb)
                    Next
                End If
                Dim status As String = "200 OK", type As String = "text/html; charset=gb2312", body() As Byte
                Dim page As String = Search(p, q)
                Dim f As String = Path.Combine(root, p.TrimStart("/"c))
                If req(0) <> "GET" AndAlso req(0) <> "HEAD" Then
                    status = "501 Not Implemented" : type = "text/plain" : body = Encoding.ASCII.GetBytes(status)
                ElseIf page IsNot Nothing Then
                    body = gb.GetBytes(page)
                ElseIf Not p.Contains("..") AndAlso File.Exists(f) Then
                    body = File.ReadAllBytes(f) : type = ContentType(f)
                Else
                    status = "404 Not Found" : type = "text/plain" : body = Encoding.ASCII.GetBytes(status)
                End If
                Dim h() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: " & type & vbCrLf &
                    "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & "Proxy-Connection: close" & vbCrLf & vbCrLf)
                s.Write(h, 0, h.Length)
                If req(0) <> "HEAD" Then s.Write(body, 0, body.Length)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

    Private Function ReadHead(ByVal s As Stream) As String
        Dim b As New List(Of Byte), x As Integer
        Do
            x = s.ReadByte()
            If x < 0 Then Exit Do
            b.Add(CByte(x))
        Loop Until b.Count > 16384 OrElse (b.Count >= 4 AndAlso x = 10 AndAlso b(b.Count - 3) = 10)
        Return Encoding.ASCII.GetString(b.ToArray())
    End Function

    Private Function ContentType(ByVal f As String) As String
        Select Case Path.GetExtension(f).ToLower()
            Case ".htm", ".html" : Return "text/html; charset=utf-8"
            Case ".txt", ".lrc" : Return "text/plain"
            Case ".xml" : Return "text/xml"
            Case ".jpg" : Return "image/jpeg"
            Case ".gif" : Return "image/gif"
            Case ".wma" : Return "audio/x-ms-wma"
            Case ".mp3" : Return "audio/mpeg"
            Case Else : Return "application/octet-stream"
        End Select
    End Function

    ' A search page, or Nothing when the request is no search.
    Private Function Search(ByVal p As String, ByVal q As Dictionary(Of String, String)) As String
        Dim kind As String, word As String = Nothing, start As Integer
        If p = "/fcgi-bin/m.q" Then
            kind = "soso" : q.TryGetValue("w", word) : start = If(q.ContainsKey("p"), Math.Max(0, (Val(q("p")) - 1) * PageSize), 0)
        ElseIf q.ContainsKey("tn") AndAlso q.TryGetValue("word", word) Then
            kind = q("tn") : start = If(q.ContainsKey("pn"), Val(q("pn")), 0)
        Else
            Return Nothing
        End If
        Dim dir As String = If(kind = "image", "tp", "AutoMv/" & If(kind = "lyric", "lrc", "music"))
        Dim exts() As String = If(kind = "image", {".jpg"}, If(kind = "lyric", {".lrc"}, {".wma", ".mp3"}))
        Dim hits = Directory.GetFiles(Path.Combine(root, dir)).Where(Function(f) word <> "" AndAlso exts.Contains(Path.GetExtension(f).ToLower()) AndAlso
            Path.GetFileNameWithoutExtension(f).IndexOf(word, StringComparison.OrdinalIgnoreCase) >= 0).OrderBy(Function(f) f).Skip(start).Take(PageSize).ToList()
        Dim sb As New StringBuilder("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312""><title>" &
            HttpUtility.HtmlEncode(word) & " - 搜索结果</title></head><body>" & vbCrLf)
        If hits.Count = 0 Then sb.AppendLine("<p>没有找到与 <b>" & HttpUtility.HtmlEncode(word) & "</b> 相关的结果。</p>")
        For k As Integer = 0 To hits.Count - 1
            Dim name As String = Path.GetFileNameWithoutExtension(hits(k)), url As String = Site & dir & "/" & Path.GetFileName(hits(k)).Replace(" ", "%20")
            Dim singer As String = If(singers.ContainsKey(name), singers(name), "未知")
            Select Case kind
                Case "soso" : sb.AppendLine("<li><a href=""" & url & """>" & name & "</a> " & singer & "</li>")
                Case "lyric" : sb.AppendLine("<p>歌曲：" & name & " 歌手：" & singer & " <a href=""" & url & """>LRC歌词来自：" & url & "</a></p>")
                Case "image" : sb.AppendLine("<a href=""" & url & """><img src=""" & url & """ width=""120""></a>")
                Case Else : sb.AppendLine("<p><span>" & Format(start + k + 1, "00") & "</span><a href=""" & url & "?_blank"" target=""_blank"">" & name & "</a> " & singer & "</p>")
            End Select
        Next
        Return sb.Append("</body></html>").ToString()
    End Function
End Module
