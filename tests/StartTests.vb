Public Class StartTests
    <Fact>
    Sub MainWindowShowsOpenFileAndSaveWithTheSurveyPanelHidden()
        Dim form = CASPER.My.MyProject.Forms.交互识别
        form.Show()
        Assert.Equal("CASPRS", form.Text)
        Assert.Equal(16, form.Icon.Width)
        Assert.True(form.OpenCSV.Visible)
        Assert.True(form.Button6.Visible)
        Assert.False(form.Panel1.Visible)
        ' Before a survey is open, a press on the view and the keys do nothing.
        Survey.Send(form.P2, &H201, 1)
        For Each key In {Keys.Q, Keys.Z, Keys.X, Keys.A, Keys.S}
            Survey.Press(form, key)
        Next
        ' Closed with no survey open, it only shows its message.
        Survey.Confirm(AddressOf form.Close)
    End Sub

    <Fact>
    Sub ProgramStartsAndStaysOpen()
        Using program = Process.Start("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CASPER.exe") & """")
            Assert.False(program.WaitForExit(5000))
            program.Kill()
        End Using
    End Sub
End Class
