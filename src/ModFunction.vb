Imports System.IO
Imports System.Xml
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

Partial Module ModFunction
    Friend Declare Function LoadCursorFromFile Lib "user32" Alias "LoadCursorFromFileA" (ByVal f As String) As IntPtr
    Friend Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal a As Integer, ByVal b As Integer, ByVal c As String, ByVal d As Integer) As Integer
    Private Declare Function SetWorkingSet Lib "kernel32" Alias "SetProcessWorkingSetSize" (ByVal hProcess As IntPtr, ByVal min As Integer, ByVal max As Integer) As Integer

    ' Attribute a of the element n under the root of the xml file f; "" when missing or unreadable.
    Friend Function ReadXml(ByVal f As String, ByVal n As String, ByVal a As String) As String
        Try
            Dim doc As New XmlDocument
            Using s As Stream = File.OpenRead(f)
                doc.Load(s)
            End Using
            Dim e As XmlElement = doc.DocumentElement(n)
            If e Is Nothing Then Return ""
            Return e.GetAttribute(a)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Friend Function ModifyXml(ByVal f As String, ByVal n As String, ByVal a As String, ByVal v As String) As Boolean
        Try
            Dim doc As New XmlDocument
            Using s As Stream = File.OpenRead(f)
                doc.Load(s)
            End Using
            Dim e As XmlElement = doc.DocumentElement(n)
            If e Is Nothing Then Return False
            e.SetAttribute(a, v)
            Using s As Stream = File.Create(f)
                doc.Save(s)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' The picture is read from memory, so the file stays free to be replaced or deleted.
    Friend Function GetImgForArray(ByVal f As String) As Bitmap
        Try
            Dim b As New Bitmap(New MemoryStream(File.ReadAllBytes(f)))
            Return If(b.Width > 0, b, Nothing) ' under Mono bytes that are no picture give a Bitmap whose Width throws
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Function CountSonString(ByVal s As String, ByVal t As String) As Integer
        If s = "" OrElse t = "" Then Return 0
        Return (s.Length - s.Replace(t, "").Length) \ t.Length
    End Function

    ' 1-based position (as InStr) of the k-th occurrence of t in s; 0 when there are fewer.
    Friend Function SonIndexNth(ByVal s As String, ByVal t As String, ByVal k As Integer) As Integer
        Dim p As Integer = 0
        For i As Integer = 1 To k
            p = InStr(p + 1, s, t)
            If p = 0 Then Return 0
        Next
        Return p
    End Function

    ' Sum of the beat digits, e.g. "213" gives 6.
    Friend Function GetSum(ByVal s As String) As Single
        Dim n As Single = 0
        For Each c As Char In s
            n += Val(c)
        Next
        Return n
    End Function

    Friend Function GetEnglishWordSum(ByVal s As String) As Integer
        Return s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    ' True when the text holds a Chinese character.
    Friend Function GetWordType(ByVal s As String) As Boolean
        Return s IsNot Nothing AndAlso s.Any(Function(c) c >= ChrW(&H4E00) AndAlso c <= ChrW(&H9FA5))
    End Function

    ' Pinyin initial of a Chinese character from its GB2312 code; any other character comes back
    ' upper-cased.
    Friend Function Hz2Py(ByVal s As String) As String
        Dim ch As String = UCase(Left(s, 1))
        Dim b() As Byte = System.Text.Encoding.GetEncoding("gb2312").GetBytes(ch)
        If b.Length < 2 Then Return ch
        Dim code As Integer = b(0) * 256 + b(1)
        Dim starts() As Integer = {45217, 45253, 45761, 46318, 46826, 47010, 47297, 47614, 48119, 49062, 49324, 49896, 50371, 50614, 50622, 50906, 51387, 51446, 52218, 52698, 52980, 53689, 54481, 55290}
        Const letters As String = "ABCDEFGHJKLMNOPQRSTWXYZ"
        For i As Integer = 0 To letters.Length - 1
            If code >= starts(i) AndAlso code < starts(i + 1) Then Return letters.Chars(i)
        Next
        Return ch
    End Function

    Friend Function GetWordSize(ByVal s As String, ByVal f As Font) As Size
        Return TextRenderer.MeasureText(s, f)
    End Function

    ' True when s holds one of the words as a whole word (case-sensitive).
    Friend Function MoreStringCheck(ByVal s As String, ByVal w() As String) As Boolean
        Return w.Any(Function(x) Regex.IsMatch(s, "\b" & Regex.Escape(x) & "\b"))
    End Function

    ' Index of the last time in ts that t has reached; -1 before the first. c (the index found last
    ' time) only shortens the search.
    Friend Function FindTimePoint(ByVal t As Single, ByVal ts() As Single, ByVal c As Integer) As Integer
        If ts Is Nothing OrElse ts.Length = 0 OrElse t < ts(0) Then Return -1
        Dim i As Integer = c
        If i < 0 OrElse i >= ts.Length OrElse ts(i) > t Then i = 0
        Do While i < ts.Length - 1 AndAlso ts(i + 1) <= t
            i += 1
        Loop
        Return i
    End Function

    ' MD5 of the file as hex text.
    Friend Function GetFileHashCode(ByVal f As String) As String
        Using m As MD5 = MD5.Create(), s As Stream = File.OpenRead(f)
            Return BitConverter.ToString(m.ComputeHash(s)).Replace("-", "")
        End Using
    End Function

    Friend Function GetFileNum(ByVal d As String, ByVal e As String) As Integer
        If Not Directory.Exists(d) Then Return 0
        Return Directory.GetFiles(d).Count(Function(x) LCase(x).EndsWith("." & LCase(e)))
    End Function

    ' A 10-digit number derived from this machine's name and processor count.
    Friend Function GetMachineId() As String
        Using m As MD5 = MD5.Create()
            Dim h() As Byte = m.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Environment.MachineName & "|" & Environment.ProcessorCount))
            Return BitConverter.ToUInt32(h, 0).ToString("D10")
        End Using
    End Function

    ' DES with key and IV = the 8-character key. "out" decrypts a.rar into ame.rar beside it,
    ' "in" encrypts ame.rar into a.rar.
    Friend Function JmjmFile(ByVal f As String, ByVal k As String, ByVal o As String) As Boolean
        Try
            Dim p As Integer = InStrRev(f, ".")
            If p = 0 Then Return False
            Dim nm As String = Left(f, p - 1), ext As String = Mid(f, p)
            Dim des As New DESCryptoServiceProvider
            des.Key = System.Text.Encoding.ASCII.GetBytes(k)
            des.IV = des.Key
            Dim tr As ICryptoTransform, target As String
            If o = "out" Then
                tr = des.CreateDecryptor() : target = nm & "me" & ext
            ElseIf o = "in" AndAlso nm.EndsWith("me") Then
                tr = des.CreateEncryptor() : target = Left(nm, nm.Length - 2) & ext
            Else
                Return False
            End If
            Dim data() As Byte = File.ReadAllBytes(f)
            File.WriteAllBytes(target, tr.TransformFinalBlock(data, 0, data.Length))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Sub SetProcessWorkingSetSize()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        SetWorkingSet(Process.GetCurrentProcess().Handle, -1, -1)
    End Sub

    ' Runs sql on the Access file f into Sub_Main.MdbTable; True when rows were found.
    Friend Function DataSeek(ByVal f As String, ByVal t As String, ByVal s As String) As Boolean
        Try
            Using conn As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & f)
                Dim da As New OleDbDataAdapter(s, conn)
                MdbTable = New DataTable(t)
                da.Fill(MdbTable)
            End Using
            Return MdbTable.Rows.Count > 0
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
