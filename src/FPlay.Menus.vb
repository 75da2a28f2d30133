' Menu click handlers of the FPlay form that act on the current song, the player, the program
' settings and a few file tools. Per-song files are found under DirPath & "work\" & curMusic.name,
' and option toggles are stored in data\config.xml through ModifyXml and then applied at once to
' FShow or to shared fields. Before any modal box, most handlers drop FShow.Itself.TopMost while
' mnuSczq is checked and raise it again afterwards, so the box can appear in front of FShow.
' Several handlers first check netLinkPing, mnuDmtms.Checked or curMusic.name and stop with an
' ErrShow message when a check fails. mnuPjbj_Click fills the thumbnail grid together with the
' form-level downSltUrl array, and mnuGbbjpj_Click tears that grid down again.
Imports System.Collections.ObjectModel
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports System.Threading
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Timers

Imports System.Data
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Security.AccessControl


Partial Public Class FPlay
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds one path per grid thumbnail, filled by mnuPjbj_Click. Index 0 is the a.gif path, or
    ''' Nothing when that file is absent, and indexes 1..n are the jpg paths, so the array has
    ''' files.Count + 1 slots.
    ''' </summary>
    Dim downSltUrl() As String

    ''' <summary>
    ''' Reads the current wallpaper file path from the registry, overwrites that file with the
    ''' current song image saved as BMP, and then tells Windows to reload it. A failure in either
    ''' Try block clears blnset, and one message box then reports the failure.
    ''' </summary>
    Private Sub mnuBjZm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBjZm.Click
        Dim blnset As Boolean
        Dim regedit As RegistryKey
        Dim wallpath As String = Nothing
        Dim e1 As Exception

        blnset = True
        Try
            regedit = Registry.CurrentUser
            ' The key is opened writable. GetValue returns its second argument when the Wallpaper
            ' value is missing, so wallpath is never Nothing once the key has opened.
            regedit = regedit.OpenSubKey("Control Panel\Desktop\", True)
            If regedit IsNot Nothing Then wallpath = CStr(regedit.GetValue("Wallpaper", "nothing"))
            regedit.Close()
        Catch ex As Exception
            e1 = ex
            blnset = False
        End Try

        Try
            ' The image index is one less than musicImgJs; for example, musicImgJs = 3 with song
            ' "abc" gives DirPath & "work\abc\2.jpg".
            Dim wallpic As String =
                DirPath & "work\" & curMusic.name & "\" & (musicImgJs - 1).ToString & ".jpg"
            If File.Exists(wallpic) Then
                ' The Using block disposes the bitmap straight after the save, which releases the
                ' lock GDI+ holds on the source jpg.
                Using bm As New Bitmap(wallpic.Replace("\", "/"))
                    bm.Save(wallpath, System.Drawing.Imaging.ImageFormat.Bmp)
                    ' In the last argument, 3 is SPIF_UPDATEINIFILE | SPIF_SENDCHANGE: the setting
                    ' is written to the user profile and broadcast to running windows.
                    SystemParametersInfo(SPI_SETDESKWALLPAPER, 0, wallpath, 3)
                End Using
            Else
                blnset = False
            End If
        Catch ex As Exception
            e1 = ex
            blnset = False
        End Try

        ' TopMost is lowered only around the message box and then restored, so FShow cannot cover
        ' the box.
        If Not blnset Then
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
            MsgBox("设置桌面背景失败,请稍后另选图片！", MsgBoxStyle.Information, "提示")
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
        End If
    End Sub

    ''' <summary>
    ''' Disposes FShow's second background worker and waits 80 ms before End. End stops the process
    ''' at once, so FormClosing and FormClosed handlers do not run.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Try
            FShow.Itself.BackgroundWorker2.Dispose()
            System.Threading.Thread.Sleep(80)
        Catch ex As Exception
            Dim ex1 As Exception = ex
        End Try
        End
    End Sub

    ''' <summary>
    ''' The checks run in order (network, multimedia mode, a song has been played) and each one
    ''' exits with its own message. Playback is paused before the search window opens.
    ''' </summary>
    Private Sub mnuSeekGc_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSeekGc.Click
        If Not netLinkPing Then ErrShow("网络不通无法搜索！") : Exit Sub
        If Not mnuDmtms.Checked Then ErrShow("必须在多媒体模式下使用！") : Exit Sub
        If curMusic.name = Nothing Then ErrShow("当前还没有播放过音乐！") : Exit Sub
        ' A closed non-modal form is disposed and cannot be shown again, so a new ImgBrows is
        ' created in that case.
        If FImg.IsDisposed Then FImg = New ImgBrows()
        MPlayer.Ctlcontrols.pause()

        FImg.Text = "搜索网络歌词"
        FImg.Show()
    End Sub

    Private Sub mnuSxgc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSxgc.Click
        Dim path As String
        ' The lyric file is named after the song inside the song's own work folder; for example,
        ' "abc" gives DirPath & "work\abc\abc.lrc".
        path = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
        If File.Exists(path) Then
            GetLrc(path)
        Else
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
            MsgBox("找不到歌词文件，请确认保存的文件名或位置是否正确！", MsgBoxStyle.Information, "提示")
        End If
        ' This runs on both branches; when the file was found TopMost was never lowered, so this
        ' line only sets it again.
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
    End Sub

    Private Sub mnuSaveGc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim path As String
        ' Saving goes ahead only while netLinkPing is true; otherwise the method exits with the
        ' message that local lyrics need no saving.
        If Not netLinkPing Then ErrShow("本地歌词无须保存！") : Exit Sub
        path = DirPath & "saveLrc\" & curMusic.name & ".lrc"
        If File.Exists(path) Then
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
            Dim a As Integer = MsgBox("文件已存在，是否替换？", MsgBoxStyle.YesNo, "友情提示")
            ' Declining the overwrite jumps to lb1, which skips the write but still restores
            ' TopMost.
            If a <> MsgBoxResult.Yes Then GoTo lb1
        End If

        Dim dirGc As String
        ' Append is False, so an existing file is truncated. Encoding.Default is the system ANSI
        ' code page. If arrlrcGc is Nothing, the file is left empty and no success message is
        ' shown.
        Using objWrite As New StreamWriter(path, False, System.Text.Encoding.Default)
            If arrlrcGc IsNot Nothing Then
                For i As Integer = 0 To UBound(arrlrcGc)
                    ' Each line joins the time tag and the text at the same index; for example,
                    ' "00:12.50" and "hello" give "[00:12.50]hello". arrLrcHx therefore needs at
                    ' least as many entries as arrlrcGc.
                    dirGc = "[" & arrLrcHx(i) & "]" & arrlrcGc(i)
                    objWrite.WriteLine(dirGc)
                Next
                objWrite.Close()
                ErrShow("LRC歌词保存成功！")
            End If
        End Using
lb1:    If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
    End Sub

    Private Sub mnuPjgc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPjgc.Click

    End Sub

    ''' <summary>
    ''' Asks whether to keep the edited lyrics. SavePjGc writes them only when the song's .lrc file
    ''' already exists, and GetLrc then reloads it so the display matches the file. The method
    ''' leaves edit mode whatever the answer.
    ''' </summary>
    Private Sub mnuBcgc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If mnuSczq.Checked Then FShow.Itself.TopMost = False
        Dim a As MsgBoxResult = MsgBox("是否保存编辑过的歌词？", MsgBoxStyle.YesNo, "提示")
        If a = MsgBoxResult.Yes Then
            Dim path As String
            path = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
            If File.Exists(path) Then
                SavePjGc(path)
                GetLrc(path)
                ErrShow("编辑的歌词保存成功！")
            End If
        End If

        EditGcCtl(False)
        WebBrowser2.Visible = True
        ' The form height is restored relative to SH once the editing controls are hidden again.
        Me.Height = SH - 30
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
    End Sub

    Private Sub 双声道ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSsd.Click
        ' The Windows Media Player balance ranges from -100 (left only) to 100 (right only). Zero
        ' plays both channels equally.
        MPlayer.settings.balance = 0
        ' The three channel items act as one choice: the chosen item is painted DeepSkyBlue and
        ' the other two WhiteSmoke.
        mnuSsd.BackColor = Color.DeepSkyBlue
        mnuZsd.BackColor = Color.WhiteSmoke
        mnuYsd.BackColor = Color.WhiteSmoke
    End Sub

    Private Sub 左声道ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZsd.Click
        MPlayer.settings.balance = -100
        mnuSsd.BackColor = Color.WhiteSmoke
        mnuZsd.BackColor = Color.DeepSkyBlue
        mnuYsd.BackColor = Color.WhiteSmoke
    End Sub

    Private Sub 右声道ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuYsd.Click
        MPlayer.settings.balance = 100
        mnuSsd.BackColor = Color.WhiteSmoke
        mnuZsd.BackColor = Color.WhiteSmoke
        mnuYsd.BackColor = Color.DeepSkyBlue
    End Sub

    ''' <summary>
    ''' The item's Checked state at the moment of the click is stored as "True" or "False" in the
    ''' title attribute of the 视窗置前 node. It is applied to FShow even when the XML write fails.
    ''' </summary>
    Private Sub 视置前ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSczq.Click
        Dim title As Boolean = mnuSczq.Checked
        Dim e1 As Boolean = ModifyXml(DirPath & "data\config.xml", "视窗置前", "title", CStr(title))
        If e1 Then
            ErrShow("视窗置前设置成功！")
        Else
            ErrShow("视窗置前设置失败！")
        End If
        If title Then
            FShow.Itself.TopMost = True
        Else
            FShow.Itself.TopMost = False
        End If
    End Sub

    Private Sub mnuBjsd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBjsd.Click
        Dim title As Boolean = mnuBjsd.Checked
        Dim e1 As Boolean = ModifyXml(DirPath & "data\config.xml", "背景速度", "title", CStr(title))
        If e1 Then
            ErrShow("背景速度设置成功！")
        Else
            ErrShow("背景速度设置失败！")
        End If
        If title Then
            ' The checked state doubles both bcX and bcY to 2; unchecked sets them to 1.
            FShow.bcX = 2 : FShow.bcY = 2
        Else
            FShow.bcX = 1 : FShow.bcY = 1
        End If


    End Sub

  
    Private Sub mnuJdtp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuJdtp.Click
        Dim title As Boolean = mnuJdtp.Checked
        Dim e1 As Boolean = ModifyXml(DirPath & "data\config.xml", "较大图片", "title", CStr(title))
        If e1 Then
            ErrShow("较大图片设置成功！")
        Else
            ErrShow("较大图片设置失败！")
        End If
        If title Then
            ' Sets the shared ImgMaxSize limit to 300 when checked and 200 when not.
            ImgMaxSize = 300
        Else
            ImgMaxSize = 200
        End If
    End Sub

 
    ''' <summary>
    ''' The stored flag must read TRUE or FALSE in any letter case; anything else is reported as a
    ''' corrupted config.xml. TRUE means already registered, and the menu item is then disabled. The
    ''' cursor is reset to the arrow before every exit.
    ''' </summary>
    Private Sub mnuMfzc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZchy.Click
        Me.Cursor = DhGb
        Dim value As String
        value = ReadXml(DirPath & "data\config.xml", "注册会员", "title")
        If Not (UCase(value) = "TRUE" OrElse UCase(value) = "FALSE") Then
            If mnuSczq.Checked Then FShow.Itself.TopMost = False
            MsgBox("配置文件 config.xml 数据损坏，请重新安装！", MsgBoxStyle.Information, "提示")
            If mnuSczq.Checked Then FShow.Itself.TopMost = True
            Me.Cursor = Cursors.Arrow
            Exit Sub
        Else
            If UCase(value) = "TRUE" Then
                If mnuSczq.Checked Then FShow.Itself.TopMost = False
                MsgBox("你已注册！", MsgBoxStyle.Information, "提示")
                If mnuSczq.Checked Then FShow.Itself.TopMost = True
                Me.Cursor = Cursors.Arrow
                mnuZchy.Enabled = False : Exit Sub
            End If
        End If

        ' The machine id is computed once and cached in jqm. It names the per-machine text file
        ' looked up on the server.
        If jqm = Nothing Then jqm = GetMachineId()
        Dim FileFrom As String = MYNET & "user/" & jqm & ".txt"
        Dim arrRead() As String = Nothing
        If mnuSczq.Checked Then FShow.Itself.TopMost = False
        Try
            Dim blnRead As Boolean
            ' A successful read means a file for this machine already exists, so the user is told
            ' the information was submitted before. Read errors are swallowed and treated as not
            ' submitted.
            blnRead = NetFileReadToArray(FileFrom, arrRead)
            If blnRead Then
                MsgBox("你已经提交过信息，不必重复！", MsgBoxStyle.Information, "提示")
                If mnuSczq.Checked Then FShow.Itself.TopMost = True
                mnuZchy.Enabled = False
                Me.Cursor = Cursors.Arrow
                Exit Sub
            End If
        Catch ex As Exception

        End Try

        Application.DoEvents()
        Me.Cursor = Cursors.Arrow
        ' TopMost stays lowered while the registration window is open; this method does not
        ' restore it.
        If mnuSczq.Checked Then FShow.Itself.TopMost = False
        Dim FYp As Form = New FWebYp()
        FYp.Text = "注册会员"
        FYp.Show()

    End Sub

    Private Sub DataGridView2_CellMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView2.CellMouseMove

    End Sub

    Private Sub 取哈希代码ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 取哈希代码ToolStripMenuItem.Click
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
        Dim ofd As New OpenFileDialog
        ofd.FileName = ""
        ofd.Title = "选择文件"
        ofd.InitialDirectory = "c:\"

        ' Cancelling the dialog leaves FileName as an empty string, which takes the first branch
        ' and restores TopMost.
        ofd.ShowDialog()
        Dim FileName As String = ofd.FileName
        If FileName = "" Then
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
            Exit Sub
        ElseIf FileName = Nothing Then
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
            Exit Sub
        Else
            ' The hash is shown in a message box and also copied to the clipboard.
            Dim hash As String = GetFileHashCode(FileName)
            MsgBox("文件 " & FileName & "的哈希代码值为：" & hash, MsgBoxStyle.Information, "友情提示")
            My.Computer.Clipboard.SetText(hash)
        End If
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True


    End Sub

    Private Sub Button1_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim FileFrom As String = MYNET & "AutoMv\user\5390725311.txt"
        Dim arrRead() As String = Nothing
        Dim blnRead As Boolean
        blnRead = NetFileReadToArray(FileFrom, arrRead)

    End Sub

    Private Sub mnuWjys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWjys.Click

    End Sub

    Private Sub mnuUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' When the updater program exists, playback stops, FShow closes and the updater starts
        ' hidden. End then stops this process immediately after the launch.
        Dim FileFrom As String = DirPath & "AutoMvGx.exe"
        If File.Exists(FileFrom) Then
            MPlayer.Ctlcontrols.stop()
            FShow.Itself.Close()
            MsgBox("为了更新数据，程序将暂时退出！", MsgBoxStyle.Information, "友情提示")
            Dim proc As New System.Diagnostics.Process()

            proc.StartInfo.FileName = FileFrom
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            proc.StartInfo.CreateNoWindow = True
            proc.Start()
            End
        Else
            ErrShow("文件- AutoMvGx.exe 丢失，不能更新！")
        End If

    End Sub

    Private Sub mnuZpbj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZpbj.Click

        ' The photo list is rebuilt from scratch on every click, and unchecking the item leaves it
        ' empty.
        If collZpName.Count > 0 Then collZpName.Clear()

        If mnuZpbj.Checked = False Then collZpName.Clear() : Exit Sub
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
        Dim folderDlg As New FolderBrowserDialog
        Dim fileFolderName As String
        ' Cancelling the folder dialog unchecks the item again, so the menu state matches the
        ' empty list.
        If folderDlg.ShowDialog() <> DialogResult.OK Then
            mnuZpbj.Checked = False
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
            Exit Sub
        End If
        fileFolderName = folderDlg.SelectedPath & "\"
        Dim fileFolders As New DirectoryInfo(fileFolderName)
        Dim files() As System.IO.FileInfo = fileFolders.GetFiles()
        If files.Length = 0 Then
            ErrShow("所选目录中无照片！")
            mnuZpbj.Checked = False
            Exit Sub
        Else
            Dim al As New ArrayList()

            For Each f As FileInfo In files
                Dim s As String = f.FullName
                ' The last three characters are uppercased and looked up in the extension list;
                ' for example, "a.jpg" gives "JPG" and is kept, while "a.jpeg" gives "PEG" and is
                ' skipped.
                Dim a As String = UCase(Microsoft.VisualBasic.Right(s, 3))
                If InStr("BMP,JPG,GIF,PNG", a) > 0 Then
                    collZpName.Add(s)
                End If
            Next f

            ' Folders with fewer than 10 matching images are rejected, and both the list and the
            ' check mark are reset.
            If collZpName.Count < 10 Then
                ErrShow("所选目录中照片过少！")
                mnuZpbj.Checked = False
                collZpName.Clear()
            End If
        End If
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
    End Sub

    ''' <summary>
    ''' Builds a grid of 100x80 thumbnails from the song's a.gif and top-level jpg files and opens
    ''' the image browser for choosing replacements. mnuGbbjpj_Click undoes the grid.
    ''' </summary>
    Private Sub mnuPjbj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPjbj.Click
        If Not mnuDmtms.Checked Then ErrShow("必须在多媒体模式下使用！") : Exit Sub
        If curMusic.name = Nothing Then ErrShow("当前还没有播放过音乐！") : Exit Sub

        FShow.Itself.AFlash.Visible = False
        MPlayer.Ctlcontrols.stop()
        FShow.Itself.Left = 0 : FShow.Itself.Top = 0
        blnBackSeekImg = False
        MPlayer.Ctlcontrols.stop()
        mnuPjgc.Enabled = False
        mnuGbbjpj.Enabled = True

        Dim b As Image.GetThumbnailImageAbort = Nothing
        Dim myDir As String = DirPath & "work\" & curMusic.name
        Dim files As ReadOnlyCollection(Of String) =
            My.Computer.FileSystem.GetFiles(myDir, FileIO.SearchOption.SearchTopLevelOnly, "*.jpg")
        ' A VB array bound is the upper index, so files.Count jpgs give files.Count + 1 slots; for
        ' example, 3 jpgs give imgs(0..3).
        Dim imgs(files.Count) As System.Drawing.Bitmap

        ReDim downSltUrl(files.Count)
        Dim u As String
        Dim img As System.Drawing.Bitmap
        u = myDir & "\a.gif"

        If File.Exists(u) Then
            img = ModImgSet.MakeThumbnail(u, 100, 80)
        Else
            ' When a.gif is missing, slot 0 gets a blank white tile, and u is set to Nothing so
            ' its path entry is empty.
            img = New Bitmap(100, 80)
            Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(img)
            g.FillRectangle(Brushes.White, New Rectangle(0, 0, 100, 80))
            g.Dispose() : u = Nothing
        End If
        imgs(0) = img : downSltUrl(0) = u

        ' The grid index j is shifted by one from the file index because slot 0 is taken by a.gif;
        ' for example, files(0) goes into imgs(1).
        For j As Integer = 1 To files.Count
            ' A file removed between the listing and this check gets a white placeholder instead
            ' of throwing.
            If File.Exists(files(j - 1)) Then
                img = ModImgSet.MakeThumbnail(files(j - 1), 100, 80)
            Else
                img = New Bitmap(100, 80)
                Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(img)
                g.FillRectangle(Brushes.White, New Rectangle(0, 0, 100, 80))
                g.Dispose()
            End If

            imgs(j) = img : downSltUrl(j) = files(j - 1)
        Next
       
        ImgWritToGrid(imgs, downSltUrl)
        ErrShow("须先选中表格图片再浏览并替换！")
        mnuPjbj.Enabled = False
        If FImg.IsDisposed Then FImg = New ImgBrows()
        FImg.Text = "本机图片选择"
        FImg.Show()
        ProgressBar1.Visible = False
    End Sub

    ''' <summary>
    ''' Reverses mnuPjbj_Click: it empties and hides the thumbnail grid, shows DataGridView1 again,
    ''' clears SeekRun, closes the image browser and re-enables the three lists.
    ''' </summary>
    Private Sub mnuGbbjpj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGbbjpj.Click
        DataGridView2.Columns.Clear()
        DataGridView2.Rows.Clear()
        DataGridView2.Visible = False
        SeekRun = False
        DataGridView1.Visible = True
        mnuGbbjpj.Enabled = False
        FImg.Close()
        ListL11.Enabled = True
        ListL21.Enabled = True
        ListL31.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The button text decides the mode. "搜索" starts a site search and switches the button to its
    ''' stop state; any other text aborts and returns the button to the search state, disabled.
    ''' </summary>
    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        If mnuCancel.Text = "搜索" Then
            If Not netLinkPing Then Exit Sub
            Me.Cursor = DhGb
            mnuCancel.Text = "中止" : mnuCancel.ToolTipText = "中止" : mnuCancel.Image = My.Resources._stop
            Dim fileLink As String
            Dim blnLink As Boolean

            ' The song is looked up on the server by name as a .wma file; for example, "abc" gives
            ' MYNET & "music/abc.wma".
            fileLink = MYNET & "music/" & curMusic.name & ".wma"
            blnLink = UrlIsExist(fileLink)

            If blnLink Then
                curMusic.link = fileLink
                ListT1.Items.Clear()
                blnPlayStart = False
                ' On a hit, the URL is handed to the player with blnPlayStart cleared, and the
                ' button stays in its stop state.
                MPlayer.URL = curMusic.link
            Else
                ErrShow("音乐不存在或网络超时！")
                mnuCancel.Text = "搜索" : mnuCancel.ToolTipText = "本站搜索"
                mnuCancel.Image = My.Resources.seekBz
            End If
        Else
            With mnuCancel
                .Text = "搜索" : .ToolTipText = "本站搜索"
                .Image = My.Resources.seekBz
            End With
            mnuCancel.Enabled = False
            MPlayer.Refresh()
            SeekRun = False
            ProgressBar1.Visible = False
            FImg.Cursor = Cursors.Arrow
        End If
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub 关联文件ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 关联文件ToolStripMenuItem.Click
        Dim exefile, myico As String
        exefile = DirPath & "AutoMV.exe"
        myico = DirPath & "picture\zlp_file.ico"
        ' Registers the "zlp" extension to open with AutoMV.exe in DirPath, using the icon from
        ' the picture folder.
        regMyExeFile(exefile, myico, "zlp", True)
    End Sub

    Private Sub 图片质量有损压缩ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 图片质量有损压缩ToolStripMenuItem.Click
        Dim openFileDialog = New OpenFileDialog()
        openFileDialog.FileName = ""
        openFileDialog.Title = "选择图片文件"
        openFileDialog.Filter = "(*.jpg)|*.jpg|(*.gif)|*.gif|(*.png)|*.png|(*.bmp)|*.bmp"
        openFileDialog.InitialDirectory = "c:\"
        openFileDialog.ShowDialog()
        Dim filespec As String = openFileDialog.FileName
        ' Cancelling the dialog leaves FileName empty, which compares equal to Nothing in VB, so
        ' the method exits.
        If filespec = Nothing Then Exit Sub
        Dim filename = openFileDialog.SafeFileName
        ' Keeps the folder part including its trailing backslash; for example, "C:\p\a.png" gives
        ' "C:\p\".
        Dim pathfile As String = Microsoft.VisualBasic.Mid(filespec, 1, InStrRev(filespec, "\"))
        Dim codec As System.Drawing.Imaging.ImageCodecInfo
        Dim jpegCodec As System.Drawing.Imaging.ImageCodecInfo
        Dim ImageArr() As System.Drawing.Imaging.ImageCodecInfo
        ImageArr = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        jpegCodec = Nothing

        Dim bt As Bitmap = New Bitmap(filespec)
        Dim params As System.Drawing.Imaging.EncoderParameters
        params = New System.Drawing.Imaging.EncoderParameters

        ' The JPEG encoder is chosen by MIME type from the installed GDI+ encoders.
        For Each codec In ImageArr
            If codec.MimeType = "image/jpeg" Then
                jpegCodec = codec
                Exit For
            End If
        Next

        ' A new EncoderParameters holds one slot, so this quality setting is its only parameter.
        ' JPEG quality runs from 0 to 100, and 65 is a lossy setting.
        params.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality,
                                                               65L)
        ' The result is written beside the source: "C:\p\a.png" gives "C:\p\压缩后a.jpg".
        Dim str As String = pathfile & "压缩后" & IO.Path.ChangeExtension(filename, ".jpg")
        bt.Save(str, jpegCodec, params)
        bt.Dispose()
        MsgBox("ok")
    End Sub

    
End Class
