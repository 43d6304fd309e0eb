Public Class ReadWriteTests

    <Fact>
    Sub ReadFitReads16BitAndFloatFits()
        Dim img(9, 7, 0) As Double
        img(0, 0, 0) = 0 : img(3, 2, 0) = 1234 : img(9, 7, 0) = 65535
        For Each float In {False, True}
            Dim f = TempFile("read.fit")
            WriteFitsFile(f, img, float)
            Assert.True(ReadFit(f))
            Assert.Equal({9, 7}, {UBound(RedPlane, 1), UBound(RedPlane, 2)})
            Assert.Equal({0, 1234, 65535}, {CInt(RedPlane(0, 0)), CInt(RedPlane(3, 2)), CInt(GreenPlane(9, 7))})
            Assert.True(mono)
        Next
    End Sub

End Class
