' Runs the player form's reactions to Windows Media Player state changes, plus several menu, list
' and grid handlers. A Playing event does one-time setup per track: it loads lyrics, reads the
' duration, sets the title text, starts FShow's BackgroundWorker2 and starts a ModControl.YpCheck
' thread. Paused, Stopped and MediaEnded clear blnPlayStart, so the next Playing event runs that
' setup again. Stopped and MediaEnded also clear arrlrcGc and intDqh, so the next track reloads
' its lyrics. The other handlers work on the shared DirPath folders (work, music, data), curMusic
' and the DataGridView1 music grid, and raise or lower FShow.TopMost around dialogs when mnuSczq
' is checked.
Imports System.Web
Imports System.IO
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Text
Imports System.Xml
Imports AxWMPLib
Partial Public Class FPlay
    Inherits System.Windows.Forms.Form

    '多媒体播放事件
    Private Sub MPlayer_PlayStateChange(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles MPlayer.PlayStateChange
        ' Cleared on every state change, before the new state is examined.
        bdyyss = False

        ''mpPlaying 3播放 mpPaused 2暂停 mpStopped 1停止
        If e.newState = WMPLib.WMPPlayState.wmppsPlaying Then
            ' playState is kept so the Transitioning and Ready branches can tell a repeated event
            ' from a real change of state.
            playState = WMPLib.WMPPlayState.wmppsPlaying
            Me.mnuCancel.Enabled = False
            Me.Cursor = System.Windows.Forms.Cursors.Arrow

            ' RunWorkerAsync throws InvalidOperationException on a busy worker, so the worker is
            ' started only when it is idle.
            If FShow.Itself.BackgroundWorker2.IsBusy <> True Then
                FShow.Itself.BackgroundWorker2.RunWorkerAsync()
            End If
            Me.Label1.Image = My.Resources.流动音符2
            FShow.Itself.AFlash.Visible = False
            Me.mnuZpbj.Enabled = False
            ListL11.Enabled = True
            ListL21.Enabled = True
            ListL31.Enabled = True
            Me.DataGridView1.Enabled = True
            Me.mnuMusic.Enabled = True

            ' Resuming from pause raises Playing again. This flag lets the per-track setup below
            ' run once, until Paused, Stopped or MediaEnded clears it.
            If blnPlayStart Then
                Exit Sub
            Else
                Me.mnuCancel.Text = "中止"
            End If
            blnPlayStart = True

            If FShow.Itself.BackgroundWorker2.IsBusy <> True Then
                FShow.Itself.BackgroundWorker2.RunWorkerAsync()
            End If

            ' Progress and image counters are reset here so the new track starts from zero.
            FShow.getNextBackImg = True
            Me.mnuDelAllMusic.Enabled = False '清空音乐列表
            FShow.Itself.nuDown3.Value = 0
            musicDqjd = 0
            gcsxWt = 0


            blnForeLock = False
            If Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
            '播放歌词 开始时读一次歌词文件
            If arrlrcGc Is Nothing Then
                Dim strLrc As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
                If File.Exists(strLrc) Then ModWlds.GetLrc(strLrc)
            End If

            ' The player's reported duration, in seconds, replaces any earlier stored length.
            curMusic.yysc = MPlayer.currentMedia.duration '获取真正的时间长度
            ' The duration is integer-divided by 17. For example, 245.6 s is rounded to 246, and
            ' 246 \ 17 gives 14.
            ImgAllNum = curMusic.yysc \ 17
            Dim strSong As String
            Dim zuozhe As String
            ' Minutes are taken Mod 60, so hours are dropped. Example: 245.6 s gives "04:05"; 3725
            ' s gives "02:05"; 59.6 s gives "00:59".
            Dim ysc As String = Format(Int(curMusic.yysc) \ 60 Mod 60, "00") & ":" & Format(Int(curMusic.yysc Mod 60), "00")
            ' The media Title is shown in brackets only when it differs from the track name.
            ' Otherwise it is blanked.
            strSong = MPlayer.currentMedia.getItemInfo("Title")
            If strSong = curMusic.name Then strSong = ""
            '显示歌手信息
            If curMusic.gsname = Nothing Or curMusic.gsname = "任意歌手" Then
                curMusic.gsname = MPlayer.currentMedia.getItemInfo("Author")
                If curMusic.gsname = "" Then
                    curMusic.gsname = Nothing
                Else
                    '载入歌手作品的链接列表 20110612
                    Dim ac, djjc As String
                    ac = DirPath & "data\musi.mdb"
                    ' Single quotes in the artist name are doubled so the name stays inside the
                    ' SQL string literal.
                    djjc = "select MArtor,MInfor from artor where (MArtor='" & Replace(curMusic.gsname, "'", "''") & "')"
                    ModSub.GetSeekData(ac, "artor", djjc)
                End If
            End If

            ' FileSize is divided by 1000. For example, "4096000" becomes "4096KB", and a
            ' non-numeric value gives "0KB" through Val.
            zuozhe = (Val(MPlayer.currentMedia.getItemInfo("FileSize")) / 1000).ToString() & "KB"


            If curMusic.gsname <> Nothing Then
                FShow.Itself.Text = "当前音乐: " & curMusic.name & "(" & strSong & ") - 歌手：" & curMusic.gsname & "  - 歌曲大小：" & zuozhe & " - 歌曲长度: " & ysc
            Else
                FShow.Itself.Text = "当前音乐: " & curMusic.name & "(" & strSong & ") - 歌手：未知" & curMusic.gsname & "  - 歌曲大小：" & zuozhe & " - 歌曲长度: " & ysc

            End If

            ' When blnReg is set, the title of the form referenced by Itself is overwritten with
            ' the member-version caption.
            If blnReg Then
                Itself.Text = "旭日MV " & BBH.ToString & ".0 - 会员版"
            End If

            ' Set to 50 while playing, and to 1000 when the player is stopped, ends, or multimedia
            ' mode is switched off.
            ShowImgSleep = 50

            Me.mnuSeekGc.Enabled = True
            ' The lyric menu is enabled only if lyrics were actually loaded for this track.
            If arrlrcGc IsNot Nothing Then
                '20110929 新增
                Itself.mnuPjgc.Enabled = True
            End If

            ' YpCheck runs on its own thread, so this event handler returns without waiting for
            ' it.
            Dim t As New Threading.Thread(AddressOf ModControl.YpCheck)
            t.Start()
            Itself.mnuCzysb.Enabled = True
            Itself.mnuBjZm.Enabled = True



        ElseIf e.newState = WMPLib.WMPPlayState.wmppsPaused Then

            playState = WMPLib.WMPPlayState.wmppsPaused
            Gckz(True)
            mnuPjbj.Enabled = True
            Me.mnuZpbj.Enabled = True
            ' Cleared so that resuming playback re-runs the Playing setup.
            blnPlayStart = False
            Me.Label1.Image = My.Resources.流动音符2静


        ElseIf e.newState = WMPLib.WMPPlayState.wmppsStopped Then
            playState = WMPLib.WMPPlayState.wmppsStopped
            Me.mnuDelAllMusic.Enabled = True
            blnPlayStart = False
            ' Clearing arrlrcGc and setting intDqh to -1 makes the next track start with no lyrics
            ' and no current lyric line.
            musicImgJs = 0
            arrlrcGc = Nothing
            intDqh = -1
            Itself.mnuZpbj.Enabled = True
            Me.Label1.Image = My.Resources.流动音符2静
            ShowImgSleep = 1000
            FShow.Itself.AFlash.Visible = True
            mnuPjbj.Enabled = True
            Me.mnuZpbj.Enabled = True


        ElseIf e.newState = WMPLib.WMPPlayState.wmppsBuffering Then
            playState = WMPLib.WMPPlayState.wmppsBuffering

            FShow.Itself.AFlash.Visible = True
            Me.Label1.Image = My.Resources.流动音符2静

        ElseIf e.newState = WMPLib.WMPPlayState.wmppsMediaEnded Then
            playState = WMPLib.WMPPlayState.wmppsMediaEnded


            Me.mnuDelAllMusic.Enabled = True
            FShow.Itself.Panel1.Visible = False
            ' The URL is cleared after the media ends. A later Transitioning event with no URL
            ' falls back to curMusic.link.
            MPlayer.URL = Nothing
            blnPlayStart = False
            musicImgJs = 0
            arrlrcGc = Nothing
            intDqh = -1
            ShowImgSleep = 1000
            Me.Label1.Image = My.Resources.流动音符2静

            FShow.Itself.AFlash.Visible = True


        ElseIf e.newState = WMPLib.WMPPlayState.wmppsTransitioning Then '//9 
            ' Only the first Transitioning event acts. It plays the current URL if one is set, or
            ' else loads and plays curMusic.link. If neither is set, nothing plays.
            If playState = WMPLib.WMPPlayState.wmppsTransitioning Then
            Else
                playState = WMPLib.WMPPlayState.wmppsTransitioning
                If MPlayer.URL <> Nothing Then
                    MPlayer.Ctlcontrols.play()
                ElseIf curMusic.link <> Nothing Then
                    MPlayer.URL = curMusic.link
                    MPlayer.Ctlcontrols.play()

                End If
            End If
            Me.Label1.Image = My.Resources.流动音符2静
        ElseIf e.newState = WMPLib.WMPPlayState.wmppsReady Then '//10 
            If playState = WMPLib.WMPPlayState.wmppsReady Then
            Else
                playState = WMPLib.WMPPlayState.wmppsReady
            End If
            Me.Label1.Image = My.Resources.流动音符2静
            intDqh = -1
            FShow.Itself.AFlash.Visible = True
            mnuPjbj.Enabled = True
            Me.mnuZpbj.Enabled = True
            ' In the Ready state, mnuCancel becomes the search button again (text "搜索") and is
            ' enabled.
            With Itself.mnuCancel
                .Image = My.Resources.seekBz
                .Text = "搜索"
                .Enabled = True
                .ToolTipText = "本站搜索"
            End With
        Else
            '未知状态

            MsgBox("意外")
        End If
    End Sub


    Private Sub mnuCzysb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCzysb.Click
        ' Recompression needs a current track and its audio in DirPath\work\<name>\, either
        ' <name>.mp3 or <name>.wma, with mp3 checked first.
        If curMusic.name = Nothing Then
            ModControl.ErrShow("当前还无音乐！")
            Exit Sub
        End If
        Dim di As String = Nothing
        di = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".mp3"
        If Not File.Exists(di) Then
            di = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".wma"
            If Not File.Exists(di) Then
                ModControl.ErrShow("还无音乐文件！")
                Exit Sub
            End If
        End If

        ReCompression()
        ModControl.ErrShow("压缩包重制结束！")
    End Sub

    Private Sub 音乐全选_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuYyqx.Click
        selMusicList.Clear()
        Dim str As String
        ' Each grid row holds two tracks: names in columns 1 and 3, with check boxes in columns 0
        ' and 2. The loop stops at the first empty name cell.
        Dim x0 As Integer = DataGridView1.Rows.Count

        For i = 0 To x0 - 1
            For j = 1 To 3 Step 2
                ' The list index is two per row plus the column slot. For example, row 2, column 3
                ' gives 2*2 + (3-1)/2 = 5.
                Dim pn As Integer = i * 2 + (j - 1) / 2
                str = DataGridView1.Rows(i).Cells(j).Value

                If str = Nothing Then
                    Exit Sub
                Else

                    DataGridView1.Rows(i).Cells(j - 1).Value = True
                    selMusicList.Add(New Point(i, j), pn.ToString)

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Unchecks the same check-box cells as select-all, stopping at the first empty name cell,
    ''' after clearing selMusicList.
    ''' </summary>
    Private Sub 音乐全不选_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuYyqbx.Click
        Dim str As String
        Dim x0 As Integer = DataGridView1.Rows.Count
        selMusicList.Clear()
        For i = 0 To x0 - 1
            For j = 1 To 3 Step 2
                str = DataGridView1.Rows(i).Cells(j).Value
                If str = Nothing Then
                    Exit Sub
                Else
                    DataGridView1.Rows(i).Cells(j - 1).Value = False
                End If
            Next
        Next
    End Sub

    '删除当前音乐
    Private Sub mnuDelMusic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelMusic.Click
        ' Deletion is offered only when music\<name>.zlp exists. FShow's TopMost is lowered so the
        ' confirmation box is not hidden behind it, and restored afterwards.
        Dim strZlp As String = DirPath & "music\" & curMusic.name & ".zlp"
        If File.Exists(strZlp) Then
            If Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
            Dim msgb0 As MsgBoxResult = MsgBox("真的要删除当前音乐 [" & curMusic.name & "] 吗？", MsgBoxStyle.YesNo, "提示")
            If msgb0 = MsgBoxResult.Yes Then
                Try
                    IO.File.Delete(strZlp)
                    '删除音乐文件
                    strZlp = curMusic.link
                    If File.Exists(strZlp) Then
                        IO.File.Delete(strZlp)
                    End If

                    '清空
                    Dim jcj0, jcj1 As Integer
                    ' The current cell's text is blanked and the cell to its left is deselected.
                    ' Any exception here is reported through ErrShow.
                    jcj0 = Itself.DataGridView1.CurrentCell.RowIndex
                    jcj1 = Itself.DataGridView1.CurrentCell.ColumnIndex
                    Itself.DataGridView1.Rows(jcj0).Cells(jcj1 - 1).Selected = False
                    Itself.DataGridView1.Refresh()
                    Itself.DataGridView1.CurrentCell.Value = ""


                Catch ex As Exception
                    ModControl.ErrShow(ex.ToString())
                End Try
            End If
            If Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
        End If
    End Sub

    '删除歌词 20120309
    Private Sub mnuDelgc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelgc.Click
        ' Deletes music\<name>.lrc, not the work-folder copy that playback reads. If the file is
        ' absent, nothing is shown.
        Dim gcPath As String = DirPath & "music\" & curMusic.name & ".lrc"
        If File.Exists(gcPath) Then
            Try
                IO.File.Delete(gcPath)
                ModControl.ErrShow("歌词删除成功！")
            Catch ex As Exception
                ModControl.ErrShow("歌词删除失败！")
            End Try
        End If
    End Sub


    Private Sub ProgressBar1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgressBar1.Click
        ProgressBar1.Visible = True '进度条
    End Sub
 
    Private Sub Web0_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        ' DocumentCompleted also fires for frames. Comparing e.Url with the document's own Url
        ' limits parsing to the top-level page.
        If e.Url = CType(sender.Document.Url, Uri) Then
            Dim strhtml As String = sender.Document.Body.OuterHtml
            Dim x0, x1 As Integer
            Dim txtStr, str, surl As String
            ' The temporary myWeb0 browser is removed from the form before its HTML is parsed.
            For Each ae As Control In Itself.Controls
                If TypeOf ae Is WebBrowser Then
                    Dim wb As WebBrowser = CType(ae, WebBrowser)
                    If wb.Name = "myWeb0" Then
                        Itself.Controls.Remove(ae)
                        Exit For
                    End If
                End If
            Next

            ' Index 0 is never used. Entries are numbered 1 to 120 to match the <SPAN>n</SPAN>
            ' markers in the page.
            Dim sg(120) As String

            ' Each entry becomes "<first title text>-<text between the second title= and href=>",
            ' with quotes stripped. A missing marker exits the whole method, so temp.txt is
            ' written only if all 120 markers are found or a parse exception stops the loop early.
            ' Exceptions are swallowed, and slots not reached are written as empty lines.
            Try
                For j = 1 To 120
                    x0 = InStr(strhtml, "<SPAN>" & j.ToString & "</SPAN>")
                    If x0 = 0 Then Exit Sub
                    strhtml = Mid(strhtml, x0 + 13)

                    x0 = InStr(strhtml, "title=")
                    x1 = InStr(strhtml, "onclick=")
                    txtStr = Mid(strhtml, x0 + 6, x1 - x0 - 6)
                    txtStr = Trim(Replace(txtStr, """", ""))

                    strhtml = Mid(strhtml, x1 + 10)
                    x0 = InStr(strhtml, "title=")
                    strhtml = Mid(strhtml, x0 + 6)
                    x1 = InStr(strhtml, "href=")
                    surl = Mid(strhtml, 1, x1 - 2)
                    surl = Trim(Replace(surl, """", ""))
                    strhtml = Mid(strhtml, x1 + 20)

                    sg(j) = txtStr & "-" & surl
                Next
            Catch ex As Exception

            End Try
            str = DirPath & "data\temp.txt"
            ' Overwrites data\temp.txt in the system's default ANSI encoding.
            Dim Fso0 As New StreamWriter(str, False, Encoding.Default)
            For j = 1 To 120
                Fso0.WriteLine(sg(j))
            Next
            Fso0.Close()
            MsgBox("ok")


        End If

    End Sub

    Private Sub WebBrowser2_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser2.DocumentCompleted
        If WebBrowser2.ReadyState = WebBrowserReadyState.Complete Then
            ' The onclick handler is attached again on each completed load of WebBrowser2.
            WebBrowser2.Document.AttachEventHandler("onclick", New EventHandler(AddressOf wb_click))

        End If

    End Sub
    Public Sub wb_click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Depending on the clicked element, FShow's TopMost is raised or lowered, but only while
        ' mnuSczq is checked.
        If WebBrowser2.Document.ActiveElement.TagName = "passwd" Then
            If Itself.mnuSczq.Checked Then
                FShow.Itself.TopMost = True
            End If
        ElseIf WebBrowser2.Document.ActiveElement.Name = "B0" Then
            If Itself.mnuSczq.Checked Then
                FShow.Itself.TopMost = False
            End If
        End If

    End Sub
  
    Private Sub Txt2htmToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Txt2htmToolStripMenuItem.Click
        Dim fld As New FolderBrowserDialog
        If fld.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' This local DirPath hides the shared one and points at the folder the user chose.
        Dim DirPath As String = fld.SelectedPath + "\"

        Dim dir As New DirectoryInfo(DirPath)
        Dim files() As FileInfo = dir.GetFiles()
        If files.Length = 0 Then
            Exit Sub
        End If
        Dim fs1 As StreamReader
        Dim list, list1 As New ArrayList()
        Dim fs0 As StreamWriter

        For Each fi As FileInfo In files
            Dim txtname As String = fi.FullName
            Dim pjz As Byte = InStrRev(fi.FullName, "\")
            Dim fname0 As String = Strings.Right(txtname, 3)
            ' Only names whose last three characters are exactly "txt" are converted. The test is
            ' case-sensitive.
            If fname0 = "txt" Then
                fs1 = New StreamReader(txtname)
                list1.Clear()
                list1.Add("<html>")
                list1.Add("<head>")
                list1.Add("<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">")
                list1.Add("<title>new page</title>")
                list1.Add("</head>")
                list1.Add("<body>")
                list1.Add("<p>")
                Dim strLine As String
                Do
                    strLine = fs1.ReadLine
                    If strLine Is Nothing Then Exit Do
                    list1.Add(strLine & "<br>")
                Loop
                fs1.Close()
                list1.Add("</p>")
                list1.Add("</body>")
                list1.Add("</html>")

                ' Every ".txt" in the full path is replaced, and the .htm file is written next to
                ' the source in the default encoding, with "<br>" after each line.
                txtname = Replace(txtname, ".txt", ".htm")
                fs0 = New StreamWriter(txtname, False, Encoding.Default)

                For i = 0 To list1.Count - 1
                    fs0.WriteLine(list1(i))
                Next
                fs0.Close()

            End If


            ' The form title shows the file just visited, including files that were not converted.
            Me.Text = txtname
        Next

        MsgBox("好了")
    End Sub

    '删除全部已听
    Private Sub mnuDelAllMusic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelAllMusic.Click
        ' Deletes every .zlp file (extension matched case-insensitively) in DirPath\music, then
        ' recreates an empty musicList.txt and redraws the grid.
        Dim musicPath As String = DirPath & "music\"
        If Directory.Exists(musicPath) Then
            If Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
            Dim msgb0 As MsgBoxResult = MsgBox("真的要删除全部已听音乐吗？", MsgBoxStyle.YesNo, "提示")
            If msgb0 = MsgBoxResult.Yes Then
                Dim strPath As String
                Dim fs0 As StreamWriter
                Try
                    For Each strPath In Directory.GetFiles(musicPath)
                        If LCase(Strings.Right(strPath, 3)) = "zlp" Then
                            File.Delete(strPath)
                        End If
                    Next
                    '清空列表
                    strPath = DirPath & "music\musicList.txt"
                    If File.Exists(strPath) Then File.Delete(strPath)
                    fs0 = New StreamWriter(strPath, False, Encoding.Default)
                    fs0.Write("")
                    fs0.Close()
                    DrawSpaceGrid(4)
                Catch ex As Exception
                    MsgBox(ex.ToString(), MsgBoxStyle.Information, "提示")
                End Try
            End If
            If Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
        End If
    End Sub

    Private Sub mnuDmtms_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDmtms.Click
        Dim xz As Boolean = mnuDmtms.Checked
        ' The checkbox state is saved to data\config.xml. The new mode is applied below even if
        ' saving fails.
        Dim isOk As Boolean = ModifyXml(DirPath & "data\config.xml", "多媒体模式", "title", xz.ToString)
        If isOk Then
            ModControl.ErrShow("多媒体模式设置成功！")
        Else
            ModControl.ErrShow("多媒体模式设置失败！")
        End If
        blnDmtms = xz
        Try
            ' On: the faster 50 ms setting, FShow shown, and its worker started if idle. Off: 1000
            ' ms, FShow hidden, and a garbage collection forced.
            If xz Then
                ShowImgSleep = 50
                FShow.Itself.Visible = True
                mnuPjbj.Enabled = True
                If FShow.Itself.BackgroundWorker2.IsBusy <> True Then
                    FShow.Itself.BackgroundWorker2.RunWorkerAsync()
                End If
            Else
                GC.Collect()
                ShowImgSleep = 1000
                FShow.Itself.Visible = False
                mnuPjbj.Enabled = False
            End If
        Catch ex As Exception

        End Try
        MPlayer.Refresh()
    End Sub

    Private Sub ListBox4_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox4.SelectedIndexChanged
        If ListBox4.SelectedIndex < 0 Then Exit Sub
        Dim str As String = ListBox4.Items(ListBox4.SelectedIndex)

        ' A list of more than 15 items is treated as site shortcuts, and a shorter one as artist
        ' names. The "-------" separator is ignored, and an unmatched entry opens MYNET0.
        If ListBox4.Items.Count > 15 Then
            Dim wz As String = MYNET0
            If str <> "-------" Then
                Select Case str
                    Case "作者主页"
                        wz = MYNET0
                    Case "软件推荐"
                        wz = MYNET0 + "design.aspx"
                    Case "软件帮助"
                        wz = MYNET & "AutoMvHelp.htm"
                    Case "百度搜索"
                        wz = "http://www.baidu.com/"
                    Case "谷歌搜索"
                        wz = "http://www.google.com.hk/"
                    Case "新浪网站"
                        wz = "http://www.sina.com.cn/"
                    Case "腾讯网站"
                        wz = "http://www.qq.com/"
                    Case "凤凰网站"
                        wz = "http://www.ifeng.com/"
                    Case "淘宝网站"
                        wz = "http://www.taobao.com/"
                    Case "优酷网站"
                        wz = "http://www.youku.com/"
                    Case "一听音乐"
                        wz = "http://www.1ting.com/"
                    Case "九天音乐"
                        wz = "http://www.9sky.com/"
                    Case "虾米音乐"
                        wz = "http://www.xiami.com/"
                    Case "心忧祖国"
                        wz = MYNET0 & "download0.aspx"
                    Case "雄狮战歌"
                        wz = MYNET0 + "diary137.aspx"
                    Case "终极虎啸"
                        wz = MYNET0 + "diary136.aspx"
                End Select

                ' Process.Start with a URL opens it in the default browser.
                System.Diagnostics.Process.Start(wz)
            End If

        Else
            ' While the artist is the placeholder "任意歌手", choosing the placeholder again does
            ' nothing. Any other choice sets the artist and searches for that artist's music.
            If curMusic.gsname = "任意歌手" Then
                If str <> "任意歌手" Then
                    curMusic.gsname = str
                    SeekAnotherArtorMusic()
                End If
            Else
                curMusic.gsname = str
                SeekAnotherArtorMusic()
            End If
        End If


    End Sub
 

    Private Sub DataGridView2_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridView2.CellValidating
        ' Image columns, column 0 and row 0 are never validated.
        If TypeOf DataGridView2.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then Exit Sub
        If e.ColumnIndex = 0 Then Exit Sub
        If e.RowIndex = 0 Then Exit Sub

        Itself.MPlayer.Refresh()
        Dim dgv0 As DataGridView = CType(sender, DataGridView)

        ' Odd rows are validated only when the cell above in the same column has a value. Val must
        ' be greater than 0 and at most 7: "8", "0" and "abc" (Val 0) are rejected, and e.Cancel
        ' keeps focus in the cell. In all other cases the edit is silently reverted.
        If e.RowIndex Mod 2 = 1 Then
            If dgv0.Rows(e.RowIndex - 1).Cells(e.ColumnIndex).Value <> Nothing Then

                If Val(e.FormattedValue) > 7 OrElse Val(e.FormattedValue) <= 0 Then
                    ModControl.ErrShow("値不在1-6内")
                    dgv0.CancelEdit()
                    e.Cancel = True

                End If
            Else
                dgv0.CancelEdit()
            End If
        Else
            dgv0.CancelEdit()
        End If

    End Sub


End Class
