Imports System.IO
Imports WMPLib

Module ModControl
    Private labMsg As Label
    Private WithEvents tmrMsg As System.Windows.Forms.Timer
    Private WithEvents tmrFlash As System.Windows.Forms.Timer

    ' Runs a UI change on the thread that owns the control (queued when called from a worker).
    Private Sub OnUi(ByVal c As Control, ByVal a As Action)
        If c.IsHandleCreated AndAlso c.InvokeRequired Then c.BeginInvoke(a) Else a()
    End Sub

    ''' <summary>
    ''' A short notice at the bottom of FPlay (or FShow before FPlay exists), hidden after 3 s.
    ''' Never blocks and never throws; without an open window the notice is dropped.
    ''' </summary>
    Friend Sub ErrShow(ByVal msg As String)
        Try
            Dim f As Form = Nothing
            For Each o As Form In Application.OpenForms
                If TypeOf o Is FPlay Then f = o : Exit For
                If TypeOf o Is FShow Then f = o
            Next
            If f Is Nothing OrElse f.IsDisposed Then Exit Sub
            OnUi(f, Sub() ShowMsg(f, msg))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ShowMsg(ByVal f As Form, ByVal msg As String)
        If labMsg Is Nothing OrElse labMsg.IsDisposed OrElse labMsg.Parent IsNot f Then
            If labMsg IsNot Nothing AndAlso Not labMsg.IsDisposed Then labMsg.Visible = False
            labMsg = New Label With {.Name = "labMsg", .AutoSize = False, .BackColor = Color.LightYellow,
                .ForeColor = Color.Red, .BorderStyle = BorderStyle.FixedSingle, .TextAlign = ContentAlignment.MiddleCenter}
            f.Controls.Add(labMsg)
        End If
        labMsg.SetBounds(0, f.ClientSize.Height - 20, f.ClientSize.Width, 20)
        labMsg.Text = msg
        labMsg.Visible = True
        labMsg.BringToFront()
        If tmrMsg Is Nothing Then tmrMsg = New System.Windows.Forms.Timer With {.Interval = 3000}
        tmrMsg.Stop()
        tmrMsg.Start()
    End Sub

    Private Sub tmrMsg_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrMsg.Tick
        tmrMsg.Stop()
        If labMsg IsNot Nothing AndAlso Not labMsg.IsDisposed Then labMsg.Visible = False
    End Sub

    ''' <summary>
    ''' True: DataGridView2 is shown over Panel3 for editing (lyrics or background pictures) and the
    ''' lists are locked. False: the state mnuGbbjpj_Click leaves: grid emptied and hidden, song grid
    ''' and lists back.
    ''' </summary>
    Friend Sub EditGcCtl(ByVal a As Boolean)
        With FPlay.Itself
            .DataGridView2.Parent = .Panel3
            If a Then
                .DataGridView2.Location = New Point(0, 0)
                .DataGridView2.Height = .Panel3.Height
                .DataGridView2.Visible = True
                .DataGridView2.BringToFront()
                ' Closing a lyric edit is offered unless this is the background picker.
                .mnuGbgcpj.Enabled = Not .mnuGbbjpj.Enabled
            Else
                .DataGridView2.Columns.Clear()
                .DataGridView2.Rows.Clear()
                .DataGridView2.Visible = False
                .DataGridView2.ReadOnly = True
                .mnuGbgcpj.Enabled = False
            End If
            .DataGridView1.Visible = Not a
            .ListL11.Enabled = Not a
            .ListL21.Enabled = Not a
            .ListL31.Enabled = Not a
            .mnuBjhx.Enabled = Not a
            .mnuBjzx.Enabled = Not a
        End With
    End Sub

    ''' <summary>
    ''' Thread started on play: finds the sheet music, work\name\name.gif/.jpg or the site's
    ''' yp/name.gif/.jpg, sets FPlay.ypcd and offers LabYp and mnuCkyp. A site sheet is downloaded
    ''' by DownLoadYpImg, which enables LabYp when the file is good.
    ''' </summary>
    Friend Sub YpCheck()
        Dim nm As String = curMusic.name
        If nm = Nothing Then Exit Sub
        Dim p As String = DirPath & "work\" & nm & "\" & nm
        Dim cd As String = Nothing
        If File.Exists(p & ".gif") Then
            cd = "本地G"
        ElseIf File.Exists(p & ".jpg") Then
            cd = "本地J"
        ElseIf netLinkPing Then
            If UrlIsExist(MYNET & "yp/" & nm & ".gif") Then
                cd = "网络G"
            ElseIf UrlIsExist(MYNET & "yp/" & nm & ".jpg") Then
                cd = "网络J"
            End If
        End If
        FPlay.ypcd = cd
        OnUi(FPlay.Itself, Sub()
                               FPlay.Itself.mnuCkyp.Enabled = cd <> Nothing
                               FShow.Itself.LabYp.Enabled = Mid(cd, 1, 2) = "本地"
                               If FShow.Itself.LabYp.Enabled Then FShow.Itself.Panel1.Visible = True
                           End Sub)
        If Mid(cd, 1, 2) = "网络" Then DownLoadYpImg()
    End Sub

    ''' <summary>
    ''' End of a music search: lists, song grid, menu, progress bar and cursor come back.
    ''' a: nothing more to pick from the search, so the stop command turns back into the site
    ''' search (本站搜索). b: a song goes to the player; False means nothing will play.
    ''' </summary>
    Friend Sub SeekEnd(ByVal a As Boolean, Optional ByVal b As Boolean = True)
        blnSeekStart = False
        With FPlay.Itself
            .ListL11.Enabled = True
            .ListL21.Enabled = True
            .ListL31.Enabled = True
            .DataGridView1.Enabled = True
            .mnuMusic.Enabled = True
            .ProgressBar1.Value = 0
            .ProgressBar1.Visible = False
            .ListT1.Visible = .ListT1.Items.Count > 0
            If a Then
                .mnuCancel.Text = "搜索" : .mnuCancel.ToolTipText = "本站搜索"
                .mnuCancel.Image = My.Resources.seekBz
                .mnuCancel.Enabled = netLinkPing AndAlso curMusic.name <> Nothing
            Else
                .mnuCancel.Enabled = False
            End If
            If Not b Then
                blnPlayStart = False
                .Label1.Image = My.Resources.流动音符2静
                .mnuBdSeek.Enabled = netLinkPing AndAlso curMusic.name <> Nothing
                FShow.Itself.AFlash.Visible = True
            End If
            .Cursor = Cursors.Arrow
            .DataGridView1.Cursor = Cursors.Arrow
        End With
    End Sub

    ''' <summary>
    ''' On pause the lyric commands are offered: search, reload (when the .lrc exists) and, outside
    ''' an edit and the collapsed window, editing of loaded lyrics.
    ''' </summary>
    Friend Sub Gckz(ByVal a As Boolean)
        Dim lrc As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
        With FPlay.Itself
            .mnuSeekGc.Enabled = a AndAlso curMusic.name <> Nothing
            .mnuSxgc.Enabled = a AndAlso curMusic.name <> Nothing AndAlso File.Exists(lrc)
            If .mnuLbkg.Text = "sl" AndAlso Not .DataGridView2.Visible Then .mnuPjgc.Enabled = a AndAlso arrlrcGc IsNot Nothing
        End With
    End Sub

    ''' <summary>True: FPlay at full height with its lists; False: collapsed to menu and player.</summary>
    Friend Sub WindowControl(ByVal a As Boolean)
        With FPlay.Itself
            .Panel1.Visible = a
            If a Then
                .Height = SH - 30
                .mnuLbkg.Image = My.Resources.上箭头
            Else
                .ClientSize = New Size(.ClientSize.Width, .MenuStrip1.Height + .MPlayer.Height)
                .mnuLbkg.Image = My.Resources.下箭头
            End If
        End With
    End Sub

    ''' <summary>
    ''' Plays a Flash file over FShow in the control "myFS" (made once, reused). It is hidden when
    ''' the movie ends or a song is playing. A missing file is skipped.
    ''' </summary>
    Friend Sub PlayFmFlash(ByVal f As String)
        If f = Nothing OrElse Not File.Exists(f) Then Exit Sub
        Dim fs As AxShockwaveFlashObjects.AxShockwaveFlash = TryCast(FShow.Itself.Controls("myFS"), AxShockwaveFlashObjects.AxShockwaveFlash)
        If fs Is Nothing Then
            fs = New AxShockwaveFlashObjects.AxShockwaveFlash
            fs.Name = "myFS"
            fs.Dock = DockStyle.Fill
            FShow.Itself.Controls.Add(fs)
        End If
        If fs.Playing Then fs.StopPlay()
        fs.Movie = f
        fs.Visible = True
        fs.BringToFront()
        fs.Play()
        If tmrFlash Is Nothing Then tmrFlash = New System.Windows.Forms.Timer With {.Interval = 500}
        tmrFlash.Start()
    End Sub

    Private Sub tmrFlash_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrFlash.Tick
        Dim fs As AxShockwaveFlashObjects.AxShockwaveFlash = TryCast(FShow.Itself.Controls("myFS"), AxShockwaveFlashObjects.AxShockwaveFlash)
        If fs Is Nothing Then
            tmrFlash.Stop()
        ElseIf Not fs.Playing OrElse playState = WMPPlayState.wmppsPlaying Then
            tmrFlash.Stop()
            fs.StopPlay()
            fs.Visible = False
        End If
    End Sub

    ''' <summary>The favourites, favorite\*.zlp, into the song grid (as 已听音乐 lists music\*.zlp).</summary>
    Friend Sub GetScjWj()
        Dim dir As String = DirPath & "favorite\"
        If Not Directory.Exists(dir) Then ErrShow("音乐收藏夹不存在！") : Exit Sub
        DrawSpaceGrid(4)
        Dim lst As New List(Of String)
        For Each f0 As String In Directory.GetFiles(dir)
            Dim f As String = Replace(f0, "/", "\")
            If UCase(Strings.Right(f, 3)) = "ZLP" Then lst.Add(dir & Mid(f, InStrRev(f, "\") + 1))
        Next
        If lst.Count = 0 Then ErrShow("收藏夹中还没有音乐！") : Exit Sub
        arrAllMusic = lst.ToArray()
        arrCurMusic = CType(arrAllMusic.Clone, String())
        WriteToGrid()
    End Sub

    ''' <summary>
    ''' The singers of an entry "name-singer1,singer2|intro" (or a file "name-singer.mp3") into
    ''' ListBox4, after "任意歌手"; at most 15 items, so ListBox4 reads them as singers, not links.
    ''' </summary>
    Friend Sub GetGsLb(ByVal s As String)
        If s = Nothing Then Exit Sub
        Dim nm As String = Mid(s, InStrRev(s, "\") + 1)
        Dim i As Integer = InStr(nm, "|")
        If i > 0 Then nm = Strings.Left(nm, i - 1)
        If InStr(s, "\") > 0 AndAlso InStrRev(nm, ".") > 0 Then nm = Strings.Left(nm, InStrRev(nm, ".") - 1)
        Dim lst As New List(Of String) From {"任意歌手"}
        i = InStr(nm, "-")
        If i > 0 Then
            For Each g As String In Mid(nm, i + 1).Split(New Char() {","c, "，"c, "、"c, "/"c, "&"c, ";"c, "；"c})
                Dim gs As String = Trim(g)
                If gs <> "" AndAlso Not lst.Contains(gs) AndAlso lst.Count < 15 Then lst.Add(gs)
            Next
        End If
        With FPlay.Itself.ListBox4
            .Items.Clear()
            .Items.AddRange(lst.ToArray())
            .SelectedIndex = -1
            .Visible = True
        End With
    End Sub

    ''' <summary>Creates work\name under DirPath; False for an empty or unusable name.</summary>
    Friend Function CreatMusicDirectory(ByVal s As String) As Boolean
        If Trim(s) = "" Then Return False
        Try
            Directory.CreateDirectory(DirPath & "work\" & s)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
