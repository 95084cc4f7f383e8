' Jobs: download and install, then a second start that finds everything present; a failed download's
' Retry and Cancel. The updater runs as a child process (its paths end in Environment.Exit) on the
' tests' display; xdotool answers its dialogs.
Public Class InstallTests
    ''' <summary>
    ''' Runs AioAppUpdater.exe under mono as a child process. Its standard output is read from the
    ''' start, so the child never stalls on a full pipe.
    ''' </summary>
    Private Class Updater
        Implements IDisposable
        Private ReadOnly Child As Process
        Private ReadOnly Output As Task(Of String)

        ' In the current folder, which is its HOME too
        Public Sub New()
            ' EnvironmentVariables starts from this process's environment. The child therefore
            ' inherits AIOAPP_FILE_LIST_URL, so the server must be created before the Updater.
            Dim start As New ProcessStartInfo("mono", $"""{Built("AioAppUpdater.exe")}""") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Environment.CurrentDirectory}
            ' With HOME set to the test folder and Desktop created there, the shortcut lands in
            ' Desktop/AIOApp.lnk.
            start.EnvironmentVariables("HOME") = Environment.CurrentDirectory
            Directory.CreateDirectory("Desktop")
            Child = Process.Start(start)
            Output = Child.StandardOutput.ReadToEndAsync()
        End Sub

        ' Presses the key on the window of that title until it is gone
        Public Sub Answer(title As String, Optional key As String = "Return")
            ' The title is anchored with ^ and $, so only a window with exactly that title counts.
            ' The assert message names the title that never appeared.
            Assert.True(PumpUntil(Function() Shown(title), 30), title)
            ' The key is pressed again and again until the window is gone, because one press can
            ' arrive before the window takes input.
            Repeat($"search --name ""^{title}$"" key --window %1 {key}", Function() Not Shown(title))
        End Sub

        Public Sub ClickDownload(untilShown As String)
            ' Clicks at a fixed point of the main window until a window titled untilShown appears.
            Repeat("search --name ""^Update AIO App: Check And Download$"" mousemove --window %1 182 245 click 1", Function() Shown(untilShown))
        End Sub

        Public Function Finish() As (ExitCode As Integer, Output As String)
            ' The child gets 60 seconds to exit after the last dialog. Its whole output is
            ' returned with the exit code.
            Assert.True(Child.WaitForExit(60000))
            Return (Child.ExitCode, Output.Result)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Kills a child that is still running, so a failed assert leaves no updater behind.
            If Not Child.HasExited Then Child.Kill()
            Child.Dispose()
        End Sub
    End Class

    Private Shared Function Shown(title As String) As Boolean
        ' xdotool search exits with 0 only when some window matches.
        Return Xdotool($"search --name ""^{title}$""") = 0
    End Function

    ' Runs xdotool with action until done()
    Private Shared Sub Repeat(action As String, done As Func(Of Boolean))
        Assert.True(PumpUntil(Function()
                                  Xdotool(action)
                                  ' The 300 ms pause gives the window time to react before done()
                                  ' is checked.
                                  Threading.Thread.Sleep(300)
                                  Return done()
                              End Function, 30), "xdotool " & action)
    End Sub

    Private Shared Function Xdotool(args As String) As Integer
        Using tool As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            ' Standard error is read to the end before WaitForExit, so a full pipe cannot block
            ' the tool.
            tool.StandardError.ReadToEnd()
            tool.WaitForExit()
            Return tool.ExitCode
        End Using
    End Function

    Private Shared Function Started(folder As TestFolder) As String
        ' The updater starts AIOApp with the test folder, not AIOApp, as its current folder. The
        ' built AIOApp reports version 2.1.0.0.
        Return $"AIOApp 2.1.0.0 started in {folder.FullName}"
    End Function

    <Fact>
    Public Sub InstallsEveryListedFileThenFindsThemPresent()
        ' Serves the two built files with no required_files.json, so the server generates the
        ' list.
        Using folder As New TestFolder(), server As New UpdateServerProcess()
            For Each name In {"AIOApp.exe", "AIOApp.exe.config"}
                File.Copy(Built(name), Path.Combine(server.Folder, name))
            Next

            Dim first As (ExitCode As Integer, Output As String)
            Using updater As New Updater()
                ' The expected order of dialogs is Download Needed, then a click, then
                ' Successfully Downloaded. After that the updater starts AIOApp and exits.
                updater.Answer("Download Needed:")
                updater.ClickDownload("Successfully Downloaded:")
                updater.Answer("Successfully Downloaded:")
                first = updater.Finish()
            End Using

            Assert.Equal(0, first.ExitCode)
            Assert.Contains(Started(folder), first.Output)
            ' Each served file must be installed byte for byte under AIOApp.
            For Each served In Directory.GetFiles(server.Folder)
                Assert.Equal(File.ReadAllBytes(served), File.ReadAllBytes(Path.Combine("AIOApp", Path.GetFileName(served))))
            Next
            Assert.Contains("TargetPath=" & Path.Combine("AIOApp", "AIOApp.exe"), File.ReadAllLines(Path.Combine("Desktop", "AIOApp.lnk")))
            ' The second run must leave this write time unchanged, which shows that nothing was
            ' downloaded again.
            Dim installedAt As Date = File.GetLastWriteTimeUtc(Path.Combine("AIOApp", "AIOApp.exe"))

            Using updater As New Updater()
                ' Now every file matches the list, so the only dialog is Everything is Fine.
                updater.Answer("Everything is Fine:")
                Dim second = updater.Finish()
                Assert.Equal(0, second.ExitCode)
                Assert.Contains(Started(folder), second.Output)
            End Using
            Assert.Equal(installedAt, File.GetLastWriteTimeUtc(Path.Combine("AIOApp", "AIOApp.exe")))
        End Using
    End Sub

    ' The server's own list for AIOApp.exe, kept as its required_files.json; the file itself is taken
    ' away, so that the server answers it with 404 until the test puts it back
    Private Shared Function ServeMissingAIOApp(server As UpdateServerProcess) As Byte()
        ' The list is fetched while the file exists and is saved as required_files.json. It is
        ' still served after the file is deleted, because an existing file wins over the generated
        ' list.
        Dim served As String = Path.Combine(server.Folder, "AIOApp.exe")
        File.Copy(Built("AIOApp.exe"), served)
        Using client As New Net.WebClient()
            File.WriteAllText(Path.Combine(server.Folder, "required_files.json"), client.DownloadString(server.Prefix & "required_files.json"))
        End Using
        Dim bytes As Byte() = File.ReadAllBytes(served)
        File.Delete(served)
        Return bytes
    End Function

    <Fact>
    Public Sub AFailedDownloadIsRetriedOnceTheFileIsThere()
        ' Disposal runs in reverse, so the updater is killed before the server.
        Using folder As New TestFolder(), server As New UpdateServerProcess(), updater As New Updater()
            Dim bytes As Byte() = ServeMissingAIOApp(server)
            updater.Answer("Download Needed:")
            updater.ClickDownload("Download Error")
            ' The file is put back before the Download Error box is answered. Return then retries,
            ' as the following Successfully Downloaded box shows.
            File.WriteAllBytes(Path.Combine(server.Folder, "AIOApp.exe"), bytes)
            updater.Answer("Download Error")
            updater.Answer("Successfully Downloaded:")

            Dim result = updater.Finish()

            Assert.Equal(0, result.ExitCode)
            Assert.Contains(Started(folder), result.Output)
            Assert.Equal(bytes, File.ReadAllBytes(Path.Combine("AIOApp", "AIOApp.exe")))
        End Using
    End Sub

    <Fact>
    Public Sub CancelOnAFailedDownloadEndsTheUpdater()
        Using folder As New TestFolder(), server As New UpdateServerProcess(), updater As New Updater()
            ServeMissingAIOApp(server)
            updater.Answer("Download Needed:")
            updater.ClickDownload("Download Error")
            ' Escape on the error box cancels. The updater still exits with 0.
            updater.Answer("Download Error", "Escape")

            Dim result = updater.Finish()

            Assert.Equal(0, result.ExitCode)
            Assert.DoesNotContain("AIOApp 2.1.0.0 started", result.Output)
            ' GetFiles needs AIOApp to exist, so this passing means the folder was made and left
            ' empty.
            Assert.Empty(Directory.GetFiles("AIOApp"))
        End Using
    End Sub
End Class
