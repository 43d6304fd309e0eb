' Stacks a series of astronomical images. Each file is read into RedPlane, GreenPlane and
' BluePlane, can be cleaned of hot pixels and binned 2×2, is reduced to a 400×300 preview with a
' histogram, and is searched for stars. Two slots, index 0 and 1, hold the previews, histograms
' and star lists of the pair being compared. FindAlign matches star distance-and-direction
' signatures between the slots and solves a rotation and translation, which DrawAlign composes
' into placements on a shared canvas. Generate drives the pairs; DoFinalImage then reloads each
' accepted image at full size, MergePic resamples it into weighted sums, and DrawFinal shows the
' averaged result. The global etat gates every long step: work goes on only while it is 1.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Runtime.Serialization.Formatters
Imports System.IO

Module Module1

    Public FrameRed(399, 299, 1) As UInt16
    Public FrameGreen(399, 299, 1) As UInt16
    Public FrameBlue(399, 299, 1) As UInt16
    Public Filter(,) As Object = {{"", 0, 0, 0, False}, {"", 0, 0, 0, False}, {"", 0, 0, 0, False}}
    ''' <summary>
    ''' File paths of the series; Generate and DoFinalImage work on entries 1 to Length − 1, so
    ''' entry 0 is not loaded by them.
    ''' </summary>
    Public ImgFile(0) As String
    ''' <summary>
    ''' Per-slot width, height and mono flag of the last image loaded into slot 0 or 1, measured
    ''' after hot-pixel removal and binning.
    ''' </summary>
    Private imgW(1) As Integer
    Private imgH(1) As Integer
    Private imgMono(1) As Boolean
    ''' <summary>
    ''' Per-slot 400×300 preview samples filled by DoImg; preview pixels that fall outside the
    ''' scaled image are 0.
    ''' </summary>
    Private ImgR(399, 299, 1) As UInt16
    Private ImgG(399, 299, 1) As UInt16
    Private ImgB(399, 299, 1) As UInt16
    ''' <summary>
    ''' Per-slot histograms with 2048 bins of width 32, so values 0 to 65535 fall in bins 0 to 2047;
    ''' DoImg fills them from preview samples only.
    ''' </summary>
    Private HistoR(2047, 1) As Integer
    Private HistoG(2047, 1) As Integer
    Private HistoB(2047, 1) As Integer
    ''' <summary>
    ''' Lower edge of the fullest histogram bin per slot and channel, set by DrawHisto and used by
    ''' DrawFit as the anchor of its stretch.
    ''' </summary>
    Private HistoDarkR(1) As Double
    Private HistoDarkG(1) As Double
    Private HistoDarkB(1) As Double
    ''' <summary>
    ''' Star candidates per slot, up to 1000: centroid in full-resolution pixel coordinates and peak
    ''' 3×3 mean; nImgStar holds how many entries are valid.
    ''' </summary>
    Private ImgStarX(999, 1) As Double
    Private ImgStarY(999, 1) As Double
    Private ImgStarQ(999, 1) As Double
    Private nImgStar(1) As Integer
    ''' <summary>
    ''' Preview bitmap per slot created by DrawFit; DrawStars and DrawSignatures draw on top of it,
    ''' so DrawFit has to run first.
    ''' </summary>
    Private bmp(1) As Bitmap
    ''' <summary>
    ''' Indexed by image number: ImgOk(i) is set by DrawAlign to whether FindAlign paired more than
    ''' one star for image i; AimgW and AimgH keep its size as loaded.
    ''' </summary>
    Private ImgOk() As Boolean
    Private AimgW() As Integer
    Private AimgH() As Integer
    ''' <summary>
    ''' Number of matched star pairs from the latest FindAlign; SelectXS and SelectYS hold, per pair
    ''' and slot, the star at index 0 and its signature neighbour endpoints at 1 to SignatureNbr.
    ''' </summary>
    Private SelectNbr As Integer
    Private Hit As Integer
    Private SelectXS(,,) As Double
    Private SelectYS(,,) As Double
    ''' <summary>
    ''' Per-image transform from FindAlign: a slot-1 point (x, y) maps to (x·cos θ + y·sin θ +
    ''' ImgPx, −x·sin θ + y·cos θ + ImgPy) in slot-0 coordinates, θ being ImgTh; entries left at 0
    ''' mean no shift and no rotation.
    ''' </summary>
    Private ImgPx() As Double
    Private ImgPy() As Double
    Private ImgTh() As Double
    ''' <summary>
    ''' Centroids of the paired stars in slot 0 (ImgPx1, ImgPy1) and in slot 1 (ImgPx2, ImgPy2),
    ''' stored by FindAlign.
    ''' </summary>
    Private ImgPx1() As Double
    Private ImgPy1() As Double
    Private ImgPx2() As Double
    Private ImgPy2() As Double
    ''' <summary>
    ''' Canvas bounding box from DrawAlign: FinalXmin and FinalYmin are its top-left corner in
    ''' placement coordinates, FinalW and FinalH its size; DoFinalImage allocates the merged planes
    ''' from them.
    ''' </summary>
    Private FinalXmin As Double
    Private FinalYmin As Double
    Private FinalW As Integer
    Private FinalH As Integer
    Private FinalNbr As Integer
    ''' <summary>
    ''' Cleared by DrawAlign when, in chained mode, an image after the first failed to align;
    ''' Generate builds the final image only while it is True.
    ''' </summary>
    Private DrawFinalOk As Boolean
    ''' <summary>
    ''' Mean of each merged channel over the canvas pixels that received data; DrawFinal centres its
    ''' stretch on these values.
    ''' </summary>
    Public FinalAvgR As Double
    Public FinalAvgG As Double
    Public FinalAvgB As Double
    Public FinalOk As Boolean
    ''' <summary>
    ''' Running sums of merge weights per canvas pixel; DoFinalImage divides the Merged sums by them
    ''' and then releases them.
    ''' </summary>
    Private MergedRedWeight(,) As Single
    Private MergedGreenWeight(,) As Single
    Private MergedBlueWeight(,) As Single
    ''' <summary>
    ''' Full-resolution planes of the image currently loaded. LoadPic shrinks them to 1×1 after a
    ''' preview pass, but keeps them when called without alignment so MergePic can read them.
    ''' </summary>
    Public RedPlane(,) As UInt16
    Public GreenPlane(,) As UInt16
    Public BluePlane(,) As UInt16
    ''' <summary>
    ''' Merged canvas; MergePic adds weighted sums here and DoFinalImage turns them into weighted
    ''' means.
    ''' </summary>
    Public MergedRed(,) As Single
    Public MergedGreen(,) As Single
    Public MergedBlue(,) As Single
    Public Projet As String
    Public ShowSignature As Boolean
    Public ShowStars As Boolean
    ''' <summary>
    ''' StarPercent is the percentage of brightest candidates GetStars keeps; StarIntens is the
    ''' minimum contrast of a peak over its surroundings.
    ''' </summary>
    Public StarPercent As Double
    Public StarIntens As Double
    ''' <summary>
    ''' Signature settings for FindAlign: neighbours kept per star, how many must agree, angle
    ''' tolerance in degrees and distance tolerance in pixels.
    ''' </summary>
    Public SignatureNbr As Integer
    Public SignatureMin As Integer
    Public SignatureAng As Double
    Public SignatureDis As Double
    Public Binning As Boolean
    ''' <summary>
    ''' 0 aligns each image to the one before it and chains the transforms; 1 aligns every image to
    ''' image 1.
    ''' </summary>
    Public StackMode As Integer
    Public PauseAlign As Boolean
    Public GenAlign As Boolean
    ''' <summary>
    ''' Base rotation in degrees applied to image 1 and carried into every placement.
    ''' </summary>
    Public InitialTh As Double
    Public mono As Boolean
    ''' <summary>
    ''' When set, MergePic weights each source pixel by a tent falling from 1 at the image centre to
    ''' 0 at its edges; otherwise every pixel weighs 1.
    ''' </summary>
    Public PondMix As Boolean

    Public RemHot As Boolean
    ''' <summary>
    ''' Hot-pixel margin passed to RemoveHot, whose Integer parameter rounds it.
    ''' </summary>
    Public HotDelta As Double

    ''' <summary>
    ''' Run state: long loops continue only while it is 1; Pause sets 3 and waits for it to change,
    ''' and DrawAlign sets 2 on a chained failure.
    ''' </summary>
    Public etat As Integer = 0


    ''' <summary>
    ''' Halves the current planes by averaging each 2×2 block per channel, counting only non-zero
    ''' pixels. Example: block values 100, 0, 300 and 200 give 600 / 3 = 200, while a block of four
    ''' zeros stays 0. The mean is rounded on storing into UInt16, and the planes are replaced by
    ''' the smaller arrays.
    ''' </summary>
    Public Sub DoBinning()
        Dim i10 As Integer
        Dim j10 As Integer
        Dim i11 As Integer
        Dim j11 As Integer
        Dim i00 As Integer
        Dim j00 As Integer
        Dim v As Double
        Dim g As Double
        Dim b As Double
        Dim p As Double

        Dim w As Integer
        Dim h As Integer

        w = UBound(RedPlane) + 1
        h = UBound(RedPlane, 2) + 1

        i10 = UBound(RedPlane) - 2
        j10 = UBound(RedPlane, 2) - 2

        ' Integer division drops an odd last row or column: a 1001×751 image becomes 500×375.
        w = w \ 2
        h = h \ 2

        Dim w10 As Integer
        Dim h10 As Integer

        w10 = w - 1
        h10 = h - 1

        Dim nR(w10, h10) As UInt16
        Dim nG(w10, h10) As UInt16
        Dim nB(w10, h10) As UInt16

        For j = 0 To h10
            j00 = 2 * j
            For i = 0 To w10
                i00 = 2 * i
                Dim n As Integer
                Dim m As Integer
                Dim v2 As Integer
                n = 0
                m = 0
                v2 = 0
                v = 0.0
                g = 0.0
                b = 0.0
                For j1 = j00 To j00 + 1
                    For i1 = i00 To i00 + 1
                        ' Zero pixels are left out of both the sum and the count, so they do not
                        ' pull the block mean down.
                        p = RedPlane(i1, j1)
                        If p > 0.0 Then
                            n = n + 1
                            v = v + p
                        End If
                        p = GreenPlane(i1, j1)
                        If p > 0.0 Then
                            m = m + 1
                            g = g + p
                        End If
                        p = BluePlane(i1, j1)
                        If p > 0.0 Then
                            v2 = v2 + 1
                            b = b + p
                        End If
                    Next i1
                Next j1
                If n > 0 Then nR(i, j) = v / n
                If m > 0 Then nG(i, j) = g / m
                If v2 > 0 Then nB(i, j) = b / v2

            Next i
        Next j
        ' ReDim discards the old contents, which is why the results were first built in separate
        ' arrays.
        ReDim RedPlane(w10, h10)
        ReDim GreenPlane(w10, h10)
        ReDim BluePlane(w10, h10)

        For j = 0 To h10
            For i = 0 To w10
                RedPlane(i, j) = nR(i, j)
                GreenPlane(i, j) = nG(i, j)
                BluePlane(i, j) = nB(i, j)
            Next i
        Next j

    End Sub

    ''' <summary>
    ''' Replaces, channel by channel, each pixel that exceeds the mean of its non-zero 4-neighbours
    ''' by more than dk with that mean. Example: p = 3000 with neighbours 1000, 1200, 0 and 1100
    ''' gives n1 = 3 and v1 = 1100; 3000 − 1100 = 1900 &gt; 200, so the pixel becomes 1100. Zero
    ''' pixels and pixels with no non-zero neighbour are never changed.
    ''' </summary>
    Public Sub RemoveHot(Optional dk As Integer = 200)
        Dim dx(3) As Integer

        Dim xmax As Integer
        Dim ymax As Integer

        xmax = UBound(RedPlane)
        ymax = UBound(RedPlane, 2)

        ' Replacement buffer shared by the three channels, where 0 means keep the pixel. Detection
        ' for a whole channel finishes before any write, so a corrected pixel does not lower the
        ' neighbour mean of the next one.
        Dim nR(xmax, ymax) As UInt16

        Dim v1 As Integer
        Dim n1 As Integer
        Dim k As Integer

        Dim p As Integer
        Dim i As Integer
        Dim j As Integer

        For j = 0 To ymax
            For i = 0 To xmax
                p = RedPlane(i, j)
                v1 = 0
                n1 = 0
                Array.Clear(dx, 0, 4)
                nR(i, j) = 0
                If p > 0 Then
                    ' Neighbours outside the image stay 0 after the clear and are skipped like
                    ' empty pixels.
                    If i > 0 Then dx(0) = RedPlane(i - 1, j)
                    If i < xmax Then dx(1) = RedPlane(i + 1, j)
                    If j > 0 Then dx(2) = RedPlane(i, j - 1)
                    If j < ymax Then dx(3) = RedPlane(i, j + 1)
                    For k = 0 To 3
                        If dx(k) > 0 Then
                            v1 = v1 + dx(k)
                            n1 = n1 + 1
                        End If
                    Next k
                    If n1 > 0 Then
                        ' v1 is an Integer, so the mean is rounded.
                        v1 = v1 / n1
                        If p - v1 > dk Then nR(i, j) = v1
                    End If
                End If
            Next i
        Next j

        For j = 0 To ymax
            For i = 0 To xmax
                p = nR(i, j)
                ' A mean of positive neighbours is at least 1, so a 0 in nR can only mean no
                ' replacement.
                If p > 0 Then RedPlane(i, j) = p
            Next i
        Next j

        ' Same pass for green, reusing nR after it was applied to red.
        For j = 0 To ymax
            For i = 0 To xmax
                p = GreenPlane(i, j)
                v1 = 0
                n1 = 0
                Array.Clear(dx, 0, 4)
                nR(i, j) = 0
                If p > 0 Then
                    If i > 0 Then dx(0) = GreenPlane(i - 1, j)
                    If i < xmax Then dx(1) = GreenPlane(i + 1, j)
                    If j > 0 Then dx(2) = GreenPlane(i, j - 1)
                    If j < ymax Then dx(3) = GreenPlane(i, j + 1)
                    For k = 0 To 3
                        If dx(k) > 0 Then
                            v1 = v1 + dx(k)
                            n1 = n1 + 1
                        End If
                    Next k
                    If n1 > 0 Then
                        v1 = v1 / n1
                        If p - v1 > dk Then nR(i, j) = v1
                    End If
                End If
            Next i
        Next j

        For j = 0 To ymax
            For i = 0 To xmax
                p = nR(i, j)
                If p > 0 Then GreenPlane(i, j) = p
            Next i
        Next j

        ' Same pass for blue.
        For j = 0 To ymax
            For i = 0 To xmax
                p = BluePlane(i, j)
                v1 = 0
                n1 = 0
                Array.Clear(dx, 0, 4)
                nR(i, j) = 0
                If p > 0 Then
                    If i > 0 Then dx(0) = BluePlane(i - 1, j)
                    If i < xmax Then dx(1) = BluePlane(i + 1, j)
                    If j > 0 Then dx(2) = BluePlane(i, j - 1)
                    If j < ymax Then dx(3) = BluePlane(i, j + 1)
                    For k = 0 To 3
                        If dx(k) > 0 Then
                            v1 = v1 + dx(k)
                            n1 = n1 + 1
                        End If
                    Next k
                    If n1 > 0 Then
                        v1 = v1 / n1
                        If p - v1 > dk Then nR(i, j) = v1
                    End If
                End If
            Next i
        Next j

        For j = 0 To ymax
            For i = 0 To xmax
                p = nR(i, j)
                If p > 0 Then BluePlane(i, j) = p
            Next i
        Next j

    End Sub

    ''' <summary>
    ''' Reads image ifile into the shared planes and prepares slot ind (0 or 1). With align set, it
    ''' also shows status text, builds the preview, star list and histogram, draws them and then
    ''' frees the planes. DoFinalImage calls it with align False so that the full-resolution planes
    ''' stay for MergePic. Returns whether the file was read, even when later steps were skipped
    ''' because etat left 1.
    ''' </summary>
    Public Function LoadPic(ifile As Integer, ind As Integer, Optional align As Boolean = True) As Boolean

        Dim Lab As Label
        Dim mImg As PictureBox
        Dim d1 As String
        Dim ok As Boolean

        If ind = 0 Then
            mImg = Form1.PictureBox1
            Lab = Form1.Label1
        Else
            mImg = Form1.PictureBox2
            Lab = Form1.Label2
        End If

        d1 = ImgFile(ifile)
        ' Any name whose extension contains "tif" is read as TIFF, all others as FITS.
        If InStr(LCase(Path.GetExtension(d1)), "tif") > 0 Then
            ok = ReadTif(d1)
        Else
            ok = ReadFit(d1)
        End If

        If ok Then

            ' Copies the global mono flag as it stands after the read.
            imgMono(ind) = mono

            Application.DoEvents()

            ' Runs before binning; in the other order a single hot pixel would already be averaged
            ' into its 2×2 block.
            If etat = 1 And RemHot Then
                If align Then Lab.Text = "Pixels chauds..."
                Application.DoEvents()
                RemoveHot(HotDelta)
            End If

            Application.DoEvents()

            If etat = 1 And Binning Then
                If align Then Lab.Text = "Regroupement 2x2..."
                Application.DoEvents()
                DoBinning()
            End If

            ' Size is taken after binning, so imgW and imgH describe the planes as processed.
            imgW(ind) = UBound(RedPlane) + 1
            imgH(ind) = UBound(RedPlane, 2) + 1

            ' Order matters here. DoImg fills the preview and histogram, GetStars needs the full
            ' planes, DrawHisto sets HistoDark for DrawFit, and DrawFit creates the bitmap that
            ' DrawStars draws on.
            If etat = 1 And align Then
                Lab.Text = "Image # " & ifile & vbCrLf & Path.GetFileName(d1) & vbCrLf & "Dimension " & imgW(ind) & " X " & imgH(ind)
                Application.DoEvents()
                If etat = 1 Then DoImg(ind)
                Application.DoEvents()
                If etat = 1 Then GetStars(ind)
                Application.DoEvents()
                If etat = 1 Then DrawHisto(ind)
                Application.DoEvents()
                If etat = 1 Then DrawFit(ind)
                Application.DoEvents()
                If etat = 1 Then DrawStars(ind)
                Application.DoEvents()
                ' Freed only after GetStars, the last step that reads the full planes.
                ReDim RedPlane(0, 0)
                ReDim GreenPlane(0, 0)
                ReDim BluePlane(0, 0)
            End If

        End If
        Return ok
    End Function

    ''' <summary>
    ''' Samples the current planes into slot ind's 400×300 preview by nearest neighbour and counts
    ''' each sample into the slot's histograms. It uses one scale for both axes, so the aspect ratio
    ''' is kept. Example: UBounds 1999 and 999 give ratios 5.01 and 3.34; the larger, 5.01, is used
    ''' for both, so preview rows from 200 on fall past the image and are set to 0.
    ''' </summary>
    Public Sub DoImg(ind As Integer)
        Dim h As Integer
        Dim k As Integer
        Dim a As Integer

        Dim w As Integer
        Dim s As Integer
        Dim b As Integer
        Dim d As Integer

        Dim DW As Integer
        Dim DH As Integer
        Dim r As Double = 0
        Dim r1 As Double = 0

        ' Clears this slot's histograms before counting.
        For k = 0 To UBound(HistoR)
            HistoR(k, ind) = 0
            HistoG(k, ind) = 0
            HistoB(k, ind) = 0
        Next k

        w = UBound(RedPlane)
        s = UBound(RedPlane, 2)

        DW = 399
        DH = 299

        r = w / DW
        r1 = s / DH

        If r1 > r Then
            r = r1
        Else
            r1 = r
        End If

        For j = 0 To DH
            b = j * r1
            For i = 0 To DW
                a = i * r
                If a <= w And b <= s Then
                    k = RedPlane(a, b)
                    ImgR(i, j, ind) = k
                    ' The bin index is the value divided by 32 and truncated: 1000 goes to bin 31,
                    ' 65535 to bin 2047.
                    k = Int(k / 32)
                    HistoR(k, ind) += 1
                    k = GreenPlane(a, b)
                    ImgG(i, j, ind) = k
                    k = Int(k / 32)
                    HistoG(k, ind) += 1
                    k = BluePlane(a, b)
                    ImgB(i, j, ind) = k
                    k = Int(k / 32)
                    HistoB(k, ind) += 1
                Else
                    ImgR(i, j, ind) = 0
                    ImgG(i, j, ind) = 0
                    ImgB(i, j, ind) = 0
                End If
            Next i
        Next j

    End Sub

    ''' <summary>
    ''' Finds the fullest bin of each channel, stores its lower edge in HistoDark, and plots the
    ''' histograms as polylines in the slot's histogram box. Ties keep the lowest bin, because only
    ''' a strictly larger count replaces the current peak; a peak in bin 40 gives HistoDark = 1280.
    ''' For a mono slot, green and blue copy red and only the black curve is drawn.
    ''' </summary>
    Public Sub DrawHisto(ind As Integer)

        Dim mH As PictureBox
        Dim HS As HScrollBar
        Dim bmp As Bitmap
        Dim i As Integer
        Dim x As Integer
        Dim y As Integer
        Dim r As Double
        Dim v As Double
        Dim z As Double
        Dim pCX As Pen
        Dim pCG As Pen
        Dim pCB As Pen
        Dim ch As Integer
        Dim cg As Integer
        Dim cb As Integer

        Dim a As Integer
        Dim b As Integer
        Dim g As Integer
        Dim d As Integer

        With Form1
            If ind = 0 Then
                HS = .HScrollBar1
                mH = .PictureBox3
            Else
                HS = .HScrollBar2
                mH = .PictureBox4
            End If

            ' This local bmp hides the module-level array, so the histogram image stays apart from
            ' the slot preview.
            bmp = New Bitmap(mH.Width, mH.Height)
            With Graphics.FromImage(bmp)
                .Clear(Color.White)

                ch = 0
                cg = 0
                cb = 0
                HistoDarkR(ind) = 0.0
                HistoDarkG(ind) = 0.0
                HistoDarkB(ind) = 0.0
                For i = 0 To UBound(HistoR)
                    If HistoR(i, ind) > ch Then
                        ch = HistoR(i, ind)
                        HistoDarkR(ind) = (i * 32)
                    End If
                    If imgMono(ind) = False Then
                        If HistoG(i, ind) > cg Then
                            cg = HistoG(i, ind)
                            HistoDarkG(ind) = (i * 32)
                        End If

                        If HistoB(i, ind) > cb Then
                            cb = HistoB(i, ind)
                            HistoDarkB(ind) = (i * 32)
                        End If

                    Else
                        cg = ch
                        cb = ch
                        HistoDarkG(ind) = HistoDarkR(ind)
                        HistoDarkB(ind) = HistoDarkR(ind)
                    End If
                Next i

                ' Horizontal step per bin, fitted to the box width.
                r = (mH.Width - 1) / UBound(HistoR)
                v = mH.Height - 1

                pCG = New Pen(Color.Green, 2)
                pCB = New Pen(Color.Blue, 2)
                If imgMono(ind) Then
                    pCX = New Pen(Color.Black, 2)
                Else
                    pCX = New Pen(Color.Red, 2)
                End If

                ' The vertical scale uses the largest count across the three channels, so all
                ' curves share one axis.
                If cg > ch Then ch = cg
                If cb > ch Then ch = cb

                z = v / ch

                a = 0
                b = v
                For i = 0 To UBound(HistoR)
                    x = i * r
                    y = v - HistoR(i, ind) * z
                    .DrawLine(pCX, a, b, x, y)
                    a = x
                    b = y
                Next i

                If imgMono(ind) = False Then

                    a = 0
                    b = v
                    For i = 0 To UBound(HistoG)
                        x = i * r
                        y = v - HistoG(i, ind) * z
                        .DrawLine(pCG, a, b, x, y)
                        a = x
                        b = y
                    Next i

                    a = 0
                    b = v
                    For i = 0 To UBound(HistoB)
                        x = i * r
                        y = v - HistoB(i, ind) * z
                        .DrawLine(pCB, a, b, x, y)
                        a = x
                        b = y
                    Next i
                End If
                mH.Image = bmp
                pCX.Dispose()
                pCG.Dispose()
                pCB.Dispose()
                .Dispose()
            End With
        End With
    End Sub

    ''' <summary>
    ''' Renders slot ind's preview with a stretch set by the slot's scrollbar. It computes r = (100
    ''' − value)/100, a black point r1 = HistoDark·r − 500 and a white point r2 = HistoDark + (65535
    ''' − HistoDark)·(1 − r); each sample becomes (value − r1)·255/r2, clamped to 0–255. Example:
    ''' HistoDark 1280 and scrollbar 90 give r = 0.1, r1 = −372 and r2 = 59109.5, so a sample of
    ''' 1280 maps to about 7. The status label is restored when done.
    ''' </summary>
    Public Sub DrawFit(ind As Integer)

        Dim x As Integer
        Dim y As Integer
        Dim r As Double
        Dim v As Double
        Dim b As Double
        Dim s As Double
        Dim z As Double
        Dim s0 As String
        Dim ex As Integer
        Dim ey As Integer
        Dim r1, g1, b1, r2, g2, b2, r3, g3, b3 As Double
        Dim Lab1 As Label
        Dim Lab2 As Label
        Dim Lab3 As Label
        Dim HS As HScrollBar
        Dim mImg As PictureBox

        With Form1
            If ind = 0 Then
                Lab1 = .Label1
                Lab2 = .Label12
                Lab3 = .Label13
                HS = .HScrollBar1
                mImg = .PictureBox1
            Else
                Lab1 = .Label2
                Lab2 = .Label14
                Lab3 = .Label15
                HS = .HScrollBar2
                mImg = .PictureBox2
            End If
            s0 = Lab1.Text
            Lab1.Text = "Dessin de l'image..."

            ex = UBound(ImgR)
            ey = UBound(ImgR, 2)

            bmp(ind) = New Bitmap(ex + 1, ey + 1)

            r = (100 - HS.Value) / 100
            r1 = HistoDarkR(ind) * r - 500
            g1 = HistoDarkG(ind) * r - 500
            b1 = HistoDarkB(ind) * r - 500
            r2 = HistoDarkR(ind) + (65535 - HistoDarkR(ind)) * (1 - r)
            g2 = HistoDarkG(ind) + (65535 - HistoDarkG(ind)) * (1 - r)
            b2 = HistoDarkB(ind) + (65535 - HistoDarkB(ind)) * (1 - r)

            ' Labels show the black and white points clamped to 0–65535; the unclamped values are
            ' used for the mapping.
            If imgMono(ind) Then
                Lab2.Text = Math.Max(0, Int(r1))
                Lab3.Text = Math.Min(65535, Int(r2))
            Else
                Lab2.Text = "R" & Math.Max(0, Int(r1)) & " V" & Math.Max(0, Int(g1)) & " B" & Math.Max(0, Int(b1))
                Lab3.Text = "R" & Math.Min(65535, Int(r2)) & " V" & Math.Min(65535, Int(g2)) & " B" & Math.Min(65535, Int(b2))
            End If

            ' From here on, r2, g2 and b2 hold scale factors, not white points.
            If r2 > 0 Then r2 = 255 / r2
            If g2 > 0 Then g2 = 255 / g2
            If b2 > 0 Then b2 = 255 / b2

            For y = 0 To ey
                For x = 0 To ex
                    v = (ImgR(x, y, ind) - r1) * r2
                    s = (ImgG(x, y, ind) - g1) * g2
                    z = (ImgB(x, y, ind) - b1) * b2
                    ' Clamping is needed because Color.FromArgb rejects components outside 0–255.
                    If v > 255 Then v = 255
                    If s > 255 Then s = 255
                    If z > 255 Then z = 255
                    If v < 0 Then v = 0
                    If s < 0 Then s = 0
                    If z < 0 Then z = 0
                    bmp(ind).SetPixel(x, y, Color.FromArgb(v, s, z))
                Next x
            Next y
            mImg.Image = bmp(ind)
            Lab1.Text = s0
        End With
    End Sub

    ''' <summary>
    ''' Finds stars in the current full planes for slot ind in three stages. A grid scan picks at
    ''' most one bright candidate per cell, a second pass refines each centroid in a growing window,
    ''' and a brightness histogram keeps only the top StarPercent percent. Brightness is the largest
    ''' of the three channels at a pixel, averaged over a box. If etat leaves 1 during the grid
    ''' scan, the method jumps to the end without filtering.
    ''' </summary>
    Public Sub GetStars(ind As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim E1 As Integer
        Dim E2 As Integer
        Dim I1 As Double
        Dim J1 As Double
        Dim K1 As Integer
        Dim M1 As Integer
        Dim a As Double
        Dim b As Double
        Dim w As Integer
        Dim w1 As Integer
        Dim c As Integer
        Dim v As Double
        Dim r As Double
        Dim s As Double
        Dim x As Integer
        Dim y As Integer
        Dim sx As Double
        Dim sy As Double
        Dim sq As Double
        Dim s0 As String
        Dim lab As Label

        If ind = 0 Then
            lab = Form1.Label1
        Else
            lab = Form1.Label2
        End If

        s0 = lab.Text

        With lab
            .Text += vbCrLf & "Calcul du seuil pour la recherche d'étoiles..."
            Application.DoEvents()

            ' c is the candidate limit, the UBound of ImgStarX, which is 999.
            c = UBound(ImgStarX)
            ' Cell size k starts at 16 and grows until the ⌈w/k⌉·⌈h/k⌉ cells of the grid drop
            ' under the 999 limit of ImgStarX, so one candidate per cell fits. Example: 1600×1200
            ' needs k = 45, since 36 × 27 = 972.
            For k = 16 To c - 1
                m = Math.Ceiling(imgW(ind) / k)
                m = m * Math.Ceiling(imgH(ind) / k)
                If m < c Then Exit For
            Next k

            E1 = imgW(ind) - 1
            E2 = imgH(ind) - 1

            nImgStar(ind) = 0
            For j = 0 To E2 Step k
                For i = 0 To E1 Step k
                    J1 = 0
                    I1 = 0
                    m = 0
                    ' Scans the cell interior one pixel in from its edges and stays below the last
                    ' row and column, so the 3×3 box never leaves the image.
                    For y = j + 1 To j + k - 2
                        If y < E2 Then
                            For x = i + 1 To i + k - 2
                                If x < E1 Then
                                    r = 0
                                    a = 0
                                    b = 0
                                    For j11 = -1 To 1
                                        K1 = y + j11
                                        For I11 = -1 To 1
                                            M1 = x + I11
                                            v = Math.Max(RedPlane(M1, K1), Math.Max(GreenPlane(M1, K1), BluePlane(M1, K1)))
                                            a += v * I11
                                            b += v * j11
                                            r += v
                                        Next I11
                                    Next j11
                                    ' v is the 3×3 mean. J1 collects the cell's average, I1 keeps
                                    ' its peak, and w, w1 keep the peak position shifted by the
                                    ' box's weighted centroid, rounded to whole pixels.
                                    If r > 0 Then
                                        v = r / 9
                                        J1 += v
                                        m += 1
                                        If v > I1 Then
                                            I1 = v
                                            w = a / r + x
                                            w1 = b / r + y
                                        End If
                                        v = CInt(v / 66)
                                    End If
                                End If
                            Next x
                        End If
                    Next y
                    If m > 0 Then J1 = J1 / m
                    ' A cell yields a candidate when its peak beats its own average by more than
                    ' StarIntens. For example, peak 5000 and average 1200 with StarIntens 2000
                    ' pass, since 3800 > 2000.
                    If I1 - J1 > StarIntens Then
                        ImgStarX(nImgStar(ind), ind) = w
                        ImgStarY(nImgStar(ind), ind) = w1
                        ImgStarQ(nImgStar(ind), ind) = I1
                        nImgStar(ind) = nImgStar(ind) + 1
                    End If
                Next i
                Application.DoEvents()
                ' Checked once per row of cells, so a stop request ends the scan quickly.
                If etat <> 1 Then GoTo GetStarsError

            Next j

            .Text = "Recherche d'étoiles..."
            Application.DoEvents()

            Dim N(999) As Integer
            Dim m2 As Double

            ' Second pass: for each candidate the window grows from 3×3 to 11×11 until the peak
            ' minus the window mean exceeds StarIntens. The intensity-weighted centroid of that
            ' window becomes the new position; if no size qualifies, the 11×11 sums are used.
            For k = 0 To nImgStar(ind) - 1
                i = ImgStarX(k, ind)
                j = ImgStarY(k, ind)
                I1 = ImgStarQ(k, ind)

                For L = 1 To 5
                    a = 0
                    b = 0
                    r = 0
                    m = 0
                    For j11 = -L To L
                        K1 = j + j11
                        ' Window pixels count only when they lie more than L from the top and left
                        ' edges and at most E − L from the far edges.
                        If K1 > L And K1 <= (E2 - L) Then
                            For I11 = -L To L
                                M1 = i + I11
                                If M1 > L And M1 <= (E1 - L) Then
                                    v = Math.Max(RedPlane(M1, K1), Math.Max(GreenPlane(M1, K1), BluePlane(M1, K1)))
                                    a += I11 * v
                                    b += j11 * v
                                    r += v
                                    m += 1
                                End If
                            Next I11
                        End If
                    Next j11

                    If m > 0 Then
                        m2 = r / m
                    Else
                        m2 = 0
                    End If
                    If I1 - m2 > StarIntens Then Exit For
                Next L

                ' Candidates whose window held no data are zeroed; with ImgStarQ at 0 they fail
                ' the threshold test below.
                If m2 > 0.0 Then
                    ImgStarX(k, ind) = i + a / r
                    ImgStarY(k, ind) = j + b / r
                    ' Brightness histogram with a bin width of 66: a peak of 65535 lands in bin
                    ' 993, inside N's range of 0 to 999.
                    v = CInt(I1 / 66)
                    N(v) += 1
                Else
                    ImgStarX(k, ind) = 0
                    ImgStarY(k, ind) = 0
                    ImgStarQ(k, ind) = 0
                End If

            Next k


            ' The threshold comes from the bright end. Bins are summed from 999 downward until
            ' they hold StarPercent percent of the candidates, and c is the last bin added. Example: 200
            ' candidates and StarPercent 25 give m = 50. If that count is reached at bin 30, the
            ' threshold is 65.5·30 = 1965.
            m = Int(nImgStar(ind) * StarPercent / 100)
            c = 0
            J = 0
            For I = 999 To 0 Step -1
                If J >= m Then Exit For
                J = J + N(I)
                c = I
            Next I

            m = 65.5 * c

            ' Compacts the survivors in place and keeps their order; J never passes I, so no entry
            ' is overwritten before it is read.
            J = 0
            For I = 0 To nImgStar(ind) - 1
                If ImgStarQ(I, ind) > m Then
                    ImgStarX(J, ind) = ImgStarX(I, ind)
                    ImgStarY(J, ind) = ImgStarY(I, ind)
                    ImgStarQ(J, ind) = ImgStarQ(I, ind)
                    J = J + 1
                End If
            Next I
            nImgStar(ind) = J

            .Text = s0 & vbCrLf & nImgStar(ind) & " étoiles trouvées"
            Application.DoEvents()

        End With

GetStarsError:

    End Sub

    ''' <summary>
    ''' Circles each star of slot ind in red on the slot's preview bitmap. One scale is used on both
    ''' axes: the smaller of the box's (width − 1)/(imgW − 1) and (height − 1)/(imgH − 1). A 400×300
    ''' box and a 1600×1200 image give about 0.2495 and 0.2494, so 0.2494. Each circle is 6 pixels
    ''' wide and centred by the −3 offset.
    ''' </summary>
    Public Sub DrawStars(ind As Integer)
        Dim x As Integer
        Dim i As Integer
        Dim i1 As Integer
        Dim j1 As Integer
        Dim r As Double
        Dim v As Double
        Dim mImg As PictureBox
        Dim g As Graphics
        Dim p As Pen

        If ind = 0 Then
            mImg = Form1.PictureBox1
        Else
            mImg = Form1.PictureBox2
        End If

        g = Graphics.FromImage(bmp(ind))
        p = New Pen(Color.Red, 1)
        i1 = imgW(ind) - 1
        j1 = imgH(ind) - 1
        x = mImg.Width - 1
        i = mImg.Height - 1
        r = x / i1
        v = i / j1
        If v < r Then
            r = v
        Else
            v = r
        End If
        For j = 0 To nImgStar(ind) - 1
            g.DrawEllipse(p, CInt(ImgStarX(j, ind) * r - 3), CInt(ImgStarY(j, ind) * v - 3), 6, 6)
        Next j
        mImg.Image = bmp(ind)
        p.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Matches stars of slot 0 and slot 1 and solves the rotation and translation that carry slot-1
    ''' coordinates onto slot 0, storing them for image ind. Each star gets a signature of its
    ''' nearest neighbours' distances and directions. Stars are first paired by how many distances
    ''' agree; then a rotation is swept to find where most pairs also agree in direction, and pairs
    ''' are rebuilt with both tests. Pairs with at least SignatureMin agreements feed a
    ''' mean-distance angle search, and with fewer than two pairs the transform for ind is left as
    ''' it was.
    ''' </summary>
    Public Sub FindAlign(ind As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim i1 As Integer
        Dim j1 As Integer
        Dim x As Double
        Dim y As Double
        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim d As Double
        Dim v As Double
        Dim w As Double
        Dim m As Integer
        Dim n As Integer

        Dim a1 As Double
        Dim b1 As Double
        Dim dAng As Double

        Dim mx1(2999) As Integer
        Dim my1(2999) As Integer
        Dim mq1(2999) As Single
        Dim ds As Double
        Dim D0 As Double
        Dim dh As Double
        Dim mn As Double
        Dim ImgD As Integer
        Dim s As String
        Dim ang As Double
        Dim HiMax As Integer
        Dim r As Double
        Dim n1 As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim i2 As Integer
        Dim j2 As Integer
        Dim a2 As Double
        Dim Df0(,) As Double
        Dim Ng0(,) As Double
        Dim Dh0() As Double
        Dim Ah0() As Double
        Dim Df1(,) As Double
        Dim Ng1(,) As Double

        Dim mx11() As Short
        Dim my11() As Short

        s = "Alignement de l'image " & ind
        Form1.Label3.Text = s & " ... en cours"
        Application.DoEvents()

        SelectNbr = 0

        i1 = SignatureNbr - 1

        ' SignatureMin is capped at SignatureNbr; HiMax is one less, so a pair needs more than
        ' HiMax, that is at least SignatureMin, agreements.
        If SignatureMin > SignatureNbr Then SignatureMin = SignatureNbr
        HiMax = SignatureMin - 1

        ' Neighbours closer than D0 = 5 pixels are ignored.
        D0 = 5
        ReDim Df0(nImgStar(0) - 1, i1)
        ReDim Ng0(nImgStar(0) - 1, i1)

        ' Builds each slot-0 star's list of its SignatureNbr nearest neighbours by insertion,
        ' sorted by distance, with the direction from Atan2. Entries never filled keep distance
        ' 20000 and angle 0.
        For j = 0 To nImgStar(0) - 1
            For k = 0 To i1
                Df0(j, k) = 20000
            Next k
            x = ImgStarX(j, 0)
            y = ImgStarY(j, 0)
            For m = 0 To nImgStar(0) - 1
                If j <> m Then
                    c = ImgStarX(m, 0) - x
                    d = ImgStarY(m, 0) - y
                    dh = Math.Sqrt(c ^ 2 + d ^ 2)
                    ' Only a distance below the current last entry can enter; the inner loop then
                    ' shifts the tail down one place and inserts the new entry.
                    If dh > D0 And dh < Df0(j, i1) Then
                        For k = 0 To i1
                            If dh < Df0(j, k) Then
                                For v = i1 - 1 To k Step -1
                                    Df0(j, v + 1) = Df0(j, v)
                                    Ng0(j, v + 1) = Ng0(j, v)
                                Next v
                                Df0(j, k) = dh
                                Ng0(j, k) = Math.Atan2(d, c)
                                Exit For
                            End If
                        Next k
                    End If
                End If
            Next m
            ' Yields to the UI every 16 stars and stops if etat has changed.
            If j Mod 16 = 0 Then
                Application.DoEvents()
                If etat <> 1 Then GoTo FindAlignError
            End If
        Next j


        ' Same signature build for slot 1.
        ReDim Df1(nImgStar(1) - 1, i1)
        ReDim Ng1(nImgStar(1) - 1, i1)

        For j = 0 To nImgStar(1) - 1
            For k = 0 To i1
                Df1(j, k) = 20000
            Next k
            x = ImgStarX(j, 1)
            y = ImgStarY(j, 1)
            For m = 0 To nImgStar(1) - 1
                If j <> m Then
                    c = ImgStarX(m, 1) - x
                    d = ImgStarY(m, 1) - y
                    dh = Math.Sqrt(c ^ 2 + d ^ 2)
                    If dh > D0 And dh < Df1(j, i1) Then
                        For k = 0 To i1
                            If dh < Df1(j, k) Then
                                For v = i1 - 1 To k Step -1
                                    Df1(j, v + 1) = Df1(j, v)
                                    Ng1(j, v + 1) = Ng1(j, v)
                                Next v
                                Df1(j, k) = dh
                                Ng1(j, k) = Math.Atan2(d, c)
                                Exit For
                            End If
                        Next k
                    End If
                End If
            Next m
            If j Mod 16 = 0 Then
                Application.DoEvents()
                If etat <> 1 Then GoTo FindAlignError
            End If
        Next j

        ReDim mx11(nImgStar(0) - 1)
        ReDim my11(nImgStar(0) - 1)

        ' First pairing, by distance only. Each slot-0 star takes the slot-1 star with the most
        ' agreeing distances, with ties going to the lower index. Matching walks both sorted lists
        ' forward, so each slot-1 entry is used at most once. Example: 12, 30, 45 against 12.5,
        ' 29, 60 with SignatureDis 2 scores 2.
        ds = SignatureDis
        n1 = 0
        For j = 0 To nImgStar(0) - 1
            mn = 0
            ImgD = 0
            For i = 0 To nImgStar(1) - 1
                v = 0
                k = 0
                For j1 = 0 To i1
                    For k1 = k To i1
                        If Math.Abs(Df0(j, j1) - Df1(i, k1)) < ds Then
                            v += 1
                            k = k1 + 1
                            Exit For
                        End If
                    Next k1
                Next j1
                If v > mn Then
                    mn = v
                    ImgD = i
                End If
            Next i
            If mn > 0 Then
                mx11(j) = ImgD
                my11(j) = mn
                n1 += 1
            End If
            If j Mod 16 = 0 Then
                Application.DoEvents()
                If etat <> 1 Then GoTo FindAlignError
            End If
        Next j

        ' Sweeps a rotation a1 from 0 to π in steps of a quarter of the angle tolerance. b1 keeps
        ' the first angle at which the most paired stars have more than HiMax neighbour directions
        ' differing by a1 within dAng; with SignatureAng 2 this takes about 361 steps. Differences
        ' are folded into 0–π, so 350° counts as 10°, and a rotation cannot be told from its
        ' negative here; the sign comes from the later search.
        If n1 > 0 Then

            dAng = SignatureAng / 180 * Math.PI
            b1 = 0
            n = 0
            a1 = 0
            Do While a1 <= Math.PI
                n1 = 0
                For j = 0 To nImgStar(0) - 1
                    If my11(j) > 0 Then
                        i = mx11(j)
                        v = 0
                        k = 0
                        For j1 = 0 To i1
                            For k1 = k To i1
                                ang = Math.Abs(Ng0(j, j1) - Ng1(i, k1))
                                If ang > Math.PI Then
                                    ang = Math.PI * 2 - ang
                                End If
                                If Math.Abs(ang - a1) <= dAng Then
                                    v += 1
                                    k = k1 + 1
                                    Exit For
                                End If
                            Next k1
                        Next j1
                        If v > HiMax Then
                            n1 += 1
                        End If
                    End If
                Next j
                If n1 > n Then
                    n = n1
                    b1 = a1
                End If
                a1 += dAng * 0.25
                Application.DoEvents()
                If etat <> 1 Then GoTo FindAlignError
            Loop

        End If

        ' Second pairing: the arrays are cleared, then a neighbour entry counts only when its
        ' distance and its folded direction difference from b1 both agree.
        ReDim mx11(nImgStar(0) - 1)
        ReDim my11(nImgStar(0) - 1)

        For j = 0 To nImgStar(0) - 1
            mn = 0
            ImgD = 0
            For i = 0 To nImgStar(1) - 1
                v = 0
                k = 0
                For j1 = 0 To i1
                    For k1 = k To i1
                        If Math.Abs(Df0(j, j1) - Df1(i, k1)) < ds Then
                            ang = Math.Abs(Ng0(j, j1) - Ng1(i, k1))
                            If ang > Math.PI Then
                                ang = Math.PI * 2 - ang
                            End If
                            If Math.Abs(ang - b1) <= dAng Then
                                v += 1
                                k = k1 + 1
                                Exit For
                            End If
                        End If
                    Next k1
                Next j1
                If v > mn Then
                    mn = v
                    ImgD = i
                End If
            Next i
            If mn > 0 Then
                mx11(j) = ImgD
                my11(j) = mn
            End If
        Next j

        ' Keeps pairs with more than HiMax agreements: mx1 holds the slot-0 index, my1 the slot-1
        ' index and mq1 the score.
        m = 0
        For i = 0 To nImgStar(0) - 1
            v = my11(i)
            If v > HiMax Then
                mx1(m) = i
                my1(m) = mx11(i)
                mq1(m) = v
                m += 1
            End If
        Next i
        Hit = m
        If Hit > 0 Then
            ' Index 0 of the second dimension is the star, and 1 to SignatureNbr are its
            ' neighbours' endpoints rebuilt from distance and angle. Unfilled neighbours, at
            ' distance 20000, are placed on the star itself.
            ReDim SelectXS(Hit - 1, i1 + 1, 1)
            ReDim SelectYS(Hit - 1, i1 + 1, 1)
            SelectNbr = Hit
            For i = 0 To Hit - 1
                x = ImgStarX(mx1(i), 0)
                y = ImgStarY(mx1(i), 0)
                SelectXS(i, 0, 0) = x
                SelectYS(i, 0, 0) = y
                For k = 0 To i1
                    a = Df0(mx1(i), k)
                    If a >= 20000 Then a = 0
                    a2 = Ng0(mx1(i), k)
                    SelectXS(i, k + 1, 0) = x + a * Math.Cos(a2)
                    SelectYS(i, k + 1, 0) = y + a * Math.Sin(a2)
                Next k
                x = ImgStarX(my1(i), 1)
                y = ImgStarY(my1(i), 1)
                SelectXS(i, 0, 1) = x
                SelectYS(i, 0, 1) = y
                For k = 0 To i1
                    a = Df1(my1(i), k)
                    If a >= 20000 Then a = 0
                    a2 = Ng1(my1(i), k)
                    SelectXS(i, k + 1, 1) = x + a * Math.Cos(a2)
                    SelectYS(i, k + 1, 1) = y + a * Math.Sin(a2)
                Next k
            Next i
        End If

        s &= vbCrLf & Hit & " étoiles sélectionnées" & vbCrLf
        Form1.Label3.Text = s
        Application.DoEvents()

        ' Solving a rotation needs at least two pairs.
        If Hit > 1 Then

            Dim mx, myc As Double
            Dim mx2, my2 As Double
            Dim dx, dy As Double
            Dim mq As Double

            Dim px0, py0 As Double
            Dim px1, py1 As Double
            Dim px2, py2 As Double
            Dim mth As Double

            Dim curLen() As Double
            Dim curAng() As Double
            Dim px() As Double
            Dim py() As Double

            ReDim curLen(Hit - 1)
            ReDim curAng(Hit - 1)
            ReDim px(Hit - 1)
            ReDim py(Hit - 1)

            m = 0
            mx = 0
            myc = 0
            mx2 = 0
            my2 = 0
            For i = 0 To Hit - 1
                x = ImgStarX(mx1(i), 0)
                y = ImgStarY(mx1(i), 0)
                mx += x
                myc += y
                mx2 += ImgStarX(my1(i), 1)
                my2 += ImgStarY(my1(i), 1)
                m += 1
            Next i

            ' Centroids of the paired stars in each slot; the rotation is solved on offsets from
            ' them, which removes the translation.
            mx = mx / m
            myc = myc / m
            mx2 = mx2 / m
            my2 = my2 / m

            ImgPx1(ind) = mx
            ImgPy1(ind) = myc
            ImgPx2(ind) = mx2
            ImgPy2(ind) = my2

            For i = 0 To Hit - 1
                px(i) = ImgStarX(mx1(i), 0) - mx
                py(i) = ImgStarY(mx1(i), 0) - myc
                x = ImgStarX(my1(i), 1) - mx2
                y = ImgStarY(my1(i), 1) - my2
                curLen(i) = Math.Sqrt((x * x) + (y * y))
                curAng(i) = Math.Atan2(y, x)
            Next i

            ' Coarse-to-fine search for the angle that minimises the mean distance between rotated
            ' slot-1 offsets and slot-0 offsets. Each pass tries about 17 angles from dh − ds to
            ' dh + ds in steps of ds/8, then halves ds from π down to 1e-6, so the first pass
            ' covers −π to π. The search also stops if etat leaves 1.
            ds = Math.PI
            dh = 0
            mn = 1000000.0#

            Do While ds > 0.000001 And etat = 1

                For mth = dh - ds To dh + ds Step ds * 0.125

                    v = 0
                    m = 0

                    For i = 0 To Hit - 1
                        v += Math.Sqrt((curLen(i) * Math.Cos(curAng(i) - mth) - px(i)) ^ 2 + (curLen(i) * Math.Sin(curAng(i) - mth) - py(i)) ^ 2)
                        m += 1
                    Next i

                    If m > 0 Then
                        v = v / m
                        If v < mn Then
                            mn = v
                            dh = mth
                        End If
                    End If
                Next mth

                ds *= 0.5

            Loop

            ' Brings the angle into −π to π.
            If dh > Math.PI Then dh = dh - 2 * Math.PI
            If dh < -Math.PI Then dh = dh + 2 * Math.PI

            ' Translation that maps the slot-1 centroid, rotated by dh, onto the slot-0 centroid.
            px0 = mx - mx2 * Math.Cos(dh) - my2 * Math.Sin(dh)
            py0 = myc + mx2 * Math.Sin(dh) - my2 * Math.Cos(dh)

            ImgPx(ind) = px0
            ImgPy(ind) = py0
            ImgTh(ind) = dh

            s &= "Translation dx=" & Math.Round(px0, 4) &
                " dy=" & Math.Round(py0, 4) & vbCrLf

            Form1.Label3.Text = s & "Rotation " & Math.Round((dh / Math.PI * 180), 4) & "°" & vbCrLf
            Application.DoEvents()

        End If

FindAlignError:

    End Sub

    ''' <summary>
    ''' Places images 1 to ind on a common plane from their stored transforms, computes the bounding
    ''' box into the Final fields, and draws every placed frame in PictureBox5, scaled to fit. Image
    ''' 1 sits at the origin, rotated by InitialTh, since Generate leaves its own entries at 0. In
    ''' chained mode each translation is rotated by the angle accumulated so far and added to the
    ''' previous position; in mode 1 each image is placed from image 1 directly. With final set, the
    ''' last frame is not highlighted and no stars are drawn.
    ''' </summary>
    Public Sub DrawAlign(ind As Integer, Optional final As Boolean = False)

        Dim i As Integer
        Dim j As Integer
        Dim px0, py0 As Double
        Dim dh As Double
        Dim ang As Double
        Dim pimgx(3), pimgy(3) As Double
        Dim mx, myc As Double
        Dim m As Double
        Dim n As Double
        Dim x As Double
        Dim mimgw, mimgh As Integer
        Dim w, h As Integer
        Dim x1, y1 As Double
        Dim r As Double
        Dim p As Pen
        Dim nAligned As Integer
        Dim bmp As Bitmap
        Dim s As String
        Dim gr As Graphics
        Dim mImg As PictureBox

        s = Form1.Label3.Text

        DrawFinalOk = True

        FinalNbr = 0
        FinalW = 0
        FinalH = 0

        dh = InitialTh / 180 * Math.PI
        ang = dh

        px0 = 0
        py0 = 0

        mx = 20000
        myc = 20000
        m = -20000
        n = -20000

        ' Parsed as ImgOk(ind) = ((ind = 0) Or (Hit > 1)): the current image counts as aligned
        ' when FindAlign found at least two pairs.
        ImgOk(ind) = ind = 0 Or Hit > 1

        For i = 1 To ind
            If ImgOk(i) Then FinalNbr += 1

            mimgw = AimgW(i)
            mimgh = AimgH(i)

            If StackMode = 0 Then

                ' Chained placement: this image's translation is rotated by the angle accumulated
                ' so far and added to the previous position, then its rotation is added. The
                ' drawing loop and DoFinalImage repeat the same sequence, so the three have to
                ' stay in step.
                px0 = px0 + ImgPx(i) * Math.Cos(ang) + ImgPy(i) * Math.Sin(ang)
                py0 = py0 - ImgPx(i) * Math.Sin(ang) + ImgPy(i) * Math.Cos(ang)
                ang += ImgTh(i)

                If i > 1 And ImgOk(i) = False Then DrawFinalOk = False

            Else
                ' si i=1 ou StackMode=1 genre on simplifie le processus

                px0 = ImgPx(i) * Math.Cos(dh) + ImgPy(i) * Math.Sin(dh)
                py0 = -ImgPx(i) * Math.Sin(dh) + ImgPy(i) * Math.Cos(dh)
                ang = ImgTh(i) + dh

            End If

            pimgx(0) = px0
            pimgy(0) = py0

            ' Frame corners: the width runs along (cos, −sin) and the height along (sin, cos), the
            ' same mapping MergePic uses.
            pimgx(1) = pimgx(0) + mimgw * Math.Cos(ang)
            pimgy(1) = pimgy(0) - mimgw * Math.Sin(ang)
            pimgx(2) = pimgx(1) + mimgh * Math.Sin(ang)
            pimgy(2) = pimgy(1) + mimgh * Math.Cos(ang)
            pimgx(3) = pimgx(0) + mimgh * Math.Sin(ang)
            pimgy(3) = pimgy(0) + mimgh * Math.Cos(ang)

            For j = 0 To 3
                ' Each new extreme is pushed 5 pixels further out. Example: one 1000×800 frame at
                ' angle 0 gives −5, −5, 1005 and 805, so FinalW = 1010 and FinalH = 810.
                If pimgx(j) < mx Then mx = pimgx(j) - 5
                If pimgy(j) < myc Then myc = pimgy(j) - 5
                If pimgx(j) > m Then m = pimgx(j) + 5
                If pimgy(j) > n Then n = pimgy(j) + 5
            Next j

        Next i

        FinalW = m - mx
        FinalH = n - myc
        FinalXmin = mx
        FinalYmin = myc
        ' A zero-sized box leaves nothing to draw.
        If FinalW = 0 Or FinalH = 0 Then Exit Sub

        mImg = Form1.PictureBox5

        bmp = New Bitmap(mImg.Width, mImg.Height)

        gr = Graphics.FromImage(bmp)

        w = mImg.Width - 1
        h = mImg.Height - 1

        ' The drawing fits the box into 80% of the picture with a 10% margin. A 400×300 picture
        ' and a 1010×810 box give min(399/1010, 299/810)·0.8 ≈ 0.295.
        x1 = 0.1 * w
        y1 = 0.1 * h

        r = w / (m - mx)
        If h / (n - myc) < r Then r = h / (n - myc)
        r *= 0.8

        p = New Pen(Color.Blue, 1)

        gr.Clear(Color.White)

        ang = dh

        nAligned = 0

        px0 = 0
        py0 = 0

        For i = 1 To ind

            mimgw = AimgW(i)
            mimgh = AimgH(i)
            ' Image 1 is always drawn; later images are drawn only when aligned.
            If i = 1 Or ImgOk(i) Then
                If ImgOk(i) Then nAligned += 1

                If StackMode = 0 Then

                    px0 = px0 + ImgPx(i) * Math.Cos(ang) + ImgPy(i) * Math.Sin(ang)
                    py0 = py0 - ImgPx(i) * Math.Sin(ang) + ImgPy(i) * Math.Cos(ang)
                    ang += ImgTh(i)

                Else

                    px0 = ImgPx(i) * Math.Cos(dh) + ImgPy(i) * Math.Sin(dh)
                    py0 = -ImgPx(i) * Math.Sin(dh) + ImgPy(i) * Math.Cos(dh)
                    ang = ImgTh(i) + dh

                End If

                pimgx(0) = px0 - mx
                pimgy(0) = py0 - myc
                pimgx(1) = pimgx(0) + mimgw * Math.Cos(ang)
                pimgy(1) = pimgy(0) - mimgw * Math.Sin(ang)
                pimgx(2) = pimgx(1) + mimgh * Math.Sin(ang)
                pimgy(2) = pimgy(1) + mimgh * Math.Cos(ang)
                pimgx(3) = pimgx(0) + mimgh * Math.Sin(ang)
                pimgy(3) = pimgy(0) + mimgh * Math.Cos(ang)

                If i = ind And final = False Then
                    p.Color = Color.Red
                    p.Width = 2
                Else
                    p.Color = Color.Blue
                    p.Width = 1
                End If

                DrawBox(gr, pimgx, pimgy, x1, y1, r, p)

                ' m is reused as the index of the pair's slot-0 image: the previous image when
                ' chained, image 1 otherwise. Its selected stars are drawn in light green,
                ' transformed with that image's placement.
                If StackMode = 0 Then
                    m = ind - 1
                Else
                    m = 1
                End If

                If i = m And SelectNbr > 0 And final = False Then
                    For j = 0 To SelectNbr - 1
                        p.Color = Color.LightGreen
                        gr.DrawEllipse(p, CSng(x1 - 2 + (px0 - mx + SelectXS(j, 0, 0) * Math.Cos(ang) + SelectYS(j, 0, 0) * Math.Sin(ang)) * r),
                                      CSng(y1 - 2 + (py0 - myc - SelectXS(j, 0, 0) * Math.Sin(ang) + SelectYS(j, 0, 0) * Math.Cos(ang)) * r), 4, 4)
                    Next j
                End If

            End If

            ' Shows the aligned count out of ind − 1. In chained mode any miss sets etat to 2,
            ' which makes Generate stop; for example, ind 5 with 3 aligned shows 3/4 Échec.
            If i = ind Then
                s &= nAligned & "/" & ind - 1
                If StackMode = 0 And nAligned < ind - 1 Then
                    etat = 2
                    s &= " Échec"
                End If
                Form1.Label3.Text = s
            End If

        Next i

        mImg.Image = bmp

        p.Dispose()
        gr.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the quadrilateral with corners 0, 1, 2 and 3, each scaled by q and shifted by (ofx,
    ''' ofy); the edges are 0–1, 1–2, 0–3 and 3–2.
    ''' </summary>
    Public Sub DrawBox(g As Graphics, px() As Double, py() As Double, ofx As Double, ofy As Double, q As Double, col As Pen)

        g.DrawLine(col, CSng(ofx + px(0) * q), CSng(ofy + py(0) * q), CSng(ofx + px(1) * q), CSng(ofy + py(1) * q))
        g.DrawLine(col, CSng(ofx + px(1) * q), CSng(ofy + py(1) * q), CSng(ofx + px(2) * q), CSng(ofy + py(2) * q))
        g.DrawLine(col, CSng(ofx + px(0) * q), CSng(ofy + py(0) * q), CSng(ofx + px(3) * q), CSng(ofy + py(3) * q))
        g.DrawLine(col, CSng(ofx + px(3) * q), CSng(ofy + py(3) * q), CSng(ofx + px(2) * q), CSng(ofy + py(2) * q))

    End Sub

    ''' <summary>
    ''' Draws on slot ind's preview a line from each selected star to each of its signature
    ''' neighbours, with colours cycling through six by pair index. The scale is chosen as in
    ''' DrawStars. Neighbours that were never filled sit on the star itself and give zero-length
    ''' lines.
    ''' </summary>
    Public Sub DrawSignatures(ind As Integer)
        Dim x1 As Integer
        Dim x2 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim v As Double
        Dim w As Double
        Dim v1 As Double
        Dim w1 As Double
        Dim i As Integer

        Dim mImg As PictureBox
        Dim g As Graphics
        Dim p As Pen

        If ind = 0 Then
            mImg = Form1.PictureBox1
        Else
            mImg = Form1.PictureBox2
        End If

        g = Graphics.FromImage(bmp(ind))
        p = New Pen(Color.Blue, 1)
        x1 = imgW(ind) - 1
        y1 = imgH(ind) - 1

        x2 = mImg.Width - 1
        y2 = mImg.Height - 1

        v = x2 / x1
        w = y2 / y1

        If w < v Then
            v = w
        Else
            w = v
        End If

        If SelectNbr > 0 Then

            For i = 0 To SelectNbr - 1
                Select Case i Mod 6
                    Case 0 : p.Color = Color.Yellow
                    Case 1 : p.Color = Color.Cyan
                    Case 2 : p.Color = Color.Magenta
                    Case 3 : p.Color = Color.Red
                    Case 4 : p.Color = Color.LightGreen
                    Case 5 : p.Color = Color.Blue
                End Select

                v1 = SelectXS(i, 0, ind) * v
                w1 = SelectYS(i, 0, ind) * w
                For j = 1 To UBound(SelectXS, 2)
                    x1 = SelectXS(i, j, ind) * v
                    y1 = SelectYS(i, j, ind) * w
                    g.DrawLine(p, CSng(v1), CSng(w1), x1, y1)
                Next j
            Next i

        End If

        mImg.Image = bmp(ind)
        p.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Holds the run between alignments. It shows Button3, unlocks the two stretch scrollbars that
    ''' DrawFit reads, sets etat to 3, and processes events every 100 ms until etat is changed. On
    ''' return the controls are locked and hidden again; callers check etat afterwards to decide
    ''' whether to go on.
    ''' </summary>
    Public Sub Pause()

        Form1.Button3.Visible = True

        Form1.HScrollBar1.Enabled = True
        Form1.HScrollBar2.Enabled = True

        etat = 3

        Do While etat = 3
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop

        Form1.HScrollBar1.Enabled = False
        Form1.HScrollBar2.Enabled = False

        Form1.Button3.Visible = False

    End Sub

    ''' <summary>
    ''' Adds the current planes to the merged canvas, with the image's top-left corner at (px1, py1)
    ''' and rotation th. It walks canvas pixels rather than source pixels: each one is rotated back
    ''' by −th into source coordinates and rounded to the nearest source pixel, so the covered area
    ''' has no holes. Zero source values add nothing, and each sum gets its weight so DoFinalImage
    ''' can form a weighted mean.
    ''' </summary>
    Public Sub MergePic(px1 As Double, py1 As Double, th As Double)
        Dim i As Integer
        Dim j As Integer
        Dim x As Double
        Dim y As Double
        Dim mw As Integer
        Dim mh As Integer
        Dim sx As Long
        Dim nx As Long
        Dim sy As Long
        Dim ny As Long

        Dim px(3) As Double
        Dim py(3) As Double

        mw = UBound(RedPlane)
        mh = UBound(RedPlane, 2)

        ' Centre of the source image, used by the PondMix tent weight.
        x = mw / 2
        y = mh / 2

        Dim cos1 As Double
        Dim sin1 As Double

        cos1 = Math.Cos(th)
        sin1 = Math.Sin(th)

        Dim mx As Double
        Dim my As Double
        Dim m As Double
        Dim n As Double

        mx = 0
        my = 0
        m = mw
        n = mh

        px(0) = px1
        py(0) = py1

        ' Corners follow the same mapping as DrawAlign, so the box scanned below covers the placed
        ' frame.
        px(1) = px(0) + mw * cos1
        py(1) = py(0) - mw * sin1

        px(2) = px(1) + mh * sin1
        py(2) = py(1) + mh * cos1

        px(3) = px(0) + mh * sin1
        py(3) = py(0) + mh * cos1

        For j = 0 To 3

            ' The Long variables round corner coordinates to whole pixels.
            sx = px(j)
            sy = py(j)

            If sx < m Then m = sx
            If sy < n Then n = sy
            If sx > mx Then mx = sx
            If sy > my Then my = sy

        Next j

        cos1 = Math.Cos(-th)
        sin1 = Math.Sin(-th)

        Dim p As Double
        Dim v As Double

        ' Rows and columns outside 0 to FinalH − 1 and 0 to FinalW − 1 are skipped, keeping writes
        ' inside the canvas.
        For sy = n To my
            If sy >= 0 And sy < FinalH Then
                ny = sy - py1
                For sx = m To mx
                    If sx >= 0 And sx < FinalW Then
                        nx = sx - px1

                        ' Inverse rotation: with cos1 = cos th and sin1 = −sin th, this undoes the
                        ' corner mapping exactly; assigning to Integer rounds to the nearest
                        ' pixel.
                        i = cos1 * nx + sin1 * ny
                        j = -sin1 * nx + cos1 * ny

                        If i >= 0 And i <= mw And j >= 0 And j <= mh Then

                            If PondMix Then
                                ' Tent weight: with mw = 1000 the centre x is 500, so column 250
                                ' on the middle row gets (1 − 250/500)·1 = 0.5, and the edges get
                                ' 0.
                                p = (1 - Math.Abs(i - x) / x) * (1 - Math.Abs(j - y) / y)
                            Else
                                p = 1
                            End If
                            v = RedPlane(i, j)
                            If v > 0 Then
                                MergedRed(sx, sy) += v * p
                                MergedRedWeight(sx, sy) += p
                            End If
                            v = GreenPlane(i, j)
                            If v > 0 Then
                                MergedGreen(sx, sy) += v * p
                                MergedGreenWeight(sx, sy) += p
                            End If
                            v = BluePlane(i, j)
                            If v > 0 Then
                                MergedBlue(sx, sy) += v * p
                                MergedBlueWeight(sx, sy) += p
                            End If

                        End If
                    End If
                Next sx
            End If
        Next sy

    End Sub

    ''' <summary>
    ''' Runs the whole stacking job over files 1 to ImgFile.Length − 1. Chained mode loads each
    ''' consecutive pair into slots 0 and 1, so every inner image is read twice; mode 1 loads image
    ''' 1 once into slot 0 and each later image into slot 1. After each pair it aligns, redraws the
    ''' overview and optional overlays, and can pause. If the run is still going and every chained
    ''' link held, it builds and shows the stacked image.
    ''' </summary>
    Public Sub Generate()
        Dim i As Integer
        Dim j As Integer

        Dim imgNbr As Integer
        imgNbr = ImgFile.Length - 1

        FinalOk = False

        Form1.PictureBox1.Image = Nothing
        Form1.PictureBox2.Image = Nothing
        Form1.PictureBox3.Image = Nothing
        Form1.PictureBox4.Image = Nothing
        Form1.PictureBox5.Image = Nothing
        Form1.PictureBox6.Image = Nothing

        Form1.Label1.Text = ""
        Form1.Label2.Text = ""
        Form1.Label3.Text = ""

        ' Per-image arrays are sized imgNbr + 1 and indexed by file number; index 0 is unused, and
        ' image 1 keeps a zero transform.
        ReDim ImgPx(imgNbr)
        ReDim ImgPy(imgNbr)
        ReDim ImgTh(imgNbr)

        ReDim ImgPx1(imgNbr)
        ReDim ImgPy1(imgNbr)

        ReDim ImgPx2(imgNbr)
        ReDim ImgPy2(imgNbr)

        ReDim ImgOk(imgNbr)

        'si j>1 on test si image OK ou pas
        ReDim AimgW(imgNbr)
        ReDim AimgH(imgNbr)

        If StackMode = 0 And imgNbr > 0 Then

            For j = 2 To imgNbr
#Disable Warning BC42016 ' Conversion de “Short” en “Double”.

                If LoadPic(j - 1, 0) Then
                    AimgW(j - 1) = imgW(0)
                    AimgH(j - 1) = imgH(0)
                    ' VB's And does not short-circuit, so LoadPic still runs when etat is not 1;
                    ' its own steps check etat.
                    If etat = 1 And LoadPic(j, 1) Then
                        AimgW(j) = imgW(1)
                        AimgH(j) = imgH(1)
                        If etat = 1 Then FindAlign(j)
                        If etat = 1 Then DrawAlign(j)
                        ' DrawFit first redraws both previews, so stars and signatures are drawn
                        ' on a fresh image.
                        If etat = 1 And (ShowStars Or ShowSignature) Then
                            DrawFit(0)
                            DrawFit(1)
                        End If
                        If etat = 1 And ShowStars Then
                            DrawStars(0)
                            DrawStars(1)
                        End If
                        If etat = 1 And ShowSignature Then
                            DrawSignatures(0)
                            DrawSignatures(1)
                        End If
                        If etat = 1 And PauseAlign Then Pause()
                    End If
                End If
                ' Any state other than 1, from a stop or a chained failure, ends the run.
                If etat <> 1 Then GoTo GenerateError
            Next j
        End If

        If StackMode = 1 And imgNbr > 0 Then
            If LoadPic(1, 0) Then
#Disable Warning BC42016 ' Conversion de “Short” en “Double”.
                AimgW(1) = imgW(0)
                AimgH(1) = imgH(0)
                For j = 2 To imgNbr
                    If LoadPic(j, 1) Then
                        AimgW(j) = imgW(1)
                        AimgH(j) = imgH(1)
                        If etat = 1 Then FindAlign(j)
                        If etat = 1 Then DrawAlign(j)

                        If etat = 1 And (ShowStars Or ShowSignature) Then
                            DrawFit(0)
                            DrawFit(1)
                        End If
                        If etat = 1 And ShowStars Then
                            DrawStars(0)
                            DrawStars(1)
                        End If
                        If etat = 1 And ShowSignature Then
                            DrawSignatures(0)
                            DrawSignatures(1)
                        End If
                        If etat = 1 And PauseAlign Then Pause()
                    End If
                    If etat <> 1 Then GoTo GenerateError
                Next j
            End If
        End If

        ' DrawAlign with final set recomputes the canvas box over all images before DoFinalImage
        ' allocates the canvas.
        If etat = 1 And DrawFinalOk And GenAlign Then
            Form1.Label3.Text = "Génération de l'assemblage de toutes les images..."
            DrawAlign(imgNbr, True)
            DoFinalImage()
            Form1.Label3.Text += vbCrLf & "Tâche complétée"
            FinalOk = True
        End If

GenerateError:

    End Sub

    ''' <summary>
    ''' Builds the stacked image. The canvas is allocated from FinalW and FinalH, and each accepted
    ''' image is placed with the same composition as DrawAlign, shifted by −FinalXmin and −FinalYmin
    ''' so the box corner becomes pixel (0, 0), then reloaded at full resolution and merged.
    ''' Afterwards each covered pixel is divided by its weight, per-channel means over covered
    ''' pixels are stored, and the result is previewed.
    ''' </summary>
    Public Sub DoFinalImage()
        Dim w As Double
        Dim h As Double

        w = FinalW
        h = FinalH

        ' ReDim with upper bounds w and h gives (FinalW + 1)·(FinalH + 1) cells; MergePic writes
        ' only below FinalW and FinalH.
        ReDim MergedRed(w, h)
        ReDim MergedGreen(w, h)
        ReDim MergedBlue(w, h)
        ReDim MergedRedWeight(w, h)
        ReDim MergedGreenWeight(w, h)
        ReDim MergedBlueWeight(w, h)

        Dim i As Integer
        Dim j As Integer
        Dim ImgNbr As Integer
        Dim s As String

        ImgNbr = ImgFile.Length - 1
        ' The result counts as mono only if both slots last held mono images.
        mono = imgMono(0) And imgMono(1)

        Dim r As Double
        Dim g As Double
        Dim b As Double
        Dim x As Double
        Dim y As Double
        Dim a As Double
        Dim px0 As Double
        Dim py0 As Double
        Dim th1 As Double

        s = "Génération de l'image finale "
        th1 = InitialTh / 180 * Math.PI
        x = -FinalXmin
        y = -FinalYmin

        For i = 1 To ImgNbr
            ' Image 1 and aligned images are merged; others are skipped without advancing the
            ' chained position.
            If i = 1 Or ImgOk(i) Then

                ' Image 1 starts the chain from the canvas offset, and in mode 1 every image is
                ' placed this way. In chained mode a, px0 and py0 carry over between iterations,
                ' so the loop must begin at image 1. Example: FinalXmin −5 puts image 1 at (5, 5)
                ' when InitialTh is 0.
                If i = 1 Or StackMode = 1 Then

                    px0 = x + ImgPx(i) * Math.Cos(th1) + ImgPy(i) * Math.Sin(th1)
                    py0 = y - ImgPx(i) * Math.Sin(th1) + ImgPy(i) * Math.Cos(th1)
                    a = th1 + ImgTh(i)

                Else

                    px0 = px0 + ImgPx(i) * Math.Cos(a) + ImgPy(i) * Math.Sin(a)
                    py0 = py0 - ImgPx(i) * Math.Sin(a) + ImgPy(i) * Math.Cos(a)
                    a += ImgTh(i)

                End If

                ' Passing align False keeps the full planes and skips the preview work.
                If LoadPic(i, 1, False) Then
                    MergePic(px0, py0, a)
                End If
            End If
            Form1.Label3.Text = s & i & "/" & ImgNbr
            Application.DoEvents()
            If etat <> 1 Then GoTo DoFinalError
        Next i

        Dim imgW As Integer
        Dim imgH As Integer

        FinalAvgR = 0
        FinalAvgG = 0
        FinalAvgB = 0

        Dim n As Double
        Dim nr As Double
        Dim ng As Double
        Dim nb As Double

        nr = 0
        ng = 0
        nb = 0

        ' Turns sums into weighted means; pixels with no weight stay 0 and are left out of the
        ' channel averages.
        For y = 0 To CInt(h)
            For x = 0 To CInt(w)
                n = MergedRedWeight(x, y)
                r = MergedRed(x, y)
                If n > 0 Then
                    r = r / n
                    MergedRed(x, y) = r
                    FinalAvgR += r
                    nr += 1
                End If
                n = MergedGreenWeight(x, y)
                g = MergedGreen(x, y)
                If n > 0 Then
                    g = g / n
                    MergedGreen(x, y) = g
                    FinalAvgG += g
                    ng += 1
                End If
                n = MergedBlueWeight(x, y)
                b = MergedBlue(x, y)
                If n > 0 Then
                    b = b / n
                    MergedBlue(x, y) = b
                    FinalAvgB += b
                    nb += 1
                End If
            Next x
            If y Mod 10 = 0 Then Application.DoEvents()
        Next y

        If nr > 0 Then FinalAvgR = FinalAvgR / nr
        If ng > 0 Then FinalAvgG = FinalAvgG / ng
        If nb > 0 Then FinalAvgB = FinalAvgB / nb

        ' The weights are no longer needed; shrinking them releases their memory.
        ReDim MergedRedWeight(0, 0)
        ReDim MergedGreenWeight(0, 0)
        ReDim MergedBlueWeight(0, 0)

        DrawFinal()

DoFinalError:

    End Sub

    ''' <summary>
    ''' Previews the merged canvas at 400×300 by nearest sampling, with one scale for both axes as
    ''' in DoImg. The stretch comes from HScrollBar3 with r3 = value/100: black point r1 = avg·(1 −
    ''' r3) − 500 and white point r2 = avg + (65535 − avg)·r3. Each value becomes (value −
    ''' r1)·255/r2, clamped to 0–255. Example: average 2000 and r3 = 0.1 give r1 = 1300 and r2 =
    ''' 8353.5, so 3000 maps to about 52.
    ''' </summary>
    Public Sub DrawFinal()
        Dim w As Integer
        Dim h As Integer
        Dim w1 As Integer
        Dim h1 As Integer
        Dim x As Integer
        Dim y As Integer

        w = UBound(MergedRed)
        h = UBound(MergedRed, 2)

        ' Canvases with an upper bound under 10 in either direction are not shown.
        If w < 10 Or h < 10 Then Exit Sub

        w1 = 399
        h1 = 299

        Dim r As Double
        Dim g As Double
        Dim b As Double
        Dim r1 As Double
        Dim g1 As Double
        Dim b1 As Double
        Dim r2 As Double
        Dim g2 As Double
        Dim b2 As Double

        Dim sx As Double
        Dim sy As Double

        Dim sx1, sy1, sx2, sy2 As Integer

        Dim bmp As Bitmap

        Dim r3 As Double
        r3 = Form1.HScrollBar3.Value / 100

        bmp = New Bitmap(w1 + 1, h1 + 1)

        sx = w / w1
        sy = h / h1

        If sy > sx Then
            sx = sy
        Else
            sy = sx
        End If

        r1 = FinalAvgR * (1 - r3) - 500
        r2 = FinalAvgR + (65535 - FinalAvgR) * r3
        g1 = FinalAvgG * (1 - r3) - 500
        g2 = FinalAvgG + (65535 - FinalAvgG) * r3
        b1 = FinalAvgB * (1 - r3) - 500
        b2 = FinalAvgB + (65535 - FinalAvgB) * r3

        If mono Then
            Form1.Label17.Text = Math.Max(0, Int(r1))
            Form1.Label16.Text = Math.Min(65535, Int(r2))
        Else
            Form1.Label17.Text = "R" & Math.Max(0, Int(r1)) & " V" & Math.Max(0, Int(g1)) & " B" & Math.Max(0, Int(b1))
            Form1.Label16.Text = "R" & Math.Min(65535, Int(r2)) & " V" & Math.Min(65535, Int(g2)) & " B" & Math.Min(65535, Int(b2))
        End If

        If r2 > 0 Then r2 = 255 / r2
        If g2 > 0 Then g2 = 255 / g2
        If b2 > 0 Then b2 = 255 / b2

        For y = 0 To h1

            sy2 = y * sy

            ' Preview pixels past the scaled canvas are left untouched.
            If sy2 <= h Then

                For x = 0 To w1

                    sx2 = x * sx

                    If sx2 <= w Then

                        r = (MergedRed(sx2, sy2) - r1) * r2
                        g = (MergedGreen(sx2, sy2) - g1) * g2
                        b = (MergedBlue(sx2, sy2) - b1) * b2

                        If r > 255 Then r = 255
                        If g > 255 Then g = 255
                        If b > 255 Then b = 255
                        If r < 0 Then r = 0
                        If g < 0 Then g = 0
                        If b < 0 Then b = 0

                        bmp.SetPixel(x, y, Color.FromArgb(r, g, b))
                    End If
                Next x
            End If
        Next y

        Form1.PictureBox6.Image = bmp
    End Sub

End Module
