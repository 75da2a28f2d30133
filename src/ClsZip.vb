Imports ICSharpCode.SharpZipLib.Zip

' .zlp packages and the catalogue archive: plain zip files holding the folder's files at the root.
Public Class ClsZip
    ' Extracts zip into the folder d (created when missing), overwriting files there.
    Public Shared Function UnZipFile(ByVal z As String, ByVal d As String) As Boolean
        Try
            If Not IO.File.Exists(z) Then Return False
            Dim fz As New FastZip
            fz.ExtractZip(LocalPath(z), LocalPath(d), Nothing)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Zips the files of folder d (and its subfolders) into z, entry names relative to d.
    Public Shared Function ZipDir(ByVal d As String, ByVal z As String) As Boolean
        Try
            If Not IO.Directory.Exists(d) Then Return False
            Dim fz As New FastZip
            fz.CreateZip(LocalPath(z), LocalPath(d), True, Nothing)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' The program writes paths with "\"; the zip library builds entry names from the path text.
    Private Shared Function LocalPath(ByVal p As String) As String
        Return p.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function
End Class
