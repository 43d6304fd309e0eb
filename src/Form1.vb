' Main window of the SaMoSa tool: it edits processing parameters, the image list and project
' files, and starts and watches one run of Generate. Parameters live in two places. The form
' controls are filled from shared globals by InitParms and copied back by Button5, while project
' files are read into and written from the controls only. Two panels swap by moving one off-screen
' to Left = -2000. The shared etat value guards long work: Button1 sets it to 1 around Generate,
' and the close, stop, redraw and save handlers check it or set it.
Imports System.IO
Public Class Form1
    ''' <summary>
    ''' Project-file section tags in file order. Index 0 is the header, indexes 1 to 31 are
    ''' parameters, and the last entry (index 32) is "[Images]", which starts the file list.
    ''' LoadProject and SaveProject choose fields by these indexes, so inserting a tag moves every
    ''' index after it.
    ''' </summary>
    Dim stanza() = {"[Projet SaMoSa]", "[StarPercent]", "[StarIntens]", "[SignatureAng]", "[SignatureDis]", "[StackMode]", "[SignatureNbr]", "[SignatureMin]", "[Binning]", "[ShowStars]", "[ShowSignature]", "[PauseAlign]", "[GenAlign]", "[Filter1-Str]", "[Filter1-R]", "[Filter1-G]", "[Filter1-B]", "[Filter1-Use]", "[Filter2-Str]", "[Filter2-R]",
        "[Filter2-G]", "[Filter2-B]", "[Filter2-Use]", "[Filter3-Str]", "[Filter3-R]", "[Filter3-G]", "[Filter3-B]", "[Filter3-Use]", "[PondMix]", "[RemHot]", "[HotDelta]", "[InitialTh]", "[Images]"}

    ''' <summary>
    ''' Folder where the image and project dialogs open. It is updated from the last image or
    ''' project chosen.
    ''' </summary>
    Dim WorkDir As String
    ''' <summary>
    ''' Runs Generate synchronously with etat = 1. Inputs and sliders stay disabled and only Button4
    ''' (which sets etat to 2) is shown. The controls are restored afterwards, and the result group
    ''' appears only when FinalOk is set.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        etat = 1
        Button1.Enabled = False
        Button2.Enabled = False
        HScrollBar1.Enabled = False
        HScrollBar2.Enabled = False
        Button3.Visible = False
        Button4.Visible = True
        GroupBox5.Visible = False
        Generate()
        Button1.Enabled = True
        Button2.Enabled = True
        Button3.Visible = False
        Button4.Visible = False
        HScrollBar1.Enabled = True
        HScrollBar2.Enabled = True
        If FinalOk Then
            GroupBox5.Visible = True
        End If
        ' Resetting etat here lets the form close again and lets HScrollBar3 and Button11 work.
        etat = 0
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        InitParms()
    End Sub
    ''' <summary>
    ''' Fills the parameter controls and image list from the globals and then shows Panel2. With
    ''' byDefault True it first resets every global to built-in values, so the image list comes out
    ''' empty.
    ''' </summary>
    Sub InitParms(Optional byDefault As Boolean = False)
        ListBox1.Items.Clear()
        If byDefault Then
            ' ImgFile is used from index 1, so a bound of 0 means no images and the fill loop
            ' below does not run.
            ReDim ImgFile(0)
            StarPercent = 90
            StarIntens = 1000
            SignatureAng = 1
            SignatureDis = 1
            StackMode = 1
            SignatureNbr = 5
            SignatureMin = 3
            Binning = True
            ShowStars = True
            ShowSignature = True
            PauseAlign = True
            GenAlign = True
            ' Each Filter row holds name, three colour values (the R, G and B tags) and a use flag
            ' in columns 0 to 4.
            Filter(0, 0) = "HA" : Filter(0, 1) = 100 : Filter(0, 2) = 0 : Filter(0, 3) = 0 : Filter(0, 4) = False
            Filter(1, 0) = "SII" : Filter(1, 1) = 100 : Filter(1, 2) = 100 : Filter(1, 3) = 0 : Filter(1, 4) = False
            Filter(2, 0) = "OIII" : Filter(2, 1) = 0 : Filter(2, 2) = 100 : Filter(2, 3) = 100 : Filter(2, 4) = False
            PondMix = True
            RemHot = False
            HotDelta = 200
            InitialTh = 0
            Projet = "Projet"
        End If
        For i = 1 To UBound(ImgFile)
            ListBox1.Items.Add(ImgFile(i))
        Next i
        TextBox1.Text = StarPercent
        TextBox2.Text = StarIntens
        TextBox3.Text = SignatureAng
        TextBox4.Text = SignatureDis
        ComboBox3.SelectedIndex = StackMode
        ComboBox1.Text = SignatureNbr
        ComboBox2.Text = SignatureMin
        CheckBox1.Checked = Binning
        CheckBox2.Checked = ShowStars
        CheckBox3.Checked = ShowSignature
        CheckBox4.Checked = PauseAlign
        CheckBox5.Checked = GenAlign
        TextBox5.Text = Filter(0, 0)
        TextBox6.Text = Filter(0, 1)
        TextBox7.Text = Filter(0, 2)
        TextBox8.Text = Filter(0, 3)
        CheckBox6.Checked = Filter(0, 4)
        TextBox9.Text = Filter(1, 0)
        TextBox10.Text = Filter(1, 1)
        TextBox11.Text = Filter(1, 2)
        TextBox12.Text = Filter(1, 3)
        CheckBox7.Checked = Filter(1, 4)
        TextBox13.Text = Filter(2, 0)
        TextBox14.Text = Filter(2, 1)
        TextBox15.Text = Filter(2, 2)
        TextBox16.Text = Filter(2, 3)
        CheckBox8.Checked = Filter(2, 4)
        CheckBox9.Checked = PondMix
        CheckBox10.Checked = RemHot
        TextBox18.Text = Cnumber(HotDelta)
        TextBox17.Text = Cnumber(InitialTh)
        Label4.Text = Projet
        ' Moving Panel1 off-screen and setting Panel2 to 0 brings the parameter panel into view.
        Panel1.Left = -2000
        Panel2.Left = 0
    End Sub

    ''' <summary>
    ''' Reverse of InitParms: commits control values to the globals and then brings Panel1 into
    ''' view. For example, with 3 list items ImgFile becomes 0..3 and items 0..2 go to slots 1..3,
    ''' leaving slot 0 unused.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ReDim ImgFile(ListBox1.Items.Count)
        For i = 1 To ListBox1.Items.Count
            ImgFile(i) = ListBox1.Items(i - 1).ToString
        Next i
        ' Numeric text boxes go through Cnumber in both directions, as in InitParms.
        StarPercent = Cnumber(TextBox1.Text)
        StarIntens = Cnumber(TextBox2.Text)
        SignatureAng = Cnumber(TextBox3.Text)
        SignatureDis = Cnumber(TextBox4.Text)
        StackMode = ComboBox3.SelectedIndex
        SignatureNbr = ComboBox1.Text
        SignatureMin = ComboBox2.Text
        Binning = CheckBox1.Checked
        ShowStars = CheckBox2.Checked
        ShowSignature = CheckBox3.Checked
        PauseAlign = CheckBox4.Checked
        GenAlign = CheckBox5.Checked
        Filter(0, 0) = TextBox5.Text
        Filter(0, 1) = Cnumber(TextBox6.Text)
        Filter(0, 2) = Cnumber(TextBox7.Text)
        Filter(0, 3) = Cnumber(TextBox8.Text)
        Filter(0, 4) = CheckBox6.Checked
        Filter(1, 0) = TextBox9.Text
        Filter(1, 1) = Cnumber(TextBox10.Text)
        Filter(1, 2) = Cnumber(TextBox11.Text)
        Filter(1, 3) = Cnumber(TextBox12.Text)
        Filter(1, 4) = CheckBox7.Checked
        Filter(2, 0) = TextBox13.Text
        Filter(2, 1) = Cnumber(TextBox14.Text)
        Filter(2, 2) = Cnumber(TextBox15.Text)
        Filter(2, 3) = Cnumber(TextBox16.Text)
        Filter(2, 4) = CheckBox8.Checked
        PondMix = CheckBox9.Checked
        RemHot = CheckBox10.Checked
        HotDelta = Cnumber(TextBox18.Text)
        InitialTh = Cnumber(TextBox17.Text)
        Projet = Label4.Text
        Panel1.Left = 0
        Panel2.Left = -2000
    End Sub

    ''' <summary>
    ''' Loads defaults first, so a project named by the first command-line argument overrides them
    ''' field by field in the controls.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitParms(True)
        Panel1.Left = -2000
        Panel2.Left = 0
        If My.Application.CommandLineArgs.Count > 0 Then
            LoadProject(My.Application.CommandLineArgs(0))
        End If
    End Sub

    ''' <summary>
    ''' Button3 is hidden both during and after a run in Button1_Click, so this handler only matters
    ''' if it is shown elsewhere.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        etat = 1
    End Sub

    ''' <summary>
    ''' Handler for the button shown during a run: sets etat to 2.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        etat = 2
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ListBox1.Items.Clear()
    End Sub

    ''' <summary>
    ''' Appends the chosen FITS or TIFF files to the list without removing duplicates. Any dialog
    ''' result other than Cancel is treated as a selection.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Dim fd As OpenFileDialog = New OpenFileDialog()
        fd.DefaultExt = "fit"
        fd.FileName = ""
        fd.InitialDirectory = WorkDir
        fd.Filter = "Images Fit|*.fit;*.fts|Images Tif|*.tif;*.tiff"
        fd.Title = "Choisir une ou des images"
        fd.Multiselect = True
        Dim result As DialogResult = fd.ShowDialog()
        If result <> DialogResult.Cancel Then
            For i As Integer = 0 To fd.FileNames.Length - 1
                ListBox1.Items.Add(fd.FileNames(i))
            Next
            ' WorkDir follows the first selected file, so the next dialog opens there.
            WorkDir = Path.GetDirectoryName(fd.FileNames(0))
        End If
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ListBox1.Items.Remove(ListBox1.SelectedItem)
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Panel1.Left = 0
        Panel2.Left = -2000
    End Sub

    ''' <summary>
    ''' While etat is nonzero, closing is refused and etat becomes 2, the same value Button4 sets.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If etat <> 0 Then
            e.Cancel = True
            etat = 2
        End If

    End Sub

    Private Sub HScrollBar1_Scroll(sender As Object, e As ScrollEventArgs) Handles HScrollBar1.Scroll
        DrawFit(0)
    End Sub

    Private Sub HScrollBar2_Scroll(sender As Object, e As ScrollEventArgs) Handles HScrollBar2.Scroll
        DrawFit(1)
    End Sub

    ''' <summary>
    ''' Redraws only when idle, so sliding during Generate has no effect.
    ''' </summary>
    Private Sub HScrollBar3_Scroll_1(sender As Object, e As ScrollEventArgs) Handles HScrollBar3.Scroll
        If etat = 0 Then
            DrawFinal()
        End If

    End Sub

    Private Sub Button11_Click_1(sender As Object, e As EventArgs) Handles Button11.Click
        ' Saving needs an idle state and a result, which is tested through MergedRed.
        If (etat <> 0) Or (MergedRed Is Nothing) Then Exit Sub
        Dim sfd As New SaveFileDialog
        sfd.Filter = "Fichiers d'image TIF|*.tif;*.tiff|Fichiers d'image JPG|*.jpg;*.jpeg|Fichiers d'image FITS|*.fit;*.fts"
        sfd.FilterIndex = 1
        sfd.InitialDirectory = WorkDir
        If sfd.ShowDialog = DialogResult.OK Then
            Dim sfile As String = sfd.FileName
            ' The format is chosen by the first of ".tif", ".jp" or ".fit" found anywhere in the
            ' path, in that order, ignoring case.
            If InStr(LCase(sfile), ".tif") Then
                WriteTif(sfile)
                Exit Sub
            End If
            If InStr(LCase(sfile), ".jp") Then
                ' For JPG the slider value is divided by 100 before SaveImg receives it, for
                ' example 150 becomes 1.5; TIFF and FITS ignore the slider.
                SaveImg(sfile, 1, HScrollBar3.Value / 100, False)
                Exit Sub
            End If
            If InStr(LCase(sfile), ".fit") Then
                WriteFits(sfile)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Project dialogs start in the program folder, while image dialogs use WorkDir.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Dim fd As OpenFileDialog = New OpenFileDialog()
        fd.DefaultExt = "txt"
        fd.FileName = ""
        fd.InitialDirectory = Application.StartupPath
        fd.Filter = "Fichier de Projet (.txt)|*.txt"
        fd.Title = "Choisir un projet"
        fd.Multiselect = False
        Dim result As DialogResult = fd.ShowDialog()
        If result <> DialogResult.Cancel Then
            LoadProject(fd.FileName)
            WorkDir = Path.GetDirectoryName(fd.FileName)
        End If
    End Sub
    ''' <summary>
    ''' Reads a project as UTF-8 lines split on CRLF. It only proceeds when the first line is the
    ''' header, matched after trimming and ignoring case. Values go into the controls, not the
    ''' globals, so they take effect only after Button5 is clicked.
    ''' </summary>
    Sub LoadProject(pfile As String)
        Dim lastv, v, kstr As String
        Dim i, j, st As Integer
        st = 0
        Dim proj() As String = Split(My.Computer.FileSystem.ReadAllText(pfile, System.Text.Encoding.UTF8), vbCrLf)
        If Trim(LCase(proj(0))) = "[projet samosa]" Then
            ListBox1.Items.Clear()
            ' Each tag line is paired with the line after it. The bound of Length - 2 keeps proj(i
            ' + 1) inside the array. Unknown tags are skipped, and a tag missing from the file
            ' leaves its control unchanged.
            For i = 1 To proj.Length - 2
                lastv = Trim(LCase(proj(i)))
                v = Trim(LCase(proj(i + 1)))
                If lastv = "[images]" Then
                    ' Image paths begin on the line after "[Images]". If "[Images]" is the very
                    ' last line, it is never reached as a tag, st stays 0 and no images are added.
                    st = i + 1
                    Exit For
                End If
                ' j starts at 1 so the header tag is never treated as a parameter.
                For j = 1 To stanza.Length - 1
                    kstr = LCase(stanza(j))
                    If lastv = kstr Then
                        If j = 1 Then TextBox1.Text = Cnumber(v)
                        If j = 2 Then TextBox2.Text = Cnumber(v)
                        If j = 3 Then TextBox3.Text = Cnumber(v)
                        If j = 4 Then TextBox4.Text = Cnumber(v)
                        If j = 5 Then ComboBox3.SelectedIndex = Cnumber(v)
                        If j = 6 Then ComboBox1.Text = Cnumber(v)
                        If j = 7 Then ComboBox2.Text = Cnumber(v)
                        ' Flags are compared with lowercase "true", which matches the "True" that
                        ' SaveProject writes for a checked box once v is lowercased.
                        If j = 8 Then CheckBox1.Checked = (v = "true")
                        If j = 9 Then CheckBox2.Checked = (v = "true")
                        If j = 10 Then CheckBox3.Checked = (v = "true")
                        If j = 11 Then CheckBox4.Checked = (v = "true")
                        If j = 12 Then CheckBox5.Checked = (v = "true")
                        ' Filter names take the raw line, not v, so their case and spaces are
                        ' kept.
                        If j = 13 Then TextBox5.Text = proj(i + 1)
                        If j = 14 Then TextBox6.Text = Cnumber(v)
                        If j = 15 Then TextBox7.Text = Cnumber(v)
                        If j = 16 Then TextBox8.Text = Cnumber(v)
                        If j = 17 Then CheckBox6.Checked = (v = "true")
                        If j = 18 Then TextBox9.Text = proj(i + 1)
                        If j = 19 Then TextBox10.Text = Cnumber(v)
                        If j = 20 Then TextBox11.Text = Cnumber(v)
                        If j = 21 Then TextBox12.Text = Cnumber(v)
                        If j = 22 Then CheckBox7.Checked = (v = "true")
                        If j = 23 Then TextBox13.Text = proj(i + 1)
                        If j = 24 Then TextBox14.Text = Cnumber(v)
                        If j = 25 Then TextBox15.Text = Cnumber(v)
                        If j = 26 Then TextBox16.Text = Cnumber(v)
                        If j = 27 Then CheckBox8.Checked = (v = "true")
                        If j = 28 Then CheckBox9.Checked = (v = "true")
                        If j = 29 Then CheckBox10.Checked = (v = "true")
                        If j = 30 Then TextBox18.Text = Cnumber(v)
                        If j = 31 Then TextBox17.Text = Cnumber(v)
                        Exit For
                    End If
                Next j
            Next i
            If st > 0 Then
                For i = st To proj.Length - 1
                    ' Blank lines in the image section, such as a trailing empty line, are
                    ' skipped.
                    If proj(i) <> "" Then ListBox1.Items.Add(proj(i))
                Next i
            End If
            Label4.Text = pfile
        Else
            MsgBox("Fichier non compatible", , "SaMoSa")
        End If
    End Sub

    ''' <summary>
    ''' Writes the same layout LoadProject reads: the header, then each tag on its own line followed
    ''' by its value from the controls. The image paths come last, and any existing file is
    ''' overwritten.
    ''' </summary>
    Sub SaveProject(pfile As String)
        Dim projectstr As String = stanza(0)
        Dim i As Integer
        ' Stops before the last tag, so the loop covers indexes 1 to 31.
        For i = 1 To stanza.Length - 2
            projectstr &= vbCrLf & stanza(i) & vbCrLf

            If i = 1 Then projectstr += TextBox1.Text
            If i = 2 Then projectstr += TextBox2.Text
            If i = 3 Then projectstr += TextBox3.Text
            If i = 4 Then projectstr += TextBox4.Text
            If i = 5 Then projectstr &= ComboBox3.SelectedIndex
            If i = 6 Then projectstr += ComboBox1.Text
            If i = 7 Then projectstr += ComboBox2.Text
            If i = 8 Then projectstr &= CheckBox1.Checked
            If i = 9 Then projectstr &= CheckBox2.Checked
            If i = 10 Then projectstr &= CheckBox3.Checked
            If i = 11 Then projectstr &= CheckBox4.Checked
            If i = 12 Then projectstr &= CheckBox5.Checked
            If i = 13 Then projectstr += TextBox5.Text
            If i = 14 Then projectstr += TextBox6.Text
            If i = 15 Then projectstr += TextBox7.Text
            If i = 16 Then projectstr += TextBox8.Text
            If i = 17 Then projectstr &= CheckBox6.Checked
            If i = 18 Then projectstr += TextBox9.Text
            If i = 19 Then projectstr += TextBox10.Text
            If i = 20 Then projectstr += TextBox11.Text
            If i = 21 Then projectstr += TextBox12.Text
            If i = 22 Then projectstr &= CheckBox7.Checked
            If i = 23 Then projectstr += TextBox13.Text
            If i = 24 Then projectstr += TextBox14.Text
            If i = 25 Then projectstr += TextBox15.Text
            If i = 26 Then projectstr += TextBox16.Text
            If i = 27 Then projectstr &= CheckBox8.Checked
            If i = 28 Then projectstr &= CheckBox9.Checked
            If i = 29 Then projectstr &= CheckBox10.Checked
            If i = 30 Then projectstr += TextBox18.Text
            If i = 31 Then projectstr += TextBox17.Text
        Next i
        ' After the loop i is 32, so this writes "[Images]" as a line of its own, with no value
        ' line after it.
        projectstr &= vbCrLf & stanza(i)

        For i = 0 To ListBox1.Items.Count - 1
            projectstr &= vbCrLf & ListBox1.Items(i)
        Next i
        My.Computer.FileSystem.WriteAllText(pfile, projectstr, False)
        Label4.Text = pfile
    End Sub
    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        Dim sfd As New SaveFileDialog
        sfd.Filter = "Fichiers de projet TXT|*.txt"
        ' Suggests the last loaded or saved project path, or the default name "Projet".
        sfd.FileName = Label4.Text
        sfd.InitialDirectory = WorkDir
        If sfd.ShowDialog = DialogResult.OK Then
            Dim sfile As String = sfd.FileName
            SaveProject(sfile)
        End If
    End Sub

    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click
        InitParms(True)
    End Sub

    ''' <summary>
    ''' The form is disabled while SaveImg runs and is always enabled again afterwards, unless
    ''' SaveImg throws an exception.
    ''' </summary>
    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click
        Me.Enabled = False
        SaveImg("", 1, HScrollBar3.Value / 100, True)
        Me.Enabled = True
    End Sub


End Class
