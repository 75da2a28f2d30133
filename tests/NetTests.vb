Imports System.Net
Imports System.Linq
Imports System.Text

' Needs the stand-in site server (stubs/SiteServer) on 127.0.0.1:8088 and http_proxy pointing at it.
Public Class NetTests
    ''' <summary>
    ''' These are the search URLs GetUpInfo must load. Each ends in "word=", so a keyword is
    ''' appended directly.
    ''' </summary>
    Private Const Lyric As String = "http://mp3.search.example/m?tn=lyric&word="
    Private Const Image As String = "http://image.search.example/i?tn=image&word="

    Private Shared Function Gb(ByVal s As String) As String
        Return String.Concat(Encoding.GetEncoding("GB2312").GetBytes(s).Select(Function(b) "%" & b.ToString("x2")))
    End Function

    <Fact>
    Public Sub GetUpInfo_SearchSettingsAndCatalogue()
        Dim d As String = NewProgramDir()
        ' All globals are cleared first, so the asserts show what GetUpInfo itself set.
        BaiduGcID = Nothing : BaiduYyID = Nothing : BaiduTpID = Nothing : SJKH = 0 : blnReg = False
        GetUpInfo()
        Assert.Equal(Lyric, BaiduGcID)
        Assert.Equal(Image, BaiduTpID)
        Assert.StartsWith("http://", BaiduYyID)
        Assert.Equal(10S, BaiduTpStep)
        Assert.Equal(1, SJKH)
        ' The catalogue archive must be downloaded into data.
        Assert.True(File.Exists(d & "data\musi.rar"))
        ' the catalogue: one category with over 40 songs for the A-Z filter, singers by region
        Assert.True(DataSeek(d & "data\musi.mdb", "music", "select MName,MInfor from music where (instr(MType,'中文流行') > 0 )"))
        Assert.True(MdbTable.Rows.Count > 40)
        Assert.True(DataSeek(d & "data\musi.mdb", "artor", "select MArtor,MInfor from artor where (MType='日韩歌手')"))
        ' membership stays refused: the site has no user\ files
        Assert.False(blnReg)
        ' The membership flag is read back from config.xml as the text "False".
        Assert.Equal("False", ReadXml(d & "data\config.xml", "注册会员", "title"))
        ' musi.mdb is unpacked again on a start even when musi.rar is current
        File.Delete(d & "data\musi.mdb")
        GetUpInfo()
        Assert.True(File.Exists(d & "data\musi.mdb"))
    End Sub

    <Fact>
    Public Sub GetMusicLink_SortsLinks()
        collMusicMainLink.Clear()
        ' The HTML holds three audio links (one .mp3, an upper-case .WMA with a query, a .wma with
        ' a bare "?"), a page link and an img tag.
        Dim html As String = "<a href=""http://a.example/x/1.mp3"">1</a> <a class=m href='http://a.example/2.WMA?id=3'>2</a>" &
            "<a href=""http://a.example/3.wma?"">3</a><a href=""http://a.example/page2.htm"">下页</a><img src=""http://a.example/p.jpg"">"
        Assert.True(GetMusicLink(html))
        ' All three audio links are kept.
        Assert.Equal(3, collMusicLinkLb.Count)
        ' The collection is 1-based. A real query string is kept, while the bare trailing "?" at
        ' item 3 is stripped.
        Assert.Equal("http://a.example/2.WMA?id=3", collMusicLinkLb(2))
        Assert.Equal("http://a.example/3.wma", collMusicLinkLb(3))
        ' The page link goes to the main-link collection.
        Assert.Equal(1, collMusicMainLink.Count)
        ' With no audio link, the call returns False and the list is left empty.
        Assert.False(GetMusicLink("<a href=""http://a.example/page2.htm"">下页</a>"))
        Assert.Equal(0, collMusicLinkLb.Count)
    End Sub

    <Fact>
    Public Sub MusicSearch_FindsSiteMusic()
        Dim url As String = "http://cgi.music.soso.com/fcgi-bin/m.q?w=" & UCase(Gb("春天")) & "&p=1&source=1&t=0"
        Assert.True(GetMusicLink(ReadWebCode(url)))
        Assert.EndsWith("/AutoMv/music/春天的雨.wma", collMusicLinkLb(1))
        Assert.True(UrlIsExist(collMusicLinkLb(1)))
        ' The keyword is swapped in with lowercase encoding for a title the search does not have,
        ' so no link is found.
        Assert.False(GetMusicLink(ReadWebCode(Replace(url, UCase(Gb("春天")), Gb("没有这首歌")))))
        Assert.False(UrlIsExist(MYNET & "music/没有这首歌.wma"))
    End Sub

    <Fact>
    Public Sub Lyrics_SiteFileAndSearch()
        Dim d As String = NewProgramDir()
        Dim a() As String = Nothing
        Assert.True(NetTextReadToArray(MYNET & "lrc/春天的雨.txt", a))
        ' a is filled by reference, and a(2) is the first timed line.
        Assert.Equal("[00:01.00]春天的雨轻轻地下", a(2))
        Assert.False(NetTextReadToArray(MYNET & "lrc/月光小路.txt", a))
        ' no site file: the lyric search finds the .lrc (GetGc)
        BaiduGcID = Lyric : BaiduGcStep = 10
        curMusic.name = "月光小路" : curMusic.gsname = "任意歌手"
        Directory.CreateDirectory(d & "work\月光小路")
        ModWlds.GetGc()
        Assert.True(File.Exists(d & "work\月光小路\月光小路.lrc"))
        Assert.Equal(5, arrlrcGc.Length) 'timed lines
        ' nothing found
        curMusic.name = "没有这首歌"
        Directory.CreateDirectory(d & "work\没有这首歌")
        ModWlds.GetGc()
        Assert.False(File.Exists(d & "work\没有这首歌\没有这首歌.lrc"))
    End Sub

    <Fact>
    Public Sub SeekImage_SavesPictures()
        Dim d As String = NewProgramDir()
        ' SeekRun is set before the search and cleared at the end, so no later test sees a search
        ' still running.
        BaiduTpID = Image : BaiduTpStep = 10 : ImgAllNum = 20 : SeekRun = True
        StrKey = "春天的雨" : SavePath = d & "work\春天的雨\"
        SeekImage()
        Assert.Equal(2, Directory.GetFiles(SavePath, "*.jpg").Length)
        ' The saved picture must be over 10000 bytes.
        Assert.True(New FileInfo(SavePath & "1.jpg").Length > 10000)
        ' at most ImgAllNum pictures
        ImgAllNum = 1 : StrKey = "月光小路" : SavePath = d & "work\月光小路\"
        SeekImage()
        ' With a limit of 1, exactly one file is saved, named 0.jpg.
        Assert.Equal({"0.jpg"}, Directory.GetFiles(SavePath).Select(Function(f) Path.GetFileName(f)))
        ' nothing found
        ImgAllNum = 20 : StrKey = "没有这首歌" : SavePath = d & "work\没有这首歌\"
        SeekImage()
        Assert.Empty(Directory.GetFiles(SavePath))
        SeekRun = False
    End Sub

    <Fact>
    Public Sub LoadWebImage_SingerPictureOrFallback()
        Dim fb As New Bitmap(2, 2)
        Dim b As Bitmap = LoadWebImage(MYNET0 & "source/image_dhx/rw/gs/林晓雨.jpg", fb)
        ' A found picture comes back as a new 100-pixel-wide bitmap. A missing one returns the
        ' fallback object itself.
        Assert.NotSame(fb, b)
        Assert.Equal(100, b.Width)
        Assert.Same(fb, LoadWebImage(MYNET0 & "source/image_dhx/rw/gs/没有.jpg", fb))
    End Sub

    <Fact>
    Public Sub SiteUnreachable_NetLinkedFalse()
        Assert.True(NetLinked())
        Dim saved As IWebProxy = WebRequest.DefaultWebProxy
        Try
            ' A proxy on port 1 makes every request fail, so NetLinked is False and ReadWebCode
            ' returns "". Finally restores the proxy for later tests.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:1")
            Assert.False(NetLinked())
            Assert.Equal("", ReadWebCode(MYNET & "main.htm"))
        Finally
            WebRequest.DefaultWebProxy = saved
        End Try
    End Sub

    ' The sheet music, the site's part: a sheet only the site holds is found and fetched into the song's folder.
    <Fact>
    Public Sub YpCheck_SiteSheetFetchedIntoWork()
        Dim d As String = NewProgramDir()
        curMusic.name = "春天的雨"
        Directory.CreateDirectory(d & "work\春天的雨")
        ' netLinkPing is on only for YpCheck and reset in Finally, so later tests run offline.
        netLinkPing = True
        Try
            YpCheck()
        Finally
            netLinkPing = False
        End Try
        Assert.Equal("网络G", FPlay.ypcd)
        ' The fetched sheet is saved as a .gif named after the song, in the song's work folder.
        Assert.True(File.Exists(d & "work\春天的雨\春天的雨.gif"))
    End Sub
End Class
