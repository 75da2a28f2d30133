Imports System.Threading

' A fresh program folder (data\config.xml, favorite\, music\, work\, picture\tempImg\) made the
' current Sub_Main.DirPath, and a bounded wait that keeps the UI thread pumping.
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
End Module
