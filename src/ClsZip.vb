' SKELETON (temporary, to be replaced by real code)
Public Class ClsZip
    Public Shared Function UnZipFile(ByVal z As String, ByVal d As String) As Boolean
        Throw New NotImplementedException
    End Function
    Public Shared Function ZipDir(ByVal d As String, ByVal z As String) As Boolean
        Throw New NotImplementedException
    End Function
End Class
