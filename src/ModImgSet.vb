Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Module ModImgSet

    ' A picture read through a byte array (file not locked; the stream stays with the bitmap for GIF frames).
    Private Function LoadImg(ByVal p As String) As Bitmap
        Try
            If File.Exists(p) Then Return New Bitmap(New MemoryStream(File.ReadAllBytes(p)))
        Catch
        End Try
        Return Nothing
    End Function

    '羽化: the alpha of each pixel is lowered to the mean alpha around it (n px), so edges fade out.
    Friend Function GetFeatherImage(ByVal b As Bitmap, ByVal n As Integer) As Bitmap
        Dim w As Integer = b.Width, h As Integer = b.Height
        Dim r As New Bitmap(w, h, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(r)
            g.DrawImage(b, 0, 0, w, h)
        End Using
        Dim d As BitmapData = r.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Dim px(d.Stride * h - 1) As Byte
        Marshal.Copy(d.Scan0, px, 0, px.Length)
        Dim src() As Byte = CType(px.Clone, Byte())
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                Dim s As Integer = 0
                For j As Integer = y - n To y + n
                    For i As Integer = x - n To x + n
                        If i >= 0 AndAlso i < w AndAlso j >= 0 AndAlso j < h Then s += src(j * d.Stride + i * 4 + 3)
                    Next
                Next
                Dim k As Integer = y * d.Stride + x * 4 + 3
                px(k) = CByte(Math.Min(src(k), s \ ((2 * n + 1) * (2 * n + 1))))
            Next
        Next
        Marshal.Copy(px, 0, d.Scan0, px.Length)
        r.UnlockBits(d)
        Return r
    End Function

    Friend Function MakeThumbnail(ByVal p As String, ByVal w As Integer, ByVal h As Integer) As Bitmap
        Dim img As Bitmap = LoadImg(p)
        Dim r As Bitmap
        If img Is Nothing Then '读不出的图片: white, as the callers' own placeholder
            r = New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(r)
                g.Clear(Color.White)
            End Using
        Else
            r = New Bitmap(img, w, h)
            img.Dispose()
        End If
        Return r
    End Function

    ' The picture with alpha a (0 clear .. 255 opaque).
    Friend Function DrawTransImage2(ByVal b As Bitmap, ByVal a As Byte) As Bitmap
        Dim r As New Bitmap(b.Width, b.Height)
        Dim m As New ColorMatrix With {.Matrix33 = a / 255.0F}
        Using att As New ImageAttributes, g As Graphics = Graphics.FromImage(r)
            att.SetColorMatrix(m)
            g.DrawImage(b, New Rectangle(0, 0, b.Width, b.Height), 0, 0, b.Width, b.Height, GraphicsUnit.Pixel, att)
        End Using
        Return r
    End Function

    ' Rotated a degrees about its centre, same size, corners clipped, transparent around.
    Friend Function RotateImage(ByVal b As Bitmap, ByVal a As Single) As Bitmap
        Dim r As New Bitmap(b.Width, b.Height)
        Using g As Graphics = Graphics.FromImage(r)
            g.TranslateTransform(b.Width / 2.0F, b.Height / 2.0F)
            g.RotateTransform(a)
            g.DrawImage(b, -b.Width / 2.0F, -b.Height / 2.0F, b.Width, b.Height)
        End Using
        Return r
    End Function

    ' A round spot: c(0) in the centre fading to the last colour at the rim.
    Friend Function DrawGradualImage(ByVal w As Integer, ByVal h As Integer, ByVal c() As Color) As Image
        Dim r As New Bitmap(w, h)
        Using p As New GraphicsPath, g As Graphics = Graphics.FromImage(r)
            p.AddEllipse(0, 0, w, h)
            Using br As New PathGradientBrush(p)
                br.CenterColor = c(0)
                br.SurroundColors = New Color() {c(UBound(c))}
                g.FillPath(br, p)
            End Using
        End Using
        Return r
    End Function

    ' The lyric line in the highlight colour, laid out as DrawString lays it at (0, 0).
    Friend Function DrawGcImg(ByVal s As String, ByVal f As Font) As Bitmap
        Dim sz As SizeF
        Using b As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(b)
            sz = g.MeasureString(s, f)
        End Using
        Dim r As New Bitmap(Math.Max(1, CInt(Math.Ceiling(sz.Width))), Math.Max(1, CInt(Math.Ceiling(sz.Height))))
        Using g As Graphics = Graphics.FromImage(r)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            g.DrawString(s, f, Brushes.Yellow, 0, 0)
        End Using
        Return r
    End Function

    ' Number n of the program's background pictures (arrWallPaper), Nothing when there are none.
    Friend Function GetWallPaperImg(ByVal n As Integer) As Bitmap
        If arrWallPaper Is Nothing Then GetImgForWallpaper(arrWallPaper)
        If arrWallPaper Is Nothing Then Return Nothing
        Return LoadImg(arrWallPaper(Math.Abs(n) Mod arrWallPaper.Length))
    End Function

    ' The site backgrounds Down3BackImg saves as picture\背景1.jpg .. 背景10.jpg.
    Friend Function Get219skyBackImg(ByVal n As Integer) As Bitmap
        Return LoadImg(DirPath & "picture\背景" & ((Math.Abs(n) + 9) Mod 10 + 1).ToString & ".jpg")
    End Function

    ' The pictures in picture\ (not the 玫瑰花蕾 sprites), True when some are found.
    Friend Function GetImgForWallpaper(ByRef a() As String) As Boolean
        Dim l As New List(Of String)
        If Directory.Exists(DirPath & "picture") Then
            For Each f As String In Directory.GetFiles(DirPath & "picture")
                Dim ext As String = LCase(Path.GetExtension(f))
                If (ext = ".jpg" OrElse ext = ".bmp" OrElse ext = ".png") AndAlso InStr(f, "玫瑰花蕾") = 0 Then l.Add(f)
            Next
        End If
        l.Sort()
        a = If(l.Count > 0, l.ToArray, Nothing)
        Return l.Count > 0
    End Function

#Region "transitions: what Case N of FShow.BackgroundWorker2_DoWork reads"
    ' a at (0, 0) and b at (dx, dy), each w0 x h0.
    Private Function Pair(ByVal a As Image, ByVal b As Image, ByVal w0 As Single, ByVal h0 As Single, ByVal dx As Single, ByVal dy As Single) As Bitmap
        Dim r As New Bitmap(CInt(w0 + dx), CInt(h0 + dy))
        Using g As Graphics = Graphics.FromImage(r)
            g.DrawImage(a, 0, 0, w0, h0)
            g.DrawImage(b, dx, dy, w0, h0)
        End Using
        Return r
    End Function

    ' The part of p inside the path, transparent elsewhere, w0 x h0.
    Private Function Piece(ByVal p As Image, ByVal w0 As Single, ByVal h0 As Single, ByVal path As GraphicsPath) As Bitmap
        Dim r As New Bitmap(CInt(w0), CInt(h0))
        Using g As Graphics = Graphics.FromImage(r)
            g.SetClip(path)
            g.DrawImage(p, 0, 0, w0, h0)
        End Using
        path.Dispose()
        Return r
    End Function

    Private Function Poly(ByVal ParamArray pts() As PointF) As GraphicsPath
        Dim r As New GraphicsPath
        r.AddPolygon(pts)
        Return r
    End Function

    ' Left and right halves of img stretched to w0 x h0.
    Private Sub Halves(ByVal img As Image, ByRef xq1 As Bitmap, ByRef xq2 As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        Dim b As New Bitmap(img, CInt(w0), CInt(h0))
        Dim hw As Integer = CInt(w0) \ 2
        xq1 = b.Clone(New Rectangle(0, 0, hw, b.Height), b.PixelFormat)
        xq2 = b.Clone(New Rectangle(hw, 0, b.Width - hw, b.Height), b.PixelFormat)
    End Sub

    ' Case 1 crops (zh, 0, w0, h0) for zh 0..w0: old picture left, new one right.
    Friend Sub IntRnd1(ByRef ar As Bitmap, ByVal photoImg As Bitmap, ByRef xq1 As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        xq1 = Pair(ar, photoImg, w0, h0, w0, 0)
    End Sub

    ' Case 2 crops (0, zy, w0, h0) for zy 0..h0: old picture on top, new one below.
    Friend Sub IntRnd2(ByRef ar As Bitmap, ByVal photoImg As Bitmap, ByRef xq1 As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        xq1 = Pair(ar, photoImg, w0, h0, 0, h0)
    End Sub

    ' Case 12 pans over the W x H xq1 from the old picture in a bottom corner up through
    ' (pointX, pointY) to the new one in the opposite top corner, then shows ar.
    Friend Sub IntRnd12(ByRef ar As Bitmap, ByVal photoImg As Bitmap, ByRef xq1 As Bitmap, ByRef pointX As Short, ByRef pointY As Short, ByRef W As Single, ByRef H As Single, ByRef zh As Single, ByRef zy As Single, ByRef Mfira As Single, ByVal w0 As Single, ByVal h0 As Single)
        W = 2 * w0
        H = 2 * h0
        pointY = CShort(Int(Rnd() * h0 / 2))
        xq1 = New Bitmap(photoImg, CInt(W), CInt(H))
        Using g As Graphics = Graphics.FromImage(xq1)
            If Rnd() > 0.5 Then '向右: zh rises from 0
                pointX = CShort(Int(w0 + Rnd() * w0 / 2))
                zh = 0
                g.DrawImage(ar, 0, h0, w0, h0)
                g.DrawImage(photoImg, w0, 0, w0, h0)
            Else '向左: zh falls from Mfira
                pointX = CShort(Int(Rnd() * w0 / 2))
                Mfira = W - w0
                zh = Mfira
                g.DrawImage(ar, w0, h0, w0, h0)
                g.DrawImage(photoImg, 0, 0, w0, h0)
            End If
        End Using
        zy = H - h0
        ar = photoImg
    End Sub

    ' Case 22: xq1 (even bands) comes in from the left, xq2 (odd bands) from the right.
    Friend Sub IntRnd22(ByRef xq1 As Bitmap, ByRef xq2 As Bitmap, ByVal photoImg As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        Dim n As Integer = Int(Rnd() * 7 + 6)
        Dim p1 As New GraphicsPath, p2 As New GraphicsPath
        For k As Integer = 0 To n - 1
            If k Mod 2 = 0 Then
                p1.AddRectangle(New RectangleF(0, k * h0 / n, w0, h0 / n + 1))
            Else
                p2.AddRectangle(New RectangleF(0, k * h0 / n, w0, h0 / n + 1))
            End If
        Next
        xq1 = Piece(photoImg, w0, h0, p1)
        xq2 = Piece(photoImg, w0, h0, p2)
    End Sub

    ' Case 23 zooms out over the enlarged new picture, from its top corner on the side of pointX
    ' (zh = W - w0 to 0, or 0 to W - w0), then shows ar.
    Friend Sub IntRnd23(ByRef ar As Bitmap, ByVal photoImg As Bitmap, ByRef xq1 As Bitmap, ByRef pointX As Short, ByRef pointY As Short, ByRef W As Single, ByRef H As Single, ByRef zh As Single, ByRef zy As Single, ByVal w0 As Single, ByVal h0 As Single)
        W = 2 * w0
        H = 2 * h0
        xq1 = New Bitmap(photoImg, CInt(W), CInt(H))
        pointX = CShort(Int(Rnd() * w0))
        zh = If(pointX > w0 / 2, W - w0, 0)
        ar = photoImg
    End Sub

    ' Case 25: the four triangles between the diagonals come in from the four sides.
    Friend Sub IntRnd25(ByVal photoImg As Bitmap, ByRef xq1 As Bitmap, ByRef xq2 As Bitmap, ByRef xqzx As Bitmap, ByRef xqzy As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        Dim c As New PointF(w0 / 2, h0 / 2)
        xq1 = Piece(photoImg, w0, h0, Poly(New PointF(0, 0), c, New PointF(0, h0)))
        xq2 = Piece(photoImg, w0, h0, Poly(New PointF(w0, 0), c, New PointF(w0, h0)))
        xqzx = Piece(photoImg, w0, h0, Poly(New PointF(0, h0), c, New PointF(w0, h0)))
        xqzy = Piece(photoImg, w0, h0, Poly(New PointF(0, 0), c, New PointF(w0, 0)))
    End Sub

    ' Cases 26/31 set the matrix entries each frame.
    Friend Sub IntRnd26(ByRef attColorAtt As ImageAttributes, ByRef matrixColor As ColorMatrix, ByVal w0 As Single, ByVal h0 As Single)
        attColorAtt = New ImageAttributes
        matrixColor = New ColorMatrix
    End Sub

    ' Case 32 plays the song's a.gif frames (M2 0..gifCount-1).
    Friend Sub IntRnd32(ByRef ar As Bitmap, ByRef photoImg As Bitmap, ByRef gifCount As Short, ByRef M2 As Single, ByVal w0 As Single, ByVal h0 As Single)
        Dim gif As Bitmap = LoadImg(DirPath & "work\" & curMusic.name & "\a.gif")
        If gif IsNot Nothing Then photoImg = gif
        gifCount = CShort(photoImg.GetFrameCount(New FrameDimension(photoImg.FrameDimensionsList(0))))
        M2 = 0
    End Sub

    ' Case 33: a soft-edged dark rim over the spotlight ellipse.
    Friend Sub IntRnd33(ByRef xq1 As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        xq1 = New Bitmap(CInt(w0), CInt(h0))
        Using p As New GraphicsPath, g As Graphics = Graphics.FromImage(xq1)
            p.AddEllipse(0, 0, w0, h0)
            Using br As New PathGradientBrush(p)
                br.CenterColor = Color.FromArgb(0, 0, 0, 0)
                br.SurroundColors = New Color() {Color.FromArgb(220, 0, 0, 0)}
                br.FocusScales = New PointF(0.7F, 0.7F)
                g.FillPath(br, p)
            End Using
        End Using
    End Sub

    ' Case 35 opens the two halves of the curtain (拉帘) to the sides.
    Friend Sub IntRnd35(ByRef xq1 As Bitmap, ByRef xq2 As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        Halves(My.Resources.拉帘, xq1, xq2, w0, h0)
    End Sub

    ' Case 36: the two halves of the new picture come in from the sides, pointX each.
    Friend Sub IntRnd36(ByRef xq1 As Bitmap, ByRef xq2 As Bitmap, ByVal photoImg As Bitmap, ByRef pointX As Short, ByVal w0 As Single, ByVal h0 As Single)
        pointX = CShort(Int(w0 / 2))
        xq1 = Piece(photoImg, w0, h0, Poly(New PointF(0, 0), New PointF(pointX, 0), New PointF(pointX, h0), New PointF(0, h0)))
        xq2 = Piece(photoImg, w0, h0, Poly(New PointF(pointX, 0), New PointF(w0, 0), New PointF(w0, h0), New PointF(pointX, h0)))
    End Sub

    ' Case 38 closes the red curtain (红幕布, ar at the end) from both sides.
    Friend Sub IntRnd38(ByRef xq1 As Bitmap, ByRef xq2 As Bitmap, ByVal w0 As Single, ByVal h0 As Single)
        Halves(My.Resources.红幕布, xq1, xq2, w0, h0)
    End Sub
#End Region

#Region "particles: Sub_Main.arrPartImg for the particle loop of FShow"
    ' k particles at random places inside the window.
    Private Function NewParts(ByVal k As Integer, ByVal w As Single, ByVal h As Single) As partStruc()
        Dim a(k - 1) As partStruc
        For i As Integer = 0 To k - 1
            a(i).x = Rnd() * w
            a(i).y = Rnd() * h
        Next
        Return a
    End Function

    ' Drifting like snow: sideways within dltL..dltR (the loop's respawn values).
    Private Sub Sway(ByRef p As partStruc, ByVal vy As Single)
        p.vx = 2 * Rnd() * Math.Sign(Rnd() - 0.3)
        p.vy = vy
        p.dltR = p.x + Rnd() * 40
        p.dltL = p.x - Rnd() * 40
    End Sub

    ' img scaled so its larger side is s.
    Private Function Fit(ByVal img As Image, ByVal s As Single) As Bitmap
        Dim k As Single = s / Math.Max(img.Width, img.Height)
        Return New Bitmap(img, Math.Max(1, CInt(img.Width * k)), Math.Max(1, CInt(img.Height * k)))
    End Function

    Friend Sub GetRainArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
        Dim drop As New Bitmap(4, 24)
        Using g As Graphics = Graphics.FromImage(drop), pn As New Pen(Color.FromArgb(150, 210, 230, 255), 1.5F)
            g.DrawLine(pn, 0, 0, 2, 23)
        End Using
        Dim a() As partStruc = NewParts(80, w, h)
        For i As Integer = 0 To a.Length - 1
            a(i).vx = 2
            a(i).vy = Rnd() * 20 + 20
            a(i).img = drop
        Next
        arrPartImg = a
        f = True
    End Sub

    Friend Sub GetLeafArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
        Dim cs() As Color = {Color.OliveDrab, Color.Goldenrod, Color.DarkOrange, Color.Firebrick}
        Dim a() As partStruc = NewParts(30, w, h)
        For i As Integer = 0 To a.Length - 1
            Dim s As Integer = Int(Rnd() * 14 + 10)
            a(i).img = New Bitmap(s, s)
            Using g As Graphics = Graphics.FromImage(a(i).img), br As New SolidBrush(cs(Int(Rnd() * 4)))
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.TranslateTransform(s / 2.0F, s / 2.0F)
                g.RotateTransform(Rnd() * 360)
                g.FillEllipse(br, -s / 2.0F, -s / 5.0F, s, s * 0.4F)
                g.DrawLine(Pens.SaddleBrown, -s / 2.0F, 0, s / 2.0F, 0)
            End Using
            a(i).vx = 2
            a(i).vy = Rnd() * 4 + 0.5
        Next
        arrPartImg = a
        f = True
    End Sub

    ' The loop draws img of slot 0 and rebuilds slot 1's as it fades in the lower half.
    Friend Sub GetSnowArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
        Dim flake As Bitmap = DrawGradualImage(15, 15, New Color() {Color.White, Color.FromArgb(10, 200, 200, 200)})
        Dim a() As partStruc = NewParts(100, w, h)
        For i As Integer = 0 To a.Length - 1
            Sway(a(i), Rnd() * 4 + 0.5)
            a(i).img = flake
        Next
        arrPartImg = a
        f = True
    End Sub

    ' Petals (三叶花瓣); rose buds fetched by Down5ForeImg (picture\玫瑰花蕾N.jpg) when the text
    ' or the song speaks of roses.
    Friend Sub GetFlowerArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single, ByVal s As String)
        Dim imgs As New List(Of Bitmap)
        Dim t As String = LCase(s & curMusic.name)
        If InStr(t, "瑰") > 0 OrElse InStr(t, "蕾") > 0 OrElse InStr(t, "rose") > 0 Then
            For k As Integer = 1 To 10
                Dim b As Bitmap = LoadImg(DirPath & "picture\玫瑰花蕾" & k.ToString & ".jpg")
                If b IsNot Nothing Then imgs.Add(b)
            Next
        End If
        If imgs.Count = 0 Then imgs.Add(My.Resources.三叶花瓣)
        Dim a() As partStruc = NewParts(30, w, h)
        For i As Integer = 0 To a.Length - 1
            a(i).img = RotateImage(Fit(imgs(Int(Rnd() * imgs.Count)), Rnd() * 20 + 16), Rnd() * 360)
            a(i).vx = 2
            a(i).vy = Rnd() * 4 + 0.5
        Next
        arrPartImg = a
        f = True
    End Sub

    ' Hearts rising (vy < 0).
    Friend Sub GetHeartArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
        Dim cs() As Color = {Color.Red, Color.HotPink, Color.DeepPink, Color.Crimson}
        Dim a() As partStruc = NewParts(30, w, h)
        For i As Integer = 0 To a.Length - 1
            Dim s As Single = Int(Rnd() * 16 + 12)
            a(i).img = New Bitmap(CInt(s), CInt(s))
            Using g As Graphics = Graphics.FromImage(a(i).img), br As New SolidBrush(Color.FromArgb(200, cs(Int(Rnd() * 4))))
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.FillEllipse(br, 0, 0, s / 2, s / 2)
                g.FillEllipse(br, s / 2 - 1, 0, s / 2, s / 2)
                g.FillPolygon(br, New PointF() {New PointF(0.3F, s * 0.35F), New PointF(s - 0.3F, s * 0.35F), New PointF(s / 2, s - 1)})
            End Using
            Sway(a(i), -(Rnd() * 2 + 0.5))
            a(i).vx = Rnd() * Math.Sign(Rnd() - 0.3)
        Next
        arrPartImg = a
        f = True
    End Sub

    ' A burst of 13 around (dltL, dltR) of slot 0, radius vx from 0: one star sprite (slot 1
    ' without image) or a note per slot.
    Friend Sub GetFireArr(ByRef f As Boolean, ByVal w As Single, ByVal h As Single)
        Dim a(12) As partStruc
        a(0).dltL = Int(Rnd() * (w - 20) + 10)
        a(0).dltR = Int(Rnd() * (h - 20) + 10)
        a(0).vy = 5
        Dim stars() As Bitmap = {My.Resources.红色星光, My.Resources.黄色星光, My.Resources.绿色星光, My.Resources.青色星光}
        Dim notes() As Bitmap = {My.Resources.音符红, My.Resources.音符黄, My.Resources.音符绿, My.Resources.音符青}
        Dim star As Boolean = Rnd() > 0.5
        For i As Integer = 0 To 12
            a(i).x = a(0).dltL
            a(i).y = a(0).dltR
            If Not star Then a(i).img = notes(Int(Rnd() * 4))
        Next
        If star Then a(0).img = stars(Int(Rnd() * 4))
        arrPartImg = a
        f = True
    End Sub
#End Region
End Module
