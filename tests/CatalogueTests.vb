Imports WMPLib

' The online catalogue on FPlay started online against the stand-in site.
Public Class CatalogueTests
    Implements IDisposable

    ' Stopped and offline again, and the player window gone, for other test classes.
    Public Sub Dispose() Implements IDisposable.Dispose
        StopPlayer()
        netLinkPing = False : SeekRun = False
        FPlay.Itself.Dispose()
    End Sub

    ' FPlay shown online as at start; its GetUpInfo thread unpacks the catalogue (last row whole).
    Private Shared Function Online() As FPlay
        Dim mdb As String = NewProgramDir() & "data\musi.mdb"
        netLinkPing = True
        StartForms()
        Assert.True(WaitFor(Function() DataSeek(mdb, "artor", "select MType from artor where (MArtor='Tom Miller')") AndAlso
                                CStr(MdbTable.Rows(0)(0)) = "欧美歌手" AndAlso BaiduYyID <> Nothing, 30))
        Return FPlay.Itself
    End Function

    Private Shared Sub Pick(ByVal l As ListBox, ParamArray ByVal items() As String)
        For Each s As String In items
            l.SelectedIndex = l.Items.IndexOf(s)
        Next
    End Sub

    Private Shared Function Items(ByVal l As ListBox) As String()
        Return l.Items.Cast(Of String).ToArray()
    End Function

    ' A click on a grid cell as the grid raises it.
    Private Shared Sub ClickCell(ByVal g As DataGridView, ByVal r As Integer, ByVal c As Integer)
        g.CurrentCell = g.Rows(r).Cells(c)
        Raise(g, "OnCellContentClick", New DataGridViewCellEventArgs(c, r))
    End Sub

    Private Shared Function Msg(ByVal f As FPlay) As String
        Return f.Controls("labMsg")?.Text
    End Function

    ' Category rows, a click plays from the site, the singers, a singer searched again.
    <Fact>
    Public Sub Catalogue_ClickPlaysFromSite_SingerPickSeeksAgain()
        Dim f As FPlay = Online()
        Pick(f.ListL11, "流行歌曲") : Pick(f.ListL21, "华语流行") : Pick(f.ListL31, "中文金曲")
        Assert.Equal("记录总数：2", Msg(f))
        Assert.Equal({"春天的雨", "月光小路"}, {f.DataGridView1.Rows(0).Cells(1).Value, f.DataGridView1.Rows(0).Cells(3).Value})
        arrCurMusic(0) = "春天的雨-林晓雨|节奏布鲁斯 R&B <慢板>"
        Raise(f.DataGridView1, "OnCellMouseEnter", New DataGridViewCellEventArgs(1, 0)) ' hovering shows the intro
        Assert.Contains("节奏布鲁斯 R&amp;B &lt;慢板&gt;", File.ReadAllText(DirPath & "temp.htm"))
        ClickCell(f.DataGridView1, 0, 1)
        Assert.Equal({"1", "B"}, Items(f.ListT1))
        Assert.Equal({"任意歌手", "林晓雨"}, Items(f.ListBox4))
        Assert.True(WaitFor(Function() playState = WMPPlayState.wmppsPlaying))
        Assert.Equal(MYNET & "music/春天的雨.wma", f.MPlayer.URL)
        curMusic.gsjj = Nothing
        f.ListBox4.SelectedIndex = 1
        Assert.Equal("林晓雨", curMusic.gsname)
        Assert.StartsWith("华语女歌手", curMusic.gsjj) ' the artor row read after the search
        Assert.Equal(MYNET & "music/春天的雨.wma", f.MPlayer.URL)
    End Sub

    ' After a song's lyrics and sheet came from the site, FShow's offset and sheet
    ' controls are the UI thread's and work.
    <Fact>
    Public Sub SiteLyricsAndSheet_OffsetAndSheetControlsWork()
        Dim f As FPlay = Online(), s As FShow = FShow.Itself
        blnDmtms = True ' FShow draws the lyrics (多媒体模式, as the config starts it)
        Pick(f.ListL11, "流行歌曲") : Pick(f.ListL21, "华语流行") : Pick(f.ListL31, "中文金曲")
        ClickCell(f.DataGridView1, 0, 1) ' 春天的雨
        Assert.True(WaitFor(Function() arrlrcGc IsNot Nothing AndAlso s.LabYp.Enabled AndAlso playState = WMPPlayState.wmppsPlaying, 30))
        Assert.False({s.Panel1, s.nuDown3, s.LabYp, s.nuDown1}.Any(Function(c) c.InvokeRequired))
        f.MPlayer.Ctlcontrols.currentPosition = 1
        s.nuDown3.Value = 8
        Assert.True(WaitFor(Function() intDqh = 2)) ' the 8 s line at 1 s
        Raise(s.LabYp, "OnClick", EventArgs.Empty)
        Assert.True(blnShowYp AndAlso s.nuDown1.Enabled AndAlso ypImg IsNot Nothing)
        Raise(s.LabYp, "OnClick", EventArgs.Empty)
        Assert.False(blnShowYp)
    End Sub

    ' 歌手 → region lists its singers; a singer lists the songs naming them.
    <Fact>
    Public Sub Singers_RegionListsSingers_SingerListsSongs()
        Dim f As FPlay = Online()
        Pick(f.ListL11, "歌手") : Pick(f.ListL21, "华语歌手")
        Assert.Equal({"林晓雨", "陈远航", "周一鸣"}, Items(f.ListL31))
        Pick(f.ListL31, "陈远航")
        Assert.Equal("记录总数：25", Msg(f))
        Assert.All(arrCurMusic, Sub(s) Assert.Contains("陈远航", Split(s, "|")(0)))
        Assert.Equal("月光小路", f.DataGridView1.Rows(0).Cells(1).Value)
    End Sub

    ' A full name typed in the first row, the button row searches and plays it.
    <Fact>
    Public Sub MusicSearch_TypedNameFoundAndPlayed()
        Dim f As FPlay = Online()
        Pick(f.ListL11, "音乐搜索")
        Dim g As DataGridView = f.DataGridView1
        Assert.Equal("此处输入完整音乐名", g.Rows(0).Cells(0).Value)
        g.EditingControl.Text = "月光小路"
        ClickCell(g, 1, 0)
        Assert.Equal({"1", "B"}, Items(f.ListT1))
        Assert.Equal({"月光小路"}, arrCurMusic)
        Assert.True(WaitFor(Function() f.MPlayer.URL = MYNET & "music/月光小路.wma"))
    End Sub

    ' A–Z on a list of over 40 songs and on a region's singers.
    <Fact>
    Public Sub PinyinFilter_LongListAndSingers()
        Dim f As FPlay = Online()
        Pick(f.ListL11, "流行歌曲") : Pick(f.ListL21, "华语流行") : Pick(f.ListL31, "中文流行")
        Assert.Equal(45, arrAllMusic.Length)
        Pick(f.ListT2, "C")
        Assert.Equal({"春天的雨", "彩虹桥", "窗外的风", "城市夜色"}, arrCurMusic.Select(Function(s) Split(s, "-")(0)))
        Assert.Equal("彩虹桥", f.DataGridView1.Rows(0).Cells(3).Value)
        Pick(f.ListT2, "*")
        Assert.Equal(45, arrCurMusic.Length)
        arrAllMusic = Enumerable.Range(1, 45).Select(Function(i) "春" & i).ToArray() ' 45, every one under C
        Pick(f.ListT2, "C")
        Assert.Equal(arrAllMusic, arrCurMusic)
        Pick(f.ListL11, "歌手") : Pick(f.ListL21, "华语歌手") : Pick(f.ListT2, "C")
        Assert.Equal({"陈远航"}, Items(f.ListL31))
    End Sub

    ' While a song plays, it and the next ticked song are fetched into work\;
    ' at the end the next one plays from there.
    <Fact>
    Public Sub PlayingOn_FetchesSongAndNextAhead()
        Dim f As FPlay = Online()
        Pick(f.ListL11, "流行歌曲") : Pick(f.ListL21, "华语流行") : Pick(f.ListL31, "中文金曲")
        ClickCell(f.DataGridView1, 0, 1) ' 春天的雨, 20 s; then 月光小路
        Assert.True(WaitFor(Function() File.Exists(DirPath & "work\月光小路.wma"), 40))
        Assert.True(File.Exists(DirPath & "work\春天的雨\春天的雨.wma"))
        Assert.True(WaitFor(Function() f.MPlayer.URL = DirPath & "work\月光小路.wma", 20))
    End Sub

    ' A site song played to its end is archived with the pictures the search found as
    ' music\<name>.zlp, which 已听音乐 then lists and plays.
    <Fact>
    Public Sub SiteSongPlayedToItsEnd_ArchivedThenListedInPlayedMusic()
        Dim f As FPlay = Online(), w As String = DirPath & "work\樱花之歌"
        Pick(f.ListL11, "全部音乐")
        Dim c As DataGridViewCell = f.DataGridView1.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)).First(Function(x) CStr(x.Value) = "樱花之歌")
        ClickCell(f.DataGridView1, c.RowIndex, c.ColumnIndex) ' 100 s
        Assert.True(WaitFor(Function() playState = WMPPlayState.wmppsPlaying AndAlso GetFileNum(w, "jpg") >= 5, 40))
        f.MPlayer.Ctlcontrols.currentPosition = 45 ' where the song itself is fetched into work\
        Assert.True(WaitFor(Function() File.Exists(w & "\樱花之歌.wma"), 30))
        f.MPlayer.Ctlcontrols.currentPosition = curMusic.yysc - 1
        Assert.True(WaitFor(Function() File.Exists(DirPath & "music\樱花之歌.zlp"), 20))
        Pick(f.ListL11, "本地音乐") : Pick(f.ListL21, "已听音乐")
        Assert.Equal("樱花之歌.zlp", f.DataGridView1.Rows(0).Cells(1).Value)
        ClickCell(f.DataGridView1, 0, 1)
        Assert.True(WaitFor(Function() f.MPlayer.URL = w & "\樱花之歌.wma" AndAlso playState = WMPPlayState.wmppsPlaying))
    End Sub

    ' 重启音乐画面, 百度, 中止 / 搜索.
    <Fact>
    Public Sub Commands_RestartPictures_Baidu_CancelOrSiteSearch()
        Dim f As FPlay = Online()
        playState = WMPPlayState.wmppsPaused
        f.mnuIeyp.PerformClick()
        Assert.Equal(WMPPlayState.wmppsPlaying, playState)
        Assert.True(FShow.Itself.BackgroundWorker2.IsBusy)
        curMusic.name = "月光小路"
        f.mnuBdSeek.Enabled = True
        f.mnuBdSeek.PerformClick()
        Assert.True(FPlay.bdyyss)
        Assert.Equal("百度音乐搜索", FWeb.Text)
        Assert.True(FWeb.Visible)
        FWeb.Close()
        ' 中止 stops a running search
        SeekRun = True : f.mnuCancel.Text = "中止" : f.mnuCancel.Enabled = True
        f.mnuCancel.PerformClick()
        Assert.False(SeekRun)
        Assert.Equal("搜索", f.mnuCancel.Text)
        Assert.False(f.mnuCancel.Enabled)
        ' 搜索 plays the current song from the site, or says it is not there
        curMusic.name = "樱花之歌" : f.mnuCancel.Enabled = True
        f.mnuCancel.PerformClick()
        Assert.Equal(MYNET & "music/樱花之歌.wma", f.MPlayer.URL)
        Assert.Equal("中止", f.mnuCancel.Text)
        curMusic.name = "没有这首歌" : f.mnuCancel.Text = "搜索"
        f.mnuCancel.PerformClick()
        Assert.Equal("音乐不存在或网络超时！", Msg(f))
        Assert.Equal("搜索", f.mnuCancel.Text)
    End Sub
End Class
