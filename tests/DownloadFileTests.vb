Imports AioAppUpdater

' DownloadFile's outcome: the reason for a failed download, with no prompt of its own, and the bytes of one that succeeds
Public Class DownloadFileTests
    ''' <summary>
    ''' DownloadFile is private, so it is invoked by reflection with the url, the destination, its
    ''' file name and 0L. The test pumps the message loop instead of blocking on Result, so work the
    ''' task posts to this thread can run.
    ''' </summary>
    Private Shared Function Download(form As Form_UpdateCheck, url As String, destination As String) As (Boolean, String)
        Dim task = CType(CallMember(form, "DownloadFile", url, destination, Path.GetFileName(destination), 0L), Task(Of (Boolean, String)))
        Assert.True(PumpUntil(Function() task.IsCompleted))
        Return task.Result
    End Function

    <Fact>
    Public Sub ReturnsTheReasonOrTheFile()
        Using folder As New TestFolder(), server As New UpdateServerProcess(), answerer As New MessageBoxAnswerer(), form As New Form_UpdateCheck()
            Dim bytes As Byte() = {1, 2, 3, 0, 255}
            File.WriteAllBytes(Path.Combine(server.Folder, "there.bin"), bytes)

            ' A 404 gives False with the reason, and no file is written.
            Assert.Equal((False, "File not found."), Download(form, server.Prefix & "gone.bin", Path.GetFullPath("gone.bin")))
            Assert.False(File.Exists("gone.bin"))
            ' This waits up to 2 seconds for any box, and expects none.
            PumpUntil(Function() answerer.Shown.Any(), 2)
            Assert.Empty(answerer.Shown)

            ' Success gives True with an empty reason. The bytes, including 0 and 255, arrive
            ' unchanged.
            Assert.Equal((True, ""), Download(form, server.Prefix & "there.bin", Path.GetFullPath("there.bin")))
            Assert.Equal(bytes, File.ReadAllBytes("there.bin"))
        End Using
    End Sub
End Class
