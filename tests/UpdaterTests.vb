Imports Updater

''' <summary>Updater.exe: the update check at start, the snooze and the exit.</summary>
Public Class UpdaterTests
    Implements IDisposable

    Private ReadOnly Home As String = Environment.CurrentDirectory

    Public Sub New()
        Module1.lastVersion = Nothing
        Module1.currentVersion = Nothing
        Module1.lastVersionDesription = ""
        Module1.Quiet = ""
        WriteConfig("")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = Home
    End Sub

    Private Function Start() As Form1
        Dim Window As New Form1
        ' A Close in Load disposes the window before Mono's Show has made it: that is the program closing by itself.
        Record.Exception(Sub() Window.Show())
        Application.DoEvents()
        Return Window
    End Function

    ''' <summary>Runs the start with ЕГАИС.exe replaced by File (Nothing: no ЕГАИС.exe).</summary>
    Private Function StartWith(ByVal Exe As String) As Form1
        Dim Work As String = Path.Combine(Path.GetTempPath(), "updater-" & Guid.NewGuid.ToString)
        Directory.CreateDirectory(Work)
        If Exe IsNot Nothing Then File.Copy(Exe, Path.Combine(Work, "ЕГАИС.exe"))
        Environment.CurrentDirectory = Work
        Return Start()
    End Function

    <Fact>
    Public Sub UpdateCheckShowsTheNewVersion()
        Dim Window As Form1 = Start()
        Assert.True(Window.NotifyIcon1.Visible)
        Assert.Contains("Вышло новое обновление программы: 1.1.0.0", Window.NotifyIcon1.BalloonTipText)
        Assert.Equal("Новая версия: 1.1.0.0", Window.Label1.Text)
        Assert.Equal("Установленная версия: 1.0.0.0", Window.Label2.Text)
        Assert.StartsWith("Что нового: " & vbNewLine & "Новая форма списания пива", Window.Label3.Text)
        Window.Close()
    End Sub

    <Fact>
    Public Sub SameOrNewerVersionClosesByItself()
        Dim Window As Form1 = StartWith(GetType(UpdaterTests).Assembly.Location)
        Assert.True(Window.IsDisposed)
    End Sub

    <Fact>
    Public Sub MissingExeShowsNoReminderAndLogsTheError()
        File.WriteAllText(ErrorLog.ErrorLogFile, "")
        Dim Window As Form1 = StartWith(Nothing)
        Assert.False(Window.NotifyIcon1.Visible)
        Assert.Contains("GetCurrentVersion", File.ReadAllText(ErrorLog.ErrorLogFile))
        Window.Close()
    End Sub

    <Fact>
    Public Sub EverySnoozeItemStoresItsMoment()
        Dim Window As Form1 = Start()
        Window.Button2.PerformClick()
        Assert.True(Window.ContextMenuStrip2.Visible)
        Window.ContextMenuStrip2.Close()
        Dim Items As New Dictionary(Of ToolStripMenuItem, Integer) From {
            {Window.ДеньToolStripMenuItem, 1}, {Window.ДняToolStripMenuItem, 3}, {Window.НаНеделюToolStripMenuItem1, 7},
            {Window.НаДеньToolStripMenuItem, 1}, {Window.На3ДняToolStripMenuItem, 3}, {Window.НаНеделюToolStripMenuItem, 7}}
        For Each Item In Items
            Item.Key.PerformClick()
            Dim Stored As Date = Date.Parse(Module_INI.ReadIni(Module1.Configfile, "Updater", "Quiet"))
            Assert.InRange(Stored, Date.Now.AddDays(Item.Value).AddMinutes(-1), Date.Now.AddDays(Item.Value))
        Next
        For Each Item As ToolStripMenuItem In {Window.НавсегдаToolStripMenuItem1, Window.НавсегдаToolStripMenuItem}
            WriteConfig("")
            Item.PerformClick()
            Assert.Equal(Date.MaxValue.ToString, Module_INI.ReadIni(Module1.Configfile, "Updater", "Quiet"))
        Next
        Window.Close()
    End Sub

    <Theory>
    <InlineData(1, True)>
    <InlineData(-1, False)>
    Public Sub SnoozeAheadClosesAndPassedShowsTheReminder(ByVal Days As Integer, ByVal Closes As Boolean)
        WriteConfig("[Updater]" & vbLf & "Quiet=" & Date.Now.AddDays(Days).ToString & vbLf)
        Dim Window As Form1 = Start()
        Assert.Equal(Closes, Window.IsDisposed)
        If Not Closes Then
            Assert.True(Window.NotifyIcon1.Visible)
            Window.Close()
        End If
    End Sub

    <Fact>
    Public Sub ExitFromTheTrayMenuCloses()
        Dim Window As Form1 = Start()
        Window.ВыходToolStripMenuItem.PerformClick()
        Assert.True(Window.IsDisposed)
    End Sub
End Class
