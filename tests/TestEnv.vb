Imports System.Threading
Imports System.Reflection

' A fresh program folder (data\config.xml, favorite\, music\, work\, picture\tempImg\) made the
' current Sub_Main.DirPath, a bounded wait that keeps the UI thread pumping, and the ways tests start the
' windows, answer dialogs and raise what the UI raises.
Public Module TestEnv
    Public Function NewProgramDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "amv" & Guid.NewGuid().ToString("N")) & "\"
        For Each s As String In {"data", "favorite", "music", "work", "picture\tempImg"}
            Directory.CreateDirectory(d & s)
        Next
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "config.xml"), d & "data\config.xml")
        ' What FPlay_Load checks before it registers the .zlp type.
        File.WriteAllText(d & "AutoMV.exe", "")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "picture", "zlp_file.ico"), d & "picture\zlp_file.ico")
        Sub_Main.DirPath = d
        ' The program's context rather than xunit's, which would wait for FShow's endless worker to end.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Return d
    End Function

    Public Function WaitFor(ByVal ok As Func(Of Boolean), Optional ByVal seconds As Double = 10) As Boolean
        Dim t0 As Date = Now
        While Not ok() AndAlso (Now - t0).TotalSeconds < seconds
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return ok()
    End Function

    ' FShow, then FPlay with its categories, as Sub_Main opens them.
    Public Function StartForms() As FPlay
        SW = Screen.PrimaryScreen.WorkingArea.Width : SH = Screen.PrimaryScreen.WorkingArea.Height
        FPlay.Itself.Dispose()
        FShow.Itself.Show()
        FPlay.Itself.Show()
        WaitFor(Function() FPlay.Itself.ListL11.Items.Count > 0)
        Return FPlay.Itself
    End Function

    ' Answers the next modal window (message box, or Mono's file/folder dialog after fill) with r.
    Public Sub Answer(ByVal r As DialogResult, Optional ByVal fill As Action(Of Object) = Nothing)
        Dim t As New Windows.Forms.Timer With {.Interval = 100}, n As Integer
        AddHandler t.Tick, Sub()
                               Dim w As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Modal)
                               n += 1
                               If w Is Nothing AndAlso n < 100 Then Exit Sub
                               t.Dispose()
                               If w Is Nothing Then Exit Sub
                               If fill IsNot Nothing Then fill(w.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(w))
                               w.DialogResult = r
                           End Sub
        t.Start()
    End Sub

    ' The song stopped, so none plays on into the next test.
    Public Sub StopPlayer()
        FPlay.Itself.MPlayer.Ctlcontrols.stop()
        WaitFor(Function() playState <> WMPLib.WMPPlayState.wmppsPlaying, 2)
    End Sub

    ' What the UI raises: a label's Click, a grid's CellClick, a mouse press.
    Public Sub Raise(ByVal c As Control, ByVal name As String, ByVal e As EventArgs)
        c.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub
End Module
