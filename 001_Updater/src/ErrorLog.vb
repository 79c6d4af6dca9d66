''' <summary>
''' Keeps ErrorLog.txt beside the executable. LogInit creates the file empty when it is absent.
''' ErrorLogWrite appends an exception's time, message and stack trace. Both swallow any failure of
''' their own.
''' </summary>
Module ErrorLog
    Public ErrorLogFile As String = Application.StartupPath & "\ErrorLog.txt"

    Public Sub LogInit()
        Try
            If Not FileIO.FileSystem.FileExists(ErrorLogFile) Then FileIO.FileSystem.WriteAllText(ErrorLogFile, "", False)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ErrorLogWrite(ByVal ex As Exception)
        Try
            FileIO.FileSystem.WriteAllText(ErrorLogFile, DateTime.Now.ToString & " " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & vbCrLf, True)
        Catch
        End Try
    End Sub
End Module
