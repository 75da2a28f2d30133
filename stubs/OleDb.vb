' Stand-in for the Jet engine (Access .mdb) behind System.Data.OleDb: under Mono, OleDb throws
' NotImplementedException. This is not a database engine. It runs only the Access SQL shapes the
' program sends (select columns or * from one table, with no condition or one condition:
' Col='x', instr(Col,'x') > 0, instr(1,LCase(Col),LCase('x'),0) <> 0; '' inside a literal).
' The "database" is a UTF-8 text file kept under the .mdb name: a line [table] starts a table, the
' next line holds the tab-separated column names, each following non-empty line is one
' tab-separated row, up to the next [table] line or the end of the file.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Implements IDisposable
        Public Property ConnectionString As String
        Public Sub New(ByVal cs As String)
            ConnectionString = cs
        End Sub
        Friend ReadOnly Property DataSource As String
            Get
                Return Regex.Match(ConnectionString, "Data Source=([^;]+)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
            ConnectionString = Nothing
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly sql As String, conn As OleDbConnection
        Private Const Lit As String = "'((?:[^']|'')*)'"
        Public Sub New(ByVal s As String, ByVal c As OleDbConnection)
            sql = s : conn = c
        End Sub

        Public Function Fill(ByVal dt As DataTable) As Integer
            Dim m As Match = Regex.Match(sql, "^\s*select\s+(.+?)\s+from\s+(\w+)(?:\s+where\s+(.+?))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New NotSupportedException("SQL: " & sql)
            Dim cols As String() = Nothing, rows As New List(Of String())
            ReadTable(m.Groups(2).Value, cols, rows)
            Dim sel As String() = If(m.Groups(1).Value.Trim() = "*", cols, m.Groups(1).Value.Split(","c).Select(Function(x) x.Trim()).ToArray())
            Dim idx As Integer() = sel.Select(Function(x) ColIndex(cols, x)).ToArray()
            Dim test As Func(Of String(), Boolean) = Condition(m.Groups(3).Value.Trim(), cols)
            For Each c As String In sel
                If Not dt.Columns.Contains(c) Then dt.Columns.Add(c, GetType(String))
            Next
            Dim n As Integer = 0
            For Each r As String() In rows
                If test(r) Then dt.Rows.Add(idx.Select(Function(i) CObj(r(i))).ToArray()) : n += 1
            Next
            Return n
        End Function

        Private Sub ReadTable(ByVal name As String, ByRef cols As String(), ByVal rows As List(Of String()))
            Dim lines As String() = File.ReadAllLines(conn.DataSource, Text.Encoding.UTF8)
            Dim i As Integer = Array.FindIndex(lines, Function(l) String.Equals(l.Trim(), "[" & name & "]", StringComparison.OrdinalIgnoreCase))
            If i < 0 OrElse i + 1 >= lines.Length Then Throw New InvalidOperationException("no table " & name)
            cols = lines(i + 1).TrimEnd(ChrW(13)).Split(ChrW(9))
            For j As Integer = i + 2 To lines.Length - 1
                Dim l As String = lines(j).TrimEnd(ChrW(13))
                If Regex.IsMatch(l, "^\[\w+\]$") Then Exit For
                If l.Trim() = "" Then Continue For
                Dim r As String() = l.Split(ChrW(9))
                ReDim Preserve r(cols.Length - 1)
                rows.Add(r.Select(Function(x) If(x, "")).ToArray())
            Next
        End Sub

        Private Shared Function ColIndex(ByVal cols As String(), ByVal c As String) As Integer
            Dim i As Integer = Array.FindIndex(cols, Function(x) String.Equals(x, c, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New InvalidOperationException("no column " & c)
            Return i
        End Function

        ' The WHERE condition as a test on a row (Jet compares text without regard to case).
        Private Shared Function Condition(ByVal w As String, ByVal cols As String()) As Func(Of String(), Boolean)
            Do While w.StartsWith("(") AndAlso w.EndsWith(")")
                w = w.Substring(1, w.Length - 2).Trim()
            Loop
            If w = "" Then Return Function(r) True
            Dim m As Match = Regex.Match(w, "^(\w+)\s*=\s*" & Lit & "$")
            If m.Success Then
                Dim i As Integer = ColIndex(cols, m.Groups(1).Value), v As String = m.Groups(2).Value.Replace("''", "'")
                Return Function(r) String.Equals(r(i), v, StringComparison.OrdinalIgnoreCase)
            End If
            m = Regex.Match(w, "^instr\(\s*(\w+)\s*,\s*" & Lit & "\s*\)\s*>\s*0$", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim i As Integer = ColIndex(cols, m.Groups(1).Value), v As String = m.Groups(2).Value.Replace("''", "'")
                Return Function(r) r(i).IndexOf(v, StringComparison.OrdinalIgnoreCase) >= 0
            End If
            m = Regex.Match(w, "^instr\(\s*1\s*,\s*LCase\((\w+)\)\s*,\s*LCase\(" & Lit & "\)\s*,\s*0\s*\)\s*<>\s*0$", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim i As Integer = ColIndex(cols, m.Groups(1).Value), v As String = m.Groups(2).Value.Replace("''", "'").ToLowerInvariant()
                Return Function(r) r(i).ToLowerInvariant().Contains(v)
            End If
            Throw New NotSupportedException("WHERE: " & w)
        End Function
    End Class
End Namespace
