Imports System.Threading
Imports System.Drawing.Imaging

''' <summary>
''' Tests that call the player's module routines and its forms (FPlay, FShow, ImgBrows) directly,
''' without showing FPlay, and then check the lists, menus, grids and files they change. Most tests
''' begin with NewProgramDir for a program folder of their own, then use Player to get FPlay with
''' 本地音乐 chosen. Shared module state such as curMusic, netLinkPing, SH and MYNET is set by each test
''' itself, and some tests set it back before asserting so a failed check cannot leave it changed.
''' Results that arrive later, from worker threads or searches, are awaited with WaitFor. Test
''' pictures are drawn by SavePic and read back afterwards to check that they were replaced.
''' </summary>
Public Class ControlTests
    ' FPlay with 本地音乐 chosen, as FPlay_Shown does; not shown, so its Load does not run.
    Private Shared Function Player() As FPlay
        Dim f As FPlay = FPlay.Itself
        ' The setup runs only while ListL11 is empty. A later call finds 本地音乐 already listed and
        ' returns the form without filling it again.
        If f.ListL11.Items.Count = 0 Then
            ' A new folder is made only when none is set, so a test that called NewProgramDir
            ' first keeps its own folder.
            If DirPath Is Nothing Then NewProgramDir()
            ' ListBox4_LinkReachesProcessStart relies on this list containing both the -------
            ' separator and 软件帮助.
            FPlay.list4LB = "作者主页,软件推荐,软件帮助,-------,百度搜索,谷歌搜索,新浪网站,腾讯网站,凤凰网站,淘宝网站,优酷网站,-------,一听音乐,九天音乐,虾米音乐,-------,雄狮战歌,终极虎啸"
            f.ListL11.Items.Add("本地音乐")
            ' Setting SelectedIndex raises SelectedIndexChanged, so FPlay's handler for the
            ' category runs as if the user had picked it.
            f.ListL11.SelectedIndex = 0
        End If
        Return f
    End Function

    Private Shared Sub SavePic(ByVal file As String, ByVal c As Color, ByVal fmt As ImageFormat)
        ' The stream is closed when Using ends, so the picture file is complete before any test
        ' reads it.
        Using b As New Bitmap(40, 30), g As Graphics = Graphics.FromImage(b), fs As New FileStream(file, FileMode.Create)
            g.Clear(c)
            b.Save(fs, fmt)
        End Using
    End Sub

    <Fact>
    Public Sub GetScjWj_ListsFavouriteZlps()
        Dim d As String = NewProgramDir()
        Dim f As FPlay = Player()
        File.WriteAllText(d & "favorite\a.zlp", "x")
        File.WriteAllText(d & "favorite\b.ZLP", "x")
        File.WriteAllText(d & "favorite\c.txt", "x")
        ' The extension check ignores case, so b.ZLP is listed and c.txt is not. The list is
        ' sorted before comparing because the order in which files are found is not fixed.
        GetScjWj()
        Assert.Equal({d & "favorite\a.zlp", d & "favorite\b.ZLP"}, arrAllMusic.OrderBy(Function(s) s).ToArray())
        ' Row 0 holds the two names in cells 1 and 3, in either order, so only their overlap with
        ' the expected names is counted.
        Assert.Equal(2, {f.DataGridView1.Rows(0).Cells(1).Value, f.DataGridView1.Rows(0).Cells(3).Value}.Intersect({"a.zlp", "b.ZLP"}).Count())
    End Sub

    <Fact>
    Public Sub ErrShow_FromWorkerThread_ShowsNoticeOnOpenWindow()
        NewProgramDir()
        Using w As New FShow ' at least one open window; FPlay is taken first when open
            w.Show()
            ' Stopping Timer1 keeps FShow's own ticks from running while the test checks the form.
            w.Timer1.Enabled = False
            Dim t As New Thread(Sub() ErrShow("收藏夹中还没有音乐！"))
            t.Start()
            ' Join ensures ErrShow has returned; the notice may still reach a form's labMsg later,
            ' so WaitFor polls every open form.
            t.Join()
            Assert.True(WaitFor(Function() Application.OpenForms.Cast(Of Form).Any(
                Function(o) o.Controls("labMsg") IsNot Nothing AndAlso o.Controls("labMsg").Text = "收藏夹中还没有音乐！")))
        End Using
    End Sub

    ' FShow's lyric offset and sheet controls get their windows when FShow loads, on the UI thread, so the
    ' worker threads that first show their panel (GetLrc, DownLoadYpImg) do not own them.
    <Fact>
    Public Sub FShowLoad_MakesPanelControlsOnUiThread()
        NewProgramDir()
        Using w As New FShow
            w.Show()
            w.Timer1.Enabled = False
            ' Panel1 stays hidden after load, yet the controls inside it already have handles.
            Assert.False(w.Panel1.Visible)
            Assert.All({w.nuDown1, w.nuDown2, w.nuDown3, w.LabYp}, Sub(c) Assert.True(c.IsHandleCreated AndAlso Not c.InvokeRequired))
        End Using
    End Sub

    <Fact>
    Public Sub SeekEnd_RestoresListsMenusAndProgress()
        NewProgramDir()
        Dim f As FPlay = Player()
        curMusic.name = "歌"
        ' With netLinkPing True, SeekEnd(True, False) leaves mnuCancel enabled as 搜索; the call
        ' with False, True then disables it.
        netLinkPing = True
        f.ListL11.Enabled = False : f.ListL31.Enabled = False : f.DataGridView1.Enabled = False
        f.mnuMusic.Enabled = False : f.ProgressBar1.Value = 50 : f.mnuCancel.Text = "中止"
        SeekEnd(True, False)
        ' Set back at once so other tests start offline.
        netLinkPing = False
        Assert.True(f.ListL11.Enabled AndAlso f.ListL31.Enabled AndAlso f.DataGridView1.Enabled AndAlso f.mnuMusic.Enabled)
        Assert.Equal(0, f.ProgressBar1.Value)
        Assert.Equal("搜索", f.mnuCancel.Text)
        Assert.True(f.mnuCancel.Enabled)
        SeekEnd(False, True)
        Assert.False(f.mnuCancel.Enabled)
    End Sub

    <Fact>
    Public Sub MnuLbkg_CollapsesAndExpandsFPlay()
        Dim f As FPlay = Player()
        ' With SH at 700, the height expected after expanding again is 670.
        SH = 700
        f.mnuLbkg.PerformClick()
        Assert.Equal("zk", f.mnuLbkg.Text)
        Assert.True(f.Height < f.MPlayer.Height + 100) ' what mnuBjzx/mnuBjhx take for mini mode
        f.mnuLbkg.PerformClick()
        Assert.Equal("sl", f.mnuLbkg.Text)
        Assert.Equal(670, f.Height)
    End Sub

    <Fact>
    Public Sub GetGsLb_FillsSingersAfterAnySinger_AtMost15()
        Dim f As FPlay = Player()
        ' Singers are split at both "," and "、" between the "-" and the "|", and 任意歌手 always comes
        ' first.
        GetGsLb("山歌-甲,乙、丙|一首老歌")
        Assert.Equal({"任意歌手", "甲", "乙", "丙"}, f.ListBox4.Items.Cast(Of String)().ToArray())
        ' Twenty singers still give 15 items: 任意歌手 plus the first 14.
        GetGsLb("合唱-" & String.Join(",", Enumerable.Range(1, 20).Select(Function(i) "歌手" & i)))
        Assert.Equal(15, f.ListBox4.Items.Count)
        ' For a full path, only the text after the "-" in the file name counts, and the extension
        ' is dropped.
        GetGsLb("C:\音乐\老歌-丁.mp3")
        Assert.Equal({"任意歌手", "丁"}, f.ListBox4.Items.Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub EditGcCtl_OnAndOff()
        Dim f As FPlay = Player()
        f.mnuGbbjpj.Enabled = False
        EditGcCtl(True)
        Assert.False(f.ListL11.Enabled)
        Assert.True(f.mnuGbgcpj.Enabled)
        ' EditGcCtl(False) is expected to remove these added columns and rows and to make the grid
        ' read-only again.
        f.DataGridView2.ReadOnly = False
        f.DataGridView2.Columns.Add("c0", "时序")
        f.DataGridView2.Rows.Add()
        EditGcCtl(False)
        Assert.Equal(0, f.DataGridView2.ColumnCount)
        Assert.True(f.DataGridView2.ReadOnly)
        Assert.True(f.ListL11.Enabled)
        Assert.False(f.mnuGbgcpj.Enabled)
    End Sub

    <Fact>
    Public Sub YpCheck_LocalSheetOrNone()
        Dim d As String = NewProgramDir()
        Dim f As FPlay = Player()
        netLinkPing = False
        curMusic.name = "山歌"
        ' A real name gives a folder, and a blank name is refused.
        Assert.True(CreatMusicDirectory(curMusic.name))
        Assert.False(CreatMusicDirectory(" "))
        ' No sheet picture exists in work\山歌 yet, so ypcd stays Nothing and the sheet menu stays
        ' off.
        YpCheck()
        Assert.Null(FPlay.ypcd)
        Assert.False(f.mnuCkyp.Enabled)
        SavePic(d & "work\山歌\山歌.jpg", Color.White, ImageFormat.Jpeg)
        ' A .jpg named after the song is reported as 本地J and enables both mnuCkyp and FShow's
        ' LabYp.
        YpCheck()
        Assert.Equal("本地J", FPlay.ypcd)
        Assert.True(f.mnuCkyp.Enabled)
        Assert.True(FShow.Itself.LabYp.Enabled)
    End Sub

    <Fact>
    Public Sub PlayFmFlash_PlaysInMyFS_SkipsMissingFile()
        Dim d As String = NewProgramDir()
        File.WriteAllBytes(d & "data\gg.swf", {70, 87, 83})
        PlayFmFlash(d & "data\gg.swf")
        ' The second call names a missing file and must leave the first movie loaded and playing.
        PlayFmFlash(d & "data\none.swf")
        Dim fs = CType(FShow.Itself.Controls("myFS"), AxShockwaveFlashObjects.AxShockwaveFlash)
        Assert.Equal(d & "data\gg.swf", fs.Movie)
        Assert.True(fs.Playing)
    End Sub

    <Fact>
    Public Sub ImgBrows_ReplacesChosenBackgroundPicture()
        Dim d As String = NewProgramDir()
        Dim f As FPlay = Player()
        curMusic.name = "歌"
        Directory.CreateDirectory(d & "work\歌")
        Dim dest As String = d & "work\歌\1.jpg"
        SavePic(dest, Color.White, ImageFormat.Jpeg)
        SavePic(d & "new.png", Color.Red, ImageFormat.Png)
        ' The grid row ties the bitmap to dest; making row 0 the current cell tells ImgBrows which
        ' file to replace.
        ImgWritToGrid({New Bitmap(100, 80)}, {dest})
        f.DataGridView2.CurrentCell = f.DataGridView2.Rows(0).Cells(0)
        Dim w As New ImgBrows With {.Text = "本机图片选择"}
        File.WriteAllText(d & "notes.txt", "不是图片 notes")
        ' A file that is not a picture leaves no image and keeps tolTh off, so nothing can be
        ' replaced.
        w.LoadPicture(d & "notes.txt") ' no picture: refused (图片无法打开！), nothing else changes
        Assert.True(w.PictureBox1.Image Is Nothing AndAlso Not w.tolTh.Enabled)
        w.LoadPicture(d & "new.png")
        w.tolTh.PerformClick()
        Assert.False(w.tolTh.Enabled)
        Dim c As Color = GetImgForArray(dest).GetPixel(20, 15)
        ' The colour is checked against a margin rather than exact values, and red shows that
        ' new.png has replaced the white picture.
        Assert.True(c.R > 200 AndAlso c.G < 60)
        ' Ends the grid editing mode the replacement used, so later tests find the lists enabled.
        EditGcCtl(False)
    End Sub

    <Fact>
    Public Sub ImgBrows_SearchedLyricsReplaceSongLrc()
        Dim d As String = NewProgramDir()
        Dim site As String = Path.Combine(Path.GetTempPath(), "amvsite" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(site & "lrc")
        File.WriteAllText(site & "lrc/song.txt", "[00:01.00]new line" & vbCrLf & "[00:05.00]second line" & vbCrLf)
        Dim net As String = MYNET
        MYNET = "file://" & site
        curMusic.name = "song"
        Directory.CreateDirectory(d & "work\song")
        Dim lrc As String = d & "work\song\song.lrc"
        File.WriteAllText(lrc, "[00:01.00]old line" & vbCrLf)
        Dim w As New ImgBrows With {.Text = "搜索网络歌词"}
        Dim h As IntPtr = w.Handle
        w.tolOpen.PerformClick()
        ' The result is not asserted; tolTh becoming enabled marks that the searched text has
        ' arrived.
        WaitFor(Function() w.tolTh.Enabled)
        ' MYNET is set back before any assert, so a failure cannot leave it pointing at the temp
        ' folder.
        MYNET = net
        ' The search alone leaves song.lrc untouched; only tolTh writes the new text.
        Assert.Contains("old line", File.ReadAllText(lrc))
        Assert.Contains("second line", w.TextBox1.Text)
        w.tolTh.PerformClick()
        Assert.Contains("new line", File.ReadAllText(lrc))
        ' arrlrcGc is reloaded from the new file and holds the line text without its time tag.
        Assert.Equal("new line", arrlrcGc(0))
    End Sub

    ' Up to Process.Start: a separator opens nothing, a link goes to Process.Start, which finds no
    ' shell to open it under Mono unless xdg-open can.
    <Fact>
    Public Sub ListBox4_LinkReachesProcessStart_SeparatorDoesNothing()
        Dim f As FPlay = Player()
        ReGetList4Lb()
        ' Choosing the separator must not open anything.
        f.ListBox4.SelectedIndex = f.ListBox4.Items.IndexOf("-------")
        Dim ex As Exception = Record.Exception(Sub() f.ListBox4.SelectedIndex = f.ListBox4.Items.IndexOf("软件帮助"))
        If ex IsNot Nothing Then Assert.Contains("Process.Start", ex.StackTrace) ' else a browser was started
        ' Clearing the selection leaves ListBox4 as it was for later tests.
        f.ListBox4.SelectedIndex = -1
    End Sub
End Class
