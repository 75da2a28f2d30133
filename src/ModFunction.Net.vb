' SKELETON (temporary, to be replaced by real code)
Partial Module ModFunction
    Friend Function NetLinked() As Boolean
        Throw New NotImplementedException
    End Function
    Friend Function UrlIsExist(ByVal u As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Function ReadWebCode(ByVal u As String) As String
        Throw New NotImplementedException
    End Function
    Friend Function NetTextReadToArray(ByVal u As String, ByRef a() As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Function LoadWebImage(ByVal u As String, ByVal b As Bitmap) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function GetMusicLink(ByVal h As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Sub SeekImage()
        Throw New NotImplementedException
    End Sub
    Friend Sub GetUpInfo()
        Throw New NotImplementedException
    End Sub
End Module
