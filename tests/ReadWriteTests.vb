''' <summary>
''' Checks file input and output through shared globals. ReadFit and ReadTif fill RedPlane,
''' GreenPlane and BluePlane and set mono. WriteTif, WriteFits and SaveImg write out MergedRed,
''' MergedGreen and MergedBlue. Saved files are read back and compared pixel by pixel, and the save
''' dialog is driven through Button11. The tests also cover how a monochrome frame's name picks
''' filter weights, and how the stretch scroll bar redraws PictureBox6. Each test calls Shown first
''' so that the settings are back at their defaults.
''' </summary>
Public Class ReadWriteTests

    <Fact>
    Sub ReadFitReads16BitAndFloatFits()
        Shown()
        Dim img(9, 7, 0) As Double
        ' 0 and 65535 are the ends of the 16-bit range. With BZERO they are stored as -32768 and
        ' 32767, and 1234 as -31534.
        img(0, 0, 0) = 0 : img(3, 2, 0) = 1234 : img(9, 7, 0) = 65535
        For Each float In {False, True}
            ' A blank float sample reads as 0.
            img(1, 0, 0) = If(float, Double.NaN, 0)
            Dim f = TempFile("read.fit")
            WriteFitsFile(f, img, float)
            Assert.True(ReadFit(f))
            ' A 10×8 array gives upper bounds of 9 and 7.
            Assert.Equal({9, 7}, {UBound(RedPlane, 1), UBound(RedPlane, 2)})
            ' GreenPlane(9, 7) shows that a mono frame's value is copied into the other planes as
            ' well.
            Assert.Equal({0, 0, 1234, 65535}, {CInt(RedPlane(0, 0)), CInt(RedPlane(1, 0)), CInt(RedPlane(3, 2)), CInt(GreenPlane(9, 7))})
            Assert.True(mono)
        Next
    End Sub

    <Fact>
    Sub ReadTifTakesThePixelsFromTheStripOffset()
        Shown()
        ' A 3×2 mono TIFF whose directory comes first, at offset 8, and its pixels after it at 86.
        Dim f = TempFile("strip.tif"), tags = {{256, 3, 3}, {257, 3, 2}, {258, 3, 16}, {259, 3, 1}, {273, 4, 86}, {277, 3, 1}}
        Using bw As New BinaryWriter(File.Create(f))
            ' "II" marks little-endian byte order, and "*" is the 42 that follows it.
            bw.Write(Text.Encoding.ASCII.GetBytes("II*" & vbNullChar))
            ' The Int32 8 is the directory's offset, right after the header.
            bw.Write(8)
            bw.Write(CShort(6))
            For i = 0 To 5
                ' Each entry is a count of 1 and a 4-byte value, written little-endian so that a
                ' short sits in its first two bytes. The offset works out as 8 + 2 + 6×12 + 4 =
                ' 86.
                bw.Write(CShort(tags(i, 0))) : bw.Write(CShort(tags(i, 1))) : bw.Write(1) : bw.Write(tags(i, 2))
            Next
            ' Zero next-directory offset: this is the only directory.
            bw.Write(0)
            For v = 1 To 6
                ' Pixels go row by row, so (0,0)=100, (2,0)=300 and (2,1)=600.
                bw.Write(CShort(v * 100))
            Next
        End Using
        Assert.True(ReadTif(f))
        Assert.Equal({100, 300, 600}, {CInt(RedPlane(0, 0)), CInt(RedPlane(2, 0)), CInt(RedPlane(2, 1))})
    End Sub

    ''' <summary>
    ''' A merged image of 30×20 with other values in each plane, or the red one alone when mono.
    ''' </summary>
    Sub Mosaic(isMono As Boolean)
        ' Each plane has its own values per pixel, all within 16 bits. Red reaches 29019 and blue
        ' falls to 65402.
        ReDim MergedRed(29, 19), MergedGreen(29, 19), MergedBlue(29, 19)
        For y = 0 To 19
            For x = 0 To 29
                MergedRed(x, y) = x * 1000 + y
                MergedGreen(x, y) = If(isMono, MergedRed(x, y), 30000 + x)
                MergedBlue(x, y) = If(isMono, MergedRed(x, y), 65535 - y * 7)
            Next
        Next
        ' mono is set here because the writers read it.
        mono = isMono
    End Sub

    <Fact>
    Sub SavedTifAndFitsReadBackAsTheSameMosaic()
        Shown()
        For Each isMono In {False, True}
            For Each ext In {".tif", ".fit"}
                Mosaic(isMono)
                Dim f = TempFile("saved" & ext)
                ' Each format is written from the Merged planes and read back into the Plane
                ' arrays.
                If ext = ".tif" Then WriteTif(f) : Assert.True(ReadTif(f)) Else WriteFits(f) : Assert.True(ReadFit(f))
                Assert.Equal(isMono, mono)
                Assert.Equal({29, 19}, {UBound(RedPlane, 1), UBound(RedPlane, 2)})
                For y = 0 To 19
                    For x = 0 To 29
                        Assert.Equal({MergedRed(x, y), MergedGreen(x, y), MergedBlue(x, y)}, {CSng(RedPlane(x, y)), GreenPlane(x, y), BluePlane(x, y)})
                    Next
                Next
            Next
        Next
    End Sub

    <Fact>
    Sub EnregistrerSavesByTheTypedExtensionInAnyCase()
        ' The upper-case ".TIF" checks that the extension is matched in any case.
        Dim f = Shown(), saved = TempFile("SAVED.TIF")
        Mosaic(False)
        f.GroupBox5.Visible = True
        ' Deleting the file first means a successful ReadTif proves a new file was written.
        File.Delete(saved)
        ' The save dialog gets the name as soon as it shows.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If o Is f Then Continue For
                                       ' The dialog's editable combo box takes the path, and its
                                       ' "Save" button confirms it.
                                       o.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = saved
                                       o.Controls.OfType(Of Button).First(Function(c) c.Text = "Save").PerformClick()
                                   Next
                               End Sub
            t.Start()
            f.Button11.PerformClick()
        End Using
        Assert.True(ReadTif(saved))
        Assert.Equal(MergedBlue(3, 4), BluePlane(3, 4))
    End Sub

    <Fact>
    Sub SavedJpgHasTheMosaicSize()
        Shown()
        Mosaic(False)
        Dim f = TempFile("saved.jpg")
        ' Only the JPEG's size is checked, not what these arguments do.
        SaveImg(f, 1, 0.5)
        Using img = Image.FromFile(f)
            Assert.Equal(New Size(30, 20), img.Size)
        End Using
    End Sub

    <Fact>
    Sub MonochromeFrameIsColouredByTheRowItsNameHolds()
        Dim f = Shown()
        f.CheckBox6.Checked = True
        ' With CheckBox6 checked and TextBox7 at 50, an "ha" frame is expected to give 2000 → red
        ' 2000, green 1000, blue 0.
        f.TextBox7.Text = "50"
        f.Button5.PerformClick()
        Dim img(19, 39, 0) As Double
        For Each name In {"m31_ha.fit", "m31_oiii.fit"}
            img(5, 6, 0) = 2000
            WriteFitsFile(TempFile(name), img)
            Assert.True(ReadFit(TempFile(name)))
            Dim weighted = name.Contains("ha")
            ' The "oiii" frame matches no enabled row and stays mono with 2000 in every plane.
            Assert.Equal(Not weighted, mono)
            Assert.Equal({2000, If(weighted, 1000, 2000), If(weighted, 0, 2000)}, {CInt(RedPlane(5, 6)), CInt(GreenPlane(5, 6)), CInt(BluePlane(5, 6))})
        Next
        ' A TIFF frame takes the same weights.
        ReDim MergedRed(19, 39)
        MergedRed(5, 6) = 2000
        ' mono True makes WriteTif write a single plane from MergedRed.
        mono = True
        WriteTif(TempFile("m31_HA.tif"))
        ' "HA" in upper case still matches, so the weights make the frame colour.
        Assert.True(ReadTif(TempFile("m31_HA.tif")))
        Assert.False(mono)
        Assert.Equal({2000, 1000, 0}, {CInt(RedPlane(5, 6)), CInt(GreenPlane(5, 6)), CInt(BluePlane(5, 6))})
    End Sub

    <Fact>
    Sub StretchRedrawsTheMosaicWithNewBlackAndWhitePoints()
        Dim f = Shown()
        Mosaic(True)
        ' The averages feed the black and white points.
        FinalAvgR = 15000 : FinalAvgG = 15000 : FinalAvgB = 15000
        f.GroupBox5.Visible = True
        Dim seen As New List(Of String), pixel As New List(Of Color)
        For Each v In {3, 60}
            f.HScrollBar3.Value = v
            ' OnScroll is protected, so reflection calls it to raise the form's Scroll handler.
            GetType(ScrollBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.HScrollBar3, {New ScrollEventArgs(ScrollEventType.ThumbPosition, v)})
            seen.Add(f.Label17.Text & " " & f.Label16.Text)
            pixel.Add(CType(f.PictureBox6.Image, Bitmap).GetPixel(200, 150))
        Next
        ' Black = average × (1 - r) - 500 and white = average + (65535 - average) × r.
        Assert.Equal({"14050 16516", "5500 45321"}, seen)
        ' The same display pixel is expected to be darker at 3 than at 60.
        Assert.True(pixel(0).R < pixel(1).R)
    End Sub

End Class
