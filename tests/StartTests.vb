Imports Microsoft.Win32

''' <summary>
''' Each test starts the forms on a fresh program folder and reads the config and registry they
''' leave.
''' </summary>
Public Class StartTests
    ' FPlay's Load and Shown run once per window, so each test starts a new one (StartForms), as at start.
    <Fact>
    Public Sub Start_Offline_ShowsFShowThenFPlayWithLocalMusicOnly()
        NewProgramDir()
        ' Offline, only the local category is listed and ListBox4 stays disabled.
        netLinkPing = False
        Dim f As FPlay = StartForms()
        Assert.True(FShow.Itself.Visible)
        Assert.Equal(New Object() {"本地音乐"}, f.ListL11.Items.Cast(Of Object).ToArray())
        Assert.Equal("本地音乐", f.ListL11.SelectedItem)
        Assert.False(f.ListBox4.Enabled)
    End Sub

    <Fact>
    Public Sub FPlayLoad_AppliesConfig_AndRegistersZlpTypeOnce()
        Dim d As String = NewProgramDir()
        netLinkPing = False
        ' Written before the start, so FPlay's Load applies them.
        ModifyXml(d & "data\config.xml", "视窗置前", "title", "False")
        ModifyXml(d & "data\config.xml", "较大图片", "title", "True")
        Dim f As FPlay = StartForms()
        Assert.False(f.mnuSczq.Checked)
        Assert.False(FShow.Itself.TopMost)
        Assert.True(f.mnuJdtp.Checked)
        Assert.Equal(300, ImgMaxSize)
        Assert.Equal("True", ReadXml(d & "data\config.xml", "文件关联", "title"))
        ' Load registers .zlp under zlpfile, whose command passes the quoted program path and the
        ' file.
        Assert.Equal("zlpfile", Registry.ClassesRoot.OpenSubKey(".zlp").GetValue(""))
        Assert.Equal("""" & d & "AutoMV.exe"" ""%1""", Registry.ClassesRoot.OpenSubKey("zlpfile\shell\open\command").GetValue(""))
        ' The second start reads True again, so FShow is on top.
        ModifyXml(d & "data\config.xml", "视窗置前", "title", "True")
        StartForms()
        Assert.True(FShow.Itself.TopMost)
    End Sub
End Class
