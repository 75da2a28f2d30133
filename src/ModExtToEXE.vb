' Registers or removes a file-extension association under HKEY_CLASSES_ROOT that opens files with
' a given executable and icon, then tells the shell that associations changed. It also scans the
' command-line arguments for a .zlp file and the folder of an .exe argument.
Imports Microsoft.Win32
Imports System.Web
Imports System.Web.HttpUtility

Module ModExtToEXE
Private Declare Sub SHChangeNotify Lib "shell32" (ByVal wEventId As Int32, ByVal uFlags As Int32, ByVal dwItem1 As Int32, ByVal dwItem2 As Int32)
Private Const SHCNE_ASSOCCHANGED As Integer = &H8000000
Private Const SHCNF_IDLIST As Short = &H0

Public Sub regMyExeFile(ByVal EXEPath As String, ByVal IcoPath As String, ByVal Ext As String, ByVal Add_Del As Boolean)

    If Add_Del = True Then
        With My.Computer.Registry.ClassesRoot
            ' The extension key's default value names the class key built below, e.g. Ext "zlp"
            ' maps ".zlp" to "zlpfile".
            .CreateSubKey("." & Ext).SetValue("", Ext & "file", RegistryValueKind.String)
            .CreateSubKey(Ext & "file").CreateSubKey("DefaultIcon").SetValue("", IcoPath, RegistryValueKind.String)
            ' Quoting both the exe path and %1 keeps paths containing spaces as single arguments.
            .OpenSubKey(Ext & "file", True).CreateSubKey("shell").CreateSubKey("open").CreateSubKey("command").SetValue("", """" & EXEPath & """ ""%1""", RegistryValueKind.String)
        End With
    Else
        With My.Computer.Registry.ClassesRoot
            ' DeleteSubKeyTree throws if the key does not exist.
            .DeleteSubKeyTree("." & Ext)
            .DeleteSubKeyTree(Ext & "file")
        End With
    End If
    ' Without this notification, Explorer may keep showing stale icons and handlers.
    Call SHChangeNotify(SHCNE_ASSOCCHANGED, SHCNF_IDLIST, 0, 0)
End Sub

    Public Function GetZlpFile(ByRef exeDir As String) As String
        Dim sBuf() As String
        Dim i As Integer
        Dim zlp As String = Nothing

        sBuf = Environment.GetCommandLineArgs

        If sBuf.Length > 0 Then
            For i = 0 To UBound(sBuf)
                If LCase(Microsoft.VisualBasic.Right(sBuf(i), 4)) = ".zlp" Then
                    ' Dir yields only the file name without its folder; a later .zlp argument
                    ' overwrites an earlier one.
                    zlp = Dir(sBuf(i), vbNormal)
                ElseIf LCase(Microsoft.VisualBasic.Right(sBuf(i), 4)) = ".exe" Then
                    ' The trailing separator is kept, e.g. "C:\App\prog.exe" gives "C:\App\".
                    exeDir = Mid(sBuf(i), 1, sBuf(i).LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                End If
            Next i
        End If
        sBuf = Nothing
        ' Returns Nothing when no argument ends in .zlp.
        Return zlp
    End Function
End Module
