' SKELETON (temporary, to be replaced by real code)
Public Class FTPAccess
    Public Function Login() As Boolean
        Throw New NotImplementedException
    End Function
    Public Function ChangeDirectory(ByVal d As String) As Boolean
        Throw New NotImplementedException
    End Function
    Public Sub DownloadFile(ByVal r As String, ByVal l As String, ByVal b As String)
        Throw New NotImplementedException
    End Sub
    Public Sub CloseConnection()
    End Sub
    Public Sub QUIT()
    End Sub
End Class
