' Stand-in for the application that the updater installs and starts (AIOApp.exe): it says that it started, and ends.
Module AIOApp
    Sub Main()
        Dim version As String = FileVersionInfo.GetVersionInfo(GetType(AIOApp).Assembly.Location).FileVersion
        Console.WriteLine($"AIOApp {version} started in {Environment.CurrentDirectory}")
    End Sub
End Module
