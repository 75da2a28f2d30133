' SKELETON (temporary, to be replaced by real code)
Module ModControl
    Friend Sub ErrShow(ByVal msg As String)
        Throw New NotImplementedException
    End Sub
    Friend Sub EditGcCtl(ByVal a As Boolean)
        Throw New NotImplementedException
    End Sub
    Friend Sub YpCheck()
        Throw New NotImplementedException
    End Sub
    Friend Sub SeekEnd(ByVal a As Boolean, Optional ByVal b As Boolean = True)
        Throw New NotImplementedException
    End Sub
    Friend Sub Gckz(ByVal a As Boolean)
        Throw New NotImplementedException
    End Sub
    Friend Sub WindowControl(ByVal a As Boolean)
        Throw New NotImplementedException
    End Sub
    Friend Sub PlayFmFlash(ByVal f As String)
        Throw New NotImplementedException
    End Sub
    Friend Sub GetScjWj()
        Throw New NotImplementedException
    End Sub
    Friend Sub GetGsLb(ByVal s As String)
        Throw New NotImplementedException
    End Sub
    Friend Function CreatMusicDirectory(ByVal s As String) As Boolean
        Throw New NotImplementedException
    End Function
End Module
