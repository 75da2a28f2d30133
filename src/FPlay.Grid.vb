' Handles the player window's browser, grid and list events. When WebBrowser1 finishes loading,
' its page is turned into one of three things: a download started on a background thread, a single
' link played in MPlayer, or a list of lines. Those lines go into arrAllMusic and arrCurMusic, and
' WriteToGrid shows them in DataGridView1. That grid holds two entries per row, each a checkbox
' column followed by a text column, so a cell maps to array index row*2 + column\2, and
' selMusicList records checked entries keyed by that index. ListT2 filters arrAllMusic into
' arrCurMusic by initial, and ListT1 switches the current song between its playback links.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports WMPLib.WMPPlayState

Partial Public Class FPlay
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Takes the loaded page's body text and routes it to the download, single-link, singer-list or
    ''' song-list branch, each of which ends the handler.
    ''' </summary>
    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' Frames raise their own DocumentCompleted. Only the event whose URL matches the top
        ' document's URL goes on, so the page is processed once.
        If e.Url <> CType(sender.Document.Url, Uri) Then Exit Sub
        Dim strText1 As String = WebBrowser1.Document.Body.InnerText
        ' A page-not-found text shows an error. Pages holding either of the other two marker texts
        ' are dropped silently, leaving nothing changed.
        If InStr(strText1, "无法找到该页") > 0 Then
            ErrShow("没有找到数据")
            Exit Sub
        ElseIf InStr(strText1, "如果页面没有正常加载") > 0 Then
            Exit Sub
        ElseIf InStr(strText1, "QQ:12345678") > 0 Then
            Exit Sub
        End If

        '试听音乐下载
        If curMusic.next_musicDown Then
            ' The next track's download page gives its link either as text after a label or as one
            ' of its anchors. If neither is found, the code falls through and treats the page as a
            ' list.
            Dim intX As Short = InStr(strText1, "您下载的文件是:")
            If intX > 0 Then
                ' Keeps the text starting after the 8-character label and the character that
                ' follows it.
                strText1 = Mid(strText1, intX + 9)
                Dim StrType As String = ".mp3"
                intX = InStr(strText1, "?")
                If intX > 0 Then StrType = Mid(strText1, intX - 4, 4)
                Dim PathShow As String = DirPath & "work/" & curMusic.next_name & StrType
                ' The link is stored in shared curMusic before the thread starts, since
                ' FileDownWjd is started with no arguments.
                curMusic.next_link = strText1
                Dim threadwjd As New Threading.Thread(AddressOf ModSub.FileDownWjd)
                threadwjd.Start()
                Exit Sub
            Else
                Dim intzz As Integer = sender.Document.Links.Count
                ' Anchors are only scanned on small pages of 1 to 35 links.
                If intzz <= 35 And intzz > 0 Then
                    For nn As Integer = 0 To intzz - 1
                        Dim strZz As String = sender.Document.Links.Item(nn).GetAttribute("href")
                        ' Removes the query string: a lone trailing "?" is dropped, otherwise
                        ' everything from the first "?" is cut.
                        If VB.Right(strZz, 1) = "?" Then
                            strZz = Mid(strZz, 1, strZz.Length - 1)
                        Else
                            Dim intQ As Short = InStr(strZz, "?")
                            If intQ > 0 Then strZz = Mid(strZz, 1, intQ - 1)
                        End If

                        Dim strT As String = LCase(VB.Right(strZz, 4))
                        ' The first ".wma" link wins, or the first ".mp3" link that does not
                        ' contain the excluded host prefix.
                        If strT = ".wma" OrElse (strT = ".mp3" AndAlso InStr(strZz, "http://203.0.113.49") = 0) Then
                            Dim PathShow As String = DirPath & "work/" & curMusic.next_name & strT
                            curMusic.next_link = strZz
                            Dim threadwjd1 As New Threading.Thread(AddressOf ModSub.FileDownWjd)
                            threadwjd1.Start()
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If

        ' Splits the page text into lines on LF. Text with no LF gives one element and is handled
        ' as a page holding a single link.
        Dim str4() As String = strText1.Split(New Char() {ControlChars.Lf})
        If str4.Length < 2 Then
            '处理单个链接
            Dim d_1 As HtmlDocument = WebBrowser1.Document
            Dim a_1 As HtmlElementCollection = d_1.GetElementsByTagName("A") '这里提取“A标识符”中的内容，得到链接
            '/****************************************************
            'IE的标记规则："<A href =url> 内容 </A>"
            '/****************************************************
            Dim m_1 As HtmlElement = a_1.Item(0) '位置
            ' Plays the href of the first anchor on the page. blnPlayStart is reset before the URL
            ' is set, and SeekEnd(True) runs after play.
            curMusic.link = m_1.GetAttribute("href")
            blnPlayStart = False
            Itself.MPlayer.URL = curMusic.link
            Itself.MPlayer.Ctlcontrols.play()
            SeekEnd(True)
            Exit Sub
        End If
        Dim intEmpty As Short = 0
        Dim strT1 As String
        Dim x As Integer, d As Int16

        For x = 0 To UBound(str4)
            strT1 = str4(x)
            ' Each line is cut at its first CR and right-trimmed, so "Song A" & vbCr & "  "
            ' becomes "Song A". Lines that end up empty keep their original text and are only
            ' counted.
            d = InStr(strT1, Chr(13))
            If d > 0 Then strT1 = Mid(strT1, 1, d - 1)
            strT1 = RTrim(strT1)
            If strT1 <> "" Then
                str4(x) = strT1
            Else : intEmpty = intEmpty + 1
            End If
        Next
        ' More than two blank lines aborts the load, and nothing in the grid or lists changes.
        If intEmpty > 2 Then Exit Sub

        Dim a4value As String = ListL21.Items(ListL21.SelectedIndex)
        ' For a singer category with no singer picked yet, the lines are singer names. They fill
        ' ListL31, followed by a blank entry and a "更多..." entry.
        If InStr(a4value, "歌手") > 0 AndAlso ListL31.SelectedIndex = -1 Then   '为歌手加入歌手表
            ListT2.SelectedIndex = -1
            ListL31.Items.Clear()
            ListL31.Items.AddRange(str4)
            ListL31.Items.Add("")
            ListL31.Items.Add("更多...")
            ' 20 pixels per item: 10 names plus the two extra entries give 240. ListBox4 then
            ' takes whatever panel height is left below.
            ListL31.Height = ListL31.Items.Count * 20
            ListL31.Top = ListL21.Top + ListL21.Height
            ListL31.SelectedIndex = -1
            ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height - ListL31.Height
            ListBox4.Top = ListL31.Top + ListL31.Height
            DrawSpaceGrid(4)
            Exit Sub
        ElseIf InStr(a4value, "歌手") > 0 Then
            d = ListL31.SelectedIndex
            ' Choosing "更多..." loads the full singer list. ListL21 is fixed at 80, ListL31 fills
            ' the rest of the panel, and ListBox4 is collapsed to 2.
            If d > 0 AndAlso ListL31.Items(d) = "更多..." Then
                ListT2.SelectedIndex = -1
                ListL31.Items.Clear()
                ListL31.Items.AddRange(str4)
                ListL31.SelectedIndex = -1
                ListL21.Height = 80
                ListL21.Top = ListL11.Top + ListL11.Height
                ListL31.Height = Panel2.Height - ListL11.Height - ListL21.Height
                ListL31.Top = ListL21.Top + ListL21.Height
                ListBox4.Height = 2
                DrawSpaceGrid(4)
                Exit Sub
            End If
        End If

        ' Otherwise the lines are song entries. Both arrays are sized to the line count before
        ' filtering.
        Dim int_max As Integer = str4.Length - 1
        ReDim arrAllMusic(int_max)
        ReDim arrCurMusic(int_max)
        Dim intno As Int16 = 0
        Dim d1 As Int32, strT2 As String
        For d1 = 0 To int_max
            strT2 = str4(d1)
            ' Lines consisting of a single ideographic space (U+3000) are dropped.
            If strT2 <> ChrW(12288) Then
                ' Kept lines are packed at the front, and the trim below keeps the first intno
                ' slots. With intno = 0 the array becomes empty.
                arrAllMusic(intno) = str4(d1)
                intno = intno + 1
            End If
        Next
        str4 = Nothing
        ' With no singer selected, ListL31 shrinks to 4 pixels and ListL21 fills the panel under
        ' ListL11.
        If ListL31.SelectedIndex = -1 Then
            ListL31.Height = 4
            ListL31.SelectedIndex = -1
            ListL21.Height = Panel2.Height - ListL11.Height - 4
            ListL21.Top = ListL11.Top + ListL11.Height
            ListL31.Top = ListL21.Top + ListL21.Height
        End If
        ReDim Preserve arrAllMusic(intno - 1)
        ' The current view starts as a full copy of all entries, so later filtering in ListT2 can
        ' rebuild it from arrAllMusic.
        arrCurMusic = arrAllMusic.Clone
        DrawSpaceGrid(4)
        WriteToGrid()
    End Sub

    Private Sub WebBrowser1_ProgressChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserProgressChangedEventArgs) Handles WebBrowser1.ProgressChanged
        If Not ProgressBar1.Visible Then Exit Sub
        If e.CurrentProgress >= 0 And e.MaximumProgress > 0 Then
            ' Scales progress to the bar. For example, 50 of 200 with Maximum 100 gives 25.
            ProgressBar1.Value = CInt(e.CurrentProgress / e.MaximumProgress * ProgressBar1.Maximum)
        Else
            ' A negative current value or a non-positive maximum hides the bar, restores the arrow
            ' cursor and disables cancel.
            ProgressBar1.Visible = False
            Cursor = Cursors.Arrow
            mnuCancel.Enabled = False
        End If
    End Sub


    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        ' Even columns hold checkboxes. A click toggles one only when the text cell to its right
        ' has a value.
        If e.ColumnIndex Mod 2 = 0 Then '第1，3列
            If DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value <> Nothing Then
                Dim a As Boolean = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not a
                ' Row 3, column 2 gives 3*2 + 1 = 7, the index into arrCurMusic.
                Dim intNum As Integer = e.RowIndex * 2 + e.ColumnIndex / 2
                ' a holds the state before the click. Checking adds the text cell's position keyed
                ' by the index, and unchecking removes that key. The Contains tests stop a
                ' duplicate key from being added.
                If a = False Then
                    If Not selMusicList.Contains(intNum.ToString) Then
                        selMusicList.Add(New Point(e.RowIndex, e.ColumnIndex + 1), intNum.ToString)
                    End If
                Else
                    If selMusicList.Contains(intNum.ToString) Then
                        selMusicList.Remove(intNum.ToString)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub DataGridView1_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim intRow As Short = e.RowIndex
        Dim intCol As Short = e.ColumnIndex
        If intCol Mod 2 = 0 Then Exit Sub
        If intRow = 2 Then Exit Sub
        ' Underlines the text in a text column while the pointer is within its estimated width and
        ' switches to the SxGb cursor. Exceptions, such as from header cells at index -1, are
        ' ignored.
        Try
            Dim strText As String = DataGridView1.Rows(intRow).Cells(intCol).Value
            Dim Font1 As New Font("宋体", 9)
            Dim Size1 As Size = GetWordSize("汉", Font1)
            Font1.Dispose()
            ' The width estimate is character count times the width of one CJK glyph. For example,
            ' 6 characters at 12 pixels gives 72.
            Dim intline As Short = Len(strText) * Size1.Width
            If e.X > 0 And e.X < intline Then
                DataGridView1.Rows(intRow).Cells(intCol).Style.Font = New Font("宋体", 9, FontStyle.Underline)
                DataGridView1.Cursor = SxGb
            Else
                DataGridView1.Cursor = Cursors.Arrow
                DataGridView1.Rows(intRow).Cells(intCol).Style.Font = New Font("宋体", 9)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hovering a text cell shows the entry's name in the title bar and, for network lists, writes
    ''' the entry's intro into WebBrowser2. Search mode and an empty array are skipped.
    ''' </summary>
    Private Sub DataGridView1_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellMouseEnter
        If ListL11.SelectedIndex = -1 Then Exit Sub
        Dim a4value As String = ListL11.Items(ListL11.SelectedIndex)
        If a4value = "音乐搜索" Then Exit Sub
        If arrCurMusic Is Nothing Then Exit Sub
        If e.ColumnIndex Mod 2 = 1 Then   '第2，4列
            Dim Row_Cell As Integer = e.RowIndex * 2 + (e.ColumnIndex - 1) / 2
            If arrCurMusic IsNot Nothing AndAlso Row_Cell <= UBound(arrCurMusic) Then
                Dim strI As String = arrCurMusic(Row_Cell)
                ' Title rules: take the part after the last "\", so "C:\m\Song.mp3" gives
                ' "Song.mp3". Failing that, take the part before the first "-", so "Singer-Song"
                ' gives "Singer". Otherwise use the whole entry.
                Dim i1 As Integer = InStrRev(strI, "\") '最后出现的位置
                If i1 > 0 Then
                    Me.Text = Mid(strI, i1 + 1)
                Else
                    i1 = InStr(strI, "-")
                    If i1 > 0 Then
                        Me.Text = Mid(strI, 1, i1 - 1)
                    Else
                        Me.Text = strI
                    End If
                End If

                ' Local entries stop here with only the title changed.
                If a4value = "本地音乐" Then Exit Sub
                If netLinkPing Then WebBrowser2.Navigate(MYNET & "main.htm")
                If i1 > 0 Then
                    ' i1 is reused from the title step, so the intro is the text after the first
                    ' "|" past that position. For example, "Singer-Song|text" gives "text". With
                    ' no "|", Mid(…, 1) keeps the whole tail.
                    Dim strGs As String = Mid(strI, i1 + 1)
                    strGs = Mid(strGs, InStr(strGs, "|") + 1)
                    ' Intros of five characters or fewer are not shown.
                    If strGs.Length > 5 Then
                        ' temp.htm is overwritten on every qualifying hover. Its navigation
                        ' follows the main.htm one, so the intro page is requested last.
                        Dim sw As New StreamWriter(DirPath + "temp.htm", False, System.Text.Encoding.UTF8)
                        Dim stra As String = "<html>" & vbCrLf & "<head>" & vbCrLf
                        stra += "<meta http-equiv=""Content-Language"" content=""zh-cn"">" & vbCrLf
                        stra += "<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & vbCrLf
                        stra += "<title>音乐简介</title>" & vbCrLf
                        stra += "</head>" & vbCrLf
                        stra += "<body bgcolor=""#B0C4DE"">" & vbCrLf
                        stra += "<p><font size=""2"">音乐简介</font></p>" & vbCrLf
                        ' The intro is HTML-encoded, so characters such as "<" in entry text
                        ' display as text instead of markup.
                        stra += "<p><font size=""2"">" & System.Web.HttpUtility.HtmlEncode(strGs) & "</font></p>" & vbCrLf
                        stra += "</body>" & vbCrLf & "</html>"
                        sw.WriteLine(stra)
                        sw.Close()
                        sw = Nothing
                        WebBrowser2.Navigate(DirPath + "temp.htm")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' In search mode the enter handler never changed the title, so it is left alone. Otherwise the
    ''' program title built from BBH and SJKH is restored.
    ''' </summary>
    Private Sub DataGridView1_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellMouseLeave
        If ListL11.SelectedIndex = -1 Then Exit Sub
        Dim a4value As String = ListL11.Items(ListL11.SelectedIndex)
        If a4value = "音乐搜索" Then Exit Sub
        If blnReg Then
            Me.Text = "旭日MV " & BBH.ToString & " - " & SJKH
        Else
            Me.Text = "旭日MV " & BBH.ToString & " - " & SJKH
        End If
    End Sub

    ''' <summary>
    ''' A grid of exactly two rows is the search form. Any other grid is a song list whose text
    ''' cells start playback of the chosen entry.
    ''' </summary>
    Private Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        Dim str_value As String
        Dim intxh As Short
        Dim a1value As String, intCols As Integer
        mnuCancel.Text = "中止"

        intCols = DataGridView1.CurrentCell.ColumnIndex
        ' Row 0, column 0 holds the typed name, and clicking in row 1 submits it. The placeholder
        ' text, or no network, ends without searching.
        If DataGridView1.RowCount = 2 Then
            Dim a00 As String = Trim(DataGridView1.Rows(0).Cells(0).Value)
            If e.RowIndex = 1 AndAlso a00 <> "" Then
                If a00 <> "此处输入完整音乐名" AndAlso netLinkPing Then
                    FShow.Itself.Panel1.Visible = False
                    If netLinkPing Then mnuBdSeek.Enabled = True
                    Cursor = DhGb
                    mnuCkyp.Enabled = False
                    ' Runs the search and reader steps in this order, then clears the current
                    ' cell.
                    ModSub.GetMusicInfo(a00)
                    ModSub.MusicSeekStart()
                    ModSub.ReaderGc()
                    ModSub.ReaderTp()
                    DataGridView1.CurrentCell = Nothing
                End If
                Exit Sub
            End If
        Else
            ' Only non-empty text columns proceed, and only when a category is selected in ListL11
            ' that is not search.
            If intCols Mod 2 = 0 Then Exit Sub
            If DataGridView1.CurrentCell.Value = "" Then Exit Sub
            If ListL11.SelectedIndex < 0 Then ErrShow("请先在列表1中选中相应选项！") : Exit Sub
            Dim intRows As Integer = DataGridView1.CurrentCell.RowIndex
            ' Row 4, column 3 gives 4*2 + 1 = 9.
            intxh = intRows * 2 + (intCols - 1) / 2
            a1value = ListL11.Items(ListL11.SelectedIndex)
            If a1value = "音乐搜索" Then Exit Sub
            str_value = Trim(DataGridView1.CurrentCell.Value)
            If str_value Is Nothing OrElse str_value = "" Then Exit Sub

            list4Click = False
            blnPlayStart = False

            ' The full arrCurMusic entry is passed on, not the displayed cell text.
            str_value = arrCurMusic(intxh)

            ' Playing an entry also checks its box and records it in selMusicList under the same
            ' index key that CellClick uses.
            If DataGridView1.Rows(intRows).Cells(intCols - 1).Value = False Then
                DataGridView1.Rows(intRows).Cells(intCols - 1).Value = True
                selMusicList.Add(New Point(intRows, intCols), intxh)
            End If

            If netLinkPing Then mnuBdSeek.Enabled = True
            mnuCkyp.Enabled = False

            PlayFmFlash(ggFlash)
            blnAllThrStop = False
            ModSub.GridSelectEnd(str_value, a1value)
            If a1value = "歌手" Then
                curMusic.gsname = ListL31.Items(ListL31.SelectedIndex)
                Dim curMDBFile As String = DirPath & "data\musi.mdb"
                ' Single quotes in the singer name are doubled for the SQL literal, so "O'Neil"
                ' becomes "O''Neil".
                Dim sqlstr As String = "select MArtor,MInfor from artor where (MArtor='" & Replace(curMusic.gsname, "'", "''") & "')"
                GetSeekData(curMDBFile, "artor", sqlstr)
            Else
                GetGsLb(str_value) '显示简介及歌手
            End If
        End If
    End Sub

    Private Sub DataGridView2_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView2.CellClick
        Dim strValue As String = DataGridView2.Columns(e.ColumnIndex).HeaderText
        '打开GridView中的链接
        DataGridView2.Refresh()
        ' The Refresh calls repaint both controls, which erases any red frame drawn by an earlier
        ' click on DataGridView2.
        MPlayer.Refresh()

        ' Image cells keep the picture path in their tooltip. The picture, or a white background
        ' if the file is missing, is shown on FShow.
        If TypeOf DataGridView2.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then
            Dim g As Graphics = DataGridView2.CreateGraphics()
            Dim VerticalOffset As Integer = DataGridView2.VerticalScrollingOffset
            Dim cellHeight As Integer = DataGridView2.CurrentCell.Size.Height
            Dim cellWidth As Integer = DataGridView2.CurrentCell.Size.Width
            ' The frame position assumes every column and row has the current cell's size, shifted
            ' up by the vertical scroll offset.
            Dim x As Integer = e.ColumnIndex * cellWidth + 1
            Dim y As Integer = 3 + e.RowIndex * cellHeight - VerticalOffset
            Dim Path1 As String = DataGridView2.CurrentCell.ToolTipText
            If File.Exists(Path1) Then
                Dim bmp As Bitmap = GetImgForArray(Path1)
                FShow.Itself.BackgroundImage = bmp
                g.DrawRectangle(New Pen(Brushes.Red, 3), New Rectangle(x, y, cellWidth - 1, cellHeight - 1))
            Else
                FShow.Itself.BackgroundImage = Nothing
                FShow.Itself.BackColor = Color.White
                g.DrawRectangle(New Pen(Brushes.Red, 3), New Rectangle(x, y, cellWidth - 1, cellHeight - 1))
            End If
            g.Dispose()
            FImg.tolTh.Enabled = False
        ElseIf e.ColumnIndex < 1 AndAlso playState = wmppsPlaying AndAlso DataGridView2.ColumnCount <= 3 Then
            Try
                ' While playing, clicking the first column of a grid with at most three columns
                ' stamps the current position (such as "01:23") into the cell, colours it, and
                ' scrolls that row to the top. Errors are ignored.
                DataGridView2.CurrentCell.Value = MPlayer.Ctlcontrols.currentPositionString
                DataGridView2.CurrentCell.Style.BackColor = Color.OrangeRed
                DataGridView2.CurrentCell = Nothing
                DataGridView2.FirstDisplayedScrollingRowIndex = e.RowIndex
            Catch ex As System.Exception
            End Try
            If Itself.mnuGbgcpj.Enabled = False Then Itself.mnuGbgcpj.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Filters by initial: "*" means all. Otherwise the first character is compared with the
    ''' selected letter, after Hz2Py converts characters that GetWordType flags.
    ''' </summary>
    Private Sub ListT2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListT2.SelectedIndexChanged
        If arrAllMusic Is Nothing Then Exit Sub
        If ListT2.SelectedIndex = -1 Then Exit Sub
        If ListL11.SelectedIndex = -1 Then Exit Sub
        Dim a1 As String = ListL11.Items(ListL11.SelectedIndex)
        Dim a2 As String = "空"
        If ListL21.SelectedIndex > -1 Then a2 = ListL21.Items(ListL21.SelectedIndex)
        Dim a3 As String = ListT2.Items(ListT2.SelectedIndex), a31 As String = Nothing
        Dim intNum As Int16, strT As String, strT1 As String
        ' With no singer picked, the filter rebuilds ListL31 from arrGsJj using the part of each
        ' entry before "-".
        If a1 = "歌手" AndAlso ListL31.SelectedIndex = -1 Then
            If ListL21.SelectedIndex < 0 Then Exit Sub
            intNum = arrGsJj.Length
            ListL31.Items.Clear()
            If a3 = "*" Then
                Dim x As Integer
                For x = 0 To intNum - 1
                    strT1 = arrGsJj(x)
                    ListL31.Items.Add(Mid(strT1, 1, InStr(strT1, "-") - 1))
                Next
            Else
                Dim x As Integer
                For x = 0 To intNum - 1
                    strT1 = arrGsJj(x)
                    strT1 = Mid(strT1, 1, InStr(strT1, "-") - 1)
                    strT = Mid(strT1, 1, 1)
                    If GetWordType(strT) Then
                        a31 = Hz2Py(strT)
                    Else : a31 = strT
                    End If
                    If a31 = a3 Then
                        ListL31.Items.Add(strT1)
                    End If
                Next
            End If
            ListL31.SelectedIndex = -1
        Else
            Dim intC As Int16 = 0
            ' "/" gives a Double that is rounded into the Short. 41 entries give 20.5, which
            ' rounds to 20, so they are refused. 42 entries give 21 and are filtered.
            Dim intRows As Int16 = arrAllMusic.Length / 2
            If intRows <= 20 Then ErrShow("当前数目较少，不必用拼音检索！") : Exit Sub
            ' selMusicList keys are indices into arrCurMusic, so they are cleared before the array
            ' is rebuilt.
            selMusicList.Clear()
            DrawSpaceGrid(4)
            ReDim arrCurMusic(UBound(arrAllMusic))
            If a3 = "*" Then
                arrCurMusic = arrAllMusic.Clone
            Else
                Dim intC1 As Int16 = 0
                Dim x1 As Integer
                For x1 = 0 To UBound(arrAllMusic)
                    If x1 <= UBound(arrAllMusic) Then
                        strT1 = arrAllMusic(x1)
                        ' The initial comes from the file name after the last "\" and is
                        ' upper-cased before the comparison.
                        intC1 = InStrRev(strT1, "\")
                        If intC1 > 0 Then strT1 = Mid(strT1, intC1 + 1)
                        strT = UCase(Mid(strT1, 1, 1))
                        If GetWordType(strT) Then
                            strT = Hz2Py(strT)
                        End If
                        If strT = a3 Then
                            arrCurMusic(intC) = arrAllMusic(x1)
                            intC = intC + 1
                        End If
                    End If
                Next
                ' Matches are packed at the front and trimmed to intC. No match leaves an empty
                ' array.
                ReDim Preserve arrCurMusic(intC - 1)
                intRows = intC
            End If
            WriteToGrid()
        End If
    End Sub

    ''' <summary>
    ''' Switches the current song's playback source. It does nothing before blnStart is set or while
    ''' collMusicLinkLb is empty.
    ''' </summary>
    Private Sub ListT1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListT1.SelectedIndexChanged  '选择B类文档
        If ListT1.SelectedIndex = -1 Then Exit Sub
        If Not blnStart Then Exit Sub
        If ListT1.Items.Count = 0 Then Exit Sub
        If collMusicLinkLb.Count > 0 Then
            Dim blnFileexists As Boolean
            ' "B" builds a .wma URL under MYNET from the song name and plays it only if UrlIsExist
            ' reports it exists.
            If ListT1.Items(ListT1.SelectedIndex) = "B" Then
                Dim a As String = MYNET & "music/" & curMusic.name & ".wma"
                blnFileexists = UrlIsExist(a)
                If blnFileexists Then
                    curMusic.link = a
                    blnPlayStart = False
                    MPlayer.URL = curMusic.link
                    MPlayer.Ctlcontrols.play()
                Else
                    ErrShow("音乐未找到！")
                End If
            Else
                ' Collections are 1-based, so list index 2 maps to item 3.
                Dim intXh As Int16 = ListT1.SelectedIndex + 1
                If intXh <= collMusicLinkLb.Count Then
                    curMusic.link = collMusicLinkLb.Item(intXh)
                    blnPlayStart = False
                    MPlayer.settings.autoStart = True
                    MPlayer.URL = curMusic.link
                    MPlayer.Ctlcontrols.play()
                End If
            End If
            ' MPlayer.Refresh and SeekEnd(False, True) run for both branches, even when no link
            ' was played.
            MPlayer.Refresh()
            SeekEnd(False, True)
        End If
    End Sub

End Class
