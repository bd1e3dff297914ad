''' <summary>
''' Checks how the form reports and changes the COM+ installation of the event sink, reading the
''' catalog XML in the test's folder to see what Install and Uninstall wrote. It also covers the
''' batch start, a missing DLL, the priority box's range and the status bar link. Each test starts
''' with an empty catalog, so the first load shows the object as not installed.
''' </summary>
Public Class SetupTests
    Inherits Sandbox

    <Fact>
    Public Sub BatchModeStartsTheProgramAndClosesAfterTheFirstLoad()
        ' Runs the built program under mono with -b; it must finish its first load and exit by
        ' itself with code 0 within a minute.
        Dim start As New ProcessStartInfo("mono", "WindowsApplication1.exe -b") With {.WorkingDirectory = BinFolder, .UseShellExecute = False}
        Using program As Process = Process.Start(start)
            Assert.True(program.WaitForExit(60000), "the program did not close by itself")
            Assert.Equal(0, program.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub StartShowsTheAbsentComObjectInRed()
        WithLoadedForm(Sub(form)
                           ' With an empty catalog the title says DEMO, the button offers Install,
                           ' and the status bar reports the object missing in red.
                           Assert.Equal("ChangeMessageClass setup (DEMO)", form.Text)
                           Assert.Equal("Install", form.btnInstall.Text)
                           Assert.Equal("COM+ object ""ChangeMessageClass"" is not installed.", form.Label8.Text)
                           Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", form.ToolStripStatusLabel3.Text)
                           Assert.Equal(Color.Red, form.ToolStripStatusLabel4.BackColor)
                       End Sub)
    End Sub

    ''' <summary>
    ''' Applications in the catalog file, or an empty array while nothing has created the file yet.
    ''' </summary>
    Private Function CatalogApplications() As XElement()
        Dim catalog As String = Path.Combine(Folder, "catalog.xml")
        If Not File.Exists(catalog) Then Return {}
        Return XDocument.Load(catalog).Root.Elements("Application").ToArray()
    End Function

    <Fact>
    Public Sub InstallWithThePriorityThenUninstall()
        WithLoadedForm(Sub(form)
                           ' The priority typed before Install is stored as the ConstructorString
                           ' of the component with that ProgID; once installed the box is locked
                           ' and the status reads no rules, and a second click uninstalls the
                           ' application again.
                           form.txtPriority.Text = "50000"
                           form.btnInstall.PerformClick()
                           Dim app As XElement = Assert.Single(CatalogApplications())
                           Assert.Equal("ChangeMessageClass", app.@Name)
                           Assert.Equal("50000", app.<Component>.Single(Function(c) c.@Name = "ChangeMessageClass.ChangeMessageClass.ChangeMessageClassCls").@ConstructorString)
                           Assert.Equal("Uninstall", form.btnInstall.Text)
                           Assert.False(form.txtPriority.Enabled)
                           Assert.Equal("Status: stopped. Reason: no rules.", form.ToolStripStatusLabel3.Text)

                           form.btnInstall.PerformClick()
                           Assert.Empty(CatalogApplications())
                           Assert.Equal("Install", form.btnInstall.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub TheNextStartReadsTheInstalledPriorityBack()
        WithLoadedForm(Sub(form)
                           ' 65535 is shown while nothing is installed; the application is then
                           ' added straight through basComPlus with priority 50000, and the next
                           ' load of the default form must read it back.
                           Assert.Equal("65535", form.txtPriority.Text)
                           WindowsApplication1.basComPlus.AddComPlusApp("ChangeMessageClass", "", "", "50000")
                       End Sub)
        WithLoadedForm(Sub(form)
                           Assert.Equal("Uninstall", form.btnInstall.Text)
                           Assert.Equal("COM+ object ""ChangeMessageClass"" is installed.", form.Label8.Text)
                           Assert.Equal("50000", form.txtPriority.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub AMissingDllDisablesInstallAndSaysSo()
        Dim dll As String = Path.Combine(BinFolder, "ChangeMessageClass.dll")
        ' The DLL sits in the bin folder that all tests share, outside the per-test copy, so
        ' Finally always moves it back.
        File.Move(dll, dll & ".away")
        Try
            WithLoadedForm(Sub(form)
                               Assert.False(form.btnInstall.Enabled)
                               Assert.Contains("ChangeMessageClass.dll not found. COM+ object installation is impossible.", form.txtErr.Text)
                               Assert.True(form.txtErr.Visible)
                           End Sub)
        Finally
            File.Move(dll & ".away", dll)
        End Try
    End Sub

    <Fact>
    Public Sub ThePriorityBoxClampsToItsRange()
        ' OnKeyUp is protected, so reflection raises the key-up handling that clamps the box:
        ' 70000 becomes 65535, and 00000 becomes 0.
        Dim keyUp As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        WithLoadedForm(Sub(form)
                           form.txtPriority.Text = "70000"
                           keyUp.Invoke(form.txtPriority, {New KeyEventArgs(Keys.D0)})
                           Assert.Equal("65535", form.txtPriority.Text)
                           form.txtPriority.Text = "00000"
                           keyUp.Invoke(form.txtPriority, {New KeyEventArgs(Keys.D0)})
                           Assert.Equal("0", form.txtPriority.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub TheStatusBarLinkOpensTheSiteInTheBrowser()
        Dim opened As String = Path.Combine(Folder, "opened.txt")
        Environment.SetEnvironmentVariable("IEXPLORE_ADDRESS_FILE", opened)
        ' The stubs bin folder goes first on PATH, with the Unix colon separator, so the program
        ' the link launches is found there; it is expected to write the address it got into the
        ' file named by IEXPLORE_ADDRESS_FILE, which the test polls for up to ten seconds and
        ' compares with the label's Tag.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(Stubs, "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
        WithLoadedForm(Sub(form)
                           form.ToolStripStatusLabel2.PerformClick()
                           Dim deadline As Date = Now.AddSeconds(10)
                           Do Until File.Exists(opened) OrElse Now > deadline
                               Threading.Thread.Sleep(50)
                           Loop
                           Assert.Equal(form.ToolStripStatusLabel2.Tag.ToString(), File.ReadAllText(opened).Trim())
                       End Sub)
    End Sub
End Class
