Public Class SetupTests
    Inherits Sandbox

    <Fact>
    Public Sub BatchModeStartsTheProgramAndClosesAfterTheFirstLoad()
        Dim start As New ProcessStartInfo("mono", "WindowsApplication1.exe -b") With {.WorkingDirectory = BinFolder, .UseShellExecute = False}
        Using program As Process = Process.Start(start)
            Assert.True(program.WaitForExit(60000), "the program did not close by itself")
            Assert.Equal(0, program.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub StartShowsTheAbsentComObjectInRed()
        WithLoadedForm(Sub(form)
                           Assert.Equal("ChangeMessageClass setup (DEMO)", form.Text)
                           Assert.Equal("Install", form.btnInstall.Text)
                           Assert.Equal("COM+ object ""ChangeMessageClass"" is not installed.", form.Label8.Text)
                           Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", form.ToolStripStatusLabel3.Text)
                           Assert.Equal(Color.Red, form.ToolStripStatusLabel4.BackColor)
                       End Sub)
    End Sub
End Class
