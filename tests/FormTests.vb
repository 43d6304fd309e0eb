Public Class FormTests

    <Fact>
    Sub StartShowsTheDefaults()
        Dim f = Shown()
        Assert.Equal({"90", "1000", "1", "1", "5", "3"}, {f.TextBox1.Text, f.TextBox2.Text, f.TextBox3.Text, f.TextBox4.Text, f.ComboBox1.Text, f.ComboBox2.Text})
        Assert.Equal({"HA", "SII", "OIII"}, {f.TextBox5.Text, f.TextBox9.Text, f.TextBox13.Text})
        Assert.Equal(1, f.ComboBox3.SelectedIndex)
        Assert.Equal(0, f.Panel2.Left)
        Assert.Equal(New Size(400, 300), f.PictureBox1.Size)
    End Sub

End Class
