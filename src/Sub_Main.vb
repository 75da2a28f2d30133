Imports System.Web
Imports System.IO
Imports System.Threading
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports WMPLib
Imports ICSharpCode
Module Sub_Main
    ''' <summary>
    ''' Filled at startup from the primary screen's working area; being Short, a width or height
    ''' above 32767 would overflow on assignment.
    ''' </summary>
    Public SW, SH As Short
    Public w0, h0 As Single
    Public imgJs As Short
    Public ImgAllNum As Integer
    Public musicImgJs, shrNextJs As Short
    Public DhGb, SxGb As Cursor
    Public intDqh As Short
    Public gcsxWt As Single '歌词收线偏头
    Public collMusicMainLinkJs As Short  '批次索引
    Public musicDqjd As Single  '歌词的定位进度值
    Public BaiduTpStep, BaiduGcStep, BaiduYyStep As Short  '百度图片，乐谱，音乐 网址获取步骤
    Public ImgMaxSize As Integer   '影片大小
    Public DirPath As String
    Public BaiduTpID, BaiduTpArr, BaiduGcID, BaiduYyID As String  '网络返回的图片,歌词,音乐网址
    Public playState As WMPPlayState
    Public jqm As String
    Public ZlpFile As String
    Public blnReg As Boolean  '是否软件注册
    Public blnSeekStart As Boolean  '音数的前半部份正导入
    Public blnForeLock As Boolean '前景简图是否写入
    Public getAuthorImg As Boolean  '生成歌词图片
    Public netLinkPing As Boolean  '网络联通性
    Public blnPlayStart As Boolean  '是否开始播放
    Public blnDmtms, blnBackSeekImg, blnShowYp, blnAllThrStop As Boolean
    Public musicFont As Font
    Public curMusic As musicInfor  '当前歌曲信息
    Public ypImg As Bitmap   '话筒的随机图片集
    Public arrManImg(), arrGirlImg(), arrForeManImg(), arrForeGirlImg() As foreStruc '男女前景图片集合
    Public arrYdImg() As String   '随机切换桌面图片集
    Public arrPartImg() As partStruc '粒子的图片集
    Public arrWallPaper() As String '背景图片地址
    Public colYsgc1 As Collection   '音数-歌词【格式：音数,第几段歌词】
    Public colYsgc2 As Collection   '第几段歌词-音数【格式：第几段歌词,音数】
    Public arrlrcGc() As String  '页面获取到的歌词
    Public arrLrcBj() As String  '保存歌词数据
    Public arrLrcHx() As Single  '获取到的歌词行宽
    Public arrLrcZx() As GcZxStruc  '歌词逐行数据
    Public arrAllMusic() As String  '所有养片数组
    Public arrCurMusic() As String  '搜索到的养片数组
    Public arrGsJj() As String  '公司简介
    Public MdbRow As DataRow
    Public MdbTable As DataTable

    Public BBH As Single = 9
    Public SJKH As Integer = 0
    Public LineH As Short = 18
    Public ShowImgSleep As Short = 40
    ''' <summary>
    ''' Base address that the startup code joins with a file name to download missing files (the
    ''' interop library, config.xml, gg.swf and musi.rar).
    ''' </summary>
    Public MYNET As String = "http://www.autoplayer.example/AutoMv/"
    ''' <summary>
    ''' Site root without the sub-folder used by MYNET.
    ''' </summary>
    Public MYNET0 As String = "http://www.autoplayer.example/"
    Public MyMm As String = "YOUR_PASSWORD"
    ''' <summary>
    ''' These collections are created with the module, so other code can add to them without a
    ''' Nothing check.
    ''' </summary>
    Public collMusicLinkLb As New Collection   '音乐文件的所有网址链接地址集合
    Public collMusicMainLink As New Collection  '所有音乐文件的链接地址集合
    Public collZpName As New Collection   '养片文件夹名集合
    Public selMusicList As New Collection  '选中的音乐索引
    ''' <summary>
    ''' One shared instance of each window for the whole program, so state set on it persists
    ''' between uses.
    ''' </summary>
    Public FWeb As New FWebYp  '广告浏览窗口
    Public FImg As New ImgBrows   '图片浏览窗口

    Public Structure DrawBuffer
        Public bitSave As Bitmap
        Public grpDraw As Graphics
    End Structure


    ''' <summary>
    ''' Element type of arrLrcZx, which holds the lyric data line by line.
    ''' </summary>
    Public Structure GcZxStruc
        Public zxc As String
        Public zxcSum As Single
        Public qhsz As Single
        Public ok As Boolean
    End Structure

    Public Structure foreStruc
        Public name As String
        Public frame As Single
        Public img As Bitmap
        Public moveWay As String
    End Structure

    ''' <summary>
    ''' Type of curMusic: it keeps the current song and the one queued next side by side, with
    ''' separate name, link and download flags.
    ''' </summary>
    Public Structure musicInfor   '当前歌曲,下一首待播歌曲
        Public name As String
        Public next_name As String
        Public gsname As String
        Public link As String
        Public next_link As String
        Public gspic As Bitmap
        Public yysc As Double
        Public dqjd As Double  '当前进度
        Public gsjj As String  '歌手简介
        Public gsjjCd As Integer
        Public gchxc As String    '歌词行宽设置
        Public yyhxc As String
        Public music_download As Boolean
        Public next_musicDown As Boolean
    End Structure

        ''' <summary>
        ''' Element type of arrPartImg: a position, a velocity and an image for each particle.
        ''' </summary>
        Public Structure partStruc   '粒子的图片集
            Public x As Single
            Public y As Single
            Public vx As Single
            Public vy As Single
            Public dltL As Single
            Public dltR As Single
            Public img As Bitmap
        End Structure


    ''' <summary>
    ''' Windows Forms and COM components such as the media player need a single-threaded apartment
    ''' on the thread that runs the forms.
    ''' </summary>
    <STAThread()>
    Public Sub main()
        ' The count includes this process, so more than one means another process with the same
        ' name is already running, even if it started from another folder. End stops the program
        ' at once.
        If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
            MessageBox.Show("不允许重复启动！", "禁止运行", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If
        ' Built from the working directory, not the executable's folder, and ends with a backslash
        ' so later paths can be joined straight on.
        DirPath = Directory.GetCurrentDirectory & "\"
        Dim strPath0 As String = DirPath & "favorite\"
        ' Only the favorite folder is required: if it cannot be created, the program asks for
        ' administrator rights and exits. The folders after it swallow any failure and startup
        ' goes on.
        If Not Directory.Exists(strPath0) Then
            Try
                Directory.CreateDirectory(strPath0)
            Catch ex As Exception
                MsgBox("请以管理员身份进入系统！", MsgBoxStyle.Information, "友情提示")
                End
            End Try
        End If

        strPath0 = DirPath & "picture\tempImg\"
        If Not Directory.Exists(strPath0) Then
            Try
                Directory.CreateDirectory(strPath0)
            Catch ex As Exception
            End Try
        End If

        strPath0 = DirPath & "work\"
        If Not Directory.Exists(strPath0) Then
            Try   '增加这个文件夹后，还是有用户创建目录时有权限问题，特别是win7后，所以创建目录用try
                Directory.CreateDirectory(strPath0)
            Catch ex As Exception
            End Try
        End If

        strPath0 = DirPath & "music\"
        If Not Directory.Exists(strPath0) Then
            Try
                Directory.CreateDirectory(strPath0)
            Catch ex As Exception
            End Try
        End If

        ' The result is kept in netLinkPing for later code; a failed check only shows a warning,
        ' and startup continues.
        netLinkPing = NetLinked()
        If Not netLinkPing Then
            MsgBox("读网站数据失败，不能播放在线音乐！", MsgBoxStyle.Information, "友情提示")
        End If

        Dim interopDll As String = DirPath & "Interop.SHDocVw.dll"
        Dim netMsg As String = MYNET & "Interop.SHDocVw.dll"
        ' Downloaded only when the file is missing; any error is ignored, so the file may still be
        ' absent afterwards.
        If Not File.Exists(interopDll) Then
            Try
                DownFile(netMsg, interopDll)
            Catch ex As Exception
            End Try
        End If

        Dim dataPath As String = DirPath & "data\"
        ' A missing config.xml marks a first run. Each download has its own Try, so one failed
        ' download does not stop the others. A failure outside them, such as creating the data
        ' folder, reaches the outer Catch and ends the program.
        If Not File.Exists(dataPath & "config.xml") Then
            MsgBox("检测到有新数据需要更新,请耐心等候！", MsgBoxStyle.OkOnly)
            Try
                Directory.CreateDirectory(dataPath)
                Dim cfgMusic As String = dataPath & "config.xml"
                netMsg = MYNET & "config.xml"
                Try
                    DownFile(netMsg, cfgMusic)
                Catch ex As Exception
                End Try

                ' fm.swf is moved from the program folder into data by copying and then deleting.
                ' File.Copy does not overwrite, so an existing data\fm.swf throws and the outer
                ' Catch ends the program.
                cfgMusic = DirPath & "fm.swf"
                If File.Exists(cfgMusic) Then
                    File.Copy(cfgMusic, dataPath & "fm.swf")
                    File.Delete(cfgMusic)
                End If

                cfgMusic = dataPath & "gg.swf"
                netMsg = MYNET & "gg.swf"
                Try
                    DownFile(netMsg, cfgMusic)
                Catch ex As Exception
                End Try

                cfgMusic = dataPath & "musi.rar"
                netMsg = MYNET & "musi.rar"
                Try
                    DownFile(netMsg, cfgMusic)
                Catch ex As Exception
                End Try
            Catch ex As Exception
                MsgBox("请以管理员身份进入系统！", MsgBoxStyle.Information, "友情提示")
                End
            End Try
        End If

        ' The animated busy cursor is used if its file exists; otherwise the standard wait cursor
        ' is used. The hand cursor below follows the same pattern.
        Dim ani As String = DirPath & "picture\gb0.ani"
        If File.Exists(ani) Then
            Dim hCursor As IntPtr = LoadCursorFromFile(ani)
            DhGb = New Cursor(hCursor)
        Else
            DhGb = Cursors.WaitCursor
        End If

        ani = DirPath & "picture\gbHand.cur"
        If File.Exists(ani) Then
            Dim hCursor As IntPtr = LoadCursorFromFile(ani)
            SxGb = New Cursor(hCursor)
        Else
            SxGb = Cursors.Hand
        End If

        SW = Screen.PrimaryScreen.WorkingArea.Width
        SH = Screen.PrimaryScreen.WorkingArea.Height
        ZlpFile = GetZlpFile(DirPath)
        blnReg = True
        ' Runs on its own thread so the window can open without waiting. It is a foreground
        ' thread, so the process stays alive until it finishes, even after the window closes.
        Dim thrDelDir As New Thread(AddressOf DeleteWorkDirectory)   '修改共悉数据集目录
        thrDelDir.Start()

        ' Blocks until the main form closes, so all the shared state above must be set before this
        ' call.
        Application.Run(FShow.Itself)
    End Sub
End Module
