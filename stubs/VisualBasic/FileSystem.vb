' Stand-in for two members of the Visual Basic run-time's FileIO.FileSystem that fail under Mono:
' FileExists and DirectoryExists answer False for a relative path written with backslashes
' ("db\Archived TTN\..."), which Mono's file calls do not map, while its writes and deletes do. These
' two look such a path up with "/"; every other member is the run-time's own.
Namespace FileIO
    Public Class FileSystem
        Inherits Microsoft.VisualBasic.FileIO.FileSystem

        Public Shared Shadows Function FileExists(ByVal file As String) As Boolean
            Return Microsoft.VisualBasic.FileIO.FileSystem.FileExists(file.Replace("\", "/"))
        End Function

        Public Shared Shadows Function DirectoryExists(ByVal directory As String) As Boolean
            Return Microsoft.VisualBasic.FileIO.FileSystem.DirectoryExists(directory.Replace("\", "/"))
        End Function
    End Class
End Namespace
