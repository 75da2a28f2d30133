Imports System.Drawing.Imaging

Public Class ImgSetTests
    ''' <summary>
    ''' The window size passed to every transition call. It matches Solid's defaults, so each test
    ''' picture fills exactly one window. It is Single so that w0 / 2 keeps halves.
    ''' </summary>
    Const w0 As Single = 120, h0 As Single = 90

    ''' <summary>
    ''' Returns a bitmap filled with one colour, so any pixel read later shows which source picture
    ''' it came from.
    ''' </summary>
    Private Shared Function Solid(ByVal c As Color, Optional ByVal w As Integer = 120, Optional ByVal h As Integer = 90) As Bitmap
        Dim b As New Bitmap(w, h)
        ' The Graphics is disposed before the bitmap is returned to callers that read pixels from
        ' it or save it.
        Using g As Graphics = Graphics.FromImage(b)
            g.Clear(c)
        End Using
        Return b
    End Function

    ''' <summary>
    ''' Creates a unique temp program folder with a picture subfolder ("N" gives 32 hex digits with
    ''' no hyphens). DirPath gets a trailing backslash because callers append "picture\..."
    ''' directly. arrWallPaper is cleared so a list from an earlier test does not carry over.
    ''' </summary>
    Private Shared Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "amv" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(d, "picture"))
        Sub_Main.DirPath = d & "\"
        Sub_Main.arrWallPaper = Nothing
        Return d
    End Function

    ''' <summary>
    ''' Compares ARGB values because Color equality also compares the colour's name, so Color.Red
    ''' would not equal a pixel read back with the same ARGB.
    ''' </summary>
    Private Shared Sub SameColor(ByVal a As Color, ByVal b As Color)
        Assert.Equal(a.ToArgb, b.ToArgb)
    End Sub

    <Fact>
    Public Sub Slides_OldPictureThenNew()
        ' Cases 1 and 2 crop w0 x h0 from xq1 at offsets 0..w0 (0..h0).
        Dim ar As Bitmap = Solid(Color.Red), photo As Bitmap = Solid(Color.Blue), xq1 As Bitmap = Nothing
        ' xq1 is built by reference with the old picture on the left and the new one on the right.
        ' Sampling at x = 10 and x = w0 + 10 lands inside each half.
        IntRnd1(ar, photo, xq1, w0, h0)
        Assert.Equal(New Size(2 * w0, h0), xq1.Size)
        SameColor(Color.Red, xq1.GetPixel(10, 10)) : SameColor(Color.Blue, xq1.GetPixel(w0 + 10, 10))
        ' Passing the same xq1 again gives a new stacked canvas, and the size check shows it was
        ' replaced.
        IntRnd2(ar, photo, xq1, w0, h0)
        Assert.Equal(New Size(w0, 2 * h0), xq1.Size)
        SameColor(Color.Red, xq1.GetPixel(10, 10)) : SameColor(Color.Blue, xq1.GetPixel(10, h0 + 10))
    End Sub

    <Fact>
    Public Sub Pan12_RunsInsideXq1FromOldToNew()
        ' Each round runs IntRnd12 again from new bitmaps. Which branch of the stepping runs
        ' depends on the px value returned.
        For t As Integer = 1 To 10
            Dim ar As Bitmap = Solid(Color.Red), photo As Bitmap = Solid(Color.Blue), xq1 As Bitmap = Nothing
            Dim px, py As Short, W, H, zh, zy, Mfira As Single
            ' Returns, by reference, the canvas size W×H, the pan target px,py, the start offset
            ' zh,zy and Mfira, which the leftward branch measures from.
            IntRnd12(ar, photo, xq1, px, py, W, H, zh, zy, Mfira, w0, h0)
            Assert.Equal(New Size(W, H), xq1.Size)
            ' At the start offset, the window's centre must still show the old picture.
            SameColor(Color.Red, xq1.GetPixel(zh + w0 / 2, zy + h0 / 2))
            ' Checks reference identity: ar ends up as the very photo object.
            Assert.Same(photo, ar) ' drawn when the pan ends
            Dim r3 As Rectangle, n As Integer = 0
            Do ' the stepping of Case 12 with bcX = 2
                If px > w0 / 2 Then
                    zh += 2
                    If zh <= px - w0 / 2 Then
                        ' zy goes linearly from H − h0 at zh = 0 to py − h0/2 at zh = px − w0/2.
                        ' For example, with H = 180, py = 45 and px = 160, zy runs from 90 down to
                        ' 0 at zh = 100. Math.Max clamps any negative value to the top edge.
                        zy = Math.Max(0, H - h0 - zh / (px - w0 / 2) * (H - py - h0 / 2))
                        r3 = New Rectangle(zh, zy, w0, h0)
                    ElseIf zh + w0 < W Then
                        r3 = New Rectangle(zh, 0, w0, h0)
                    Else
                        Exit Do
                    End If
                Else
                    zh -= 2
                    ' Moving left, the pan stops once zh passes px − w0/2. zy is then interpolated
                    ' by the distance from Mfira instead.
                    If zh < px - w0 / 2 Then Exit Do
                    zy = Math.Max(0, H - h0 - (Mfira - zh) / (W - px - w0 / 2) * (H - py - h0 / 2))
                    ' When px < w0/2 the stop point is negative, so zh can go below 0. Math.Max
                    ' keeps the crop's x from going negative.
                    r3 = New Rectangle(Math.Max(zh, 0), zy, w0, h0)
                End If
                ' The source rectangle of each frame must fit wholly inside xq1.
                Assert.True(New Rectangle(0, 0, xq1.Width, xq1.Height).Contains(r3), r3.ToString)
                n += 1
            Loop
            ' At 2 px per step, 20 steps means at least 40 px of travel. The upper bound catches a
            ' pan that never ends.
            Assert.InRange(n, 20, 500)
            ' r3 keeps the last frame drawn, and every pan must finish on the top row.
            Assert.Equal(0, r3.Y)
        Next
    End Sub

    <Fact>
    Public Sub Zoom23_StartsAtATopCornerOfXq1()
        For t As Integer = 1 To 6
            Dim ar As Bitmap = Solid(Color.Red), photo As Bitmap = Solid(Color.Blue), xq1 As Bitmap = Nothing
            Dim px, py As Short, W, H, zh, zy As Single
            IntRnd23(ar, photo, xq1, px, py, W, H, zh, zy, w0, h0)
            Assert.Equal(New Size(W, H), xq1.Size)
            ' The pan's horizontal start is the right edge of the canvas (W − w0) when the target
            ' lies right of the window centre, and the left edge otherwise.
            Assert.Equal(If(px > w0 / 2, W - w0, 0), zh)
            Assert.Same(photo, ar)
        Next
    End Sub

    <Fact>
    Public Sub Pieces_MakeTheWholeNewPicture()
        ' Cases 22, 25, 36 draw the pieces at offset 0 when they meet: together they must cover it.
        Dim photo As Bitmap = Solid(Color.Blue)
        Dim a, b, c, d As Bitmap, px As Short
        a = Nothing : b = Nothing : c = Nothing : d = Nothing
        Dim sets As New List(Of Bitmap())
        ' The same variables are reused for each case. Each set is stored as soon as it is filled,
        ' before the next call overwrites the variables.
        IntRnd22(a, b, photo, w0, h0) : sets.Add({a, b})
        IntRnd25(photo, a, b, c, d, w0, h0) : sets.Add({a, b, c, d})
        IntRnd36(a, b, photo, px, w0, h0) : sets.Add({a, b})
        ' The split point for case 36 must fall within the window width.
        Assert.InRange(px, 1, w0)
        ' Every third pixel is sampled. A point counts as covered when any piece is nearly opaque
        ' there (alpha > 200), and any such piece must show the new picture's blue.
        For Each s() As Bitmap In sets
            For y As Integer = 0 To h0 - 1 Step 3
                For x As Integer = 0 To w0 - 1 Step 3
                    Dim hit As Boolean = False
                    For Each p As Bitmap In s
                        Assert.Equal(New Size(w0, h0), p.Size)
                        If p.GetPixel(x, y).A > 200 Then hit = True : SameColor(Color.Blue, p.GetPixel(x, y))
                    Next
                    Assert.True(hit, x & "," & y)
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub Curtains_FadeMatrix_Spotlight_Gif()
        Dim a As Bitmap = Nothing, b As Bitmap = Nothing
        ' The two curtain halves together span exactly the window width and share its height.
        IntRnd38(a, b, w0, h0) ' halves fill the window when closed
        Assert.Equal(CInt(w0), a.Width + b.Width) : Assert.Equal(CInt(h0), a.Height)
        IntRnd35(a, b, w0, h0)
        Assert.Equal(CInt(w0), a.Width + b.Width)
        IntRnd33(a, w0, h0)
        Assert.Equal(New Size(w0, h0), a.Size)
        ' The spotlight mask is more transparent at the centre than near the top edge, at x =
        ' w0/2, y = 3.
        Assert.True(a.GetPixel(w0 / 2, h0 / 2).A < a.GetPixel(w0 / 2, 3).A) ' clear centre, dark rim
        Dim att As ImageAttributes = Nothing, m As ColorMatrix = Nothing
        IntRnd26(att, m, w0, h0)
        ' Matrix33 is the ColorMatrix alpha factor. Setting it and reapplying the matrix must work
        ' on the objects IntRnd26 returned.
        m.Matrix33 = 0.5F
        att.SetColorMatrix(m) ' Case 26 does this every frame
        ' Case 32: the song's a.gif, its frame count
        Dim d As String = NewDir()
        Sub_Main.curMusic.name = "歌"
        Directory.CreateDirectory(Path.Combine(d, "work", "歌"))
        Solid(Color.Green, 30, 20).Save(Path.Combine(d, "work", "歌", "a.gif"), ImageFormat.Gif)
        Dim photo As Bitmap = Solid(Color.Blue), cnt As Short = 0, m2 As Single = 3
        ' The 30-pixel width shows photo was replaced by the gif. Its one frame gives cnt = 1, and
        ' m2 is reset from 3 to 0.
        IntRnd32(a, photo, cnt, m2, w0, h0)
        Assert.Equal(30, photo.Width) : Assert.Equal(1S, cnt) : Assert.Equal(0.0F, m2)
    End Sub

    <Fact>
    Public Sub Particles_StartInsideAndMove()
        For k As Integer = 0 To 5
            Dim f As Boolean = False
            ' The array is cleared first, so only the generator being tested can fill it.
            Sub_Main.arrPartImg = Nothing
            Select Case k
                Case 0 : GetRainArr(f, w0, h0)
                Case 1 : GetLeafArr(f, w0, h0)
                Case 2 : GetSnowArr(f, w0, h0)
                Case 3 : GetFlowerArr(f, w0, h0, "玫瑰花开")
                Case 4 : GetHeartArr(f, w0, h0)
                Case 5 : GetFireArr(f, w0, h0)
            End Select
            Assert.True(f)
            Dim a() As Sub_Main.partStruc = Sub_Main.arrPartImg
            Assert.True(a.Length > 1)
            Assert.NotNull(a(0).img)
            For Each p As Sub_Main.partStruc In a
                ' Every particle starts within the window: x in 0..w0, y in 0..h0.
                Assert.InRange(p.x, 0, w0) : Assert.InRange(p.y, 0, h0)
                If k < 5 Then Assert.True(p.vy <> 0 AndAlso p.img IsNot Nothing)
            Next
            If k = 5 Then Assert.Equal(5.0F, a(0).vy) ' the burst grows from (dltL, dltR)
            If k = 4 Then Assert.True(a(0).vy < 0) ' hearts rise
        Next
    End Sub

    <Fact>
    Public Sub Transparency_Rotation_Gradient_Feather_Lyric()
        Dim red As Bitmap = Solid(Color.Red, 20, 10)
        ' A larger second argument gives a more opaque result: 250 must beat 150 at the same
        ' pixel.
        Assert.True(DrawTransImage2(red, 150).GetPixel(5, 5).A < DrawTransImage2(red, 250).GetPixel(5, 5).A)
        Dim two As Bitmap = Solid(Color.Red, 20, 10)
        Using g As Graphics = Graphics.FromImage(two)
            g.FillRectangle(Brushes.Blue, 10, 0, 10, 10)
        End Using
        ' Turned 180°, the blue right half moves to the left, so (3,5) becomes blue while the size
        ' is unchanged.
        Dim r As Bitmap = RotateImage(two, 180)
        Assert.Equal(two.Size, r.Size) : SameColor(Color.Blue, r.GetPixel(3, 5))
        Dim spot As Bitmap = DrawGradualImage(15, 15, {Color.White, Color.FromArgb(10, 200, 200, 200)})
        ' The first colour (opaque white) sits at the centre, so the alpha there exceeds alpha
        ' near the edge.
        Assert.True(spot.GetPixel(7, 7).A > spot.GetPixel(1, 7).A)
        Dim fe As Bitmap = ModImgSet.GetFeatherImage(Solid(Color.Red, 30, 30), 2)
        ' A feather width of 2 on a 30×30 image keeps the centre fully opaque and fades the corner
        ' below alpha 100.
        Assert.Equal(255, CInt(fe.GetPixel(15, 15).A)) : Assert.True(fe.GetPixel(0, 0).A < 100)
        Dim fnt As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)
        Dim s1 As Bitmap = DrawGcImg("ab", fnt), s2 As Bitmap = DrawGcImg("abcdabcd", fnt)
        ' Eight characters must render wider than two, and the height must at least match the
        ' 14-point size.
        Assert.True(s2.Width > s1.Width AndAlso s1.Height >= 14)
    End Sub

    <Fact>
    Public Sub Pictures_FoundInProgramFolder_Thumbnail()
        Dim d As String = NewDir()
        Dim arr() As String = Nothing
        ' With an empty picture folder nothing is found, and both getters return Nothing.
        Assert.False(GetImgForWallpaper(arr))
        Assert.Null(GetWallPaperImg(1)) : Assert.Null(Get219skyBackImg(1))
        Solid(Color.Green, 200, 100).Save(Path.Combine(d, "picture", "背景1.jpg"), ImageFormat.Jpeg)
        Solid(Color.Green).Save(Path.Combine(d, "picture", "b.png"), ImageFormat.Png)
        Solid(Color.Green).Save(Path.Combine(d, "picture", "玫瑰花蕾1.jpg"), ImageFormat.Jpeg)
        File.WriteAllText(Path.Combine(d, "picture", "x.txt"), "x")
        Assert.True(GetImgForWallpaper(arr))
        ' Of the three pictures and the text file, two are listed.
        Assert.Equal(2, arr.Length)
        Sub_Main.arrWallPaper = arr
        ' Index 7, past the two listed entries, still yields a picture.
        Assert.NotNull(GetWallPaperImg(0)) : Assert.NotNull(GetWallPaperImg(7))
        Assert.Equal(200, Get219skyBackImg(11).Width) : Assert.Null(Get219skyBackImg(2))
        ' The 200×100 source is resized to exactly 100×80, not kept at its aspect ratio. Green
        ' above 100 at the centre shows the picture survived JPEG.
        Dim th As Bitmap = ModImgSet.MakeThumbnail(Sub_Main.DirPath & "picture\背景1.jpg", 100, 80)
        Assert.Equal(New Size(100, 80), th.Size)
        Assert.True(th.GetPixel(50, 40).G > 100)
    End Sub
End Class
