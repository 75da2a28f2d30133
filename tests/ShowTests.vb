Imports System.Reflection
Imports WMPLib.WMPPlayState

' Lyrics, pictures, sheet music and settings on FShow while a local song plays.
Public Class ShowTests
    Implements IDisposable
    ''' <summary>
    ''' Five lines at 0, 1.5, 3, 20 and 40 s. The tests use Replace to add beats to REMI or to move
    ''' LA to 59.6 s, which the edit grids show as 01:00.
    ''' </summary>
    Const Lrc As String = "[00:00.00]DO" & vbCrLf & "[00:01.50]REMI" & vbCrLf & "[00:03.00]FA" & vbCrLf & "[00:20.00]SOL" & vbCrLf & "[00:40.00]LA" & vbCrLf
    ''' <summary>
    ''' Private instance members, as read by reflection below: myBuffer, partName, seeking and the
    ''' dialog's owner.
    ''' </summary>
    Const NP As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ' New program folder with work\song (and its .lrc); FShow open with its worker; 本地音乐 chosen in FPlay (not shown).
    Private Shared Function NewSong(Optional ByVal text As String = Nothing) As String
        Dim d As String = NewProgramDir(), f As FPlay = FPlay.Itself, s As FShow = FShow.Itself
        ' Multimedia mode is set both in the flag and in the menu check so they agree. The
        ' settings test clicks mnuDmtms and expects the flag to follow.
        blnDmtms = True : f.mnuDmtms.Checked = True
        SW = Screen.PrimaryScreen.WorkingArea.Width : SH = Screen.PrimaryScreen.WorkingArea.Height ' as Sub_Main sets them
        ' A missing handle means FShow has not been shown yet in this run. Only then is Timer1
        ' waited for, for up to 3 s, before it is turned off.
        Dim first As Boolean = Not s.IsHandleCreated
        s.Show()
        If first Then WaitFor(Function() s.Timer1.Enabled, 3)
        s.Timer1.Enabled = False ' it would show FPlay
        ' The category is added only once, so repeated tests do not duplicate it. list4LB is set
        ' only on that first add.
        If Not f.ListL11.Items.Contains("本地音乐") Then FPlay.list4LB = "作者主页" : f.ListL11.Items.Add("本地音乐")
        f.ListL11.SelectedItem = "本地音乐"
        ' work\song matches the name of song.wav, and tests put song.lrc and the numbered pictures
        ' there.
        Directory.CreateDirectory(d & "work\song")
        ' With no text, no .lrc is written, as in the picture and particle tests.
        If text IsNot Nothing Then File.WriteAllText(d & "work\song\song.lrc", text)
        Return d
    End Function

    ' The player stopped after each test, so no song plays on into the next.
    Public Sub Dispose() Implements IDisposable.Dispose
        StopPlayer()
        ' Resets what the online, photo-folder and settings tests change, so it does not carry
        ' into the next test.
        netLinkPing = False : collZpName.Clear() : FPlay.Itself.mnuZpbj.Checked = False
    End Sub

    ' A click on song.wav in the 本机音乐 grid.
    Private Shared Sub PlaySong()
        ' The song sits in the program folder's root, while its lyrics and pictures sit in
        ' work\song.
        PlayerTests.WriteWav(DirPath & "song.wav", 100)
        GridSelectEnd(DirPath & "song.wav", "本地音乐")
        Assert.True(WaitFor(Function() playState = wmppsPlaying))
    End Sub

    Private Shared Sub Pic(ByVal file As String, ByVal c As Color)
        Using b As New Bitmap(120, 90), g As Graphics = Graphics.FromImage(b)
            g.Clear(c)
            ' A 120×90 image of at least 3 bytes a pixel holds over 32000 bytes of pixels. It is
            ' saved as BMP even under a .jpg name.
            b.Save(file.Replace("\", "/"), Imaging.ImageFormat.Bmp) ' > 10000 bytes, as the worker wants
        End Using
    End Sub

    ' True when the frame FShow's worker last drew (and rendered to the window) shows c in its upper half.
    Private Shared Function Shows(ByVal c As Color) As Boolean
        Using b As New Bitmap(CInt(w0), CInt(h0)), g As Graphics = Graphics.FromImage(b)
            ' Renders FShow's private buffer into a local bitmap, so the check reads what was
            ' drawn, not the screen.
            CType(GetType(FShow).GetField("myBuffer", NP).GetValue(FShow.Itself), BufferedGraphics).Render(g)
            ' Both samples must be near c. Example: (245,12,198) against (250,10,200) gives
            ' 5+2+2=9, under 12, so it matches.
            Return {b.GetPixel(b.Width \ 4, b.Height \ 4), b.GetPixel(3 * b.Width \ 4, b.Height \ 4)}.All(
                Function(p) Math.Abs(CInt(p.R) - c.R) + Math.Abs(CInt(p.G) - c.G) + Math.Abs(CInt(p.B) - c.B) < 12)
        End Using
    End Function

    <Fact>
    Public Sub Lyrics_FollowThePosition_AndTheOffset()
        NewSong(Lrc)
        PlaySong()
        Assert.Equal({"DO", "REMI", "FA", "SOL", "LA"}, arrlrcGc)
        ' Index 2 is FA, reached once playback passes 3.00 s.
        Assert.True(WaitFor(Function() intDqh = 2))
        Assert.Equal({"1", "1", "1", "0"}, arrLrcBj.Take(4)) ' per-character highlight of the lines reached
        ' From about 3 s, 20 s ahead lands past SOL at 20 s but before LA at 40 s, which gives
        ' index 3.
        FShow.Itself.nuDown3.Value = 20 ' lyrics 20 s ahead
        Assert.True(WaitFor(Function() intDqh = 3))
    End Sub

    <Fact>
    Public Sub RefreshReloadsLrc_SearchOpensLyricSearch()
        Dim d As String = NewSong(Lrc), f As FPlay = FPlay.Itself
        PlaySong()
        ' The file changes after the load, so the old five lines stay until the refresh.
        File.WriteAllText(d & "work\song\song.lrc", "[00:01.00]NEW")
        netLinkPing = True ' 搜索歌词 is offered online only
        f.MPlayer.Ctlcontrols.pause() ' the lyric commands are offered on pause
        Assert.True(WaitFor(Function() playState = wmppsPaused))
        ' Refresh reads the file again, leaving only the one new line.
        f.mnuSxgc.PerformClick()
        Assert.Equal({"NEW"}, arrlrcGc)
        f.mnuSeekGc.PerformClick()
        Assert.True(FImg.Visible AndAlso FImg.Text = "搜索网络歌词")
        Assert.True(WaitFor(Function() Not CBool(GetType(ImgBrows).GetField("seeking", NP).GetValue(FImg)), 30)) ' its search puts this song's lyrics back
        FImg.Close()
    End Sub

    <Fact>
    Public Sub EditLineTimes_StampsPosition_SavedOnClose()
        Dim d As String = NewSong(Lrc.Replace("]REMI", "]{1311}REMI").Replace("00:40.00", "00:59.60")), f As FPlay = FPlay.Itself, g As DataGridView = f.DataGridView2
        PlaySong()
        f.mnuBjhx.PerformClick()
        Assert.Equal("00:02", g.Rows(1).Cells(0).Value) ' 1.5 s
        Assert.Equal("01:00", g.Rows(4).Cells(0).Value) ' 59.6 s
        ' Playing from 7 s means a click on a time cell stamps 00:07.
        f.MPlayer.Ctlcontrols.currentPosition = 7
        f.MPlayer.Ctlcontrols.play()
        Assert.True(WaitFor(Function() playState = wmppsPlaying))
        g.CurrentCell = g.Rows(1).Cells(0)
        Raise(g, "OnCellClick", New DataGridViewCellEventArgs(0, 1))
        Assert.Equal("00:07", g.Rows(1).Cells(0).Value)
        ' Queued before the click, because the confirmation blocks until it is answered.
        Answer(DialogResult.Yes)
        f.mnuGbgcpj.PerformClick()
        Assert.Contains("[00:07]{1311}REMI", File.ReadAllText(d & "work\song\song.lrc"))
        ' Saving reloads the lyrics: the line is drawn with its beats in angle brackets and starts
        ' at 7.0 s.
        Assert.Equal(7.0F, arrLrcHx(Array.IndexOf(arrlrcGc, "<1311>REMI"))) ' reloaded
        Assert.Equal("1311", arrLrcZx(Array.IndexOf(arrlrcGc, "<1311>REMI")).zxc) ' with its beats
    End Sub

    <Fact>
    Public Sub EditBeats_1To7_SavedAsTimeBeatsText()
        Dim d As String = NewSong(Lrc.Replace("00:40.00", "00:59.60")), f As FPlay = FPlay.Itself, g As DataGridView = f.DataGridView2
        PlaySong()
        ' Row 2 holds the characters of REMI and row 3 their beats, each in cells 1 to 4.
        f.mnuBjzx.PerformClick()
        Assert.Equal("01:00", g.Rows(8).Cells(0).Value) ' LA at 59.6 s
        ' Leaving for column 1 ends each edit. 9 and 0 are typed first to see them turned away.
        For Each v As String In {"9", "0", "3"} ' typed over the beat of E, then leaving the cell
            g.CurrentCell = g.Rows(3).Cells(2)
            g.BeginEdit(True)
            g.EditingControl.Text = v
            g.CurrentCell = g.Rows(3).Cells(1)
        Next
        ' Only 3 is kept, so the beats of REMI become 1311.
        Assert.Equal("3", CStr(g.Rows(3).Cells(2).Value))
        Answer(DialogResult.Yes)
        f.mnuGbgcpj.PerformClick()
        Dim saved As String = File.ReadAllText(d & "work\song\song.lrc")
        Assert.Contains("[00:02]{1311}REMI", saved)
        ' Each of LA's two characters is saved with beat 1.
        Assert.Contains("{11}LA", saved) ' the last line too
        Assert.Equal("1311", arrLrcZx(1).zxc)
        Assert.Equal("<1311>REMI", arrlrcGc(1)) ' drawn as REMI
        f.mnuBjzx.PerformClick() ' a second edit offers the saved beats
        Assert.Equal({"R", "E", "M", "I", "1", "3", "1", "1"}, {2, 3}.SelectMany(Function(r) Enumerable.Range(1, 4).Select(Function(c) CStr(g.Rows(r).Cells(c).Value))))
        Answer(DialogResult.Yes)
        f.mnuGbgcpj.PerformClick()
        ' Saving the unchanged beats writes the same file.
        Assert.Equal(saved, File.ReadAllText(d & "work\song\song.lrc"))
    End Sub

    ' A Chinese lyric word picks the particles, under 宋体, the lyric font of a Chinese song name.
    <Fact>
    Public Sub Particles_PickedByAChineseLyricWord()
        Dim d As String = NewSong(), part As FieldInfo = GetType(FShow).GetField("partName", NP)
        ' Cleared so that the wait passes only when a new part name is picked.
        part.SetValue(FShow.Itself, Nothing)
        Directory.CreateDirectory(d & "work\晚歌")
        ' The song's folder and .lrc take its name and are written in GB2312. The third line holds
        ' 雨.
        File.WriteAllLines(d & "work\晚歌\晚歌.lrc", {"[00:00]一二", "[00:01]三四", "[00:02]你说雨停了就回家", "[00:30]五六", "[00:40]七八", "[00:50]九十"}, Text.Encoding.GetEncoding("GB2312"))
        PlayerTests.WriteWav(d & "晚歌.wav", 60)
        GridSelectEnd(d & "晚歌.wav", "本地音乐")
        Assert.True(WaitFor(Function() CStr(part.GetValue(FShow.Itself)) = "rain", 15))
    End Sub

    <Fact>
    Public Sub SlideShow_ShowsTheSongsPicturesInTurn()
        Dim d As String = NewSong()
        ' The channels are so far apart that no colour passes the match under 12 for another.
        Dim cs() As Color = {Color.FromArgb(250, 10, 200), Color.FromArgb(10, 200, 250), Color.FromArgb(200, 250, 10)}
        For i As Integer = 0 To 2 : Pic(d & "work\song\" & (i + 1) & ".jpg", cs(i)) : Next
        PlaySong()
        Dim seen As New HashSet(Of Integer) ' those that have filled a frame
        ' The test passes once two different pictures have filled a frame within 90 s, which shows
        ' the frames turn.
        Assert.True(WaitFor(Function()
                                ' FindIndex returns -1 when the frame shows none of the three, as
                                ' between pictures.
                                Dim i As Integer = Array.FindIndex(cs, AddressOf Shows)
                                If i >= 0 Then seen.Add(i)
                                Return seen.Count >= 2
                            End Function, 90))
    End Sub

    <Fact>
    Public Sub PhotoFolder_TenPhotosBecomeThePictures_FewerRefused()
        Dim d As String = NewSong(), f As FPlay = FPlay.Itself, c As Color = Color.FromArgb(30, 220, 90)
        Directory.CreateDirectory(d & "photos")
        For i As Integer = 1 To 9 : Pic(d & "photos\" & i & ".bmp", c) : Next
        ' Fill sets the path on the folder dialog reached through the modal form's owner field.
        Answer(DialogResult.OK, Sub(dlg) CType(dlg, FolderBrowserDialog).SelectedPath = d & "photos")
        f.mnuZpbj.PerformClick()
        ' With nine photos the menu stays unchecked and no names are collected.
        Assert.False(f.mnuZpbj.Checked OrElse collZpName.Count > 0) ' too few
        ' The tenth photo makes the same folder accepted.
        Pic(d & "photos\10.bmp", c)
        Answer(DialogResult.OK, Sub(dlg) CType(dlg, FolderBrowserDialog).SelectedPath = d & "photos")
        f.mnuZpbj.PerformClick()
        Assert.True(f.mnuZpbj.Checked)
        PlaySong()
        DeleteWorkDirectory() ' the start's clean of work\ meets the playing song
        Assert.True(WaitFor(Function() Shows(c), 60))
        ' The worker is still running after the work folder was cleaned.
        Assert.True(FShow.Itself.BackgroundWorker2.IsBusy)
    End Sub

    <Fact>
    Public Sub EditBackground_ThumbnailClickShowsPictureOnFShow()
        Dim d As String = NewSong(), f As FPlay = FPlay.Itself, g As DataGridView = f.DataGridView2
        Pic(d & "work\song\1.jpg", Color.Red)
        Pic(d & "work\song\2.jpg", Color.Blue)
        PlaySong()
        f.mnuPjbj.PerformClick()
        Assert.Equal("本机图片选择", FImg.Text)
        ' Thumbnails follow the file order, so row 1 is 2.jpg.
        Assert.EndsWith("2.jpg", g.Rows(1).Cells(0).ToolTipText)
        Dim h As IntPtr = g.Handle ' as shown in FPlay
        g.CurrentCell = g.Rows(1).Cells(0)
        Raise(g, "OnCellClick", New DataGridViewCellEventArgs(0, 1))
        ' Clicking the blue thumbnail sets FShow's background to that picture.
        Assert.Equal(Color.Blue.ToArgb(), CType(FShow.Itself.BackgroundImage, Bitmap).GetPixel(5, 5).ToArgb())
        f.mnuGbbjpj.PerformClick()
        Assert.True(FImg.IsDisposed AndAlso Not g.Visible)
    End Sub

    <Fact>
    Public Sub Sheet_ToggledOverFShow_TransparencyAndPart_InWindow()
        Dim d As String = NewSong(), f As FPlay = FPlay.Itself, s As FShow = FShow.Itself
        Using b As New Bitmap(200, 100), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.Blue)
            b.Save(d.Replace("\", "/") & "work/song/song.gif", Imaging.ImageFormat.Gif)
        End Using
        PlaySong()
        ' The sheet is offered once song.gif is found in work\song.
        Assert.True(WaitFor(Function() s.LabYp.Enabled AndAlso f.mnuCkyp.Enabled))
        Raise(s.LabYp, "OnClick", EventArgs.Empty)
        Assert.True(blnShowYp AndAlso s.nuDown1.Enabled)
        ' nuDown1 at 150 gives an alpha of about 150. The asserted range allows for rounding.
        s.nuDown1.Value = 150
        s.nuDown2.Value = 4
        Assert.Equal(New Size(200, 40), ypImg.Size)
        Assert.InRange(CInt(ypImg.GetPixel(5, 5).A), 148, 152)
        Raise(s.LabYp, "OnClick", EventArgs.Empty)
        Assert.False(blnShowYp OrElse s.nuDown1.Enabled)
        If FWeb.IsDisposed Then f.mnuCkyp.PerformClick() ' a closed window is only reopened by the first click
        f.mnuCkyp.PerformClick()
        ' The window takes the song's title, and yp.jpg is written under picture\tempImg.
        Assert.True(FWeb.Visible AndAlso FWeb.Text = "song" AndAlso File.Exists(d & "picture\tempImg\yp.jpg"))
        FWeb.Close()
    End Sub

    <Fact>
    Public Sub Settings_AppliedAtOnce_AndSaved()
        Dim d As String = NewSong(), f As FPlay = FPlay.Itself
        ' Each menu starts opposite its asserted value, so one click on each gives True, True,
        ' False, False. NewSong has already checked mnuDmtms.
        f.mnuBjsd.Checked = False : f.mnuJdtp.Checked = False : f.mnuSczq.Checked = True
        For Each m As ToolStripMenuItem In {f.mnuJdtp, f.mnuBjsd, f.mnuSczq, f.mnuDmtms}
            m.PerformClick()
        Next
        ' The keys are listed in the same order as the menus clicked.
        Assert.Equal({"True", "True", "False", "False"}, {"较大图片", "背景速度", "视窗置前", "多媒体模式"}.Select(Function(k) ReadXml(d & "data\config.xml", k, "title")))
        ' With multimedia mode off, FShow is hidden.
        Assert.True(ImgMaxSize = 300 AndAlso FShow.bcX = 2 AndAlso Not (FShow.Itself.TopMost OrElse blnDmtms OrElse FShow.Itself.Visible))
        f.mnuDmtms.PerformClick()
        Assert.True(blnDmtms AndAlso FShow.Itself.Visible)
    End Sub
End Class
