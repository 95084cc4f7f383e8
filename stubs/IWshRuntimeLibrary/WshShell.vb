' Stand-in for the Windows Script Host COM library (IWshRuntimeLibrary), which no registry serves
' and which cannot run here: only the members that the updater calls. A shortcut is saved as a
' plain text file holding its target, working folder and description.
Imports System.IO

Namespace IWshRuntimeLibrary
    Public Class WshShell
        Public Function CreateShortcut(pathLink As String) As Object
            Return New IWshShortcut(pathLink)
        End Function
    End Class

    Public Class IWshShortcut
        Private ReadOnly FullName As String

        Public Sub New(pathLink As String)
            FullName = pathLink
        End Sub

        Public Property TargetPath As String
        Public Property WorkingDirectory As String
        Public Property Description As String

        Public Sub Save()
            File.WriteAllLines(FullName, {
                "TargetPath=" & TargetPath,
                "WorkingDirectory=" & WorkingDirectory,
                "Description=" & Description
            })
        End Sub
    End Class
End Namespace
