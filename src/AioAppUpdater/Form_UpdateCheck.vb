Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports IWshRuntimeLibrary
Imports Newtonsoft.Json

Namespace AioAppUpdater
Public Class Form_UpdateCheck

    ' File destination on computer
    Private ReadOnly Property AppInstallationFolder As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "AIOApp")
        End Get
    End Property


    ' Default executable path in Program Files (x86)
    Private ReadOnly Property AppPathInProgramFiles As String
        Get
            Return Path.Combine(AppInstallationFolder, $"AIOApp.exe")
        End Get
    End Property

    ' All Required File Online List
    Private Property online_requiredFiles_list As List(Of FileMetadata)

    ' Declare Missing Files List Here
    Private Property MissingFilesList As New List(Of FileMetadata)


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Allow cross-thread calls
        CheckForIllegalCrossThreadCalls = False

    End Sub

    ' Kill Applicatioin Process
    Public Sub KillProcess(appname As String)
        Try
            ' Kill all processes of AIOApp
            For Each proc As Process In Process.GetProcessesByName(appname)
                proc.Kill()
                proc.WaitForExit()
            Next
        Catch ex As Exception
            ' Handle exceptions (e.g., access denied)
        End Try
    End Sub


    Private Sub CreateShortcutOnDesktop(appPath As String)
        Try
            Dim shell As New WshShell()
            Dim shortcutPath As String = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.Desktop),
                "AIOApp.lnk"
            )

            ' Delete existing shortcut
            If File.Exists(shortcutPath) Then
                File.Delete(shortcutPath)
            End If

            Dim shortcut As IWshShortcut = CType(shell.CreateShortcut(shortcutPath), IWshShortcut)
            shortcut.TargetPath = appPath
            shortcut.WorkingDirectory = Path.GetDirectoryName(appPath)
            shortcut.Description = $"AIOApp is Created By PRINEZA"
            shortcut.Save()

        Catch ex As Exception
            MessageBox.Show(Me, $"Error occurred while creating the desktop shortcut: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ' Create Missing File List 
    Private Sub Create_Missing_Files_List()
        Dim allFilesInfo As New StringBuilder

        Try
            ' Clear the list before adding items
            MissingFilesList.Clear()

            ' Check for missing files
            For Each file As FileMetadata In online_requiredFiles_list
                Dim appFilePath As String = GetPathInFolder(AppInstallationFolder, file.name)
                Dim tempFilePath As String = GetPathInFolder(Path.GetTempPath(), file.name)
                Dim offline_version As Version = Nothing
                Dim offline_size As Long = 0
                Dim offline_md5 As String = Nothing

                ' Check if file exists in AppInstallationFolder
                If IO.File.Exists(appFilePath) AndAlso Not file.name.Equals("AioAppUpdater.exe", StringComparison.OrdinalIgnoreCase) Then
                    offline_size = New FileInfo(appFilePath).Length
                    Try
                        offline_version = GetFileVersion(appFilePath)
                    Catch ex As Exception
                        ' Handle any exceptions (e.g., file in use, access denied)
                    End Try

                    Try
                        offline_md5 = CalculateFileMD5(appFilePath)
                    Catch ex As Exception
                        ' Handle any exceptions (e.g., file in use, access denied)
                    End Try

                    ' Create Version Object for online Version
                    Dim online_Version_object As Version = Nothing

                    ' Compare Things Here
                    If Version.TryParse(file.version, online_Version_object) AndAlso ((offline_version Is Nothing OrElse offline_version < online_Version_object) OrElse
                 (offline_size <> file.size) OrElse (offline_md5 <> file.md5)) Then

                        ' Build a more detailed information string
                        allFilesInfo.Append(
                        "Files Name: " & file.name & vbCrLf &
                        $"Offline Version: {offline_version} Online Version: {online_Version_object}{vbCrLf}" &
                        $"Offline Size: {offline_size} Online Size: {file.size}{vbCrLf}" &
                        $"Offline MD5: {offline_md5} Online MD5: {file.md5}{vbCrLf}{vbCrLf}"
                    )

                        MissingFilesList.Add(file)
                    End If

                Else ' if file not found in the installation folder
                    If Not file.name.Equals("AioAppUpdater.exe", StringComparison.OrdinalIgnoreCase) Then
                        Dim online_Version_object As Version = Nothing
                        Version.TryParse(file.version, online_Version_object)

                        allFilesInfo.Append(
                    "Files Name: " & file.name & vbCrLf &
                    $"Online Version: {online_Version_object}{vbCrLf}" &
                    $"Online Size: {file.size}{vbCrLf}" &
                    $"Online MD5: {file.md5}{vbCrLf}{vbCrLf}"
                )
                        ' If file doesn't exist, add to MissingFilesList
                        MissingFilesList.Add(file)
                    End If

                End If
            Next

            ' Show MessageBox for Download Update 
            If Me.MissingFilesList.Count > 0 Then

                ' Enable Download Button
                btnDownload.Enabled = True

                ' Change The Title  Label
                Label_Update.Text = "Click Download Button To Download: " &
                                        String.Join(", ", MissingFilesList.Select(Function(f) f.name))

                ' Create a custom message with emojis and formatting
                MessageBox.Show(Me, "Need to Update or Download The Following Files: " & vbCrLf & vbCrLf &
                             String.Join(vbCrLf, MissingFilesList.Select(Function(f) "❌ " & f.name)) & vbCrLf & vbCrLf &
                             "Click The Download Button To Download Updater File.",
                             $"Download Needed:", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Else
                Label_Update.Text = "All files are present and up-to-date."
            End If

            ' Write the information of all files to the console
            Console.WriteLine(allFilesInfo.ToString())

        Catch ex As Exception
            MessageBox.Show(Me, $"Error occurred: {ex.Message}", "Missing File Creation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try
    End Sub

    Private Function GetPathInFolder(baseFolder As String, fileName As String) As String
        Dim fullBase As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(Path.Combine(fullBase, fileName))
        If Not fullPath.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException($"Invalid file name: {fileName}")
        End If
        Return fullPath
    End Function

    Private Function GetFileVersion(filePath As String) As Version
        Try
            Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(filePath)
            Return New Version(versionInfo.FileVersion)
        Catch ex As Exception
            ' Handle any exceptions (e.g., file in use, access denied)
            Return New Version(0, 0, 0, 0)
        End Try
    End Function

    Private Function AreRequiredFilesPresent(requiredFiles As List(Of FileMetadata)) As Boolean
        Try
            For Each file As FileMetadata In MissingFilesList

                Dim filePath As String = GetPathInFolder(AppInstallationFolder, file.name)

                ' Check if file exists
                If Not IO.File.Exists(filePath) Then
                    Return False
                End If

                ' Check file size
                Dim fileInfo As New IO.FileInfo(filePath)
                If fileInfo.Length <> file.size Then
                    Return False
                End If

                ' Check file version
                Dim version As Version
                Try
                    version = GetFileVersion(filePath)
                Catch ex As Exception
                    Return False
                End Try

                Dim expectedVersion As Version = Nothing
                If Not Version.TryParse(file.version, expectedVersion) Then
                    Return False
                End If

                If version < expectedVersion Then
                    Return False
                End If

                ' Check file MD5
                Dim md5 As String
                Try
                    md5 = CalculateFileMD5(filePath)
                Catch ex As Exception
                    Return False
                End Try

                If md5 <> file.md5 Then
                    Return False
                End If

            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function CalculateFileMD5(filePath As String) As String
        Try
            Using md5 As MD5 = MD5.Create()
                Using stream As FileStream = IO.File.OpenRead(filePath)
                    Dim hash() As Byte = md5.ComputeHash(stream)
                    Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
                End Using
            End Using
        Catch ex As Exception
            ' Handle any exceptions (e.g., file in use, access denied)
            Throw
        End Try
    End Function


    Private Sub Client_DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        Try


            ' Update progress on the UI thread
            ProgressBar1.Value = e.ProgressPercentage

            ' Calculate download speed
            ' Update Download Speed And How Many Download Completed
            Label_Speed.Text = $"Speed: {(e.BytesReceived / 1024 / (Date.Now - downloadStarted).TotalSeconds).ToString("F2")} KB/s"
            Label_Downloaded.Text = $"Downloaded: {(e.BytesReceived / 1024 / 1024).ToString("F2")} MB / {(e.TotalBytesToReceive / 1024 / 1024).ToString("F2")} MB"

        Catch ex As Exception
            ' Handle any exceptions (e.g., UI thread access issues)
        End Try
    End Sub

    Private Sub Client_DownloadFileCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        Task.Run(Sub()
                     Try
                         If e.Cancelled Then
                             ' Handle cancellation
                             If System.IO.File.Exists(whereToSave) Then
                                 System.IO.File.Delete(whereToSave)
                             End If
                             MessageBox.Show(Me, "Download cancelled.", "Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Information)
                             Application.Exit()
                         ElseIf e.Error IsNot Nothing Then
                             If IO.File.Exists(Me.whereToSave) Then IO.File.Delete(Me.whereToSave)
                         End If
                     Catch ex As Exception
                         MessageBox.Show(Me, $"An unexpected error occurred: {ex.Message}", "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
                         Application.Exit()
                     End Try
                 End Sub).Wait()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Environment.Exit(0)
        Catch ex As Exception
            ' Handle any errors in app termination
        End Try
    End Sub

    Public Sub StartApplication(exePath As String)
        Try
            If File.Exists(exePath) Then
                Process.Start(exePath)
            Else
                MessageBox.Show(Me, $"Executable not found: {exePath}", "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If
        Catch ex As Exception
            MessageBox.Show(Me, $"An error occurred: {ex.Message}", "Start Application Error:", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' File Download Update Temp. Folder
    Dim tempPath As String
    ' File Downloaded Temp. Folder Save with Name
    Dim tempFileName As String
    ' File Destination To Save 
    Dim whereToSave As String
    ' When the download of the current file started
    Dim downloadStarted As Date


    ' The DownloadFile function returns a Tuple (ValueTuple) containing two values:
    ' Boolean: This indicates whether the download was successful. True means success, and False means failure.
    ' String: This provides an error message if the download failed. If the download was successful, this string will be empty.
    Private Async Function DownloadFile(url As String, destination As String, fileName As String, fileSize As Long) As Task(Of (Boolean, String))
        Try
            whereToSave = destination
            downloadStarted = Date.Now
            ' Use Label_Size To inform  user How many MB is going to be downloaded
            Label_Size.Text = $"Downloading: {fileName} ({fileSize / 1024 / 1024:F2} MB)"

            Using client As New WebClient()

                ' Use DownloadProgressChanged event to update progress bar during download
                AddHandler client.DownloadProgressChanged, AddressOf Client_DownloadProgressChanged

                ' Use DownloadFileCompleted event to handle completion and exceptions
                AddHandler client.DownloadFileCompleted, AddressOf Client_DownloadFileCompleted

                ' Force check for the latest version by adding a unique query string
                Dim uriString As String = $"{url}?{DateTime.Now.Ticks}"
                ' This code is asynchronously downloading a file from a URL to a specified destination on the user's computer.
                Await client.DownloadFileTaskAsync(New Uri(uriString), destination)

            End Using
            Return (True, String.Empty)

        Catch ex As WebException When ex.Status = WebExceptionStatus.ProtocolError
            Dim response = DirectCast(ex.Response, HttpWebResponse)
            Select Case response.StatusCode
                Case HttpStatusCode.NotFound
                    Return (False, "File not found.")
                Case HttpStatusCode.InternalServerError
                    Return (False, "Server error.")
                Case Else
                    Return (False, $"HTTP Error: {response.StatusCode}")
            End Select

        Catch ex As WebException When ex.Status = WebExceptionStatus.Timeout
            Return (False, "The request timed out.")

        Catch ex As WebException When ex.Status = WebExceptionStatus.ConnectFailure
            Return (False, "Network error. Please check your connection.")

        Catch ex As Exception
            Return (False, $"An error occurred: {ex.Message}")

        End Try

    End Function

    Private Async Function RetryDownloadFile(url As String, destination As String, fileName As String, fileSize As Long) As Task
        Dim result As (Boolean, String) = Await DownloadFile(url, destination, fileName, fileSize)
        While result.Item1 = False
            Dim userChoice As DialogResult = MessageBox.Show($"Failed to download {fileName}.{vbCrLf}Error: {result.Item2}{vbCrLf}Do you want to Retry?",
                                                         "Download Error",
                                                         MessageBoxButtons.RetryCancel,
                                                         MessageBoxIcon.Error)
            If userChoice = DialogResult.Retry Then
                ' Retry downloading the file
                result = Await DownloadFile(url, destination, fileName, fileSize)
            Else
                ' Close application if the user chooses to cancel
                Environment.Exit(0)
            End If
        End While
    End Function

    ' Parse The JSON file For Checking Necessary Files Version From File Info.
    ' Form Load Download File Info And Parse It
    Private Async Sub Form_UpdateCheck_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnDownload.Enabled = False
        Label2.Text = $"Location: {AppInstallationFolder}"

        ' Create directory if it doesn't exist
        If Not Directory.Exists(AppInstallationFolder) Then
            Directory.CreateDirectory(AppInstallationFolder)
        End If

        Try
            ' Updated GitHub URL for required_files.json
            Dim fileListUrl As String = If(Environment.GetEnvironmentVariable("AIOAPP_FILE_LIST_URL"), "https://raw.githubusercontent.com/DorbeLor/AIOApp/Dl/required_files.json")
            Dim fileListWrapper As FileListWrapper = Await DownloadAndParseJsonFromUrl(fileListUrl)

            If fileListWrapper Is Nothing OrElse fileListWrapper.files Is Nothing OrElse fileListWrapper.files.Count = 0 Then
                Throw New InvalidOperationException("No files specified in the JSON file.")
            End If

            ' Post info to online_requiredFiles_list
            online_requiredFiles_list = fileListWrapper.files

            ' Call create missing files function
            Create_Missing_Files_List()

            If MissingFilesList.Count <= 0 Then
                Label_Update.Text = $"All files are present and Updated. No Need To Download."
                MessageBox.Show(Me, $"All Files Are Present. Click OK to Run The Application From: {vbCrLf}{AppPathInProgramFiles}", "Everything is Fine:", MessageBoxButtons.OK, MessageBoxIcon.Information)
                StartApplication(AppPathInProgramFiles)
                Environment.Exit(0)
            Else
                Label_Update.Text = "Click Download Button To Download: " & String.Join(", ", MissingFilesList.Select(Function(f) f.name))
                btnDownload.Enabled = True
            End If

        Catch ex As Exception
            MessageBox.Show(Me, $"Error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try
    End Sub

    Private Async Function DownloadAndParseJsonFromUrl(url As String) As Task(Of FileListWrapper)
        Try
            Dim jsonData As String
            Using client As New WebClient()
                ' Add event handlers for progress tracking
                AddHandler client.DownloadProgressChanged, AddressOf Client_DownloadProgressChanged
                AddHandler client.DownloadFileCompleted, AddressOf Client_DownloadFileCompleted

                ' Force check for the latest version by adding a unique query string
                Dim uriString As String = $"{url}?{DateTime.Now.Ticks}"

                ' Download the JSON string asynchronously
                jsonData = Await client.DownloadStringTaskAsync(New Uri(uriString))
            End Using

            ' Deserialize and return the parsed JSON
            Dim fileListWrapper As FileListWrapper = JsonConvert.DeserializeObject(Of FileListWrapper)(jsonData)
            If fileListWrapper Is Nothing OrElse fileListWrapper.files Is Nothing OrElse fileListWrapper.files.Count = 0 Then
                Throw New InvalidOperationException("No files specified in the JSON.")
            End If
            Return fileListWrapper
        Catch WebEx As WebException
            MessageBox.Show(Me, $"Network error: {WebEx.Message}", "JSON Download Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch jsonEx As JsonException
            MessageBox.Show(Me, $"JSON parsing error: {jsonEx.Message}", "JSON Parsing Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch ex As Exception
            MessageBox.Show(Me, $"Unexpected error: {ex.Message}", "JSON Download Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function


    Private Async Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        btnDownload.Enabled = False
        KillProcess("AIOApp")

        Try
            If MissingFilesList.Count > 0 Then
                For Each missingFile As FileMetadata In MissingFilesList
                    If Regex.IsMatch(missingFile.name, "AioAppUpdater.exe", RegexOptions.IgnoreCase) Then
                        Continue For
                    End If
                    ' Define temporary and final destination paths
                    tempPath = GetPathInFolder(Path.GetTempPath(), missingFile.name)
                    Await RetryDownloadFile(missingFile.url, tempPath, missingFile.name, missingFile.size)

                    Dim filePath As String = GetPathInFolder(AppInstallationFolder, missingFile.name)

                    ' Delete the old file if it exists
                    If IO.File.Exists(tempPath) Then
                        If Not String.Equals(CalculateFileMD5(tempPath), missingFile.md5, StringComparison.OrdinalIgnoreCase) Then
                            IO.File.Delete(tempPath)
                            Throw New InvalidDataException($"Checksum mismatch for downloaded file: {missingFile.name}")
                        End If
                        If IO.File.Exists(filePath) Then IO.File.Delete(filePath)
                        IO.File.Move(tempPath, filePath)
                    End If
                Next
                ' Clear the MissingFilesList after download
                MissingFilesList.Clear()
            End If

            If MissingFilesList.Count = 0 Then
                Invoke(New Action(Sub()
                                      MessageBox.Show(Me, "✔ All missing files have been downloaded and updated.", "Successfully Downloaded:", MessageBoxButtons.OK, MessageBoxIcon.Information)

                                      ' Create Application Shortcut In Desktop
                                      CreateShortcutOnDesktop(AppPathInProgramFiles)

                                  End Sub))
                ' Start the application
                StartApplication(AppPathInProgramFiles)

                ' Close the updater after the application is started
                Environment.Exit(0)
            End If
        Catch ex As Exception
            Invoke(Sub() MessageBox.Show(Me, $"Error occurred: {ex.Message}", "Error During Download", MessageBoxButtons.OK, MessageBoxIcon.Error))
        Finally
            btnDownload.Enabled = True
        End Try
    End Sub
End Class
End Namespace
