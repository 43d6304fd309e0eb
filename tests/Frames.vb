' Test frames: star fields written as FITS by the tests themselves, and the form as the program shows it.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Module Frames

    ''' <summary>
    ''' One 2880-byte header block, then each plane in turn, big-endian: 16-bit samples stored as
    ''' value - 32768 with BZERO 32768, or 32-bit floats.
    ''' </summary>
    Sub WriteFitsFile(fileName As String, planes As Double(,,), Optional float As Boolean = False)
        Dim w = planes.GetLength(0), h = planes.GetLength(1), n = planes.GetLength(2)
        Dim cards As New List(Of String) From {"SIMPLE  = T", "BITPIX  = " & If(float, "-32", "16"), "NAXIS   = " & If(n = 1, 2, 3), "NAXIS1  = " & w, "NAXIS2  = " & h}
        If n > 1 Then cards.Add("NAXIS3  = " & n)
        If Not float Then cards.Add("BZERO   = 32768")
        cards.Add("END")
        Using bw As New BinaryWriter(File.Create(fileName))
            For i = 0 To 35
                bw.Write(Text.Encoding.ASCII.GetBytes(If(i < cards.Count, cards(i), "").PadRight(80)))
            Next
            For p = 0 To n - 1
                For y = 0 To h - 1
                    For x = 0 To w - 1
                        Dim b() As Byte = If(float, BitConverter.GetBytes(CSng(planes(x, y, p))), BitConverter.GetBytes(CShort(planes(x, y, p) - 32768)))
                        Array.Reverse(b)
                        bw.Write(b)
                    Next
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A fixed sky of Gaussian stars on a noisy background, seen by a frame moved by (dx, dy) and
    ''' turned by th degrees: the frame's point p lies at (dx, dy) + R·p of the sky, with R the
    ''' rotation that FindAlign reports.
    ''' </summary>
    Function StarField(w As Integer, h As Integer, dx As Double, dy As Double, th As Double, Optional seed As Integer = 7) As Double(,,)
        Dim sky As New Random(seed), noise As New Random(CInt(dx * 1000 + dy)), img(w - 1, h - 1, 0) As Double
        Dim c = Math.Cos(th / 180 * Math.PI), s = Math.Sin(th / 180 * Math.PI)
        For y = 0 To h - 1
            For x = 0 To w - 1
                img(x, y, 0) = 1000 + noise.Next(40)
            Next
        Next
        For k = 1 To 80
            Dim sx = sky.NextDouble * 500 - 50, sy = sky.NextDouble * 400 - 50, a = 4000 + sky.NextDouble * 20000
            Dim fx = c * (sx - dx) - s * (sy - dy), fy = s * (sx - dx) + c * (sy - dy)
            For y = Math.Max(0, CInt(fy) - 6) To Math.Min(h - 1, CInt(fy) + 6)
                For x = Math.Max(0, CInt(fx) - 6) To Math.Min(w - 1, CInt(fx) + 6)
                    img(x, y, 0) += a * Math.Exp(-((x - fx) ^ 2 + (y - fy) ^ 2) / 4.5)
                Next
            Next
        Next
        Return img
    End Function

    ''' <summary>
    ''' Writes StarField as a 16-bit FITS frame of 400×300 and gives its path.
    ''' </summary>
    Function Frame(name As String, dx As Double, dy As Double, th As Double, Optional seed As Integer = 7) As String
        Dim f = TempFile(name & ".fit")
        WriteFitsFile(f, StarField(400, 300, dx, dy, th, seed))
        Return f
    End Function

    Function TempFile(name As String) As String
        Return Path.Combine(Path.GetTempPath(), "samosa-" & name)
    End Function

    ''' <summary>
    ''' A new default instance of Form1, shown and loaded as at start with the given command line
    ''' (the test host's own arguments are set aside), with no run in progress.
    ''' </summary>
    Function Shown(ParamArray args() As String) As Form1
        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(My.Application, New ObjectModel.ReadOnlyCollection(Of String)(args))
        etat = 0
        My.Forms.Form1 = Nothing
        Dim f = My.Forms.Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Lists the frames in the settings panel with the run's options and confirms them with Ok.
    ''' </summary>
    Sub Configure(f As Form1, files() As String, stackMode As Integer, Optional genAlign As Boolean = False, Optional pause As Boolean = False, Optional binning As Boolean = False)
        f.ListBox1.Items.Clear()
        f.ListBox1.Items.AddRange(files)
        f.ComboBox3.SelectedIndex = stackMode
        f.CheckBox1.Checked = binning
        f.CheckBox4.Checked = pause
        f.CheckBox5.Checked = genAlign
        f.Button5.PerformClick()
    End Sub

    ''' <summary>
    ''' The shift and the rotation in degrees that Label3 shows for the last pair aligned.
    ''' </summary>
    Function Found(f As Form1) As Double()
        Dim m = Text.RegularExpressions.Regex.Match(f.Label3.Text, "dx=(\S+) dy=(\S+)\s+Rotation (\S+)°")
        Assert.True(m.Success, f.Label3.Text)
        Return {Cnumber(m.Groups(1).Value), Cnumber(m.Groups(2).Value), Cnumber(m.Groups(3).Value)}
    End Function

End Module
