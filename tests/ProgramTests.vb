' Runs the built program as a user does: under mono, on the display that the test command gives, with a HOME of its own.
' All tests share CommonApplicationData's Dorderia folder, so they stay in this one class and run one at a time.
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Four Parent steps up from tests/bin/CONFIGURATION/FRAMEWORK reach the folder that holds
    ''' tests, src and stubs, which Built relies on.
    ''' </summary>
    Private Shared ReadOnly BuildFolder As New DirectoryInfo(AppContext.BaseDirectory) ' tests/bin/CONFIGURATION/FRAMEWORK
    Private Shared ReadOnly Dorderia As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dorderia")
    Private Shared ReadOnly Apm As String = Path.Combine(Dorderia, "APM")
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own empty HOME, and Dispose
    ''' removes it afterwards.
    ''' </summary>
    Private ReadOnly Home As String = Directory.CreateTempSubdirectory().FullName

    Public Sub New()
        ' Deleting Dorderia first means no test sees a download or Updates folder left by an
        ' earlier test.
        If Directory.Exists(Dorderia) Then Directory.Delete(Dorderia, True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Home, True)
    End Sub

    Private Shared Function Built(project As String, file As String) As String
        ' With CONFIGURATION Debug, Built("src", "ApmConfigurator.exe") gives
        ' ROOT/src/bin/Debug/net48/ApmConfigurator.exe, and an empty file name gives the build
        ' folder itself.
        Return Path.Combine(BuildFolder.Parent.Parent.Parent.Parent.FullName, project, "bin", BuildFolder.Parent.Name, "net48", file)
    End Function

    ' A loopback port that nothing listens on once this returns.
    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick an unused port, which stays free for a site to take or, with
        ' nothing started, for a proxy that cannot be reached.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ' Starts mono with the update site's requests sent to a proxy at the given loopback port.
    Private Function Mono(proxyPort As Integer, ParamArray args() As String) As Process
        Dim info As New ProcessStartInfo("mono", args) With {.RedirectStandardOutput = True}
        info.Environment("HOME") = Home
        info.Environment("MONO_IOMAP") = "all"
        ' Processes that need no proxy pass 0.
        info.Environment("http_proxy") = "http://127.0.0.1:" & proxyPort
        Return Process.Start(info)
    End Function

    Private Function StartSite(folder As String, port As Integer) As Process
        StartSite = Mono(0, Built("stubs/UpdateSite", "UpdateSite.exe"), port.ToString(), folder)
        ' The stub prints its line only after listener.Start, so reading it keeps the program from
        ' connecting too early.
        StartSite.StandardOutput.ReadLine() ' it listens once it has said so
    End Function

    ' Runs the program until it and what it starts have ended, and returns what they wrote.
    Private Function RunProgram(proxyPort As Integer) As String
        Using program = Mono(proxyPort, Built("src", "ApmConfigurator.exe"))
            ' Reading to the end finishes only once every process holding the output pipe has
            ' closed it, including a DeviceSelector the program starts.
            Dim output = program.StandardOutput.ReadToEndAsync()
            Dim ended = output.Wait(60000)
            ' Kill(True) ends the whole process tree.
            If Not ended Then program.Kill(True)
            Assert.True(ended, "the program did not end")
            Return output.Result
        End Using
    End Function

    Private Function DownloadAndRun() As String
        Dim port = FreePort()
        ' The site serves the stub's build folder, so a request ending in DeviceSelector.exe gets
        ' the stub's executable.
        Using site = StartSite(Built("stubs/DeviceSelector", ""), port)
            DownloadAndRun = RunProgram(port)
            ' The site loops forever and must be killed.
            site.Kill()
        End Using
    End Function

    Private Sub AssertMessageBox(proxyPort As Integer, title As String)
        Using program = Mono(proxyPort, Built("src", "ApmConfigurator.exe")),
              search = Process.Start("timeout", {"60", "xdotool", "search", "--sync", "--name", title})
            search.WaitForExit()
            ' The program waits on its message box, so it is killed once the search is over.
            program.Kill(True)
            Assert.True(search.ExitCode = 0, "no message box titled " & title)
        End Using
    End Sub

    <Fact>
    Public Sub StartMakesTheUpdatesFolderAndReportsAnUnreachableSite()
        AssertMessageBox(FreePort(), "APM Configurator Error")
        Assert.True(Directory.Exists(Path.Combine(Apm, "Updates")))
    End Sub

    <Fact>
    Public Sub DownloadsDeviceSelectorAndStartsIt()
        Assert.Contains("DeviceSelector stand-in running in " & Apm, DownloadAndRun())
        ' Windows executables begin with the bytes MZ.
        Assert.Equal("MZ", Text.Encoding.ASCII.GetString(File.ReadAllBytes(Path.Combine(Apm, "DeviceSelector.exe")), 0, 2))
    End Sub

    <Fact>
    Public Sub StartsTheDownloadedDeviceSelectorWithoutAskingTheSite()
        DownloadAndRun()
        ' This proxy port is unreachable, so the program passes only by starting the file it
        ' already downloaded.
        Assert.Contains("DeviceSelector stand-in", RunProgram(FreePort()))
    End Sub

    <Fact>
    Public Sub RejectsADownloadThatIsNoProgram()
        Dim folder = Path.Combine(Home, "site")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "DeviceSelector.exe"), "not a program")
        Dim port = FreePort()
        Using site = StartSite(folder, port)
            AssertMessageBox(port, "APM Download Error")
            site.Kill()
        End Using
        Assert.False(File.Exists(Path.Combine(Apm, "DeviceSelector.exe")))
    End Sub

    <Theory>
    <InlineData("", False)>
    <InlineData("settings.cfg", True)>
    Public Sub UninstallDeletesTheDownloadedFilesAndTheirFolders(otherFile As String, apmStays As Boolean)
        Directory.CreateDirectory(Path.Combine(Apm, "Updates"))
        ' The empty name is skipped, so only the settings.cfg case leaves an extra file in APM.
        For Each name In {"Updates/a.enc", "Updates/b.txt", "Updates/c.dat", "DeviceSelector.exe", "notes.txt", otherFile}
            If name <> "" Then File.WriteAllText(Path.Combine(Apm, name), "")
        Next
        Using installUtil = Mono(0, "/usr/lib/mono/4.5/installutil.exe", "/u", Built("src", "ApmConfigurator.exe"))
            ' The output is read before waiting, so a full pipe cannot keep installutil from
            ' ending.
            installUtil.StandardOutput.ReadToEnd()
            installUtil.WaitForExit()
        End Using
        Assert.False(Directory.Exists(Path.Combine(Apm, "Updates")))
        Assert.Equal(apmStays, Directory.Exists(Apm))
    End Sub
End Class
