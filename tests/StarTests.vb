Public Class StarTests

    <Fact>
    Sub StarCircleSitsOnTheStar()
        Dim f = Shown()
        Dim img(799, 599, 0) As Double, file = TempFile("one-star.fit")
        For y = 0 To 599
            For x = 0 To 799
                img(x, y, 0) = 1000 + 20000 * Math.Exp(-((x - 600.0) ^ 2 + (y - 450.0) ^ 2) / 8)
            Next
        Next
        WriteFitsFile(file, img)
        Configure(f, {file}, 1)
        etat = 1
        Assert.True(LoadPic(1, 0))
        etat = 0
        ' The frame is drawn at 399/799 of its size; the circle of radius 3 around the star is red.
        Dim b = CType(f.PictureBox1.Image, Bitmap), cx = 600 * 399 / 799, cy = 450 * 399 / 799, red = 0
        For y = 0 To b.Height - 1
            For x = 0 To b.Width - 1
                If b.GetPixel(x, y).ToArgb = Color.Red.ToArgb Then
                    red += 1
                    Assert.InRange(Math.Sqrt((x - cx) ^ 2 + (y - cy) ^ 2), 2, 4.5)
                End If
            Next
        Next
        Assert.True(red > 8)
        ' A noisy frame of 500×500 under the same name: each of the 32 × 32 cells of the 16-pixel
        ' grid holds a peak well above its mean, and each candidate still finds its place.
        Dim r As New Random(3), noise(499, 499, 0) As Double
        For y = 0 To 499
            For x = 0 To 499
                noise(x, y, 0) = 1000 + r.Next(10000)
            Next
        Next
        WriteFitsFile(file, noise)
        etat = 1
        Assert.True(LoadPic(1, 0))
        etat = 0
    End Sub

    <Fact>
    Sub StarPercentKeepsTheBrightestShare()
        Dim f = Shown(), file = Frame("stars", 0, 0, 0), found As New List(Of Integer)
        For Each pct In {"100", "50"}
            f.Button2.PerformClick()
            f.TextBox1.Text = pct
            Configure(f, {file}, 1)
            etat = 1
            LoadPic(1, 0)
            etat = 0
            found.Add(CInt(Text.RegularExpressions.Regex.Match(f.Label1.Text, "(\d+) étoiles trouvées").Groups(1).Value))
        Next
        Assert.InRange(found(1), found(0) * 0.4, found(0) * 0.7)
    End Sub

End Class
