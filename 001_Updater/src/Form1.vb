''' <summary>
''' Shows this form and a tray balloon with the release notes only when lastVersion is newer than
''' currentVersion; in every other case the form closes itself. Load does all the work: it gets the
''' version for ЕГАИС.exe, runs CheckUpdate, reads the settings and then honours a snooze date kept
''' in the Quiet key. The balloon, Button1 and two of the menu items open the project page and close
''' the form. The snooze menu items only write a new date under the Updater section of Configfile,
''' which the next start reads back.
''' </summary>
Public Class Form1
    Dim FirstRun As Boolean = True
    Dim AccessToOpen As Boolean = False
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ErrorLog.LogInit()
        FirstRun = False
        ' The comparisons below read currentVersion, lastVersion and lastVersionDesription only
        ' after both of these calls have run.
        currentVersion = GetCurrentVersion("ЕГАИС.exe")
        CheckUpdate()
        Me.Text = ProgrammName

        ' Settings load after the update check and before Quiet is tested; an empty Quiet means no
        ' snooze, so the notice can show at once.
        ReadSettingsIni()
        If Not Quiet = "" Then
            ' Parse uses the current culture, like the ToString calls in the snooze handlers, so a
            ' stored date reads back only under the same regional settings; text it cannot parse
            ' reads as DateTime.MinValue, a snooze that has passed.
            Dim DateQ As DateTime
            DateTime.TryParse(Quiet, DateQ)
            ' Example: a one-day snooze written at 10:00 keeps closing the form on each start
            ' until 10:00 the next day, after which the version check applies again.
            If DateTime.Now > DateQ Then
                ' If either version is Nothing, there is nothing to show and the form closes.
                If currentVersion IsNot Nothing And lastVersion IsNot Nothing Then
                    ' The icon stays hidden until a newer version is confirmed, so a start with
                    ' nothing to report never shows it in the tray.
                    With NotifyIcon1
                        .Text = ProgrammName
                        .BalloonTipIcon = ToolTipIcon.Info
                        .BalloonTipTitle = ProgrammName
                        .BalloonTipText = "Вышло новое обновление программы: " & lastVersion.ToString & vbNewLine & "Нажмите здесь перехода на страницу проекта"
                        .Icon = Me.Icon
                        .Visible = False
                    End With
                    Label1.Text = "Новая версия: " & lastVersion.ToString
                    Label2.Text = "Установленная версия: " & currentVersion.ToString
                    If lastVersion > currentVersion Then
                        Label3.Text = "Что нового: " & vbNewLine & lastVersionDesription
                        NotifyIcon1.Visible = True
                        ' The balloon asks for a 60000 ms (one minute) display; clicking it opens
                        ' the project page.
                        NotifyIcon1.ShowBalloonTip(60000)
                    Else
                        ' Close is queued with BeginInvoke rather than called inside Load, so it
                        ' runs after Load has returned and the message loop picks it up.
                        Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
                    End If
                Else
                    Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
                End If
            Else
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            End If
        Else
            ' This is the same display path as in the snooze branch, taken when no snooze date is
            ' stored.
            If currentVersion IsNot Nothing And lastVersion IsNot Nothing Then
                With NotifyIcon1
                    .Text = ProgrammName
                    .BalloonTipIcon = ToolTipIcon.Info
                    .BalloonTipTitle = ProgrammName
                    .BalloonTipText = "Вышло новое обновление программы: " & lastVersion.ToString & vbNewLine & "Нажмите здесь перехода на страницу проекта"
                    .Icon = Me.Icon
                    .Visible = False
                End With
                Label1.Text = "Новая версия: " & lastVersion.ToString
                Label2.Text = "Установленная версия: " & currentVersion.ToString
                If lastVersion > currentVersion Then
                    Label3.Text = "Что нового: " & vbNewLine & lastVersionDesription
                    NotifyIcon1.Visible = True
                    NotifyIcon1.ShowBalloonTip(60000)
                Else
                    Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
                End If
            Else
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            End If
        End If


    End Sub

    ''' <summary>
    ''' Opens the project page in the default browser through the shell, then closes the updater.
    ''' </summary>
    Private Sub NotifyIcon1_BalloonTipClicked(sender As System.Object, e As System.EventArgs) Handles NotifyIcon1.BalloonTipClicked
        Process.Start("http://www.egais-tools.example/razrabotki/egais/besplatnaya-programma-dlya-raboty-s-utm-egais")
        Me.Close()
    End Sub

    Private Sub ВыходToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ВыходToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ОткрытьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ОткрытьToolStripMenuItem.Click
        Process.Start("http://www.egais-tools.example/razrabotki/egais/besplatnaya-programma-dlya-raboty-s-utm-egais")
    End Sub

    Private Sub ПерейтиНаСаToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ПерейтиНаСаToolStripMenuItem.Click
        Process.Start("http://www.egais-tools.example/razrabotki/egais/besplatnaya-programma-dlya-raboty-s-utm-egais")
        Me.Close()
    End Sub

    Private Sub NotifyIcon1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            AccessToOpen = True
        Else
            AccessToOpen = False
        End If
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Disposing the tray icon removes it from the notification area at once, instead of
        ' leaving it there until the mouse passes over it.
        NotifyIcon1.Dispose()

    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Fits the client area to Label3 with the designer's margins and the buttons' row below it.
        ' With Label3 at (12,70) and 52x19 that gives the designed 290x189, growing with the release notes.
        Me.ClientSize = New Size(Math.Max(290, Label3.Width + Label3.Left * 2), Label3.Height + Label3.Location.Y + 100)
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Process.Start("http://www.egais-tools.example/razrabotki/egais/besplatnaya-programma-dlya-raboty-s-utm-egais")
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' The menu opens at the button's bottom-left corner, which is (0, Button2.Height) in the
        ' button's own coordinates.
        ContextMenuStrip2.Show(Button2, New System.Drawing.Point(0, Button2.Height))
    End Sub

    ''' <summary>
    ''' Each snooze handler serves two menu items and only stores the date; the form stays open, and
    ''' the date takes effect on the next start.
    ''' </summary>
    Private Sub ДеньToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ДеньToolStripMenuItem.Click, НаДеньToolStripMenuItem.Click
        ' The date is stored with current-culture ToString; chosen at 10:00 on one day, it holds
        ' 10:00 on the next day.
        WriteIni(Configfile, "Updater", "Quiet", DateTime.Now.AddDays(1).ToString)

    End Sub

    Private Sub ДняToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ДняToolStripMenuItem.Click, На3ДняToolStripMenuItem.Click
        WriteIni(Configfile, "Updater", "Quiet", DateTime.Now.AddDays(3).ToString)
    End Sub

    Private Sub НаНеделюToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles НаНеделюToolStripMenuItem1.Click, НаНеделюToolStripMenuItem.Click
        WriteIni(Configfile, "Updater", "Quiet", DateTime.Now.AddDays(7).ToString)
    End Sub

    Private Sub НавсегдаToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles НавсегдаToolStripMenuItem1.Click, НавсегдаToolStripMenuItem.Click
        ' DateTime.Now never passes this date, so the form closes on every later start until the
        ' key is changed; losing sub-second ticks in the text round trip still leaves it far in
        ' the future.
        WriteIni(Configfile, "Updater", "Quiet", DateTime.MaxValue.ToString)
    End Sub

    Private Sub NotifyIcon1_BalloonTipClosed(sender As System.Object, e As System.EventArgs) Handles NotifyIcon1.BalloonTipClosed
    End Sub
End Class
