Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

' Network functions. Every request goes through WebRequest/WebClient, so the http_proxy setting
' reaches the site (MYNET) and the search services.
Partial Module ModFunction
    '网站是否可访问
    Friend Function NetLinked() As Boolean
        ' The site counts as reachable only when a HEAD request for main.htm answers; any failure
        ' or timeout reads as not linked.
        Return UrlIsExist(MYNET & "main.htm")
    End Function

    ''' <summary>
    ''' Only status 200 gives True. A 404 or a 5xx surfaces as a WebException, and that, a timeout
    ''' or a URL WebRequest can't handle all land in the Catch and give False.
    ''' </summary>
    Friend Function UrlIsExist(ByVal u As String) As Boolean
        Try
            Dim req As HttpWebRequest = WebRequest.Create(u)
            req.Method = "HEAD"
            ' The 5 s limit bounds how long a caller such as YpCheck's thread waits on each probe.
            req.Timeout = 5000
            Using res As HttpWebResponse = req.GetResponse()
                Return res.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Page text in the charset the server names, else GB2312 (the search pages); "" on failure.
    Friend Function ReadWebCode(ByVal u As String) As String
        Try
            Dim req As HttpWebRequest = WebRequest.Create(u)
            req.Timeout = 10000
            ' The whole body is buffered first, because the charset is only known from the
            ' response header.
            Using res As HttpWebResponse = req.GetResponse(), ms As New MemoryStream
                res.GetResponseStream().CopyTo(ms)
                ' Appending "" turns a missing ContentType into "" for the regex. "text/html;
                ' charset=utf-8" gives utf-8, while "text/html" falls back to gb2312. An unknown
                ' charset name makes GetEncoding throw, which returns "".
                Dim cs As Match = Regex.Match(res.ContentType & "", "charset=([\w-]+)", RegexOptions.IgnoreCase)
                Return Encoding.GetEncoding(If(cs.Success, cs.Groups(1).Value, "gb2312")).GetString(ms.ToArray())
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ' Lines of a GB2312 text file on the site (lyrics); True when it has any text.
    Friend Function NetTextReadToArray(ByVal u As String, ByRef a() As String) As Boolean
        Try
            ' TrimEnd drops trailing blank lines, so the array ends on the last line of text. On
            ' False, a is left as the caller passed it.
            Dim s As String = Encoding.GetEncoding("gb2312").GetString(New WebClient().DownloadData(u)).TrimEnd()
            If s.Trim() = "" Then Return False
            ' Carriage returns go first, so CRLF and LF files split into the same lines.
            a = Split(Replace(s, vbCr, ""), vbLf)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' b is handed back unchanged when the download or decoding fails, so a caller can pass its
    ''' current picture to keep it.
    ''' </summary>
    Friend Function LoadWebImage(ByVal u As String, ByVal b As Bitmap) As Bitmap
        Try
            Using ms As New MemoryStream(New WebClient().DownloadData(u)), img As Image = Image.FromStream(ms)
                ' Copying into a new Bitmap lets the stream and the decoded image be disposed
                ' here. An image from Image.FromStream needs its stream kept open.
                Return New Bitmap(img)
            End Using
        Catch ex As Exception
            Return b
        End Try
    End Function

    ' Links of a search page: .mp3/.wma files into collMusicLinkLb, other pages into
    ' collMusicMainLink. True when music links were found.
    Friend Function GetMusicLink(ByVal h As String) As Boolean
        ' Only the music collection is reset; collMusicMainLink keeps growing across calls, and
        ' its Contains check skips page links already held.
        collMusicLinkLb.Clear()
        If h = Nothing Then Return False
        For Each m As Match In Regex.Matches(h, "<a\s[^>]*?href\s*=\s*[""']?([^""'\s>]+)", RegexOptions.IgnoreCase)
            ' Both collections are keyed by the link itself, so Contains tests the key. The
            ' extension test on t ignores the query, so "x.mp3?id=1" counts as music.
            Dim s As String = HttpUtility.HtmlDecode(m.Groups(1).Value).TrimEnd("?"c)
            Dim t As String = LCase(Split(s, "?")(0))
            If t.EndsWith(".mp3") OrElse t.EndsWith(".wma") Then
                If Not collMusicLinkLb.Contains(s) Then collMusicLinkLb.Add(s, s)
            ElseIf LCase(s).StartsWith("http") AndAlso Not collMusicMainLink.Contains(s) Then
                collMusicMainLink.Add(s, s)
            End If
        Next
        Return collMusicLinkLb.Count > 0
    End Function

    ' Thread: pictures of the image search for StrKey saved into SavePath as N.jpg, while SeekRun
    ' holds for this key and fewer than ImgAllNum are there.
    Friend Sub SeekImage()
        ' The key and folder are copied, so a new StrKey set meanwhile stops this thread before
        ' its next download rather than mixing pictures.
        Dim key As String = StrKey, dir As String = SavePath, n As Integer = 0
        Dim seen As New List(Of String)
        Try
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Dim word As String = HttpUtility.UrlEncode(key, Encoding.GetEncoding("GB2312"))
            ' The step from up.txt is at least 1, so a 0 or unset value can't stall the loop. With
            ' step 20, pn runs 0, 20, 40 … up to 1000.
            For pn As Integer = 0 To 1000 Step Math.Max(1, CInt(BaiduTpStep))
                Dim html As String = ReadWebCode(BaiduTpID & word & "&pn=" & pn.ToString)
                Dim found As Boolean = False
                For Each m As Match In Regex.Matches(html, "[""'=](http://[^""'\s<>]+?\.jpe?g)[""'\s>]", RegexOptions.IgnoreCase)
                    Dim u As String = m.Groups(1).Value
                    ' seen spans all pages, so a page repeating only old URLs leaves found False.
                    If seen.Contains(u) Then Continue For
                    seen.Add(u) : found = True
                    ' n skips numbers already on disk, so earlier pictures are kept and numbering
                    ' continues after them.
                    Do While File.Exists(dir & n.ToString & ".jpg") : n += 1 : Loop
                    If Not SeekRun OrElse key <> StrKey OrElse n >= ImgAllNum Then Exit Sub
                    Try
                        Dim data() As Byte = New WebClient().DownloadData(u)
                        ' Decoding the bytes first means only data that opens as an image is
                        ' written; a failed download or decode just skips that URL.
                        Using img As Image = Image.FromStream(New MemoryStream(data))  'only real pictures
                            File.WriteAllBytes(dir & n.ToString & ".jpg", data)
                        End Using
                    Catch ex As Exception
                    End Try
                Next
                ' A page with no new picture URL ends the search.
                If Not found OrElse Not SeekRun Then Exit For
            Next
        Catch ex As Exception
        End Try
    End Sub

    ' Thread started in FPlay_Shown: the site's update data (up.txt, "名称=值" lines), the
    ' catalogue data\musi.rar when missing or changed, data\musi.mdb unpacked, membership.
    Friend Sub GetUpInfo()
        Dim upFile As String = DirPath & "up.txt", rarFile As String = DirPath & "data\musi.rar"
        Dim hash As String = Nothing
        Try
            ' If up.txt can't be read, the rest of this Try is skipped: the search settings keep
            ' their earlier values and hash stays Nothing.
            DownFile(MYNET & "up.txt", upFile)
            For Each s As String In File.ReadAllLines(upFile, Encoding.UTF8)
                Dim i As Integer = InStr(s, "=")
                ' Lines without "=" or with an empty name (i < 2) are ignored.
                If i < 2 Then Continue For
                Dim v As String = Trim(Mid(s, i + 1))
                Select Case Trim(Left(s, i - 1))
                    ' Val gives 0 for text that doesn't start with a number.
                    Case "版本号" : BBH = Val(v)
                    Case "数据库号" : SJKH = Val(v)
                    Case "数据库校验" : hash = v
                    Case "歌词搜索" : BaiduGcID = v
                    Case "歌词步长" : BaiduGcStep = Val(v)
                    Case "音乐搜索" : BaiduYyID = v
                    Case "音乐步长" : BaiduYyStep = Val(v)
                    Case "图片搜索" : BaiduTpID = v
                    Case "图片步长" : BaiduTpStep = Val(v)
                End Select
            Next
            ' This runs on a worker thread, so the title change is queued to FPlay's UI thread.
            FPlay.Itself.BeginInvoke(New MethodInvoker(Sub() FPlay.Itself.Text = "旭日MV " & BBH.ToString & " - " & SJKH))
        Catch ex As Exception
        End Try
        Try
            ' With no hash from up.txt an existing file is kept. It is downloaded again only when
            ' missing or when its MD5 differs from the published value.
            If Not File.Exists(rarFile) OrElse (hash <> Nothing AndAlso GetFileHashCode(rarFile) <> hash) Then
                DownFile(MYNET & "musi.rar", rarFile)
            End If
        Catch ex As Exception
        End Try
        ' This runs whatever happened above, so an older data file is still tried.
        If Not FileJmJys(DirPath & "data\musi.mdb") Then ErrShow("音乐数据读取失败！")
        ReadBbhReg()
    End Sub
End Module
