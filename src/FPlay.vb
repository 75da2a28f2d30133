' A singleton main window for a music player. Load reads data\config.xml to set menu checks, image
' size, the .zlp file association and whether FShow stays on top, then lays out controls and
' points WebBrowser2 at an online page or a local notice. Shown fills the category list ListL11,
' opens a .zlp named in ZlpFile by unzipping it under work, warns on low disk space and finally
' sets blnStart. Choosing a category rebuilds the sub-list ListL21 and restacks ListBox4 under it.
' Every MsgBox here is wrapped in turning FShow.TopMost off and back on when mnuSczq is checked,
' so the dialog is not hidden behind FShow.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Text

Partial Public Class FPlay
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuBjhx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBjzx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGbgcpj As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPjbj As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCzysb As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGbbjpj As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents mnuLbkg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCkyp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuIeyp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmuScyy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmuYcyy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBdSeek As System.Windows.Forms.ToolStripMenuItem

    Public Shared jbjx As Short = 0
    ''' <summary>
    ''' Comma-separated item labels, with "-------" entries among them, assigned once in FPlay_Load.
    ''' </summary>
    Friend Shared list4LB As String
    Private Shared _Itself As FPlay

    ''' <summary>
    ''' Lazily creates the form when none exists or the previous one was disposed, so reopening
    ''' after a close yields a fresh instance. The code in this file reaches the form and its menus
    ''' through this property.
    ''' </summary>
    Public Shared ReadOnly Property Itself() As FPlay
        Get
            If _Itself Is Nothing OrElse _Itself.IsDisposed Then _Itself = New FPlay
            Return _Itself
        End Get
    End Property

    Private Sub FPlay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Turns off the WinForms check that throws when a control is touched from a thread other
        ' than the one that created it. FPlay_Shown later starts GetUpInfo on its own thread.
        Control.CheckForIllegalCrossThreadCalls = False
        ' The height is SH less 30 and the top is 30, so the bottom edge lands at SH. The left is
        ' set so the right edge stops 3 pixels short of SW.
        Me.Height = SH - 30
        Me.Top = 30
        Me.Left = SW - Me.Width - 3
        list4LB = "作者主页,软件推荐,软件帮助,-------,百度搜索,谷歌搜索,新浪网站,腾讯网站,凤凰网站,淘宝网站,优酷网站,-------,一听音乐,九天音乐,虾米音乐,-------,雄狮战歌,终极虎啸"
        Dim cmdXml As String = DirPath & "data\config.xml"
        Dim blnScCk As Boolean
        If File.Exists(cmdXml) Then
            Try
                ' ReadXml returns text, and assigning it to Checked relies on VB's implicit
                ' string-to-Boolean conversion. Text other than a Boolean literal throws, which
                ' lands in the Catch below; any settings read before the failing one stay applied.
                Dim val As String = ReadXml(cmdXml, "背景速度", "title")
                mnuBjsd.Checked = val
                val = ReadXml(cmdXml, "较大图片", "title")
                mnuJdtp.Checked = val
                If val Then
                    ImgMaxSize = 300
                Else
                    ImgMaxSize = 200
                End If
                val = ReadXml(cmdXml, "文件关联", "title")
                ' The association is registered only while the stored flag is False. The flag is
                ' then written as True, so later starts skip this step.
                If Not CBool(val) Then
                    Dim sEXE As String = DirPath & "AutoMV.exe"
                    Dim sICO As String = DirPath & "picture\zlp_file.ico"
                    If File.Exists(sEXE) And File.Exists(sICO) Then
                        regMyExeFile(sEXE, sICO, "zlp", True)
                        Dim brlXml As Boolean = ModifyXml(cmdXml, "文件关联", "title", "True")
                    Else
                        If FPlay.Itself.mnuSczq.Checked Then
                            FShow.Itself.TopMost = False
                        End If
                        MsgBox("文件[" & sEXE & "]或[" & sICO & "]丢失，请重新安装！", MsgBoxStyle.Information, "提示")
                        If FPlay.Itself.mnuSczq.Checked Then
                            FShow.Itself.TopMost = True
                        End If
                    End If
                End If
                val = ReadXml(cmdXml, "视窗置前", "title")
                blnScCk = val
                '置顶
                FPlay.Itself.mnuSczq.Checked = blnScCk
                If blnScCk Then
                    FShow.Itself.TopMost = True
                Else
                    FShow.Itself.TopMost = False
                End If
                ' blnDmtms is used as it stands; it is not read from config.xml here.
                FPlay.Itself.mnuDmtms.Checked = blnDmtms
                ' When blnDmtms is off, images are paced at 1000 ms, the Flash control named myFS
                ' is removed from FShow, and FShow is hidden. Otherwise the pacing is 50 ms.
                If Not blnDmtms Then
                    ShowImgSleep = 1000
                    For Each var As Control In FShow.Itself.Controls
                        If TypeOf (var) Is AxShockwaveFlashObjects.AxShockwaveFlash Then
                            Dim flash As AxShockwaveFlashObjects.AxShockwaveFlash = CType(var, AxShockwaveFlashObjects.AxShockwaveFlash)
                            If flash.Name = "myFS" Then
                                FShow.Itself.Controls.Remove(var)
                                ' The loop stops right after Remove, because continuing to
                                ' enumerate a collection that was just changed would invalidate
                                ' the enumerator.
                                Exit For
                            End If
                            flash = Nothing
                        End If
                    Next
                    FShow.Itself.Visible = False
                Else
                    ShowImgSleep = 50
                End If
            Catch ex As Exception
                If FPlay.Itself.mnuSczq.Checked Then
                    FShow.Itself.TopMost = False
                End If
                MsgBox("读配置文件失败，最好重新安装！", MsgBoxStyle.Information, "提示")
                If FPlay.Itself.mnuSczq.Checked Then
                    FShow.Itself.TopMost = True
                End If
            End Try
        Else
            If FPlay.Itself.mnuSczq.Checked Then
                FShow.Itself.TopMost = False
            End If
            MsgBox("读配置文件丢失，请重新安装！", MsgBoxStyle.Information, "提示")
            If FPlay.Itself.mnuSczq.Checked Then
                FShow.Itself.TopMost = True
            End If
        End If


        ' Right-aligns Label1 against the menu strip's width and places ListT1 immediately to its
        ' left.
        Label1.Left = MenuStrip1.Width - Label1.Width
        Label1.Text = ""
        ListT1.Left = MenuStrip1.Width - Label1.Width - ListT1.Width

        ProgressBar1.Parent = ListT2
        ProgressBar1.Dock = DockStyle.Fill
        ProgressBar1.Visible = True

        WebBrowser2.Width = Panel3.Width

        ' With autoStart on, assigning a URL to MPlayer starts playback without a separate play
        ' call.
        playState = WMPLib.WMPPlayState.wmppsReady
        MPlayer.settings.autoStart = True
        '==========================================================
        WebBrowser1.Parent = Panel1

        ' When offline, temp.html is rewritten each time (append is False) with a notice, and that
        ' local page is shown instead of MYNET's main.htm.
        If netLinkPing Then
            WebBrowser2.Navigate(MYNET & "main.htm")
        Else
            Dim filestr As StreamWriter = New StreamWriter(DirPath & "temp.html", False, System.Text.Encoding.UTF8)
            filestr.WriteLine("网络可能不通，打不开原网页！")
            filestr.Close()
            filestr = Nothing
            WebBrowser2.Navigate(DirPath & "temp.html")
        End If

    End Sub

    Private Sub FPlay_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The result is reused as a flag further down, where the unzip result overwrites it.
        Dim blnOK As Boolean = GetImgForWallpaper(arrWallPaper)

        If netLinkPing Then
            ' GetUpInfo runs on its own thread so the form stays responsive while it works. The
            ' grid is then sized to fill Panel3 below WebBrowser2.
            Dim thread1 As New Thread(AddressOf GetUpInfo)
            thread1.Start()
            Itself.DataGridView1.Height = Itself.Panel3.Height - Itself.WebBrowser2.Height
        End If

        ListL21.Height = 4
        ListL31.Height = 4
        '==================================================
        Dim arrListL11() As String = {"本地音乐", "音乐搜索", "歌手", "纯音乐", "流行歌曲", "分类歌曲", "全部音乐"}
        ' Offline, the category list shrinks to the single local entry and ListBox4 is disabled.
        If Not netLinkPing Then
            ReDim arrListL11(0)
            arrListL11(0) = "本地音乐"
            ListBox4.Enabled = False
        End If
        ListL11.Items.AddRange(arrListL11)
        ' Sized for its items once they are in: a list lower than one row cannot select (Mono).
        ListL11.Height = (1 + ListL11.Items.Count) * 20
        ' ListBox4 takes the rest of Panel2 plus 5. For example, with 7 categories ListL11 is 160
        ' high, so a 500-high Panel2 leaves 345; offline, with 1 category, it is 40 and 465.
        ListBox4.Height = Panel2.Height - ListL11.Height + 5
        ListBox4.Top = ListL11.Top + ListL11.Height
        Dim sIndex As Short = Array.IndexOf(arrListL11, "本地音乐")
        ' Setting SelectedIndex raises ListL11_SelectedIndexChanged. blnStart is still False here,
        ' so that handler skips the Flash call and auto-selects ListL21 item 1.
        ListL11.SelectedIndex = sIndex
        '==================================================
        '文件关联
        If File.Exists(ZlpFile) Then
            sIndex = Array.IndexOf(arrListL11, "本地音乐")
            ListL11.SelectedIndex = sIndex

            Dim targetDir As String = DirPath & "work"
            If Not Directory.Exists(targetDir) Then Directory.CreateDirectory(targetDir)
            ' The target folder is work plus the .zlp file name with ".zlp" stripped. For example,
            ' a ZlpFile ending in \song.zlp unzips into DirPath & "work\song". Replace is
            ' case-sensitive and strips every occurrence in the path.
            targetDir = targetDir & "\" & Mid(ZlpFile, InStrRev(ZlpFile, "\") + 1)
            targetDir = Replace(targetDir, ".zlp", "")
            blnOK = ClsZip.UnZipFile(ZlpFile, targetDir)
            If blnOK Then
                ReDim arrAllMusic(0)
                ' LastIndexOf is 0-based and Mid is 1-based, so adding 2 starts just after the
                ' last backslash. For "D:\x\work\song" the last "\" is at index 9, and Mid from 11
                ' gives "song".
                Dim baseName As String = Mid(targetDir, targetDir.LastIndexOf("\") + 2)
                ' A track named after the folder is looked for as .mp3 first, then .wma. If
                ' neither exists, nothing is queued.
                Dim curFile As String = targetDir & "\" & baseName & ".mp3"
                If Not File.Exists(curFile) Then
                    curFile = targetDir & "\" & baseName & ".wma"
                End If
                If File.Exists(curFile) Then
                    arrAllMusic(0) = curFile
                    ' arrCurMusic gets its own array, so resizing or refilling arrAllMusic later
                    ' does not change it.
                    arrCurMusic = CType(arrAllMusic.Clone, String())
                    WriteToGrid()
                    DataGridView1.Rows.Item(0).Cells(1).Selected = True
                    DataGridView1.CurrentCell = DataGridView1.Rows.Item(0).Cells(1)
                    ' After row 0 is selected and made current, the cell click handler is called
                    ' directly with Nothing as its event args, so that handler must not depend on
                    ' e.
                    DataGridView1_CellContentClick(sender, Nothing)
                End If
            End If
        End If
        '==================================================
        Dim myTitle As String = Nothing
        ' Both branches build the same title; registration only disables mnuZchy.
        If blnReg Then
            myTitle = "旭日MV " & BBH.ToString & " - " & SJKH
            mnuZchy.Enabled = False
        Else
            myTitle = "旭日MV " & BBH.ToString & " - " & SJKH
        End If
        Me.Text = myTitle
        Dim allDs As DriveInfo() = DriveInfo.GetDrives
        Dim mySel_Disk As String = Path.GetPathRoot(DirPath)
        Dim totalBytes As Long
        For i As Integer = 0 To UBound(allDs)
            ' Drive names such as "C:\" are compared with the root of DirPath. If no drive
            ' matches, totalBytes stays 0 and the low-space warning is shown.
            If allDs(i).Name = mySel_Disk Then
                totalBytes = allDs(i).TotalFreeSpace '可用空间
                Exit For
            End If
        Next
        ' Integer division drops the fraction, so 0.9 GB becomes 0 and warns, while 1.4 GB
        ' becomes 1 and does not.
        totalBytes = totalBytes \ (1024 * 1024 * 1024)
        If totalBytes < 1 Then
            If FPlay.Itself.mnuSczq.Checked Then
                FShow.Itself.TopMost = False
            End If
            MsgBox("本程序所在的硬盘[ " & mySel_Disk & " ]空间已不足1G，你可以删除部分已听的音乐！", MsgBoxStyle.Information, "提示")
            If FPlay.Itself.mnuSczq.Checked Then
                FShow.Itself.TopMost = True
            End If
        End If

        Label1.Image = My.Resources.流动音符2静
        WebBrowser1.ScriptErrorsSuppressed = True

        Dim configCmdFile As String = DirPath & "data\config.xml"
        Dim valm As String = ReadXml(configCmdFile, "多媒体模式", "title")
        Try

            ' This is an exact, case-sensitive string comparison, so only "True" keeps FShow
            ' visible and sized to this form's width and left edge.
            If valm = "True" Then
                FShow.Itself.Width = Me.Width
                FShow.Itself.Left = Me.Left
            Else
                FShow.Itself.Visible = False
                mnuPjbj.Enabled = False
            End If
        Catch ex As Exception

        End Try
        ' This is set last. ListL11_SelectedIndexChanged reads it to decide whether to play
        ' ggFlash and whether to auto-select a sub-item.
        blnStart = True
    End Sub

    ''' <summary>
    ''' BackgroundWorker2 is disposed, with any error ignored, and then End terminates the whole
    ''' process at once, including any running threads.
    ''' </summary>
    Friend Sub FPlay_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            FShow.Itself.BackgroundWorker2.Dispose()
        Catch ex As Exception

        End Try
        End
    End Sub

    ''' <summary>
    ''' Polls once a second until curMusic.link is set, then loads and plays it. VB treats Nothing
    ''' and "" as equal here, so an empty link also keeps it waiting, and the caller is blocked for
    ''' as long as it waits.
    ''' </summary>
    Private Sub RePlay()
        While True
            Thread.Sleep(1000)
            If curMusic.link <> Nothing Then
                MPlayer.URL = curMusic.link
                MPlayer.Select()
                MPlayer.Ctlcontrols.play()
                Exit While
            End If
        End While
    End Sub

    Private Sub ListL11_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListL11.SelectedIndexChanged
        Dim selItem As String
        Try
            ' Any failure while reading the selection exits quietly. In VB, comparing the string
            ' with Nothing is the same as comparing it with "".
            If ListL11.SelectedIndex < 0 Then Exit Sub
            If ListL11.Items.Count = 0 Then Exit Sub
            selItem = ListL11.Items(ListL11.SelectedIndex)
            If selItem = "" Or selItem = Nothing Then Exit Sub
            ' Setting SeekRun to False tells a running singer search to stop before the list is
            ' rebuilt.
            SeekRun = False '歌手搜索时的中止指令
        Catch ex As Exception
            Exit Sub
        End Try

        If blnStart Then
            PlayFmFlash(ggFlash)
        End If

        ReGetList4Lb()

        mnuCancel.Enabled = False
        ListT2.Enabled = False
        ListT2.SelectedIndex = -1
        selMusicList.Clear()
        ' Each list is sized at 20 pixels per item plus one spare row; for example, 7 items give a
        ' height of 160.
        ListL11.Height = (1 + ListL11.Items.Count) * 20
        ListL21.Height = 4
        ListL21.Items.Clear() '歌曲分类
        ListL31.Height = 4
        ListL31.Items.Clear() '歌曲子分类

        ' Both sub-lists collapse to 4 pixels at the bottom of Panel2. Only the branches below
        ' that fill ListL21 move it back up under ListL11.
        ListL21.Top = Panel2.Height - 4
        ListL31.Top = ListL21.Top + 4

        ListBox4.Height = Panel2.Height - ListL11.Height + 10
        Itself.mnuZpbj.Enabled = True
        DrawSpaceGrid(4)
        '================================================================================
        Dim curMDBFile As String
        Dim sqlstr As String
        ' A category not matched below leaves ListL21 collapsed and the grid as DrawSpaceGrid(4)
        ' left it.
        Select Case selItem

            Case "全部音乐"
                ' Every name and info field of the music table in musi.mdb is loaded.
                curMDBFile = DirPath & "data\musi.mdb"
                sqlstr = "select MName,MInfor from music"
                GetSeekData(curMDBFile, "music", sqlstr)

            Case "本地音乐"
                ListL21.Items.Clear()
                ListL21.Items.Add("本机音乐")
                ListL21.Items.Add("已听音乐")
                ListL21.Items.Add("音乐收藏")
                ListL21.Height = (1 + ListL21.Items.Count) * 20
                ListL21.Top = ListL11.Top + ListL11.Height
                ListL21.SelectedIndex = -1
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height + 5
                ListBox4.Top = ListL21.Top + ListL21.Height

                ' Item 1 of ListL21 is auto-selected only during startup, before blnStart is set.
                If Not blnStart Then
                    ListL21.SelectedIndex = 1
                End If
            Case "音乐搜索"
                If netLinkPing Then
                    ' The grid is redrawn with mode 1 for searching, but only when the network is
                    ' up.
                    DrawSpaceGrid(1)
                Else
                    ErrShow("网络不通，不能搜索在线音乐!")
                End If

            Case "歌手"
                ListL21.Items.Clear()
                ListL21.Items.Add("华语歌手")
                ListL21.Items.Add("日韩歌手")
                ListL21.Items.Add("欧美歌手")
                ' The same layout is used in each branch that fills ListL21: it sits directly
                ' under ListL11, and ListBox4 fills what remains of Panel2 plus 5.
                ListL21.Height = (1 + ListL21.Items.Count) * 20
                ListL21.Top = ListL11.Top + ListL11.Height
                ListL21.SelectedIndex = -1
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height + 5
                ListBox4.Top = ListL21.Top + ListL21.Height

            Case "纯音乐"
                ListL21.Items.Clear()
                ListL21.Items.Add("dj舞曲")
                ListL21.Items.Add("轻音乐")
                ListL21.Items.Add("中国民乐")
                ListL21.Items.Add("分类器乐")
                ListL21.Height = (1 + ListL21.Items.Count) * 20
                ListL21.Top = ListL11.Top + ListL11.Height
                ListL21.SelectedIndex = -1
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height + 5
                ListBox4.Top = ListL21.Top + ListL21.Height
            Case "流行歌曲"
                ListL21.Items.Clear()
                ListL21.Items.Add("华语流行")
                ListL21.Items.Add("日韩流行")
                ListL21.Items.Add("欧美流行")
                ListL21.Height = (1 + ListL21.Items.Count) * 20
                ListL21.Top = ListL11.Top + ListL11.Height
                ListL21.SelectedIndex = -1
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height + 5
                ListBox4.Top = ListL21.Top + ListL21.Height

            Case "分类歌曲"
                ListL21.Items.Clear()
                ListL21.Items.Add("励志歌曲")
                ListL21.Items.Add("情感歌曲")
                ListL21.Items.Add("军旅歌曲")
                ListL21.Items.Add("红歌")
                ListL21.Items.Add("儿歌")
                ListL21.Height = (1 + ListL21.Items.Count) * 20
                ListL21.Top = ListL11.Top + ListL11.Height
                ListL21.SelectedIndex = -1
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height + 5
                ListBox4.Top = ListL21.Top + ListL21.Height

        End Select
        '================================================================================
        ListT2.Enabled = True '使与ListT2相关控件有效
        ' When the handler finishes, the cursor is restored and the progress bar is hidden.
        Me.Cursor = Cursors.Arrow
        ProgressBar1.Visible = False
    End Sub

    ''' <summary>
    ''' Owner-draws each category entry centred in 宋体 9. Every colour is set to Black, so
    ''' defaultColor is never used.
    ''' </summary>
    Private Sub ListL11_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListL11.DrawItem
        Dim itemCount As Short = ListL11.Items.Count
        If itemCount = 0 Then Exit Sub

        Dim colors(itemCount - 1) As Object
        Dim texts(itemCount - 1) As Object
        For i As Integer = 0 To itemCount - 1
            colors(i) = Color.Black
        Next
        ' The item texts are copied afresh on each draw, so the drawing follows the current Items.
        ListL11.Items.CopyTo(texts, 0)
        Dim stringRect As New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

        Dim rectBound As Rectangle '边界矩形
        ' The first entry's text is drawn 2 pixels lower than the others.
        If e.Index = 0 Then
            rectBound = New Rectangle(e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height)
        Else '如果不是第一项
            rectBound = New Rectangle(e.Bounds.X, e.Bounds.Y + 0, e.Bounds.Width, e.Bounds.Height)
        End If
        Dim formatStyle As New StringFormat
        formatStyle.Alignment = StringAlignment.Center
        e.DrawBackground()
        Dim defaultColor As Color
        ' An Index of -1, which comes with an empty or unselected draw, gets only the background.
        If e.Index >= 0 Then
            Using itemFont As New Font("宋体", 9), itemBrush As New SolidBrush(If(colors(e.Index) Is Nothing, defaultColor, CType(colors(e.Index), Color)))
                e.Graphics.DrawString(texts(e.Index), itemFont, itemBrush, rectBound)
            End Using
        End If
        Return

    End Sub

End Class
