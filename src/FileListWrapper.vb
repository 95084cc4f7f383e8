' The whole of the update server's required_files.json
Public Class FileListWrapper
    Public Property files As List(Of FileMetadata)
End Class
