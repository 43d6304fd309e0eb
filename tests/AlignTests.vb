Public Class AlignTests

    <Fact>
    Sub AlignOnTheFirstImageFindsShiftAndRotation()
        Dim f = Shown()
        f.CheckBox10.Checked = True
        Configure(f, {Frame("a1", 0, 0, 0), Frame("a2", 10, -6, 2)}, 1, binning:=True)
        f.Button1.PerformClick()
        ' Binning halves the shift.
        Dim t = Found(f)
        Assert.InRange(t(0), 4.7, 5.3)
        Assert.InRange(t(1), -3.3, -2.7)
        Assert.InRange(t(2), 1.8, 2.2)
        Assert.EndsWith("1/1", f.Label3.Text)
        Assert.False(f.GroupBox5.Visible)
    End Sub

End Class
