' Moves 16-bit image data between files and the shared planes RedPlane, GreenPlane and BluePlane
' and MergedRed, MergedGreen and MergedBlue, with the mono flag passed between them. ReadTif and
' ReadFit fill RedPlane, GreenPlane and BluePlane from an uncompressed little-endian TIFF or a
' FITS file, set mono, and may tint a single-channel image with factors from the first matching
' Filter row. Each returns True only after the planes were refilled. WriteTif, WriteFits and
' SaveImg read the Merged planes and mono: WriteTif writes the layout ReadTif parses, and ReadFit
' adds back the BZERO offset WriteFits subtracts. Cnumber parses the numbers in FITS header values
' and Filter entries.
Imports System.IO

Module Module2

    ''' <summary>
    ''' Scans inp from the right. The first '.' or ',' it meets becomes the decimal point, and every
    ''' '.', ',' or space to the left of it is dropped as a thousands separator. So '1.234,5' and
    ''' '1,234.5' both give 1234.5, and '12,5' gives 12.5. Text without a separator goes to Val
    ''' unchanged. Val returns 0 for empty text or text that does not start with a number.
    ''' </summary>
    Public Function Cnumber(inp As String) As Double

        Dim k As Integer, a As String, j As String = ""
        Dim enddec As Boolean = False

        For k = Len(inp) To 1 Step -1
            a = Mid(inp, k, 1)
            If enddec Then
                If a = "," Or a = "." Or a = " " Then
                    a = ""
                End If
            Else
                If a = "." Or a = "," Then
                    a = "."
                    enddec = True
                End If
            End If
            j = a & j
        Next

        Return Val(j)
    End Function

    Public Function ReadTif(file As String) As Boolean

        Dim buf() As Byte
        Dim ofsl As Integer, numtag As Short, tag As Integer, typ As Integer, leng As Integer, tagval As Integer, cmptag As Short
        Dim ix As Integer, iy As Integer, sa As Integer, sx As Integer, sy As Integer, sv As Short, ss As Integer
        Dim bits As Integer, spp As Short
        Dim dr As Boolean = False, fcol(2) As Double, valr As Double, mf As Boolean = False

        ' Tint factors for red, green and blue; 1 keeps a sample as read.
        fcol(0) = 1
        fcol(1) = 1
        fcol(2) = 1

        If Dir(file) <> "" Then

            Dim fs As FileStream = New FileStream(file, FileMode.Open, FileAccess.Read)
            Dim br As BinaryReader = New BinaryReader(fs)
            ' The file is closed even when a read fails.
            Try

            fs.Seek(0, SeekOrigin.Begin)

            buf = br.ReadBytes(4)

            ' Only the little-endian signature is accepted: 'II' followed by 42 as a 16-bit value.
            ' Any other header makes the function return False.
            If buf.Length = 4 AndAlso buf(0) = 73 And buf(1) = 73 And buf(2) = 42 And buf(3) = 0 Then

                ' Offset of the first IFD. Its 2-byte entry count is followed by 12-byte entries,
                ' which are all read into buf at once, so the Seeks made while handling single
                ' tags do not disturb the parsing.
                ofsl = br.ReadUInt32()
                fs.Seek(ofsl, SeekOrigin.Begin)
                numtag = br.ReadUInt16()
                buf = br.ReadBytes(12 * numtag)

                ' buf.Length \ 12 bounds the loop, so an IFD cut short by the end of the file
                ' yields only its complete entries.
                For ix = 0 To buf.Length \ 12 - 1

                    'Read TAG
                    ofsl = ix * 12

                    ' Each entry holds the tag (bytes 0-1), the field type (2-3), the count (4-7)
                    ' and the value or the offset of the values (8-11). All are little-endian and
                    ' are assembled here high byte first.
                    tag = buf(1 + ofsl)
                    tag = buf(ofsl) + tag * 256

                    typ = buf(3 + ofsl)
                    typ = buf(2 + ofsl) + typ * 256

                    leng = buf(7 + ofsl)
                    leng = buf(6 + ofsl) + leng * 256
                    leng = buf(5 + ofsl) + leng * 256
                    leng = buf(4 + ofsl) + leng * 256

                    ' For type 4 (LONG), or for any count above 1, all four bytes 8-11 are taken,
                    ' either as the value or as the offset of the values. For type 3 (SHORT) the
                    ' two low bytes form the value.
                    If typ = 4 Or leng > 1 Then

                        tagval = buf(11 + ofsl)
                        tagval = buf(10 + ofsl) + tagval * 256
                        tagval = buf(9 + ofsl) + tagval * 256
                        tagval = buf(8 + ofsl) + tagval * 256

                    ElseIf typ = 1 Then

                        tagval = buf(9 + ofsl)

                    ElseIf typ = 3 Then

                        tagval = buf(9 + ofsl)
                        tagval = buf(8 + ofsl) + tagval * 256

                    End If

                    Select Case tag

                        Case 256

                            sx = tagval

                        Case 257

                            sy = tagval

                        Case 258

                            ' bits holds the count of BitsPerSample values, that is, the samples
                            ' per pixel (1 for mono, 3 for RGB); the later checks use it that way.
                            ' spp gets the bit depth: inline when there is one value, otherwise
                            ' the first short at the offset. The shorts read after it only advance
                            ' the reader and are discarded.
                            bits = leng
                            If bits = 1 Then

                                spp = tagval

                            Else

                                If typ = 3 Then

                                    fs.Seek(tagval, SeekOrigin.Begin)
                                    spp = br.ReadUInt16()
                                    cmptag = br.ReadUInt16()
                                    cmptag = br.ReadUInt16()
                                    If leng > 3 Then
                                        cmptag = br.ReadUInt16()
                                    End If

                                End If

                            End If

                        Case 259

                            sa = tagval

                        Case 273

                            ' Only the first strip's offset is kept. With several strips, bytes
                            ' 8-11 point to the offset table, and its first entry is read.
                            If leng = 1 Then

                                ss = tagval

                            Else

                                fs.Seek(tagval, SeekOrigin.Begin)
                                ss = br.ReadUInt32()

                            End If

                    End Select

                Next

                'generate pic-data
                If sy > 0 And sx > 0 And sa = 1 And bits > 0 AndAlso ss + CLng(sx) * sy * If(bits = 3, 6, 2) <= fs.Length Then

                    ' Getting here needs positive width and height, Compression 1 and at least
                    ' width × height × 2 (mono) or × 6 (RGB) bytes after the strip offset, e.g.
                    ' 4000 × 3000 × 6 + 8 = 72,000,008 for data at offset 8; CLng keeps the product
                    ' from overflowing Integer.
                    dr = True

                    sv = bits

                    ' Looks for a tint. The first of Filter rows 0-2 whose column 4 is set and
                    ' whose column-0 text occurs in the path (case ignored) supplies columns 1-3
                    ' as percentages. For example, '50' becomes 0.5, and each factor is clamped to
                    ' 0..1. mf records that a row matched.
                    For ix = 0 To 2

                        If Filter(ix, 4) Then

                            If InStr(LCase(file), LCase(Filter(ix, 0))) > 0 Then

                                For iy = 0 To 2

                                    valr = Cnumber(Filter(ix, iy + 1)) / 100

                                    fcol(iy) = Math.Max(0, Math.Min(1, valr))

                                    mf = True

                                Next

                                Exit For

                            End If

                        End If

                    Next

                    ' A one-sample image counts as mono unless it was tinted, since a tint makes
                    ' the three planes differ. A three-sample image always clears mono.
                    If bits < 3 Then

                        mono = Not mf

                    Else

                        mono = False

                    End If

                    ' sa and tagval are reused as the upper bounds of the planes (width - 1,
                    ' height - 1).
                    sa = sx - 1
                    tagval = sy - 1

                    ReDim RedPlane(sa, tagval)
                    ReDim GreenPlane(sa, tagval)
                    ReDim BluePlane(sa, tagval)

                    ' Pixel data is taken from the first strip offset; WriteTif places it at 8,
                    ' directly after the header.
                    fs.Seek(ss, SeekOrigin.Begin)
                    ' Rows are read top to bottom and pixels left to right, the order in which
                    ' WriteTif writes them.
                    For iy = 0 To tagval

                        For ix = 0 To sa

                            ' An RGB pixel is 6 bytes: three little-endian 16-bit samples, one for
                            ' each plane.
                            If bits = 3 Then

                                buf = br.ReadBytes(6)

                                ofsl = buf(0) + buf(1) * 256
                                RedPlane(ix, iy) = ofsl

                                ofsl = buf(2) + buf(3) * 256
                                GreenPlane(ix, iy) = ofsl

                                ofsl = buf(4) + buf(5) * 256
                                BluePlane(ix, iy) = ofsl

                            Else

                                ' A mono sample goes into all three planes, multiplied by each
                                ' channel's factor. For example, 40000 with factors 1, 0.5 and 0
                                ' gives 40000, 20000 and 0. The factors are at most 1, so CUShort
                                ' stays in range.
                                buf = br.ReadBytes(2)

                                valr = buf(0) + buf(1) * 256

                                RedPlane(ix, iy) = CUShort(valr * fcol(0))
                                GreenPlane(ix, iy) = CUShort(valr * fcol(1))
                                BluePlane(ix, iy) = CUShort(valr * fcol(2))

                            End If

                        Next
                    Next
                End If

            End If

            Finally
                br.Close()
                fs.Dispose()
            End Try
        End If

        Return dr

    End Function

    ''' <summary>
    ''' Reads the FITS header card by card. For BITPIX 16 or -32, at least two axes and enough data
    ''' after the header, it loads the first data plane into RedPlane and, when NAXIS3 is 3, the
    ''' next two planes into GreenPlane and BluePlane. A single plane is copied into all three
    ''' planes with the Filter tint, as in ReadTif. A file of 3000 bytes or less returns False
    ''' without being opened.
    ''' </summary>
    Public Function ReadFit(file As String) As Boolean

        Dim recval As Double, bufRead As Byte(), ix As Integer, iy As Integer, buf() As Byte, sa As Integer
        Dim tagval As Integer, spp As Integer
        Dim sx As Integer, sy As Integer, bs As Integer
        Dim ssx As Integer, ssy As Integer, bgv As Integer
        Dim dr As Boolean = False, spx() As String, fcol(2) As Double, mf As Boolean = False
        Dim [sbyte] As Integer, mbyte As Integer

        fcol(0) = 1
        fcol(1) = 1
        fcol(2) = 1

        If Dir(file) <> "" Then
            If FileLen(file) > 3000 Then

                Dim fs As FileStream = New FileStream(file, FileMode.Open, FileAccess.Read)
                Dim br As BinaryReader = New BinaryReader(fs)
                ' The file is closed even when a read fails.
                Try

                ' Header blocks are 36 cards of 80 ASCII characters (2880 bytes). The inner loop
                ' always finishes its block, even after END, so the stream stops on the block
                ' boundary where the FITS data begins.
                While Not dr And fs.Position < fs.Length

                    For ix = 0 To 35

                        buf = br.ReadBytes(80)
                        ' Each card is lowercased and split at '='; the key is the trimmed text
                        ' before it. A card without '=' keeps its whole trimmed text as key, which
                        ' is how 'end' is recognised; its value counts as 0.
                        spx = Split(LCase(System.Text.Encoding.ASCII.GetString(buf)), "=")

                        If UBound(spx) > 0 Then

                            ' The value ends where the card's comment starts at '/'.
                            recval = Cnumber(Split(spx(1), "/")(0))

                        Else

                            recval = 0

                        End If

                        ' A missing keyword leaves its variable at 0. For BITPIX, NAXIS, NAXIS1 or
                        ' NAXIS2 that fails the check below. A missing NAXIS3 means one plane, and
                        ' a missing BZERO means no offset.
                        Select Case Trim(spx(0))

                            Case "bitpix"

                                tagval = Math.Round(recval)

                            Case "naxis"

                                sa = Math.Round(recval)

                            Case "naxis1"

                                ssx = Math.Round(recval)

                            Case "naxis2"

                                ssy = Math.Round(recval)

                            Case "naxis3"

                                spp = Math.Round(recval)

                            Case "bzero"

                                bgv = Math.Round(recval)

                            Case "end"

                                dr = True

                        End Select

                    Next

                End While

                ' Bytes per sample: 2 for BITPIX 16, otherwise 4. The only other value accepted
                ' below is -32 (32-bit float).
                If tagval = 16 Then

                    bs = 2

                Else

                    bs = 4

                End If

                ' dr is recomputed from the header values. Without an END card the reader already
                ' sits at the end of the file, so the size check that follows fails.
                dr = (sa > 1 And (tagval = 16 Or tagval = -32) And ssx > 0 And ssy > 0)

                If dr Then

                    ' The data must fit after the header. For example, 1000 × 800 pixels at 16
                    ' bits with 3 planes needs 1000·800·2·3 = 4,800,000 bytes past the current
                    ' position. CLng keeps the product from overflowing Integer.
                    dr = fs.Position + CLng(ssx) * ssy * bs * If(spp = 3, 3, 1) <= fs.Length

                End If

                If dr Then

                    'Get Frame-Setup
                    For ix = 0 To 2

                        ' The same tint lookup as in ReadTif. Its factors are used only when the
                        ' file has a single plane.
                        If Filter(ix, 4) Then

                            If InStr(LCase(file), LCase(Filter(ix, 0))) > 0 Then

                                For iy = 0 To 2

                                    recval = Cnumber(Filter(ix, iy + 1)) / 100

                                    fcol(iy) = Math.Max(0, Math.Min(1, recval))

                                    mf = True

                                Next

                                Exit For

                            End If

                        End If

                    Next

                    sx = ssx - 1
                    sy = ssy - 1

                    ReDim RedPlane(sx, sy)
                    ReDim GreenPlane(sx, sy)
                    ReDim BluePlane(sx, sy)

                    ' FITS stores samples big-endian, so each sample's bytes are reversed into
                    ' this buffer, which gives the order BitConverter reads on a little-endian
                    ' machine.
                    bufRead = New Byte(bs) {}

                    mbyte = bs - 1

                    ' The first data plane fills RedPlane row by row, with NAXIS1 values per row.
                    For iy = 0 To sy

                        For ix = 0 To sx

                            buf = br.ReadBytes(bs)

                            ' [sbyte] serves first as the byte index and is then reused to hold
                            ' the sample value.
                            For [sbyte] = 0 To mbyte

                                bufRead([sbyte]) = buf(mbyte - [sbyte])

                            Next

                            If tagval = 16 Then

                                ' 16-bit samples are read unsigned, and a positive BZERO is added
                                ' modulo 65536. With BZERO 32768 this turns signed data back into
                                ' 0..65535: stored -32768 (bytes 128, 0) reads as 32768, and
                                ' adding 32768 wraps it to 0, while stored 0 becomes 32768.
                                ' Without a positive BZERO the unsigned value is kept as it is.
                                [sbyte] = System.BitConverter.ToUInt16(bufRead, 0)

                                If bgv > 0 Then

                                    [sbyte] = bgv + [sbyte]

                                    If [sbyte] > 65535 Then

                                        [sbyte] = [sbyte] - 65536

                                    End If

                                End If

                            Else

                                ' Float samples are rounded; NaN and anything outside 0..65535
                                ' become 0 rather than being clipped.
                                recval = Math.Round(System.BitConverter.ToSingle(bufRead, 0))

                                If Not (recval >= 0 And recval <= 65535) Then

                                    recval = 0

                                End If

                                [sbyte] = recval

                            End If

                            RedPlane(ix, iy) = [sbyte]

                        Next

                    Next

                    ' The green and blue planes follow the red one in the same layout and are
                    ' decoded the same way.
                    If spp = 3 Then

                        mono = False

                        For iy = 0 To sy

                            For ix = 0 To sx

                                buf = br.ReadBytes(bs)

                                For [sbyte] = 0 To mbyte

                                    bufRead([sbyte]) = buf(mbyte - [sbyte])

                                Next

                                If tagval = 16 Then

                                    [sbyte] = System.BitConverter.ToUInt16(bufRead, 0)

                                    If bgv > 0 Then

                                        [sbyte] = bgv + [sbyte]

                                        If [sbyte] > 65535 Then

                                            [sbyte] = [sbyte] - 65536

                                        End If

                                    End If

                                Else

                                    recval = Math.Round(System.BitConverter.ToSingle(bufRead, 0))

                                    If Not (recval >= 0 And recval <= 65535) Then

                                        recval = 0

                                    End If

                                    [sbyte] = recval

                                End If

                                GreenPlane(ix, iy) = [sbyte]

                            Next

                        Next

                        For iy = 0 To sy

                            For ix = 0 To sx

                                buf = br.ReadBytes(bs)

                                For [sbyte] = 0 To mbyte

                                    bufRead([sbyte]) = buf(mbyte - [sbyte])

                                Next

                                If tagval = 16 Then

                                    [sbyte] = System.BitConverter.ToUInt16(bufRead, 0)

                                    If bgv > 0 Then

                                        [sbyte] = bgv + [sbyte]

                                        If [sbyte] > 65535 Then

                                            [sbyte] = [sbyte] - 65536

                                        End If

                                    End If

                                Else

                                    recval = Math.Round(System.BitConverter.ToSingle(bufRead, 0))

                                    If Not (recval >= 0 And recval <= 65535) Then

                                        recval = 0

                                    End If

                                    [sbyte] = recval

                                End If

                                BluePlane(ix, iy) = [sbyte]

                            Next

                        Next

                    Else

                        ' A single plane is spread over the three planes with the tint factors, as
                        ' in ReadTif's mono path.
                        mono = Not mf

                        For iy = 0 To sy

                            For ix = 0 To sx

                                recval = RedPlane(ix, iy)

                                RedPlane(ix, iy) = CUShort(recval * fcol(0))
                                GreenPlane(ix, iy) = CUShort(recval * fcol(1))
                                BluePlane(ix, iy) = CUShort(recval * fcol(2))

                            Next

                        Next


                    End If

                End If

                Finally
                    br.Close()
                    fs.Dispose()
                End Try

            End If
        End If

        Return dr

    End Function

    ''' <summary>
    ''' Writes the Merged planes as an uncompressed little-endian TIFF: an 8-byte header, pixel data
    ''' at offset 8, three 16-bit BitsPerSample values, then one IFD of eight entries. With mono
    ''' set, only MergedRed is written, at 2 bytes per pixel. Otherwise pixels are 6 bytes,
    ''' interleaved R, G, B. The sizes come from MergedRed's bounds, and any file already at PicFile
    ''' is deleted first.
    ''' </summary>
    Public Sub WriteTif(PicFile As String)

        Dim bufWrite() As Byte, ix As Integer, iy As Integer, sa As Integer, sx As Integer, sy As Integer, sv As Short, ss As Integer, fvalw As Single, fvalb As Single, fvalr As Single
        Dim BufLng As Integer

        ReDim bufWrite(1)

        fvalr = 65535
        fvalb = 0

        sx = UBound(MergedRed, 1)
        sy = UBound(MergedRed, 2)

        If mono Then

            ' BufLng is the IFD offset: the 8-byte header, plus the pixel bytes, plus 6 for the
            ' BitsPerSample array. For example, 100 × 50 RGB gives 8 + 30,000 + 6 = 30,014.
            BufLng = 8 + ((sx + 1) * (sy + 1) * 2) + 6

        Else

            BufLng = 8 + ((sx + 1) * (sy + 1) * 6) + 6

        End If

        If IO.File.Exists(PicFile) Then

            IO.File.Delete(PicFile)

        End If

        Dim fs As FileStream = New FileStream(PicFile, FileMode.Create, FileAccess.Write)

        Dim bw As BinaryWriter = New BinaryWriter(fs)

        ' BinaryWriter writes little-endian, which matches the 'II' byte order declared here.
        bufWrite(0) = 73
        bufWrite(1) = 73
        bw.Write(bufWrite)

        sv = 42
        bw.Write(sv)

        ' The IFD comes after the pixels, so its offset must be computed before any pixel is
        ' written.
        ss = BufLng

        bw.Write(ss)

        ' A zero Short written for a negative sample keeps every sample at 2 bytes.
        sv = 0

        For iy = 0 To sy

            For ix = 0 To sx

                fvalw = MergedRed(ix, iy)

                ' Samples are clamped to 0..65535 and written low byte first. And and \ turn the
                ' Single into a whole number, rounding any fraction. For example, 1000 gives bytes
                ' 232 and 3.
                If fvalw >= 0 Then

                    If fvalw > 65535 Then

                        fvalw = 65535

                    End If

                    If fvalw < fvalr Then

                        fvalr = fvalw

                    End If

                    If fvalw > fvalb Then

                        fvalb = fvalw

                    End If

                    bufWrite(0) = fvalw And 255
                    fvalw = fvalw \ 256
                    bufWrite(1) = fvalw And 255

                    bw.Write(bufWrite)

                Else

                    bw.Write(sv)

                End If

                ' Green and blue follow red within each pixel and are encoded the same way.
                If Not mono Then

                    fvalw = MergedGreen(ix, iy)

                    If fvalw >= 0 Then

                        If fvalw > 65535 Then

                            fvalw = 65535

                        End If

                        If fvalw < fvalr Then

                            fvalr = fvalw

                        End If

                        If fvalw > fvalb Then

                            fvalb = fvalw

                        End If

                        bufWrite(0) = fvalw And 255
                        fvalw = fvalw \ 256
                        bufWrite(1) = fvalw And 255

                        bw.Write(bufWrite)

                    Else

                        bw.Write(sv)

                    End If

                    fvalw = MergedBlue(ix, iy)

                    If fvalw >= 0 Then

                        If fvalw > 65535 Then

                            fvalw = 65535

                        End If

                        If fvalw < fvalr Then

                            fvalr = fvalw

                        End If

                        If fvalw > fvalb Then

                            fvalb = fvalw

                        End If

                        bufWrite(0) = fvalw And 255
                        fvalw = fvalw \ 256
                        bufWrite(1) = fvalw And 255

                        bw.Write(bufWrite)

                    Else

                        bw.Write(sv)

                    End If

                End If

            Next

        Next

        '1. Werte für Bits/Sample (258), je Kanal 16
        sv = 16
        ' These 6 bytes sit at BufLng - 6, where the RGB BitsPerSample entry points.
        bw.Write(sv)
        bw.Write(sv)
        bw.Write(sv)

        '2. Anzahl Tags (8), dann Tag NewSubfileType (254)
        sv = &H8
        ' The IFD is the entry count, then 12-byte entries (tag, type, count, value) in ascending
        ' tag order as TIFF requires, ending with a zero next-IFD offset. The count 8 must match
        ' the number of entries written below.
        bw.Write(sv)
        sv = &HFE
        bw.Write(sv)
        sv = &H4
        bw.Write(sv)
        ' Type 4 (LONG), count 1, value 0.
        sa = &H1
        bw.Write(sa)
        sa = &H0
        bw.Write(sa)

        '3. Tag die Breite (256)
        sv = &H100
        bw.Write(sv)
        ' Type 3 (SHORT). The 4-byte Integer puts the short value in the low bytes of the value
        ' field.
        sv = 3
        bw.Write(sv)
        sa = 1
        bw.Write(sa)
        sa = sx + 1
        bw.Write(sa)

        '4. Tag die Höhe (257)
        sv = &H101
        bw.Write(sv)
        sv = 3
        bw.Write(sv)
        sa = 1
        bw.Write(sa)
        sa = sy + 1
        bw.Write(sa)

        '5. Tag die Bits per Sample (258)
        sv = &H102
        bw.Write(sv)
        sv = 3
        bw.Write(sv)
        ' ReadTif reads this count (1 or 3) as the number of samples per pixel.
        If mono Then

            sa = 1

        Else

            sa = 3

        End If
        bw.Write(sa)
        ' One value fits inline. Three do not, so the field then holds the offset of the 16s
        ' written after the pixels.
        If mono Then

            sa = 16

        Else

            sa = BufLng - 6

        End If


        bw.Write(sa)

        '6. Tag für die Compression
        sv = &H103
        bw.Write(sv)
        sv = 3
        bw.Write(sv)
        ' Count 1 and value 1 mean no compression, which ReadTif requires.
        sa = 1
        bw.Write(sa)
        bw.Write(sa)

        '7. Tag für PhotometricInterpretation
        sv = &H106
        bw.Write(sv)
        sv = 3
        bw.Write(sv)
        sa = 1
        bw.Write(sa)
        If mono Then

            sa = 1
            ' Schwarz/Weiss

        Else

            sa = 2

            ' RGB

        End If

        bw.Write(sa)

        '8. Tag für StripOffset (273)
        sv = &H111
        bw.Write(sv)
        sv = 4
        bw.Write(sv)
        sa = 1
        bw.Write(sa)
        ' All pixel data is one strip that starts right after the 8-byte header. Type 4 makes
        ' ReadTif take all four bytes of the value.
        sa = 8
        bw.Write(sa)

        '9. Tag für SamplesPerPixel (277)
        sv = &H115
        bw.Write(sv)
        sv = 3
        bw.Write(sv)
        sa = 1
        bw.Write(sa)
        If mono Then

            sa = 1

        Else

            sa = 3

        End If

        bw.Write(sa)
        ' A next-IFD offset of 0 means there are no further images.
        sa = 0
        bw.Write(sa)

        bw.Close()
        fs.Dispose()

    End Sub

    ''' <summary>
    ''' Renders the Merged planes to an 8-bit bitmap scaled by zoom, which is clamped to 0.1..1. It
    ''' saves the bitmap as JPEG or BMP by extension, or puts it on the clipboard when clip is set.
    ''' Each channel gets a linear stretch computed from FinalAvgR, FinalAvgG or FinalAvgB and mul.
    ''' </summary>
    Public Sub SaveImg(picfile As String, zoom As Double, mul As Double, Optional clip As Boolean = False)

        If zoom < 0.1 Then zoom = 0.1
        If zoom > 1 Then zoom = 1

        Dim ix As Integer, iy As Integer, px As Integer, py As Integer
        Dim sx As Integer, sy As Integer, ndx As Integer, ndy As Integer
        Dim wr As Double, wg As Double, wb As Double
        Dim mulr As Double, divr As Double, mulg As Double, divg As Double, mulb As Double, divb As Double

        sx = UBound(MergedRed, 1)
        sy = UBound(MergedRed, 2)

        ' sx and sy are upper bounds (size - 1); e.g. width 4000 at zoom 0.25 gives 4000 × 0.25 →
        ' 1000 columns.
        ndx = Int((sx + 1) * zoom)
        ndy = Int((sy + 1) * zoom)

        ' mulr is the black point and divr the span; a sample v maps to (v - mulr) × 255 / divr.
        ' With FinalAvgR 10000 and mul 0.5, black is 4500 and the span 37,767.5, so 10000 maps to
        ' about 37 and 42,267.5 to 255. With mul 1, black is -500 over the full 65535; with mul 0,
        ' white falls at 2 × average - 500.
        mulr = FinalAvgR * (1 - mul) - 500
        divr = FinalAvgR + (65535 - FinalAvgR) * mul

        ' A span that is not positive is kept as the factor itself. For example, average 0 with
        ' mul 0 gives a factor of 0, so that channel renders black.
        If divr > 0 Then divr = 255 / divr

        mulg = FinalAvgG * (1 - mul) - 500
        divg = FinalAvgG + (65535 - FinalAvgG) * mul

        If divg > 0 Then divg = 255 / divg

        mulb = FinalAvgB * (1 - mul) - 500
        divb = FinalAvgB + (65535 - FinalAvgB) * mul

        If divb > 0 Then divb = 255 / divb

        Using bmp As Bitmap = New Bitmap(ndx, ndy)

            For iy = 0 To ndy - 1

                ' The nearest source pixel is ix / zoom rounded to Integer. At zoom 0.25 output
                ' row 3 reads source row 12; at zoom 1 the image is copied one to one.
                py = iy / zoom


                If py > sy Then Exit For

                For ix = 0 To ndx - 1

                    px = ix / zoom

                    If px > sx Then Exit For

                    wr = (MergedRed(px, py) - mulr) * divr
                    wg = (MergedGreen(px, py) - mulg) * divg
                    wb = (MergedBlue(px, py) - mulb) * divb

                    ' Values are clamped to 0..255 so Color.FromArgb accepts them; it receives
                    ' them rounded to Integer.
                    If wr > 255 Then wr = 255
                    If wg > 255 Then wg = 255
                    If wb > 255 Then wb = 255

                    If wr < 0 Then wr = 0
                    If wg < 0 Then wg = 0
                    If wb < 0 Then wb = 0

                    bmp.SetPixel(ix, iy, Color.FromArgb(wr, wg, wb))


                Next

            Next

            '2. Pic speichern in file od clipboard


            If clip Then

                Clipboard.Clear()
                ' A copy: the clipboard keeps the image it is given, and bmp is disposed below.
                Clipboard.SetImage(New Bitmap(bmp))

            Else

                ' The last four characters choose the format, so names ending '.jpg', '.jpeg' or
                ' '.bmp' are saved. Any other name writes nothing.
                Select Case LCase(Right(picfile, 4))

                    Case ".jpg", "jpeg"

                        bmp.Save(picfile, System.Drawing.Imaging.ImageFormat.Jpeg)


                    Case ".bmp"

                        bmp.Save(picfile, System.Drawing.Imaging.ImageFormat.Bmp)

                End Select

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Writes the Merged planes as a 16-bit FITS file: one 2880-byte header block of 36 cards, then
    ''' the red plane and, unless mono is set, the green and blue planes, each row by row. Samples
    ''' are stored big-endian as signed values with BZERO 32768, the offset ReadFit adds back.
    ''' </summary>
    Public Sub WriteFits(PicFile As String)

        Dim bufWrite(79) As Byte, ix As Long, iy As Long, sx As Long, sy As Long, fvalw As Single, fvalb As Single, fvalr As Single
        Dim bufRead(1) As Byte
        Dim fithd(35) As String

        If IO.File.Exists(PicFile) Then

            IO.File.Delete(PicFile)

        End If

        Dim fs As FileStream = New FileStream(PicFile, FileMode.Create, FileAccess.Write)

        Dim bw As BinaryWriter = New BinaryWriter(fs)

        fvalr = 65535
        fvalb = 0

        sx = UBound(MergedRed, 1)
        sy = UBound(MergedRed, 2)

        ' Cards are padded with spaces to 80 bytes below. Entries after END stay Nothing, Len
        ' gives 0 for them, and they are written as blank cards.
        fithd(0) = "SIMPLE  =                    T /"
        fithd(1) = "BITPIX  =                   16 /"
        If mono Then

            fithd(2) = "NAXIS   =                    2 /"

        Else

            fithd(2) = "NAXIS   =                    3 /"

        End If
        ' NAXIS1 is the width, the axis that varies fastest, and NAXIS2 is the height. Str puts a
        ' leading space before a positive number.
        fithd(3) = "NAXIS1  =  " & Str(sx + 1) & " /"
        fithd(4) = "NAXIS2  =  " & Str(sy + 1) & " /"
        If mono Then

            fithd(5) = "HISTORY = Forced Monochrome"

        Else

            fithd(5) = "NAXIS3  =                    3 /"

        End If

        fithd(6) = "BSCALE  =                  1.0"
        fithd(7) = "BZERO   =                32768"
        fithd(8) = "BACKGRND= 65535"
        fithd(9) = "RANGE   = 0"
        fithd(10) = "END"

        ' 36 cards × 80 bytes = 2880, one FITS header block, so the data starts at offset 2880.
        For ix = 0 To 35

            For iy = 0 To 79

                If iy < Len(fithd(ix)) Then

                    bufWrite(iy) = Asc(Mid(fithd(ix), iy + 1, 1))

                Else

                    bufWrite(iy) = 32

                End If

            Next

            bw.Write(bufWrite)

        Next

        For iy = 0 To sy

            For ix = 0 To sx

                fvalw = MergedRed(ix, iy)

                ' Each sample is clamped to 0..65535, BZERO is subtracted, and the 16-bit
                ' two's-complement pattern is written high byte first. So 0 → -32768 → 32768 →
                ' bytes 128, 0, and 65535 → 32767 → bytes 127, 255. Negative samples are written
                ' as bytes 0, 0.
                If fvalw >= 0 Then

                    If fvalw > 65535 Then

                        fvalw = 65535

                    End If

                    If fvalw < fvalr Then

                        fvalr = fvalw

                    End If

                    If fvalw > fvalb Then

                        fvalb = fvalw

                    End If

                    fvalw = fvalw - 32768


                    If fvalw < 0 Then

                        fvalw = fvalw + 65536

                    End If

                    bufRead(1) = fvalw And 255
                    fvalw = fvalw \ 256
                    bufRead(0) = fvalw And 255

                Else

                    bufRead(0) = 0
                    bufRead(1) = 0

                End If

                bw.Write(bufRead)

            Next

        Next

        ' FITS keeps the planes one after the other: all of red, then green, then blue.

        If Not mono Then

            ' The green plane, then the blue plane, each encoded the same way as red.
            For iy = 0 To sy

                For ix = 0 To sx

                    fvalw = MergedGreen(ix, iy)


                    If fvalw >= 0 Then

                        If fvalw > 65535 Then

                            fvalw = 65535

                        End If

                        If fvalw < fvalr Then

                            fvalr = fvalw

                        End If

                        If fvalw > fvalb Then

                            fvalb = fvalw

                        End If

                        fvalw = fvalw - 32768

                        If fvalw < 0 Then

                            fvalw = fvalw + 65536

                        End If

                        bufRead(1) = fvalw And 255
                        fvalw = fvalw \ 256
                        bufRead(0) = fvalw And 255

                    Else

                        bufRead(0) = 0
                        bufRead(1) = 0

                    End If

                    bw.Write(bufRead)

                Next

            Next

            For iy = 0 To sy

                For ix = 0 To sx

                    fvalw = MergedBlue(ix, iy)

                    If fvalw >= 0 Then

                        If fvalw > 65535 Then

                            fvalw = 65535

                        End If

                        If fvalw < fvalr Then

                            fvalr = fvalw

                        End If

                        If fvalw > fvalb Then

                            fvalb = fvalw

                        End If

                        fvalw = fvalw - 32768


                        If fvalw < 0 Then

                            fvalw = fvalw + 65536

                        End If

                        bufRead(1) = fvalw And 255
                        fvalw = fvalw \ 256
                        bufRead(0) = fvalw And 255

                    Else

                        bufRead(0) = 0
                        bufRead(1) = 0

                    End If

                    bw.Write(bufRead)

                Next

            Next

        End If

        bw.Close()
        fs.Dispose()
    End Sub

End Module
