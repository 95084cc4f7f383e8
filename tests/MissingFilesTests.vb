Imports AioAppUpdater

' Job: compare the installed files with the list (Create_Missing_Files_List)
Public Class MissingFilesTests
    ''' <summary>
    ''' Only the name, size and md5 vary between entries. The url and version are the same for each.
    ''' </summary>
    Private Shared Function Entry(name As String, size As Long, md5 As String) As FileMetadata
        Return New FileMetadata With {.name = name, .url = "http://127.0.0.1:1/" & name, .version = "0.0.0.0", .size = size, .md5 = md5}
    End Function

    ''' <summary>
    ''' Sets the private list by reflection, so the form is never shown and no server is involved.
    ''' The answerer's timer answers boxes shown inside the call. Shown is read before the answerer
    ''' is disposed.
    ''' </summary>
    Private Shared Function CheckList(ParamArray files() As FileMetadata) As (Form As Form_UpdateCheck, Boxes As List(Of String))
        Dim form As New Form_UpdateCheck()
        SetMember(form, "online_requiredFiles_list", files.ToList())
        CType(GetMember(form, "btnDownload"), Button).Enabled = False ' as the form's load does
        Using answerer As New MessageBoxAnswerer()
            CallMember(form, "Create_Missing_Files_List")
            Return (form, answerer.Shown)
        End Using
    End Function

    <Fact>
    Public Sub ListsMissingAndChangedFilesOnly()
        Using New TestFolder()
            Directory.CreateDirectory("AIOApp")
            For Each name In {"changed-md5.txt", "changed-size.txt", "same.txt", "AioAppUpdater.exe"}
                File.WriteAllText(Path.Combine("AIOApp", name), "abc")
            Next
            ' The list's md5 values are lowercase hex, like this constant.
            Const AbcMd5 As String = "900150983cd24fb0d6963f7d28e17f72"

            ' The md5 of changed-md5.txt differs only in its first character, and changed-size.txt
            ' claims 4 bytes against the 3 installed. AioAppUpdater.exe differs in both size and
            ' md5, yet it must not be listed.
            Dim result = CheckList(Entry("missing.txt", 3, AbcMd5), Entry("changed-md5.txt", 3, "0" & AbcMd5.Substring(1)),
                                   Entry("changed-size.txt", 4, AbcMd5), Entry("same.txt", 3, AbcMd5), Entry("AioAppUpdater.exe", 9, "x"))

            Dim missing = CType(GetMember(result.Form, "MissingFilesList"), List(Of FileMetadata)).Select(Function(f) f.name)
            ' Missing and changed files keep the list's order, and same.txt is left out.
            Assert.Equal({"missing.txt", "changed-md5.txt", "changed-size.txt"}, missing)
            Assert.Equal("Click Download Button To Download: missing.txt, changed-md5.txt, changed-size.txt", CType(GetMember(result.Form, "Label_Update"), Label).Text)
            Assert.True(CType(GetMember(result.Form, "btnDownload"), Button).Enabled)
            ' Exactly one box appears for the whole check.
            Assert.Single(result.Boxes)
        End Using
    End Sub

    <Fact>
    Public Sub RefusesANameOutsideTheInstallFolder()
        Using New TestFolder()
            ' A name that climbs out of AIOApp is refused with an error box. The missing list
            ' stays empty and the button stays disabled.
            Dim result = CheckList(Entry("../x.txt", 3, "x"))

            Assert.Empty(CType(GetMember(result.Form, "MissingFilesList"), List(Of FileMetadata)))
            Assert.False(CType(GetMember(result.Form, "btnDownload"), Button).Enabled)
            Assert.Equal({"Missing File Creation Error: Error occurred: Invalid file name: ../x.txt"}, result.Boxes)
        End Using
    End Sub
End Class
