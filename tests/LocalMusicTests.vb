Imports System.Reflection
Imports ICSharpCode.SharpZipLib.Zip

' 本地音乐, playing on, 声道, archive commands, closing FShow, offline.
Public Class LocalMusicTests
    Implements IDisposable
    Private Shared ReadOnly Wma As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/site/AutoMv/music/春天的雨.wma")
    Private Const Nf As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ' FPlay as the program opens it offline (in a fresh program folder unless one is set up).
    Private Shared Function Open(Optional ByVal fresh As Boolean = True) As FPlay
        If fresh Then NewProgramDir()
        netLinkPing = False
        Return StartForms()
    End Function

    ' No song playing and no player window left for the next test class.
    Public Sub Dispose() Implements IDisposable.Dispose
        StopPlayer()
        FPlay.Itself.Dispose()
    End Sub

    Private Shared Sub Pick(ByVal l As ListBox, ByVal i As Integer)
        l.SelectedIndex = -1
        l.SelectedIndex = i
    End Sub

    ' 本机音乐 → 选择文件: in\a.wma, b.wma, c-李四.wma picked in the dialog.
    Private Shared Function ChooseFiles() As FPlay
        Dim f As FPlay = Open(), files = {"a", "b", "c-李四"}.Select(Function(n) DirPath & "in\" & n & ".wma").ToArray()
        Directory.CreateDirectory(DirPath & "in")
        Array.ForEach(files, Sub(s) File.Copy(Wma, s))
        Pick(f.ListL21, 0)
        Answer(DialogResult.OK, Sub(dlg) GetType(FileDialog).GetField("fileNames", Nf).SetValue(dlg, files.Select(AddressOf Path.GetFullPath).ToArray()))
        Pick(f.ListL31, 0)
        Return f
    End Function

    ' A click on a grid cell as the grid raises it: name columns 1/3 play, 0/2 tick.
    Private Shared Sub Click(ByVal f As FPlay, ByVal row As Integer, ByVal col As Integer)
        f.DataGridView1.CurrentCell = f.DataGridView1.Rows(row).Cells(col)
        For Each m As String In {"OnCellClick", "OnCellContentClick"}
            Raise(f.DataGridView1, m, New DataGridViewCellEventArgs(col, row))
        Next
    End Sub

    ' A left click in a grid cell as the user makes it, the grid's own handling included.
    Private Shared Sub MouseClick(ByVal f As FPlay, ByVal row As Integer, ByVal col As Integer)
        f.DataGridView1.ReadOnly = False ' as a visit to 音乐搜索 leaves the grid
        Dim r As Rectangle = f.DataGridView1.GetCellDisplayRectangle(col, row, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)
        For Each m As String In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            Raise(f.DataGridView1, m, e)
        Next
        f.DataGridView1.EndEdit() ' what leaving the cell commits
    End Sub

    Private Shared Sub RightClick(ByVal f As FPlay)
        Raise(f.DataGridView1, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
    End Sub

    ' A .zlp as the program packs it: name.wma and n pictures.
    Private Shared Sub MakeZlp(ByVal zlp As String, ByVal name As String, Optional ByVal n As Integer = 0)
        Dim d As String = DirPath & "pack\" & name & "\"
        Directory.CreateDirectory(d)
        File.Copy(Wma, d & name & ".wma")
        For i As Integer = 1 To n
            Jpg(d & i & ".jpg")
        Next
        ClsZip.ZipDir(d, zlp)
    End Sub

    ' A noisy picture, over the 10000 bytes below which FShow's worker deletes it.
    Private Shared Sub Jpg(ByVal file As String)
        Dim r As New Random(1)
        Using b As New Bitmap(160, 120)
            For i As Integer = 0 To 19199
                b.SetPixel(i Mod 160, i \ 160, Color.FromArgb(r.Next() Or &HFF000000))
            Next
            b.Save(file.Replace("\", "/"), Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    Private Shared Function Entries(ByVal zlp As String) As String()
        Using z As New ZipFile(zlp.Replace("\", "/"))
            Return z.Cast(Of ZipEntry).Select(Function(e) e.Name).ToArray()
        End Using
    End Function

    ' The names in the grid's first rows, two per row.
    Private Shared Function Names(ByVal f As FPlay, ByVal rows As Integer) As String()
        Return Enumerable.Range(0, rows * 2).Select(Function(i) CStr(f.DataGridView1.Rows(i \ 2).Cells(1 + 2 * (i Mod 2)).Value)).ToArray()
    End Function

    Private Shared Function Playing() As Boolean
        Return WaitFor(Function() playState = WMPLib.WMPPlayState.wmppsPlaying)
    End Function

    ' `AutoMV.exe song.zlp` in the program folder (GetZlpFile gives the bare name).
    <Fact>
    Public Sub ZlpOnCommandLine_UnzippedIntoWorkAndPlayed()
        Dim d As String = NewProgramDir(), cwd As String = Directory.GetCurrentDirectory()
        MakeZlp(d & "song.zlp", "song")
        Directory.SetCurrentDirectory(d.Replace("\", "/"))
        ZlpFile = "song.zlp"
        Try
            Open(False)
        Finally
            ZlpFile = Nothing
            Directory.SetCurrentDirectory(cwd)
        End Try
        Assert.Equal({"song.wma", Nothing}, Names(FPlay.Itself, 1))
        Assert.Equal(d & "work\song\song.wma", FPlay.Itself.MPlayer.URL)
        Assert.True(Playing())
    End Sub

    <Fact>
    Public Sub ChooseFiles_TwoPerRow_ClickPlaysWithLrcBeside()
        Dim f As FPlay = ChooseFiles()
        File.WriteAllLines(DirPath & "in\b.lrc", Enumerable.Range(1, 6).Select(Function(i) "[00:0" & i & ".00]line " & i))
        Assert.Equal({"a.wma", "b.wma", "c-李四.wma", Nothing}, Names(f, 2))
        MouseClick(f, 0, 0)
        Assert.False(f.DataGridView1.Rows(0).Cells(0).Value) ' a unticked, then ticked again
        MouseClick(f, 0, 0)
        Assert.True(f.DataGridView1.Rows(0).Cells(0).Value)
        Click(f, 0, 3)
        Assert.EndsWith("b.wma", f.MPlayer.URL)
        Assert.True(Playing())
        Assert.Equal("line 1", arrlrcGc(0))
        Assert.Contains("歌曲长度", FShow.Itself.Text)
    End Sub

    <Fact>
    Public Sub ChooseFolder_ListsAudioFiles_OrSaysNone()
        Dim f As FPlay = Open()
        Directory.CreateDirectory(DirPath & "m")
        For Each n As String In {"a.mp3", "b.WAV", "c.mid", "d.wma", "e.zlp", "f.txt"}
            File.WriteAllText(DirPath & "m\" & n, "x")
        Next
        Pick(f.ListL21, 0)
        For Each dir As String In {"m", "data"}
            Answer(DialogResult.OK, Sub(dlg) CType(dlg, FolderBrowserDialog).SelectedPath = Path.GetFullPath(DirPath & dir))
            Pick(f.ListL31, 1)
            If dir = "m" Then Assert.Equal({"a.mp3", "b.WAV", "c.mid", "d.wma", "e.zlp"}, Names(f, 3).Where(Function(s) s IsNot Nothing).OrderBy(Function(s) s))
            If dir = "m" Then Answer(DialogResult.Cancel) : Pick(f.ListL31, 1) ' cancelled: the list stays
            If dir = "m" Then Assert.Equal(5, Names(f, 3).Count(Function(s) s IsNot Nothing))
        Next
        Assert.Equal("目标位置无音频文件！", f.Controls("labMsg").Text)
    End Sub

    <Fact>
    Public Sub PlayedMusic_ListsZlps_ClickUnzipsAndPlays()
        Dim f As FPlay = Open()
        MakeZlp(DirPath & "music\b.zlp", "b", 2)
        File.WriteAllText(DirPath & "music\musicList.txt", "")
        Pick(f.ListL21, 1)
        Assert.Equal({"b.zlp", Nothing}, Names(f, 1))
        Click(f, 0, 1)
        Assert.True(File.Exists(DirPath & "work\b\2.jpg"))
        Assert.Equal(DirPath & "work\b\b.wma", f.MPlayer.URL)
        Assert.True(Playing())
    End Sub

    ' 收藏当前音乐 from 已听音乐, then 从收藏中移出 in 音乐收藏.
    <Fact>
    Public Sub Favourites_AddFromPlayedMusic_ThenRemove()
        Dim f As FPlay = Open()
        MakeZlp(DirPath & "music\a.zlp", "a") : MakeZlp(DirPath & "music\b.zlp", "b", 1)
        Pick(f.ListL21, 1)
        Dim ia As Integer = Array.FindIndex(arrCurMusic, Function(s) s.EndsWith("a.zlp"))
        Click(f, 0, 1 + 2 * ia)
        RightClick(f)
        f.DataGridView1.CurrentCell = f.DataGridView1.Rows(0).Cells(1 + 2 * ia)
        f.cmuScyy.PerformClick()
        Assert.Equal(File.ReadAllBytes(DirPath & "music\a.zlp"), File.ReadAllBytes(DirPath & "favorite\a.zlp"))
        f.DataGridView1.CurrentCell = f.DataGridView1.Rows(0).Cells(3 - 2 * ia) ' b chosen while a plays
        f.cmuScyy.PerformClick()
        Assert.Equal(File.ReadAllBytes(DirPath & "music\b.zlp"), File.ReadAllBytes(DirPath & "favorite\b.zlp"))
        File.Delete(DirPath & "favorite\b.zlp")
        Pick(f.ListL21, 2)
        RightClick(f)
        Assert.False(f.cmuScyy.Enabled)
        f.cmuYcyy.PerformClick()
        Assert.False(File.Exists(DirPath & "favorite\a.zlp"))
        Assert.Null(f.DataGridView1.Rows(0).Cells(1).Value)
    End Sub

    ' 音乐全不选/全选; near the end the work folder is zipped to music\ (online only) and the next ticked song plays.
    <Fact>
    Public Sub NearTheEnd_WorkFolderZipped_NextTickedSongPlays()
        Dim f As FPlay = ChooseFiles()
        f.mnuYyqbx.PerformClick()
        Assert.False(f.DataGridView1.Rows(0).Cells(0).Value)
        f.mnuYyqx.PerformClick()
        Assert.Equal(3, selMusicList.Count)
        MouseClick(f, 0, 2) ' untick b
        Assert.False(f.DataGridView1.Rows(0).Cells(2).Value)
        Click(f, 0, 1)
        Assert.True(Playing())
        For i As Integer = 1 To 5
            Jpg(DirPath & "work\a\" & i & ".jpg")
        Next
        netLinkPing = True
        f.MPlayer.Ctlcontrols.currentPosition = curMusic.yysc - 1.5
        GetType(FShow).GetMethod("GetSongTime", Nf).Invoke(FShow.Itself, Nothing) ' FShow's worker polls this
        netLinkPing = False : SeekRun = False ' no picture search left running for c
        Assert.EndsWith("c-李四.wma", f.MPlayer.URL)
        Assert.True(WaitFor(Function() FShow.Itself.Text.Contains("歌手：李四 ")))
        Assert.Contains("5.jpg", Entries(DirPath & "music\a.zlp"))
    End Sub

    <Fact>
    Public Sub ChannelMenu_SetsBalance()
        Dim f As FPlay = FPlay.Itself
        f.mnuZsd.PerformClick()
        Assert.Equal(-100, f.MPlayer.settings.balance)
        f.mnuYsd.PerformClick()
        Assert.Equal(100, f.MPlayer.settings.balance)
        f.mnuSsd.PerformClick()
        Assert.Equal(0, f.MPlayer.settings.balance)
    End Sub

    ' 重制音乐压缩包 with 10 pictures, then 删除当前音乐 and 删除全部已听音乐, each confirmed.
    <Fact>
    Public Sub ArchiveCommands_RemakeDeleteCurrentDeleteAll()
        Dim f As FPlay = Open(), zlp As String = DirPath & "music\s.zlp"
        MakeZlp(zlp, "s", 9)
        Pick(f.ListL21, 1)
        Click(f, 0, 1)
        Assert.True(Playing())
        Jpg(DirPath & "work\s\10.jpg")
        f.mnuCzysb.PerformClick()
        Assert.Contains("10.jpg", Entries(zlp))
        f.mnuDelMusic.Enabled = True ' on only after a song failed to load
        Answer(DialogResult.Yes)
        f.mnuDelMusic.PerformClick()
        Assert.False(File.Exists(zlp) OrElse File.Exists(DirPath & "work\s\s.wma"))
        Assert.Equal("", f.DataGridView1.Rows(0).Cells(1).Value)
        f.MPlayer.Ctlcontrols.stop()
        WaitFor(Function() f.mnuDelAllMusic.Enabled)
        MakeZlp(DirPath & "music\x.zlp", "x")
        File.WriteAllText(DirPath & "music\keep.txt", "x")
        Answer(DialogResult.Yes)
        f.mnuDelAllMusic.PerformClick()
        Assert.Equal({"keep.txt", "musicList.txt"}, Directory.GetFiles(DirPath & "music").Select(AddressOf Path.GetFileName).OrderBy(Function(s) s))
    End Sub

    ' Closing FShow (退出系统 is End, which would end the test host: not run).
    <Fact>
    Public Sub ClosingFShow_OnlyHidesIt_MultimediaModeOff()
        Dim f As FPlay = Open(), w As FShow = FShow.Itself
        f.mnuDmtms.Checked = True
        w.Close()
        Assert.False(w.IsDisposed OrElse w.Visible OrElse f.mnuDmtms.Checked OrElse blnDmtms)
        f.mnuDmtms.PerformClick() ' back on, as the notice says
        Assert.True(w.Visible AndAlso blnDmtms)
    End Sub
End Class
