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
