' Finds, downloads and parses song lyrics, writes edited lyric grids back to disk, fetches
' decorative and background images, and lays out the grids on the FPlay form. Lyrics flow from
' GetGc to one of three sources: a server text copy, search result pages through SaveFile, or a
' hidden browser whose Web2_DocumentCompleted handler takes over. Every route meets at the file
' work\<name>\<name>.lrc under Sub_Main.DirPath, which GetLrc parses into the shared Sub_Main
' lyric arrays. SavePjGc writes the "{beats}text" form that GetLrc reads back and stores as
' "<beats>text". All routines work on shared Sub_Main globals and on the FPlay and FShow forms
' reached through Itself.
Imports System.IO
Imports System.Net
Imports System.Text

Module ModWlds
    Public StrKey As String

    Private strData As String, tableName As String
    Private strSql As String

#Region "水印模块"
    Public SavePath As String
#End Region

#Region "查找歌词"
    Public SeekRun As Boolean = False

    ''' <summary>
    ''' Reads the lyric source through WebClient (callers pass the local .lrc path) as GB2312 and
    ''' collects every time tag with its text. It sorts them by time and fills Sub_Main.arrLrcHx
    ''' (seconds), arrlrcGc (text), arrLrcZx (beats, beat sum, milliseconds to the next line) and
    ''' arrLrcBj. Whether parsing succeeds or fails, it ends by enabling nuDown3 on FShow.
    ''' </summary>
    Friend Sub GetLrc(ByVal strFile As String)
        Dim webClient As New WebClient

        Dim strStream As Stream = webClient.OpenRead(strFile)
        Dim strStreamReader As New StreamReader(strStream, System.Text.Encoding.GetEncoding("gb2312"))

        Dim strContent As String = strStreamReader.ReadToEnd()

        Dim strDim As String()
        strDim = strContent.Split(vbNewLine)  '以行为单位分割

        Dim shrCount As Short
        shrCount = strDim.Length

        ' Five or fewer lines are taken as lyrics packed on one line. The text is then split at
        ' each "[" instead, so each piece holds one tag and loses its opening bracket, which is
        ' restored below.
        If shrCount <= 5 Then
            strDim = strContent.Split("[")
        End If
        shrCount = strDim.Length

        strStream.Close()
        strStreamReader.Close()


        '至此，已形成新的strDim数组

        Dim dblTimeArr() As Single, strNameArr() As String
        ' Capacity is three entries per piece plus one. More tags than that overflow the index,
        ' which lands in the Catch below and leaves arrlrcGc cleared.
        ReDim dblTimeArr(0 To 3 * shrCount), strNameArr(0 To 3 * shrCount)


        Dim i As Short, n As Integer

        Dim iStart As Short, iEnd As Short, k As Integer, strName As String, strTemp As String
        Dim intStart As Integer, intEnd As Integer

        Dim strTime As String, blnLyric As Boolean
        Dim shrTj As Short

        Dim shrZxCount As Integer

        For n = 0 To shrCount - 1

            strTemp = Trim(strDim(n))
            ' Removes any line-feed still left in the piece after splitting, so the
            ' first-character test sees the tag bracket.
            strTemp = Replace(strTemp, vbLf, "")

            If Mid(strTemp, 1, 1) <> "[" Then
                strTemp = "[" & strTemp
            End If

            ' The count of "[" is used as the number of time tags on the line. For example,
            ' "[00:10.00][01:20.00]Hi" gives 2 and yields two entries with the same text.
            shrTj = ModFunction.CountSonString(strTemp, "[")

            iEnd = InStrRev(strTemp, "]")

            ' The lyric is the text after the last "]". An empty lyric becomes "music", so every
            ' timed entry has some text.
            strName = Mid(strTemp, iEnd + 1)
            strName = Replace(strName, ":", "：")

            If strName = "" Then
                strName = "music"
            End If

            iStart = InStr(strTemp, "[")

            ' Only the two characters after the first "[" decide whether a piece is timed. "[01:…"
            ' gives Val 1 and "[00:…" matches "00", while header tags such as "[ti:…" give 0 and
            ' are skipped.
            strTime = Mid(strTemp, iStart + 1, 2)  '时间串

            blnLyric = False

            If Val(strTime) > 0 Then
                blnLyric = True
            ElseIf strTime = "00" Then
                blnLyric = True
            End If

            If blnLyric Then

                Try
                    For k = 1 To shrTj '对于每种时间

                        iStart = SonIndexNth(strTemp, "[", k)

                        iEnd = SonIndexNth(strTemp, "]", k)

                        ' A bracket pair is used only when its k-th "]" comes after its k-th "[".
                        If iEnd > iStart Then
                            strTime = Mid(strTemp, iStart + 1, iEnd - iStart - 1)

                            If InStr(strTime, ":") > 0 Then
                                ' Minutes are the first two characters and seconds run from the
                                ' fourth on. "01:23.45" gives 1*60 + 23.45 = 83.45 seconds; a tag
                                ' without a colon is read as plain seconds.
                                dblTimeArr(i) = Val(Mid(strTime, 1, 2)) * 60 + Val(Mid(strTime, 4))
                            Else
                                dblTimeArr(i) = Val(strTime)
                            End If

                            strNameArr(i) = strName
                            i = i + 1
                        End If
                    Next k
                Catch ex As Exception
                    ' On any error in the tag loop, the working arrays and arrlrcGc are dropped
                    ' and control jumps past the sort to the form update. The other Sub_Main lyric
                    ' arrays keep their earlier contents.
                    strNameArr = Nothing
                    dblTimeArr = Nothing
                    Sub_Main.arrlrcGc = Nothing

                    GoTo L0
                End Try

            End If
        Next n

        ' Trims both arrays to the i entries actually filled. With no timed lines, i is 0, the
        ' arrays become empty and the loop below does nothing.
        ReDim Preserve dblTimeArr(0 To i - 1), strNameArr(0 To i - 1)

        '下面进行排序
        Sub_Main.arrlrcGc = Nothing

        ' All four arrays share index n, so one index addresses the time, text, beats and beat
        ' mark of the same line.
        ReDim Sub_Main.arrLrcHx(0 To i - 1), Sub_Main.arrLrcZx(0 To i - 1) '排序
        ReDim Sub_Main.arrlrcGc(0 To i - 1), Sub_Main.arrLrcBj(0 To i - 1)  '变换节拍用

        ' Sorting with the times as keys moves each text along with its time. A chorus tagged
        ' "[00:30][01:30]" therefore appears at both positions in order.
        Array.Sort(dblTimeArr, strNameArr)
        For n = 0 To i - 1

            Sub_Main.arrLrcHx(n) = dblTimeArr(n)

            strName = strNameArr(n)

            intStart = InStr(strName, "{")

            intEnd = InStr(strName, "}")

            Sub_Main.arrlrcGc(n) = strName

            ' A "{…}" block carries explicit beats. For "{21}我爱", zxc becomes "21" and the stored
            ' text becomes "<21>我爱"; SavePjGc turns the angle brackets back into braces.
            If intStart > 0 AndAlso intEnd > intStart Then  '如果有歌词中文字的节拍 
                Sub_Main.arrLrcZx(n).zxc = Mid(strName, intStart + 1, intEnd - intStart - 1)
                Sub_Main.arrlrcGc(n) = "<" & Sub_Main.arrLrcZx(n).zxc & ">" & Mid(strName, intEnd + 1) ' the form its readers split

            Else

                ' Without explicit beats, each word (when the text contains a space) or each
                ' character gets one beat. For example, "我爱你" gives "111".
                If InStr(strName, " ") > 0 Then
                    shrZxCount = GetEnglishWordSum(strName)
                Else
                    shrZxCount = Len(strName)
                End If

                Sub_Main.arrLrcZx(n).zxc = StrDup(shrZxCount, "1")
            End If
            Sub_Main.arrLrcZx(n).zxcSum = ModFunction.GetSum(Sub_Main.arrLrcZx(n).zxc)

            ' qhsz is the gap to the next line in milliseconds: times 12.5 and 15.0 give 2500. The
            ' last line has no successor and gets a fixed 8000.
            If n < i - 1 Then
                Sub_Main.arrLrcZx(n).qhsz = (dblTimeArr(n + 1) - dblTimeArr(n)) * 1000
            Else
                Sub_Main.arrLrcZx(n).qhsz = 8000
            End If

            Sub_Main.arrLrcBj(n) = "0"

        Next n
        strNameArr = Nothing
        dblTimeArr = Nothing

' The success path and the error path both continue from here.
L0:
        GC.Collect()

        If FShow.Itself.Panel1.Visible = False Then
            Try
                ' When Panel1 is hidden, it is shown with the first two spinners disabled; any
                ' error while touching the form is ignored.
                FShow.Itself.Panel1.Visible = True
                FShow.Itself.nuDown1.Enabled = False
                FShow.Itself.nuDown2.Enabled = False
                FShow.Itself.nuDown3.Enabled = True
            Catch ex As Exception

            End Try
        Else
            FShow.Itself.nuDown3.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Tries each lyric source in turn, and the first one that yields the .lrc file goes to GetLrc
    ''' before the method returns. The order is the server's "lrc/&lt;name&gt;.txt" copy, then
    ''' search result pages. When every source fails, it shows an error and disables nuDown3.
    ''' </summary>
    Friend Sub GetGc()
        Dim foundOK As Boolean
        Dim strWord As String, intWordEnd As Integer, intWordStart As Integer

        '先家督查URL地址是否存在，如果存在，就不再下载直接到播放界面

        Dim strUrl As String = Sub_Main.MYNET & "lrc/" & Sub_Main.curMusic.name & ".txt"

        Dim gcFile As String = Nothing

        foundOK = False

        Dim arrGc As String() = Nothing

        Try
            ' Any failure while fetching the server copy or writing it out (in the default ANSI
            ' encoding) counts as not found.
            foundOK = NetTextReadToArray(strUrl, arrGc)
            If foundOK Then
                gcFile = Sub_Main.DirPath & "work\" & Sub_Main.curMusic.name & "\" & Sub_Main.curMusic.name & ".lrc"
                Dim writer As New StreamWriter(gcFile, False, System.Text.Encoding.Default)
                Dim n As Integer
                For n = 0 To UBound(arrGc, 1)
                    writer.WriteLine(arrGc(n))
                Next n
                writer.Close()
                writer = Nothing
                arrGc = Nothing
            End If
        Catch ex As Exception
            foundOK = False
        End Try

        ' gcFile is set only when the server copy was found, so a file left by a write that threw
        ' still counts. When the copy was missing, gcFile is Nothing and File.Exists returns
        ' False.
        If IO.File.Exists(gcFile) Then
            foundOK = True
        End If

        If foundOK = True Then
            '下载就有歌词文件，不必再从网址上找
            GetLrc(gcFile)
            Return
        End If '如果有歌词文件，则只发开始字符串

        '到此，就是没有歌词文件，下列开始网上查找

        Dim deWord As String, strLx As String
        Dim strReturn As String
        Dim expStr As String
        Dim fileStr As String
        Dim strHref As String
        Dim strSearchUrl As String

        Dim pageCount As Integer
        Dim i As Integer

        strReturn = ""

        expStr = Nothing
        fileStr = Nothing

        ' The song name is URL-encoded from its GB2312 bytes before being appended to BaiduGcID.
        strWord = System.Web.HttpUtility.UrlEncode(Sub_Main.curMusic.name, System.Text.Encoding.GetEncoding("GB2312")) '把中文转换成GB2312编码

        deWord = Nothing

        For i = 0 To 100 Step Sub_Main.BaiduGcStep

            pageCount = pageCount + 1

            ' The pn= offset advances by BaiduGcStep for each result page.
            strSearchUrl = Sub_Main.BaiduGcID & strWord & "&pn=" & i.ToString

            strReturn = ReadWebCode(strSearchUrl)
            ' An empty page ends the whole search at once with the error, even when earlier pages
            ' were read.
            If strReturn = "" Then
                ErrShow("没有找到相应的歌词！")
                FShow.Itself.nuDown3.Enabled = False
                Return
            End If

            strHref = Nothing

            Do

                ' Each pass consumes the page up to the next "歌手：" marker (3 characters), so the
                ' loop ends when no marker is left.
                intWordStart = InStr(strReturn, "歌手：", CompareMethod.Text)
                If intWordStart = 0 Then '表示没有，已经搜索完
                    Exit Do
                End If
                strReturn = Mid(strReturn, intWordStart + 3) '3是汉字的长度

                If Sub_Main.curMusic.gsname <> Nothing Then ' 在有歌手名的情同下

                    ' When the singer name is absent, InStr gives 0 and Mid from 1 leaves the text
                    ' unchanged. Otherwise the search continues from that name.
                    intWordStart = InStr(strReturn, Sub_Main.curMusic.gsname)
                    strReturn = Mid(strReturn, intWordStart + 1)

                    intWordStart = InStr(strReturn, "LRC歌词来自：")
                    If intWordStart > 0 Then
                        ' The link is everything between "LRC歌词来自：" (8 characters) and the next
                        ' "</a>".
                        strReturn = Mid(strReturn, intWordStart + 8) '8是汉字的长度

                        intWordEnd = InStr(strReturn, "</a>") ' 先求"LRC歌词来自所在的位置
                        strHref = Mid(strReturn, 1, intWordEnd - 1)
                    Else  '对于以tlrc.exe下载的歌词，有可能没有"LRC歌词来自：字符串"，只有字符串
                        strHref = Nothing
                    End If
                Else '没有歌手名时
                    intWordStart = InStr(strReturn, "LRC歌词来自：")
                    If intWordStart > 0 Then
                        strReturn = Mid(strReturn, intWordStart + 8) '8是汉字的长度
                        intWordEnd = InStr(strReturn, "</a>") ' 先求"LRC歌词来自所在的位置
                        strHref = Mid(strReturn, 1, intWordEnd - 1)
                    Else  '对于以tlrc.exe下载的歌词，有可能没有"LRC歌词来自：字符串"，只有字符串
                        strHref = Nothing
                    End If
                End If

                '下面定位结束符

                If strHref <> Nothing Then
                    strLx = Right(strHref, 3)
                    ' Only links whose last three characters are "lrc" or "=dl" are tried.
                    If strLx = "lrc" Or strLx = "=dl" Then
                        ' SaveFile also returns True when it only started the hidden browser. The
                        ' file may then not exist yet, so the loop moves on, and
                        ' Web2_DocumentCompleted later writes the file and calls GetLrc itself.
                        foundOK = SaveFile(strHref)
                        gcFile = Sub_Main.DirPath & "work\" & Sub_Main.curMusic.name & "\" & Sub_Main.curMusic.name & ".lrc"
                        If IO.File.Exists(gcFile) Then
                            GetLrc(gcFile)
                            Return
                        End If

                    End If
                End If
            Loop '对于其中一个网页的查找循环，没有找到或找到都会退出

            ' pageCount counts result pages, so at most four pages are read whatever the value of
            ' BaiduGcStep.
            If pageCount > 3 Then
                Exit For
            End If
        Next ' For i = o To n

        ErrShow("没有找到相应的歌词！")
        FShow.Itself.nuDown3.Enabled = False

    End Sub

    ''' <summary>
    ''' Downloads the link as GB2312 text and writes ordinary content straight to the song's .lrc.
    ''' If the reply holds the "请通过本站页面下载" refusal, it instead hands the link to a hidden WebBrowser
    ''' named "myWeb2". It returns False only when an exception occurs.
    ''' </summary>
    Private Function SaveFile(ByVal LinkString As String) As Boolean
        Dim strRead As Stream
        Dim gcPath As String
        Dim blnFound As Boolean
        Dim strCont As String
        Dim Down As WebClient
        Dim mySr As StreamReader
        Dim shrWord As Integer

        Try
            Down = New WebClient
            strRead = Down.OpenRead(LinkString)

            mySr = New StreamReader(strRead, System.Text.Encoding.GetEncoding("gb2312"))
            strCont = mySr.ReadToEnd()

            strRead.Close()
            mySr.Close()

            shrWord = InStr(strCont, "对不起!请通过本站页面下载LRC歌词!")

            If shrWord > 0 Then

                Dim myWeb2 As New WebBrowser


                myWeb2.Name = "myWeb2"
                myWeb2.Visible = False


                ' The browser is added to FPlay's controls so Web2_DocumentCompleted can find it
                ' by name and remove it.
                FPlay.Itself.Controls.Add(myWeb2)
                AddHandler myWeb2.DocumentCompleted, AddressOf Web2_DocumentCompleted
                myWeb2.Navigate(LinkString)
            Else

                gcPath = Sub_Main.DirPath & "work\" & Sub_Main.curMusic.name & "\" & Sub_Main.curMusic.name & ".lrc"
                ' The text is written in the default ANSI code page, not in GB2312.
                Dim writer As New StreamWriter(gcPath, False, System.Text.Encoding.Default)
                writer.Write(strCont)
                writer.Close()
                strRead.Close()
                mySr.Close()

            End If
            blnFound = True
        Catch ex As Exception
            blnFound = False
        End Try

        Return blnFound
    End Function

    ''' <summary>
    ''' Runs when the hidden browser finishes loading. It rebuilds "[tag]text" lines from the page
    ''' body, writes them to the song's .lrc and passes the file to GetLrc, or shows an error when
    ''' no file results.
    ''' </summary>
    Private Sub Web2_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        ' DocumentCompleted also fires for frames; only the event for the top-level document is
        ' processed.
        If e.Url <> sender.Document.Url Then Exit Sub

        Dim strDim() As String, chrDim() As Char

        Dim lngReturn As Integer

        Dim strScript As String, strCut As String
        Dim shrIndex As Short
        Dim shrMark As Short

        strScript = sender.Document.Body.OuterText

        ' "[0" is taken as the sign of a time tag. A page without one is dropped together with its
        ' browser.
        shrMark = InStr(strScript, "[0")
        If shrMark = 0 Then '即不含歌词
            FPlay.Itself.Controls.Remove(sender)
            RemoveHandler CType(sender, WebBrowser).DocumentCompleted, AddressOf Web2_DocumentCompleted
            sender.Dispose()
            Exit Sub
        End If

        ' The browser is removed and disposed below with its handler detached, so the blank page
        ' raises no further DocumentCompleted here.
        sender.Navigate("about:blank") '清除内容

        Dim ctl As Windows.Forms.Control
        ' The browser is found by the name "myWeb2". Removing it during enumeration is followed at
        ' once by Exit For, so the changed collection is not walked further.
        For Each ctl In FPlay.Itself.Controls
            If TypeOf ctl Is WebBrowser Then '这应该是我自己加的WebBrowser
                Dim MyWeb2 As WebBrowser = ctl
                If MyWeb2.Name = "myWeb2" Then
                    FPlay.Itself.Controls.Remove(ctl)
                    RemoveHandler MyWeb2.DocumentCompleted, AddressOf Web2_DocumentCompleted
                    MyWeb2.Dispose()
                    Exit For
                End If
                MyWeb2 = Nothing
            End If
        Next

        ReDim chrDim(0)
        chrDim(0) = "["

        ' Splitting at "[" starts each piece with a tag minus its bracket, which is added back
        ' when the piece is kept.
        strDim = strScript.Split(chrDim)
        Dim gcList As New ArrayList

        Dim strFile As String
        For shrIndex = 0 To strDim.Length - 1
            strCut = Trim(strDim(shrIndex))

            ' In VB, "" and Nothing compare equal for strings, so this is a non-empty test.
            If strCut <> "" OrElse strCut <> Nothing Then
                lngReturn = InStr(strCut, "下载保存歌词")
                ' "下载保存歌词" marks the end of the lyrics on the page; nothing after it is kept.
                If lngReturn > 0 Then Exit For '这是最后一行
                lngReturn = InStr(strCut, "]")
                ' A kept piece needs a "]" after at least one character, as in "00:12.50]hello".
                ' Trailing site banner text is cut off.
                If lngReturn > 1 Then
                    shrMark = InStr(strCut, "lrc.bzmtv.com 欢迎您的光临")
                    If shrMark > 1 Then
                        gcList.Add("[" & Mid(strCut, 1, shrMark - 1))
                    Else
                        gcList.Add("[" & strCut)
                    End If

                End If
            End If
        Next

        Dim i2 As Short

        strFile = Sub_Main.DirPath & "work\" & Sub_Main.curMusic.name & "\" & Sub_Main.curMusic.name & ".lrc"
        ' Write errors are swallowed; the Exists check below decides between parsing and the error
        ' message.
        Try
            Dim writer As New StreamWriter(strFile, False, System.Text.Encoding.Default)

            For i2 = 0 To gcList.Count - 1
                writer.WriteLine(gcList.Item(i2))
            Next i2
            writer.Close()
            gcList.Clear()
            strScript = Nothing

        Catch ex As Exception

        End Try

        If IO.File.Exists(strFile) Then
            GetLrc(strFile)
        Else
            ErrShow("找歌词失败！")
        End If

    End Sub

    '把歌词网格写到文件上
    Friend Sub SavePjGc(ByVal gcFile As String)
        ' Overwrites gcFile in the default ANSI encoding, turning the grid's entries into one
        ' "[time]…" line each. mnuSxgc is enabled afterwards.
        Dim writer As New StreamWriter(gcFile, False, System.Text.Encoding.Default)

        Dim strLine1 As String, strLine2 As String
        Dim gcXq As String, gcSq As String, gcSz As String
        Dim gcDimCount As Integer

        Dim i As Integer, j As Short, myRowSum As Integer

        gcDimCount = FPlay.Itself.DataGridView2.ColumnCount
        myRowSum = FPlay.Itself.DataGridView2.Rows.Count - 1

        ' With more than three columns, rows come in pairs: row j holds the time in column 0 and
        ' one character per later column, and row j+1 holds the beat digits beneath them.
        ' "[00:12.50]","我","爱" over "","2","1" gives "[00:12.50]{21}我爱". Pairs with an empty time
        ' cell are skipped.
        If gcDimCount > 3 Then '三维显示时

            For j = 0 To myRowSum Step 2
                strLine2 = FPlay.Itself.DataGridView2.Rows(j).Cells(0).Value
                If strLine2 = Nothing Or strLine2 = "" Then
                    Continue For
                End If

                gcXq = Nothing
                gcSq = Nothing

                For i = 1 To FPlay.Itself.DataGridView2.ColumnCount - 1
                    If j + 1 <= myRowSum Then
                        strLine1 = FPlay.Itself.DataGridView2.Rows(j + 1).Cells(i).Value
                        ' The first empty beat cell ends the row, so characters to the right of it
                        ' are dropped as well.
                        If strLine1 = Nothing Then
                            Exit For
                        End If
                        gcSq = gcSq & strLine1
                    End If

                    gcSz = FPlay.Itself.DataGridView2.Rows(j).Cells(i).Value
                    If gcSz <> Nothing Then
                        gcXq = gcXq & gcSz
                    End If

                Next i

                ' Brackets are stripped from the time so the written tag is not doubled.
                strLine2 = Replace(strLine2, "[", "")
                strLine2 = Replace(strLine2, "]", "")

                writer.WriteLine("[" & strLine2 & "]" & "{" & gcSq & "}" & gcXq)

            Next j

        Else '对于二维显示时

            ' The two-column view has the time in column 0 and the text in column 1; the last grid
            ' row is not read.
            For j = 0 To myRowSum - 1
                strLine2 = FPlay.Itself.DataGridView2.Rows(j).Cells(0).Value
                strLine1 = FPlay.Itself.DataGridView2.Rows(j).Cells(1).Value

                If strLine2 = Nothing Or strLine2 = "" Then
                    Continue For
                End If

                ' Text stored by GetLrc as "<21>我爱" is written as "{21}我爱". Only the first ">" is
                ' replaced, and at least one character must sit between the brackets.
                If Left(strLine1, 1) = "<" AndAlso InStr(strLine1, ">") > 2 Then strLine1 = "{" & Replace(Mid(strLine1, 2), ">", "}", 1, 1) ' beats kept by GetLrc as <beats>
                writer.WriteLine("[" & strLine2 & "]" & strLine1)
            Next j
        End If

        writer.Close()

        FPlay.Itself.mnuSxgc.Enabled = True

    End Sub

#End Region

#Region "背景动画，装饰图片"
    '背景图片
    Friend Sub Down3BackImg()
        ' Downloads up to ten randomly chosen backgrounds named in backImg.txt to picture\背景1.jpg,
        ' 背景2.jpg and so on. It returns early when the list can't be read or is empty.
        Dim strFile As String
        Dim FileObj As System.IO.FileInfo
        Dim shrMax As Short
        Dim strImageUrl As String
        Dim key As Short
        Dim strList As String = Sub_Main.MYNET & "backImg.txt"
        Dim shrNum As Short
        Dim webClient As WebClient
        Dim foundOK As Boolean
        Dim myCollection As Collection
        Dim arrStr() As String = Nothing

        foundOK = NetFileReadToArray(strList, arrStr)
        If Not foundOK Then
            Return
        End If

        ' UBound gives -1 for an empty list.
        shrMax = UBound(arrStr, 1)
        If shrMax < 0 Then
            Return
        End If

        Randomize()
        shrNum = 0
        FileObj = Nothing
        webClient = New WebClient
        myCollection = New Collection

        Do
            ' Assigning to Short rounds, so key covers 0 to shrMax inclusive; with shrMax 4, Rnd
            ' 0.9 gives 3.6, which rounds to 4. The Collection, keyed by the index text, stops any
            ' index from being drawn twice.
            key = Rnd() * shrMax
            If Not myCollection.Contains(key.ToString) Then
                myCollection.Add("Id", key.ToString)

                strImageUrl = Sub_Main.MYNET0 & "source/image_dhx/zr/" & arrStr(key)

                Try
                    ' The number is raised before the download, so a failed download leaves a gap
                    ' in the file numbers.
                    shrNum = shrNum + 1
                    strFile = Sub_Main.DirPath & "picture\背景" & shrNum.ToString & ".jpg"
                    webClient.DownloadFile(strImageUrl, strFile)
                Catch ex As Exception
                End Try
            End If

            ' Stops after ten distinct picks, or once every index 0..shrMax has been drawn (Count
            ' exceeds shrMax), so short lists still end the loop.
            If shrNum >= 10 Or myCollection.Count > shrMax Then
                Exit Do
            End If

        Loop

        myCollection.Clear()
    End Sub

    '装饰图片
    Friend Sub Down5ForeImg()
        ' Loads the images named in four lists (girlImg, manImg, foremanImg, foregirlImg) into the
        ' matching Sub_Main arrays, then downloads ten rose-bud pictures. A list that can't be
        ' read sets its array to Nothing. A failed image download falls back to My.Resources.卡通歌手.
        Dim strImageUrl As String
        Dim arrStr() As String
        Dim downloader As New System.Net.WebClient
        Dim strFile As String
        Dim shrI As Short, shrMax As Short
        Dim foundOK As Boolean
        Dim imgStream As System.IO.MemoryStream
        Dim myCollection As Collection
        Dim shrNum As Short

        strFile = Sub_Main.MYNET & "girlImg.txt"
        arrStr = Nothing

        foundOK = NetFileReadToArray(strFile, arrStr)

        If foundOK AndAlso arrStr IsNot Nothing Then

            ' The last list entry is not loaded; a two-entry list gives one image.
            shrMax = UBound(arrStr) - 1
            ReDim Sub_Main.arrGirlImg(0 To shrMax)

            For shrI = 0 To shrMax
                Sub_Main.arrGirlImg(shrI).name = arrStr(shrI)
                strImageUrl = Sub_Main.MYNET0 & "source/image_dhx/rw/nx/" & Sub_Main.arrGirlImg(shrI).name

                Try
                    ' The MemoryStream is left open because an Image made by Image.FromStream
                    ' needs its stream for its whole lifetime.
                    imgStream = New System.IO.MemoryStream(downloader.DownloadData(strImageUrl))
                    Sub_Main.arrGirlImg(shrI).img = System.Drawing.Image.FromStream(imgStream)
                Catch ex As Exception
                    Sub_Main.arrGirlImg(shrI).img = My.Resources.卡通歌手
                End Try

                ' Still images get frame 1 and a feathered edge from GetFeatherImage with 2.
                Sub_Main.arrGirlImg(shrI).frame = 1
                Sub_Main.arrGirlImg(shrI).img = ModImgSet.GetFeatherImage(Sub_Main.arrGirlImg(shrI).img, 2)

            Next shrI
        Else
            Sub_Main.arrGirlImg = Nothing
        End If

        strFile = Sub_Main.MYNET & "manImg.txt"
        ReDim arrStr(0 To 1)

        foundOK = NetFileReadToArray(strFile, arrStr)
        If foundOK Then

            shrMax = UBound(arrStr) - 1
            ReDim Sub_Main.arrManImg(0 To shrMax)

            For shrI = 0 To shrMax
                Sub_Main.arrManImg(shrI).name = arrStr(shrI)
                strImageUrl = Sub_Main.MYNET0 & "source/image_dhx/" & Sub_Main.arrManImg(shrI).name

                Try
                    imgStream = New System.IO.MemoryStream(downloader.DownloadData(strImageUrl))
                    Sub_Main.arrManImg(shrI).img = System.Drawing.Image.FromStream(imgStream)
                Catch ex As Exception
                    Sub_Main.arrManImg(shrI).img = My.Resources.卡通歌手
                End Try

                Sub_Main.arrManImg(shrI).frame = 1
                Sub_Main.arrManImg(shrI).img = ModImgSet.GetFeatherImage(Sub_Main.arrManImg(shrI).img, 2)
            Next shrI

        Else
            Sub_Main.arrManImg = Nothing
        End If
        Randomize()

        strFile = Sub_Main.MYNET & "foremanImg.txt"
        ReDim arrStr(0 To 1)
        foundOK = NetFileReadToArray(strFile, arrStr)
        Dim n As Short

        If foundOK Then

            shrMax = UBound(arrStr) - 1
            ReDim Sub_Main.arrForeManImg(0 To shrMax)

            For shrI = 0 To shrMax
                Sub_Main.arrForeManImg(shrI).name = arrStr(shrI)
                strImageUrl = Sub_Main.MYNET0 & "source/image_dhx/" & Sub_Main.arrForeManImg(shrI).name

                Try
                    imgStream = New System.IO.MemoryStream(downloader.DownloadData(strImageUrl))
                    Sub_Main.arrForeManImg(shrI).img = System.Drawing.Image.FromStream(imgStream)
                Catch ex As Exception
                    Sub_Main.arrForeManImg(shrI).img = My.Resources.卡通歌手
                End Try

                ' The movement direction comes from the name: "左" gives L, "右" gives R, and
                ' otherwise a Rnd coin flip decides.
                n = InStr(arrStr(shrI), "左")
                If n > 0 Then
                    Sub_Main.arrForeManImg(shrI).moveWay = "L"
                Else
                    n = InStr(arrStr(shrI), "右")
                    If n > 0 Then
                        Sub_Main.arrForeManImg(shrI).moveWay = "R"
                    Else
                        If Rnd() > 0.5 Then
                            Sub_Main.arrForeManImg(shrI).moveWay = "R"
                        Else
                            Sub_Main.arrForeManImg(shrI).moveWay = "L"
                        End If
                    End If
                End If

                Dim objDimension As System.Drawing.Imaging.FrameDimension
                ' Frames are counted along the first frame dimension. Only single-frame images are
                ' feathered, and frame holds the count in either case.
                objDimension = New System.Drawing.Imaging.FrameDimension(Sub_Main.arrForeManImg(shrI).img.FrameDimensionsList(0))

                Dim intCount As Integer = Sub_Main.arrForeManImg(shrI).img.GetFrameCount(objDimension)

                If intCount = 1 Then
                    Sub_Main.arrForeManImg(shrI).img = ModImgSet.GetFeatherImage(Sub_Main.arrForeManImg(shrI).img, 2)
                End If

                Sub_Main.arrForeManImg(shrI).frame = intCount

            Next shrI

        Else
            Sub_Main.arrForeManImg = Nothing
        End If

        strFile = Sub_Main.MYNET & "foregirlImg.txt"
        ReDim arrStr(0 To 1)
        foundOK = NetFileReadToArray(strFile, arrStr)

        If foundOK Then
            shrMax = UBound(arrStr) - 1
            ReDim Sub_Main.arrForeGirlImg(0 To shrMax)

            For shrI = 0 To shrMax
                Sub_Main.arrForeGirlImg(shrI).name = arrStr(shrI)
                strImageUrl = Sub_Main.MYNET0 & "source/image_dhx/" & Sub_Main.arrForeGirlImg(shrI).name

                Try
                    imgStream = New System.IO.MemoryStream(downloader.DownloadData(strImageUrl))
                    Sub_Main.arrForeGirlImg(shrI).img = System.Drawing.Image.FromStream(imgStream)
                Catch ex As Exception
                    Sub_Main.arrForeGirlImg(shrI).img = My.Resources.卡通歌手
                End Try

                n = InStr(arrStr(shrI), "左")
                If n > 0 Then
                    Sub_Main.arrForeGirlImg(shrI).moveWay = "L"
                Else
                    n = InStr(arrStr(shrI), "右")
                    If n > 0 Then
                        Sub_Main.arrForeGirlImg(shrI).moveWay = "R"
                    Else
                        If Rnd() > 0.5 Then
                            Sub_Main.arrForeGirlImg(shrI).moveWay = "R"
                        Else
                            Sub_Main.arrForeGirlImg(shrI).moveWay = "L"
                        End If
                    End If

                End If

                Dim objDimension As System.Drawing.Imaging.FrameDimension
                objDimension = New System.Drawing.Imaging.FrameDimension(Sub_Main.arrForeGirlImg(shrI).img.FrameDimensionsList(0))

                Dim intCount As Integer = Sub_Main.arrForeGirlImg(shrI).img.GetFrameCount(objDimension)
                If intCount = 1 Then
                    Sub_Main.arrForeGirlImg(shrI).img = ModImgSet.GetFeatherImage(Sub_Main.arrForeGirlImg(shrI).img, 2)
                End If

                Sub_Main.arrForeGirlImg(shrI).frame = intCount

            Next shrI

        Else
            Sub_Main.arrForeGirlImg = Nothing

        End If

        arrStr = Nothing

        Randomize()
        Dim key As Short
        Dim FileObj As System.IO.FileInfo
        shrNum = 0
        FileObj = Nothing
        Dim webClient As New WebClient

        myCollection = New Collection

        Do
            ' Gives 1..40, padded to two digits (7 becomes "07") to form the remote file name.
            key = Int(Rnd() * 40 + 1)
            If Not myCollection.Contains(key.ToString) Then
                myCollection.Add("Id", key.ToString)

                strImageUrl = Sub_Main.MYNET0 & "source/image_dhx/zw/hh/" & "玫瑰花蕾" & Right("0" & key.ToString, 2) & ".gif"


                Try
                    shrNum = shrNum + 1
                    strFile = Sub_Main.DirPath & "picture\" & "玫瑰花蕾" & shrNum.ToString & ".jpg"
                    webClient.DownloadFile(strImageUrl, strFile)
                Catch ex As Exception
                End Try
            End If

            ' Forty candidates always contain ten distinct picks, so the loop ends; failed
            ' downloads still count toward the ten.
            If shrNum >= 10 Then
                Exit Do
            End If

        Loop

        myCollection.Clear()
    End Sub

    Friend Sub DownGifBackImg()
        Dim arrCn1() As Char, arrCn2() As Char, arrCn3() As Char, arrCn4() As Char, arrCn5() As Char
        Dim strImageUrl As String, shrMark As Short
        Dim newPath As String, clientdow As WebClient

        ' Picks an animated background for the current song from the characters in its name and
        ' downloads it to work\<name>\a.gif. The groups are checked in order and the first group
        ' with a matching character wins, so a name containing both 雨 and 海 uses the rain list.
        strImageUrl = Sub_Main.MYNET0 & "source/image_dhx/dhbj/"

        ReDim arrCn1(2)
        arrCn1(0) = "雨"
        arrCn1(1) = "苦"
        arrCn1(2) = "泪"


        ReDim arrCn2(7)
        arrCn2(0) = "水"
        arrCn2(1) = "海"
        arrCn2(2) = "浪"
        arrCn2(3) = "波"
        arrCn2(4) = "江"
        arrCn2(5) = "河"
        arrCn2(6) = "湖"
        arrCn2(7) = "流"

        ReDim arrCn3(4)
        arrCn3(0) = "爱"
        arrCn3(1) = "心"
        arrCn3(2) = "我"
        arrCn3(3) = "星"
        arrCn3(4) = "情"

        ReDim arrCn4(2)
        arrCn4(0) = "月"
        arrCn4(1) = "天"
        arrCn4(2) = "树"

        ReDim arrCn5(1)
        arrCn5(0) = "花"
        arrCn5(1) = "姑"


        shrMark = 0

        Randomize()
        If Sub_Main.curMusic.name.IndexOfAny(arrCn1) >= 0 Then

            ' Int(3 * Rnd()) + 1 gives 1..3, one value per Case; the other groups do the same with
            ' their own case counts.
            shrMark = Int(3 * Rnd()) + 1

            Select Case shrMark
                Case 1
                    strImageUrl = strImageUrl & "春雨急下.gif"
                Case 2
                    strImageUrl = strImageUrl & "雨中护花.gif"
                Case 3
                    strImageUrl = strImageUrl & "黑底下雨.gif"
            End Select

        ElseIf Sub_Main.curMusic.name.IndexOfAny(arrCn2) >= 0 Then

            shrMark = Int(9 * Rnd()) + 1

            Select Case shrMark
                Case 1
                    strImageUrl = strImageUrl & "高低瀑布.gif"

                Case 2
                    strImageUrl = strImageUrl & "海浪拍岸.gif"

                Case 3
                    strImageUrl = strImageUrl & "黄金海岸.gif"

                Case 4
                    strImageUrl = strImageUrl & "满流而下.gif"

                Case 5
                    strImageUrl = strImageUrl & "水波城堡.gif"

                Case 6
                    strImageUrl = strImageUrl & "水波楼阁.gif"

                Case 7
                    strImageUrl = strImageUrl & "水上凉亭.gif"

                Case 8
                    strImageUrl = strImageUrl & "烟波渔船.gif"

                Case 9
                    strImageUrl = strImageUrl & "春燕河上飞.gif"
            End Select

        ElseIf Sub_Main.curMusic.name.IndexOfAny(arrCn3) >= 0 Then

            shrMark = Int(6 * Rnd()) + 1

            Select Case shrMark
                Case 1
                    strImageUrl = strImageUrl & "双鸟喃呢.gif"

                Case 2
                    strImageUrl = strImageUrl & "舞台天使.gif"

                Case 3
                    strImageUrl = strImageUrl & "飞花摇曳.gif"

                Case 4
                    strImageUrl = strImageUrl & "黑底喷花.gif"

                Case 5
                    strImageUrl = strImageUrl & "两朵烟花.gif"

                Case 6
                    strImageUrl = strImageUrl & "星星闪烁.gif"
            End Select

        ElseIf Sub_Main.curMusic.name.IndexOfAny(arrCn4) >= 0 Then

            shrMark = Int(5 * Rnd()) + 1

            Select Case shrMark
                Case 1
                    strImageUrl = strImageUrl & "月中楼影.gif"

                Case 2
                    strImageUrl = strImageUrl & "星星闪烁.gif"

                Case 3
                    strImageUrl = strImageUrl & "水中月影.gif"

                Case 4
                    strImageUrl = strImageUrl & "湖上星月.gif"

                Case 5
                    strImageUrl = strImageUrl & "对月联想.gif"
            End Select

        ElseIf Sub_Main.curMusic.name.IndexOfAny(arrCn5) >= 0 Then

            shrMark = Int(3 * Rnd()) + 1

            Select Case shrMark
                Case 1
                    strImageUrl = strImageUrl & "飞花摇曳.gif"

                Case 2
                    strImageUrl = strImageUrl & "黑底喷花.gif"

                Case 3
                    strImageUrl = strImageUrl & "两朵烟花.gif"

            End Select

        End If

        ' When no group matched, the URL still ends at the folder with no ".gif", so nothing is
        ' downloaded. Download errors are ignored, leaving any earlier a.gif in place.
        If InStr(strImageUrl, ".gif") > 0 Then

            Try
                newPath = Sub_Main.DirPath & "work\" & Sub_Main.curMusic.name & "\a.gif"
                clientdow = New System.Net.WebClient()
                clientdow.DownloadFile(strImageUrl, newPath)
            Catch ex As Exception
            End Try
        End If

    End Sub

#End Region

#Region "显示与写到重画网格图"
    '单击"音乐搜索","本地音乐"...时，会触发改动
    Friend Sub DrawSpaceGrid(ByVal shrLineNum As Short)
        ' Rebuilds DataGridView1 as an empty layout for the current ListL11 choice, with
        ' shrLineNum+1 rows, and fits WebBrowser2 below it. An item must be selected in ListL11.
        FPlay.Itself.DataGridView1.Width = FPlay.Itself.Panel3.Width
        FPlay.Itself.DataGridView1.CurrentCell = Nothing
        FPlay.Itself.DataGridView1.Columns.Clear()

        FPlay.Itself.DataGridView1.Rows.Clear()
        FPlay.Itself.DataGridView1.Font = New System.Drawing.Font("宋体", 9)


        Dim CheckCol1 As New DataGridViewCheckBoxColumn()
        Dim CheckCol2 As New DataGridViewCheckBoxColumn()
        Dim LinkCol1 As New DataGridViewLinkColumn()
        Dim LinkCol2 As New DataGridViewLinkColumn()

        CheckCol1.Name = "Check1"
        CheckCol2.Name = "Check2"
        LinkCol1.Name = "Link1"
        LinkCol2.Name = "Link2"

        CheckCol1.Width = 18
        CheckCol2.Width = 18
        CheckCol1.ReadOnly = True : CheckCol2.ReadOnly = True ' only DataGridView1_CellClick flips them

        ' The two 18-pixel check columns plus 4 spare pixels are taken out, and the rest is split
        ' between the link columns. A width of 500 gives 230 each.
        LinkCol1.Width = (FPlay.Itself.DataGridView1.Width - 40) / 2
        LinkCol2.Width = (FPlay.Itself.DataGridView1.Width - 40) / 2

        Dim strL11DATA As String = FPlay.Itself.ListL11.Items(FPlay.Itself.ListL11.SelectedIndex)
        If strL11DATA <> "音乐搜索" Then

            FPlay.Itself.DataGridView1.Columns.Insert(0, CheckCol1)
            FPlay.Itself.DataGridView1.Columns.Insert(1, LinkCol1)
            FPlay.Itself.DataGridView1.Columns.Insert(2, CheckCol2)
            FPlay.Itself.DataGridView1.Columns.Insert(3, LinkCol2)
            LinkCol1.LinkBehavior = LinkBehavior.HoverUnderline
            LinkCol1.TrackVisitedState = True
            LinkCol2.LinkBehavior = LinkBehavior.HoverUnderline
            LinkCol2.TrackVisitedState = True

        ElseIf strL11DATA = "音乐搜索" Then

            ' The search view shows one full-width text column, inserted ahead of "c1".
            FPlay.Itself.DataGridView1.Columns.Add("c1", "第一列")
            Dim TextCol As New DataGridViewTextBoxColumn()
            FPlay.Itself.DataGridView1.Columns.Insert(0, TextCol)
            TextCol.Width = FPlay.Itself.DataGridView1.Width

        End If

        If Sub_Main.netLinkPing = False Then '没有连接上网络
            ' Offline, 35 rows are drawn whatever was requested.
            shrLineNum = 35
            FPlay.Itself.DataGridView1.Height = FPlay.Itself.Panel3.Height
        End If

        '然后展出SHRLINENUM
        For i As Integer = 0 To shrLineNum
            FPlay.Itself.DataGridView1.Rows.Add()

            ' A value of 1 marks the search layout, whose rows are made 7 pixels taller.
            If shrLineNum = 1 Then '即音乐连接搜索栏
                FPlay.Itself.DataGridView1.Rows(i).Height = Sub_Main.LineH + 7
            Else

                FPlay.Itself.DataGridView1.Rows(i).Height = Sub_Main.LineH
            End If
        Next

        FPlay.Itself.DataGridView1.CurrentCell = Nothing

        FPlay.Itself.DataGridView1.Height = (shrLineNum + 2) * Sub_Main.LineH

        If strL11DATA = "音乐搜索" Then
            '再加一个为指令行
            FPlay.Itself.DataGridView1.ReadOnly = False
            Dim strButtonCell As New DataGridViewButtonCell '第1行是按钮行，第0行是文字行
            strButtonCell.Style.BackColor = System.Drawing.Color.LightSteelBlue
            strButtonCell.Value = "单击开始搜索其它网络音乐"
            strButtonCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Row 1's first cell becomes the button. Row 0 gets the prompt in edit mode, and
            ' BeginEdit(True) selects it so typing replaces it.
            FPlay.Itself.DataGridView1.Rows(1).Cells(0) = strButtonCell

            FPlay.Itself.DataGridView1.Rows(0).Cells(0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            FPlay.Itself.DataGridView1.Rows(0).Cells(0).Value = "此处输入完整音乐名"

            FPlay.Itself.DataGridView1.CurrentCell = FPlay.Itself.DataGridView1.Item(0, 0)
            FPlay.Itself.DataGridView1.BeginEdit(True)
        End If

        ' WebBrowser2 fills the part of Panel3 below the grid.
        FPlay.Itself.WebBrowser2.Top = FPlay.Itself.DataGridView1.Height
        FPlay.Itself.WebBrowser2.Height = FPlay.Itself.Panel3.Height - FPlay.Itself.DataGridView1.Height

    End Sub

    '把List21选出中的值写到DataGridView1上
    Friend Sub WriteToGrid()
        ' Fills DataGridView1 with two songs per row from Sub_Main.arrCurMusic: names go in
        ' columns 1 and 3, with their check boxes in columns 0 and 2 ticked. Each filled cell's
        ' position is added to selMusicList together with the item index as text.
        If FPlay.Itself.ListL11.SelectedIndex = -1 Then Exit Sub
        Dim shrKind As Short, shrI As Short, strText As String, shrNum As Short
        Dim strL11DATA As String
        strL11DATA = FPlay.Itself.ListL11.Items(FPlay.Itself.ListL11.SelectedIndex)

        Dim shrRowCount As Short
        shrRowCount = FPlay.Itself.DataGridView1.RowCount
        Dim shrJ As Short, shrK As Short, shrRo As Short, shrMax As Short, shrL As Short
        shrJ = 0
        shrK = 0
        shrKind = Sub_Main.arrCurMusic.Length
        If shrKind <> 0 Then ' 所有都要从0开始
            Sub_Main.selMusicList.Clear()
            shrMax = shrKind - 1
            For shrI = 0 To shrMax
                If shrJ > shrRowCount - 1 Then

                    ' Rows are added on demand once the existing ones are used up.
                    FPlay.Itself.DataGridView1.Rows.Add()
                    FPlay.Itself.DataGridView1.Rows(shrJ).Height = Sub_Main.LineH

                End If

                For shrL = 1 To 3 Step 2
                    ' The item index is 2*row plus 0 or 1, so row 4 holds items 8 and 9. The jump
                    ' out of both loops happens when the index passes the last item, which is how
                    ' the list ends, odd counts included.
                    shrRo = shrJ * 2 + (shrL - 1) / 2
                    If shrRo > shrKind - 1 Then
                        GoTo L0
                    End If

                    If strL11DATA = "本地音乐" Then
                        ' Local entries show only the file name after the last "\".
                        strText = Mid(Sub_Main.arrCurMusic(shrRo), InStrRev(Sub_Main.arrCurMusic(shrRo), "\") + 1)
                        FPlay.Itself.DataGridView1.Rows(shrJ).Cells(shrL).Value = strText

                    Else

                        strText = Sub_Main.arrCurMusic(shrRo)
                        ' Other entries show the text before the first "-". Without a "-" the name
                        ' cell stays empty, although its check box is still ticked.
                        If InStr(strText, "-") > 0 Then
                            strText = Mid(strText, 1, InStr(strText, "-") - 1)
                            FPlay.Itself.DataGridView1.Rows(shrJ).Cells(shrL).Value = strText
                        End If
                    End If

                    FPlay.Itself.DataGridView1.Rows(shrJ).Cells(shrL - 1).Value = True

                    Sub_Main.selMusicList.Add(New System.Drawing.Point(shrJ, shrL), shrRo.ToString)
                Next shrL

                shrJ = shrJ + 1
            Next shrI
        End If

L0:
        ' One extra empty row is always appended after the list.
        FPlay.Itself.DataGridView1.Rows.Add()

        FPlay.Itself.DataGridView1.Rows(shrJ).Height = Sub_Main.LineH

        shrJ = shrJ + 1

        If Sub_Main.netLinkPing Then
            Dim shrHeight As Integer

            ' Online, the grid height is rows plus two lines, capped at Panel3's height minus 200,
            ' so at least 200 pixels remain for WebBrowser2.
            shrHeight = Sub_Main.LineH * (2 + shrJ)
            If shrJ <= 6 Then '即有GV21表中的时间
                shrNum = FPlay.Itself.ListL21.SelectedIndex
                Dim strGv1 As String = Nothing
                If shrNum >= 0 Then
                    strGv1 = FPlay.Itself.ListL21.Items(shrNum)
                End If

            End If

            If shrHeight < FPlay.Itself.Panel3.Height - 200 Then
                FPlay.Itself.DataGridView1.Height = shrHeight
            Else
                FPlay.Itself.DataGridView1.Height = FPlay.Itself.Panel3.Height - 200
            End If

            FPlay.Itself.WebBrowser2.Top = FPlay.Itself.DataGridView1.Height
            FPlay.Itself.WebBrowser2.Height = FPlay.Itself.Panel3.Height - FPlay.Itself.DataGridView1.Height
        End If

        FPlay.Itself.DataGridView1.CurrentCell = Nothing

        FPlay.Itself.ProgressBar1.Visible = False
        FPlay.Itself.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub

#End Region

#Region "清理图片"

    '图片写到重画网格中*************************************************************

    Friend Sub ImgWritToGrid(ByVal arrSltImg() As Bitmap, ByVal bgtPath() As String)
        ' Shows thumbnails two per row in DataGridView2, each with the matching bgtPath entry as
        ' its tooltip, so bgtPath needs at least as many entries as arrSltImg. Nothing happens
        ' when arrSltImg is Nothing.
        If arrSltImg Is Nothing Then Return

        ModControl.EditGcCtl(True)

        With FPlay.Itself.DataGridView2
            .Location = New Point(0, 0)
            .Rows.Clear()
            .Columns.Clear()

            .Width = FPlay.Itself.Panel3.Width

            .ColumnHeadersHeight = 4
            .ColumnHeadersVisible = False

            .RowHeadersWidth = 5
            .ScrollBars = ScrollBars.Vertical
            .Visible = True

        End With


        Dim Column1 As New DataGridViewImageColumn
        Column1.Name = "Image1"
        Column1.ImageLayout = DataGridViewImageCellLayout.Stretch
        FPlay.Itself.DataGridView2.Columns.Add(Column1)
        FPlay.Itself.DataGridView2.Columns(0).Width = (FPlay.Itself.DataGridView2.Width - 2) / 2

        Dim Column2 As New DataGridViewImageColumn
        Column2.Name = "Image2"
        Column2.ImageLayout = DataGridViewImageCellLayout.Stretch
        FPlay.Itself.DataGridView2.Columns.Add(Column2)
        FPlay.Itself.DataGridView2.Columns(1).Width = (FPlay.Itself.DataGridView2.Width - 2) / 2

        Dim shrLine As Integer

        shrLine = UBound(arrSltImg)
        ' At least 15 slots are laid out. Three images give rows 0..7, which are 16 cells: 3
        ' thumbnails and 13 white 108x80 blanks.
        If shrLine < 14 Then shrLine = 14
        ' The Double limit is rounded to Integer, so 16 images (shrLine 15) turn 7.5 into 8 and
        ' give 9 rows.
        For j As Integer = 0 To shrLine / 2
            FPlay.Itself.DataGridView2.Rows.Add()
            FPlay.Itself.DataGridView2.Rows(j).Height = 80

            For i As Integer = 0 To 1

                If j * 2 + i <= UBound(arrSltImg) Then
                    FPlay.Itself.DataGridView2.Rows(j).Cells(i).Value = arrSltImg(j * 2 + i)
                    FPlay.Itself.DataGridView2.Rows(j).Cells(i).ToolTipText = bgtPath(j * 2 + i)
                Else
                    Dim bitMap1 As New Bitmap(108, 80)
                    Dim g As Graphics = Graphics.FromImage(bitMap1)
                    g.FillRectangle(Brushes.White, New Rectangle(0, 0, 108, 80))
                    g.Dispose()
                    FPlay.Itself.DataGridView2.Rows(j).Cells(i).Value = bitMap1
                End If
            Next i
        Next j

    End Sub

#End Region

End Module
