Imports Updater

''' <summary>Updater.exe: the update check at start, the snooze, the download page and the exit.</summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' The directory at construction is kept, because StartWith moves the current directory into a
    ''' temp folder and Dispose must restore it.
    ''' </summary>
    Private ReadOnly Home As String = Environment.CurrentDirectory
    ''' <summary>
    ''' This is the file the fake xdg-open writes the page into. Its name is unique per test
    ''' instance.
    ''' </summary>
    Private ReadOnly Opened As String = Path.Combine(Path.GetTempPath(), "opened-" & Guid.NewGuid.ToString & ".txt")

    Public Sub New()
        ' Module1's shared fields outlive each test instance, so versions, description and snooze
        ' are cleared first. The empty Config.ini leaves no Quiet moment from an earlier test.
        Module1.lastVersion = Nothing
        Module1.currentVersion = Nothing
        Module1.lastVersionDesription = ""
        Module1.Quiet = ""
        WriteConfig("")
        ' A browser of the test's own, found as xdg-open: it notes the page it is given.
        Dim Bin As String = Path.Combine(Path.GetTempPath(), "browser-" & Guid.NewGuid.ToString)
        Directory.CreateDirectory(Bin)
        ' The script echoes its first argument into Opened, so a test can read which page the
        ' updater asked to open.
        File.WriteAllText(Path.Combine(Bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & Opened & vbLf)
        System.Diagnostics.Process.Start("chmod", "+x " & Path.Combine(Bin, "xdg-open")).WaitForExit()
        ' Mono looks a program up in the process's own environment, not in its managed copy.
        setenv("PATH", Bin & ":" & Environment.GetEnvironmentVariable("PATH"), 1)
    End Sub

    ''' <summary>
    ''' libc's setenv changes the native environment that Mono searches. Overwrite 1 replaces the
    ''' existing PATH.
    ''' </summary>
    Private Declare Function setenv Lib "libc" (ByVal Name As String, ByVal Value As String, ByVal Overwrite As Integer) As Integer

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = Home
    End Sub

    Private Function Start() As Form1
        Dim Window As New Form1
        ' The program closes by itself once Load has returned: Show throws nothing, and the window is
        ' disposed once its messages have run.
        Assert.Null(Record.Exception(Sub() Window.Show()))
        ' DoEvents runs the queued messages, so a close started during Load has finished and
        ' IsDisposed can be checked on return.
        Application.DoEvents()
        Return Window
    End Function

    ''' <summary>Runs the start with ЕГАИС.exe replaced by File (Nothing: no ЕГАИС.exe).</summary>
    Private Function StartWith(ByVal Exe As String) As Form1
        Dim Work As String = Path.Combine(Path.GetTempPath(), "updater-" & Guid.NewGuid.ToString)
        Directory.CreateDirectory(Work)
        ' The copied file decides the installed version the updater reads. Nothing copied leaves
        ' the folder without ЕГАИС.exe.
        If Exe IsNot Nothing Then File.Copy(Exe, Path.Combine(Work, "ЕГАИС.exe"))
        ' The current directory switches to the fresh folder so the program finds ЕГАИС.exe and
        ' Config.ini there.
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
        ' The test assembly stands in as ЕГАИС.exe. The updater finds nothing newer to offer and
        ' disposes itself during the start.
        Dim Window As Form1 = StartWith(GetType(UpdaterTests).Assembly.Location)
        Assert.True(Window.IsDisposed)
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("[Updater]" & vbLf & "Quiet=01.12.2026 10:00:00" & vbLf)>
    Public Sub MissingExeShowsNoReminderLogsTheErrorAndCloses(ByVal Config As String)
        ' The missing-exe start ends the same way with no config or with a stored snooze moment.
        ' The log is emptied first, so the entry found is this run's.
        WriteConfig(Config)
        File.WriteAllText(ErrorLog.ErrorLogFile, "")
        Dim Window As Form1 = StartWith(Nothing)
        Assert.False(Window.NotifyIcon1.Visible)
        Assert.Contains("GetCurrentVersion", File.ReadAllText(ErrorLog.ErrorLogFile))
        Assert.True(Window.IsDisposed)
    End Sub

    <Fact>
    Public Sub EverySnoozeItemStoresItsMoment()
        Dim Window As Form1 = Start()
        ' Button2 opens the snooze menu. It is closed again, and the items are then clicked
        ' directly.
        Window.Button2.PerformClick()
        Assert.True(Window.ContextMenuStrip2.Visible)
        Window.ContextMenuStrip2.Close()
        ' Both menus have day, three-day and week items. Each value is the number of days ahead
        ' its click must store.
        Dim Items As New Dictionary(Of ToolStripMenuItem, Integer) From {
            {Window.ДеньToolStripMenuItem, 1}, {Window.ДняToolStripMenuItem, 3}, {Window.НаНеделюToolStripMenuItem1, 7},
            {Window.НаДеньToolStripMenuItem, 1}, {Window.На3ДняToolStripMenuItem, 3}, {Window.НаНеделюToolStripMenuItem, 7}}
        For Each Item In Items
            Item.Key.PerformClick()
            Dim Stored As Date = Date.Parse(Module_INI.ReadIni(Module1.Configfile, "Updater", "Quiet"))
            ' The stored moment must fall in a one-minute window. A three-day click at 12:00 must
            ' store a moment between 11:59 and 12:00, three days on.
            Assert.InRange(Stored, Date.Now.AddDays(Item.Value).AddMinutes(-1), Date.Now.AddDays(Item.Value))
        Next
        For Each Item As ToolStripMenuItem In {Window.НавсегдаToolStripMenuItem1, Window.НавсегдаToolStripMenuItem}
            ' The config is emptied before each click, so the Date.MaxValue read back was written
            ' by that item.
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
        ' With Days 1 the snooze lies ahead and the window disposes itself. With -1 the moment has
        ' passed and the tray reminder shows.
        WriteConfig("[Updater]" & vbLf & "Quiet=" & Date.Now.AddDays(Days).ToString & vbLf)
        Dim Window As Form1 = Start()
        Assert.Equal(Closes, Window.IsDisposed)
        If Not Closes Then
            Assert.True(Window.NotifyIcon1.Visible)
            Window.Close()
        End If
    End Sub

    <Fact>
    Public Sub DownloadPageOpensAndClosesButForOpen()
        ' Each way to the download page is paired with whether the window is disposed afterwards.
        ' Only the Open item keeps it.
        Dim Items As New Dictionary(Of Action(Of Form1), Boolean) From {
            {Sub(w) Raise(w.NotifyIcon1, "BalloonTipClicked", EventArgs.Empty), True},
            {Sub(w) w.ОткрытьToolStripMenuItem.PerformClick(), False},
            {Sub(w) w.ПерейтиНаСаToolStripMenuItem.PerformClick(), True},
            {Sub(w) w.Button1.PerformClick(), True}}
        For Each Item In Items
            ' The old file is deleted so the wait below can only see the page written for this
            ' action.
            File.Delete(Opened)
            Dim Window As Form1 = Start()
            Item.Key.Invoke(Window)
            ' The browser is a separate process, so the test waits. It also waits until the file
            ' is non-empty, because the file may exist before echo has written to it.
            Assert.True(WaitFor(Function() File.Exists(Opened) AndAlso File.ReadAllText(Opened) <> ""))
            Assert.Equal("http://www.egais-tools.example/razrabotki/egais/besplatnaya-programma-dlya-raboty-s-utm-egais", File.ReadAllText(Opened).Trim())
            Assert.Equal(Item.Value, Window.IsDisposed)
            Window.Close()
        Next
    End Sub

    <Fact>
    Public Sub ExitFromTheTrayMenuCloses()
        Dim Window As Form1 = Start()
        Window.ВыходToolStripMenuItem.PerformClick()
        Assert.True(Window.IsDisposed)
    End Sub
End Class
