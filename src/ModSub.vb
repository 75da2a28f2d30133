Imports System.IO
Imports System.IO.Directory
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Net
Imports System.Threading
Imports System.Text
Imports System.Web.HttpUtility
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports ICSharpCode.SharpZipLib
Imports System.Media
Imports System.Windows.Forms.Application

''' <summary>
''' Plays songs chosen in the FPlay grid and lists, and keeps each song's files in a working folder.
''' Everything centres on the shared curMusic record. GridSelectEnd resets playback state and lets
''' GetMusicInfo parse the song name. It then plays a local, extracted or cached file, or starts an
''' online search, and finishes by starting lyric loading (ReaderGc) and picture loading (ReaderTp).
''' MusicSeekStart, SeekAnotherArtorMusic and Web3_DocumentCompleted turn fetched search pages into
''' a numbered source list in ListT1 and end through SeekEnd. Per-song files sit under DirPath
''' work\&lt;name&gt;\, and Compression or ReCompression pack that folder into
''' music\&lt;name&gt;.zlp after shrinking large JPEGs. Several helpers stream HTTP responses to
''' disk in 1025-byte chunks; some run on worker threads that share curMusic and flags such as
''' blnPlayStart and SeekRun with the UI thread.
''' </summary>
Module ModSub
    Friend Sub ReGetList4Lb()
        Dim curListLb4() As String
        With FPlay.Itself
            .ListBox4.Items.Clear()
            ' FPlay.list4LB holds the whole item list as one comma-separated string, so each
            ' comma-separated piece becomes one ListBox4 item in the original order.
            curListLb4 = FPlay.list4LB.Split(",")
            .ListBox4.Items.AddRange(curListLb4)
            ' The selection is cleared and mnuCkyp disabled, so nothing counts as picked until the
            ' user clicks an item in the rebuilt list.
            .ListBox4.SelectedIndex = -1
            .ListBox4.Visible = True
            curListLb4 = Nothing
            .mnuCkyp.Enabled = False
        End With
    End Sub

    ''' <summary>
    ''' Runs strSql against the database at strData through DataSeek, which leaves its rows in
    ''' MdbTable. The tableName decides how the rows are used. For "music", the song list is laid
    ''' out two per grid row. For "artor", a single match fills the artist fields of curMusic and a
    ''' multi-row result fills the ListL31 picker.
    ''' </summary>
    Friend Sub GetSeekData(ByVal strData As String, ByVal tableName As String, ByVal strSql As String)
        Dim ReadFrom As Boolean
        Dim MdbTableRows As Int16
        Dim i As Integer, tpCall As Integer
        Dim wordSize As SizeF
        Dim tbla As Thread
        Dim GsLbArray() As String
        Dim tempCall As Integer

        With FPlay.Itself
            ' DhGb is shown as the busy cursor for the whole query; every path reaches the Arrow
            ' reset at the end of the With block.
            .Cursor = DhGb

            ReadFrom = DataSeek(strData, tableName, strSql)
            If ReadFrom = True Then
                MdbTableRows = MdbTable.Rows.Count
                If tableName = "music" Then
                    ' The grid holds two songs per row, so the row count is rounded up: 7 records
                    ' give 7 \ 2 + 1 = 4 grid rows, and 8 records give exactly 4.
                    If MdbTableRows Mod 2 = 0 Then
                        tpCall = MdbTableRows \ 2
                    Else
                        tpCall = MdbTableRows \ 2 + 1
                    End If
                    DrawSpaceGrid(tpCall)

                    ' Both arrays get one slot per record, and each entry is built as
                    ' "column0|column1" from the first two fields of the row.
                    ReDim arrAllMusic(MdbTableRows - 1)
                    ReDim arrCurMusic(MdbTableRows - 1)
                    For i = 0 To MdbTableRows - 1
                        MdbRow = MdbTable.Rows(i)
                        arrAllMusic(i) = MdbRow(0)
                        arrAllMusic(i) &= "|" & MdbRow(1)
                    Next i
                    ' arrCurMusic receives a separate copy of the array, so later changes to the
                    ' working list leave the full list in arrAllMusic untouched; WriteToGrid then
                    ' draws the songs.
                    arrCurMusic = CType(arrAllMusic.Clone, String())
                    WriteToGrid()
                ElseIf tableName = "artor" Then
                    ' A single artist row means an exact match: the name and intro text go into
                    ' curMusic. The intro's pixel width in bold 12-point 宋体 is stored in gsjjCd
                    ' for later layout.
                    If MdbTableRows = 1 Then
                        MdbRow = MdbTable.Rows(0)
                        curMusic.gsname = MdbRow(0)
                        curMusic.gsjj = MdbRow(1)
                        wordSize = GetWordSize(curMusic.gsjj, New Font("宋体", 12, FontStyle.Bold))
                        curMusic.gsjjCd = wordSize.Width

                        ' The artist picture is fetched on a separate thread so the query returns
                        ' at once; DownGsPic writes curMusic.gspic when it finishes.
                        tbla = New Thread(AddressOf DownGsPic)
                        tbla.Start()
                    Else
                        ' With several artists, arrGsJj keeps "name-intro" pairs by index, while
                        ' GsLbArray holds only the names shown in ListL31, so a list index maps
                        ' straight to its arrGsJj entry.
                        ReDim arrGsJj(MdbTableRows - 1)
                        ReDim GsLbArray(MdbTableRows - 1)
                        For tempCall = 0 To MdbTableRows - 1
                            MdbRow = MdbTable.Rows(tempCall)
                            arrGsJj(tempCall) = MdbRow(0)
                            GsLbArray(tempCall) = arrGsJj(tempCall)
                            arrGsJj(tempCall) &= "-" & MdbRow(1)
                        Next tempCall

                        .ListL31.Items.Clear()
                        .ListL31.Items.AddRange(GsLbArray)
                        ' ListL31 is stacked directly under ListL21 and sized to fill the rest of
                        ' Panel2, with 5 extra pixels; it then takes ListBox4's place on screen.
                        .ListL31.Height = .Panel2.Height - .ListL11.Height - .ListL21.Height + 5
                        .ListL31.Top = .ListL21.Top + .ListL21.Height
                        .ListL31.SelectedIndex = -1
                        .ListL31.Visible = True
                        .ListBox4.Visible = False
                    End If
                End If

                ' The record count is reported through ErrShow even on success, since it is the
                ' message channel used here.
                ErrShow("记录总数：" & MdbTableRows)
            Else
                ErrShow("没有找到数据！")
                ' An empty music result still draws a one-row blank grid so old songs vanish; a
                ' failed artist lookup leaves the grid as it was.
                If tableName <> "artor" Then
                    DrawSpaceGrid(1)
                End If
            End If

            .Cursor = Cursors.Arrow
        End With
    End Sub

    ''' <summary>
    ''' Derives the archive names from the database path. For example, "data\musi.mdb" becomes
    ''' "data\musi.rar", and JmjmFile is expected to write "data\musime.rar", which is then unzipped
    ''' into DirPath data\. It returns False as soon as either step reports failure.
    ''' </summary>
    Friend Function FileJmJys(ByVal fileName As String) As Boolean
        Dim jmReturn As Boolean
        Dim ZipFile As String = Nothing, rarFile As String

        Try
            rarFile = Replace(fileName, ".mdb", ".rar")
            ' JmjmFile is called with a fixed key string and the "out" direction; its Boolean
            ' result gates the unzip step.
            jmReturn = JmjmFile(rarFile, "33251577", "out")
            If jmReturn = False Then Return False

            ZipFile = Replace(rarFile, ".rar", "me.rar")
            jmReturn = ClsZip.UnZipFile(ZipFile, DirPath & "data\")
            If jmReturn = False Then Return False
        Catch ex As Exception
            ' ZipFile is still Nothing when the failure happened before the "me.rar" name was
            ' built; File.Exists returns False for Nothing, so only a real intermediate file is
            ' removed.
            If System.IO.File.Exists(ZipFile) Then System.IO.File.Delete(ZipFile)
            Beep()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Advances playback to the next cell in selMusicList, the 1-based Collection of selected grid
    ''' cells stored as Points (X = row, Y = column). After the last entry it wraps to the first;
    ''' with entries A, B, C and the current cell at C, playback moves to A.
    ''' </summary>
    Friend Sub PlayNext()
        Dim myMation As String
        Dim myRow As Integer
        Dim myColumn As Integer
        Dim myMx As String
        Dim myIndex As Int16
        Dim selCellBj As Integer
        Dim curSelCell As New Point

        With FPlay.Itself
            If .DataGridView1.CurrentCell Is Nothing Then Exit Sub

            myRow = .DataGridView1.CurrentCell.RowIndex
            myColumn = .DataGridView1.CurrentCell.ColumnIndex

            ' The loop finds the current cell's position in the selection list; only a match sets
            ' curSelCell.
            For selCellBj = 1 To selMusicList.Count
                If selMusicList.Item(selCellBj).x = myRow And selMusicList.Item(selCellBj).y = myColumn Then

                    If selCellBj < selMusicList.Count Then
                        curSelCell = selMusicList.Item(selCellBj + 1)
                    Else
                        curSelCell = selMusicList.Item(1)
                    End If
                    Exit For
                End If
            Next selCellBj

            ' An unset Point equals Nothing, meaning (0,0); that is the value left when the
            ' current cell was not found in the list, and then the player is simply cleared.
            If curSelCell = Nothing Then
                .MPlayer.URL = Nothing
                Exit Sub
            End If

            FPlay.list4Click = False
            FPlay.jbjx = 0
            .DataGridView1.CurrentCell = .DataGridView1.Rows(curSelCell.X).Cells(curSelCell.Y)
            ' Two songs per grid row map a cell to its arrCurMusic slot. The formula assumes song
            ' columns 1 and 3: row 3, column 3 gives 3 * 2 + (3 - 1) / 2 = 7, and row 3, column 1
            ' gives 6.
            myIndex = curSelCell.X * 2 + (curSelCell.Y - 1) / 2
            ' The selected category in ListL11 decides which branch GridSelectEnd takes, so it is
            ' read before the call.
            myMation = .ListL11.Items(.ListL11.SelectedIndex)
            myMx = arrCurMusic(myIndex)
            Call GridSelectEnd(myMx, myMation)
            Call GetGsLb(myMx)
        End With
    End Sub

    ''' <summary>
    ''' Main entry for playing a song. gridValue is the grid text or file path, and mySelect1 is the
    ''' category from ListL11. The method clears all per-song state, fills curMusic through
    ''' GetMusicInfo, and picks a playback source by category. Unless it exits early, it finishes by
    ''' loading lyrics and pictures for the new song.
    ''' </summary>
    Friend Sub GridSelectEnd(ByVal gridValue As String, ByVal mySelect1 As String)
        Dim tempName As String
        Dim FilePath As String, FileName As String
        Dim isTrue As Boolean
        Dim mExcept1 As Exception, mExcept2 As Exception
        Dim ddh As String

        ' Every per-song field is reset before anything else: lyric index, image counter,
        ' foreground image, lyric array and player URL. Without this, data from the previous song
        ' could be drawn over the new one.
        FPlay.jbjx = 0
        SetProcessWorkingSetSize()
        intDqh = -1
        musicImgJs = 0
        FPlay.Itself.MPlayer.URL = Nothing
        playState = WMPLib.WMPPlayState.wmppsReady
        arrlrcGc = Nothing
        FShow.foreImg = Nothing
        FShow.blnPartStart = False

        blnPlayStart = False
        FPlay.Itself.mnuBjZm.Enabled = False
        FPlay.Itself.mnuCancel.Enabled = False
        FPlay.Itself.ListT1.Items.Clear()
        FPlay.Itself.Cursor = DhGb
        blnShowYp = False
        FShow.Itself.Panel1.Visible = False

        ' GetMusicInfo sets curMusic.name and creates the song's work folder; on failure the
        ' method stops with the delete menu enabled, so the user can remove the bad entry.
        isTrue = GetMusicInfo(gridValue)
        If isTrue = False Then
            FPlay.Itself.Cursor = Cursors.Arrow
            FPlay.Itself.mnuDelMusic.Enabled = True
            Exit Sub
        End If
        ' Three sources: "本地音乐" plays a file from disk, "音乐搜索" only resumes the player, and every
        ' other category looks in the work folder or searches online.
        If mySelect1 = "本地音乐" Then
            If LCase(Right(gridValue, 3)) = "zlp" Then
                '#############################
                '不再解压到music目录，改为work目录
                '#############################
                tempName = Mid(gridValue, gridValue.LastIndexOf("\") + 2)
                tempName = Mid(tempName, 1, InStr(tempName, ".") - 1)
                FilePath = DirPath & "work\" & tempName
                If System.IO.Directory.Exists(FilePath) = False Then System.IO.Directory.CreateDirectory(FilePath)
                isTrue = ClsZip.UnZipFile(gridValue, FilePath) ' .zlp文件解压到work\音乐目录
                If isTrue Then
                    ' MP3 is preferred over WMA; if neither exists after extraction, curMusic.link
                    ' stays Nothing, as GetMusicInfo left it.
                    FileName = FilePath & "\" & tempName & ".mp3"
                    If System.IO.File.Exists(FileName) = False Then FileName = FilePath & "\" & tempName & ".wma"
                    If System.IO.File.Exists(FileName) Then curMusic.link = FileName
                End If
            Else
                curMusic.link = gridValue

                Try
                    ' A copy of a plain local file is placed in work\<name>\ under the song name
                    ' with the original 4-character extension, e.g. ".mp3". Copy errors, including
                    ' an existing target, are ignored because playback uses the original path.
                    ddh = DirPath & "work\" & curMusic.name & "\" & curMusic.name & Right(curMusic.link, 4)
                    System.IO.File.Copy(curMusic.link, ddh)
                Catch mExcept1
                End Try

            End If

            FPlay.Itself.MPlayer.URL = curMusic.link
            FPlay.Itself.MPlayer.Ctlcontrols.play()

        ElseIf mySelect1 = "音乐搜索" Then

            FPlay.Itself.MPlayer.Ctlcontrols.play()

        Else
            ' Lookup order: work\name\name.mp3, then work\name\name.wma, then the flat
            ' work\name.mp3 and work\name.wma. FileDownWjd saves prefetched songs in that flat
            ' form. The last candidate is kept even if missing, and the Exists test below decides.
            gridValue = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".mp3"
            If System.IO.File.Exists(gridValue) = False Then
                gridValue = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".wma"
                If System.IO.File.Exists(gridValue) = False Then
                    gridValue = DirPath & "work\" & curMusic.name & ".mp3"
                    If System.IO.File.Exists(gridValue) = False Then
                        gridValue = DirPath & "work\" & curMusic.name & ".wma"
                    End If
                End If
            End If

            If System.IO.File.Exists(gridValue) Then
                curMusic.link = gridValue
                blnPlayStart = False
                FPlay.Itself.MPlayer.URL = curMusic.link
                FPlay.Itself.MPlayer.Ctlcontrols.play()
                Try
                    ' A song found in the flat work folder is copied into its own folder, so
                    ' Compression and ReaderTp, which only look inside work\name\, can find it.
                    ddh = DirPath & "work\" & curMusic.name & "\" & curMusic.name & Right(curMusic.link, 4)
                    System.IO.File.Copy(curMusic.link, ddh)
                Catch mExcept2
                End Try

            ElseIf netLinkPing Then
                ErrShow("开始搜索网络资源，请稍候！")
                FPlay.Itself.mnuCancel.Enabled = True
                Call MusicSeekStart()

            Else
                ' FShow is taken off TopMost so the message box is not hidden behind it.
                If FPlay.Itself.mnuSczq.Checked = True Then FShow.Itself.TopMost = False
                MsgBox("网络可能有问题，不能播放在线音乐，", vbInformation, "提示")
                FPlay.Itself.Cursor = Cursors.Arrow
                Exit Sub
            End If
        End If

        ' Lyrics and pictures are requested only after a source is chosen, because ReaderGc builds
        ' the lyric path from curMusic.link.
        ReaderGc()
        ReaderTp()
    End Sub

    Friend Sub GetYpFile()
        Dim ypFile As String = Nothing
        Dim localFile As String = Nothing

        ' FPlay.ypcd selects the score source: the "本地" values read a cached GIF or JPG from the
        ' song folder, and the "网络" values name a file under MYNET yp/ plus the local path it is
        ' cached to.
        Select Case FPlay.ypcd
            Case "本地G"
                ypFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".gif"
            Case "本地J"
                ypFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".jpg"
            Case "网络G"
                ypFile = MYNET & "yp/" & curMusic.name & ".gif"
                localFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".gif"
            Case "网络J"
                ypFile = MYNET & "yp/" & curMusic.name & ".jpg"
                localFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".jpg"

        End Select

        If Mid(FPlay.ypcd, 1, 2) = "本地" Then
            Dim ImgBack As Bitmap
            ' The image passes through DrawTransImage2 using the current nuDown1 value; a Nothing
            ' result disables both nuDown controls so no score adjustments are offered.
            ImgBack = GetImgForArray(ypFile)
            ImgBack = DrawTransImage2(ImgBack, FShow.Itself.nuDown1.Value)
            If ImgBack Is Nothing Then
                FShow.Itself.nuDown1.Enabled = False
                FShow.Itself.nuDown2.Enabled = False
            Else
                ' ypImg gets its own copy, so the working bitmap can be disposed at once.
                ypImg = ImgBack.Clone
                ImgBack.Dispose()
                ImgBack = Nothing

                FShow.Itself.nuDown1.Enabled = True
                FShow.Itself.nuDown2.Enabled = True
            End If
        ElseIf Mid(FPlay.ypcd, 1, 2) = "网络" Then
            Dim myResponse As System.Net.HttpWebResponse
            Dim myrequest As System.Net.HttpWebRequest
            Dim totalLength As Long
            Dim readBuf() As [Byte]
            Dim readLen As Integer
            Dim myReadStream As System.IO.Stream
            Dim myWriteStream As System.IO.Stream
            Dim DownLength As Long
            Dim isDown As Boolean
            Dim mExcept As Exception
            Dim myFile As System.IO.FileInfo


            ' The score is downloaded only when no cached copy exists, so each song is fetched
            ' once.
            If System.IO.File.Exists(localFile) = False Then
                Try
                    myrequest = System.Net.HttpWebRequest.Create(ypFile)
                    myrequest.Timeout = 10000
                    myResponse = myrequest.GetResponse()
                    totalLength = myResponse.ContentLength
                    ' A ContentLength of -1 means the server sent no length; the progress bar
                    ' needs a maximum, so this counts as a failed download.
                    If totalLength = -1 Then
                        ErrShow("乐谱下载失败！")
                        isDown = False
                    Else
                        FPlay.Itself.ProgressBar1.Value = 10
                        FPlay.Itself.ProgressBar1.Visible = True
                        FPlay.Itself.ProgressBar1.Maximum = totalLength
                        myReadStream = myResponse.GetResponseStream()
                        myWriteStream = New System.IO.FileStream(localFile, System.IO.FileMode.Create)
                        DownLength = 0
                        ' ReDim readBuf(1024) gives 1025 bytes. Each Read returns up to that many,
                        ' and the bar shows bytes received against ContentLength.
                        ReDim readBuf(1024)
                        readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
                        While (readLen > 0)
                            DownLength = readLen + DownLength
                            myWriteStream.Write(readBuf, 0, readLen)
                            FPlay.Itself.ProgressBar1.Value = DownLength
                            readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
                        End While

                        myWriteStream.Close()
                        myReadStream.Close()

                        isDown = True
                    End If
                Catch mExcept
                    ' Streams opened before the failure are closed so the partly written file is
                    ' not left locked.
                    If myWriteStream IsNot Nothing Then myWriteStream.Close()
                    If myReadStream IsNot Nothing Then myReadStream.Close()
                    ErrShow("乐谱下载失败！")
                    isDown = False
                End Try
                ' The bar is hidden whenever the length was not -1. That includes a request that
                ' failed before any length was read, because totalLength is then still 0.
                If totalLength <> -1 Then
                    FPlay.Itself.ProgressBar1.Value = 0
                    FPlay.Itself.ProgressBar1.Visible = False
                End If
            End If
            '=========================================
            If System.IO.File.Exists(localFile) Then
                myFile = New System.IO.FileInfo(localFile)
                ' A file of 10000 bytes or less is treated as damaged and deleted, so the next
                ' call tries the download again.
                If myFile.Length > 10000 Then
                    FShow.Itself.Panel1.Visible = True

                    Dim ImgBack As Bitmap
                    ImgBack = GetImgForArray(localFile)
                    ImgBack = DrawTransImage2(ImgBack, FShow.Itself.nuDown1.Value)
                    ypImg = ImgBack.Clone
                    ImgBack.Dispose()
                    ImgBack = Nothing

                    FShow.Itself.nuDown1.Enabled = True
                    FShow.Itself.nuDown2.Enabled = True
                Else
                    ErrShow("乐谱文件损坏！")
                    FShow.Itself.nuDown1.Enabled = False
                    FShow.Itself.nuDown2.Enabled = False

                    Try
                        System.IO.File.Delete(localFile)
                    Catch mExcept
                    End Try

                End If
            Else
                FShow.Itself.nuDown1.Enabled = False
                FShow.Itself.nuDown2.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches online for other versions of the current song. It stops playback and locks the
    ''' lists while the search runs. It fetches page 1 of the search results for curMusic.name, and
    ''' GetMusicLink turns the HTML into candidate links. On success ListT1 lists the sources and
    ''' the artist's details are reloaded from the local database.
    ''' </summary>
    Friend Sub SeekAnotherArtorMusic()
        Dim MusicWebAddress As String
        Dim isTrue As Boolean
        Dim Encword As String
        Dim deepfine As Int32
        Dim sHtmlCode As String, myAddress As String, mySql As String
        Dim tempCall As Int32

        With FPlay.Itself
            .Cursor = DhGb
            .DataGridView1.Enabled = False
            intDqh = -1
            blnPlayStart = False
            .MPlayer.Ctlcontrols.stop()
            .MPlayer.URL = Nothing
            '=================================================
            .mnuCancel.Enabled = True
            .mnuMusic.Enabled = False
            .ProgressBar1.Visible = True
            .ProgressBar1.Value = 10
            '禁用左侧ListBox=================================
            .ListL11.Enabled = False
            .ListL21.Enabled = False
            .ListL31.Enabled = False
            .DataGridView1.Enabled = False

            ' The title is URL-encoded as GB2312 bytes and upper-cased when GetWordType returns
            ' True for the name.
            Encword = UrlEncode(curMusic.name, Encoding.GetEncoding("GB2312"))
            If GetWordType(curMusic.name) Then Encword = UCase(Encword)

            ' Main links from a previous search are cleared, so GetMusicLink fills the collection
            ' only from this page.
            collMusicMainLink.Clear()
            deepfine = 1
            MusicWebAddress = "http://cgi.music.soso.com/fcgi-bin/m.q?w=" & Encword & "&p=" & deepfine.ToString & "&source=1&t=0"

            .ProgressBar1.Value = 20
            sHtmlCode = ReadWebCode(MusicWebAddress)
            .ProgressBar1.Value = 50
            isTrue = GetMusicLink(sHtmlCode)
            .ProgressBar1.Value = 70
            If isTrue = True Then
                blnPlayStart = False
                .ListT1.Visible = False
                .ListT1.Items.Clear()
                ' ListT1 shows one entry per found link, numbered "1" to n, followed by a final
                ' "B" entry; the first entry starts selected.
                For tempCall = 1 To collMusicLinkLb.Count
                    .ListT1.Items.Add(tempCall.ToString)
                Next tempCall
                .ListT1.Items.Add("B")
                .ListT1.SelectedIndex = 0
                .ListT1.Enabled = True
                .ListT1.Visible = True

                .ProgressBar1.Value = 80
                Call SeekEnd(False, True)
                .Cursor = Cursors.Arrow
                .ProgressBar1.Value = 100

                '=================================
                myAddress = DirPath & "data\musi.mdb"
                ' Single quotes in the artist name are doubled so the SQL literal stays intact:
                ' O'Neil becomes 'O''Neil'.
                mySql = "select MArtor,MInfor from artor where (MArtor='" & Replace(curMusic.gsname, "'", "''") & "')"
                Call GetSeekData(myAddress, "artor", mySql)
            Else
                blnPlayStart = False
                blnSeekStart = False
                .ListT1.Items.Clear()
                .ListT1.Items.Add("B")
                .ListT1.SelectedIndex = 0
                .ListT1.Enabled = True
                SeekEnd(True, False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Empties the work folder (every subfolder, then every top-level file) and the picture\tempImg
    ''' files. It then removes up.txt, AutoMV.txt and the data\musi.mdb file queried by
    ''' SeekAnotherArtorMusic. Each delete has its own Try, so one locked file does not stop the
    ''' rest.
    ''' </summary>
    Friend Sub DeleteWorkDirectory()
        Dim workDir As String = DirPath & "work"
        Dim delPath As String
        Dim delExp As Exception

        If System.IO.Directory.Exists(workDir) Then
            For Each delPath In My.Computer.FileSystem.GetDirectories(workDir)
                Try
                    System.IO.Directory.Delete(delPath, True)
                Catch delExp
                    'Delete failed
                End Try
            Next
            For Each delPath In My.Computer.FileSystem.GetFiles(workDir)
                Try
                    System.IO.File.Delete(delPath)
                Catch delExp
                    'Delete failed
                End Try
            Next
        End If

        workDir = DirPath & "picture\tempImg"
        For Each delPath In My.Computer.FileSystem.GetFiles(workDir)
            Try
                System.IO.File.Delete(delPath)
            Catch delExp
                'Delete failed
            End Try
        Next

        ' The three single files share one Try, so a failure on one skips the deletes after it.
        Try
            workDir = DirPath & "up.txt"
            If System.IO.File.Exists(workDir) Then System.IO.File.Delete(workDir)

            workDir = DirPath & "AutoMV.txt"
            If System.IO.File.Exists(workDir) Then System.IO.File.Delete(workDir)

            workDir = DirPath & "data\musi.mdb"
            If System.IO.File.Exists(workDir) Then System.IO.File.Delete(workDir)
        Catch delExp
            'Delete failed
        End Try
    End Sub

    ''' <summary>
    ''' Writes a smaller JPEG of SourcePic to CompresPic and returns True. Images larger than 1000
    ''' pixels on either side are scaled so the longer side is 1000. A JPEG at quality 70 is written
    ''' only when the source file is over 100 KB. Smaller files still return True without writing
    ''' CompresPic, so callers must check that the output exists.
    ''' </summary>
    Public Function ImgCompression(ByVal SourcePic As String, ByVal CompresPic As String) As Boolean
        If Not System.IO.File.Exists(SourcePic) Then Return False

        Dim scanFileLen As System.IO.FileInfo
        Dim bm As Image
        Dim img As Image
        Dim photoHei, photoWid As Integer

        bm = GetImgForArray(SourcePic)
        If bm Is Nothing Then Return False

        ' The aspect ratio is kept: a 3000 x 2000 image (width x height) gives bili = 3, so it
        ' becomes 1000 x 667; a 900 x 1800 image becomes 500 x 1000.
        If bm.Height > 1000 Or bm.Width > 1000 Then
            Dim bili As Double
            If bm.Height > bm.Width Then
                bili = bm.Height / 1000
                photoWid = CInt(bm.Width / bili)
                photoHei = 1000
            Else
                photoWid = 1000
                bili = bm.Width / 1000
                photoHei = CInt(bm.Height / bili)
            End If
            img = MakeThumbnail(SourcePic, photoWid, photoHei)
        Else
            img = bm
        End If

        scanFileLen = New System.IO.FileInfo(SourcePic)
        ' The size test uses the source file length in thousands of bytes, so a 150000-byte file
        ' (150) is re-encoded and a 90000-byte file is not.
        If (scanFileLen.Length / 1000) > 100 Then
            Dim ImgCodec As ImageCodecInfo
            Dim ImgEncoders() As ImageCodecInfo
            ImgEncoders = ImageCodecInfo.GetImageEncoders()
            Dim ImgPictureBitmap As Bitmap
            Dim ImgEncoderParams As EncoderParameters
            Dim ImgCodecInfo As ImageCodecInfo = Nothing
            ImgPictureBitmap = New Bitmap(img)
            ImgEncoderParams = New EncoderParameters
            ' The installed JPEG encoder is located by its MIME type among all GDI+ encoders.
            For Each ImgCodec In ImgEncoders
                If ImgCodec.MimeType = "image/jpeg" Then
                    ImgCodecInfo = ImgCodec
                    Exit For
                End If
            Next
            ' A new EncoderParameters holds exactly one slot, which carries the quality setting of
            ' 70.
            ImgEncoderParams.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, CType(70, Long))
            ImgPictureBitmap.Save(CompresPic, ImgCodecInfo, ImgEncoderParams)
            ImgPictureBitmap.Dispose()
        End If
        img.Dispose()
        bm.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Packs the current song's work folder into music\&lt;name&gt;.zlp. The method exits unless
    ''' work\name\ holds the song's MP3 or WMA. With no package yet, it needs at least 5 JPEGs,
    ''' shrinks each one and zips the folder. With an existing package, it rebuilds only when the
    ''' audio or lyric hash differs from the one recorded in curMusic.
    ''' </summary>
    Friend Sub Compression()
        Dim ZlpFile As String
        Dim WorkDir As String
        Dim dingDir As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim dingFile(), dingFile1 As String
        Dim isTrue As Boolean
        Dim fileJs As Integer
        Dim mMp3File As String
        Dim expZip As Exception
        Dim lrcFile As String
        Dim zlplgcode, lrchxc As String
        Dim reCreateZlp As Boolean
        Dim expDelZlp As Exception
        Dim expCopy As Exception
        '=================================================
        mMp3File = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".mp3"
        If System.IO.File.Exists(mMp3File) = False Then
            mMp3File = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".wma"
            If System.IO.File.Exists(mMp3File) = False Then Exit Sub
            '=================================================
        End If

        WorkDir = DirPath & "work\" & curMusic.name
        ZlpFile = DirPath & "music\" & curMusic.name & ".zlp"
        If System.IO.File.Exists(ZlpFile) = False Then
            If System.IO.Directory.Exists(WorkDir) Then

                ' Fewer than 5 pictures means the folder is not complete enough to package, so no
                ' .zlp is made yet.
                If GetFileNum(WorkDir, "jpg") < 5 Then Exit Sub

                dingDir = My.Computer.FileSystem.GetFiles(WorkDir, FileIO.SearchOption.SearchTopLevelOnly, "*.jpg")

                ReDim dingFile(dingDir.Count)
                For fileJs = 0 To dingDir.Count - 1
                    ' Each image is compressed into a sibling file with "p" appended (a.jpg
                    ' becomes a.jpgp), which then replaces the original.
                    dingFile1 = dingDir(fileJs) & "p"
                    isTrue = ImgCompression(dingDir(fileJs), dingFile1)
                    ' The swap happens only when ImgCompression actually wrote output, which it
                    ' does only for sources over 100 KB.
                    If isTrue AndAlso System.IO.File.Exists(dingFile1) Then
                        Try
                            System.IO.File.Delete(dingDir(fileJs))
                            System.IO.File.Copy(dingFile1, dingDir(fileJs))
                            System.IO.File.Delete(dingFile1)
                        Catch expCopy
                            ' On a failed swap the temporary file is removed so no stray .jpgp
                            ' files get zipped.
                            System.IO.File.Delete(dingFile1)
                        End Try
                    End If
                Next fileJs

                Try
                    isTrue = ClsZip.ZipDir(WorkDir, ZlpFile)
                Catch expZip
                End Try
            Else

                ' A missing work folder for a song that is playing is treated as a broken install:
                ' after the message, End terminates the whole application.
                If FPlay.Itself.mnuSczq.Checked = True Then FShow.Itself.TopMost = False
                MsgBox("【work】目录损坏，需要重新安装！", vbInformation, "提示")
                If FPlay.Itself.mnuSczq.Checked = True Then FShow.Itself.TopMost = True
                End
            End If
        Else

            ' curMusic.yyhxc and gchxc hold the audio and lyric hashes recorded for the package. A
            ' song without a lyric file compares Nothing against the stored lyric hash.
            zlplgcode = GetFileHashCode(mMp3File)
            lrcFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
            lrchxc = Nothing
            If System.IO.File.Exists(lrcFile) Then lrchxc = GetFileHashCode(lrcFile)

            If lrchxc <> curMusic.gchxc OrElse zlplgcode <> curMusic.yyhxc Then
                Try
                    System.IO.File.Delete(ZlpFile)
                    reCreateZlp = ClsZip.ZipDir(WorkDir, ZlpFile)
                Catch expDelZlp
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike Compression, this always deletes the existing package before rebuilding it. It needs
    ''' at least 10 JPEGs, and the progress bar steps by 5 per image, capped at 95.
    ''' </summary>
    Friend Sub ReCompression()  '从压缩包中导出后，必须重新压缩一下
        Dim ZlpFile, WorkDir As String
        Dim dingDir As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim dingFile1, dingFile() As String, isTrue As Boolean
        Dim fileJs As Integer
        Dim expCopy As Exception, reY As Boolean, expReM As Exception

        With FPlay.Itself
            .ProgressBar1.Value = 0
            .ProgressBar1.Visible = True
            WorkDir = DirPath & "work\" & curMusic.name
            ZlpFile = DirPath & "music\" & curMusic.name & ".zlp"
            If System.IO.File.Exists(ZlpFile) Then System.IO.File.Delete(ZlpFile)
            .ProgressBar1.Value = 10
            If System.IO.Directory.Exists(WorkDir) Then

                ' With fewer than 10 pictures the bar is hidden and the method returns before any
                ' zipping.
                If GetFileNum(WorkDir, "jpg") < 10 Then .ProgressBar1.Value = 0 : .ProgressBar1.Visible = False : Exit Sub

                dingDir = My.Computer.FileSystem.GetFiles(WorkDir, FileIO.SearchOption.SearchTopLevelOnly, "*.jpg")

                ReDim dingFile(dingDir.Count)
                For fileJs = 0 To dingDir.Count - 1
                    dingFile1 = dingDir(fileJs) & "p"
                    isTrue = ImgCompression(dingDir(fileJs), dingFile1)
                    ' Steps of 5 from 10 stop at 95, so folders with many images keep the bar at
                    ' 95 until zipping ends, when it jumps to 100.
                    If .ProgressBar1.Value < 95 Then .ProgressBar1.Value += 5
                    ' The swap depends only on the temporary file existing, not on isTrue; that
                    ' file exists only after a real re-encode.
                    If System.IO.File.Exists(dingFile1) Then
                        Try
                            System.IO.File.Delete(dingDir(fileJs))
                            System.IO.File.Copy(dingFile1, dingDir(fileJs))
                            System.IO.File.Delete(dingFile1)
                        Catch expCopy
                            System.IO.File.Delete(dingFile1)
                        End Try
                    End If
                Next fileJs

                Try
                    reY = ClsZip.ZipDir(WorkDir, ZlpFile)
                Catch expReM
                End Try

                .ProgressBar1.Value = 100
            Else

                If FPlay.Itself.mnuSczq.Checked = True Then FShow.Itself.TopMost = False
                MsgBox("【work】目录损坏，需要重新安装！", vbInformation, "提示")
                If FPlay.Itself.mnuSczq.Checked = True Then FShow.Itself.TopMost = True

                End
            End If

            .ProgressBar1.Value = 0
            .ProgressBar1.Visible = False
        End With
    End Sub

    ''' <summary>
    ''' Resets every curMusic field and sets ImgAllNum to 20, then derives the song and artist names
    ''' from the grid value. The folder path and extension are stripped, and the text is split at
    ''' the first "-". For example, "C:\m\Moon-Li.mp3" gives name "Moon", with artist "Li" under
    ''' "本地音乐" and "任意歌手" under other categories. It then creates the song's work folder.
    ''' </summary>
    Function GetMusicInfo(ByVal curMusicStr As String) As Boolean
        Dim myPoint As Short
        Dim gsUn As String

        curMusic.name = Nothing
        curMusic.next_name = Nothing
        curMusic.gsname = Nothing
        curMusic.gsjj = Nothing
        curMusic.gspic = Nothing
        curMusic.yysc = 0
        curMusic.dqjd = 0
        curMusic.link = Nothing
        curMusic.next_link = Nothing
        curMusic.yyhxc = Nothing
        curMusic.gchxc = Nothing
        ImgAllNum = 20

        curMusic.music_download = False
        curMusic.next_musicDown = False

        ' InStrRev returns the 1-based position of the last backslash, so Mid from position + 1 is
        ' the bare file name; a value without a backslash is used whole.
        myPoint = InStrRev(curMusicStr, "\")
        gsUn = Nothing
        If myPoint > 0 Then
            gsUn = Mid(curMusicStr, myPoint + 1)
        Else
            gsUn = curMusicStr
        End If

        ' Only the text before the first dot is kept, so "A.B.mp3" gives "A".
        myPoint = InStr(gsUn, ".")
        If myPoint > 0 Then gsUn = Mid(gsUn, 1, myPoint - 1)

        myPoint = InStr(gsUn, "-")
        If myPoint > 0 Then
            If FPlay.Itself.ListL11.Items(FPlay.Itself.ListL11.SelectedIndex) = "本地音乐" Then
                curMusic.gsname = Trim(Mid(gsUn, myPoint + 1))
            Else
                curMusic.gsname = "任意歌手"
            End If

            gsUn = Trim(Mid(gsUn, 1, myPoint - 1))
        End If

        '=================================================================================================
        curMusic.name = gsUn

        Dim isTrue As Boolean
        ' When the folder is ready, a.gif is fetched on a background thread if it is missing, and
        ' SetMusicFont sizes the title font for the new name.
        isTrue = CreatMusicDirectory(curMusic.name)
        If isTrue Then
            Dim lpPath As String = DirPath & "work\" & curMusic.name & "\a.gif"
            If System.IO.File.Exists(lpPath) = False Then
                Dim tpWork As New Thread(AddressOf DownGifBackImg)
                tpWork.Start()
            End If

            SetMusicFont()

            Return True
        Else
            '#################
            If System.IO.File.Exists(ZlpFile) = False Then
                ' A folder that cannot be created fails the song only when no ZlpFile package
                ' exists; otherwise the method still returns True.
                If FPlay.Itself.mnuSczq.Checked = True Then FShow.Itself.TopMost = False
                MsgBox("此音乐有问题不能播放！", vbInformation, "提示")
                If FPlay.Itself.mnuSczq.Checked = True Then FShow.Itself.TopMost = True
                SeekEnd(False, False)
                Return False
            End If
            '#################
        End If

        Return True
    End Function

    ''' <summary>
    ''' Counts plays in music\musicList.txt, which holds one "count,name" line per song. The current
    ''' song's count goes up by one ("4,Moon" becomes "5,Moon"), or a new "1,name" line is added.
    ''' The whole file is rewritten each time.
    ''' </summary>
    Friend Sub ReClickNum()
        Dim listTxt As String
        Dim reader As StreamReader
        Dim writer As StreamWriter
        Dim reVal As String, repoint As Integer
        Dim lyyy As ArrayList
        Dim tempInd As Integer

        listTxt = DirPath & "music\musicList.txt"
        If System.IO.File.Exists(listTxt) = False Then
            ' First use: the file is created with the current song as its only line.
            writer = New StreamWriter(listTxt, False, Encoding.Default)
            writer.Write("1," & curMusic.name)
            writer.Close()
        Else
            reader = New StreamReader(listTxt, System.Text.Encoding.GetEncoding("gb2312"))
            Dim instring As String
            lyyy = New ArrayList
            Do While True
                instring = reader.ReadLine()
                ' Reading stops at end of file or at the first empty line.
                If instring = "" Or instring = Nothing Then Exit Do

                ' The name is everything after the first comma and must match curMusic.name
                ' exactly; Val turns the text before the comma into the count.
                repoint = InStr(instring, ",")
                If Mid(instring, repoint + 1) = curMusic.name Then
                    reVal = Mid(instring, 1, repoint - 1)
                    reVal = (Val(reVal) + 1).ToString
                    instring = reVal & "," & curMusic.name
                End If
                lyyy.Add(instring)
            Loop
            reader.Close()

            writer = New StreamWriter(listTxt, False, Encoding.Default)
            If lyyy.Count > 0 Then
                For tempInd = 0 To lyyy.Count - 1
                    writer.WriteLine(lyyy(tempInd))
                Next tempInd
            End If
            ' reVal is set only when the song's line was found and counted above.
            If reVal = Nothing Then writer.WriteLine("1," & curMusic.name)

            writer.Close()

        End If
    End Sub

    ''' <summary>
    ''' Online search for curMusic.name. It fetches page 1 of the search results and lets
    ''' GetMusicLink extract source links into collMusicLinkLb. It then lists them in ListT1 as
    ''' "1".."n" plus "B" and hands over to SeekEnd. If no links are found, it tries a WMA under
    ''' MYNET music/ and plays it directly.
    ''' </summary>
    Friend Sub MusicSeekStart()
        Dim myWebAddress As String
        Dim isTrue As Boolean
        Dim myEnc As String
        Dim myDeep As Integer
        Dim myHtml As String
        Dim tempCall As Integer, mExc As Exception
        Dim myUri As String

        With FPlay.Itself
            .mnuCancel.Enabled = True
            .mnuMusic.Enabled = False
            .ProgressBar1.Visible = True
            .ProgressBar1.Value = 10
            '禁用左侧ListBox=================================
            .ListL11.Enabled = False
            .ListL21.Enabled = False
            .ListL31.Enabled = False
            .DataGridView1.Enabled = False
            .MPlayer.URL = Nothing

            ' The name is encoded as GB2312 bytes for the query string and upper-cased when
            ' GetWordType returns True.
            myEnc = UrlEncode(curMusic.name, Encoding.GetEncoding("GB2312"))
            If GetWordType(curMusic.name) Then myEnc = UCase(myEnc)

            collMusicMainLink.Clear()
            myDeep = 1
            myWebAddress = "http://cgi.music.soso.com/fcgi-bin/m.q?w=" & myEnc & "&p=" & myDeep.ToString & "&source=1&t=0"

            myHtml = ReadWebCode(myWebAddress)
            .ProgressBar1.Value = 50
            isTrue = GetMusicLink(myHtml)
            .ProgressBar1.Value = 65

            If isTrue = True Then
                blnPlayStart = False
                .ListT1.Visible = False
                .ListT1.Items.Clear()
                For tempCall = 1 To collMusicLinkLb.Count
                    .ListT1.Items.Add(tempCall.ToString)
                Next tempCall
                .ListT1.Items.Add("B")
                .ListT1.SelectedIndex = 0
                .ListT1.Enabled = True
                .ListT1.Visible = True

                .ProgressBar1.Value = 80

                ' In the "音乐搜索" category the grid arrays shrink to this single song, and cell
                ' (0,0) is registered as the only selection under key "1".
                If .ListL11.Items(.ListL11.SelectedIndex) = "音乐搜索" Then
                    ReDim arrAllMusic(0)
                    ReDim arrCurMusic(0)
                    arrAllMusic(0) = curMusic.name
                    arrCurMusic(0) = curMusic.name
                    ' Collection.Add throws when key "1" already exists, so repeated searches keep
                    ' one entry; that exception is swallowed.
                    Try
                        selMusicList.Add(New Point(0, 0), "1")
                    Catch mExc
                    End Try
                End If

                Call SeekEnd(False, True)
                .Cursor = Cursors.Arrow
                .ProgressBar1.Value = 100
            Else
                ' Fallback source: a WMA of the same name under MYNET music/, played only if
                ' UrlIsExist confirms it.
                myUri = MYNET & "music/" & curMusic.name & ".wma"
                isTrue = UrlIsExist(myUri)
                If isTrue Then
                    curMusic.link = myUri
                    .MPlayer.URL = curMusic.link
                    .MPlayer.Ctlcontrols.play()
                Else
                    ErrShow("音乐未找到！")
                    Call SeekEnd(False, True)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Completion handler for a search browser; it does nothing unless blnSeekStart is set. A page
    ''' with 1 to 35 links is treated as a result page and scanned for audio links. Pages with more
    ''' links, or none, are treated as index pages: their main links are gathered once and then
    ''' visited one by one. The browser is finally blanked and the control named "myWeb3" is removed
    ''' from FPlay.
    ''' </summary>
    Private Sub Web3_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        If blnSeekStart = False Then Exit Sub
        Dim scount As Integer
        Dim sHref As String
        Dim shpos As Int16
        Dim Tstr As String
        Dim intloop As Integer
        Dim spos As Int16
        Dim listInd As Integer
        Dim isTrue As Boolean

        ' A URL that differs from the document's own URL belongs to a frame or sub-document
        ' finishing; it only nudges the progress bar, keeping it below 100.
        If e.Url <> sender.Document.Url Then
            If FPlay.Itself.ProgressBar1.Value < 99 Then FPlay.Itself.ProgressBar1.Value = FPlay.Itself.ProgressBar1.Value + 1
        Else
            sHref = Nothing
            scount = sender.Document.Links.Count
            If scount <= 35 AndAlso scount > 0 Then
                collMusicLinkLb.Clear()
                shpos = FPlay.Itself.ProgressBar1.Value
                For intloop = 0 To scount - 1
                    ' The progress bar advances per link only while nothing is playing, so a
                    ' running song's display is not disturbed.
                    If playState = WMPLib.WMPPlayState.wmppsPlaying Then
                    Else
                        shpos = shpos + 1 : FPlay.Itself.ProgressBar1.Value = shpos
                    End If
                    sHref = sender.Document.Links.Item(intloop).GetAttribute("href")
                    If Right(sHref, 1) = "?" Then
                        sHref = Mid(sHref, 1, sHref.Length - 1)
                    Else
                        spos = InStr(sHref, "?")
                        If spos > 0 Then sHref = Mid(sHref, 1, spos - 1)
                    End If

                    Tstr = LCase(Right(sHref, 4))
                    ' WMA links are always kept; MP3 links are kept unless they point at one
                    ' excluded fixed host.
                    If Tstr = ".wma" OrElse (Tstr = ".mp3" AndAlso InStr(sHref, "http://61.163.120.49") = 0) Then
                        collMusicLinkLb.Add(sHref)
                    End If
                Next intloop

                ' When this result page gave no audio links, the counter moves on to the next main
                ' link. Once it passes the number of main links and nothing is playing, the search
                ' ends with only "B" in ListT1.
                If collMusicLinkLb.Count = 0 Then
                    collMusicMainLinkJs = collMusicMainLinkJs + 1
                    If collMusicMainLinkJs > collMusicMainLink.Count Then
                        If playState <> WMPLib.WMPPlayState.wmppsPlaying Then
                            blnPlayStart = False
                            blnSeekStart = False
                            FPlay.Itself.ListT1.Items.Clear()
                            FPlay.Itself.ListT1.Items.Add("B")
                            FPlay.Itself.ListT1.SelectedIndex = 0
                            FPlay.Itself.ListT1.Enabled = True
                            SeekEnd(True, False)
                        ElseIf collMusicMainLinkJs <= collMusicMainLink.Count Then
                            sender.Navigate(collMusicMainLink(collMusicMainLinkJs))
                            If playState <> WMPLib.WMPPlayState.wmppsPlaying Then
                                ErrShow("正在另取第 " & collMusicMainLinkJs.ToString & " 个页面查找！")
                                FPlay.Itself.ProgressBar1.Value = 70
                            End If
                        End If
                    Else
                        ' Links were found: ListT1 gets "1".."n" plus "B". In the "音乐搜索" category
                        ' the grid arrays become this one song and playback starts from
                        ' curMusic.link.
                        blnPlayStart = False
                        blnSeekStart = False
                        FPlay.Itself.ListT1.Visible = False
                        FPlay.Itself.ListT1.Items.Clear()
                        For listInd = 1 To collMusicLinkLb.Count
                            FPlay.Itself.ListT1.Items.Add(listInd.ToString)
                        Next listInd
                        FPlay.Itself.ListT1.Items.Add("B")
                        FPlay.Itself.ListT1.SelectedIndex = 0
                        FPlay.Itself.ListT1.Enabled = True

                        FPlay.Itself.ProgressBar1.Value = 80
                        If FPlay.Itself.ListL11.Items(FPlay.Itself.ListL11.SelectedIndex) = "音乐搜索" Then
                            ReDim arrAllMusic(0)
                            ReDim arrCurMusic(0)
                            arrAllMusic(0) = curMusic.name
                            arrCurMusic(0) = curMusic.name
                            selMusicList.Add(New Point(0, 0), "1")
                            FPlay.Itself.MPlayer.URL = curMusic.link
                            FPlay.Itself.MPlayer.Ctlcontrols.play()
                        End If

                        FPlay.Itself.ProgressBar1.Value = 100

                        SeekEnd(False, True)
                        FPlay.Itself.Cursor = Cursors.Arrow
                    End If
                Else
                    ' An index page seen for the first time is parsed with GetMusicLink to fill
                    ' collMusicMainLink, and the browser then opens the first main link (index 1).
                    If collMusicMainLink.Count = 0 Then
                        sHref = sender.Document.Body.OuterHtml
                        isTrue = GetMusicLink(sHref)
                        If isTrue = False Then
                            blnPlayStart = False
                            blnSeekStart = False
                            FPlay.Itself.ListT1.Items.Clear()
                            FPlay.Itself.ListT1.Items.Add("B")
                            FPlay.Itself.ListT1.SelectedIndex = 0
                            FPlay.Itself.ListT1.Enabled = True
                            SeekEnd(True, False)
                        Else
                            collMusicMainLinkJs = 1
                            sender.Navigate(collMusicMainLink(collMusicMainLinkJs))
                        End If
                    Else
                        ' Later index pages move to the next main link while the counter is below
                        ' Count - 1; after that the search is declared failed.
                        If collMusicMainLinkJs < collMusicMainLink.Count - 1 Then
                            collMusicMainLinkJs = collMusicMainLinkJs + 1
                            sender.Navigate(collMusicMainLink(collMusicMainLinkJs))
                        Else
                            blnPlayStart = False
                            blnSeekStart = False
                            FPlay.Itself.ListT1.Items.Clear()
                            FPlay.Itself.ListT1.Items.Add("B")
                            FPlay.Itself.ListT1.SelectedIndex = 0
                            FPlay.Itself.ListT1.Enabled = True
                            SeekEnd(True, False)
                        End If
                    End If
                End If
            End If

            ' The browser is blanked before removal so the finished search page is not kept
            ' loaded.
            sender.Navigate("about:blank")

            Dim ctl As Control
            ' Only the control named "myWeb3" is removed; Exit For leaves the loop at once,
            ' because removing a control changes the collection being enumerated.
            For Each ctl In FPlay.Itself.Controls
                If TypeOf ctl Is WebBrowser Then
                    Dim net As WebBrowser = CType(ctl, WebBrowser)
                    If net.Name = "myWeb3" Then
                        FPlay.Itself.Controls.Remove(ctl)
                        Exit For
                    End If
                    net = Nothing
                End If
            Next
            FPlay.Itself.Cursor = Cursors.Arrow
        End If
    End Sub

    '------------------------------------------------------
    Friend Sub DownGsPic()
        Dim myImgLink As String

        ' Runs on the thread started by GetSeekData. The picture URL is built from the artist name
        ' under MYNET0, and LoadWebImage gets a bundled resource image as its second argument.
        myImgLink = MYNET0 & "source/image_dhx/rw/gs/" & curMusic.gsname & ".jpg"
        curMusic.gspic = LoadWebImage(myImgLink, My.Resources.卡通歌手)
    End Sub

    ''' <summary>
    ''' Loads lyrics for curMusic. An .lrc file named after the song title (not the file name) is
    ''' looked for next to the audio file when ListL21 reads "本机音乐"; otherwise it is looked for in
    ''' work\name\.
    ''' </summary>
    Friend Sub ReaderGc()
        Dim Address As String, myWorkDir As String, mystrgc As Short
        Dim lrcAddress As String

        arrlrcGc = Nothing
        ' intDqh = -1 marks that no lyric line is current until GetLrc fills arrlrcGc.
        intDqh = -1

        mystrgc = FPlay.Itself.ListL11.SelectedIndex
        Address = Nothing
        If FPlay.Itself.ListL21.Text = "本机音乐" Then
            ' For "D:\m\Moon-Li.mp3" with title "Moon", the folder part "D:\m\" is kept and the
            ' file looked for is "D:\m\Moon.lrc".
            myWorkDir = Mid(curMusic.link, 1, InStrRev(curMusic.link, "\"))
            Address = myWorkDir & curMusic.name & ".lrc"
        Else
            Address = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
        End If

        If System.IO.File.Exists(Address) Then
            GetLrc(Address)
            ' A lyric file found beside the audio is copied into the song's work folder once, so
            ' Compression includes it in the package.
            lrcAddress = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".lrc"
            If System.IO.File.Exists(lrcAddress) = False Then
                System.IO.File.Copy(Address, lrcAddress)
            End If
        Else
            If netLinkPing Then
                ' Without a lyric file, GetGc runs on a background STA thread at highest priority;
                ' as a background thread it does not keep the process alive on exit.
                Dim RDGC4 As New Thread(AddressOf GetGc)
                RDGC4.SetApartmentState(ApartmentState.STA)
                RDGC4.IsBackground = True  '设置线程为后台线程
                RDGC4.Priority = ThreadPriority.Highest
                RDGC4.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts a picture search for the current song unless enough images are already cached. No
    ''' search starts once collZpName holds 10 or more entries. The target is one JPEG per 300000
    ''' bytes of audio, checked only when there are more than 5 images and an audio file over 1000
    ''' bytes.
    ''' </summary>
    Friend Sub ReaderTp()
        Dim SearchPath As String, ImgJss As Integer
        Dim tempLength As Integer
        Dim mp3file As String
        Dim music4file As System.IO.FileInfo

        If collZpName.Count >= 10 Then Exit Sub

        musicImgJs = 0
        tempLength = 0
        mp3file = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".mp3"
        If System.IO.File.Exists(mp3file) = False Then mp3file = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".wma"

        If System.IO.File.Exists(mp3file) Then
            music4file = New System.IO.FileInfo(mp3file)
            tempLength = music4file.Length '----单位为字节
        End If

        SearchPath = DirPath & "work\" & curMusic.name
        ImgJss = GetFileNum(SearchPath, "jpg")

        ' Example: a 6000000-byte MP3 needs 6000000 / 300000 = 20 images, so 12 cached JPEGs still
        ' trigger a search and 20 do not.
        If ImgJss > 5 And tempLength > 1000 Then
            If ImgJss >= tempLength / 300000 Then Exit Sub
        End If

        If netLinkPing Then
            ' SeekRun is shared with the SeekImage thread. It is cleared, and this thread pauses
            ' 100 ms before setting it again for the new search.
            If SeekRun Then
                SeekRun = False
                System.Threading.Thread.Sleep(100)
            End If

            SeekRun = True
            ' StrKey and SavePath are module fields read by SeekImage, so they must be set before
            ' the thread starts.
            StrKey = curMusic.name
            SavePath = DirPath & "work\" & curMusic.name & "\"

            Dim tempWork5 As New Thread(AddressOf SeekImage)
            tempWork5.Start()
        End If
    End Sub

    ''' <summary>
    ''' Picks the title font from FShow's width: size = CInt(12 * width / 450) - 2, never below 12.
    ''' A title starting with A–Z uses bold Times New Roman 3 points smaller, and any other title
    ''' uses 宋体. Width 900 gives 22, or 19 for Latin titles; width 450 gives 10, raised to 12.
    ''' </summary>
    Friend Sub SetMusicFont()
        Dim firstLetter As String, fontCd As Int16

        firstLetter = UCase(Mid(curMusic.name, 1, 1))
        fontCd = CInt(12 * (FShow.Itself.Width / 450)) - 2
        If fontCd < 12 Then fontCd = 12
        If InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ", firstLetter) > 0 Then
            musicFont = New Font("Times New Roman", fontCd - 3, FontStyle.Bold)
        Else
            musicFont = New Font("宋体", fontCd)
        End If
    End Sub

    Friend Sub ReadGsjjToArray()
        Dim jjAddress As String

        ' The artist intro list is read line by line from MYNET into arrGsJj; on failure arrGsJj
        ' is set to Nothing, so callers must test for it.
        jjAddress = MYNET & "/data/歌手简介.txt"
        Dim isTrue As Boolean
        isTrue = NetFileReadToArray(jjAddress, arrGsJj)
        If isTrue = False Then
            arrGsJj = Nothing
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Downloads netFile with WebClient and copies its lines into textArray, converting from the
    ''' 1-based Collection to a 0-based array. Reading stops at the first empty line. An empty
    ''' result gives ReDim textArray(-1), a zero-length array, and still returns True. Any exception
    ''' returns False and leaves textArray untouched.
    ''' </summary>
    Friend Function NetFileReadToArray(ByVal netFile As String, ByRef textArray() As String) As Boolean
        Dim myStream As System.IO.Stream = Nothing
        Dim mystring As String
        Dim myVoll As New Collection
        Dim myint As Integer
        Dim tempint As Int32
        Dim exp1 As Exception

        Try
            Dim request As System.Net.WebClient = New System.Net.WebClient()
            myStream = request.OpenRead(netFile)
            ' The read timeout is applied to the already opened stream, so it covers the line
            ' reads that follow.
            myStream.ReadTimeout = 5000
            Dim ssend As System.IO.StreamReader = New System.IO.StreamReader(myStream)

            Do While True
                mystring = ssend.ReadLine
                If mystring = "" Or mystring = Nothing Then Exit Do
                myVoll.Add(mystring)
            Loop

            myStream.Close()
            ssend.Close()

            myint = myVoll.Count
            ReDim textArray(myint - 1)
            For tempint = 1 To myint
                textArray(tempint - 1) = myVoll(tempint)
            Next tempint
            myVoll.Clear()

            Return True
        Catch exp1
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets blnReg from a per-machine file under MYNET user/, named by GetMachineId. If config.xml
    ''' already says "注册会员" is True, the remote file only has to open. Otherwise, reading its first
    ''' line also writes "True" back to config.xml, so later runs take the shorter path. Any failure
    ''' leaves blnReg as it was.
    ''' </summary>
    Friend Sub ReadBbhReg()
        Dim fileSpace As System.IO.Stream

        Dim request As System.Net.WebClient = New System.Net.WebClient()

        Try
            Dim hasReg As String
            Dim strLine As String
            Dim UrlBbh As String

            hasReg = ReadXml(DirPath & "data\config.xml", "注册会员", "title")
            jqm = GetMachineId()
            UrlBbh = MYNET & "user/" & jqm & ".txt"

            ' hasReg is a String used as a Boolean, so it must read "True" or "False"; other text
            ' throws and lands in the outer Catch.
            If hasReg Then
                Try
                    fileSpace = request.OpenRead(UrlBbh)
                    fileSpace.Close()
                    blnReg = True
                Catch exp3 As Exception
                End Try
            Else
                Try
                    fileSpace = request.OpenRead(UrlBbh)
                    fileSpace.ReadTimeout = 5000
                    Dim ssend As System.IO.StreamReader = New System.IO.StreamReader(fileSpace)
                    Dim boola As Boolean
                    strLine = ssend.ReadLine
                    fileSpace.Close()
                    ssend.Close()

                    blnReg = True

                    boola = ModifyXml(DirPath & "data\config.xml", "注册会员", "title", "True")
                Catch exp2 As Exception

                End Try
            End If
        Catch exp1 As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Downloads netFile over FTP into bdFile. An existing bdFile is first copied to bdFile.bak. If
    ''' the result is shorter than fileSize bytes, the new file is deleted, the backup restored and
    ''' False returned. For example, a 48000-byte download against fileSize 50000 restores the old
    ''' file.
    ''' </summary>
    Friend Function FtpDownFile(ByVal bdFile As String, ByVal netFile As String, ByVal fileSize As Integer) As Boolean
        Dim bdFile2 As String = Nothing
        Try
            Dim boola As Boolean
            Dim netFtp As New FTPAccess

            boola = netFtp.Login
            ' Login or directory failure is reported and returns False before any local file is
            ' touched.
            If boola = False Then ErrShow("连接数据失败，不能下载！") : Return False
            boola = netFtp.ChangeDirectory("/wwwroot/AutoMv")
            If boola = False Then ErrShow("查找目录失败，不能下载！") : Return False

            If System.IO.File.Exists(bdFile) Then
                bdFile2 = bdFile & ".bak"
                If System.IO.File.Exists(bdFile2) Then System.IO.File.Delete(bdFile2)
                System.IO.File.Copy(bdFile, bdFile2, True)
            End If

            netFtp.DownloadFile(netFile, bdFile, "true")
            netFtp.CloseConnection()
            netFtp.QUIT()

            Dim myFile As System.IO.FileInfo
            myFile = New System.IO.FileInfo(bdFile)

            If myFile.Length < fileSize Then
                ErrShow("下载错误！")
                System.IO.File.Delete(bdFile)
                ' bdFile2 is set only when a backup was made, so a file that did not exist before
                ' is not restored.
                If bdFile2 <> Nothing Then
                    System.IO.File.Copy(bdFile2, bdFile, True)
                    System.IO.File.Delete(bdFile2)
                End If
                Return False
            Else
                If bdFile2 <> Nothing Then System.IO.File.Delete(bdFile2)
                Return True
            End If
        Catch exp1 As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Renames souFile to desFile. When desFile already exists, it is kept, and souFile is deleted
    ''' instead.
    ''' </summary>
    Public Sub FileRename(ByVal souFile As String, ByVal desFile As String)
        If System.IO.File.Exists(souFile) = False Then Exit Sub
        If System.IO.File.Exists(desFile) = False Then
            Rename(souFile, desFile)
        Else
            System.IO.File.Delete(souFile)
        End If
    End Sub

    Friend Sub DownFile(ByVal URL As String, ByVal Filename As String)
        Dim myResponse As System.Net.HttpWebResponse
        Dim myrequest As System.Net.HttpWebRequest
        Dim totalLength As Long
        Dim readBuf() As [Byte]
        Dim readLen As Integer
        Dim myReadStream As System.IO.Stream
        Dim myWriteStream As System.IO.Stream
        Dim DownLength As Long

        ' The request is made outside the Try, so connection and HTTP errors reach the caller;
        ' only the copy loop is covered by Finally, which always closes both streams.
        myrequest = System.Net.HttpWebRequest.Create(URL)
        myrequest.Timeout = 10000
        myResponse = myrequest.GetResponse()
        totalLength = myResponse.ContentLength
        myReadStream = myResponse.GetResponseStream()
        myWriteStream = New System.IO.FileStream(Filename, System.IO.FileMode.Create)
        Try
            DownLength = 0
            ReDim readBuf(1024)
            readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            While (readLen > 0)
                myWriteStream.Write(readBuf, 0, readLen)
                readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            End While
        Finally
            myWriteStream.Close()
            myReadStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Prefetches the next song from curMusic.next_link into the flat
    ''' work\&lt;next_name&gt;&lt;ext&gt; file, where GridSelectEnd looks for it. The copy stops and
    ''' the partial file is deleted as soon as blnPlayStart is no longer True.
    ''' </summary>
    Friend Sub FileDownWjd()
        Dim ExtFileName As String, fileExtension As String
        Dim FlPos As Integer

        If curMusic.next_link = Nothing Then Exit Sub
        fileExtension = Right(curMusic.next_link, 4)
        If LCase(fileExtension) = ".wma" Or LCase(fileExtension) = ".mp3" Then
        Else
            FlPos = InStr(curMusic.next_link, "?")
            fileExtension = Mid(curMusic.next_link, FlPos - 4, 4)
        End If
        ExtFileName = DirPath & "work\" & curMusic.next_name & fileExtension
        '===========================================================
        Try
            Dim myResponse As System.Net.HttpWebResponse
            Dim myrequest As System.Net.HttpWebRequest
            Dim readBuf() As [Byte]
            Dim readLen As Integer
            Dim myReadStream As System.IO.Stream
            Dim myWriteStream As System.IO.Stream
            Dim DownLength As Long

            myrequest = System.Net.HttpWebRequest.Create(curMusic.next_link)
            myrequest.Timeout = 10000
            myResponse = myrequest.GetResponse()
            myReadStream = myResponse.GetResponseStream()
            myWriteStream = New System.IO.FileStream(ExtFileName, System.IO.FileMode.Create)
            DownLength = 0
            ReDim readBuf(1024)
            readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            While (readLen > 0)
                ' blnPlayStart is checked before each write, so a download abandoned by the UI
                ' thread stops within one 1025-byte chunk.
                If blnPlayStart <> True Then
                    Try
                        myWriteStream.Close()
                        System.IO.File.Delete(ExtFileName)
                        Exit While
                    Catch mExcept As Exception
                    End Try
                End If
                myWriteStream.Write(readBuf, 0, readLen)
                readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            End While
            myWriteStream.Close()
            myReadStream.Close()
        Catch mExcept As Exception
            ' A failed download removes its partial file so the next lookup does not find a
            ' truncated song.
            Try
                System.IO.File.Delete(ExtFileName)
            Catch mExcept2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the score image for curMusic from MYNET yp/, as a GIF if the server has one and as a
    ''' JPG otherwise. It caches the image in work\name\ and loads it into ypImg when the file is
    ''' over 10000 bytes. Unlike GetYpFile, it also toggles LabYp and keeps a small file rather than
    ''' deleting it.
    ''' </summary>
    Friend Sub DownLoadYpImg()
        Dim ypImgName As String
        Dim isDown As Boolean
        Dim isTrue As Boolean, hasFile As String

        ypImgName = MYNET & "yp/" & curMusic.name & ".gif"
        hasFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & ".gif"
        isTrue = UrlIsExist(ypImgName)
        ' Both the remote and the local name switch to .jpg together, so the cache check matches
        ' what would be downloaded.
        If isTrue = False Then
            ypImgName = Replace(ypImgName, ".gif", ".jpg")
            hasFile = Replace(hasFile, ".gif", ".jpg")
        End If

        Dim myResponse As System.Net.HttpWebResponse
        '--------------------------------------
        Dim myrequest As System.Net.HttpWebRequest
        Dim totalLength As Long
        Dim readBuf() As [Byte]
        Dim readLen As Integer
        Dim myReadStream As System.IO.Stream
        Dim myWriteStream As System.IO.Stream
        Dim DownLength As Long
        Dim mExcept As Exception
        Dim myFile As System.IO.FileInfo
        Dim ImgBack As Bitmap

        If System.IO.File.Exists(hasFile) = False Then
            Try
                myrequest = System.Net.HttpWebRequest.Create(ypImgName)
                myrequest.Timeout = 10000
                myResponse = myrequest.GetResponse()
                totalLength = myResponse.ContentLength
                ' Exit Try skips the download when no length is sent, and the existence check
                ' below then disables the score controls.
                If totalLength = -1 Then
                    ErrShow("乐谱下载失败！")
                    isDown = False
                    Exit Try
                End If

                FPlay.Itself.ProgressBar1.Value = 0
                FPlay.Itself.ProgressBar1.Visible = True
                myReadStream = myResponse.GetResponseStream()
                myWriteStream = New System.IO.FileStream(hasFile, System.IO.FileMode.Create)
                DownLength = 0
                ReDim readBuf(1024)
                readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
                While (readLen > 0)
                    DownLength = readLen + DownLength
                    myWriteStream.Write(readBuf, 0, readLen)
                    readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
                End While

                myWriteStream.Close()
                myReadStream.Close()

                isDown = True
            Catch mExcept
                ErrShow("乐谱下载失败！")
                isDown = False
            End Try
        End If

        If System.IO.File.Exists(hasFile) Then
            myFile = New System.IO.FileInfo(hasFile)
            If myFile.Length > 10000 Then
                FShow.Itself.Panel1.Visible = True

                ImgBack = GetImgForArray(hasFile)
                ImgBack = DrawTransImage2(ImgBack, FShow.Itself.nuDown1.Value)
                ypImg = ImgBack.Clone
                ImgBack.Dispose()
                ImgBack = Nothing

                FPlay.Itself.ProgressBar1.Visible = False
                FShow.Itself.nuDown1.Enabled = True
                FShow.Itself.nuDown2.Enabled = True
                FShow.Itself.LabYp.Enabled = True
            Else
                ErrShow("乐谱文件损坏！")
                FShow.Itself.nuDown1.Enabled = False
                FShow.Itself.nuDown2.Enabled = False
                FShow.Itself.LabYp.Enabled = False
            End If
        Else
            FShow.Itself.nuDown1.Enabled = False
            FShow.Itself.nuDown2.Enabled = False
            FShow.Itself.LabYp.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Prepares the next song in selMusicList (the same wrap-around search as PlayNext) while the
    ''' current one plays. It does nothing if the next title is already in the flat work folder or
    ''' any path in music\ contains it. Otherwise it prefetches a WMA from MYNET on a thread, or
    ''' scrapes a search page and opens the first result in WebBrowser1.
    ''' </summary>
    Friend Sub DownNextMusic()
        Dim isTrue As Boolean
        Dim ddh As String
        Dim myReturn As String
        Dim myWorkPath As String
        Dim tempName As String
        Dim tempFile As String
        Dim tempEncword As String
        Dim nextHtml As String
        Dim catchMlink, fhMlink, getMlink As String
        Dim linkText As String
        Dim ShStep As Int16
        Dim deepNum10 As Int16
        Dim shpos, shPos1 As Integer
        Dim catchMexpress As Exception, ShEXp4 As Exception
        Dim NextMusicWebDoc As String
        Dim ddh3 As String
        Dim curRowIndex, curColIndex As Int32
        Dim selCellBj As Int32
        Dim curSelCell As New Point

        If FPlay.Itself.DataGridView1.CurrentCell Is Nothing Then Exit Sub
        curRowIndex = FPlay.Itself.DataGridView1.CurrentCell.RowIndex
        curColIndex = FPlay.Itself.DataGridView1.CurrentCell.ColumnIndex
        For selCellBj = 1 To selMusicList.Count
            If selMusicList.Item(selCellBj).x = curRowIndex And selMusicList.Item(selCellBj).y = curColIndex Then
                If selCellBj < selMusicList.Count Then
                    curSelCell = selMusicList.Item(selCellBj + 1)
                Else
                    curSelCell = selMusicList.Item(1)
                End If
                Exit For
            End If
        Next selCellBj
        If curSelCell = Nothing Then Exit Sub
        ' The next title comes from the grid cell's text; curMusic.next_name keeps it without
        ' trailing spaces.
        ddh3 = FPlay.Itself.DataGridView1.Rows(curSelCell.X).Cells(curSelCell.Y).Value
        ddh = Nothing
        '##############################################################
        curMusic.next_name = RTrim(ddh3)
        myWorkPath = DirPath & "work/" & ddh3 & ".mp3"
        If System.IO.File.Exists(myWorkPath) Then Exit Sub
        myWorkPath = DirPath & "work/" & ddh3 & ".wma"
        If System.IO.File.Exists(myWorkPath) Then Exit Sub

        Dim filePath As String
        filePath = DirPath & "music\"
        ' Any file in music\ whose full path contains the title counts as already available, so a
        ' short title can match a longer name.
        For Each tempName In My.Computer.FileSystem.GetFiles(filePath)
            If InStr(tempName, ddh3) > 0 Then Exit Sub
        Next
        '=====================================================
        myReturn = Nothing
        myReturn = MYNET & "music/" & curMusic.next_name & ".wma"
        isTrue = UrlIsExist(myReturn)
        If isTrue Then
            tempFile = DirPath & "work\" & curMusic.next_name & ".wma"
            curMusic.next_link = myReturn
            Dim tempWork5 As New Thread(AddressOf FileDownWjd)
            tempWork5.Start()
        Else
            tempEncword = UrlEncode(curMusic.next_name, Encoding.GetEncoding("GB2312"))
            catchMlink = Nothing : getMlink = Nothing : linkText = Nothing
            myReturn = Nothing

            ' Both branches at the end of the loop body leave with Exit For, so only the page for
            ' ShStep = 0 is ever read.
            For ShStep = 0 To 1000 Step BaiduYyStep
                NextMusicWebDoc = BaiduYyID & tempEncword & "&lm=0&pn=" & ShStep.ToString
                nextHtml = ReadWebCode(NextMusicWebDoc)
                Try
                    For deepNum10 = 1 To 10
                        ' Result entries are found by numbered markers: deepNum10 = 3 gives
                        ' "<span>03</span>", and 10 gives Right("010", 2) = "10".
                        fhMlink = "<span>" & Right("0" & deepNum10.ToString, 2) & "</span>"
                        shpos = InStr(nextHtml, fhMlink, CompareMethod.Text)
                        If shpos <= 0 And collMusicMainLink.Count = 0 Then
                        Else
                            nextHtml = Mid(nextHtml, shpos + fhMlink.Length + 1)
                            fhMlink = "a href="
                            shpos = InStr(nextHtml, fhMlink, CompareMethod.Text)
                            shPos1 = InStr(nextHtml, "_blank", CompareMethod.Text)
                            Try
                                If shPos1 > shpos And shpos > 0 Then
                                    ' The link is taken from one character after "a href="
                                    ' (skipping the opening quote) up to the end of "_blank"; the
                                    ' link text is then read up to the next "</a>".
                                    catchMlink = Mid(nextHtml, shpos + fhMlink.Length + 1, shPos1 + "_blank".Length - (shpos + fhMlink.Length + 1))
                                    If getMlink = Nothing Then
                                        If catchMlink <> Nothing Then getMlink = catchMlink
                                    End If
                                    nextHtml = Mid(nextHtml, shPos1 + "_blank".Length + 1)
                                    shpos = InStr(nextHtml, "_blank")
                                    nextHtml = Mid(nextHtml, shpos + "_blank".Length + 2)

                                    fhMlink = "</a>"
                                    shPos1 = InStr(nextHtml, fhMlink, CompareMethod.Text)
                                    linkText = Mid(nextHtml, 1, shPos1 - 1)
                                Else
                                    ' An entry without an href before its "_blank" is skipped, and
                                    ' the next marker is tried.
                                    Continue For
                                End If
                            Catch catchMexpress
                            End Try

                            If catchMlink <> Nothing Then
                                ' ddh is set to Nothing above, so the Else branch runs and the
                                ' first captured link is used.
                                If ddh <> Nothing Then
                                    If InStr(linkText, ddh, CompareMethod.Text) > 0 Then
                                        myReturn = catchMlink
                                    End If
                                    Exit For
                                Else
                                    myReturn = catchMlink
                                    Exit For
                                End If
                            End If
                        End If
                    Next deepNum10

                    ' If no marker produced a link, the first link captured on the page, if any,
                    ' is used.
                    If myReturn = Nothing Then myReturn = getMlink
                Catch ShEXp4
                End Try

                '##########################################
                If myReturn <> Nothing Then
                    Try
                        FPlay.Itself.WebBrowser1.Navigate(myReturn)
                    Catch catchMexpress
                        ErrShow("搜索失败！")
                    End Try
                    Exit For
                Else
                    ErrShow("下一首因故将不能播放！")
                    Exit For
                End If
            Next ShStep
        End If
    End Sub

    ''' <summary>
    ''' Saves the currently playing media to work\name\name.&lt;type&gt;, taking the extension from
    ''' the player's FileType. An existing copy over 1000 bytes is kept. A failed download deletes
    ''' the partial file.
    ''' </summary>
    Friend Sub DownMusic()
        Dim ExtFile As String
        Dim myLink As String
        Dim myfiletype As String
        Dim mExcept As Exception, mExcept2 As Exception

        myLink = curMusic.link

        myfiletype = FPlay.Itself.MPlayer.currentMedia.getItemInfo("FileType")
        ExtFile = DirPath & "work\" & curMusic.name & "\" & curMusic.name & "." & myfiletype
        If System.IO.File.Exists(ExtFile) = True Then
            Dim myFile As New System.IO.FileInfo(ExtFile)
            If myFile.Length > 1000 Then
                Exit Sub
            End If
        End If

        Try
            Dim myResponse As System.Net.HttpWebResponse
            Dim myrequest As System.Net.HttpWebRequest
            Dim readBuf() As [Byte]
            Dim readLen As Integer
            Dim myReadStream As System.IO.Stream
            Dim myWriteStream As System.IO.Stream
            Dim DownLength As Long

            myrequest = System.Net.HttpWebRequest.Create(myLink)
            myrequest.Timeout = 5000
            myResponse = myrequest.GetResponse()
            myReadStream = myResponse.GetResponseStream()
            myWriteStream = New System.IO.FileStream(ExtFile, System.IO.FileMode.Create)
            DownLength = 0
            ReDim readBuf(1024)
            readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            While (readLen > 0)
                myWriteStream.Write(readBuf, 0, readLen)
                readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            End While
            myWriteStream.Close()
            myReadStream.Close()
        Catch mExcept
            Try
                System.IO.File.Delete(ExtFile)
            Catch mExcept2
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Downloads URL into saveFile on the calling thread. It calls DoEvents after each 1025-byte
    ''' read so the UI keeps responding. schedule tracks percent done, e.g. 512000 of 1024000 bytes
    ''' gives 50. Errors are not reported to the caller: the streams are closed and the thread
    ''' pauses 200 ms.
    ''' </summary>
    Friend Sub FileDown(ByVal URL As String, ByVal saveFile As String)
        Dim myReadStream As System.IO.Stream = Nothing
        Dim myWriteStream As System.IO.Stream = Nothing
        Try
            Dim myResponse As System.Net.HttpWebResponse
            Dim myrequest As System.Net.HttpWebRequest
            Dim totalLength As Long
            Dim readBuf() As [Byte]
            Dim readLen As Integer
            Dim DownLength As Long
            Dim schedule As Single

            myrequest = System.Net.HttpWebRequest.Create(URL)
            myrequest.Timeout = 5000
            myResponse = myrequest.GetResponse()
            totalLength = myResponse.ContentLength
            myReadStream = myResponse.GetResponseStream()
            myWriteStream = New System.IO.FileStream(saveFile, System.IO.FileMode.Create)
            DownLength = 0
            ReDim readBuf(1024)
            readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            While (readLen > 0)
                Application.DoEvents()
                DownLength = readLen + DownLength
                schedule = (DownLength / totalLength) * 100
                myWriteStream.Write(readBuf, 0, readLen)
                readLen = myReadStream.Read(readBuf, 0, readBuf.Length)
            End While

            myWriteStream.Close()
            myReadStream.Close()
        Catch exp2 As Exception
            If myWriteStream IsNot Nothing Then myWriteStream.Close()
            If myReadStream IsNot Nothing Then myReadStream.Close()
            Threading.Thread.Sleep(200)
        End Try
    End Sub

End Module
