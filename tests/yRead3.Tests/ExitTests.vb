''' <summary>
''' The program run as a process, as a user starts it: `mono yRead3.exe FILE` on a display of its
''' own, driven with xdotool's mouse clicks, since its exit ends the process.
''' </summary>
Public Class ExitTests
    ''' <summary>
    ''' Runs the built program the way a user starts it, under mono on its own Xvfb display with a
    ''' private XDG data folder. That folder's ini points update checks at the local web server and
    ''' checks on every start. The test clicks through the update window and the menu at fixed pixel
    ''' positions until the program exits, then checks the saved settings, the log and the hand-off
    ''' of the downloaded installer to the desktop opener. The display number is random between 100
    ''' and 998.
    ''' </summary>
    Private Shared ReadOnly Display As String = ":" & New Random().Next(100, 999)

    Private Shared Function Run(ByVal Command As String, ByVal Args As String) As String
        Dim Info As New ProcessStartInfo(Command, Args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Info.EnvironmentVariables("DISPLAY") = Display
        Using P As Process = Process.Start(Info)
            Run = P.StandardOutput.ReadToEnd
            P.WaitForExit()
        End Using
    End Function

    ''' <summary>
    ''' Clicks at X, Y inside the first window whose title matches Title.
    ''' </summary>
    Private Shared Sub ClickIn(ByVal Title As String, ByVal X As Integer, ByVal Y As Integer)
        ' --sync waits until such a window exists, and the first window id printed is used.
        Dim Window As String = Run("xdotool", "search --sync --name """ & Title & """").Split(vbLf(0))(0)
        Run("xdotool", "mousemove --window " & Window & " " & X & " " & Y & " click 1")
    End Sub

    <Fact>
    Public Sub ExitSavesSettingsAndStartsTheDownloadedInstaller()
        Dim Data As String = Path.Combine(Path.GetTempPath, "yRead3Exit" & Guid.NewGuid.ToString("N"))
        Dim DataPath As String = Path.Combine(Data, "yRead3")
        Directory.CreateDirectory(DataPath)
        ' The ini holds "key,value" lines.
        File.WriteAllText(Path.Combine(DataPath, "yRead3.ini"), "UpdateSite," & WebServer() & vbCrLf & "UpdateCheckV2Frequency,1" & vbCrLf)
        Dim Speech As String = NewSpeechFolder()
        Dim Screen As Process = Process.Start(New ProcessStartInfo("Xvfb", Display & " -screen 0 1024x768x24") With {.UseShellExecute = False, .RedirectStandardError = True})
        ' Xvfb creates this socket once the display accepts clients, so the program is not started
        ' earlier.
        Assert.True(WaitFor(Function() File.Exists("/tmp/.X11-unix/X" & Display.Substring(1))))
        Dim Info As New ProcessStartInfo("mono", "yRead3.exe """ & TempFile("short.txt", "A short text to read.") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Info.EnvironmentVariables("XDG_DATA_HOME") = Data
        Info.EnvironmentVariables("DISPLAY") = Display
        Using Program As Process = Process.Start(Info)
            Try
                Program.BeginOutputReadLine()
                ' One WAV file shows the program loaded the file from its command line and began
                ' reading it.
                Assert.True(WaitFor(Function() WavFiles(Speech).Length = 1))
                ' The update check starts 5 s after the start and shows the update window.
                ClickIn("Check for update", 337, 283)
                Assert.True(WaitFor(Function() File.Exists(Path.Combine(DataPath, "yRead3Upd.exe"))))
                ClickIn("Check for update", 430, 283)
                ' The remaining click positions are fixed offsets inside each window, so they hold
                ' only for the window layout on this 1024x768 screen.
                ClickIn("yRead3 - short.txt", 71, 14)
                ClickIn("yRead3 - short.txt", 104, 90)
                Assert.True(Program.WaitForExit(20000), "the program did not exit")
            Finally
                ' Both processes are killed even when an assertion fails, so no program or display
                ' outlives the test.
                If Not Program.HasExited Then Program.Kill()
                Screen.Kill()
            End Try
        End Using
        Dim Settings As String = File.ReadAllText(Path.Combine(DataPath, "yRead3.ini"))
        Assert.Contains("MainLeft,", Settings)
        Assert.Contains("UpdateCheckV2Frequency,1", Settings)
        Assert.Contains("Startup Complete", File.ReadAllText(Path.Combine(DataPath, "log.txt")))
        Assert.True(WaitFor(Function() Opened.Contains(Path.Combine(DataPath, "yRead3Upd.exe"))))
    End Sub
End Class
