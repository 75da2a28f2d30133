' SKELETON (temporary, to be replaced by real code)
Module ModImgSet
    Friend Function GetFeatherImage(ByVal b As Bitmap, ByVal n As Integer) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function MakeThumbnail(ByVal p As String, ByVal w As Integer, ByVal h As Integer) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function DrawTransImage2(ByVal b As Bitmap, ByVal a As Byte) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function RotateImage(ByVal b As Bitmap, ByVal a As Single) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function DrawGradualImage(ByVal w As Integer, ByVal h As Integer, ByVal c() As Color) As Image
        Throw New NotImplementedException
    End Function
    Friend Function DrawGcImg(ByVal s As String, ByVal f As Font) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function GetWallPaperImg(ByVal n As Integer) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function Get219skyBackImg(ByVal n As Integer) As Bitmap
        Throw New NotImplementedException
    End Function
    Friend Function GetImgForWallpaper(ByRef a() As String) As Boolean
        Throw New NotImplementedException
    End Function
    Friend Sub IntRnd1(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e)
    End Sub
    Friend Sub IntRnd2(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e)
    End Sub
    Friend Sub IntRnd12(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e, ByRef f, ByRef g, ByRef h, ByRef i, ByRef j, ByRef k, ByRef l)
    End Sub
    Friend Sub IntRnd22(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e)
    End Sub
    Friend Sub IntRnd23(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e, ByRef f, ByRef g, ByRef h, ByRef i, ByRef j, ByRef k)
    End Sub
    Friend Sub IntRnd25(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e, ByRef f, ByRef g)
    End Sub
    Friend Sub IntRnd26(ByRef a, ByRef b, ByRef c, ByRef d)
    End Sub
    Friend Sub IntRnd32(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e, ByRef f)
    End Sub
    Friend Sub IntRnd33(ByRef a, ByRef b, ByRef c)
    End Sub
    Friend Sub IntRnd35(ByRef a, ByRef b, ByRef c, ByRef d)
    End Sub
    Friend Sub IntRnd36(ByRef a, ByRef b, ByRef c, ByRef d, ByRef e, ByRef f)
    End Sub
    Friend Sub IntRnd38(ByRef a, ByRef b, ByRef c, ByRef d)
    End Sub
    Friend Sub GetRainArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
    End Sub
    Friend Sub GetLeafArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
    End Sub
    Friend Sub GetSnowArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
    End Sub
    Friend Sub GetFlowerArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single, ByVal s As String)
    End Sub
    Friend Sub GetHeartArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
    End Sub
    Friend Sub GetFireArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
    End Sub
End Module
