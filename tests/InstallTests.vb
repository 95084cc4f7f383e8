' Job: download and install, then a second start that finds everything present. The updater runs as a
' child process (its paths end in Environment.Exit) on the tests' display; xdotool answers its dialogs.
Public Class InstallTests
    ' Each step waits for the window of that title and presses Return; "Download!" clicks the Download button
    Private Shared Function RunUpdater(ParamArray steps() As String) As (ExitCode As Integer, Output As String)
        Dim start As New ProcessStartInfo("mono", $"""{Built("AioAppUpdater.exe")}""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Environment.CurrentDirectory}
        start.EnvironmentVariables("HOME") = Environment.CurrentDirectory
        Using updater As Process = Process.Start(start)
            Dim output = updater.StandardOutput.ReadToEndAsync()
            For Each title In steps
                If title = "Download!" Then
                    Threading.Thread.Sleep(2000) ' the message box before it closes and the button is enabled
                    Xdotool($"search --name ""Update AIO App: Check And Download"" mousemove --window %1 182 245 click 1")
                Else
                    Xdotool($"search --sync --name ""{title}"" windowfocus --sync %1 key Return")
                End If
            Next
            Assert.True(updater.WaitForExit(60000))
            Return (updater.ExitCode, output.Result)
        End Using
    End Function

    Private Shared Sub Xdotool(args As String)
        Using tool As Process = Process.Start(New ProcessStartInfo("timeout", "30 xdotool " & args) With {.UseShellExecute = False})
            tool.WaitForExit()
            Assert.Equal(0, tool.ExitCode)
        End Using
    End Sub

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
