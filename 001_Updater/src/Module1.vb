''' <summary>
''' Checks whether a newer build is published online and reads the updater's own settings.
''' CheckUpdate downloads a text file whose first line is a version and whose later lines are
''' release notes, and stores them in the shared lastVersion and lastVersionDesription fields.
''' GetCurrentVersion reads an executable's product version so callers can compare it with
''' lastVersion. ReadSettingsIni fills Quiet from the Updater section of Config.ini next to the
''' executable.
''' </summary>
Module Module1
    Public Const ProgrammName As String = "Бесплатная программа для работы с УТМ ЕГАИС"
    Public Const ProgrammAdress As String = "http://www.vendor.example/razrabotki/egais/besplatnaya-programma-dlya-raboty-s-utm-egais"
    Public Const File_lastVersionDescription As String = "http://vendor.example//soft/egais/lastVersionDescription.txt"
    Public Const File_lastVersion As String = "http://vendor.example//soft/egais/lastVersion.txt"

    Private ReadOnly SiteAdress As String = "www.vendor.example"
    Public lastVersionDesription As String = ""
    Public lastVersion As Version
    Public currentVersion As Version

    Public Configfile As String = Application.StartupPath & "\Config.ini"
    Public Quiet As String = ""

    ''' <summary>
    ''' Returns Nothing for an empty path. After logging, it also returns Nothing when the file is
    ''' missing or its ProductVersion is not a dotted numeric string such as 1.2.3.4.
    ''' </summary>
    Public Function GetCurrentVersion(ByVal CheckEXEFile As String) As Version
        If CheckEXEFile <> "" Then

            Try
                Return New Version(FileVersionInfo.GetVersionInfo(CheckEXEFile).ProductVersion)
            Catch ex As Exception
                Call ErrorLog.ErrorLogWrite(ex)
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    Public Sub CheckUpdate()
        Try
            ' AndAlso skips the ping when no network is present, and the ping waits up to 10000
            ' ms.
            Dim SiteAvailable = My.Computer.Network.IsAvailable AndAlso My.Computer.Network.Ping(SiteAdress, 10000)
            If SiteAvailable = True Then
                Dim tempFile = FileIO.FileSystem.GetTempFileName
                ' DownloadFile without the overwrite flag refuses an existing target, so the
                ' placeholder temp file is deleted first.
                If FileIO.FileSystem.FileExists(tempFile) Then FileIO.FileSystem.DeleteFile(tempFile)

                My.Computer.Network.DownloadFile(File_lastVersionDescription, tempFile)
                Dim str_lastVerDes() As String = FileIO.FileSystem.ReadAllText(tempFile, System.Text.Encoding.Default).Split(vbLf)
                FileIO.FileSystem.DeleteFile(tempFile)
                If str_lastVerDes(0) <> "" Then
                    lastVersion = New Version(str_lastVerDes(0))
                    For i As Integer = 1 To str_lastVerDes.Count - 1
                        ' Notes are appended to whatever the field already holds, so a second call
                        ' adds them again.
                        lastVersionDesription = lastVersionDesription & str_lastVerDes(i) & vbCrLf

                    Next
                End If

            End If
        Catch ex As Exception
            ' A ping failure, recognised by its localized message text, is not logged.
            If ex.Message <> "Исключение во время запроса Ping." Then
                Call ErrorLog.ErrorLogWrite(ex)
            End If
        End Try
    End Sub

    Public Sub ReadSettingsIni()

        If FileIO.FileSystem.FileExists(Configfile) Then

            ' ReadIni yields Nothing for a missing or empty key, so Quiet can become Nothing
            ' rather than an empty string.
            Quiet = ReadIni(Configfile, "Updater", "Quiet")
        End If

    End Sub
End Module
