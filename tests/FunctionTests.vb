''' <summary>
''' Tests of the program's stand-alone helpers: config XML, lyric time lookup, catalogue encryption
''' and unpacking, the catalogue query parser, the play count list, path splitting, pinyin initials
''' and lyric tag parsing. Each test that touches files starts from its own NewProgramDir. Catalogue
''' is the plain text form of musi.mdb, with a [music] and an [artor] section of tab-separated rows
''' after a header row. It is used both directly and after a zip and encrypt round trip.
''' </summary>
Public Class FunctionTests
    ''' <summary>
    ''' The key used for every encryption that is expected to succeed; a different key must fail.
    ''' </summary>
    Private Const Key As String = "33251577"

    ''' <summary>
    ''' The apostrophes in Rock 'n' Roll and O'Neil test queries that double the quote inside a SQL
    ''' string.
    ''' </summary>
    Private Shared ReadOnly Catalogue As String = String.Join(vbCrLf, {
        "[music]", "MName" & vbTab & "MInfor" & vbTab & "MType",
        "月亮代表我的心-邓丽君" & vbTab & "经典老歌" & vbTab & "流行歌曲,恋情男女",
        "Rock 'n' Roll-Band" & vbTab & "英文" & vbTab & "欧美",
        "", "[artor]", "MArtor" & vbTab & "MInfor" & vbTab & "MType",
        "邓丽君" & vbTab & "台湾歌手" & vbTab & "华语歌手", "O'Neil" & vbTab & "歌手" & vbTab & "欧美歌手"})

    <Fact>
    Public Sub Config_ModifyThenRead()
        Dim cfg As String = NewProgramDir() & "data\config.xml"
        Assert.Equal("True", ReadXml(cfg, "视窗置前", "title"))
        Assert.True(ModifyXml(cfg, "视窗置前", "title", "False"))
        Assert.Equal("False", ReadXml(cfg, "视窗置前", "title"))
        ' A missing node and a missing file both read as "" rather than throwing, and ModifyXml
        ' reports a missing node with False.
        Assert.Equal("", ReadXml(cfg, "没有", "title"))
        Assert.False(ModifyXml(cfg, "没有", "title", "True"))
        Assert.Equal("", ReadXml(cfg & ".none", "视窗置前", "title"))
    End Sub

    <Fact>
    Public Sub FindTimePoint_LyricLines()
        ' FindTimePoint returns the index of the last time that is not after the position, or -1
        ' before the first one. For example, 6.0 falls between 5.0 and 9.5 and gives 1, whether
        ' the previous index was 0 or 2.
        Dim ts() As Single = {1.0F, 5.0F, 9.5F}
        Assert.Equal(-1, FindTimePoint(0.5F, ts, -1))
        Assert.Equal(0, FindTimePoint(1.0F, ts, -1))
        Assert.Equal(1, FindTimePoint(6.0F, ts, 0))
        Assert.Equal(1, FindTimePoint(6.0F, ts, 2)) ' position moved back
        Assert.Equal(2, FindTimePoint(20.0F, ts, 1))
        Assert.Equal(-1, FindTimePoint(0.5F, ts, 2))
    End Sub

    <Fact>
    Public Sub Catalogue_EncryptedArchive_UnpacksThroughFileJmJys()
        Dim d As String = NewProgramDir()
        Directory.CreateDirectory(d & "pack")
        File.WriteAllText(d & "pack\musi.mdb", Catalogue)
        Assert.True(ClsZip.ZipDir(d & "pack", d & "data\musime.rar"))
        ' "in" turns musime.rar into musi.rar, so the two files must differ.
        Assert.True(JmjmFile(d & "data\musime.rar", Key, "in"))
        Assert.NotEqual(File.ReadAllBytes(d & "data\musime.rar"), File.ReadAllBytes(d & "data\musi.rar"))
        ' After the delete only musi.rar is left, so FileJmJys must rebuild the catalogue from it
        ' alone, byte for byte equal to Catalogue.
        File.Delete(d & "data\musime.rar")
        Assert.True(ModSub.FileJmJys(d & "data\musi.mdb"))
        Assert.Equal(Catalogue, File.ReadAllText(d & "data\musi.mdb"))
        Assert.True(DataSeek(d & "data\musi.mdb", "music", "select MName,MInfor from music"))
        Assert.Equal(2, MdbTable.Rows.Count)
        ' a .zlp unpacks into a folder that does not exist yet
        Assert.True(ClsZip.UnZipFile(d & "data\musime.rar", d & "work\song"))
        Assert.True(File.Exists(d & "work\song\musi.mdb"))
    End Sub

    <Fact>
    Public Sub JmjmFile_WrongKeyOrName_Fails()
        Dim d As String = NewProgramDir()
        File.WriteAllText(d & "data\abcme.rar", "catalogue")
        Assert.True(JmjmFile(d & "data\abcme.rar", Key, "in"))
        ' Each failure returns False instead of throwing, and UnZipFile does the same for a
        ' missing archive.
        Assert.False(JmjmFile(d & "data\abc.rar", "12345678", "out"))
        Assert.False(JmjmFile(d & "data\abc.rar", Key, "in"))
        Assert.False(ClsZip.UnZipFile(d & "data\none.rar", d & "x"))
    End Sub

    <Fact>
    Public Sub DataSeek_CallerQueries()
        Dim mdb As String = NewProgramDir() & "data\musi.mdb"
        File.WriteAllText(mdb, Catalogue)
        ' DataSeek accepts Access-style instr and LCase and fills MdbTable; no matching row or no
        ' file returns False.
        Assert.True(DataSeek(mdb, "music", "select MName,MInfor from music where (instr(MType,'恋情男') > 0 )"))
        Assert.Equal("经典老歌", MdbTable.Rows(0)(1))
        Assert.True(DataSeek(mdb, "music", "select MName,MInfor from music where (instr(1,LCase(MName),LCase('ROCK ''N'''),0) <> 0 )"))
        Assert.Equal("Rock 'n' Roll-Band", MdbTable.Rows(0)(0))
        Assert.True(DataSeek(mdb, "artor", "select MArtor,MInfor from artor where (MType='华语歌手')"))
        Assert.Equal("邓丽君", MdbTable.Rows(0)(0))
        Assert.True(DataSeek(mdb, "artor", "select MArtor,MInfor from artor where (MArtor='O''Neil')"))
        Assert.Equal(1, MdbTable.Rows.Count)
        Assert.False(DataSeek(mdb, "artor", "select MArtor,MInfor from artor where (MArtor='张三')"))
        Assert.False(DataSeek(mdb & ".none", "music", "select MName,MInfor from music"))
    End Sub

    <Fact>
    Public Sub ReClickNum_CountsPlayedSong_AddsNewOne()
        Dim lst As String = NewProgramDir() & "music\musicList.txt", gb = Text.Encoding.GetEncoding("gb2312")
        File.WriteAllText(lst, "2,月光小路" & vbCrLf, gb)
        ' A song not yet listed is added with a count of 1 after the existing lines, and a listed
        ' one goes from 2 to 3 in place.
        curMusic.name = "春天的雨" : ReClickNum()
        curMusic.name = "月光小路" : ReClickNum()
        Assert.Equal({"3,月光小路", "1,春天的雨"}, File.ReadAllLines(lst, gb))
    End Sub

    <Fact>
    Public Sub OFile_SplitsAtLastDot()
        ' The split is at the last dot, so a.b stays the name; a name without a dot gets an empty
        ' extension.
        Dim f As New oFile("C:\mv\a.b.mp3")
        Assert.Equal({"C:\mv", "a.b", "mp3"}, {f.Path, f.FileName, f.Exten})
        Assert.Equal({"readme", ""}, {New oFile("C:\readme").FileName, New oFile("C:\readme").Exten})
    End Sub

    <Fact>
    Public Sub Hz2Py_Initials()
        ' Hz2Py gives an upper-case initial for each character, and a Latin letter comes back in
        ' upper case.
        Assert.Equal("ZGADY", String.Concat(Hz2Py("中"), Hz2Py("国"), Hz2Py("爱"), Hz2Py("邓"), Hz2Py("月")))
        Assert.Equal("M", Hz2Py("m"))
        Assert.True(GetWordType("月亮") AndAlso Not GetWordType("Moon"))
    End Sub

    <Fact>
    Public Sub LrcTags_CountAndPositions()
        Dim s As String = "[00:01.00][00:05.00]你好"
        Assert.Equal(2, CountSonString(s, "["))
        ' Positions are 1-based: "[00:01.00]" is 10 characters long, so the second "[" is at 11
        ' and the second "]" at 20, and Mid(s, 12, 8) gives "00:05.00". A missing occurrence gives
        ' 0.
        Assert.Equal(11, SonIndexNth(s, "[", 2))
        Assert.Equal("00:05.00", Mid(s, SonIndexNth(s, "[", 2) + 1, SonIndexNth(s, "]", 2) - SonIndexNth(s, "[", 2) - 1))
        Assert.Equal(0, SonIndexNth(s, "[", 3))
        ' GetSum adds the digits: 2+1+3 = 6.
        Assert.Equal(6.0F, GetSum("213"))
    End Sub
End Class
