Imports System.IO
Imports System.Threading

''' <summary>
''' Titled "本机图片选择": a picture is browsed and 替换 (tolTh) puts it in place of the picture
''' chosen in FPlay.DataGridView2 (the cell's ToolTipText is its path). Titled "搜索网络歌词": the
''' song's lyrics are searched as at play start (GetGc) and 替换 makes them the song's .lrc.
''' </summary>
Public Class ImgBrows
    ''' <summary>
    ''' Path of the browsed picture, set only by LoadPicture after the picture loads; 替换 copies from
    ''' it or compares its extension with the target's.
    ''' </summary>
    Private imgFile As String
    ''' <summary>
    ''' Raw bytes of the lyrics found by the last search, or Nothing until one is found; 替换 writes
    ''' them unchanged.
    ''' </summary>
    Private gcText As Byte()
    ''' <summary>
    ''' Set while a search thread runs so a second search cannot start; cleared on the UI thread in
    ''' SeekGcEnd.
    ''' </summary>
    Private seeking As Boolean

    Private ReadOnly Property GcMode As Boolean
        Get
            Return Me.Text = "搜索网络歌词"
        End Get
    End Property

    ''' <summary>
    ''' 替换 is disabled because any picture or lyrics held belong to the previous mode. A hidden
    ''' window starts no search here; Shown starts it instead.
    ''' </summary>
    Private Sub ImgBrows_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        TextBox1.Visible = GcMode
        PictureBox1.Visible = Not GcMode
        tolOpen.Text = If(GcMode, "搜索", "浏览")
        tolTh.Enabled = False
        If GcMode AndAlso Me.Visible Then StartSeekGc()
    End Sub

    Private Sub ImgBrows_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If GcMode Then StartSeekGc()
    End Sub

    Private Sub tolOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tolOpen.Click
        If GcMode Then StartSeekGc() : Exit Sub
        ' TopMost is dropped so FShow cannot cover the file dialog, then restored whatever the
        ' dialog result.
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = False
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then LoadPicture(OpenFileDialog1.FileName)
        If FPlay.Itself.mnuSczq.Checked Then FShow.Itself.TopMost = True
    End Sub

    Private Sub tolClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tolClose.Click
        Me.Close()
    End Sub

    ''' <summary>Shows the browsed picture and offers 替换.</summary>
    Friend Sub LoadPicture(ByVal f As String)
        Dim bmp As Bitmap = Nothing
        Try
            ' Load errors are swallowed, so a failed load leaves the picture and imgFile as they
            ' were.
            bmp = GetImgForArray(f)
        Catch ex As Exception
        End Try
        If bmp Is Nothing Then ErrShow("图片无法打开！") : Exit Sub
        PictureBox1.Image = bmp
        imgFile = f
        tolTh.Enabled = True
    End Sub

    Private Sub tolTh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tolTh.Click
        Try
            If GcMode Then
                Dim lrc As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
                File.WriteAllBytes(lrc, gcText)
                GetLrc(lrc)
                ErrShow("歌词替换成功！")
            Else
                Dim cell As DataGridViewCell = FPlay.Itself.DataGridView2.CurrentCell
                ' A target must be an image cell whose ToolTipText holds the file path.
                If Not TypeOf cell Is DataGridViewImageCell OrElse cell.ToolTipText = "" Then
                    ErrShow("须先选中表格图片再浏览并替换！")
                    Exit Sub
                End If
                Dim dest As String = cell.ToolTipText
                Dim ext As String = LCase(Path.GetExtension(dest))
                ' With the same extension, ignoring case, the file is copied byte for byte.
                ' Otherwise the shown image is re-encoded: GIF for a .gif target and JPEG for any
                ' other.
                If ext = LCase(Path.GetExtension(imgFile)) Then
                    File.Copy(imgFile, dest, True)
                Else
                    Using fs As New FileStream(dest, FileMode.Create)
                        PictureBox1.Image.Save(fs, If(ext = ".gif", Imaging.ImageFormat.Gif, Imaging.ImageFormat.Jpeg))
                    End Using
                End If
                cell.Value = ModImgSet.MakeThumbnail(dest, 100, 80)
                FShow.Itself.BackgroundImage = GetImgForArray(dest)
                ErrShow("图片替换成功！")
            End If
            ' Left enabled on failure, so 替换 can be retried.
            tolTh.Enabled = False
        Catch ex As Exception
            ErrShow("替换失败！")
        End Try
    End Sub

    Private Sub StartSeekGc()
        ' Does nothing while a search is running or when no song is current.
        If seeking OrElse curMusic.name = Nothing Then Exit Sub
        seeking = True
        gcText = Nothing
        tolTh.Enabled = False
        TextBox1.Text = "正在搜索歌词，请稍候……"
        Me.Cursor = DhGb
        Dim t As New Thread(AddressOf SeekGc)
        t.SetApartmentState(ApartmentState.STA)
        ' As a background thread it does not keep the process alive after the windows close.
        t.IsBackground = True
        t.Start()
    End Sub

    ' GetGc writes what it finds to the song's .lrc; the result is taken out and the old file put
    ' back, so the song's lyrics change only through 替换.
    Private Sub SeekGc()
        Dim lrc As String = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
        Dim old As Byte() = Nothing
        Try
            ' The existing file is moved aside first, so any .lrc present after GetGc came from
            ' this search.
            If File.Exists(lrc) Then old = File.ReadAllBytes(lrc) : File.Delete(lrc)
            ModWlds.GetGc()
        Catch ex As Exception
        End Try
        Try
            If File.Exists(lrc) Then gcText = File.ReadAllBytes(lrc) : File.Delete(lrc)
            ' The old lyrics are restored and reloaded. Without an old file, the lyric array is
            ' cleared to match the absent file.
            If old IsNot Nothing Then
                File.WriteAllBytes(lrc, old)
                GetLrc(lrc)
            Else
                arrlrcGc = Nothing
            End If
        Catch ex As Exception
        End Try
        Try
            ' Results go back to the UI thread. A window closed during the search skips this.
            If Not IsDisposed Then BeginInvoke(New Action(AddressOf SeekGcEnd))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SeekGcEnd()
        seeking = False
        Me.Cursor = Cursors.Arrow
        If gcText Is Nothing Then
            TextBox1.Text = "没有找到相应的歌词！"
        Else
            ' Decoded with the ANSI code page only for display; gcText keeps the original bytes.
            TextBox1.Text = System.Text.Encoding.Default.GetString(gcText)
            ' If the title changed to picture mode during the search, 替换 stays off.
            tolTh.Enabled = GcMode
        End If
    End Sub
End Class
