<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests share: a folder of their own as the current folder, the form's private
' members by reflection, and the message boxes that the form shows, answered and kept.
Public Class TestFolder
    Implements IDisposable
    Public ReadOnly FullName As String = Path.Combine(Path.GetTempPath(), "AppTests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Before As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(FullName)
        Environment.CurrentDirectory = FullName
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = Before
        Directory.Delete(FullName, True)
    End Sub
End Class

Public Module UiHelper
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Public Function GetMember(target As Object, name As String) As Object
        Return target.GetType().GetProperty(name, Flags).GetValue(target)
    End Function

    Public Sub SetMember(target As Object, name As String, value As Object)
        target.GetType().GetProperty(name, Flags).SetValue(target, value)
    End Sub

    ' A file of the build's output beside the tests: the updater, UpdateServer, AIOApp
    Public Function Built(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
    End Function

    Public Function CallMember(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Flags).Invoke(target, args)
    End Function

    ' Runs the message loop until done() or the time is up
    Public Function PumpUntil(done As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        While Not done() AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return done()
    End Function
End Module

' Answers each message box shown on this thread, with the given answers in turn, then OK
Public Class MessageBoxAnswerer
    Implements IDisposable
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly Answers As Queue(Of DialogResult)
    Private WithEvents Ticker As New Timer With {.Interval = 100}

    Public Sub New(ParamArray answers() As DialogResult)
        Me.Answers = New Queue(Of DialogResult)(answers)
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.DialogResult = DialogResult.None Then
                Shown.Add(box.Text & ": " & CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)))
                box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class

' UpdateServer serving the folder "served" of the test's folder on a free local port; the updater's
' setting points at it while it runs
Public Class UpdateServerProcess
    Implements IDisposable
    Public ReadOnly Folder As String = Path.GetFullPath("served")
    Public ReadOnly Prefix As String
    Private ReadOnly Server As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Prefix = $"http://127.0.0.1:{port}/"
        Server = Process.Start(New ProcessStartInfo("mono", $"""{Built("UpdateServer.exe")}"" ""{Folder}"" {port}") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Server.StandardOutput.ReadLine() ' it says so once it listens
        Environment.SetEnvironmentVariable("AIOAPP_FILE_LIST_URL", Prefix & "required_files.json")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("AIOAPP_FILE_LIST_URL", Nothing)
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class
