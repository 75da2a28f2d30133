' Drives the music picture window, where BackgroundWorker2 runs one endless loop that draws every
' frame into a BufferedGraphics and renders it onto the form. Load reads the multimedia flag from
' config.xml, sizes the form, sets w0, h0 and the step sizes, allocates the buffer, starts the
' worker and starts download threads. On each frame the loop picks and runs one of 38 background
' transitions, scrolls a caption strip, moves a foreground sprite, runs a particle effect chosen
' from the lyric words, and draws the current lyric with a karaoke highlight. The UI-thread
' handlers share state with the loop through fields such as myBuffer, w0, h0, bcX, bcY, ypImg and
' getNextBackImg. SizeChanged reallocates the buffer and recomputes the steps, and the numeric
' boxes rebuild the ypImg overlay or set the lyric time offset.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports WMPLib.WMPPlayState
Public Class FShow
    ''' <summary>
    ''' Current foreground sprite, often an animated GIF. The loop picks a frame with
    ''' SelectActiveFrame and moves the sprite according to gcrw. It stays Shared so that code
    ''' outside this form can read or replace it, while blnForeLock marks whether it is still in
    ''' motion.
    ''' </summary>
    Friend Shared foreImg As Bitmap = Nothing

    ''' <summary>
    ''' Incoming background picture for the running transition. After loading it is always rescaled
    ''' to w0 by h0, so the transitions can draw it unscaled at 0,0. Once a transition's hold ends
    ''' it is copied into ar, which becomes the outgoing picture for the next transition.
    ''' </summary>
    Dim photoImg As Bitmap
    ''' <summary>
    ''' Per-frame pixel step for the transitions, scaled to the window against the 360 by 270 base
    ''' size. With a client area 720 wide, bcX = 1 + 720/360 = 3, so case 1 crosses 720 pixels in
    ''' 240 frames.
    ''' </summary>
    Public Shared bcX As Single
    Public Shared bcY As Single
    ''' <summary>
    ''' True while a particle effect (rain, leaf, snow, flower, lover or fire) is animating
    ''' arrPartImg. The loop clears it when the effect's M3 counter reaches 50 or when the
    ''' end-of-song curtain starts. A new effect is chosen only while it is False.
    ''' </summary>
    Friend Shared blnPartStart As Boolean
    ''' <summary>
    ''' Top-left position of foreImg in buffer pixels, kept as Single so that fractional moves such
    ''' as the bird's 0.2 per frame add up across frames.
    ''' </summary>
    Dim fX, fY As Single
    ''' <summary>
    ''' Motion mode of the foreground sprite: "Lin", "Rin", "man", "gomanR", "gomanL", "bird" or
    ''' "moon". The Select in the loop matches these exact strings, and any other value, including
    ''' the empty string, ends the sprite at once.
    ''' </summary>
    Dim gcrw As String = Nothing
    ''' <summary>
    ''' Number of frames in foreImg. The loop wraps the fractional frame counter foreFrame back to 0
    ''' once it passes gifFram - 1.
    ''' </summary>
    Dim gifFram As Int16
    ''' <summary>
    ''' Name of the running particle effect. The loop compares it with "snow", "rain", "leaf",
    ''' "flower" and "fire" to choose how particles are drawn, bounced and respawned.
    ''' </summary>
    Dim partName As String = Nothing
    ''' <summary>
    ''' Number of extra frames a finished transition holds before the next picture is requested:
    ''' tlCount must pass 40, so the hold is 41 frames, about 2 s at the 50 ms sleep. The "bird"
    ''' sprite also uses it as its starting height, and case 32 triples it.
    ''' </summary>
    Dim tptlsj As Byte = 40

    ''' <summary>
    ''' Set True by a transition when its hold ends, which tells the loop to load a new photoImg and
    ''' pick a new transition on the next frame. Case 38 keeps it False, so the end-of-song curtain
    ''' stays up.
    ''' </summary>
    Public Shared getNextBackImg As Boolean
    ''' <summary>
    ''' While True the loop keeps rendering. The loop tests it after composing each frame and leaves
    ''' DoWork when it is False.
    ''' </summary>
    Dim blnShow As Boolean
    ''' <summary>
    ''' Base width and height of 360 by 270, used for the form size at load and as the divisor when
    ''' bcX and bcY are derived.
    ''' </summary>
    Dim x00 As Integer = 360
    Dim y00 As Integer = 270
    Public Shared GgRect As RectangleF
    Public Shared CurrentGgLink As String
    Public Shared jsqjs As Int16
    ''' <summary>
    ''' Y of the last mouse press. It is drawn as a red line across the ypImg overlay.
    ''' </summary>
    Dim downMousY As Integer
    ''' <summary>
    ''' myBuffer is allocated from the current BufferedGraphicsContext against the form's display
    ''' rectangle. Every frame is composed into myBuffer.Graphics and then pushed to the screen with
    ''' Render. SizeChanged replaces it with a buffer sized to the new client area.
    ''' </summary>
    Dim currentContext As BufferedGraphicsContext
    Dim myBuffer As BufferedGraphics
    ''' <summary>
    ''' Held as Object, so the CreateGraphics call at the end of each frame is late-bound. It is
    ''' always set to Me.
    ''' </summary>
    Dim displayObj As Object
    ''' <summary>
    ''' Set only at the end of Load. It keeps SizeChanged, which fires while Load sets Me.Size, from
    ''' reallocating the buffer before config and sizes are ready.
    ''' </summary>
    Dim blnFShowOk As Boolean

    Private Shared _Itself As FShow
    ''' <summary>
    ''' Lazily created single instance. A new FShow is built whenever the previous one was never
    ''' created or has been disposed, so callers always receive a usable form. Closing is cancelled
    ''' in Fshow_Closing, which keeps the same instance alive.
    ''' </summary>
    Public Shared ReadOnly Property Itself As FShow
        Get
            If _Itself Is Nothing OrElse _Itself.IsDisposed Then
                _Itself = New FShow
            End If
            Return _Itself
        End Get
    End Property
    ''' <summary>
    ''' Order matters here: the config check comes first, then the form size, then w0 and h0 from
    ''' the resulting DisplayRectangle, and only then are the buffer allocated and the worker
    ''' started, because the worker builds its bitmaps from w0 and h0 at once.
    ''' </summary>
    Private Sub FShow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        blnShow = True
        Me.Text = "音乐画面窗口"
        If musicFont Is Nothing Then
            musicFont = New Drawing.Font("宋体", 12)
        End If

        ' Without config.xml the app shows a message box and End terminates the whole process.
        Dim configFile As String = DirPath & "data\config.xml"
        If Not IO.File.Exists(configFile) Then
            MsgBox("配置文件［config.xml］损坏，请重新安装！", vbInformation, "提示")
            End
        End If

        Me.Size = New Size(x00, y00)
        ' Worker threads (GetLrc, DownLoadYpImg) show Panel1: its controls' windows are made here, on this thread.
        Panel1.Visible = True : Panel1.Visible = False

        ' w0 and h0 are the client-area size that all drawing in the loop uses; they are smaller
        ' than Me.Size by the border and caption.
        w0 = Me.DisplayRectangle.Width
        h0 = Me.DisplayRectangle.Height

        ' The "title" attribute of the multimedia-mode node must convert with CBool, so "True" or
        ' "False" works; any other text throws here.
        Dim Str1 As String = ReadXml(configFile, "多媒体模式", "title")
        blnDmtms = CBool(Str1)
        ' ShowImgSleep is the worker's sleep per loop pass: 50 ms gives an animation frame rate,
        ' while 1000 ms is used when the loop only polls the song position.
        If blnDmtms Then
            ShowImgSleep = 50
        Else
            ShowImgSleep = 1000
        End If

        ' The guard keeps a second Load on a reused instance from starting the worker twice. The
        ' buffer is only reallocated when the worker is idle.
        If Not BackgroundWorker2.IsBusy Then

            currentContext = BufferedGraphicsManager.Current

            ' The buffer covers DisplayRectangle and is bound to a Graphics created from the form;
            ' later frames render into a fresh Graphics each time.
            myBuffer = currentContext.Allocate(Me.CreateGraphics(), Me.DisplayRectangle)
            displayObj = Me
            BackgroundWorker2.RunWorkerAsync()
        End If

        If curMusic.name = Nothing Then PlayFmFlash(DirPath & "data\fm.swf")


        ' Places the window by subtracting 364 and 270 from SW and SH.
        Me.Location = New Point(SW - 364, SH - 270)

        ' Load always uses the 1 + scale step. SizeChanged uses 2 + when mnuBjsd is checked.
        bcX = 1 + w0 / x00
        bcY = 1 + h0 / y00

        ' The download threads only start when netLinkPing is True. Down3BackImg gets the highest
        ' priority, and none of the three is joined.
        If netLinkPing Then
            '启动下载线程
            Dim xc3 As New Threading.Thread(AddressOf ModWlds.Down3BackImg)
            xc3.Priority = Threading.ThreadPriority.Highest
            xc3.Start()
            Dim xc5 As New Threading.Thread(AddressOf ModWlds.Down5ForeImg)
            xc5.Start()

            Dim xcGsjj As New Threading.Thread(AddressOf ModSub.ReadGsjjToArray)
            xcGsjj.Start()
        End If

        ' From here on SizeChanged is allowed to rebuild the buffer.
        blnFShowOk = True


    End Sub
    ''' <summary>
    ''' Resets the tick counter, so the six-tick wait in Timer1_Tick counts from the moment the form
    ''' is first shown.
    ''' </summary>
    Private Sub FShow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        jsqjs = 0
        Timer1.Enabled = True

    End Sub
    ''' <summary>
    ''' Close is always cancelled: the form hides, multimedia mode is switched off and the worker
    ''' falls back to a 1000 ms poll that only calls GetSongTime. The FPlay menu items are reset to
    ''' match, and ErrShow tells the user where to turn the mode back on.
    ''' </summary>
    Friend Sub Fshow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        blnDmtms = False
        GC.Collect()
        ShowImgSleep = 1000
        Me.Visible = False
        FPlay.Itself.mnuPjbj.Enabled = False
        FPlay.Itself.mnuDmtms.Checked = False
        ErrShow("通过[文件/播放设置/多媒体模式]可恢复")
    End Sub

    Private Sub FShow_Click(sender As Object, e As EventArgs) Handles Me.Click

        If blnShowYp Then
        End If
    End Sub

    ''' <summary>
    ''' After six ticks, while the player is playing, ListT1 on FPlay is hidden on every tick. Once
    ''' playback is not in the playing state, FPlay is shown and the timer stops.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        jsqjs += 1
        If jsqjs >= 6 Then
            If playState = wmppsPlaying Then
                FPlay.Itself.ListT1.Visible = False
            Else
                FPlay.Itself.Show()
                Timer1.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs again on every resize. A minimized window is skipped because its DisplayRectangle would
    ''' give a zero-size buffer.
    ''' </summary>
    Private Sub FShow_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If Not blnFShowOk Then Exit Sub
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub

        currentContext = BufferedGraphicsManager.Current
        w0 = Me.DisplayRectangle.Width
        h0 = Me.DisplayRectangle.Height

        ' Replaces the buffer with one matching the new client area. The worker keeps the bitmaps
        ' it built at start-up, while the drawing code reads w0 and h0 again every frame.
        myBuffer = currentContext.Allocate(Me.CreateGraphics(), Me.DisplayRectangle)
        displayObj = Me

        ' With mnuBjsd checked each step grows by one extra pixel: at w0 = 720, bcX becomes 2 + 2
        ' = 4 instead of 3.
        If FPlay.Itself.mnuBjsd.Checked Then
            bcX = 2 + w0 / x00
            bcY = 2 + h0 / y00
        Else
            bcX = 1 + w0 / x00
            bcY = 1 + h0 / y00
        End If

        SetMusicFont()
        ' When the overlay is on, ypImg is rebuilt from the song's GIF: it is first cropped by
        ' nuDown2, then passed through DrawTransImage2 with the nuDown1 value, and the sheet and
        ' scratch bitmap are disposed after cloning.
        If blnShowYp Then
            Dim sFileName As String = DirPath & "work/" & curMusic.name & "/" & curMusic.name & ".gif"

            If IO.File.Exists(sFileName) Then
                Dim bmpYp As Bitmap = GetImgForArray(sFileName)
                Dim kd As Integer = CInt(nuDown2.Value)
                ' At 10 the whole sheet is used. Otherwise the bottom kd/10 of its height is kept; a
                ' 400 px sheet at 4 keeps rows 240–399.
                If kd = 10 Then
                    ypImg = Nothing
                    bmpYp = DrawTransImage2(bmpYp, CByte(nuDown1.Value))
                    ypImg = CType(bmpYp.Clone, Bitmap)
                Else
                    ' The kept height is rounded by CInt, and bmpy1 is the first row kept, so the
                    ' copy always ends at the bottom row of the sheet.
                    Dim bmpHeight As Integer = CInt(bmpYp.Height * (kd / 10))
                    Dim bmpy1 As Integer = bmpYp.Height - bmpHeight
                    Dim dispBitMap As Bitmap = New Bitmap(bmpYp.Width, bmpHeight)
                    Dim gH As Graphics = Graphics.FromImage(dispBitMap)
                    gH.DrawImage(bmpYp, New Rectangle(0, 0, bmpYp.Width, bmpHeight), New Rectangle(0, bmpy1, bmpYp.Width, bmpHeight), GraphicsUnit.Pixel)

                    ypImg = Nothing
                    dispBitMap = DrawTransImage2(dispBitMap, CByte(nuDown1.Value))
                    ypImg = CType(dispBitMap.Clone, Bitmap)

                    gH.Dispose()
                    gH = Nothing
                    dispBitMap.Dispose()
                    dispBitMap = Nothing
                End If
                bmpYp.Dispose()
                bmpYp = Nothing
            End If
        End If
        ' Keeps the AFlash control the same size as the form.
        AFlash.Size = Me.Size


    End Sub


    ''' <summary>
    ''' Parameterless delegate used with Me.Invoke, so that GetSongTime runs on the UI thread, where
    ''' it reads MPlayer and the list controls.
    ''' </summary>
    Private Delegate Sub GetPlayTime()
    ''' <summary>
    ''' Called once per loop pass through Invoke. It copies the player position into curMusic.dqjd
    ''' and, from the position against the length yysc (both in seconds, as WMP reports them),
    ''' starts the download threads and advances the song. Each download start happens once per
    ''' song, because of the music_download and next_musicDown flags.
    ''' </summary>
    Private Sub GetSongTime()
        curMusic.dqjd = FPlay.Itself.MPlayer.Ctlcontrols.currentPosition
        ' Position 0 means nothing is playing yet, so no decision is made.
        If curMusic.dqjd = 0 Then
            Exit Sub
        End If
        ' Tracks shorter than 10 s, or with yysc not yet known (0), are left alone.
        If curMusic.yysc < 10 Then
            Exit Sub
        End If
        ' For a 200 s track: between 80 s and 100 s DownMusic may start, from 100 s on
        ' DownNextMusic may start, and at 198 s or later the song is advanced.
        If curMusic.dqjd < curMusic.yysc - 2 Then
            If curMusic.dqjd > 2 * curMusic.yysc / 5 AndAlso curMusic.dqjd < curMusic.yysc / 2 Then
                ' The flag is set before the file check, so the check runs once per song even when
                ' the file already exists.
                If Not curMusic.music_download Then
                    curMusic.music_download = True
                    Dim pathMp3 As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & Microsoft.VisualBasic.Right(curMusic.link, 4)
                    If Not IO.File.Exists(pathMp3) Then
                        ' When the file is missing, the selected entry of ListL11 decides whether
                        ' to download: the three labels listed do nothing, and any other entry
                        ' starts DownMusic.
                        Select Case CStr(FPlay.Itself.ListL11.Items(FPlay.Itself.ListL11.SelectedIndex))
                            Case "本机音乐"
                            Case "已听音乐"
                            Case "音乐收藏"
                            Case Else
                                Dim xc6 As New Threading.Thread(AddressOf ModSub.DownMusic)
                                xc6.Start()
                        End Select
                    End If
                End If
            ElseIf curMusic.dqjd >= curMusic.yysc / 2 Then
                Dim currentStr As String = FPlay.Itself.ListL11.Items(FPlay.Itself.ListL11.SelectedIndex)

                If Not curMusic.next_musicDown AndAlso InStr("本机音乐,已听音乐,音乐搜索,音乐收藏", currentStr) = 0 Then
                    curMusic.next_musicDown = True
                    Dim xc7 As New Threading.Thread(AddressOf ModSub.DownNextMusic)
                    ' This thread is set to single-threaded apartment before Start; apartment
                    ' state cannot be changed after the thread has started.
                    xc7.SetApartmentState(Threading.ApartmentState.STA)
                    xc7.Start()
                End If
            End If
        Else
            ' The song only advances while DataGridView2 is hidden. Otherwise the branch is
            ' re-entered on every pass until the grid closes.
            If FPlay.Itself.DataGridView2.Visible = False Then
                If netLinkPing Then
                    ' When online and the .zlp file for this song is absent, Compression runs and
                    ' is joined before PlayNext.
                    Dim L As String = DirPath & "music\" & curMusic.name & ".zlp"
                    If Not IO.File.Exists(L) Then
                        Dim xc8 As New Threading.Thread(AddressOf ModSub.Compression)
                        xc8.Start()
                        xc8.Join() ' Compression reads curMusic.name, which PlayNext below changes
                    End If
                End If
                ' yysc is zeroed after PlayNext, so the yysc < 10 guard skips the following passes
                ' until the new length is set.
                FPlay.Itself.mnuCkyp.Enabled = False
                PlayNext()
                curMusic.yysc = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Worker loop that composes and shows one frame per pass and then sleeps ShowImgSleep. It
    ''' returns only when blnShow is False at the render step, which is reached only in multimedia
    ''' mode while playing. A pass runs the transition selected in sbzc, the caption strip, the
    ''' foreground sprite, the particles, the lyric, and the ypImg overlay, in that order, so later
    ''' layers paint over earlier ones.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        ' Character sets matched against the two current lyric lines when the font is 宋体. Each set
        ' selects one particle effect (rain, leaf, snow, flower, lover, fire), and the later four
        ' pick a foreground sprite kind.
        Dim arrRain() As Char = {"雨", "苦", "悲", "泪", "忧", "水", "哭"}
        Dim arrLeaf() As Char = {"叶", "风", "飘", "吹", "思", "秋", "林", "走"}
        Dim arrSnow() As Char = {"雪", "寒", "冷", "冰", "霜", "冻", "死"}
        Dim arrFlower() As Char = {"花", "情", "喜", "恋", "春", "笑", "瑰", "蕾"}
        Dim arrLover() As Char = {"心", "爱", "飞", "希", "天", "梦", "情"}
        Dim arrStar() As Char = {"星", "火", "光"}

        Dim arrMan() As Char = {"我", "人", "他", "自", "男", "力", "山", "错", "心"}
        Dim arrGirl() As Char = {"女", "她", "姑", "你", "美", "爱", "思", "花", "情", "妹"}
        Dim arrMoon() As Char = {"梦", "月", "天", "想", "云", "双", "看", "望", "盼"}
        Dim arrBird() As Char = {"鸟", "燕", "春", "消", "走", "失"}

        ' Latin-letter sets used instead when musicFont is not 宋体. IndexOfAny matches any single
        ' one of these letters anywhere in the lyric.
        Dim rain() As Char = {"r", "p", "s", "t", "s", "w", "c"}
        Dim leaf() As Char = {"l", "w", "f", "b", "a", "w", "g"}
        Dim snow() As Char = {"s", "c", "i", "f", "f", "d"}
        Dim flower() As Char = {"f", "f", "l", "t", "s", "s", "r"}
        Dim heart() As Char = {"h", "h", "f", "h", "s", "d", "l"}
        Dim fire() As Char = {"s", "f", "l"}

        ' Word lists passed to MoreStringCheck to choose the foreground sprite for non-宋体 lyrics.
        Dim man() As String = {"I", "man", "he", "He", "boy", "power", "mountain", "wrong", "heart", "why"}
        Dim girl() As String = {"girl", "woman", "she", "beautiful", "wife", "love", "lover", "flowers", "baby", "sister"}
        Dim moon() As String = {"dream", "moon", "sky", "angel", "clouds", "look", "see"}
        Dim bird() As String = {"bird", "swallows", "spring", "disappear", "go", "lose"}

        ' X holds the time point at which each highlight segment of the current lyric starts, and
        ' V the highlight's speed in pixels per frame for that segment. Both are rebuilt once per
        ' lyric line.
        Dim X(), V() As Single
        Dim sbzc As Int16
        ' zh, zy, W, H and Mfira carry each transition's progress between frames, and tlCount
        ' counts hold frames. M2 is case 32's frame counter and M3 the particle effect's age.
        Dim zh, W, H, zy, Mfira, p1, M2, M3, X2, tlCount, gcWidth, foreFrame As Single
        Dim gifCount, pointX, pointY As Int16
        Dim backImgLog As Byte
        Dim pt1, pt2, pt3 As PointF
        Dim lrcUb, gcIndex, gcChangeIndex As Integer
        Dim r3 As Rectangle
        ' The caption strip starts at the right edge of the form and moves left one pixel per
        ' frame.
        Dim ggCount As Integer = Me.Width
        ' Stride through arrPartImg. Only every cut-th particle is drawn and moved on a frame,
        ' which varies the visible density.
        Dim cut As Int16 = 1
        ' Forces a picture load and a transition pick on the first playing pass.
        getNextBackImg = True
        Dim SBrush As New SolidBrush(Color.Aqua)
        Dim gcFont As New Font("隶书", 24)
        Dim Part3 As String = Nothing
        Dim Part4 As String = Nothing
        musicImgJs = 0
        currentContext = BufferedGraphicsManager.Current
        ' The work bitmaps are sized from w0 and h0 once, at worker start. The stage resource
        ' scaled into ar is the first outgoing picture.
        Dim r2 As New Rectangle(0, 0, w0, h0)
        photoImg = New Bitmap(CInt(w0), CInt(h0))
        Dim xq1 As New Bitmap(CInt(w0), CInt(h0))
        Dim xq2 As New Bitmap(CInt(w0), CInt(h0))
        Dim xqzx As New Bitmap(CInt(w0), CInt(h0))
        Dim xqzy As New Bitmap(CInt(w0), CInt(h0))
        Dim ar As New Bitmap(My.Resources.光影舞台, w0, h0)
        Dim gcHx As New Bitmap(1, 1)
        photoImg = ar
        ' Randomize seeds Rnd from the system timer. It is called again before each pick.
        Randomize()
        Dim path As GraphicsPath = Nothing
        Dim attColorAtt As ImageAttributes = Nothing
        Dim matrixColor As ColorMatrix = Nothing
        ' Anti-aliased text applies to the lyric and caption text drawn into the buffer.
        myBuffer.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Do While True

            ' Outside multimedia mode the loop only polls the song position once per 1000 ms sleep
            ' and draws nothing.
            If Not blnDmtms Then
                Me.Invoke(New GetPlayTime(AddressOf GetSongTime))

            ElseIf playState = wmppsPlaying Then
                Me.Invoke(New GetPlayTime(AddressOf GetSongTime))
                ' Picture selection: with at least 10 entries in collZpName a random one is used.
                ' Otherwise numbered JPEGs in the song's work folder are tried from musicImgJs,
                ' with wallpaper downloads as the fallback.
                If getNextBackImg Then
                    getNextBackImg = False '获取下一张图片
                    If collZpName.Count >= 10 Then
                        Randomize()
                        ' Int(Count × Rnd() + 1) gives 1 through Count. sbzc is reused here and
                        ' overwritten by the transition pick below.
                        sbzc = Int(collZpName.Count * Rnd() + 1)
                        Dim URL As String = collZpName(sbzc)
                        photoImg = GetImgForArray(URL)
                    Else
                        ' The loop ends through one of its Exit Do branches; it repeats only when
                        ' the next numbered file exists, which moves musicImgJs forward by one.
                        Do
                            Dim fsize As Integer = 0
                            Dim photoUrl As String = DirPath & "work\" & curMusic.name & "\" & musicImgJs.ToString & ".jpg"
                            If IO.File.Exists(photoUrl) Then
                                Dim file As New IO.FileInfo(photoUrl)
                                fsize = file.Length '文件长度:个字节
                                ' Files of 10000 bytes or less are deleted, and a picture from
                                ' GetWallPaperImg (60 % chance) or Get219skyBackImg is used
                                ' instead.
                                If fsize > 10000 Then
                                    photoImg = GetImgForArray(photoUrl)
                                    Exit Do
                                Else
                                    Try
                                        IO.File.Delete(photoUrl)
                                    Catch ex As Exception
                                    End Try

                                    If Rnd() > 0.4 Then
                                        photoImg = GetWallPaperImg(musicImgJs + 1)
                                    Else
                                        photoImg = Get219skyBackImg(musicImgJs + 1)
                                    End If
                                    Exit Do
                                End If
                            Else
                                ' When musicImgJs runs past the number of entries in the folder,
                                ' it restarts at 1. When the next numbered file is missing, a
                                ' downloaded picture is taken with the opposite 60/40 split from
                                ' the branch above.
                                If IO.Directory.Exists(DirPath & "work\" & curMusic.name) Then
                                    Dim dirArr() As String = IO.Directory.GetFileSystemEntries(DirPath & "work\" & curMusic.name)
                                    If musicImgJs > dirArr.Length - 1 AndAlso dirArr.Length >= 1 Then
                                        musicImgJs = 1
                                    Else
                                        Dim strCh As String = DirPath & "work\" & curMusic.name & "\" & (1 + musicImgJs).ToString & ".jpg"
                                        If IO.File.Exists(strCh) Then
                                            musicImgJs += 1
                                        Else
                                            If Rnd() > 0.4 Then
                                                photoImg = Get219skyBackImg(musicImgJs + 0)
                                            Else
                                                photoImg = GetWallPaperImg(musicImgJs + 0)
                                            End If
                                            Exit Do
                                        End If
                                    End If
                                Else
                                    ' No work folder for the song falls back to the built-in dusk
                                    ' image.
                                    photoImg = My.Resources.黄昏流星
                                    Exit Do
                                End If
                            End If
                        Loop
                    End If

                    ' Every picture is forced to exactly w0 by h0 here, so the transitions can
                    ' assume that size.
                    If photoImg Is Nothing Then photoImg = My.Resources.黄昏流星
                    photoImg = New Bitmap(photoImg, w0, h0) '调整图片与屏幕一致

                    tlCount = 0
                    Randomize()
                    ' Picks a transition from 1 to 37. Number 38 is reserved for the end of the
                    ' song.
                    sbzc = Int(37 * Rnd() + 1)
                    ' Within 7 s of the end, the closing curtain (38) is chosen: the lyric lines
                    ' are blanked, particles stop, and getNextBackImg stays False, so the curtain
                    ' is never replaced.
                    If curMusic.dqjd >= curMusic.yysc - 7 Then
                        sbzc = 38
                        Part3 = Space(50)
                        Part4 = Space(50)
                        blnPartStart = False
                        getNextBackImg = False
                    End If
                    r2 = New Rectangle(0, 0, w0, h0)
                    r3 = r2
                    ' On the first picture of a song, an a.gif in its folder forces the
                    ' animated-GIF transition 32.
                    If musicImgJs = 0 Then
                        Dim sjgif As String = DirPath & "work\" & curMusic.name & "\a.gif"
                        If IO.File.Exists(sjgif) Then
                            sbzc = 32
                        End If
                    End If
                    ' Setup errors are swallowed, so a failed setup leaves that case to run on
                    ' whatever state the variables already hold.
                    Try
                        Select Case sbzc
                            Case 1 '将视图向右移出屏幕，还原视图
                                ' Case 1 prepares xq1 with IntRnd1 and then slides a w0-wide
                                ' source window along it by bcX per frame.
                                IntRnd1(ar, photoImg, xq1, w0, h0)
                                zh = 0
                            Case 2 '从底部移出屏幕,还原视图,切出图片
                                IntRnd2(ar, photoImg, xq1, w0, h0)
                                zy = 0
                            Case 3 '逐渐现显同一图片
                                zh = 0
                            Case 4 '以图像中心为中心，扩大图片，直到布版画面
                                ' Cases 4 and 14 grow a window outward from the picture centre. W
                                ' and H are half the client size, and zh runs from 0 to W.
                                W = w0 / 2
                                zh = 0
                                H = h0 / 2
                            Case 5 '以图像中心 中央左右裂开
                                W = w0 / 2
                                zh = 0
                            Case 6 '以图像中心 中央上下裂开
                                zy = 0
                                H = h0 / 2
                            Case 7
                                ' Cases 7, 8, 9 and 11 work on a copy of the picture at twice the
                                ' size, so that panning and zooming stay inside it.
                                xq1 = New Bitmap(photoImg, 2 * w0, 2 * h0)
                                zh = 0
                                W = xq1.Width
                                H = xq1.Height
                            Case 8
                                zh = 0
                                W = 2 * w0
                                H = 2 * h0
                                xq1 = New Bitmap(photoImg, W, H)
                            Case 9
                                zh = 0
                                W = 2 * w0
                                H = 2 * h0
                                xq1 = New Bitmap(photoImg, W, H)
                            Case 10
                                xq1 = New Bitmap(photoImg, 2 * w0, 2 * h0)
                                zh = 0
                                ' Case 10 starts by showing the centre quarter of the doubled copy
                                ' and widens until the whole copy is scaled into the window.
                                W = w0 / 2
                                H = h0 / 2
                            Case 11
                                zh = 0
                                W = 2 * w0
                                H = 2 * h0
                                xq1 = New Bitmap(photoImg, W, H)
                            Case 12
                                IntRnd12(ar, photoImg, xq1, pointX, pointY, W, H, zh, zy, Mfira, w0, h0)
                            Case 13 '拉幕上扩散开回放
                                ' Case 13 enlarges the picture 1.7 times. The source x stays at
                                ' 0.3 × w0, and y starts at the bottom edge minus h0, then moves
                                ' up. With h0 = 540, zy starts at 378.
                                photoImg = New Bitmap(photoImg, CInt(w0 * 1.7), CInt(h0 * 1.7))
                                zh = w0 * 0.3
                                zy = h0 * 1.7 - h0
                            Case 14
                                W = w0 / 2
                                zh = 0
                                H = h0 / 2
                            Case 15
                                zh = 0
                                ' Case 15 uses 20 horizontal strips, each Mfira = h0/20 high. With
                                ' h0 = 540 the strips are 27 high and fill in 54 frames at 0.5 per
                                ' frame.
                                Mfira = h0 / 20
                            Case 16
                                zh = 0
                            Case 17
                                ' Cases 17 and 20 start at a negative half-size, so they run extra
                                ' frames before the band reaches its full height or width.
                                zh = -w0 / 2
                            Case 18
                                zh = 0
                            Case 19
                                zh = 0
                            Case 20
                                zh = -h0 / 2
                            Case 21
                                zh = 0
                                ' Case 21 uses 30 vertical strips, each w0/30 wide.
                                Mfira = w0 / 30
                            Case 22
                                IntRnd22(xq1, xq2, photoImg, w0, h0)
                                zy = 0
                                ' Cases 22, 25 and 36 start with zh negative and move the prepared
                                ' pieces until zh reaches 0.
                                zh = -w0
                            Case 23
                                IntRnd23(ar, photoImg, xq1, pointX, pointY, W, H, zh, zy, w0, h0)
                            Case 24
                                zh = w0
                            Case 25
                                IntRnd25(photoImg, xq1, xq2, xqzx, xqzy, w0, h0)
                                zh = -w0
                            Case 26
                                ' Cases 26 and 31 set up a ColorMatrix and start Mfira at 1, so ar
                                ' fades down first and photoImg then fades up through zy.
                                IntRnd26(attColorAtt, matrixColor, w0, h0)
                                Mfira = 1
                                zy = 0
                                zh = 0
                            Case 27 '显扩图片到全刷
                                xq1 = New Bitmap(photoImg, 2 * w0, 2 * h0)
                                zh = 0
                                W = xq1.Width
                                H = xq1.Height
                                ' Case 27 also copies a region of w0/3 by h0/3 near the middle of
                                ' the doubled copy into ar. If Clone throws, the whole doubled
                                ' copy is used instead.
                                r3 = New Rectangle(W / 2 - w0 / 3, H / 2 - h0 / 3, Int(w0 / 3), Int(h0 / 3))
                                Try
                                    ar = xq1.Clone(r3, Drawing.Imaging.PixelFormat.DontCare)
                                Catch e1 As Exception
                                    ar = xq1
                                End Try
                            Case 28
                                ' xq1 is built by RotateImage with 180, the same angle the frame
                                ' loop in case 28 climbs to.
                                xq1 = RotateImage(photoImg, 180)
                                zh = 0
                            Case 29
                                ' Cases 29 and 30 draw photoImg as a parallelogram through three
                                ' corner points (upper-left, upper-right, lower-left); pt3 stays
                                ' at the lower-left corner (0, h0).
                                pt3 = New PointF(0, h0)
                                zh = w0
                                H = h0
                            Case 30
                                zh = 0
                                H = -h0
                                pt1 = New PointF(0, 0)
                                pt3 = New PointF(0, h0)
                            Case 31
                                IntRnd26(attColorAtt, matrixColor, w0, h0)
                                Mfira = 1
                                zy = 0
                                zh = 0
                            Case 32
                                ' Case 32 draws the frames of an animated photoImg. IntRnd32 sets
                                ' the frame count gifCount and the counter M2.
                                IntRnd32(ar, photoImg, gifCount, M2, w0, h0)
                            Case 33
                                IntRnd33(xq1, w0, h0)
                                zh = w0
                                ar = photoImg
                            Case 34
                                ar = photoImg
                                zh = 270
                                zy = 0
                            Case 35
                                IntRnd35(xq1, xq2, w0, h0)
                                zh = w0 / 2
                                zy = 0
                            Case 36
                                IntRnd36(xq1, xq2, photoImg, pointX, w0, h0)
                                zh = -pointX
                                zy = 0
                            Case 37
                                ' Case 37 draws a curtain resource scaled to the window over the
                                ' new picture and raises it.
                                xq1 = My.Resources.拉帘
                                xq1 = New Bitmap(xq1, w0, h0)
                                zy = 0
                            Case 38
                                ' Case 38 prepares the two curtain halves and a scaled red-curtain
                                ' image as the final frame. zy starts at w0, the right edge, for
                                ' the right half.
                                IntRnd38(xq1, xq2, w0, h0)
                                zh = 0
                                zy = w0
                                ar = My.Resources.红幕布
                                ar = New Bitmap(ar, w0, h0)
                        End Select

                    Catch
                    End Try

                    ' The counter moves to the next numbered image after each pick. It wraps to 0
                    ' when the song folder is missing or the counter passes the number of .jpg
                    ' files in it.
                    musicImgJs += 1
                    If Not IO.Directory.Exists(DirPath & "work\" & curMusic.name) OrElse musicImgJs > IO.Directory.GetFiles(DirPath & "work\" & curMusic.name, "*.jpg").Length Then musicImgJs = 0
                End If
                ' r2 and r3 are reset on every frame, because several cases resize r2 as their
                ' destination rectangle.
                r2 = New Rectangle(0, 0, w0, h0)
                r3 = r2
                myBuffer.Graphics.Clear(Color.Black)
                ' Every case moves its own progress variable, draws one frame, and after finishing
                ' counts hold frames in tlCount. Most set ar = photoImg when they request the next
                ' picture, so the next transition starts from the image now on screen.
                Select Case sbzc
                    Case 1 '将视图向右移出屏幕，还原视图
                        ' zh reaches w0 in w0/bcX frames: 720/3 = 240 frames. Until then the
                        ' window into xq1 starts at zh.
                        zh += bcX
                        If zh >= w0 Then
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        Else
                            r3 = New Rectangle(zh, 0, w0, h0)
                            myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                        End If
                    Case 2 '从底部移出屏幕,还原视图,切出图片
                        ' zy is clamped to h0 so the hold frames keep drawing the final state.
                        zy += bcY
                        If zy >= h0 Then
                            zy = h0
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        Else
                            r3 = New Rectangle(0, zy, w0, h0)
                            myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                        End If
                    Case 3 '逐渐现显同一图片
                        ' DrawTransImage2 is called with an argument that climbs by 2 from 2 to
                        ' 254, over ar, for 127 frames; then the picture is shown plain.
                        zh += 2
                        If zh < 255 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            xq1 = DrawTransImage2(photoImg, CByte(Math.Abs(zh)))
                            myBuffer.Graphics.DrawImageUnscaled(xq1, 0, 0)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If
                    Case 4 '以图像中心为中心，扩大图片，直到布版画面
                        ' zy shrinks in proportion to zh, so the source and destination rectangle
                        ' keeps the window's shape. With w0 = 720 and h0 = 540, at zh = 180 the
                        ' rectangle is (180, 135, 360, 270), the centred half-size area.
                        zh += bcX
                        If zh < W Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            zy = H - zh / W * H
                            r3 = New Rectangle(W - zh, zy, zh * 2, (H - zy) * 2)
                            myBuffer.Graphics.DrawImage(photoImg, r3, r3, GraphicsUnit.Pixel)
                        Else '扩大图片结束
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If
                    Case 5
                        ' Only the horizontal half-width grows, opening the picture from a
                        ' vertical centre line outward at full height.
                        zh += bcX
                        If zh < W Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            r3 = New Rectangle(W - zh, 0, zh * 2, h0)
                            myBuffer.Graphics.DrawImage(photoImg, r3, r3, GraphicsUnit.Pixel)
                        Else '切分图片结束
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If
                    Case 6
                        ' The vertical counterpart: the band grows up and down from the horizontal
                        ' centre line.
                        zy += bcY
                        If zy < H Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            r3 = New Rectangle(0, H - zy, w0, zy * 2)
                            myBuffer.Graphics.DrawImage(photoImg, r3, r3, GraphicsUnit.Pixel)
                        Else
                            myBuffer.Graphics.DrawImage(photoImg, r2, r2, GraphicsUnit.Pixel)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If
                    Case 7
                        ' Pans the bottom strip of the doubled copy to the right. zh stops at W −
                        ' w0, so the window's right edge stays on the copy. When the hold ends,
                        ' the visible area is cloned into ar, which becomes the outgoing picture.
                        zh += bcX
                        If W - zh <= w0 Then
                            zh = W - w0
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                r3 = New Rectangle(zh, H - h0, w0, h0)
                                Try
                                    ar = (xq1.Clone(r3, Drawing.Imaging.PixelFormat.DontCare))
                                Catch e2 As Exception
                                    ar = xq1
                                End Try
                            End If
                        End If
                        r3 = New Rectangle(zh, H - h0, w0, h0)
                        myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                    Case 8
                        ' zy follows zh in the ratio (H − h0)/(W − w0), so the window moves
                        ' diagonally from the top-left to the bottom-right corner of the doubled
                        ' copy.
                        zh += bcX
                        If W - zh <= w0 Then
                            zh = W - w0
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                r3 = New Rectangle(W - w0, H - h0, w0, h0)
                                Try
                                    ar = (xq1.Clone(r3, Drawing.Imaging.PixelFormat.DontCare))
                                Catch e3 As Exception
                                    ar = xq1
                                End Try
                            End If
                        End If
                        zy = zh / (W - w0) * (H - h0)
                        r3 = New Rectangle(zh, zy, w0, h0)
                        myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                    Case 9
                        ' The source rectangle shrinks from the whole doubled copy to its centre
                        ' w0 by h0 window, so the view zooms in twice. At zh = w0/2, zy comes to
                        ' h0/2 and the rectangle is (w0/2, h0/2, w0, h0), the area the hold frame
                        ' clones.
                        zh += bcX
                        If zh >= w0 / 2 Then
                            zh = w0 / 2
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                r3 = New Rectangle(Int(zh), Int(h0 / 2), w0, h0)

                                Try
                                    ar = (xq1.Clone(r3, Drawing.Imaging.PixelFormat.DontCare))
                                Catch e4 As Exception
                                    ar = xq1
                                End Try
                            End If
                        End If

                        zy = zh / ((W - w0) / 2) * ((H - h0) / 2)
                        r3 = New Rectangle(zh, zy, W - zh * 2, H - zy * 2)
                        myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                    Case 10
                        ' At zh = 0 the source is the centre area (W, H, w0, h0). At zh = W it has
                        ' grown to (0, 0, 2 × w0, 2 × h0), the whole doubled copy, so the view
                        ' zooms out.
                        zh += bcX
                        If W - zh <= 0 Then
                            zh = W
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If
                        zy = H - H * (zh / W)

                        r3 = New Rectangle(W - zh, zy, w0 + 2 * zh, h0 + 2 * H * (zh / W))
                        myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                    Case 11
                        ' Pans along the vertical middle of the doubled copy from its right end to
                        ' its left end: the source x is W − w0 − zh, which reaches 0.
                        zh += bcX
                        If zh >= W - w0 Then
                            zh = W - w0
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                r3 = New Rectangle(0, Int((H - h0) / 2), w0, h0)
                                Try
                                    ar = (xq1.Clone(r3, Drawing.Imaging.PixelFormat.DontCare))
                                Catch e5 As Exception
                                    ar = xq1
                                End Try
                            End If
                        End If
                        r3 = New Rectangle(W - w0 - zh, (H - h0) / 2, w0, h0)
                        myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                    Case 12
                        ' Case 12 runs its path by pointX from IntRnd12: right of centre, zh
                        ' climbs, first lowering zy along a slope and then panning at the top.
                        ' Otherwise zh falls from its start and zy is measured from Mfira. zy is
                        ' clamped at 0 in both paths.
                        If pointX > w0 / 2 Then
                            zh += bcX
                            If zh <= pointX - w0 / 2 Then
                                zy = H - h0 - zh / (pointX - w0 / 2) * (H - pointY - h0 / 2)
                                If zy < 0 Then zy = 0
                                r3 = New Rectangle(zh, zy, w0, h0)
                                myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                            ElseIf zh + w0 < W Then
                                r3 = New Rectangle(zh, 0, w0, h0)
                                myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                            Else
                                tlCount += 1
                                myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                                If tlCount > tptlsj Then
                                    getNextBackImg = True
                                End If
                            End If
                        Else
                            zh -= bcX
                            If zh >= pointX - w0 / 2 Then
                                zy = H - h0 - (Mfira - zh) / (W - pointX - w0 / 2) * (H - pointY - h0 / 2)
                                If zy < 0 Then zy = 0
                                If zh < 0 Then
                                    r3 = New Rectangle(0, zy, w0, h0)
                                Else
                                    r3 = New Rectangle(zh, zy, w0, h0)
                                End If
                                myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                            Else
                                tlCount += 1
                                myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                                If tlCount > tptlsj Then
                                    getNextBackImg = True
                                End If
                            End If
                        End If
                    Case 13
                        ' zy falls by bcX (the horizontal step) every frame until 0. After the
                        ' hold, the last view is cloned into ar, or xq1 is used if the clone
                        ' fails.
                        zy -= bcX
                        If zy <= 0 Then
                            zy = 0
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                r3 = New Rectangle(zh, zy, w0, h0)
                                Try
                                    ar = (photoImg.Clone(r3, Drawing.Imaging.PixelFormat.DontCare))
                                Catch e6 As Exception
                                    ar = xq1
                                End Try
                            End If
                        End If
                        r3 = New Rectangle(zh, zy, w0, h0)
                        myBuffer.Graphics.DrawImage(photoImg, r2, r3, GraphicsUnit.Pixel)
                    Case 14
                        ' The ellipse stops at w0/2 + h0/4, which is wide enough to cover the
                        ' window corners: 360 + 135 = 495 half-width at 720 by 540.
                        zh += bcX
                        If zh < w0 / 2 + h0 / 4 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            zy = H - zh / W * H
                            r3 = New Rectangle(W - zh, zy, zh * 2, (H - zy) * 2)
                            myBuffer.Graphics.FillEllipse(New TextureBrush(photoImg), r3)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 15
                        ' All strips widen together by 0.5 per frame. A new GraphicsPath is built
                        ' and disposed every frame, and the TextureBrush maps photoImg at buffer
                        ' coordinates, so each strip shows the matching part of the picture.
                        zh += 0.5
                        If zh <= Mfira Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            path = New GraphicsPath(FillMode.Alternate)
                            Dim F As Integer = 1
                            Do While F <= 20
                                path.AddRectangle(New RectangleF(0, (F - 1) * Mfira, w0, zh))
                                F += 1
                            Loop
                            myBuffer.Graphics.FillPath(New TextureBrush(photoImg), path)
                            path.Dispose()
                        Else

                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If

                    Case 16
                        ' Two bands grow from the left and right edges at 2 × bcX per frame and
                        ' meet at the centre when zh reaches w0/2.
                        zh += 2 * bcX
                        If zh <= w0 / 2 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            path = New GraphicsPath(FillMode.Alternate)
                            path.AddRectangle(New Rectangle(0, 0, zh, h0))
                            path.AddRectangle(New Rectangle(w0 - zh, 0, zh, h0))
                            myBuffer.Graphics.FillPath(New TextureBrush(photoImg), path)
                            path.Dispose()
                        Else

                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 17
                        zh += 2 * bcX
                        If zh <= h0 / 2 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            ' The whole source picture is drawn squeezed into a centred horizontal
                            ' band of height 2 × zh. The picture stretches open vertically instead
                            ' of being revealed in place.
                            r2 = New Rectangle(0, h0 / 2 - zh, w0, 2 * zh)
                            myBuffer.Graphics.DrawImage(photoImg, r2, r3, GraphicsUnit.Pixel)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 18
                        zh += bcX
                        If zh <= h0 / 2 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            r2 = New Rectangle(0, h0 / 2 - zh, w0, zh * 2)
                            myBuffer.Graphics.DrawImage(photoImg, r2, r3, GraphicsUnit.Pixel)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 19

                        ' The whole picture is squeezed into a band of width zh from the left
                        ' edge, which widens at 2 × bcX per frame.
                        zh += 2 * bcX
                        If zh <= w0 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            r2 = New Rectangle(0, 0, zh, h0)
                            myBuffer.Graphics.DrawImage(photoImg, r2, r3, GraphicsUnit.Pixel)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 20

                        ' The whole picture is squeezed into a centred vertical band of width 2 ×
                        ' zh.
                        zh += 2 * bcX
                        If zh <= w0 / 2 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            r2 = New Rectangle(w0 / 2 - zh, 0, 2 * zh, h0)
                            myBuffer.Graphics.DrawImage(photoImg, r2, r3, GraphicsUnit.Pixel)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 21 '横向左右栅栏推入
                        ' Same timing as case 15 with vertical strips: with w0 = 720, Mfira is 24
                        ' and the strips fill in 48 frames.
                        zh += 0.5
                        If zh <= Mfira Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            path = New GraphicsPath(FillMode.Alternate)
                            Dim F As Integer = 1
                            Do While F <= 30
                                path.AddRectangle(New RectangleF((F - 1) * Mfira, 0, zh, h0))
                                F += 1
                            Loop
                            myBuffer.Graphics.FillPath(New TextureBrush(photoImg), path)
                            path.Dispose()
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 22
                        ' xq1 is drawn at x = zh and xq2 at −zh. Starting from −w0 they travel
                        ' toward each other and land at x = 0 when zh reaches 0.
                        zh += bcX
                        If zh <= 0 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            myBuffer.Graphics.DrawImageUnscaled(xq1, zh, 0)
                            myBuffer.Graphics.DrawImageUnscaled(xq2, -zh, 0)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If

                    Case 23
                        ' Case 23 either shrinks the source window from the right (zh falls to 0)
                        ' or grows it from the top-left (zh rises to W − w0). The height follows
                        ' p1, the fraction of the way along.
                        If pointX > w0 / 2 Then
                            zh -= bcX
                            If zh >= 0 Then
                                p1 = zh / (W - w0)
                                r3 = New Rectangle(zh, 0, W - zh, H - p1 * (H - h0))
                                myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                            Else
                                myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                                tlCount += 1
                                If tlCount > tptlsj Then
                                    ar = photoImg
                                    getNextBackImg = True
                                End If
                            End If
                        Else
                            zh += bcX
                            If zh <= W - w0 Then
                                p1 = zh / (W - w0)
                                r3 = New Rectangle(0, 0, w0 + zh, h0 + p1 * (H - h0))
                                myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                            Else
                                myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                                tlCount += 1
                                If tlCount > tptlsj Then
                                    ar = photoImg
                                    getNextBackImg = True
                                End If
                            End If
                        End If
                    Case 24
                        ' The whole picture is squeezed into a rectangle anchored at the
                        ' bottom-right that grows from the top-right. zy = zh × h0/w0 keeps its
                        ' shape at the window's ratio.
                        zh -= bcX
                        zy = zh * h0 / w0
                        If zh >= 0 Then
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            r2 = New Rectangle(zh, 0, w0 - zh, h0 - zy)
                            myBuffer.Graphics.DrawImage(photoImg, r2, r3, GraphicsUnit.Pixel)
                        Else
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        End If
                    Case 25
                        ' Four pieces converge: xq1 and xq2 move horizontally, and xqzx and xqzy
                        ' move vertically at h0/w0 times the horizontal speed.
                        zh += bcX
                        If zh >= 0 Then
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            myBuffer.Graphics.DrawImageUnscaled(xq1, zh, 0)
                            myBuffer.Graphics.DrawImageUnscaled(xq2, -zh, 0)
                            myBuffer.Graphics.DrawImageUnscaled(xqzx, 0, -h0 / w0 * zh)
                            myBuffer.Graphics.DrawImageUnscaled(xqzy, 0, h0 / w0 * zh)
                        End If

                    Case 26 '色彩渐变
                        ' The same factor on the diagonal of the colour matrix (Matrix00 to
                        ' Matrix44) scales each channel. First ar is dimmed from 1 to 0 in steps
                        ' of 0.05 (21 frames), then photoImg is brought up from 0.01 to 1 in steps
                        ' of 0.01 (100 frames).
                        If Mfira >= 0 Then
                            matrixColor.Matrix00 = Mfira
                            matrixColor.Matrix11 = Mfira
                            matrixColor.Matrix22 = Mfira
                            matrixColor.Matrix33 = Mfira
                            matrixColor.Matrix44 = Mfira
                            attColorAtt.SetColorMatrix(matrixColor, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
                            myBuffer.Graphics.DrawImage(ar, r2, 0, 0, w0, h0, GraphicsUnit.Pixel, attColorAtt)
                            Mfira -= 0.05
                        Else
                            zy += 0.01
                            If zy <= 1 Then
                                matrixColor.Matrix00 = zy
                                matrixColor.Matrix11 = zy
                                matrixColor.Matrix22 = zy
                                matrixColor.Matrix33 = zy
                                matrixColor.Matrix44 = zy
                                attColorAtt.SetColorMatrix(matrixColor, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
                                myBuffer.Graphics.DrawImage(photoImg, r2, 0, 0, w0, h0, GraphicsUnit.Pixel, attColorAtt)
                            Else
                                myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                                tlCount += 1
                                If tlCount > tptlsj Then
                                    ar = photoImg
                                    getNextBackImg = True
                                End If
                            End If
                        End If
                    Case 27
                        ' Shrinks the source window on the doubled copy from the whole copy to a
                        ' centred area of 2/3 × w0 by 2/3 × h0. At w0 = 720, zh stops at 1440/2 −
                        ' 240 = 480. Here ar was set during setup, not when the hold ends.
                        zh += bcX
                        If zh >= W / 2 - w0 / 3 Then
                            zh = W / 2 - w0 / 3
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                            End If
                        End If
                        zy = zh / (W / 2 - w0 / 3) * (H / 2 - h0 / 3)
                        r3 = New Rectangle(zh, zy, W - 2 * zh, H - 2 * zy)
                        myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)

                    Case 28
                        ' zh climbs to 180 by bcX, and on each frame xq1 is passed through
                        ' RotateImage with angle zh and drawn over ar.
                        zh += bcX
                        If zh <= 180 Then

                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            myBuffer.Graphics.DrawImageUnscaled(RotateImage(xq1, zh), 0, 0)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 29
                        ' The top edge starts at x = w0 with zy = h0, so the picture is a line
                        ' along the bottom. It then slides left and up as zh falls by 2 × bcX,
                        ' until the parallelogram becomes the full window at zh = 0.
                        zh -= 2 * bcX
                        If zh > 0 Then

                            zy = zh / w0 * h0
                            pt1 = New Point(zh, zy)
                            pt2 = New Point(w0 + zh, zy)
                            Dim myPoint() As PointF = {pt1, pt2, pt3}
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            myBuffer.Graphics.DrawImage(photoImg, myPoint)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 30 '从右帘移左，到图像顶部
                        ' The upper-left and lower-left corners stay on the left edge, and the
                        ' upper-right corner travels from (0, −h0) to (w0, 0), so the picture
                        ' swings open from the left side.
                        zh += 2 * bcX
                        If zh < w0 Then

                            zy = -h0 + zh / w0 * h0
                            pt2 = New Point(zh, zy)
                            Dim myPoint() As PointF = {pt1, pt2, pt3}
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            myBuffer.Graphics.DrawImage(photoImg, myPoint)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ar = photoImg
                                getNextBackImg = True
                            End If
                        End If
                    Case 31 '色彩渐变
                        ' Same as case 26 with the rates swapped: ar dims in steps of 0.01 over
                        ' 101 frames, photoImg rises in steps of 0.05 over 20 frames, and there
                        ' are no hold frames before the next picture.
                        If Mfira >= 0 Then
                            matrixColor.Matrix00 = Mfira
                            matrixColor.Matrix11 = Mfira
                            matrixColor.Matrix22 = Mfira
                            matrixColor.Matrix33 = Mfira
                            matrixColor.Matrix44 = Mfira
                            attColorAtt.SetColorMatrix(matrixColor, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
                            myBuffer.Graphics.DrawImage(ar, r2, 0, 0, w0, h0, GraphicsUnit.Pixel, attColorAtt)
                            Mfira -= 0.01
                        Else
                            zy += 0.05
                            If zy <= 1 Then
                                matrixColor.Matrix00 = zy
                                matrixColor.Matrix11 = zy
                                matrixColor.Matrix22 = zy
                                matrixColor.Matrix33 = zy
                                matrixColor.Matrix44 = zy
                                attColorAtt.SetColorMatrix(matrixColor, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
                                myBuffer.Graphics.DrawImage(photoImg, r2, 0, 0, w0, h0, GraphicsUnit.Pixel, attColorAtt)
                            Else
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If

                    Case 32
                        ' The frame advances 0.4 per pass, so each GIF frame shows for about 2.5
                        ' passes, and M2 wraps to 0 after the last frame. The animation runs 3 ×
                        ' 40 = 120 passes before the next picture.
                        M2 += 0.4
                        tlCount += 1
                        If Int(M2) > gifCount - 1 Then M2 = 0
                        Dim frameDim As New FrameDimension(photoImg.FrameDimensionsList(0))
                        photoImg.SelectActiveFrame(frameDim, CInt(Int(M2)))
                        myBuffer.Graphics.DrawImage(photoImg, 0, 0, w0, h0)
                        If tlCount > tptlsj * 3 Then
                            getNextBackImg = True
                            ar = photoImg
                        End If

                    Case 33
                        ' Darkens photoImg with a near-opaque black fill, then shows an ellipse of
                        ' it through a TextureBrush with xq1 at zh. Both move left until zh passes
                        ' −w0, and the next picture follows at once, without hold frames.
                        zh -= bcX
                        If zh > -w0 Then
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            myBuffer.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(220, 0, 0, 0)), r2)
                            r3 = New Rectangle(CInt(zh), 0, w0, h0)
                            path = New GraphicsPath
                            path.AddEllipse(r3)
                            myBuffer.Graphics.FillPath(New TextureBrush(photoImg), path)
                            myBuffer.Graphics.DrawImage(xq1, zh, 0)
                        Else
                            getNextBackImg = True
                            ar = photoImg
                        End If
                    Case 34
                        ' zh and zy both grow by half a step. The black pie starts at angle zh
                        ' (270° at first) with sweep 360 − 2 × zy, so it thins as it turns; after
                        ' zh passes 360 only the picture is drawn.
                        zh += bcX / 2
                        zy += bcX / 2
                        myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        If zh <= 360 Then

                            Dim pieBrush As New SolidBrush(Color.FromArgb(200, 0, 0, 0))
                            myBuffer.Graphics.FillPie(pieBrush, -w0 / 2, 0, 2 * w0, 2 * h0, zh, 360 - 2 * zy)
                        Else
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If
                    Case 35
                        ' Two bands close toward the edges: xq1 is squeezed into a left band of
                        ' width zh that shrinks from w0/2, and xq2 into a right band starting at
                        ' w0/2 + zy.
                        zh -= bcX
                        zy += bcX
                        myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        If zh > 0 Then
                            r2 = New Rectangle(0, 0, zh, h0)
                            r3 = New Rectangle(0, 0, xq1.Width, xq1.Height)
                            myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                            r2 = New Rectangle(CInt(w0 / 2 + zy), 0, w0 / 2 - zy, h0)
                            r3 = New Rectangle(0, 0, xq2.Width, xq2.Height)
                            myBuffer.Graphics.DrawImage(xq2, r2, r3, GraphicsUnit.Pixel)
                        Else
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If

                    Case 36
                        ' Like case 22, but the pieces start at −pointX from IntRnd36 instead of
                        ' −w0.
                        zh += bcX
                        If zh >= 0 Then
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                            myBuffer.Graphics.DrawImageUnscaled(xq1, zh, 0)
                            myBuffer.Graphics.DrawImageUnscaled(xq2, -zh, 0)
                        End If
                    Case 37
                        ' The curtain image is drawn at y = −zy, rising by bcY per frame until it
                        ' has left the window.
                        zy += bcY
                        myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                        If zy < h0 Then
                            myBuffer.Graphics.DrawImageUnscaled(xq1, 0, -zy)
                        Else
                            tlCount += 1
                            If tlCount > tptlsj Then
                                getNextBackImg = True
                                ar = photoImg
                            End If
                        End If
                    Case 38 '两头拉帘到底
                        ' Left half of width zh grows from the left edge. The right half starts at
                        ' zy = w0 − zh, so both meet in the middle when zh reaches w0/2, and ar,
                        ' the red curtain, is then drawn on every later frame.
                        zh += bcX * 2
                        zy -= bcX * 2
                        If zh <= w0 / 2 Then
                            myBuffer.Graphics.DrawImageUnscaled(photoImg, 0, 0)
                            r2 = New Rectangle(0, 0, zh, h0)
                            r3 = New Rectangle(0, 0, xq1.Width, xq1.Height)
                            myBuffer.Graphics.DrawImage(xq1, r2, r3, GraphicsUnit.Pixel)
                            r2 = New Rectangle(CInt(zy), 0, zh, h0)
                            r3 = New Rectangle(0, 0, xq2.Width, xq2.Height)
                            myBuffer.Graphics.DrawImage(xq2, r2, r3, GraphicsUnit.Pixel)
                        Else
                            tlCount += 1
                            If tlCount > tptlsj Then
                                ' getNextBackImg stays False here, so no new picture or default
                                ' scene is started after the curtain.
                                getNextBackImg = False
                            End If
                            myBuffer.Graphics.DrawImageUnscaled(ar, 0, 0)
                        End If
                End Select
                ' Caption strip: curtain.gspic and the gsjj text slide left one pixel per frame
                ' from ggCount. Once picture and text (width gsjjCd) are fully off the left,
                ' ggCount returns to the form width and gsjj is cleared, so each caption scrolls
                ' across once.
                If curMusic.gsjj <> Nothing AndAlso curMusic.gspic IsNot Nothing Then
                    myBuffer.Graphics.DrawImage(curMusic.gspic, ggCount, 0, curMusic.gspic.Width, curMusic.gspic.Height)
                    myBuffer.Graphics.DrawString(curMusic.gsjj, New Font("宋体", 12, FontStyle.Bold), Brushes.Aqua, ggCount + curMusic.gspic.Width, 5)
                    ggCount -= 1
                    If ggCount < 0 - curMusic.gspic.Width - curMusic.gsjjCd Then '全部移出
                        ggCount = Me.Width
                        curMusic.gsjj = Nothing
                    End If
                End If


                '封面已准备好了绘制画面
                If blnForeLock AndAlso foreImg IsNot Nothing Then
                    ' Foreground sprite: each mode moves fX or fY, advances the fractional frame
                    ' counter and selects that GIF frame. A mode clears blnForeLock when the
                    ' sprite has left the window; any exception in this block is swallowed.
                    Try
                        Select Case gcrw
                            Case "Lin"
                                ' "Lin" walks right 2 px per frame along the bottom edge and ends
                                ' once fX passes w0.
                                fX += 2
                                fY = h0 - foreImg.Height
                                foreFrame += 0.4
                                If CInt(foreFrame) > gifFram - 1 Then foreFrame = 0
                                If fX > w0 Then
                                    blnForeLock = False
                                End If
                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                foreImg.SelectActiveFrame(frameDim, CInt(foreFrame))
                                myBuffer.Graphics.DrawImageUnscaled(foreImg, CInt(fX), CInt(fY))
                            Case "Rin" '右入人物
                                ' "Rin" walks left from w0 and ends when the sprite's right edge
                                ' passes x = 0.
                                fX -= 2
                                fY = h0 - foreImg.Height
                                foreFrame += 0.3
                                If CInt(foreFrame) > gifFram - 1 Then foreFrame = 0
                                If fX < 0 - foreImg.Width Then
                                    blnForeLock = False
                                End If
                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                foreImg.SelectActiveFrame(frameDim, CInt(foreFrame))
                                myBuffer.Graphics.DrawImageUnscaled(foreImg, CInt(fX), CInt(fY))

                            Case "man"
                                ' "man" moves left 1 px per frame until its right edge is inside
                                ' the window. It is then pinned to the right edge and sinks 2 px
                                ' per frame, ending when fY passes h0. No GIF frame is selected in
                                ' this mode.
                                fX -= 1
                                If w0 - fX >= foreImg.Width Then
                                    fX = w0 - foreImg.Width
                                    fY += 2
                                    If fY > h0 Then
                                        blnForeLock = False
                                    End If
                                End If

                                myBuffer.Graphics.DrawImageUnscaled(foreImg, CInt(fX), CInt(fY))   '画图
                            Case "gomanR"
                                ' The gifFram > 1 check skips frame selection for still images.
                                fX -= 2
                                fY = h0 - foreImg.Height
                                If fX > 0 - foreImg.Width Then
                                    If gifFram > 1 Then
                                        foreFrame += 0.4
                                        If Int(foreFrame) > gifFram - 1 Then foreFrame = 0
                                        Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                        foreImg.SelectActiveFrame(frameDim, CInt(Int(foreFrame)))
                                    End If
                                Else
                                    blnForeLock = False
                                End If

                                myBuffer.Graphics.DrawImageUnscaled(foreImg, CInt(fX), CInt(fY))   '画图
                            Case "gomanL"
                                fX += 2
                                fY = h0 - foreImg.Height
                                If fX < w0 Then
                                    If gifFram > 1 Then
                                        foreFrame += 0.4
                                        If Int(foreFrame) > gifFram - 1 Then foreFrame = 0
                                        Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                        foreImg.SelectActiveFrame(frameDim, CInt(Int(foreFrame)))
                                    End If
                                Else
                                    blnForeLock = False
                                End If

                                myBuffer.Graphics.DrawImageUnscaled(foreImg, CInt(fX), CInt(fY))   '画图
                            Case "bird"
                                ' "bird" is drawn at y = 40 − fY, so it rises 0.2 px per frame and
                                ' ends after fY passes 160, which takes 800 frames. The frame
                                ' advances by a whole frame each pass.
                                fY += 0.2
                                foreFrame += 1
                                If fY > 160 Then
                                    blnForeLock = False
                                End If

                                If Int(foreFrame) > gifFram - 1 Then foreFrame = 0
                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                foreImg.SelectActiveFrame(frameDim, CInt(Int(foreFrame)))

                                myBuffer.Graphics.DrawImageUnscaled(foreImg, CInt(fX), CInt(tptlsj - fY))   '画图
                            Case "moon"

                                ' fY holds the direction (+1 or −1), so fX changes by ±2 per frame
                                ' and the sprite crosses at a fixed y of 10, ending off the far
                                ' side.
                                fX += fY * 2
                                foreFrame += 0.5
                                If Int(foreFrame) > gifFram - 1 Then foreFrame = 0
                                If fY > 0 Then '向下
                                    If fX > w0 Then
                                        blnForeLock = False
                                    End If
                                Else '向上
                                    If fX < 0 - foreImg.Width Then
                                        blnForeLock = False
                                    End If
                                End If

                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                foreImg.SelectActiveFrame(frameDim, CInt(Int(foreFrame)))

                                myBuffer.Graphics.DrawImageUnscaled(foreImg, CInt(fX), 10)   '画图
                            Case Else
                                blnForeLock = False
                        End Select

                    Catch ex As Exception

                    End Try
                Else
                    ' With no sprite, the lock is cleared so the selection code below can start
                    ' one.
                    blnForeLock = False
                End If

                ' Particles: only every cut-th entry of arrPartImg is drawn and moved this frame,
                ' so the rest stay where they are until the stride changes.
                If blnPartStart AndAlso partName <> "fire" Then

                    For i As Integer = 0 To arrPartImg.Length - 1 Step cut

                        If partName = "snow" Then

                            ' In the lower half of the window, a snowflake's alpha falls from 255
                            ' at mid-height to 0 at the bottom: at h0 = 540 and y = 405, TXDI =
                            ' 255 − 135/270 × 255 = 127.5, stored as 128.
                            If arrPartImg(i).y > h0 / 2 AndAlso arrPartImg(i).y < h0 Then
                                Dim TXDI As Int16 = 255 - (arrPartImg(i).y - h0 / 2) / (h0 / 2) * 255
                                Dim myColor As Color = Color.FromArgb(TXDI, 255, 255, 255)
                                Dim gradualImgColor() As Color = {myColor, Color.FromArgb(10, 200, 200, 200)}
                                ' arrPartImg(1).img is a scratch slot, rebuilt and reused for
                                ' every faded flake. The old image is disposed first unless it is
                                ' the same object as the normal flake image in slot 0.
                                If arrPartImg(1).img IsNot arrPartImg(0).img Then arrPartImg(1).img.Dispose()
                                arrPartImg(1).img = CType(DrawGradualImage(15, 15, gradualImgColor), Bitmap)

                                myBuffer.Graphics.DrawImage(arrPartImg(1).img, arrPartImg(i).x, arrPartImg(i).y)

                            Else
                                myBuffer.Graphics.DrawImage(arrPartImg(0).img, arrPartImg(i).x, arrPartImg(i).y)
                            End If
                        Else
                            myBuffer.Graphics.DrawImageUnscaled(arrPartImg(i).img, CInt(arrPartImg(i).x), CInt(arrPartImg(i).y))
                        End If


                        arrPartImg(i).x += arrPartImg(i).vx
                        ' Only snow bounces, reversing vx when x leaves the band between dltL and
                        ' dltR set at respawn. The inner test is always True in this branch.
                        If partName = "snow" Then

                            If partName <> "heart" Then
                                If arrPartImg(i).x > arrPartImg(i).dltR OrElse arrPartImg(i).x < arrPartImg(i).dltL Then
                                    arrPartImg(i).vx = -arrPartImg(i).vx
                                End If
                            End If

                        End If

                        ' The sign of vy picks the motion: positive falls and respawns above the
                        ' top once y passes h0 + 100, zero drifts sideways and wraps from x > w0 +
                        ' 40 to x = 0, negative rises and respawns below the bottom after y <
                        ' −100.
                        If arrPartImg(i).vy > 0 Then
                            arrPartImg(i).y += arrPartImg(i).vy
                            If arrPartImg(i).y > h0 + 100 Then
                                arrPartImg(i).x = Rnd() * w0
                                ' Rain respawns just above the top, slanting right 2 px per frame
                                ' and falling 20 to 40 px per frame. Leaves and flowers restart at
                                ' y = −100 and fall slowly. Other effects get a random sideways
                                ' drift and a new bounce band 40 px either side.
                                If partName = "rain" Then
                                    arrPartImg(i).y = -Rnd() * 30
                                    arrPartImg(i).vx = 2
                                    arrPartImg(i).vy = Rnd() * 20 + 20
                                ElseIf partName = "leaf" OrElse partName = "flower" Then
                                    arrPartImg(i).y = -100
                                    arrPartImg(i).vx = 2
                                    arrPartImg(i).vy = Rnd() * 4 + 0.5
                                Else
                                    arrPartImg(i).y = -40
                                    arrPartImg(i).vx = 2 * Rnd() * Math.Sign(Rnd() - 0.3)
                                    arrPartImg(i).vy = Rnd() * 4 + 0.5
                                    arrPartImg(i).dltR = arrPartImg(i).x + Rnd() * 40
                                    arrPartImg(i).dltL = arrPartImg(i).x - Rnd() * 40
                                End If
                            End If

                        ElseIf arrPartImg(i).vy = 0 Then
                            If arrPartImg(i).x > w0 + 40 Then
                                arrPartImg(i).x = 0
                                arrPartImg(i).y = Int(Rnd() * h0 + 20)
                            End If

                        Else
                            arrPartImg(i).y += arrPartImg(i).vy
                            If arrPartImg(i).y < -100 Then '向上
                                arrPartImg(i).x = Rnd() * w0
                                arrPartImg(i).y = h0 + 80
                                arrPartImg(i).vx = Rnd() * Math.Sign(Rnd() - 0.3)
                                arrPartImg(i).vy = -(Rnd() * 2 + 0.5)
                                arrPartImg(i).dltR = arrPartImg(i).x + Rnd() * 40
                                arrPartImg(i).dltL = arrPartImg(i).x - Rnd() * 40
                            End If
                        End If
                        If cut <= 0 Then
                            cut = 1
                        End If
                    Next
                    ' M3 grows by 0.06 per frame, so an effect lasts until M3 reaches 50, about
                    ' 834 frames. X2 = 2 × M3 runs 0 to 100. While X2 < 80, cut = 4 − Int((X2 −
                    ' 10)/2): 9 at the start, falling to 1 by X2 = 16. From 80 on it climbs from 4
                    ' to 14, so density rises, holds, then thins.
                    M3 += 0.06
                    If M3 < 50 Then
                        X2 = 100 * (M3 / 50)
                        If X2 < 80 Then
                            cut = 4 - Int((X2 - 10) / 2)
                            If cut <= 0 Then
                                cut = 1
                            End If
                        Else
                            cut = 4 + Int((X2 - 80) / 2)
                        End If
                    Else
                        ' The array is dropped when the effect ends, and the particle-selection
                        ' code may then start a new one.
                        arrPartImg = Nothing
                        blnPartStart = False
                    End If

                ElseIf blnPartStart AndAlso partName = "fire" Then

                    ' Fire: slot 0 holds the burst state: vx is the ring radius growing 2 per
                    ' frame, and dltL and dltR the centre. Every particle sits on a circle at
                    ' angle i × 360/(n − 1), with the DrawTransImage2 argument 255 − vx.
                    arrPartImg(0).vx += 2
                    arrPartImg(0).vy += 2
                    ' A Nothing image in slot 1 means one shared image in slot 0 is used for every
                    ' particle; otherwise each particle has its own image.
                    If arrPartImg(1).img Is Nothing Then
                        arrPartImg(0).img = DrawTransImage2(arrPartImg(0).img, CByte(255 - arrPartImg(0).vx))
                    End If
                    For i As Integer = 0 To arrPartImg.Length - 1
                        arrPartImg(i).x = arrPartImg(0).dltL + arrPartImg(0).vx * Math.Cos((i * 360 / (arrPartImg.Length - 1)) * Math.PI / 180)
                        arrPartImg(i).y = arrPartImg(0).dltR + arrPartImg(0).vx * Math.Sin((i * 360 / (arrPartImg.Length - 1)) * Math.PI / 180)
                        If arrPartImg(1).img Is Nothing Then
                            myBuffer.Graphics.DrawImageUnscaled(arrPartImg(0).img, CInt(arrPartImg(i).x), CInt(arrPartImg(i).y))
                        Else
                            arrPartImg(i).img = DrawTransImage2(arrPartImg(i).img, CByte(255 - arrPartImg(0).vx))
                            myBuffer.Graphics.DrawImageUnscaled(arrPartImg(i).img, CInt(arrPartImg(i).x), CInt(arrPartImg(i).y))
                        End If
                    Next
                    ' When the radius reaches 250 (125 frames), the burst restarts at a random
                    ' centre at least 10 px inside the window, with a new colour. ColorCh is
                    ' Int(Rnd × 40) Mod 4, so the four colours are equally likely.
                    If arrPartImg(0).vx >= 250 Then
                        arrPartImg(0).vx = 0
                        arrPartImg(0).vy = 5
                        arrPartImg(0).dltL = Int(Rnd() * (w0 - 20) + 10)
                        arrPartImg(0).dltR = Int(Rnd() * (h0 - 20) + 10)
                        Dim ColorCh As Integer = Int(Rnd() * 40)
                        ColorCh = ColorCh Mod 4

                        If arrPartImg(1).img Is Nothing Then
                            Select Case ColorCh
                                Case 0
                                    arrPartImg(0).img = My.Resources.红色星光
                                Case 1
                                    arrPartImg(0).img = My.Resources.黄色星光
                                Case 2
                                    arrPartImg(0).img = My.Resources.绿色星光
                                Case 3
                                    arrPartImg(0).img = My.Resources.青色星光
                            End Select
                        Else

                            For i As Integer = 0 To UBound(arrPartImg)
                                ColorCh = Int(Rnd() * 40)
                                ColorCh = ColorCh Mod 4


                                Select Case ColorCh
                                    Case 0
                                        arrPartImg(i).img = My.Resources.音符红
                                    Case 1
                                        arrPartImg(i).img = My.Resources.音符黄
                                    Case 2
                                        arrPartImg(i).img = My.Resources.音符绿
                                    Case 3
                                        arrPartImg(i).img = My.Resources.音符青
                                End Select
                            Next

                        End If
                    End If
                    M3 += 0.06
                    If M3 >= 50 Then
                        arrPartImg = Nothing
                        blnPartStart = False
                    End If
                End If

                ' Lyrics run only when both the line texts and their time points are loaded.
                ' musicDqjd shifts the player time by the nuDown3 offset gcsxWt.
                If arrlrcGc IsNot Nothing And arrLrcHx IsNot Nothing Then
                    musicDqjd = gcsxWt + curMusic.dqjd
                    ' FindTimePoint is passed the previous index along with the time. Its result
                    ' is the current line, or −1, which leaves Part3 and Part4 as they were.
                    intDqh = CShort(FindTimePoint(musicDqjd, arrLrcHx, intDqh))
                    If intDqh > -1 Then
                        gcIndex = -1
                        Part3 = arrlrcGc(intDqh)
                        ' Keeps only the text after the first ">". If there is no ">", InStr gives
                        ' 0 and the whole string is kept.
                        Part3 = Mid(Part3, InStr(Part3, ">") + 1)
                        ' The second line shows the following entry, but only when intDqh + 1 is
                        ' below the last index; otherwise it shows "The End".
                        If intDqh + 1 < arrlrcGc.Length - 1 Then
                            Part4 = arrlrcGc(intDqh + 1)
                            Part4 = Mid(Part4, InStr(Part4, ">") + 1)
                        Else
                            Part4 = "The End"
                        End If
                        ' arrLrcBj marks each line once. The highlight image and segment timing
                        ' are built only the first time a line becomes current.
                        If arrLrcBj(intDqh) = "0" Then
                            arrLrcBj(intDqh) = "1" '已经使用的歌词赋值为1 
                            gcWidth = 0
                            gcHx = DrawGcImg(Part3, New Drawing.Font(musicFont, FontStyle.Bold))
                            Dim L As String = arrLrcZx(intDqh).zxc
                            lrcUb = L.Length - 1
                            ' Each character of zxc is a digit weight for one segment, and qhsz is
                            ' the line length in ms. For zxc = "231", zxcSum = 6 and qhsz = 3000,
                            ' one unit is 0.5 s, so X = t, t + 1.0, t + 2.5.
                            ReDim X(lrcUb), V(lrcUb)
                            X(0) = musicDqjd
                            For F As Integer = 1 To lrcUb
                                X(F) = X(F - 1) + Val(L.Chars(F - 1)) * (0.001 * arrLrcZx(intDqh).qhsz / arrLrcZx(intDqh).zxcSum)
                                ' V is one segment's share of the image width divided by that
                                ' segment's frame count (weight/zxcSum × qhsz/ShowImgSleep). For a
                                ' 300 px image, 3 segments and 50 ms frames, segment 0 gives
                                ' 100/(2/6 × 60) = 5 px per frame.
                                V(F - 1) = gcHx.Width / (1 + lrcUb) / (Val(L.Chars(F - 1)) / arrLrcZx(intDqh).zxcSum * (arrLrcZx(intDqh).qhsz / ShowImgSleep))
                                V(F - 1) = Math.Abs(V(F - 1))
                            Next
                            V(lrcUb) = gcHx.Width / (1 + lrcUb) / (Val(L.Chars(lrcUb)) / arrLrcZx(intDqh).zxcSum * (arrLrcZx(intDqh).qhsz / ShowImgSleep))
                            V(lrcUb) = Math.Abs(V(lrcUb))
                        End If
                    End If
                    Dim longHeight As Int16 = h0

                    Dim LrcSTR As String = Part3 & Part4
                    ' A particle effect is picked only when none is running and the current line
                    ' index is at least 2. The first matching test wins, and the song name can
                    ' also trigger rain, snow, flower, lover or fire.
                    If Not blnPartStart AndAlso intDqh >= 2 Then
                        M3 = 0
                        cut = 4
                        ' The font name decides which test family applies: with 宋体 the Chinese
                        ' character sets, otherwise the Latin letter sets and English words in the
                        ' song name.
                        If musicFont.Name = "宋体" Then
                            If LrcSTR.IndexOfAny(arrRain) >= 0 OrElse InStr(curMusic.name, "雨") > 0 Then
                                partName = "rain"
                                GetRainArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOfAny(arrLeaf) >= 0 Then
                                partName = "leaf"
                                GetLeafArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOfAny(arrSnow) >= 0 OrElse InStr(curMusic.name, "雪") > 0 Then
                                partName = "snow"
                                GetSnowArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOfAny(arrFlower) >= 0 OrElse InStr(curMusic.name, "花") > 0 OrElse InStr(curMusic.name, "玫瑰") > 0 Then
                                partName = "flower"
                                GetFlowerArr(blnPartStart, w0, h0, LrcSTR)
                            ElseIf LrcSTR.IndexOfAny(arrLover) >= 0 OrElse InStr(curMusic.name, "心") > 0 Then
                                partName = "lover"
                                GetHeartArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOfAny(arrStar) >= 0 OrElse InStr(curMusic.name, "星") > 0 Then
                                partName = "fire"
                                GetFireArr(blnPartStart, w0, h0)
                            End If
                        Else
                            If LrcSTR.IndexOfAny(rain) >= 0 OrElse InStr(curMusic.name, "rain") > 0 Then
                                partName = "rain"
                                GetRainArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOfAny(leaf) >= 0 Then
                                partName = "leaf"
                                GetLeafArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOfAny(snow) >= 0 OrElse InStr(curMusic.name, "snow") > 0 Then
                                partName = "snow"
                                GetSnowArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOfAny(flower) >= 0 OrElse InStr(curMusic.name, "flower") > 0 OrElse InStr(curMusic.name, "rose") > 0 Then
                                partName = "flower"
                                GetFlowerArr(blnPartStart, w0, h0, LrcSTR)
                            ElseIf LrcSTR.IndexOfAny(heart) >= 0 OrElse InStr(curMusic.name, "lover") > 0 Then
                                partName = "lover"
                                GetHeartArr(blnPartStart, w0, h0)
                            ElseIf LrcSTR.IndexOf(New String(arrStar)) >= 0 OrElse InStr(curMusic.name, "star") > 0 Then
                                partName = "fire"
                                GetFireArr(blnPartStart, w0, h0)
                            End If
                        End If
                    End If

                    ' A foreground sprite is picked only when none is moving and the line index is
                    ' at least 2. The checks run in order: girl words, man words, moon words, bird
                    ' words, and otherwise a walking girl sprite if arrForeGirlImg is loaded.
                    If Not blnForeLock AndAlso intDqh >= 2 Then
                        foreImg = Nothing
                        Randomize()
                        If musicFont.Name = "宋体" Then
                            If LrcSTR.IndexOfAny(arrGirl) >= 0 Then
                                ' Int(Rnd × 20 + 1) gives 1 to 20. Mod 3 = 0 for 3, 6, …, 18, so a
                                ' 6-in-20 chance uses the descending "man" mode and the rest a
                                ' walking sprite.
                                Dim I17 As Int16 = Int(Rnd() * 20 + 1)
                                If I17 Mod 3 = 0 Then
                                    If arrGirlImg IsNot Nothing Then
                                        I17 = Int(Rnd() * (UBound(arrGirlImg) + 1))
                                        ' Unlike the other branches, a Nothing image here starts
                                        ' no sprite.
                                        foreImg = arrGirlImg(I17).img
                                        If foreImg IsNot Nothing Then
                                            fX = 0
                                            fY = 0 - foreImg.Height
                                            gcrw = "man"
                                            blnForeLock = True
                                        End If
                                    End If
                                Else
                                    If arrForeGirlImg IsNot Nothing Then
                                        I17 = Int(Rnd() * (UBound(arrForeGirlImg) + 1))
                                        foreImg = arrForeGirlImg(I17).img
                                        If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                        gifFram = arrForeGirlImg(I17).frame
                                        ' A moveWay of "R" enters from the left edge walking
                                        ' right; any other value enters from w0 walking left.
                                        If arrForeGirlImg(I17).moveWay = "R" Then
                                            gcrw = "gomanL"
                                            fX = 0 - foreImg.Width
                                        Else
                                            gcrw = "gomanR"
                                            fX = w0
                                        End If
                                        fY = h0 - foreImg.Height
                                        blnForeLock = True
                                    End If
                                End If
                            ElseIf LrcSTR.IndexOfAny(arrMan) >= 0 Then
                                Dim I17 As Int16 = Int(Rnd() * 20 + 1)
                                If I17 Mod 3 = 0 Then
                                    If arrManImg IsNot Nothing Then
                                        I17 = Int(Rnd() * (UBound(arrManImg) + 1))
                                        foreImg = arrManImg(I17).img
                                        If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                        gcrw = "man"
                                        fY = h0 - foreImg.Height
                                        fX = w0
                                        ' Descending sprites are treated as single-frame images,
                                        ' so gifFram is forced to 1.
                                        gifFram = 1
                                        foreFrame = 0
                                        blnForeLock = True
                                    End If
                                Else
                                    If arrForeManImg IsNot Nothing Then
                                        I17 = Int(Rnd() * (UBound(arrForeManImg) + 1))
                                        foreImg = arrForeManImg(I17).img
                                        If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                        gifFram = arrForeManImg(I17).frame
                                        If arrForeManImg(I17).moveWay = "R" Then
                                            gcrw = "gomanL"
                                            fX = 0 - foreImg.Width
                                        Else
                                            gcrw = "gomanR"
                                            fX = w0
                                        End If
                                        fY = h0 - foreImg.Height
                                        foreFrame = 0
                                        blnForeLock = True
                                    End If
                                End If
                            ElseIf LrcSTR.IndexOfAny(arrMoon) >= 0 Then
                                ' Int(Rnd × 40) Mod 6 gives 0 to 5. Values 0 to 3 get 7 of the 40
                                ' chances each and 4 to 5 get 6. Only case 0 starts at the left
                                ' moving right; the others start at w0 moving left.
                                Dim I17 As Int16 = Int(Rnd() * 40)
                                I17 = I17 Mod 6
                                fX = w0
                                fY = -1
                                Select Case I17
                                    Case 0
                                        foreImg = My.Resources.月亮之上
                                        fX = 0 - foreImg.Width
                                        fY = 1
                                    Case 1
                                        foreImg = My.Resources.金发天使
                                    Case 2
                                        foreImg = My.Resources.左比翼双飞
                                    Case 3
                                        foreImg = My.Resources.左爱神
                                    Case 4
                                        foreImg = My.Resources.星光炸开
                                    Case 5
                                        foreImg = My.Resources.双鸟齐飞
                                End Select
                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                ' The frame count is read from the resource's first frame
                                ' dimension, so still images report 1.
                                gifFram = foreImg.GetFrameCount(frameDim)
                                gcrw = "moon"
                                foreFrame = 0
                                blnForeLock = True
                            ElseIf LrcSTR.IndexOfAny(arrBird) >= 0 Then
                                foreImg = My.Resources.三燕盘旋
                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                gifFram = foreImg.GetFrameCount(frameDim)
                                gcrw = "bird"
                                fX = 0
                                fY = 0
                                foreFrame = 0
                                blnForeLock = True
                            Else
                                If arrForeGirlImg IsNot Nothing Then
                                    Dim I17 As Int16 = Int(Rnd() * (UBound(arrForeGirlImg) + 1))
                                    foreImg = arrForeGirlImg(I17).img
                                    If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                    gifFram = arrForeGirlImg(I17).frame
                                    If arrForeGirlImg(I17).moveWay = "R" Then
                                        gcrw = "gomanL"
                                        fX = 0 - foreImg.Width
                                    Else
                                        gcrw = "gomanR"
                                        fX = w0
                                    End If
                                    fY = h0 - foreImg.Height
                                    blnForeLock = True
                                End If
                            End If
                        Else
                            ' The non-宋体 branch repeats the same choices, with MoreStringCheck
                            ' testing the English word lists.
                            If MoreStringCheck(LrcSTR, girl) Then
                                If Int(Rnd() * 20) Mod 3 = 0 Then
                                    If arrGirlImg IsNot Nothing Then
                                        Dim I17 As Int16 = Int(Rnd() * (UBound(arrGirlImg) + 1))
                                        foreImg = arrGirlImg(I17).img
                                        If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                        fX = 0
                                        fY = 0 - foreImg.Height
                                        gcrw = "man"
                                        blnForeLock = True
                                    End If
                                Else
                                    If arrForeGirlImg IsNot Nothing Then
                                        Dim I17 As Int16 = Int(Rnd() * (UBound(arrForeGirlImg) + 1))
                                        foreImg = arrForeGirlImg(I17).img
                                        If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                        gifFram = arrForeGirlImg(I17).frame
                                        If arrForeGirlImg(I17).moveWay = "R" Then
                                            gcrw = "gomanL"
                                            fX = 0 - foreImg.Width
                                        Else
                                            gcrw = "gomanR"
                                            fX = w0
                                        End If
                                        fY = h0 - foreImg.Height
                                        blnForeLock = True
                                    End If
                                End If
                            ElseIf MoreStringCheck(LrcSTR, man) Then
                                Dim I17 As Int16 = Int(Rnd() * 20 + 1)
                                If I17 Mod 3 = 0 Then
                                    If arrManImg IsNot Nothing Then
                                        I17 = Int(Rnd() * (UBound(arrManImg) + 1))
                                        foreImg = arrManImg(I17).img
                                        If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                        gcrw = "man"
                                        fY = h0 - foreImg.Height
                                        fX = w0
                                        gifFram = 1
                                        foreFrame = 0
                                        blnForeLock = True
                                    End If
                                Else
                                    If arrForeManImg IsNot Nothing Then
                                        I17 = Int(Rnd() * (UBound(arrForeManImg) + 1))
                                        foreImg = arrForeManImg(I17).img
                                        If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                        gifFram = arrForeManImg(I17).frame
                                        If arrForeManImg(I17).moveWay = "R" Then
                                            gcrw = "gomanL"
                                            fX = 0 - foreImg.Width
                                        Else
                                            gcrw = "gomanR"
                                            fX = w0
                                        End If
                                        fY = h0 - foreImg.Height
                                        foreFrame = 0
                                        blnForeLock = True
                                    End If
                                End If
                            ElseIf MoreStringCheck(LrcSTR, moon) Then
                                Dim I17 As Int16 = Int(Rnd() * 40)
                                I17 = I17 Mod 6
                                fX = w0
                                fY = -1
                                Select Case I17
                                    Case 0
                                        foreImg = My.Resources.月亮之上
                                        fX = 0 - foreImg.Width
                                        fY = 1
                                    Case 1
                                        foreImg = My.Resources.金发天使
                                    Case 2
                                        foreImg = My.Resources.左比翼双飞
                                    Case 3
                                        foreImg = My.Resources.左爱神
                                    Case 4
                                        foreImg = My.Resources.星光炸开
                                    Case 5
                                        foreImg = My.Resources.双鸟齐飞
                                End Select
                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                gifFram = foreImg.GetFrameCount(frameDim)
                                gcrw = "moon"
                                foreFrame = 0
                                blnForeLock = True
                            ElseIf MoreStringCheck(LrcSTR, bird) Then
                                foreImg = My.Resources.三燕盘旋
                                Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                                gifFram = foreImg.GetFrameCount(frameDim)
                                gcrw = "bird"
                                fX = 0
                                fY = 0
                                foreFrame = 0
                                blnForeLock = True
                            Else
                                If arrForeGirlImg IsNot Nothing Then
                                    Dim I17 As Int16 = Int(Rnd() * (UBound(arrForeGirlImg) + 1))
                                    foreImg = arrForeGirlImg(I17).img
                                    If foreImg Is Nothing Then foreImg = My.Resources.卡通歌手
                                    gifFram = arrForeGirlImg(I17).frame
                                    If arrForeGirlImg(I17).moveWay = "R" Then
                                        gcrw = "gomanL"
                                        fX = 0 - foreImg.Width
                                    Else
                                        gcrw = "gomanR"
                                        fX = w0
                                    End If
                                    fY = h0 - foreImg.Height
                                    blnForeLock = True
                                End If
                            End If
                        End If
                    End If

                    ' Part3 and Part4 are drawn in bold with the sprite lines, and the highlight
                    ' image is then clipped to gcWidth over Part3.
                    If Not Trim(Part3) = Nothing Then
                        ' Places the two lines above the bottom edge. For example, with font size
                        ' 12, Height 19 and h0 = 540, longHeight = 540 − 1.6 × 31 = 490, and the
                        ' second line goes 24 px lower.
                        longHeight = CShort(h0 - 1.6 * (musicFont.Size + musicFont.Height))
                        Using boldFont As New Font(musicFont, FontStyle.Bold)
                            myBuffer.Graphics.DrawString(Part3, boldFont, SBrush, 0, longHeight)
                            myBuffer.Graphics.DrawString(Part4, boldFont, SBrush, 0, longHeight + CInt(musicFont.Size * 2))
                        End Using
                        ' gcChangeIndex keeps the last segment found, so a −1 from FindTimePoint
                        ' keeps the previous speed instead of indexing V with −1.
                        gcIndex = FindTimePoint(musicDqjd, X, gcIndex)
                        If gcIndex > -1 Then
                            gcChangeIndex = gcIndex
                        End If
                        ' The highlight width grows every frame by 1.8 times the current segment's
                        ' speed. Because the same rectangle is used for source and destination,
                        ' the highlight image is revealed from the left without scaling.
                        gcWidth += V(gcChangeIndex) * 1.8
                        myBuffer.Graphics.DrawImage(gcHx, New RectangleF(0, longHeight, gcWidth, gcHx.Height), New RectangleF(0, 0, gcWidth, gcHx.Height), GraphicsUnit.Pixel)
                    End If
                End If

                ' With no lyrics loaded, a dancer or line-art sprite is started when no sprite is
                ' moving and the next picture has been requested.
                If arrlrcGc Is Nothing AndAlso getNextBackImg AndAlso Not blnForeLock Then
                    Randomize()
                    ' CInt(Rnd × 28) rounds to 0 through 28, so 0 and 28 are half as likely. A
                    ' repeat of the last pick is bumped by 1, and values 25 to 29 all fall to the
                    ' last case.
                    Dim I17 As Int16 = CInt(Rnd() * 28)
                    If I17 = backImgLog Then
                        I17 += 1
                    End If
                    backImgLog = I17
                    fX = w0
                    gcrw = ""
                    Select Case I17
                        Case 0
                            foreImg = My.Resources.三人跳舞
                        Case 1
                            foreImg = My.Resources.男鼓乐队
                            gcrw = "Rin"
                        Case 2
                            foreImg = My.Resources.六人跳舞
                        Case 3
                            foreImg = My.Resources.三人乐队
                        Case 4
                            foreImg = My.Resources.女子乐队
                        Case 5
                            foreImg = My.Resources.动感音箱
                        Case 6
                            foreImg = My.Resources.母鸡带仔
                            gcrw = "Rin"
                        Case 7
                            foreImg = My.Resources.线条小组
                        Case 8
                            foreImg = My.Resources.六人乐队
                        Case 9
                            foreImg = My.Resources.弹吉它线条
                        Case 10
                            foreImg = My.Resources.杆上挂木偶
                        Case 11
                            foreImg = My.Resources.女子乐队
                        Case 12
                            foreImg = My.Resources.三人跳绳
                        Case 13
                            foreImg = My.Resources.二鸟三花闪光线
                        Case 14
                            foreImg = My.Resources.蘑菇线条
                        Case 15
                            foreImg = My.Resources.中花两伸闪光线
                        Case 16
                            foreImg = My.Resources.向日花线条
                        Case 17
                            foreImg = My.Resources.小草动线条
                        Case 18
                            foreImg = My.Resources.小狗来回线条
                        Case 19
                            foreImg = My.Resources.跳动音符线条
                        Case 20
                            foreImg = My.Resources.一堆向日花线条
                        Case 21
                            foreImg = My.Resources.一队卡通人物
                        Case 22
                            foreImg = My.Resources.一队小孩跑线条
                            gcrw = "Rin"
                        Case 23
                            foreImg = My.Resources.杂花线条
                        Case 24
                            foreImg = My.Resources.闪星光的花
                        Case Else
                            foreImg = My.Resources.女子乐队
                    End Select

                    ' Sprites without a fixed direction enter from the left with "Lin" when Rnd ×
                    ' 10 > 4, a 60 % chance, and otherwise from w0 with "Rin".
                    If gcrw = "" Then
                        If Rnd() * 10 > 4 Then
                            fX = 0 - foreImg.Width
                            gcrw = "Lin"
                        Else
                            gcrw = "Rin"
                        End If
                    ElseIf gcrw = "Lin" Then
                        fX = 0 - foreImg.Width
                    End If


                    foreFrame = 0
                    fY = h0 - foreImg.Height

                    Dim frameDim As New FrameDimension(foreImg.FrameDimensionsList(0))
                    gifFram = foreImg.GetFrameCount(frameDim)
                    blnForeLock = True

                End If

                ' The ypImg overlay is drawn last, at the top-left, above everything else, with
                ' the red guide line at the last mouse-press height.
                If blnShowYp AndAlso ypImg IsNot Nothing Then
                    myBuffer.Graphics.DrawImageUnscaled(ypImg, 0, 0)
                    myBuffer.Graphics.DrawLine(Pens.Red, New Point(0, downMousY), New Point(w0, downMousY))
                End If

                ' Clearing blnShow ends the worker here, before the frame is shown.
                If Not blnShow Then Exit Sub
                ' A new Graphics is made from the form for each frame and released after it.
                ' CreateGraphics is one of the Control members that can be called off the UI thread.
                Using gShow As Graphics = displayObj.CreateGraphics()
                    myBuffer.Render(gShow)
                End Using
            End If

            ' The pause comes after drawing, so each frame takes the drawing time plus
            ' ShowImgSleep.
            Threading.Thread.Sleep(ShowImgSleep)

        Loop
    End Sub

    ''' <summary>
    ''' Rebuilds ypImg from the full song GIF, passed through DrawTransImage2 with the new value.
    ''' Any nuDown2 crop is not applied here, and any error leaves ypImg unchanged.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles nuDown1.ValueChanged
        Try
            Dim sFileName As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".gif"
            If IO.File.Exists(sFileName) Then
                Dim bmpYp As Bitmap = GetImgForArray(sFileName)
                bmpYp = DrawTransImage2(bmpYp, CByte(sender.Value))
                ypImg = Nothing
                ypImg = CType(bmpYp.Clone, Bitmap)
                bmpYp.Dispose()
                bmpYp = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to a .jpg with the same name when the .gif is absent. Here DrawTransImage2 is
    ''' applied before cropping, and the kept rows are the bottom value/10 of the sheet, as in
    ''' SizeChanged.
    ''' </summary>
    Private Sub nuDown2_ValueChanged(sender As Object, e As EventArgs) Handles nuDown2.ValueChanged
        Try
            Dim value As Integer = CInt(sender.value)

            Dim sFileName As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".gif"
            If Not IO.File.Exists(sFileName) Then
                sFileName = Replace(sFileName, ".gif", ".jpg")
                If Not IO.File.Exists(sFileName) Then Exit Sub
            End If

            Dim bmpYp As Bitmap = GetImgForArray(sFileName)
            bmpYp = DrawTransImage2(bmpYp, CByte(nuDown1.Value))
            If value = 10 Then
                ypImg = Nothing
                ypImg = CType(bmpYp.Clone, Bitmap)
            Else
                Dim bmpHeight As Integer = CInt(bmpYp.Height * (value / 10))
                Dim bmpy1 As Integer = bmpYp.Height - bmpHeight
                Dim dispBitMap As Bitmap = New Bitmap(bmpYp.Width, bmpHeight)
                Dim gH As Graphics = Graphics.FromImage(dispBitMap)
                gH.DrawImage(bmpYp, New Rectangle(0, 0, bmpYp.Width, bmpHeight), New Rectangle(0, bmpy1, bmpYp.Width, bmpHeight), GraphicsUnit.Pixel)

                ypImg = Nothing
                ypImg = CType(dispBitMap.Clone, Bitmap)

                dispBitMap.Dispose()
                dispBitMap = Nothing
                gH.Dispose()
                gH = Nothing
            End If

            bmpYp.Dispose()
            bmpYp = Nothing
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The offset is stored even when no lyrics are loaded; it takes effect through musicDqjd on
    ''' the next lyric frame.
    ''' </summary>
    Private Sub nuDown3_ValueChanged(sender As Object, e As EventArgs) Handles nuDown3.ValueChanged
        If arrlrcGc Is Nothing Then
            ErrShow("当前没有歌词")
        End If
        gcsxWt = CSng(nuDown3.Value)
    End Sub

    ''' <summary>
    ''' Turning the overlay on loads it through GetYpFile and stays off if no image was produced.
    ''' The two numeric boxes are enabled only while the overlay is showing.
    ''' </summary>
    Private Sub LabYp_Click(sender As Object, e As EventArgs) Handles LabYp.Click
        If blnShowYp = False Then
            downMousY = 0
            GetYpFile()
            If ypImg Is Nothing Then
                blnShowYp = False
            Else
                blnShowYp = True
                nuDown1.Enabled = True
                nuDown2.Enabled = True
            End If
        Else
            blnShowYp = False
            nuDown1.Enabled = False
            nuDown2.Enabled = False
        End If
    End Sub

    Private Sub LabYp_MouseEnter(sender As Object, e As EventArgs) Handles LabYp.MouseEnter
        LabYp.BorderStyle = BorderStyle.FixedSingle
    End Sub

    Private Sub LabYp_MouseLeave(sender As Object, e As EventArgs) Handles LabYp.MouseLeave
        LabYp.BorderStyle = BorderStyle.Fixed3D
    End Sub

    ''' <summary>
    ''' Stores the press height, where the loop draws the red guide line across the overlay.
    ''' </summary>
    Private Sub FShow_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        downMousY = e.Y
    End Sub
End Class
