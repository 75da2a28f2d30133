' Stands in for the Windows Media Player ActiveX control (AxWMPLib / WMPLib interop), which cannot run
' here. A plain stand-in: no sound. A clock gives the position, TagLibSharp reads duration and tags
' from the media file (a path, or an http URL fetched through WebClient), and PlayStateChange is
' raised on the UI thread by a WinForms timer, in WMP's order: URL set -> Transitioning (-> Buffering
' while fetching) -> Playing; pause -> Paused; stop -> Stopped; end -> MediaEnded, then Stopped unless
' the handler changed the URL; URL cleared -> Ready; media that cannot be read -> Ready.
' It also stands in for the Windows desktop the wallpaper job writes to: Mono's registry has no
' HKCU\Control Panel\Desktop\Wallpaper, so it is created (or mended when its folder is gone),
' naming wallpaper.bmp in the program folder.
Imports System.IO
Imports Microsoft.Win32

Namespace Global.AxWMPLib
    Public Delegate Sub _WMPOCXEvents_PlayStateChangeEventHandler(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)

    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Public newState As Integer
        Public Sub New(ByVal newState As Integer)
            Me.newState = newState
        End Sub
    End Class

    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements ComponentModel.ISupportInitialize

        Public Event PlayStateChange As _WMPOCXEvents_PlayStateChangeEventHandler
        Public Property OcxState As AxHost.State
        Public ReadOnly settings As New WMPLib.WMPSettings
        Public ReadOnly Ctlcontrols As WMPLib.WMPControls
        ' The last media opened; it stays readable (worker threads read it) after the URL is cleared.
        Public ReadOnly Property currentMedia As WMPLib.WMPMedia = New WMPLib.WMPMedia(Nothing)
        Private ReadOnly pending As New Queue(Of Integer) ' states to raise on the UI thread; also the lock
        Private WithEvents tick As New Timer With {.Interval = 50}
        Private ReadOnly clock As New Stopwatch
        Private pos0 As Double, st As Integer, opened As Boolean, wantPlay As Boolean
        Private murl As String, loadNo As Integer

        Shared Sub New()
            Try
                Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Control Panel\Desktop")
                    Dim w As String = CStr(k.GetValue("Wallpaper", ""))
                    If w = "" OrElse Not Directory.Exists(Path.GetDirectoryName(w)) Then k.SetValue("Wallpaper", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "wallpaper.bmp"))
                End Using
            Catch ex As Exception
                ' No registry to write: the wallpaper job then reports its failure itself.
            End Try
        End Sub

        Public Sub New()
            Ctlcontrols = New WMPLib.WMPControls(Me)
            tick.Start()
        End Sub

        ' The designer brackets its settings with these; the stand-in applies settings at once.
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public Property URL As String
            Get
                Return murl
            End Get
            Set(ByVal value As String)
                SyncLock pending
                    murl = value : loadNo += 1 : opened = False : clock.Reset() : pos0 = 0
                    If String.IsNullOrEmpty(value) Then SetState(WMPLib.WMPPlayState.wmppsReady) : Exit Property
                    wantPlay = settings.autoStart
                    SetState(WMPLib.WMPPlayState.wmppsTransitioning)
                    Dim n As Integer = loadNo
                    Threading.ThreadPool.QueueUserWorkItem(Sub() Open(n, value))
                End SyncLock
            End Set
        End Property

        Private Sub Open(ByVal n As Integer, ByVal url As String)
            If url.Contains("://") Then
                SyncLock pending
                    If n = loadNo Then SetState(WMPLib.WMPPlayState.wmppsBuffering)
                End SyncLock
            End If
            Dim m As New WMPLib.WMPMedia(url)
            SyncLock pending
                If n <> loadNo Then Exit Sub
                _currentMedia = m
                opened = m.duration > 0
                If opened AndAlso wantPlay Then
                    clock.Start() : SetState(WMPLib.WMPPlayState.wmppsPlaying)
                ElseIf Not opened OrElse st <> WMPLib.WMPPlayState.wmppsStopped Then
                    SetState(WMPLib.WMPPlayState.wmppsReady)
                End If
            End SyncLock
        End Sub

        Friend Sub Play()
            SyncLock pending
                If String.IsNullOrEmpty(murl) Then
                    ' No media: WMP goes to Transitioning; the program's handler then falls back to curMusic.link.
                    SetState(WMPLib.WMPPlayState.wmppsTransitioning)
                ElseIf Not opened Then
                    wantPlay = True ' starts once the media is open
                Else
                    clock.Start() : SetState(WMPLib.WMPPlayState.wmppsPlaying)
                End If
            End SyncLock
        End Sub

        Friend Sub Pause()
            SyncLock pending
                If st = WMPLib.WMPPlayState.wmppsPlaying Then clock.Stop() : SetState(WMPLib.WMPPlayState.wmppsPaused)
            End SyncLock
        End Sub

        Friend Sub StopPlay()
            SyncLock pending
                wantPlay = False : clock.Reset() : pos0 = 0
                If Not String.IsNullOrEmpty(murl) Then SetState(WMPLib.WMPPlayState.wmppsStopped)
            End SyncLock
        End Sub

        ' Seconds from the start of the media.
        Friend Property Position As Double
            Get
                Return Math.Min(pos0 + clock.Elapsed.TotalSeconds, currentMedia.duration)
            End Get
            Set(ByVal value As Double)
                SyncLock pending
                    pos0 = value
                    If clock.IsRunning Then clock.Restart() Else clock.Reset()
                End SyncLock
            End Set
        End Property

        ' Called under the lock: a changed state is queued for the UI thread.
        Private Sub SetState(ByVal s As Integer)
            If s = st Then Exit Sub
            st = s : pending.Enqueue(s)
        End Sub

        Private Sub tick_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tick.Tick
            If st = WMPLib.WMPPlayState.wmppsPlaying AndAlso Position >= currentMedia.duration Then
                SyncLock pending
                    clock.Reset() : pos0 = 0 : SetState(WMPLib.WMPPlayState.wmppsMediaEnded)
                End SyncLock
                RaiseStates()
                SyncLock pending
                    If st = WMPLib.WMPPlayState.wmppsMediaEnded Then SetState(WMPLib.WMPPlayState.wmppsStopped)
                End SyncLock
            End If
            RaiseStates()
        End Sub

        Private Sub RaiseStates()
            Do
                Dim s As Integer
                SyncLock pending
                    If pending.Count = 0 Then Exit Do
                    s = pending.Dequeue()
                End SyncLock
                RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(s))
            Loop
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then tick.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace Global.WMPLib
    Public Enum WMPPlayState
        wmppsUndefined = 0
        wmppsStopped = 1
        wmppsPaused = 2
        wmppsPlaying = 3
        wmppsScanForward = 4
        wmppsScanReverse = 5
        wmppsBuffering = 6
        wmppsWaiting = 7
        wmppsMediaEnded = 8
        wmppsTransitioning = 9
        wmppsReady = 10
    End Enum

    Public Class WMPSettings
        Public autoStart As Boolean = True
        Public balance As Integer ' -100 (left) .. 100 (right); nothing to pan without sound
    End Class

    Public Class WMPControls
        Private ReadOnly p As AxWMPLib.AxWindowsMediaPlayer
        Friend Sub New(ByVal player As AxWMPLib.AxWindowsMediaPlayer)
            p = player
        End Sub
        Public Sub play()
            p.Play()
        End Sub
        Public Sub pause()
            p.Pause()
        End Sub
        Public Sub [stop]()
            p.StopPlay()
        End Sub
        Public Property currentPosition As Double
            Get
                Return p.Position
            End Get
            Set(ByVal value As Double)
                p.Position = value
            End Set
        End Property
        ' "mm:ss", as WMP shows it.
        Public ReadOnly Property currentPositionString As String
            Get
                Dim t As Integer = Int(p.Position)
                Return Format(t \ 60, "00") & ":" & Format(t Mod 60, "00")
            End Get
        End Property
    End Class

    ' What the stand-in knows of a media item: its length and the tags WMP's getItemInfo gives.
    Public Class WMPMedia
        Public ReadOnly duration As Double
        Private ReadOnly info As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal url As String)
            If url Is Nothing Then Exit Sub
            Dim name As String = url.Replace("\", "/")
            info("FileType") = Path.GetExtension(name).TrimStart("."c).ToLower()
            info("Title") = Path.GetFileNameWithoutExtension(name)
            Try
                Using s As Stream = If(url.Contains("://"), New MemoryStream(New Net.WebClient().DownloadData(url)), File.OpenRead(name))
                    info("FileSize") = s.Length.ToString()
                    Using f = TagLib.File.Create(New Source With {.Name = Path.GetFileName(name), .ReadStream = s})
                        duration = f.Properties.Duration.TotalSeconds
                        If Not String.IsNullOrEmpty(f.Tag.Title) Then info("Title") = f.Tag.Title
                        info("Author") = f.Tag.FirstPerformer
                    End Using
                End Using
            Catch ex As Exception
                duration = 0 ' missing, unreachable or not a media file WMP could play
            End Try
        End Sub

        ' TagLib reads through this from the opened stream; the type comes from the name's extension.
        Private Class Source
            Implements TagLib.File.IFileAbstraction
            Public Property Name As String Implements TagLib.File.IFileAbstraction.Name
            Public Property ReadStream As Stream Implements TagLib.File.IFileAbstraction.ReadStream
            Public ReadOnly Property WriteStream As Stream Implements TagLib.File.IFileAbstraction.WriteStream
            Public Sub CloseStream(ByVal stream As Stream) Implements TagLib.File.IFileAbstraction.CloseStream
                stream.Dispose()
            End Sub
        End Class

        Public Function getItemInfo(ByVal attr As String) As String
            Dim v As String = Nothing
            Return If(info.TryGetValue(attr, v) AndAlso v IsNot Nothing, v, "")
        End Function
    End Class
End Namespace
