Imports System.Diagnostics
Imports Microsoft.Win32
Imports WMPLib

' The media player as FPlay wires it (FPlay.Player MPlayer_PlayStateChange), the wallpaper job and the
' Windows DLL entries (dllmap in App.config).
Public Class PlayerTests
    ' A silent 8 kHz 8-bit mono WAV of the given length.
    Friend Shared Sub WriteWav(ByVal file As String, ByVal seconds As Double)
        Dim n As Integer = CInt(8000 * seconds)
        Using w As New BinaryWriter(IO.File.Create(file.Replace("\", "/")))
            w.Write("RIFF".ToCharArray()) : w.Write(36 + n) : w.Write("WAVEfmt ".ToCharArray())
            w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(8000)
            w.Write(CShort(1)) : w.Write(CShort(8)) : w.Write("data".ToCharArray()) : w.Write(n)
            w.Write(Enumerable.Repeat(CByte(128), n).ToArray())
        End Using
    End Sub

    ' Sets the URL as the program does and records playState after each handler call, until `last`.
    Private Shared Function PlayStates(ByVal url As String, ByVal last As WMPPlayState) As List(Of WMPPlayState)
        Dim seen As New List(Of WMPPlayState)
        Dim mp As AxWMPLib.AxWindowsMediaPlayer = FPlay.Itself.MPlayer
        Dim rec As AxWMPLib._WMPOCXEvents_PlayStateChangeEventHandler = Sub(s, e) seen.Add(playState)
        WaitFor(Function() False, 0.2) ' states an earlier test left queued are raised first
        AddHandler mp.PlayStateChange, rec
        Try
            curMusic.link = url
            mp.URL = url
            mp.Ctlcontrols.play()
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Do Until seen.Contains(last) OrElse sw.Elapsed.TotalSeconds > 15
                Application.DoEvents() : Threading.Thread.Sleep(10)
            Loop
            Application.DoEvents()
        Finally
            RemoveHandler mp.PlayStateChange, rec
        End Try
        Return seen
    End Function

    <Fact>
    Public Sub Song_PlaysToItsEnd_AsTheHandlerSeesIt()
        NewProgramDir()
        curMusic.name = "song" : curMusic.gsname = Nothing
        Directory.CreateDirectory((DirPath & "work\song").Replace("\", "/"))
        Dim wav As String = DirPath & "work\song\song.wav"
        WriteWav(wav, 1.2)
        Dim t As Boolean = FShow.Itself.Timer1.Enabled
        FShow.Itself.Timer1.Enabled = False ' an open FShow would advance to the next song near the end
        Dim seen = PlayStates(wav, WMPPlayState.wmppsMediaEnded)
        FShow.Itself.Timer1.Enabled = t
        Assert.Equal({WMPPlayState.wmppsTransitioning, WMPPlayState.wmppsPlaying, WMPPlayState.wmppsMediaEnded,
                      WMPPlayState.wmppsReady}, seen.ToArray())
        ' The handler took the length and size from the media when playing started.
        Assert.InRange(curMusic.yysc, 1.15, 1.25)
        Assert.Contains("歌曲大小：9.644KB - 歌曲长度: 00:01", FShow.Itself.Text)
        Assert.Equal("wav", FPlay.Itself.MPlayer.currentMedia.getItemInfo("FileType"))
        Assert.Equal(0.0, FPlay.Itself.MPlayer.Ctlcontrols.currentPosition)
    End Sub

    <Fact>
    Public Sub MissingFile_GoesToReady_WithoutPlaying()
        NewProgramDir()
        curMusic.name = "gone"
        Dim seen = PlayStates(DirPath & "work\gone\gone.mp3", WMPPlayState.wmppsReady)
        Assert.Equal({WMPPlayState.wmppsTransitioning, WMPPlayState.wmppsReady}, seen.ToArray())
        Assert.Equal(0.0, FPlay.Itself.MPlayer.currentMedia.duration)
    End Sub

    ' Once a song plays, the current picture is written over the desktop wallpaper file named in the registry.
    <Fact>
    Public Sub Wallpaper_IsWrittenOverTheDesktopFile()
        NewProgramDir()
        curMusic.name = "song"
        Directory.CreateDirectory((DirPath & "work\song").Replace("\", "/"))
        Dim f As FPlay = FPlay.Itself ' its player stand-in provides the desktop's Wallpaper value
        Dim wall As String = CStr(Registry.CurrentUser.OpenSubKey("Control Panel\Desktop").GetValue("Wallpaper"))
        If File.Exists(wall) Then File.Delete(wall)
        f.mnuBjZm.Enabled = False ' as a song start leaves it
        WriteWav(DirPath & "work\song\song.wav", 59.6)
        PlayStates(DirPath & "work\song\song.wav", WMPPlayState.wmppsPlaying)
        Assert.True(f.mnuBjZm.Enabled)
        Assert.Contains("歌曲长度: 00:59", FShow.Itself.Text) ' the song start's title too
        f.MPlayer.Ctlcontrols.stop()
        WaitFor(Function() playState = WMPPlayState.wmppsStopped)
        Using b As New Bitmap(40, 30), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.Blue)
            b.Save((DirPath & "work\song\1.jpg").Replace("\", "/"), Imaging.ImageFormat.Jpeg)
        End Using
        musicImgJs = 2 ' the picture shown last
        f.mnuBjZm.PerformClick()
        Using b As New Bitmap(New MemoryStream(File.ReadAllBytes(wall)))
            Assert.Equal(New Size(40, 30), b.Size)
            Assert.True(b.GetPixel(20, 15).B > 200 AndAlso b.GetPixel(20, 15).R < 50)
        End Using
        Assert.Equal("BM", Text.Encoding.ASCII.GetString(File.ReadAllBytes(wall), 0, 2))
    End Sub

    ' The Windows DLL entries the program declares return under Mono (dllmap in the .config).
    <Fact>
    Public Sub WindowsEntries_Return()
        Assert.Equal(IntPtr.Zero, ModFunction.LoadCursorFromFile(DirPath & "picture\gb0.ani"))
        Assert.NotEqual(0, ModFunction.SystemParametersInfo(20, 0, "x.bmp", 3))
        ModExtToEXE.regMyExeFile("AutoMV.exe", "zlp_file.ico", "zlpt", True)
        ModExtToEXE.regMyExeFile("AutoMV.exe", "zlp_file.ico", "zlpt", False)
        ModFunction.SetProcessWorkingSetSize()
    End Sub
End Class
