Imports AioAppUpdater

' Job: check on start, the window's load against the update server's list; and a download whose MD5 is wrong
Public Class CheckOnStartTests
    ''' <summary>
    ''' With no required_files.json in the served folder, the server builds the list at request time
    ''' from the folder's files sorted by path. Nothing is installed in the new test folder, so both
    ''' files are missing, named in that order.
    ''' </summary>
    <Fact>
    Public Sub ListsFilesNotYetInstalled()
        ' The TestFolder comes first so that "served" is created inside it. The answerer exists
        ' before Show so its timer catches the load's boxes. Disposal runs in reverse, so the
        ' server is killed and its setting cleared before the folder is deleted.
        Using folder As New TestFolder(), server As New UpdateServerProcess(), answerer As New MessageBoxAnswerer(), form As New Form_UpdateCheck()
            File.WriteAllText(Path.Combine(server.Folder, "one.txt"), "1")
            File.WriteAllText(Path.Combine(server.Folder, "two.txt"), "22")

            form.Show()

            ' An enabled Download button is the sign that the load's check has finished. PumpUntil
            ' gives up after 20 seconds and returns False.
            Assert.True(PumpUntil(Function() CType(GetMember(form, "btnDownload"), Button).Enabled))
            Assert.Equal("Click Download Button To Download: one.txt, two.txt", CType(GetMember(form, "Label_Update"), Label).Text)
            ' Each Shown entry is the caption, ": ", then the text. Exactly one box appears,
            ' captioned Download Needed.
            Assert.StartsWith("Download Needed:", Assert.Single(answerer.Shown))
        End Using
    End Sub

    <Theory>
    <InlineData("not json", "JSON Parsing Error: JSON parsing error: ")>
    <InlineData("{""files"":[]}", "JSON Download Error: Unexpected error: No files specified in the JSON.")>
    Public Sub ABadListEndsInTheErrorMessage(list As String, firstBox As String)
        Using folder As New TestFolder(), server As New UpdateServerProcess(), answerer As New MessageBoxAnswerer(), form As New Form_UpdateCheck()
            ' A real required_files.json in the folder wins over the generated list, because the
            ' server checks File.Exists first.
            File.WriteAllText(Path.Combine(server.Folder, "required_files.json"), list)
            File.WriteAllText(Path.Combine(server.Folder, "one.txt"), "1")

            form.Show()

            ' Both boxes are answered with OK, since the answerer was given no answers: first the
            ' specific error, then the general one.
            Assert.True(PumpUntil(Function() answerer.Shown.Count = 2))
            Assert.StartsWith(firstBox, answerer.Shown(0))
            Assert.Equal("Error: Error occurred: No files specified in the JSON file.", answerer.Shown(1))
            Assert.False(CType(GetMember(form, "btnDownload"), Button).Enabled)
            ' Directory.GetFiles throws if AIOApp is absent, so passing means the form created
            ' that folder and left it empty.
            Assert.Empty(Directory.GetFiles("AIOApp"))
        End Using
    End Sub

    <Fact>
    Public Sub RefusesADownloadWhoseMd5DiffersFromTheList()
        Using folder As New TestFolder(), server As New UpdateServerProcess(), answerer As New MessageBoxAnswerer(), form As New Form_UpdateCheck()
            File.WriteAllText(Path.Combine(server.Folder, "a.txt"), "abc")
            ' The list is written by hand with the server's prefix, so the url reaches the served
            ' a.txt. Its size of 3 matches the 3 bytes of "abc", leaving only the md5 to disagree.
            File.WriteAllText(Path.Combine(server.Folder, "required_files.json"),
                $"{{""files"":[{{""name"":""a.txt"",""url"":""{server.Prefix}a.txt"",""version"":""1.0.0.0"",""size"":3,""md5"":""00000000000000000000000000000000""}}]}}")
            form.Show()
            ' PerformClick does nothing while the button is disabled, so the test waits for the
            ' load to enable it.
            Assert.True(PumpUntil(Function() CType(GetMember(form, "btnDownload"), Button).Enabled))

            CType(GetMember(form, "btnDownload"), Button).PerformClick()

            ' Shown(0) is the load's Download Needed box, and Shown(1) is the download's error.
            Assert.True(PumpUntil(Function() answerer.Shown.Count = 2))
            Assert.Equal("Error During Download: Error occurred: Checksum mismatch for downloaded file: a.txt", answerer.Shown(1))
            Assert.False(File.Exists(Path.Combine("AIOApp", "a.txt")))

            ' Download again: the file is still missing, and refused again
            Assert.True(PumpUntil(Function() CType(GetMember(form, "btnDownload"), Button).Enabled))
            ' The button is enabled again after the failure, and the file is still listed as
            ' missing.
            CType(GetMember(form, "btnDownload"), Button).PerformClick()
            Assert.True(PumpUntil(Function() answerer.Shown.Count = 3))
            ' The second refusal repeats the first word for word.
            Assert.Equal(answerer.Shown(1), answerer.Shown(2))
        End Using
    End Sub

    ' The older form, which nothing starts: an installed file of another size than the list's is offered,
    ' not taken as up to date (were it so taken, the form would end the test run with Environment.Exit)
    <Fact>
    Public Sub OlderFormOffersAFileThatDiffersFromTheList()
        Using folder As New TestFolder(), server As New UpdateServerProcess(), answerer As New MessageBoxAnswerer(), form As New AIO_App_Updater.Form_UpdateCheck()
            ' The served one.txt is 2 bytes and the installed one is 1 byte, so the sizes differ.
            File.WriteAllText(Path.Combine(server.Folder, "one.txt"), "22")
            Directory.CreateDirectory("AIOApp")
            File.WriteAllText(Path.Combine("AIOApp", "one.txt"), "1")

            form.Show()

            ' This path signals through the label rather than the button, and shows no box.
            Assert.True(PumpUntil(Function() CType(GetMember(form, "Label_Update"), Label).Text.StartsWith("Update Available")))
            Assert.Empty(answerer.Shown)
        End Using
    End Sub
End Class
