''' <summary>
''' Checks the settings panel against the global settings. It covers the defaults on start, a
''' project file given on the command line, the image list buttons, and which buttons copy, keep or
''' reset settings. It also covers refusing a file that is not a project, a save/load round trip and
''' copying the mosaic. PanelState turns the whole panel into one string so that two moments can be
''' compared.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' Every text, box and list of the settings panel, in order, to compare two states of it.
    ''' </summary>
    Function PanelState(c As Control) As String
        ' Walks the control tree depth first in Controls order, so two strings match only when
        ' every value matches in the same order.
        Dim s = ""
        For Each k As Control In c.Controls
            If TypeOf k Is TextBox Or TypeOf k Is ComboBox Then s &= k.Name & "=" & k.Text & ";"
            If TypeOf k Is CheckBox Then s &= k.Name & "=" & CType(k, CheckBox).Checked & ";"
            ' A list is written without its name, only its items. Every item must be a String for
            ' the cast.
            If TypeOf k Is ListBox Then s &= String.Join("|", CType(k, ListBox).Items.Cast(Of String)) & ";"
            s &= PanelState(k)
        Next
        Return s
    End Function

    <Fact>
    Sub StartShowsTheDefaults()
        Dim f = Shown()
        Assert.Equal({"90", "1000", "1", "1", "5", "3"}, {f.TextBox1.Text, f.TextBox2.Text, f.TextBox3.Text, f.TextBox4.Text, f.ComboBox1.Text, f.ComboBox2.Text})
        Assert.Equal({"HA", "SII", "OIII"}, {f.TextBox5.Text, f.TextBox9.Text, f.TextBox13.Text})
        ' Index 1 is the stack mode that Configure sets with stackMode 1.
        Assert.Equal(1, f.ComboBox3.SelectedIndex)
        Assert.Equal(0, f.Panel2.Left)
        Assert.Equal(New Size(400, 300), f.PictureBox1.Size)
    End Sub

    <Fact>
    Sub StartWithAProjectFileFillsThePanel()
        Dim p = TempFile("start.txt")
        ' The file is a "[Projet SaMoSa]" header followed by sections, each a bracketed key and
        ' then its value lines. Lines under [Images] become list items.
        File.WriteAllText(p, "[Projet SaMoSa]" & vbCrLf & "[StarPercent]" & vbCrLf & "75" & vbCrLf & "[Filter2-Str]" & vbCrLf & "Sii-6nm" & vbCrLf & "[Filter2-Use]" & vbCrLf & "True" & vbCrLf & "[Images]" & vbCrLf & "a.fit" & vbCrLf & "b.fit")
        Dim f = Shown(p)
        ' TextBox2 is absent from the file and keeps its default of 1000.
        Assert.Equal({"75", "1000", "Sii-6nm"}, {f.TextBox1.Text, f.TextBox2.Text, f.TextBox9.Text})
        ' "[Filter2-Use]" True checks CheckBox7.
        Assert.True(f.CheckBox7.Checked)
        Assert.Equal({"a.fit", "b.fit"}, f.ListBox1.Items.Cast(Of String))
        Assert.Equal(p, f.Label4.Text)
        ' Only Ok copies the panel into the settings.
        Assert.Equal(90, StarPercent)
    End Sub

    <Fact>
    Sub ImageListRemovesTheSelectedOneOrAll()
        Dim f = Shown()
        f.ListBox1.Items.AddRange({"a.fit", "b.fit", "c.tif"})
        f.ListBox1.SelectedIndex = 1
        ' Button8 removes only the selected item. Button6 clears the list.
        f.Button8.PerformClick()
        Assert.Equal({"a.fit", "c.tif"}, f.ListBox1.Items.Cast(Of String))
        f.Button6.PerformClick()
        Assert.Empty(f.ListBox1.Items)
    End Sub

    <Fact>
    Sub OkKeepsTheSettingsAnnulerLeavesThemNouveauResets()
        Dim f = Shown()
        f.TextBox1.Text = "50"
        ' Button9 leaves StarPercent at 90 and brings Panel1 back to the left edge.
        f.Button9.PerformClick()
        Assert.Equal(90, StarPercent)
        Assert.Equal(0, f.Panel1.Left)
        f.Button2.PerformClick()
        ' Button2 reopens the panel from the settings, which drops the unconfirmed 50.
        Assert.Equal("90", f.TextBox1.Text)
        f.TextBox1.Text = "50"
        f.ComboBox3.SelectedIndex = 0
        f.CheckBox6.Checked = True
        ' Ok copies the panel into StarPercent, StackMode and Filter, and moves Panel2 to -2000.
        f.Button5.PerformClick()
        Assert.Equal({50, 0}, {StarPercent, StackMode})
        Assert.True(Filter(0, 4))
        Assert.Equal(-2000, f.Panel2.Left)
        f.Button2.PerformClick()
        Assert.Equal("50", f.TextBox1.Text)
        ' Button13 resets both the settings and the panel to their defaults.
        f.Button13.PerformClick()
        Assert.Equal({90, 1}, {StarPercent, StackMode})
        Assert.Equal("90", f.TextBox1.Text)
    End Sub

    <Fact>
    Sub OpenRefusesAFileThatIsNoProject()
        Dim f = Shown()
        Dim p = TempFile("other.txt")
        File.WriteAllText(p, "[Images]" & vbCrLf & "a.fit")
        f.ListBox1.Items.Add("kept.fit")
        ' The panel is captured before the load so the test can show that a refused file changes
        ' nothing.
        Dim before = PanelState(f), titles As New List(Of String)
        ' The message box is answered as soon as it shows.
        Using t As New Timer With {.Interval = 50}
            ' Each open form other than the main one is taken as the message box, its title
            ' recorded, and closed.
            AddHandler t.Tick, Sub()
                                   For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If o IsNot f Then titles.Add(o.Text) : o.Close()
                                   Next
                               End Sub
            t.Start()
            ' LoadProject blocks on the message box, and the timer ticks while it waits.
            f.LoadProject(p)
        End Using
        Assert.Equal({"SaMoSa"}, titles)
        Assert.Equal(before, PanelState(f))
        Assert.Equal("Projet", f.Label4.Text)
    End Sub

    <Fact>
    Sub SavedProjectReadsBackToTheSamePanel()
        Dim f = Shown()
        ' Every value is set away from its default, including a list path with a space, so that
        ' each one must survive the round trip.
        f.TextBox1.Text = "75"
        f.ComboBox3.SelectedIndex = 0
        f.ComboBox2.Text = "4"
        f.CheckBox2.Checked = False
        f.CheckBox10.Checked = True
        f.TextBox13.Text = "O3 large"
        f.TextBox15.Text = "80"
        f.CheckBox8.Checked = True
        f.TextBox17.Text = "12.5"
        f.ListBox1.Items.AddRange({"/data/m 31.fit", "/data/m31-2.tif"})
        Dim before = PanelState(f), p = TempFile("saved.txt")
        f.SaveProject(p)
        f.Button13.PerformClick()
        ' This proves the reset really changed the panel, so the reload is what restores it.
        Assert.NotEqual(before, PanelState(f))
        f.LoadProject(p)
        Assert.Equal(before, PanelState(f))
    End Sub

    <Fact>
    Sub CopyPutsTheMosaicOnTheClipboard()
        Dim f = Shown()
        ' Zero-filled 60×40 planes stand in as the result of a run.
        ReDim MergedRed(59, 39), MergedGreen(59, 39), MergedBlue(59, 39)
        f.GroupBox5.Visible = True
        Clipboard.Clear()
        f.Button14.PerformClick()
        Assert.True(Clipboard.ContainsImage())
        ' The form is expected to be enabled again after the copy.
        Assert.True(f.Enabled)
    End Sub

End Class
