Imports System.Threading

Public Class StartTests
    Private Shared Function NewProgramDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "amv" & Guid.NewGuid().ToString("N")) & "\"
        Directory.CreateDirectory(d & "data") : Directory.CreateDirectory(d & "picture") : Directory.CreateDirectory(d & "work")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "config.xml"), d & "data\config.xml")
        Return d
    End Function

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim t As DateTime = DateTime.Now.AddMilliseconds(ms)
        Do While DateTime.Now < t
            Application.DoEvents() : Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub Start_ShowsFShowThenFPlayWithLocalMusicSelected()
        DirPath = NewProgramDir()
        netLinkPing = False
        SW = Screen.PrimaryScreen.WorkingArea.Width : SH = Screen.PrimaryScreen.WorkingArea.Height
        FShow.Itself.Show()
        FPlay.Itself.Show()
        Pump(300)
        Assert.Equal(New Object() {"本地音乐"}, FPlay.Itself.ListL11.Items.Cast(Of Object).ToArray())
        Assert.Equal("本地音乐", FPlay.Itself.ListL11.SelectedItem)
        Assert.True(FShow.Itself.TopMost)
    End Sub
End Class
