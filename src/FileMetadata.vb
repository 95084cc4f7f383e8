' One file of the update server's required_files.json
Public Class FileMetadata
    Public Property name As String
    Public Property url As String
    Public Property version As String
    Public Property size As Long
    Public Property md5 As String
End Class
