' SKELETON (temporary, to be replaced by real code)
Partial Module ModFunction
    Friend Declare Function LoadCursorFromFile Lib "user32" Alias "LoadCursorFromFileA" (ByVal f As String) As IntPtr
    Friend Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal a As Integer, ByVal b As Integer, ByVal c As String, ByVal d As Integer) As Integer
    Friend Function ReadXml(ByVal f As String, ByVal n As String, ByVal a As String) As String
        Throw New NotImplementedException
    End Function
    Friend Function ModifyXml(ByVal f As String, ByVal n As String, ByVal a As String, ByVal v As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Function GetImgForArray(ByVal f As String) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function CountSonString(ByVal s As String, ByVal t As String) As Integer
        Throw New NotImplementedException
    End Function
    Friend Function SonIndexMonth(ByVal s As String, ByVal t As String, ByVal k As Integer) As Integer
        Throw New NotImplementedException
    End Function
    Friend Function GetSum(ByVal s As String) As Single
        Throw New NotImplementedException
    End Function
    Friend Function GetEnglishWordSum(ByVal s As String) As Integer
        Throw New NotImplementedException
    End Function
    Friend Function GetWordType(ByVal s As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Function Hz2Py(ByVal s As String) As String
        Throw New NotImplementedException
    End Function
    Friend Function GetWordSize(ByVal s As String, ByVal f As Font) As Size
        Throw New NotImplementedException
    End Function
    Friend Function MoreStringCheck(ByVal s As String, ByVal w() As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Function FindTimePoint(ByVal t As Single, ByVal ts() As Single, ByVal c As Integer) As Integer
        Throw New NotImplementedException
    End Function
    Friend Function GetHaxCode(ByVal f As String) As String
        Throw New NotImplementedException
    End Function
    Friend Function GetFileNum(ByVal d As String, ByVal e As String) As Integer
        Throw New NotImplementedException
    End Function
    Friend Function GetMachineId() As String
        Throw New NotImplementedException
    End Function
    Friend Function JmjmFile(ByVal f As String, ByVal k As String, ByVal o As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Sub SetProcessWorkingSetSize()
        Throw New NotImplementedException
    End Sub
    Friend Function DataSeek(ByVal f As String, ByVal t As String, ByVal s As String) As Boolean
        Throw New NotImplementedException
    End Function
End Module
