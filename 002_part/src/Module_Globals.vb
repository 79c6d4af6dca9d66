''' <summary>
''' Holds state shared by the forms. ReadSettings fills RSA and LocalHost from Config.ini, makes the
''' data folders and sets OfflineMode. The ForAdvancedView strings carry a chosen waybill or справка
''' Б between forms, and PathCon anchors paths at the exe folder.
''' </summary>
Module Module_Globals
    Public RSA As String = ""
    Public LocalHost As String = ""
    ''' <summary>
    ''' Stays True unless ReadSettings reaches the УТМ.
    ''' </summary>
    Public OfflineMode As Boolean = True
    Public GlobalRSAFolder As String = ""
    Public LoadedTTNForAdvancedView As String = ""
    Public FormBForAdvancedView As String = ""
    Public strCancelAndNewRequest As String = "Отменить ожидание ответа"
    Public strCancelAndNewRequestWarning As String = "Ответ на отправленный запрос ещё не получен. Прекратить ожидание, чтобы отправить новый запрос?"

    ''' <summary>
    ''' Reads the FSRAR ID and the УТМ address from Config.ini beside the exe, makes the folders the
    ''' forms write into and goes offline when the УТМ does not answer its /opt/out.
    ''' </summary>
    Public Sub ReadSettings()
        Dim Configfile As String = PathCon("Config.ini")
        ' Appending "" turns a Nothing from ReadIni into "".
        RSA = ReadIni(Configfile, "EGAIS", "FSRAR_ID") & ""
        LocalHost = ReadIni(Configfile, "EGAIS", "UTM") & ""
        GlobalRSAFolder = PathCon("db\" & RSA)
        For Each Folder As String In {GlobalRSAFolder, PathCon("request_files"), PathCon("db\Archived FormB\" & RSA), PathCon("db\Archived TTN\" & RSA), PathCon("db\Archived Write-off")}
            If Not FileIO.FileSystem.DirectoryExists(Folder) Then FileIO.FileSystem.CreateDirectory(Folder)
        Next
        Try
            Dim Answer As New Xml.XmlDocument
            ' Any loadable XML at /opt/out counts as online. No answer, or an answer that is not
            ' XML, means offline.
            Answer.Load(LocalHost & "/opt/out")
            OfflineMode = False
        Catch ex As Exception
            OfflineMode = True
        End Try
    End Sub

    Public Function PathCon(ByVal Path As String) As String
        Return Application.StartupPath & "\" & Path
    End Function

    Public Function ToAcceptedFileName(ByVal Text As String) As String
        ' Drops the characters that Windows forbids in file names, so "A/B:1" becomes "AB1".
        For Each c As Char In "\/:*?""<>|"
            Text = Text.Replace(c, "")
        Next
        Return Text
    End Function
End Module
