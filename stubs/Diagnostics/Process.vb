' Stand-in for System.Diagnostics.Process.Start(address) where it fails under Mono: Mono 6.8's shell
' execute finds xdg-open on Linux and then gives up, so a web page never opens. On such a system this
' hands the address to xdg-open itself; elsewhere it is the framework's own Process.Start.
Friend Class Process
    Public Shared Function Start(ByVal FileName As String) As System.Diagnostics.Process
        If Environment.OSVersion.Platform <> PlatformID.Unix Then Return System.Diagnostics.Process.Start(FileName)
        Return System.Diagnostics.Process.Start(New ProcessStartInfo("xdg-open", """" & FileName & """") With {.UseShellExecute = False})
    End Function
End Class
