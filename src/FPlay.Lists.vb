' Drives the cascading song menu on the player form: four owner-drawn list boxes are painted here,
' and picking a second-level entry in ListL21 or a third-level entry in ListL31 either builds the
' next level of fixed labels or produces a song list. Songs come from a local folder scan, a file
' or folder dialog, the favourites routine GetScjWj, or an Access query run through GetSeekData
' against data\musi.mdb. The scan and dialog paths share one sequence: DrawSpaceGrid(4), fill
' arrAllMusic with full paths, copy it into arrCurMusic, then WriteToGrid. Each selection handler
' also stops MPlayer, clears ListT2's selection and resizes ListL31 and ListBox4 so they stack
' inside Panel2.
Imports System
Imports System.IO
Imports System.Math
Imports System.Drawing
Imports System.Collections
Imports System.Data.OleDb

Imports AxShockwaveFlashObjects
Imports System.Runtime.InteropServices

Partial Public Class FPlay
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' 定义播放控制变
    ''' </summary>
    ''' <remarks></remarks>

    Private blnStart As Boolean           '是否开始播放
    ''' <summary>
    ''' Shared flag raised when a ListBox4 row is clicked; this file only ever sets it to True.
    ''' </summary>
    Public Shared list4Click As Boolean
    ''' <summary>
    ''' Flash movie passed to PlayFmFlash whenever a list selection passes the guards while blnStart
    ''' is True.
    ''' </summary>
    Private ggFlash As String = DirPath & "data\gg.swf"

    Private Const SPI_SETDESKWALLPAPER As Integer = 20


    ''' <summary>
    ''' Paints one ListL21 row: every row in black "宋体" 9-point text, centred, on the standard
    ''' selection background. It copies the whole item list into an array on each call so the row
    ''' text can be read by e.Index.
    ''' </summary>
    Private Sub ListL21_DrawItem(sender As System.Object, e As System.Windows.Forms.DrawItemEventArgs) Handles ListL21.DrawItem

        Dim lngCount As Int16
        Dim lngCurrent As Integer
        lngCount = ListL21.Items.Count
        If lngCount = 0 Then Exit Sub

        ' Both arrays are sized to the item count, e.g. 5 items give indexes 0 to 4; the empty
        ' check above keeps the upper bound from becoming -1.
        Dim strListItemText(lngCount - 1) As Object
        Dim arbItemColor(lngCount - 1) As Object

        For lngCurrent = 0 To lngCount - 1

            arbItemColor(lngCurrent) = Color.Black

        Next

        ' CopyTo fills from index 0, so array positions match e.Index.
        ListL21.Items.CopyTo(strListItemText, 0)        '获取所处理控件的行文本复制入数组中
        Dim rectItemFloatBounds As New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

        Dim rectItemBounds As Rectangle


        ' Only the first row is pushed 2 pixels down; later rows use the bounds unchanged.
        If e.Index = 0 Then

            rectItemBounds = New Rectangle(e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height)

        Else

            rectItemBounds = New Rectangle(e.Bounds.X, e.Bounds.Y + 0, e.Bounds.Width, e.Bounds.Height)

        End If

        Dim sfmtTextFormat As New StringFormat

        sfmtTextFormat.Alignment = StringAlignment.Center

        e.DrawBackground()


        ' DrawItem can be raised with an index of -1, so text is drawn only for a real row.
        If e.Index >= 0 Then

            Using itemFont As New System.Drawing.Font("宋体", 9), itemBrush As New System.Drawing.SolidBrush(arbItemColor(e.Index))
                e.Graphics.DrawString(CType(strListItemText(e.Index), String),
                    itemFont,
                    itemBrush,
                    CType(rectItemBounds, System.Drawing.RectangleF), sfmtTextFormat)
            End Using


        End If

    End Sub

    ''' <summary>
    ''' Paints one ListL31 row like ListL21 but right-aligned, then repaints the "更多..." entry in
    ''' red over its black text.
    ''' </summary>
    Private Sub ListL31_DrawItem(sender As System.Object, e As System.Windows.Forms.DrawItemEventArgs) Handles ListL31.DrawItem

        Dim lngCount As Int16
        Dim lngCurrent As Integer
        lngCount = ListL31.Items.Count
        If lngCount = 0 Then Exit Sub

        Dim strListItemText(lngCount - 1) As Object
        Dim arbItemColor(lngCount - 1) As Object

        For lngCurrent = 0 To lngCount - 1

            arbItemColor(lngCurrent) = Color.Black

        Next

        ListL31.Items.CopyTo(strListItemText, 0)        '获取所处理控件的行文本复制入数组中
        Dim rectItemFloatBounds As New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

        Dim rectItemBounds As Rectangle


        If e.Index = 0 Then

            rectItemBounds = New Rectangle(e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height)

        Else

            rectItemBounds = New Rectangle(e.Bounds.X, e.Bounds.Y + 0, e.Bounds.Width, e.Bounds.Height)

        End If

        Dim sfmtTextFormat As New StringFormat

        ' Far puts the text against the right edge for left-to-right text.
        sfmtTextFormat.Alignment = StringAlignment.Far

        e.DrawBackground()


        If e.Index >= 0 Then

            Using itemFont As New System.Drawing.Font("宋体", 9), itemBrush As New System.Drawing.SolidBrush(arbItemColor(e.Index))
                e.Graphics.DrawString(CType(strListItemText(e.Index), String),
                    itemFont,
                    itemBrush,
                    CType(rectItemBounds, System.Drawing.RectangleF), sfmtTextFormat)
            End Using


        End If


        ' The red pass reads the array by e.Index even when it is -1; the resulting out-of-range
        ' error is absorbed by the empty Catch, so such a call draws only the background.
        Try
            If strListItemText(e.Index) = "更多..." Then

                Using itemFont As New System.Drawing.Font("宋体", 9), itemBrush As New System.Drawing.SolidBrush(Color.Red)
                    e.Graphics.DrawString(CType(strListItemText(e.Index), String),
                        itemFont,
                        itemBrush,
                        CType(rectItemBounds, System.Drawing.RectangleF), sfmtTextFormat)
                End Using

            End If


        Catch exp As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Only a click that leaves a row selected raises list4Click; a click with nothing selected
    ''' leaves it as it was.
    ''' </summary>
    Private Sub ListBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox4.Click
        If ListBox4.SelectedIndex >= 0 Then
            list4Click = True

        End If

    End Sub

    ''' <summary>
    ''' Same drawing as ListL31, right-aligned, except the red repaint goes to the "-------"
    ''' separator row.
    ''' </summary>
    Private Sub ListBox4_DrawItem(sender As System.Object, e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox4.DrawItem

        Dim lngCount As Int16
        Dim lngCurrent As Integer
        lngCount = ListBox4.Items.Count
        If lngCount = 0 Then Exit Sub

        Dim strListItemText(lngCount - 1) As Object
        Dim arbItemColor(lngCount - 1) As Object

        For lngCurrent = 0 To lngCount - 1

            arbItemColor(lngCurrent) = Color.Black

        Next

        ListBox4.Items.CopyTo(strListItemText, 0)        '获取所处理控件的行文本复制入数组中
        Dim rectItemFloatBounds As New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

        Dim rectItemBounds As Rectangle


        If e.Index = 0 Then

            rectItemBounds = New Rectangle(e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height)

        Else

            rectItemBounds = New Rectangle(e.Bounds.X, e.Bounds.Y + 0, e.Bounds.Width, e.Bounds.Height)

        End If

        Dim sfmtTextFormat As New StringFormat

        sfmtTextFormat.Alignment = StringAlignment.Far

        e.DrawBackground()


        If e.Index >= 0 Then

            Using itemFont As New System.Drawing.Font("宋体", 9), itemBrush As New System.Drawing.SolidBrush(arbItemColor(e.Index))
                e.Graphics.DrawString(CType(strListItemText(e.Index), String),
                    itemFont,
                    itemBrush,
                    CType(rectItemBounds, System.Drawing.RectangleF), sfmtTextFormat)
            End Using


        End If


        Try
            ' The separator is drawn a second time in red over its black pass; errors here are
            ' swallowed as in ListL31.
            If strListItemText(e.Index) = "-------" Then

                Using itemFont As New System.Drawing.Font("宋体", 9), itemBrush As New System.Drawing.SolidBrush(Color.Red)
                    e.Graphics.DrawString(CType(strListItemText(e.Index), String),
                        itemFont,
                        itemBrush,
                        CType(rectItemBounds, System.Drawing.RectangleF), sfmtTextFormat)
                End Using

            End If


        Catch exp As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Reacts to a second-level choice. It needs selections in both ListL11 and ListL21, resets the
    ''' third level, then branches on the two label texts: some pairs fill ListL31 with fixed
    ''' sub-labels and stop, others load songs at once. Under "纯音乐", "分类歌曲" and "流行歌曲" any label
    ''' without its own sub-list is searched in the database by type; under "歌手" every label is.
    ''' </summary>
    Private Sub ListL21_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListL21.SelectedIndexChanged
        If ListL21.Items.Count = 0 Then Exit Sub
        If ListL21.SelectedIndex < 0 Then Exit Sub
        If ListL11.SelectedIndex < 0 Then Exit Sub


        ' blnStart gates replaying the ggFlash movie on each new choice.
        If blnStart Then PlayFmFlash(ggFlash)

        ListT2.SelectedIndex = -1
        ReGetList4Lb()


        '每次点击第二行列表都把L31的高度还原
        ListL31.Items.Clear()
        ' ListL31 is collapsed to a 4-pixel strip at the bottom of Panel2 so branches that give it
        ' no items leave it out of the way.
        ListL31.Height = 4
        ListL31.Top = Panel2.Height - 4

        Dim strLL11 As String
        Dim strLL21 As String
        strLL11 = ListL11.Items(ListL11.SelectedIndex)
        strLL21 = ListL21.Items(ListL21.SelectedIndex)

        ListT2.Enabled = True
        MPlayer.Ctlcontrols.stop()



        WebBrowser2.Visible = True
        ' The grid gets what Panel3 leaves after the browser, e.g. 500 - 150 gives 350.
        DataGridView1.Height = Panel3.Height - WebBrowser2.Height


        ListL31.DrawMode = DrawMode.OwnerDrawFixed

        '动态设置三个列表的高度范围
        ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height + 5
        ' With the height just set, e.g. Panel2 600, ListL11 100 and ListL21 120 give 385,
        ' ListBox4 starts where the collapsed ListL31 sits.
        ListBox4.Top = ListL31.Top


        ListBox4.Visible = True

        Dim StrCnnDatabase As String
        Dim StrSelectDb As String


        If strLL11 = "本地音乐" Then
            If strLL21 = "本机音乐" Then
                '列表L31内容
                ListL31.Items.Clear()
                ListL31.Items.Add("选择文件")
                ListL31.Items.Add("选择文件夹")
                ' One 20-pixel row per item plus one spare row: 2 items give 60 pixels, the 7 in
                ' "情感歌曲" give 160, the 9 in "音乐套餐" give 200.
                ListL31.Height = (1 + ListL31.Items.Count) * 20
                ' The third level is placed directly under ListL21.
                ListL31.Top = ListL21.Top + ListL21.Height
                '列表L21.index变化时，及当前L11.index =0时，下级列表总是到底部最显眼
                ListL31.SelectedIndex = -1   '一定返回未选定状态
                ListL31.Visible = True
                '动态设置三个列表的高度范围
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height - ListL31.Height + 5
                ' ListBox4 takes what remains below ListL31: with Panel2 600, ListL11 100, ListL21
                ' 120 and ListL31 60 its height is 600 - 100 - 120 - 60 + 5 = 325.
                ListBox4.Top = ListL31.Top + ListL31.Height
                ' Leaving here keeps the song list as it was until "选择文件" or "选择文件夹" is picked in
                ' ListL31.
                Exit Sub

            ElseIf strLL21 = "已听音乐" Then
                Dim bytPos As Byte
                Dim strExt As String

                Dim intCount As Int16


                ' Lists songs kept in the program's own music folder under DirPath; only files
                ' ending in ZLP are taken.
                Dim strPatch As String = DirPath & "music"
                If Directory.Exists(strPatch) Then

                    ' The grid is prepared before scanning, so a folder with no files leaves it in
                    ' this state without a message, while a folder holding only other files shows
                    ' an error.
                    DrawSpaceGrid(4)

                    '显示当前目录的所有文件名

                    '先读取目录下的文件数（参数n）
                    Dim dirInfo As New DirectoryInfo(strPatch)
                    Dim pgcFiles() As FileInfo
                    '取得该文件夹下的所有文件
                    pgcFiles = dirInfo.GetFiles()

                    If pgcFiles.Length <= 0 Then
                        Exit Sub
                    End If

                    Dim filesList As ArrayList = New ArrayList
                    Dim file As FileInfo

                    '循环每一个文件
                    For Each file In pgcFiles
                        Dim strFile As String
                        strFile = Replace(file.FullName, "/", "\")

                        bytPos = InStrRev(file.FullName, "\")      '先得到目录及文件名
                        ' The extension is the last three characters, uppercased, so "song.zlp"
                        ' gives "ZLP".
                        strExt = UCase(Strings.Right(strFile, 3))
                        If strExt = "ZLP" Then
                            filesList.Add(strFile)
                        End If

                    Next

                    intCount = filesList.Count

                    If intCount = 0 Then
                        ErrShow("目标位置无ZLP格式的文件！")
                        Exit Sub
                    End If

                    ' Both arrays get exactly one slot per accepted file, e.g. 3 ZLP files give
                    ' indexes 0 to 2; arrCurMusic is then replaced by a copy of arrAllMusic before
                    ' WriteToGrid is called.
                    ReDim arrAllMusic(intCount - 1)
                    ReDim arrCurMusic(intCount - 1)


                    For i As Int32 = 0 To intCount - 1
                        arrAllMusic(i) = filesList(i)
                    Next


                    filesList.Clear()

                    '取得所有路径及文件名
                    '所有数组名
                    arrCurMusic = arrAllMusic.Clone()
                    WriteToGrid()

                Else
                    ErrShow("音乐收藏夹不存在！")
                End If

                Exit Sub
            ElseIf strLL21 = "音乐收藏" Then
                '显示收藏夹
                Call GetScjWj()

                Exit Sub
            End If

        ElseIf strLL11 = "纯音乐" Then
            ' Under "纯音乐" only "分类器乐" opens a sub-list; other labels search the database directly.
            If strLL21 = "分类器乐" Then
                ListL31.Items.Clear()
                ListL31.Items.Add("钢琴曲")
                ListL31.Items.Add("管乐")
                ListL31.Items.Add("弦乐")
                ListL31.Height = (1 + ListL31.Items.Count) * 20
                ListL31.Top = ListL21.Top + ListL21.Height
                ListL31.SelectedIndex = -1   '一定返回未选定状态
                ListL31.Visible = True
                '动态设置三个列表的高度范围
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height - ListL31.Height + 5
                ListBox4.Top = ListL31.Top + ListL31.Height

            Else

                StrCnnDatabase = DirPath & "data\musi.mdb"
                ' Doubling single quotes keeps a label containing an apostrophe inside the SQL
                ' literal; instr(...) > 0 matches rows whose MType merely contains the label, so a
                ' row typed "钢琴曲,管乐" is found by both "钢琴曲" and "管乐".
                StrSelectDb = "select MName,MInfor from music where (instr(MType,'" & Replace(strLL21, "'", "''") & "') > 0 )"
                GetSeekData(StrCnnDatabase, "music", StrSelectDb)
            End If
        ElseIf strLL11 = "分类歌曲" Then
            '3.	分类歌曲		musi.mdb				music	（MName,MInfor)
            If strLL21 = "情感歌曲" Then
                ListL31.Items.Clear()
                ListL31.Items.Add("亲情")
                ListL31.Items.Add("友情")
                ListL31.Items.Add("乡情")
                ListL31.Items.Add("恋情男")
                ListL31.Items.Add("恋情女")
                ListL31.Items.Add("恋情男女")
                ListL31.Items.Add("悲情")
                ListL31.Height = (1 + ListL31.Items.Count) * 20
                ListL31.Top = ListL21.Top + ListL21.Height
                ListL31.SelectedIndex = -1   '一定返回未选定状态
                ListL31.Visible = True
                '动态设置三个列表的高度范围
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height - ListL31.Height + 5
                ListBox4.Top = ListL31.Top + ListL31.Height
            ElseIf strLL21 = "音乐套餐" Then
                ListL31.Items.Clear()
                ListL31.Items.Add("50后")
                ListL31.Items.Add("60后男")
                ListL31.Items.Add("60后女")
                ListL31.Items.Add("70后男")
                ListL31.Items.Add("70后女")
                ListL31.Items.Add("80后男")
                ListL31.Items.Add("80后女")
                ListL31.Items.Add("90后男")
                ListL31.Items.Add("90后女")
                ListL31.Height = (1 + ListL31.Items.Count) * 20
                ListL31.Top = ListL21.Top + ListL21.Height
                ListL31.SelectedIndex = -1   '一定返回未选定状态
                ListL31.Visible = True
                '动态设置三个列表的高度范围
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height - ListL31.Height + 5
                ListBox4.Top = ListL31.Top + ListL31.Height
            Else

                StrCnnDatabase = DirPath & "data\musi.mdb"
                StrSelectDb = "select MName,MInfor from music where (instr(MType,'" & Replace(strLL21, "'", "''") & "') > 0 )"
                GetSeekData(StrCnnDatabase, "music", StrSelectDb)

            End If
        ElseIf strLL11 = "流行歌曲" Then
            If strLL21 = "华语流行" Then
                ListL31.Items.Clear()
                ListL31.Items.Add("中文流行")
                ListL31.Items.Add("中文金曲")
                ListL31.Items.Add("热门对唱")
                ListL31.Items.Add("中文经典")
                ListL31.Items.Add("摇滚音乐")
                ListL31.Items.Add("成名曲")
                ListL31.Height = (1 + ListL31.Items.Count) * 20
                ListL31.Top = ListL21.Top + ListL21.Height
                ListL31.SelectedIndex = -1   '一定返回未选定状态
                ListL31.Visible = True
                '动态设置三个列表的高度范围
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height - ListL31.Height + 5
                ListBox4.Top = ListL31.Top + ListL31.Height
            ElseIf strLL21 = "欧美流行" Then
                ListL31.Items.Clear()
                ListL31.Items.Add("欧美热歌")
                ListL31.Items.Add("欧美经典")
                ListL31.Items.Add("欧美排行榜")
                ListL31.Height = (1 + ListL31.Items.Count) * 20
                ListL31.Top = ListL21.Top + ListL21.Height
                ListL31.SelectedIndex = -1   '一定返回未选定状态
                ListL31.Visible = True
                '动态设置三个列表的高度范围
                ListBox4.Height = Panel2.Height - ListL11.Height - ListL21.Height - ListL31.Height + 5
                ListBox4.Top = ListL31.Top + ListL31.Height
            Else

                StrCnnDatabase = DirPath & "data\musi.mdb"
                StrSelectDb = "select MName,MInfor from music where (instr(MType,'" & Replace(strLL21, "'", "''") & "') > 0 )"
                GetSeekData(StrCnnDatabase, "music", StrSelectDb)

            End If
        ElseIf strLL11 = "歌手" Then
            StrCnnDatabase = DirPath & "data\musi.mdb"
            ' Singers are matched on the whole MType value rather than by containment, and the
            ' query selects MArtor from the artor table instead of song names.
            StrSelectDb = "select MArtor,MInfor from artor where (MType='" & Replace(strLL21, "'", "''") & "')"
            GetSeekData(StrCnnDatabase, "artor", StrSelectDb)

        End If

    End Sub


    ''' <summary>
    ''' Reacts to a third-level choice. The two fixed entries open a file or folder dialog and fill
    ''' the song arrays from what is picked; any other entry is a sub-label whose songs come from
    ''' musi.mdb.
    ''' </summary>
    Private Sub ListL31_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListL31.SelectedIndexChanged
        If ListL31.Items.Count = 0 Then Exit Sub
        If ListL31.SelectedIndex < 0 Then Exit Sub
        If ListL21.SelectedIndex < 0 Then Exit Sub

        Dim textValue As String

        ' LCase leaves the Chinese labels checked below as they are; under "歌手" the lowered text
        ' goes into the name search.
        textValue = LCase(ListL31.Items(ListL31.SelectedIndex))

        Dim tmpValue As String
        Dim tmpL11 As String
        tmpL11 = ListL11.Items(ListL11.SelectedIndex)

        '选择目录情况下会出错，视为正常情况下跳过
        If textValue = "" Then Exit Sub

        If blnStart Then PlayFmFlash(ggFlash)

        ' Under "歌手" ListBox4 is not rebuilt, so its current entries survive a third-level choice.
        If tmpL11 <> "歌手" Then ReGetList4Lb()

        ListT2.SelectedIndex = -1
        ' In this handler the bar is hidden again only when a chosen folder holds no audio files.
        ProgressBar1.Visible = True

        tmpValue = ListL21.Items(ListL21.SelectedIndex)

        ListT2.Enabled = True
        MPlayer.Ctlcontrols.stop()

        If textValue = "选择文件" Then
            ' FShow is lowered while a dialog is open so it cannot cover the dialog. It is set
            ' TopMost again after loading, or when nothing is loaded.
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False

            Dim MyFlsl As OpenFileDialog = New OpenFileDialog
            Dim str As String

            MyFlsl.FileName = ""
            MyFlsl.Title = "选择音乐文件"

            MyFlsl.Filter = "(*.mp3)|*.mp3|(*.wma)|*.wma|(*.mid)|*.mid|(*.wav)|*.wav|(*.zlp)|*.zlp|(*.*)|*.*" '设置文件类型    

            '默认为C盘根目录(也支持直接输入字符串，如(*.txt)|*txt|(*aspx)|*.aspx") 
            MyFlsl.InitialDirectory = "c:\"
            MyFlsl.Multiselect = True   '设置可多选   

            MyFlsl.ShowDialog()
            str = MyFlsl.FileName

            ' FileName is empty after Cancel; that path restores FShow's TopMost before leaving.
            If str <> "" Then
                '点击取消空字符串
                If str = Nothing Then
                    Exit Sub
                End If
            Else
                If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
                Exit Sub
            End If
            ' If the first selected file ends in ".rm" nothing is loaded; only FileName is
            ' checked, not the rest of FileNames.
            If LCase(Strings.Right(str, 3)) = ".rm" Then
                If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
                Exit Sub
            End If

            Dim s() As String
            s = MyFlsl.FileNames()
            Dim i1 As Int16
            Dim maxsub As String     '取得子下标
            ' maxsub holds the last index of the selection, e.g. 3 files give 2, and sizes both
            ' arrays.
            maxsub = (s.Length - 1)

            '给所有内容数组分配空间
            ReDim arrAllMusic(maxsub)      '取得总数
            ReDim arrCurMusic(maxsub)   '给目前数组分配空间

            ' Forward slashes become backslashes so stored paths use the same separator as the
            ' folder scans.
            For i1 = 0 To maxsub
                arrAllMusic(i1) = Replace(s(i1), "/", "\")
            Next


            arrCurMusic = arrAllMusic.Clone()

            ' Same order as the folder paths: prepare the grid, then call WriteToGrid once the
            ' arrays are full.
            DrawSpaceGrid(4)

            WriteToGrid()

            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True


        ElseIf textValue = "选择文件夹" Then
            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False

            Dim bytPos As Byte
            Dim strExt As String

            Dim intCount As Int16


            Dim Filedlog As New FolderBrowserDialog
            ' Cancel loads nothing and leaves the current list.
            If Filedlog.ShowDialog() <> DialogResult.OK Then
                If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
                Exit Sub
            End If

            '保存路径
            Dim str As String
            ' A trailing backslash is appended before the path is read as a directory.
            str = Filedlog.SelectedPath() & "\"

            DrawSpaceGrid(4)

            '显示当前目录的所有文件名

            '先读取目录下的文件数（参数n）
            Dim dirInfo As New DirectoryInfo(str)
            Dim pgcFiles() As FileInfo
            '取得该文件夹下的所有文件
            pgcFiles = dirInfo.GetFiles()

            ' A folder with no files leaves here without a message and without hiding
            ' ProgressBar1.
            If pgcFiles.Length = 0 Then
                Exit Sub
            End If

            Dim filesList As ArrayList = New ArrayList
            Dim file As FileInfo

            '循环每一个文件
            For Each file In pgcFiles
                Dim strFile As String
                strFile = Replace(file.FullName, "/", "\")

                bytPos = InStrRev(file.FullName, "\")      '先得到目录及文件名
                strExt = UCase(Strings.Right(strFile, 3))
                ' A file is kept when its three-letter extension appears in the list, e.g. "a.mp3"
                ' gives "MP3", which is found; ".rm" gives ".RM", which is not.
                If InStr("WAV,MID,WMA,MP3,ZLP", strExt) > 0 Then
                    filesList.Add(strFile)
                End If

            Next

            intCount = filesList.Count

            If intCount = 0 Then
                ErrShow("目标位置无音频文件！")
                ProgressBar1.Visible = False
                Exit Sub
            End If

            ReDim arrAllMusic(intCount - 1)
            ReDim arrCurMusic(intCount - 1)


            For i As Int32 = 0 To intCount - 1
                arrAllMusic(i) = filesList(i)
            Next


            filesList.Clear()

            '取得所有路径及文件名
            '所有数组名
            arrCurMusic = arrAllMusic.Clone()
            WriteToGrid()

            If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True

        Else
            Dim StrCnnDatabase As String
            Dim tmpStrSelectDb As String

            StrCnnDatabase = DirPath & "data\musi.mdb"
            If tmpL11 = "歌手" Then
                ' Under "歌手" the entry is matched against song names, case-insensitively since
                ' both sides are lowered, and any name containing it is returned.
                tmpStrSelectDb = "select MName,MInfor from music where (instr(1,LCase(MName),LCase('" & Replace(textValue, "'", "''") & "'),0) <> 0 )"
            Else
                ' Other top levels match the entry inside MType, as in the second-level search.
                tmpStrSelectDb = "select MName,MInfor from music where (instr(MType,'" & Replace(textValue, "'", "''") & "') > 0 )"

            End If
            ' Both query forms read the music table through the same musi.mdb path as the second
            ' level.
            GetSeekData(StrCnnDatabase, "music", tmpStrSelectDb)

        End If


    End Sub


End Class
