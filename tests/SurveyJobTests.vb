Imports System.IO

''' <summary>
''' Each job of the main window, run through its buttons and keys on a survey made for it. Image
''' points are centred on a transect's midpoint, as the window centres its view.
''' </summary>
Public Class SurveyJobTests
    ''' <summary>
    ''' Colours are kept as ARGB integers because Color equality also compares the known-colour
    ''' state, so Color.White would not equal a pixel read back by GetPixel even when its channels
    ''' match.
    ''' </summary>
    Shared ReadOnly White As Integer = Color.White.ToArgb()
    Shared ReadOnly Black As Integer = Color.Black.ToArgb()

    <Fact>
    Sub OpenFillsTheListsDrawsTransectOneAndSavesThePreviousSurvey()
        ' Image 1 starts with D1 at 10 and image 2 with nothing; the ratio row sets the zoom shown
        ' in Ra to 7.
        Dim first = Survey.Make(2, {"10,,,"}, "Ratio,7")
        Dim form = Survey.Open(first)
        Assert.Equal({"D1", "T2", "S3", "W4"}, form.TransectCombo.Items.Cast(Of String))
        Assert.Equal(2, form.Filecombo.Items.Count)
        Assert.Equal("D1", form.TransectCombo.Text)
        Assert.Equal("1", form.Filecombo.Text)
        Assert.Equal("7", form.Ra.Text)
        Assert.True(form.Panel1.Visible)
        Assert.EndsWith("im1.png", form.Text)
        ' The view is centred on D1's midpoint (100, 30). Source pixel 90 is white and 110 is
        ' black, and sampling at .5 lands in a pixel's middle, away from the edge at x 100.
        Assert.Equal(White, Survey.PixelAt(form, 100, 30, 90.5, 25.5).ToArgb())
        Assert.Equal(Black, Survey.PixelAt(form, 100, 30, 110.5, 25.5).ToArgb())
        ' After a cancelled open, the survey stays open and zoom redraws over a magenta overpaint.
        Dim cancel = Survey.Answer(Nothing)
        form.OpenCSV.PerformClick()
        cancel()
        Using g = Graphics.FromImage(form.P2.Image)
            g.Clear(Color.Magenta)
        End Using
        form.Button5.PerformClick()
        Assert.Equal(White, Survey.PixelAt(form, 100, 30, 90.5, 25.5).ToArgb())
        ' Clearing image 1's D1 mark is what the next open must save to the first folder.
        form.Button3.PerformClick()

        ' Opening a second survey on the same window saves the first one before loading; row 1,
        ' cell 2 is image 1's D1.
        Survey.Open(Survey.Make(1, {}, "Ratio,40"), form)
        Assert.Equal("", Survey.Saved(first)(1)(2))
        ' The ratio row of 40 lies outside the 1 to 30 zoom range, and the view shows 10 instead.
        Assert.Equal("10", form.Ra.Text)
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub OpenWithoutItsCsvShowsTheMessageHidesThePanelAndSavesNothing()
        Dim folder = Survey.Make(3, Nothing)
        Dim form = Survey.Open(Survey.Make(2, {}))
        Dim done = Survey.Answer(Path.Combine(folder, "survey.cas"))
        form.OpenCSV.PerformClick()
        ' The folder without survey.csv raises exactly one message box.
        Assert.Equal(1, done())
        ' The survey before it is no longer open: its panel is hidden, and X no longer loads an image.
        Assert.False(form.Panel1.Visible)
        ' After the failed open, the window acts as though no survey is open: X does nothing, Save
        ' writes nothing, and Close shows only its message.
        Survey.Press(form, Keys.X)
        form.Button6.PerformClick()
        Survey.Confirm(AddressOf form.Close)
        Assert.False(File.Exists(Path.Combine(folder, "survey.csv")))
    End Sub

    <Fact>
    Sub ClickMarksThePositionOnTheTransect()
        Dim folder = Survey.Make(1, {})
        Dim form = Survey.Open(folder)
        ' D1 starts at x 20, so image x 60 is 40 pixels along it; at resolution 0.5 that is 20.
        ' The 5 pixels off the line do not count.
        Survey.ClickAt(form, 100, 30, 60, 35)
        Assert.Equal("20", form.TDist.Text)
        form.Button6.PerformClick()
        Assert.Equal("20", Survey.Saved(folder)(1)(2))
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub ClickIsProjectedOntoASlantedTransect()
        Dim form = Survey.Open(Survey.Make(1, {}))
        ' Index 2 is S3, whose midpoint (80, 50) becomes the centre.
        form.TransectCombo.SelectedIndex = 2
        ' S3 runs from (40, 20) along (0.8, 0.6); 10 pixels off the line, 50 pixels along it.
        Survey.ClickAt(form, 80, 50, 74, 58)
        ' (74, 58) is (34, 38) from the start. The dot product with (0.8, 0.6) is 50, giving 25 at
        ' resolution 0.5. The component across the line is 10 and is dropped.
        Assert.Equal(25.0, Val(form.TDist.Text), 2)
        ' 10 pixels before the start.
        Survey.ClickAt(form, 80, 50, 32, 14)
        ' (32, 14) is (-8, -6) from the start: -10 pixels along, so -5. Positions before the start
        ' stay negative and are not clamped.
        Assert.Equal(-5.0, Val(form.TDist.Text), 2)
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub ImageButtonsWrapKeysStopAndTheListLoads()
        Dim form = Survey.Open(Survey.Make(3, {}))
        For Each expected In {"2", "3", "1"}
            form.Button31.PerformClick()
            Assert.Equal(expected, form.Filecombo.Text)
        Next
        form.Button4.PerformClick()
        Assert.Equal("3", form.Filecombo.Text)
        ' The keys do not wrap. X at the last image and Z at the first leave the image unchanged.
        Survey.Press(form, Keys.X)
        Assert.Equal("3", form.Filecombo.Text)
        For Each expected In {"2", "1", "1"}
            Survey.Press(form, Keys.Z)
            Assert.Equal(expected, form.Filecombo.Text)
        Next
        form.Filecombo.SelectedIndex = 1
        Assert.EndsWith("im2.png", form.Text)
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub TransectStepsStopAtTheEndsAndTheListCentres()
        Dim form = Survey.Open(Survey.Make(1, {}))
        ' At D1 the previous-transect button does nothing, and at W4 the next button does nothing;
        ' the A and S keys stop at the same ends.
        form.Button8.PerformClick()
        Assert.Equal("D1", form.TransectCombo.Text)
        For Each expected In {"T2", "S3", "W4", "W4"}
            form.Button9.PerformClick()
            Assert.Equal(expected, form.TransectCombo.Text)
        Next
        For Each keyPress In {(Keys.A, "S3"), (Keys.S, "W4"), (Keys.S, "W4")}
            Survey.Press(form, keyPress.Item1)
            Assert.Equal(keyPress.Item2, form.TransectCombo.Text)
        Next
        ' T2 centres on (100, 70), where the yellow half ends and the blue band begins at x 100.
        form.TransectCombo.SelectedIndex = 1
        Assert.Equal(Color.FromArgb(255, 255, 100).ToArgb(), Survey.PixelAt(form, 100, 70, 90.5, 65.5).ToArgb())
        Assert.Equal(Color.FromArgb(50, 50, 200).ToArgb(), Survey.PixelAt(form, 100, 70, 110.5, 65.5).ToArgb())
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub DelAndQClearThePosition()
        ' Image 1 has D1 10 and T2 10, image 2 has D1 12. The clear button and Q each remove only
        ' the current transect's mark.
        Dim folder = Survey.Make(2, {"10,10,,", "12,,,"})
        Dim form = Survey.Open(folder)
        form.Button3.PerformClick()
        Assert.Equal("", form.TDist.Text)
        Survey.Press(form, Keys.X)
        Assert.Equal("12", form.TDist.Text)
        Survey.Press(form, Keys.Q)
        Assert.Equal("", form.TDist.Text)
        form.Button6.PerformClick()
        Dim rows = Survey.Saved(folder)
        Assert.Equal({"", "10", "", ""}, rows(1).Skip(2))
        Assert.Equal({"", "", "", ""}, rows(2).Skip(2))
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub ZoomStaysBetweenOneAndThirtyAndRedraws()
        Dim form = Survey.Open(Survey.Make(1, {}, "Ratio,2"))
        Dim centre = Survey.Screen(form, 100, 30, 100, 30)
        ' Zoom-out from 2 reaches 1 and then stays there.
        For Each expected In {"1", "1"}
            form.Button10.PerformClick()
            Assert.Equal(expected, form.Ra.Text)
        Next
        ' 150 pixels right of the centre lies beyond the image at zoom 1, and on its black part at 30.
        Assert.Equal(White, CType(form.P2.Image, Bitmap).GetPixel(centre.X + 150, centre.Y - 60).ToArgb())
        ' Thirty zoom-in presses from 1 would pass 30, so the stop at 30 is exercised.
        For i = 1 To 30
            form.Button5.PerformClick()
        Next
        Assert.Equal("30", form.Ra.Text)
        Assert.Equal(Black, CType(form.P2.Image, Bitmap).GetPixel(centre.X + 150, centre.Y - 60).ToArgb())
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub InterpolationListRedrawsInEachMode()
        Dim form = Survey.Open(Survey.Make(1, {}))
        Assert.Equal({"NearestNeighbor", "Bilinear", "Bicubic"}, form.Chazhi.Items.Cast(Of String))
        For Each mode In {"Bilinear", "Bicubic", "NearestNeighbor"}
            Using g = Graphics.FromImage(form.P2.Image)
                g.Clear(Color.Magenta)
            End Using
            form.Chazhi.Text = mode
            Assert.Equal(mode, form.Chazhi.Text)
            Assert.Equal(White, Survey.PixelAt(form, 100, 30, 90.5, 25.5).ToArgb())
        Next
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub DetectorCrossIsCyanOnDTransectsAndCoralElsewhere()
        Dim form = Survey.Open(Survey.Make(1, {}))
        ' Returns the ARGB of every pixel on the view row showing image row cy while centred on
        ' (100, cy).
        Dim colours = Function(cy As Integer)
                          Dim row = Survey.Screen(form, 100, cy, 0, cy).Y
                          Return Enumerable.Range(0, form.P2.Image.Width).Select(Function(x) CType(form.P2.Image, Bitmap).GetPixel(x, row).ToArgb()).ToList()
                      End Function
        Assert.Contains(Color.Cyan.ToArgb(), colours(30))
        Assert.DoesNotContain(Color.Coral.ToArgb(), colours(30))
        Survey.Press(form, Keys.S)
        Assert.Contains(Color.Coral.ToArgb(), colours(70))
        Assert.DoesNotContain(Color.Cyan.ToArgb(), colours(70))
        ' Hue 170 of the blue less hue 42.5 of the yellow, on the 0..255 scale.
        Assert.Equal("127.5", form.GRAD.Text)
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub DrawTraWritesTransectsPngIntoTheSurveyFolder()
        Dim folder = Survey.Make(1, {})
        Dim form = Survey.Open(folder)
        ' The button shows one message and writes exactly one file matching the pattern.
        Survey.Confirm(AddressOf form.B剖面线.PerformClick)
        Assert.Equal({"Transects.png"}, Directory.GetFiles(folder, "*Transects.png").Select(Function(f) Path.GetFileName(f)))
        Using drawn As New Bitmap(Path.Combine(folder, "Transects.png"))
            ' Image point (60, 30) lies on D1. At x 60, W4 is at y 40 and S3 at y 35, so (60, 10)
            ' lies on no transect.
            Assert.Equal(Color.Red.ToArgb(), drawn.GetPixel(60, 30).ToArgb())
            Assert.Equal(White, drawn.GetPixel(60, 10).ToArgb())
        End Using
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub AutoRecFillsUnmarkedTransectsFromTheDetector()
        ' Image 1 has S3 at 10, and every other cell is empty.
        Dim folder = Survey.Make(2, {",,10,"})
        Dim form = Survey.Open(folder)
        Survey.Confirm(AddressOf form.AutoRec.PerformClick)
        Dim rows = Survey.Saved(folder)
        For f = 1 To 2
            ' Both edges lie at x 100, 80 pixels from the start: 40 at resolution 0.5.
            Assert.InRange(Val(rows(f)(2)), 38, 42)
            Assert.InRange(Val(rows(f)(3)), 38, 42)
            ' W4 crosses white to black, with no hue to tell.
            Assert.Equal("", rows(f)(5))
        Next
        ' S3's existing mark on image 1 is kept, and image 2's S3 stays empty.
        Assert.Equal("10", rows(1)(4))
        Assert.Equal("", rows(2)(4))
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub AutoCheckClearsPositionsBeyondThreeSigma()
        ' Twelve images hold D1 at 10 except 100 on image 12, T2 at 30 on image 1 only, and S3 at
        ' 5 throughout.
        Dim folder = Survey.Make(12, Enumerable.Range(1, 12).Select(Function(f) If(f = 12, "100", "10") & "," & If(f = 1, "30", "") & ",5,").ToArray())
        Dim form = Survey.Open(folder)
        Survey.Confirm(AddressOf form.Button1.PerformClick)
        form.Button6.PerformClick()
        Dim rows = Survey.Saved(folder)
        ' A single T2 value and the constant S3 values are kept.
        Assert.Equal({"10", "30", "5"}, rows(1).Skip(2).Take(3))
        Assert.Equal({"10", "", "5"}, rows(11).Skip(2).Take(3))
        ' The mean of D1 is 210/12 = 17.5 and its population deviation is about 24.9. The value
        ' 100 lies 82.5 away, beyond 3σ ≈ 74.6. With n values an outlier reaches at most (n-1)/√n
        ' deviations, which is 2.85 for 10 values. That is why twelve images are made.
        Assert.Equal({"", "", "5"}, rows(12).Skip(2).Take(3))
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub SaveWritesTheLayoutThatOpeningReads()
        Dim folder = Survey.Make(2, {"10,2.5,,", ",,7,"}, "Ratio,7")
        Dim csv = Path.Combine(folder, "survey.csv")
        Dim written = File.ReadAllText(csv)
        Dim form = Survey.Open(folder)
        File.Delete(csv)
        form.Button6.PerformClick()
        ' The text must match exactly. This includes 2.5, the empty cells, the ratio row and the
        ' trailing line break.
        Assert.Equal(written, File.ReadAllText(csv))
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub ClosingSavesTheOpenSurvey()
        Dim folder = Survey.Make(1, {"10,,,"})
        Dim form = Survey.Open(folder)
        form.Button3.PerformClick()
        ' The clear is saved by closing alone, without the save button.
        Survey.Confirm(AddressOf form.Close)
        Assert.Equal("", Survey.Saved(folder)(1)(2))
    End Sub
End Class
