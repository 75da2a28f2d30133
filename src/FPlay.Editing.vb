' Handles the main player form's menu and grid events for editing the current song's lyrics,
' showing its image, managing favourites and starting a web music search. Almost everything is
' keyed on curMusic.name, which names the song folder under DirPath & "work\" that holds its .lrc,
' .gif and .jpg files. Either edit mode pauses playback and fills DataGridView2 from arrLrcHx
' (times in seconds) and arrlrcGc (lyric text), showing each time minus FShow's nuDown3 offset.
' mnuGbgcpj_Click ends editing and can save and reload the lyrics. The EnabledChanged handlers
' switch menu items back off when lyrics or the network are missing, and FWeb is reused or
' recreated for images and searches.
Imports WMPLib

Partial Public Class FPlay
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the per-character editing grid: each lyric entry takes two rows, the upper one
    ''' holding the time and the characters or words, the lower one a marker for each filled cell,
    ''' either a character from a &lt;...&gt; prefix or the value 1.
    ''' </summary>
    Private Sub mnuBjzx_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBjzx.Click

        ' The form counts as mini mode when it is less than 100 pixels taller than the player; the
        ' grid would not fit, so editing is refused.
        If Me.Height < MPlayer.Height + 100 Then
            ErrShow("迷你模式下禁用此功能！")
            Exit Sub
        End If

        MPlayer.Ctlcontrols.pause()

        ' Both edit modes and the three lists stay disabled while this grid is open; in the code
        ' shown, the two edit menus are switched on again only by mnuPjgc_EnabledChanged.
        mnuBjhx.Enabled = False
        mnuBjzx.Enabled = False

        ListL11.Enabled = False
        ListL21.Enabled = False
        ListL31.Enabled = False

        EditGcCtl(True)

        WebBrowser2.Visible = False

        FShow.Itself.Left = 0
        FShow.Itself.Top = 0


        ' The grid is laid over Panel2 and brought to the front, so it covers the normal view.
        With DataGridView2
            .Parent = Me
            .Width = Panel1.Width
            .Left = Panel2.Left
            .Top = Panel2.Top

            .ReadOnly = False
            .ScrollBars = ScrollBars.Both
            .ColumnHeadersHeight = 10
            .ColumnHeadersVisible = True
            .RowHeadersWidth = 5
            .BringToFront()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        End With

        DataGridView2.Rows.Clear()
        DataGridView2.Columns.Clear()

        DataGridView2.Columns.Add(0, "时序")

        Dim strC, strZk, strFile, strSx As String
        ' strHz serves twice: as the source of the column header letters, and as the set of
        ' lowercase Latin letters used to tell Latin text from other text.
        Dim strHz As String = "abcdefghijklmnopqrstuvwxyz"
        Dim Bs As Single
        Dim B, LC, I, II As Integer

        Dim aLrcZk() As String

        ' B is both the number of content columns and the most cells filled in a row: 15 for a
        ' song name starting with a Latin letter, otherwise 20.
        B = 15

        '并按照是否有中文确定字数个数（中文1个字符「两个英文」英文2个字符）
        If InStr(strHz, curMusic.name(0), CompareMethod.Text) > 0 Then
            ' The check above is case-insensitive, so a name starting with any Latin letter gets
            ' fewer, wider columns in a smaller font. Headers start at index 1 of strHz, so they
            ' run B to P here and B to U in the 20-column layout.
            DataGridView2.Columns(0).Width = 40
            DataGridView2.Font = New Font("Arial", 6)
            For I = 1 To 15 Step 1
                DataGridView2.Columns.Add(I, UCase(strHz.Chars(I)))
                DataGridView2.Columns(I).Width = 35
            Next
        Else
            DataGridView2.Columns(0).Width = 55
            B = 20
            DataGridView2.Font = New Font("宋体", 9)
            For I = 1 To 20 Step 1
                DataGridView2.Columns.Add(I, UCase(strHz.Chars(I)))
                DataGridView2.Columns(I).Width = 20
            Next
        End If

        ' The lyric file sits in the song's own folder; without it the grid keeps only its
        ' headers.
        strFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"

        If IO.File.Exists(strFile) Then
            GetLrc(strFile)

            Itself.mnuPjbj.Enabled = False

            strZk = Nothing

            For I = 0 To UBound(arrLrcHx) * 2 + 1 Step 2
                DataGridView2.Rows.Add()
                DataGridView2.Rows(I).Height = 18
                DataGridView2.Rows.Add()
                DataGridView2.Rows(I + 1).Height = 18

                strC = arrlrcGc(I / 2)

                ' VB string comparison treats Nothing and an empty string as equal, so both cases
                ' skip the entry after its two blank rows have been added.
                If strC = Nothing Then Continue For

                ' A leading prefix is split off. For "<12>月亮", LC is 4, strZk becomes "12" and
                ' strC "月亮". strZk is not cleared between entries, so LC decides whether it
                ' applies.
                LC = InStr(strC, ">", CompareMethod.Binary)
                If LC > 0 Then
                    strZk = Mid(strC, 2, LC - 2)
                    strC = Mid(strC, LC + 1)
                End If

                ' The time is shifted by the offset in nuDown3. For example, Bs = 125.4 gives
                ' minutes 125 \ 60 = 2 and seconds 125 Mod 60 = 5, shown as "02:05".
                Bs = arrLrcHx(I / 2) - FShow.Itself.nuDown3.Value

                '第一个参数转换为整数后，不能被转换的情况下会发生异常
                strSx = Microsoft.VisualBasic.Right("0" & CLng(Bs) \ 60 & "", 2) & ":" & Microsoft.VisualBasic.Right("0" & CLng(Bs) Mod 60 & "", 2)
                DataGridView2.Rows(I).Cells(0).Value = strSx

                ' A line ending in a lowercase Latin letter is treated as words and split on
                ' spaces, one word per cell; any other line gets one character per cell. Cells
                ' past B are dropped, so a 25-character line keeps its first 20 in the 20-column
                ' layout.
                If InStr(strHz, strC(strC.Length - 1), CompareMethod.Binary) > 0 Then

                    aLrcZk = strC.Split(" ")
                    For II = 1 To aLrcZk.Length Step 1
                        If II <= B Then DataGridView2.Rows(I).Cells(II).Value = aLrcZk(II - 1)
                    Next

                Else

                    For II = 1 To strC.Length Step 1
                        If II <= B Then DataGridView2.Rows(I).Cells(II).Value = Mid(strC, II, 1)
                    Next

                End If

                ' The marker row mirrors the filled cells up to the first empty one. With a
                ' prefix, each cell takes the prefix character at the same position while the
                ' prefix lasts; without one, each takes 1.
                For II = 1 To B Step 1
                    '如果当前行否含有数据，添加超高标识
                    If DataGridView2.Rows(I).Cells(II).Value <> Nothing Then
                        If LC > 0 Then
                            If II <= strZk.Length Then DataGridView2.Rows(I + 1).Cells(II).Value = strZk(II - 1)
                        Else
                            DataGridView2.Rows(I + 1).Cells(II).Value = 1
                        End If
                    Else
                        Exit For
                    End If
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds the line editing grid: one row per lyric entry, with its shifted time in column 0 and
    ''' the whole lyric text in column 1, plus an empty row at the end. Unlike the per-character
    ''' mode, it leaves the edit menus and lists enabled and does not reread the lyric file, so it
    ''' shows whatever arrLrcHx and arrlrcGc hold at that moment.
    ''' </summary>
    Private Sub mnuBjhx_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBjhx.Click

        If Me.Height < MPlayer.Height + 100 Then
            ErrShow("迷你模式下禁用此功能！")
            Exit Sub
        End If

        EditGcCtl(True)

        WebBrowser2.Visible = False

        DataGridView2.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCellsExceptHeader

        MPlayer.Ctlcontrols.pause()

        FShow.Itself.Left = 0
        FShow.Itself.Top = 0

        DataGridView2.Width = Panel3.Width

        DataGridView2.Rows.Clear()
        DataGridView2.Columns.Clear()

        DataGridView2.ReadOnly = False
        DataGridView2.ScrollBars = ScrollBars.Both
        DataGridView2.ColumnHeadersHeight = 10
        DataGridView2.ColumnHeadersVisible = True
        DataGridView2.RowHeadersWidth = 5

        DataGridView2.Columns.Add(0, "时序")
        DataGridView2.Columns(0).Width = 75

        DataGridView2.Columns.Add(1, "歌词")
        ' The lyric column takes all of the grid width, which comes from Panel3, except the 75
        ' pixels of the time column.
        DataGridView2.Columns(1).Width = DataGridView2.Width - 75

        Dim strC As String
        Dim Bs As Single
        Dim I As Integer
        Dim J As Int16

        ' J counts rows in step with I, so row J always belongs to entry I.
        For I = 0 To UBound(arrLrcHx)
            DataGridView2.Rows.Add()
            Bs = arrLrcHx(I) - FShow.Itself.nuDown3.Value
            '第一个参数转换为整数后，不能被转换的情况下会发生异常
            strC = Microsoft.VisualBasic.Right("0" & CLng(Bs) \ 60 & "", 2) & ":" & Microsoft.VisualBasic.Right("0" & CLng(Bs) Mod 60 & "", 2)
            DataGridView2.Rows(J).Cells(0).Value = strC

            DataGridView2.Rows(J).Cells(1).Value = arrlrcGc(I)
            DataGridView2.Rows(J).Height = 18
            J += 1
        Next

        DataGridView2.Rows.Add()

        Itself.mnuPjbj.Enabled = False

    End Sub

    ''' <summary>
    ''' Ends either edit mode. When mnuSczq is checked, FShow's TopMost is dropped first so the save
    ''' prompt is not hidden behind it, and it is restored at the end.
    ''' </summary>
    Private Sub mnuGbgcpj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGbgcpj.Click

        If mnuSczq.Checked Then FShow.Itself.TopMost = False

        Dim answer As MsgBoxResult = MsgBox("是否保存编辑过的歌词？", MsgBoxStyle.YesNo, "提示")

        If answer = MsgBoxResult.Yes Then
            Dim strLrc As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
            ' After saving, the file is read back with GetLrc so the lyric arrays match what was
            ' written.
            SavePjGc(strLrc)
            GetLrc(strLrc)
            ErrShow("编辑的歌词保存成功！")
        End If

        EditGcCtl(False)

        WebBrowser2.Visible = True

        Me.Height = SH - 30

        If Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True

        Itself.mnuPjbj.Enabled = True

    End Sub

    Private Sub DataGridView2_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView2.CellContentClick

    End Sub


    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim intP As Boolean = UrlIsExist(MYNET & "yp/" & "s万水千山总是情.gif")
    End Sub

    ''' <summary>
    ''' The menu text doubles as a two-state flag, "zk" or "sl"; each click flips it and calls
    ''' WindowControl with the new state, and any other text changes nothing. Enabling mnuPjgc
    ''' raises mnuPjgc_EnabledChanged, which turns it off again when no lyrics are loaded.
    ''' </summary>
    Private Sub mnuLbkg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLbkg.Click

        If mnuLbkg.Text = "zk" Then
            mnuLbkg.Text = "sl"
            WindowControl(True)
            If curMusic.name <> Nothing Then
                mnuPjgc.Enabled = True
                mnuPjbj.Enabled = True
            End If
        ElseIf mnuLbkg.Text = "sl" Then
            mnuLbkg.Text = "zk"
            WindowControl(False)
            mnuPjgc.Enabled = False
            mnuPjbj.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' ypcd picks the image source read by mnuCkyp_Click: local or network, GIF or JPG. Any other
    ''' value leaves that menu without an image to show.
    ''' </summary>
    Public Shared ypcd As String
    ''' <summary>
    ''' bdyyss is set to True by mnuBdSeek_Click before it opens a search page.
    ''' </summary>
    Public Shared bdyyss As Boolean

    ''' <summary>
    ''' When FWeb has been closed, a click only recreates and shows it; the image is loaded on the
    ''' next click.
    ''' </summary>
    Private Sub mnuCkyp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCkyp.Click

        If FWeb.IsDisposed Then
            FWeb = New FWebYp
            FWeb.Show()
            Exit Sub
        End If

        Dim strYp As String = Nothing

        Select Case ypcd
            Case "本地G"
                strYp = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".gif"
            Case "本地J"
                strYp = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".jpg"
            Case "网络G"
                strYp = MYNET & "yp/" & curMusic.name & ".gif"
            Case "网络J"
                strYp = MYNET & "yp/" & curMusic.name & ".jpg"
        End Select

        Dim strUrlZk As String = Nothing
        Dim strBg, strYpTp As String
        Dim BgTuM As Bitmap
        Dim g As Graphics
        Dim BgTu, bmpF As Bitmap
        Dim I As Integer

        If strYp <> Nothing Then
            ' For a network choice a local copy wins: the song folder's JPG first, then its GIF.
            ' The URL is kept only when neither file exists.
            If Mid(ypcd, 1, 2) = "网络" Then

                strUrlZk = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".jpg"
                If Not IO.File.Exists(strUrlZk) Then
                    strUrlZk = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".gif"
                    If IO.File.Exists(strUrlZk) Then
                        strYp = strUrlZk
                    End If
                Else
                    strYp = strUrlZk
                End If

            End If

            ' Only a local GIF is composited; JPGs and URLs are shown as they are.
            If InStr(strYp, "work\", CompareMethod.Binary) > 0 Then
                If InStr(strYp, ".gif", CompareMethod.Binary) > 0 Then

                    '添加背景底色
                    Using BgTuSrc As Bitmap = ModFunction.GetImgForArray(strYp)
                        ' The GIF goes through DrawTransImage2 with 200, and the result is painted
                        ' over a background stretched to the same size.
                        BgTu = DrawTransImage2(BgTuSrc, 200)
                    End Using

                    BgTuM = New Bitmap(BgTu.Width, BgTu.Height)

                    g = Graphics.FromImage(BgTuM)

                    '添加图片
                    Dim strBgDir As String = DirPath & "work\" & curMusic.name & "\"
                    strBg = strBgDir
                    ' The background is the first of 0.jpg to 5.jpg found in the song folder. When
                    ' none exists, strBg ends as the 5.jpg path, fails the next check, and then
                    ' picture\背景1.jpg and the built-in resource are tried in turn.
                    For I = 0 To 5
                        strBg = strBgDir & I.ToString & ".jpg"
                        If IO.File.Exists(strBg) Then
                            Exit For
                        End If
                    Next

                    If Not IO.File.Exists(strBg) Then
                        strBg = DirPath & "picture\" & "背景1.jpg"
                    End If
                    If Not IO.File.Exists(strBg) Then
                        bmpF = My.Resources.光影舞台
                    Else
                        bmpF = GetImgForArray(strBg)
                    End If

                    g.DrawImage(bmpF, 0, 0, BgTu.Width, BgTu.Height)

                    g.DrawImageUnscaled(BgTu, 0, 0)

                    '保存临时图片
                    strYpTp = DirPath & "picture\tempImg\yp.jpg"
                    ' Only a successful save switches strYp to the temporary file; on failure the
                    ' browser gets the original GIF path.
                    Try
                        BgTuM.Save((DirPath & "picture\tempImg\yp.jpg").Replace("\", IO.Path.DirectorySeparatorChar))
                        g.Dispose()
                        g = Nothing

                        BgTuM.Dispose() : BgTuM = Nothing
                        strYp = strYpTp

                    Catch ex As Exception
                        g.Dispose() : BgTuM.Dispose()
                    End Try
                    BgTu.Dispose() : bmpF.Dispose()
                End If
            End If

            FWeb.WebBrowser1.Navigate(strYp)
            FWeb.Text = curMusic.name
            FWeb.Show()
        End If
    End Sub

    ''' <summary>
    ''' Marks the state as playing and starts FShow's BackgroundWorker2. The IsBusy check avoids a
    ''' second start, since RunWorkerAsync throws while a run is in progress, and any other
    ''' exception is ignored.
    ''' </summary>
    Private Sub mnuIeyp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuIeyp.Click

        If playState <> WMPPlayState.wmppsPlaying Then playState = WMPPlayState.wmppsPlaying

        Try
            If Not FShow.Itself.BackgroundWorker2.IsBusy Then
                FShow.Itself.BackgroundWorker2.RunWorkerAsync() '开始执行异步操作
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' On a right click, the favourite menu items follow the list selected in ListL21. The
    ''' favourites list allows removing, the local and played lists allow adding, and any other list
    ''' allows adding only when a .zlp file for the current song exists in work.
    ''' </summary>
    Private Sub DataGridView1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim strName As String = ListL21.Items(ListL21.SelectedIndex)
            Select Case strName
                Case "音乐收藏"
                    cmuYcyy.Enabled = True
                    cmuScyy.Enabled = False
                Case "本机音乐", "已听音乐"
                    cmuScyy.Enabled = True
                    cmuYcyy.Enabled = False
                Case Else
                    Dim strMusic As String = DirPath & "work\" & curMusic.name & ".zlp"

                    If IO.File.Exists(strMusic) Then
                        cmuScyy.Enabled = True
                        cmuYcyy.Enabled = False
                    Else
                        cmuScyy.Enabled = False
                        cmuYcyy.Enabled = False
                    End If
            End Select
        End If

    End Sub

    Private Sub cmuScyy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmuScyy.Click

        ' The index into arrCurMusic comes from the clicked cell: row 3, column 1 gives 3 * 2 + 0
        ' = 6, and row 3, column 3 gives 6 + 1 = 7.
        Dim intP As Integer = DataGridView1.CurrentCell.RowIndex * 2 + (DataGridView1.CurrentCell.ColumnIndex - 1) / 2

        Dim strMu As String = arrCurMusic(intP)

        If IO.File.Exists(strMu) Then

            ' The favourite is named after the selected file. An existing favourite is never
            ' overwritten.
            Dim strMusicYc As String = DirPath & "favorite\" & New oFile(strMu).FileName & ".zlp"

            Try
                ' File.Copy without overwrite throws on an existing target, so this check gives
                ' that case its own message; any other copy failure lands in the Catch.
                If IO.File.Exists(strMusicYc) Then
                    ErrShow("所选音乐已收藏！")
                    Exit Sub
                Else
                    IO.File.Copy(strMu, strMusicYc)
                    ErrShow("所选音乐收藏成功！")
                End If
            Catch ex As Exception
                ErrShow("所选音乐收藏失败！")
            End Try

        Else

            ErrShow("所选音乐收藏失败！")

        End If

    End Sub

    ''' <summary>
    ''' Removes the favourite named after the current song, not after the clicked cell. GetScjWj
    ''' runs only after the delete succeeds.
    ''' </summary>
    Private Sub cmuYcyy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmuYcyy.Click

        Dim strMusicYc As String = DirPath & "favorite\" & curMusic.name & ".zlp"
        If IO.File.Exists(strMusicYc) Then
            Try
                IO.File.Delete(strMusicYc)
                GetScjWj()
                ErrShow("音乐[" & curMusic.name & "]清除成功！")
            Catch ex As Exception
                ErrShow("音乐[" & curMusic.name & "]清除失败！")
            End Try
        Else
            ErrShow("音乐[" & curMusic.name & "]文件不存在！")
        End If

    End Sub

    ''' <summary>
    ''' Opens a web music search for the current song in FWeb, and only when BaiduYyID is set.
    ''' </summary>
    Private Sub mnuBdSeek_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBdSeek.Click

        If curMusic.name <> Nothing Then

            If BaiduYyID = Nothing Then
                ErrShow("当前网络不通！")
                Exit Sub

            End If

            Dim strUrl As String

            ' The name is URL-encoded from its GB2312 bytes. When GetWordType is true, the whole
            ' result is uppercased, which turns the hex digits in the %xx escapes and any Latin
            ' letters into capitals.
            Dim strYp As String = System.Web.HttpUtility.UrlEncode(curMusic.name, _
  System.Text.Encoding.GetEncoding("GB2312"))

            If GetWordType(curMusic.name) Then
                strYp = UCase(strYp)
            End If

            strUrl = BaiduYyID & strYp & "&lm=0&pn=1"

            bdyyss = True

            ' A closed FWeb is recreated and shown before it navigates; an open one navigates
            ' first and is then shown.
            If FWeb.IsDisposed Then
                FWeb = New FWebYp
                FWeb.Show()
                FWeb.Text = "百度音乐搜索"
                FWeb.WebBrowser1.Navigate(strUrl)
            Else
                FWeb.Text = "百度音乐搜索"
                FWeb.WebBrowser1.Navigate(strUrl)
                FWeb.Show()
            End If

        Else
            ErrShow("当前还没有音乐！")
        End If

    End Sub

    ''' <summary>
    ''' Whenever the enabled state changes while netLinkPing is False, the item is forced off. That
    ''' change re-enters this handler, which sets False again without raising a further event.
    ''' </summary>
    Private Sub mnuSeekGc_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSeekGc.EnabledChanged
        '设置右键菜单可用状态改变时的处理
        If netLinkPing = False Then
            mnuSeekGc.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' mnuPjgc may stay on only while lyrics are loaded, that is, while arrlrcGc is not Nothing.
    ''' Turning it on enables both edit modes and disables mnuGbgcpj. Switching it back off
    ''' re-enters this handler, which ignores the disabled state.
    ''' </summary>
    Private Sub mnuPjgc_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPjgc.EnabledChanged

        If mnuPjgc.Enabled Then
            If arrlrcGc Is Nothing Then
                mnuPjgc.Enabled = False
                Exit Sub
            Else
                mnuBjhx.Enabled = True
                mnuBjzx.Enabled = True
                mnuGbgcpj.Enabled = False
            End If
        End If

    End Sub

End Class
