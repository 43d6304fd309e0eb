''' <summary>
''' Runs whole alignments through the form on FITS star fields written by Frame. Configure lists the
''' frames and confirms them with Ok, Button1 starts the run, and Found reads the shift and rotation
''' back from Label3. The run's end state is read from Label3, GroupBox5, FinalOk and etat. Each
''' test starts from a fresh form through Shown, because the runs share global state.
''' </summary>
Public Class AlignTests

    <Fact>
    Sub AlignOnTheFirstImageFindsShiftAndRotation()
        Dim f = Shown()
        ' Set directly, since Configure leaves CheckBox10 untouched.
        f.CheckBox10.Checked = True
        ' Frame a2 is the sky moved by (10, -6) and turned 2°. With binning on, the expected shift
        ' is (5, -3) within 0.3, while the rotation stays 2°.
        Configure(f, {Frame("a1", 0, 0, 0), Frame("a2", 10, -6, 2)}, 1, binning:=True)
        f.Button1.PerformClick()
        ' Binning halves the shift.
        Dim t = Found(f)
        Assert.InRange(t(0), 4.7, 5.3)
        Assert.InRange(t(1), -3.3, -2.7)
        Assert.InRange(t(2), 1.8, 2.2)
        ' Two frames make one pair, so the count reads 1/1.
        Assert.EndsWith("1/1", f.Label3.Text)
        ' With genAlign left False, no mosaic panel is expected.
        Assert.False(f.GroupBox5.Visible)
    End Sub

    <Fact>
    Sub AlignInSequenceChainsEachFrameToTheOneBefore()
        Dim f = Shown()
        ' Between frames 2 and 3 the sky moves by (8, -3) and turns by -2.5°.
        Configure(f, {Frame("s1", 0, 0, 0), Frame("s2", 8, 5, 1.5), Frame("s3", 16, 2, -1)}, 0)
        f.Button1.PerformClick()
        ' Frame 3 in frame 2: the shift between them turned back by frame 2's rotation.
        Dim c = Math.Cos(1.5 / 180 * Math.PI), s = Math.Sin(1.5 / 180 * Math.PI), t = Found(f)
        ' With c≈0.99966 and s≈0.02618, the expected shift is about (8.08, -2.79).
        Assert.InRange(t(0), c * 8 - s * -3 - 0.3, c * 8 - s * -3 + 0.3)
        Assert.InRange(t(1), s * 8 + c * -3 - 0.3, s * 8 + c * -3 + 0.3)
        Assert.InRange(t(2), -2.7, -2.3)
        ' Three frames give two chained pairs, so the count reads 2/2.
        Assert.EndsWith("2/2", f.Label3.Text)
    End Sub

    <Fact>
    Sub AlignInSequenceStopsAtAMissingLink()
        Dim f = Shown()
        ' Seed 99 draws a different sky, so frame 2 has no stars in common with frame 1 and the
        ' first pair already fails.
        Configure(f, {Frame("s1", 0, 0, 0), Frame("x2", 0, 0, 0, seed:=99), Frame("x3", 8, 5, 1.5, seed:=99)}, 0, genAlign:=True)
        f.Button1.PerformClick()
        Assert.StartsWith("Alignement de l'image 2" & vbCrLf, f.Label3.Text)
        Assert.EndsWith(" étoiles sélectionnées" & vbCrLf & "0/1 Échec", f.Label3.Text)
        ' A failed link leaves no final result and returns etat to 0.
        Assert.False(FinalOk)
        Assert.False(f.GroupBox5.Visible)
        Assert.Equal(0, etat)
    End Sub

    <Fact>
    Sub PauseWaitsForResumeAndClosingStopsTheRun()
        Dim f = Shown()
        Configure(f, {Frame("s1", 0, 0, 0), Frame("s2", 8, 5, 1.5), Frame("s3", 16, 2, -1)}, 1, genAlign:=True, pause:=True)
        Dim pauses = 0
        ' The timer can only tick while the run pumps messages inside PerformClick, which includes
        ' while it waits at a pause.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' The tick acts only when Button3 is showing and etat is 3, the
                                   ' state of a run held at a pause.
                                   If Not f.Button3.Visible Or etat <> 3 Then Exit Sub
                                   pauses += 1
                                   ' The first pause is resumed with Button3. The second one
                                   ' closes the form mid-run.
                                   If pauses = 1 Then f.Button3.PerformClick() Else f.Close()
                               End Sub
            t.Start()
            f.Button1.PerformClick()
        End Using
        ' Three frames in stack mode 1 give two pairs, so the run pauses twice.
        Assert.Equal(2, pauses)
        Assert.True(f.Visible)
        Assert.False(FinalOk)
        Assert.False(f.GroupBox5.Visible)
        Assert.Equal(0, etat)
    End Sub

    <Fact>
    Sub FinalMosaicHoldsEachStarOnce()
        Dim f = Shown()
        ' Frame 1 is kept as an array so its pixel values can be compared with the mosaic's.
        Dim a = StarField(400, 300, 0, 0, 0), f1 = TempFile("m1.fit")
        WriteFitsFile(f1, a)
        Configure(f, {f1, Frame("m2", 12, 7, 1.5)}, 1, genAlign:=True)
        f.Button1.PerformClick()
        Assert.True(f.GroupBox5.Visible)
        Assert.NotNull(f.PictureBox6.Image)
        ' The two brightest stars well inside both frames: once the first is found in the mosaic, a
        ' few pixels on from where frame 1 has it, the second lies at the same offset, and each is
        ' as bright as in one frame, not spread over two places.
        Dim b1 = Brightest(Function(x, y) a(x, y, 0), 30, 30, 370, 270), b2 = Brightest(Function(x, y) If(Math.Abs(x - b1.X) + Math.Abs(y - b1.Y) > 20, a(x, y, 0), 0), 30, 30, 370, 270)
        ' The search runs only 20 pixels right and down from the star, which assumes frame 1 sits
        ' at a small non-negative offset in the mosaic.
        Dim m = Brightest(Function(x, y) MergedRed(x, y), b1.X, b1.Y, b1.X + 20, b1.Y + 20)
        Dim dx = m.X - b1.X, dy = m.Y - b1.Y
        Assert.InRange(MergedRed(m.X, m.Y), 0.85 * a(b1.X, b1.Y, 0), 1.1 * a(b1.X, b1.Y, 0))
        ' Taking the largest of the pixel and its right and lower neighbours allows for the offset
        ' rounding one pixel off.
        Dim v = Math.Max(MergedRed(b2.X + dx, b2.Y + dy), Math.Max(MergedRed(b2.X + dx + 1, b2.Y + dy), MergedRed(b2.X + dx, b2.Y + dy + 1)))
        Assert.InRange(v, 0.85 * a(b2.X, b2.Y, 0), 1.1 * a(b2.X, b2.Y, 0))
    End Sub

    ''' <summary>
    ''' Scans the inclusive rectangle row by row. Because the test is strictly greater, the first
    ''' maximum wins, and a flat area returns (x0, y0).
    ''' </summary>
    Function Brightest(v As Func(Of Integer, Integer, Double), x0 As Integer, y0 As Integer, x1 As Integer, y1 As Integer) As Point
        Dim best As New Point(x0, y0)
        For y = y0 To y1
            For x = x0 To x1
                If v(x, y) > v(best.X, best.Y) Then best = New Point(x, y)
            Next
        Next
        Return best
    End Function

End Class
