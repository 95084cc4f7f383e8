Imports System.Net
Imports System.IO
Imports Newtonsoft.Json
Imports System.ComponentModel

Namespace AIO_App_Updater
''' <summary>
''' The form is an updater. Load fetches a JSON list of required files and compares each one with
''' the copy in the installation folder. It then either launches the app and exits, or waits for the
''' Download button, which fetches each flagged file into the temp folder and moves it into place.
''' CheckForMissingFiles fills MissingFilesList, and the download loop reads it, so the check must
''' run after requiredFiles is set and before that loop.
''' </summary>
Public Class Form_UpdateCheck
    Private Property File_Name As String
    ''' <summary>
    ''' The folder is under the 32-bit Program Files folder and is worked out again on each access.
    ''' Every file name from the list is resolved relative to it.
    ''' </summary>
    Private ReadOnly Property AppInstallationFolder As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "AIOApp")
        End Get
    End Property

    ''' <summary>
    ''' Holds the destination of the latest DownloadFile call. Client_DownloadFileCompleted reads it
    ''' to delete a partial file, so it always refers to the most recent transfer only.
    ''' </summary>
    Private whereToSave As String
    ''' <summary>
    ''' Reset when each DownloadFile starts. The progress handler measures the speed label from this
    ''' moment.
    ''' </summary>
    Private downloadStarted As Date
    Private tempPath As String
    Private tempFileName As String
    ''' <summary>
    ''' Taken from the downloaded JSON during Load. CheckForMissingFiles loops over it, so it stays
    ''' Nothing until Load has parsed a non-empty list.
    ''' </summary>
    Private Property requiredFiles As List(Of FileMetadata)
    ''' <summary>
    ''' Cleared and refilled by every CheckForMissingFiles call, so it reflects only the latest
    ''' check.
    ''' </summary>
    Private Property MissingFilesList As New List(Of FileMetadata)

    Public Sub New()
        InitializeComponent()
        ' Lets the WebClient event handlers set label and progress bar properties directly,
        ' without marshalling to the UI thread.
        CheckForIllegalCrossThreadCalls = False
    End Sub

    ''' <summary>
    ''' Kills every process named AIOApp, waits for it to exit, then deletes the installed
    ''' AIOApp.exe. The delete sits inside the loop, so it happens only if at least one such process
    ''' was found. Any exception stops the loop and is only logged.
    ''' </summary>
    Public Sub KillProcess()
        Try
            Dim processes = Process.GetProcessesByName("AIOApp")
            For Each proc In processes
                proc.Kill()
                ' Waiting for exit releases the running executable's file lock, which the delete
                ' below needs.
                proc.WaitForExit()
                If File.Exists(Path.Combine(AppInstallationFolder, "AIOApp.exe")) Then
                    File.Delete(Path.Combine(AppInstallationFolder, "AIOApp.exe"))
                End If
            Next
            Console.WriteLine("Process terminated successfully.")
        Catch ex As Exception
            Console.WriteLine($"Error terminating process: {ex.Message}")
        End Try
    End Sub

    Private Function GetFileVersion(ByVal filePath As String) As Version
        Try
            Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(filePath)
            Return New Version(versionInfo.FileVersion)
        Catch ex As Exception
            Console.WriteLine($"GetFileVersion : error : {ex.Message} : {ex.StackTrace}")
            Return New Version(0, 0, 0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Stops at the first listed name with no file in the installation folder and returns False. An
    ''' empty list returns True. Only existence is checked, not version or size, so Load pairs this
    ''' with MissingFilesList. Any exception also returns False.
    ''' </summary>
    Private Function AreRequiredFilesPresent(ByVal requiredFiles As List(Of FileMetadata)) As Boolean
        Try
            For Each fileItem In requiredFiles
                If Not File.Exists(Path.Combine(AppInstallationFolder, fileItem.name)) Then
                    Console.WriteLine($"AreRequiredFilesPresent : file check : {fileItem.name} missing.")
                    Return False
                End If
            Next
            Console.WriteLine("AreRequiredFilesPresent : status : All required files are present.")
            Return True
        Catch ex As Exception
            Console.WriteLine($"AreRequiredFilesPresent : error : {ex.Message} : {ex.StackTrace}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared by the JSON fetch and the file downloads. Speed is bytes / 1024 / seconds since
    ''' downloadStarted, so 2,048,000 bytes after 4 s shows 500.00 KB/s. VB's "/" divides in
    ''' floating point, so 1,572,864 bytes shows 1.50 MB rather than a truncated 1.
    ''' </summary>
    Private Sub Client_DownloadProgressChanged(sender As Object, e As Net.DownloadProgressChangedEventArgs)
        Try
            Console.WriteLine($"Client_DownloadProgressChanged : progress : {e.ProgressPercentage}% : {e.BytesReceived}/{e.TotalBytesToReceive} bytes")
            ProgressBar1.Value = e.ProgressPercentage
            Label_Speed.Text = $"Speed: {(e.BytesReceived / 1024 / (Date.Now - downloadStarted).TotalSeconds).ToString("F2")} KB/s"
            Label_Downloaded.Text = $"Downloaded: {(e.BytesReceived / 1024 / 1024).ToString("F2")} MB / {(e.TotalBytesToReceive / 1024 / 1024).ToString("F2")} MB"
        Catch ex As Exception
            Console.WriteLine($"Client_DownloadProgressChanged : error : {ex.Message} : {ex.StackTrace}")
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Console.WriteLine("btnCancel_Click : status : User clicked cancel. Exiting application.")
            ' Ends the process at once, without closing forms and regardless of any transfer in
            ' progress.
            Environment.Exit(0)
        Catch ex As Exception
            Console.WriteLine($"btnCancel_Click : error : {ex.Message} : {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Only logs when the executable is absent. Every caller exits right afterwards, so the updater
    ''' never waits on the launched app.
    ''' </summary>
    Public Sub StartApplication()
        Try
            Dim appPath As String = Path.Combine(AppInstallationFolder, "AIOApp.exe")

            If File.Exists(appPath) Then
                Process.Start(appPath)
                Console.WriteLine($"Application started: {appPath}")
            Else
                Console.WriteLine($"Executable not found: {appPath}")
            End If

        Catch ex As Exception
            Console.WriteLine($"An error occurred: {ex.Message}")
        End Try
    End Sub

    Private Async Sub Form_UpdateCheck_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Check if '%PROGRAMFILES%' directory exists
        If Not Directory.Exists(AppInstallationFolder) Then
            Directory.CreateDirectory(AppInstallationFolder)
            Console.WriteLine($"Directory created: {AppInstallationFolder}")
        Else
            Console.WriteLine($"Directory already exists: {AppInstallationFolder}")
        End If

        Console.WriteLine("Form_UpdateCheck_Load : status : Form loaded. Checking for missing files.")
        Try
            ' Download and parse the JSON file
            Dim wrapper = Await DownloadAndParseJsonFromUrl(If(Environment.GetEnvironmentVariable("AIOAPP_FILE_LIST_URL"), "https://updates.example/AIOApp/Dl/required_files.json"))
            ' DownloadAndParseJsonFromUrl returns Nothing after showing its own error box. That
            ' case is caught here, thrown into the Catch, and ends the app after a second message.
            If wrapper Is Nothing OrElse wrapper.files Is Nothing OrElse wrapper.files.Count = 0 Then
                Console.WriteLine("Form_UpdateCheck_Load : requiredFiles : error : No files specified in the JSON file.")
                Throw New InvalidOperationException("No files specified in the JSON file.")
            End If

            requiredFiles = wrapper.files

            ' Check for missing files
            Await CheckForMissingFiles()

            ' Launching requires both that no entry was flagged and that every listed file exists.
            If MissingFilesList.Count = 0 AndAlso AreRequiredFilesPresent(requiredFiles) Then
                Label_Update.Text = "All files are present and Updated. No Need To Download."
                MessageBox.Show("All Files Are Present. Click OK to Run The Application From: " & vbCrLf & Path.Combine(AppInstallationFolder, "AIOApp.exe"), "Success", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                StartApplication()
                Environment.Exit(0)
            Else
                Label_Update.Text = "Update Available or Some files are missing. Click Download Button Now."
                Label_Update.ForeColor = System.Drawing.SystemColors.Highlight
            End If
        Catch ex As Exception
            Console.WriteLine($"Form_UpdateCheck_Load : error : {ex.Message} : {ex.StackTrace}")
            MessageBox.Show($"Error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Application.Exit stops the message loop, and Return leaves the handler without
            ' touching the form further.
            Application.Exit()
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the list as a string and deserializes it into FileListWrapper. Network errors, JSON
    ''' errors and an empty list all show a message box and return Nothing, so callers test for
    ''' Nothing instead of catching.
    ''' </summary>
    Private Async Function DownloadAndParseJsonFromUrl(url As String) As Task(Of FileListWrapper)
        Try
            Dim jsonString As String
            Using client As New WebClient()
                ' Handle download progress and completion events
                AddHandler client.DownloadProgressChanged, AddressOf Client_DownloadProgressChanged
                AddHandler client.DownloadFileCompleted, AddressOf Client_DownloadFileCompleted

                Console.WriteLine($"DownloadAndParseJsonFromUrl : status : Downloading JSON from {url}")

                ' Download the JSON file as a string
                jsonString = Await client.DownloadStringTaskAsync(New Uri($"{url}?{DateTime.Now.Ticks}"))
            End Using

            ' Deserialize the JSON string into FileListWrapper object
            Dim parsedWrapper As FileListWrapper = JsonConvert.DeserializeObject(Of FileListWrapper)(jsonString)

            ' Check if the deserialized object is valid
            If parsedWrapper Is Nothing OrElse parsedWrapper.files Is Nothing OrElse parsedWrapper.files.Count = 0 Then
                Console.WriteLine("DownloadAndParseJsonFromUrl : error : No files specified in the JSON.")
                ' This exception is caught by the general Exception clause below, so it appears to
                ' the user as "Unexpected error" and Nothing is returned.
                Throw New InvalidOperationException("No files specified in the JSON.")
            End If

            Console.WriteLine("DownloadAndParseJsonFromUrl : status : JSON successfully downloaded and parsed.")
            Return parsedWrapper
        Catch ex As WebException
            Console.WriteLine($"DownloadAndParseJsonFromUrl : error : Network error - {ex.Message}")
            MessageBox.Show($"Network error: {ex.Message}", "Download Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch ex As JsonException
            Console.WriteLine($"DownloadAndParseJsonFromUrl : error : JSON parsing error - {ex.Message}")
            MessageBox.Show($"JSON parsing error: {ex.Message}", "Parsing Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch ex As Exception
            Console.WriteLine($"DownloadAndParseJsonFromUrl : error : Unexpected error - {ex.Message}")
            MessageBox.Show($"Unexpected error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The button stays disabled while the download runs and is re-enabled in Finally. After a full
    ''' successful pass the app is launched and the updater exits; if nothing is missing it just
    ''' informs the user.
    ''' </summary>
    Private Async Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Console.WriteLine("btnDownload_Click : status : User clicked download. Starting download process.")
        btnDownload.Enabled = False

        ' KillProcess runs before the re-check, so an AIOApp.exe it deleted is picked up as
        ' missing when it is a listed file.
        KillProcess()
        Try
            Await CheckForMissingFiles()

            If MissingFilesList.Count > 0 Then
                For Each missingFile In MissingFilesList
                    ' Names come from the JSON and may contain subfolders or "..".
                    ' ResolvePathInFolder throws for any path that leaves the folder, which
                    ' abandons the rest of the loop and goes to the Catch.
                    Dim tempFilePath As String = ResolvePathInFolder(Path.GetTempPath(), missingFile.name)
                    Dim appFilePath As String = ResolvePathInFolder(AppInstallationFolder, missingFile.name)

                    ' RetryDownloadFile returns only after a successful download, because
                    ' cancelling ends the process. The Exists test still guards the move.
                    Await RetryDownloadFile(missingFile.url, tempFilePath)
                    If File.Exists(tempFilePath) Then
                        ' File.Move with two arguments throws if the target exists, so the old
                        ' copy is deleted first.
                        If File.Exists(appFilePath) Then
                            File.Delete(appFilePath)
                        End If
                        File.Move(tempFilePath, appFilePath)
                        Console.WriteLine($"File moved from temp to app directory: {appFilePath}")
                    End If
                Next
                MessageBox.Show("All missing files have been downloaded and updated.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                StartApplication()
                Environment.Exit(0)
            Else
                MessageBox.Show("No missing files to download.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Console.WriteLine($"btnDownload_Click : error : {ex.Message} : {ex.StackTrace}")
            MessageBox.Show($"Error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnDownload.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' The base gets exactly one trailing separator, so a sibling folder such as C:\AIOAppX fails
    ''' the prefix test against C:\AIOApp\. With base C:\Temp, the name "lib\a.dll" gives
    ''' C:\Temp\lib\a.dll and is accepted. The name "..\x.dll" gives C:\x.dll and throws, as does a
    ''' rooted name, which Path.Combine returns unchanged. Case is ignored, matching Windows paths.
    ''' </summary>
    Private Shared Function ResolvePathInFolder(baseFolder As String, relativeName As String) As String
        Dim basePath As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(Path.Combine(basePath, relativeName))
        If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException($"File name points outside the target folder: {relativeName}")
        End If
        Return fullPath
    End Function

    Private Async Function CheckForMissingFiles() As Task
        Try
            ' Clear the list of missing files before starting a new check
            MissingFilesList.Clear()

            For Each fileItem In requiredFiles
                Dim filePath As String = Path.Combine(AppInstallationFolder, fileItem.name)

                Dim existingVersion As Version = Nothing
                Dim existingSize As Long = 0

                If File.Exists(filePath) Then
                    ' Get the size of the existing file
                    existingSize = New FileInfo(filePath).Length

                    ' Get the version of the existing file
                    Try
                        existingVersion = GetFileVersion(filePath)
                    Catch ex As Exception
                        Console.WriteLine($"Error getting version: {ex.Message}")
                    End Try

                    Dim expectedVersion As Version
                    ' Version.TryParse needs two to four numeric parts: "1.2" parses, but "1" does
                    ' not. An entry whose version fails to parse is skipped, so its existing file
                    ' is neither flagged nor refreshed.
                    If Not Version.TryParse(fileItem.version, expectedVersion) Then
                        Console.WriteLine($"Invalid version format in JSON: {fileItem.version}")
                        Continue For
                    End If

                    ' Check if version is lower or size is different
                    If existingVersion Is Nothing OrElse existingVersion < expectedVersion OrElse existingSize <> fileItem.size Then
                        Console.WriteLine($"File {fileItem.name} needs update.")
                        MissingFilesList.Add(fileItem)
                    End If
                Else
                    Console.WriteLine($"File {fileItem.name} does not exist.")
                    MissingFilesList.Add(fileItem)
                End If
            Next

            If MissingFilesList.Count > 0 Then
                ' Shows the flagged names, for example "Missing files: a.dll, b.exe".
                Label_Update.Text = "Missing files: " & String.Join(", ", MissingFilesList.Select(Function(f) f.name))
            Else
                Label_Update.Text = "All files are present and up-to-date."
            End If
        Catch ex As Exception
            Console.WriteLine($"Error: {ex.Message}")
            MessageBox.Show($"Error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
            Return
        End Try
    End Function

    ''' <summary>
    ''' Returns True once the transfer completes and False on any exception (network, HTTP status or
    ''' disk). whereToSave and downloadStarted are reset first so the shared handlers refer to this
    ''' transfer.
    ''' </summary>
    Private Async Function DownloadFile(url As String, destination As String) As Task(Of Boolean)
        Try
            whereToSave = destination
            downloadStarted = Date.Now
            Using client As New WebClient()
                AddHandler client.DownloadProgressChanged, AddressOf Client_DownloadProgressChanged
                AddHandler client.DownloadFileCompleted, AddressOf Client_DownloadFileCompleted

                Dim downloadUrl As String = $"{url}?{DateTime.Now.Ticks}"
                Console.WriteLine($"DownloadFile : download started : {url} -> {destination}")
                Await client.DownloadFileTaskAsync(New Uri(downloadUrl), destination)
                Console.WriteLine($"DownloadFile : download completed : {destination}")
            End Using
            Return True
        Catch ex As Exception
            Console.WriteLine($"DownloadFile : error : {ex.Message} : {ex.StackTrace}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loops until a download succeeds, asking Retry or Cancel after each failure. Cancel ends the
    ''' process through Environment.Exit, so the function returns only after success.
    ''' </summary>
    Private Async Function RetryDownloadFile(url As String, destination As String) As Task
        Dim success As Boolean = Await DownloadFile(url, destination)
        While Not success
            Dim result = MessageBox.Show($"Failed to download {Path.GetFileName(destination)}. Retry?", "Download Error", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error)
            If result = DialogResult.Retry Then
                Console.WriteLine("RetryDownloadFile : retry : User chose to retry download.")
                success = Await DownloadFile(url, destination)
            Else
                Console.WriteLine("RetryDownloadFile : cancel : User chose to cancel download. Exiting application.")
                Environment.Exit(0)
            End If
        End While
    End Function

    ''' <summary>
    ''' Runs when a file transfer ends. On cancellation it deletes the partial file, notifies the
    ''' user and exits the app. On error it deletes the partial file and leaves retrying to
    ''' RetryDownloadFile.
    ''' </summary>
    Private Sub Client_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        Try
            If e.Cancelled Then
                Console.WriteLine("Client_DownloadFileCompleted : status : Download cancelled.")
                ' Delete the incomplete file
                If File.Exists(whereToSave) Then
                    File.Delete(whereToSave)
                    Console.WriteLine($"Client_DownloadFileCompleted : cleanup : Incomplete file {whereToSave} deleted.")
                End If
                ' Show a message to the user
                MessageBox.Show("Download cancelled.", "Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Quit the application
                Application.Exit()
            ElseIf e.Error IsNot Nothing Then
                Console.WriteLine($"Client_DownloadFileCompleted : error : {e.Error.Message} : {e.Error.StackTrace}")
                ' Delete the incomplete file
                If File.Exists(whereToSave) Then
                    File.Delete(whereToSave)
                    Console.WriteLine($"Client_DownloadFileCompleted : cleanup : Incomplete file {whereToSave} deleted.")
                End If
            Else
                Console.WriteLine("Client_DownloadFileCompleted : status : Download completed successfully.")
            End If
        Catch ex As Exception
            Console.WriteLine($"Client_DownloadFileCompleted : exception : {ex.Message} : {ex.StackTrace}")
            MessageBox.Show($"An unexpected error occurred: {ex.Message}", "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try
    End Sub
End Class
End Namespace
