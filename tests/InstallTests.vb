' Job: download and install, then a second start that finds everything present. The updater runs as a
' child process (its paths end in Environment.Exit) on the tests' display; xdotool answers its dialogs.
Public Class InstallTests
    ' Each step presses Return on the window of that title until it is gone; "Download!" clicks the
    ' Download button until the window of the next step is there
    Private Shared Function RunUpdater(ParamArray steps() As String) As (ExitCode As Integer, Output As String)
        Dim start As New ProcessStartInfo("mono", $"""{Built("AioAppUpdater.exe")}""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Environment.CurrentDirectory}
        start.EnvironmentVariables("HOME") = Environment.CurrentDirectory
        Using updater As Process = Process.Start(start)
            Dim output = updater.StandardOutput.ReadToEndAsync()
            Try
                For i = 0 To steps.Length - 1
                    Dim title As String = steps(i)
                    If title = "Download!" Then
                        Repeat("search --name ""^Update AIO App: Check And Download$"" mousemove --window %1 182 245 click 1", Function() Shown(steps(i + 1)))
                    Else
                        Assert.True(PumpUntil(Function() Shown(title), 30), title)
                        Repeat($"search --name ""^{title}$"" key --window %1 Return", Function() Not Shown(title))
                    End If
                Next
                Assert.True(updater.WaitForExit(60000))
                Return (updater.ExitCode, output.Result)
            Finally
                If Not updater.HasExited Then updater.Kill()
            End Try
        End Using
    End Function

    Private Shared Function Shown(title As String) As Boolean
        Return Xdotool($"search --name ""^{title}$""") = 0
    End Function

    ' Runs xdotool with action until done()
    Private Shared Sub Repeat(action As String, done As Func(Of Boolean))
        Assert.True(PumpUntil(Function()
                                  Xdotool(action)
                                  Threading.Thread.Sleep(300)
                                  Return done()
                              End Function, 30), "xdotool " & action)
    End Sub

    Private Shared Function Xdotool(args As String) As Integer
        Using tool As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            tool.StandardError.ReadToEnd()
            tool.WaitForExit()
            Return tool.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub InstallsEveryListedFileThenFindsThemPresent()
        Using folder As New TestFolder(), server As New UpdateServerProcess()
            For Each name In {"AIOApp.exe", "AIOApp.exe.config"}
                File.Copy(Built(name), Path.Combine(server.Folder, name))
            Next
            Directory.CreateDirectory("Desktop")
            Dim started As String = $"AIOApp 2.1.0.0 started in {folder.FullName}"

            Dim first = RunUpdater("Download Needed:", "Download!", "Successfully Downloaded:")

            Assert.Equal(0, first.ExitCode)
            Assert.Contains(started, first.Output)
            For Each served In Directory.GetFiles(server.Folder)
                Assert.Equal(File.ReadAllBytes(served), File.ReadAllBytes(Path.Combine("AIOApp", Path.GetFileName(served))))
            Next
            Assert.Contains("TargetPath=" & Path.Combine("AIOApp", "AIOApp.exe"), File.ReadAllLines(Path.Combine("Desktop", "AIOApp.lnk")))
            Dim installedAt As Date = File.GetLastWriteTimeUtc(Path.Combine("AIOApp", "AIOApp.exe"))

            Dim second = RunUpdater("Everything is Fine:")

            Assert.Equal(0, second.ExitCode)
            Assert.Contains(started, second.Output)
            Assert.Equal(installedAt, File.GetLastWriteTimeUtc(Path.Combine("AIOApp", "AIOApp.exe")))
        End Using
    End Sub
End Class
