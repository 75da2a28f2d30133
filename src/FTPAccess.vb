Imports System.Net

' A small FTP client on the site's host (MYNET), over FtpWebRequest.
Public Class FTPAccess
    Public UserName As String = "anonymous"
    Public Password As String = MyMm
    Private dir As String = "/"
    Private logged As Boolean

    Private Function Request(ByVal path As String, ByVal method As String) As FtpWebRequest
        Dim r As FtpWebRequest = CType(WebRequest.Create("ftp://" & New Uri(MYNET).Host & path), FtpWebRequest)
        r.Credentials = New NetworkCredential(UserName, Password)
        r.Method = method
        r.KeepAlive = False
        Return r
    End Function

    ' True when the server accepts the user and lists the folder.
    Private Function CanList(ByVal path As String) As Boolean
        Try
            Request(path, WebRequestMethods.Ftp.ListDirectory).GetResponse().Close()
            Return True
        Catch ex As WebException
            Return False
        End Try
    End Function

    Public Function Login() As Boolean
        logged = CanList("/")
        Return logged
    End Function

    Public Function ChangeDirectory(ByVal d As String) As Boolean
        If Not logged OrElse Not CanList(d.TrimEnd("/"c) & "/") Then Return False
        dir = d.TrimEnd("/"c) & "/"
        Return True
    End Function

    ' Fetches remote file r of the current folder into local file l; b = "true" for binary mode.
    Public Sub DownloadFile(ByVal r As String, ByVal l As String, ByVal b As String)
        If Not logged Then Throw New InvalidOperationException("not logged in")
        Dim q As FtpWebRequest = Request(dir & r, WebRequestMethods.Ftp.DownloadFile)
        q.UseBinary = (LCase(b) = "true")
        Using resp As WebResponse = q.GetResponse(), s As IO.Stream = resp.GetResponseStream(), f As IO.Stream = IO.File.Create(l)
            s.CopyTo(f)
        End Using
    End Sub

    Public Sub CloseConnection()
        dir = "/"
    End Sub

    Public Sub QUIT()
        logged = False
    End Sub
End Class
