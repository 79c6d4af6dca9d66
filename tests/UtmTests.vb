Imports ЕГАИС

''' <summary>Requests to the УТМ (its stand-in) and their answers: the waybill acts, the repeal and the beer write-off.</summary>
Public Class UtmTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    Private Function TransitInfo(ByVal Waybill As String) As String
        Dim InfoFile As String = Path.Combine(TTN, Waybill & "-TransitInfo.xml")
        Return If(File.Exists(InfoFile), File.ReadAllText(InfoFile), "")
    End Function

    ''' <summary>Lets Form9's timer run quickly until the wait ends; returns the messages shown.</summary>
    Private Function AwaitAnswer(ByVal View As Form9) As List(Of String)
        ' A short interval lets the polling run at test speed. Each message box is answered OK
        ' while WaitFor pumps messages until the form stops its timer.
        View.TmrAnswer.Interval = 100
        Return Answering(DialogResult.OK, Sub() Assert.True(WaitFor(Function() Not View.TmrAnswer.Enabled)))
    End Function

    <Theory>
    <InlineData("TTN-0000001", "Button1", "IsAccept>Accepted", "Ожидание акта подтверждения накладной...", "Принята", "подтверждена")>
    <InlineData("TTN-0000002", "Button3", "IsAccept>Rejected", "Ожидание акта отказа накладной...", "Отказана", "отказана")>
    <InlineData("TTN-0000003", "Button1", "IsAccept>Accepted", "Ожидание акта подтверждения накладной...", "Принята", "подтверждена")>
    Public Sub ActIsSentAndItsTicketsEndTheWait(ByVal Waybill As String, ByVal Button As String, ByVal Act As String, ByVal Waiting As String, ByVal State As String, ByVal Comment As String)
        Prepare()
        Dim View As Form9 = OpenWaybill(Waybill & ".xml")
        ' Yes answers the confirmation. The button is found by name in Controls: Button1 accepts
        ' and Button3 rejects.
        Answering(DialogResult.Yes, Sub() CType(View.Controls(Button), Button).PerformClick())
        ' Prepare empties request_files, so Single proves this act wrote exactly one request.
        Assert.Contains(Act, File.ReadAllText(Directory.GetFiles(Path.Combine(Folder, "request_files")).Single()))
        Assert.EndsWith(Waiting, View.Text)
        ' The answer produces one message, and it must name the outcome. The state is then
        ' recorded in TransitInfo and in the title, repeal becomes possible and accepting does
        ' not.
        Dim Shown As String = AwaitAnswer(View).Single()
        Assert.Contains("принят", Shown)
        Assert.Contains(Comment, Shown)
        Assert.Contains("<Act>" & State & "</Act>", TransitInfo(Waybill))
        Assert.Contains("  -  " & State, View.Text)
        Assert.True(View.ButtonRepeal.Enabled)
        Assert.False(View.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub SecondActForTheWaybillIsProcessedEarlier()
        Prepare()
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        Answering(DialogResult.Yes, Sub()
                                        View.Button1.PerformClick()
                                        ' ButtonNoWait stops the wait: the timer is off, the
                                        ' WaitAnswer_ marker is deleted, and Button1 is enabled
                                        ' again.
                                        View.ButtonNoWait.PerformClick()
                                    End Sub)
        Assert.False(View.TmrAnswer.Enabled)
        Assert.Empty(Directory.GetFiles(TTN, "WaitAnswer_*"))
        Assert.True(View.Button1.Enabled)
        Answering(DialogResult.Yes, Sub() View.Button1.PerformClick())
        Assert.StartsWith("Вами уже высылался акт на данную ТТН", AwaitAnswer(View).Single())
        Assert.Contains("<Act>Обработана ранее (Принята?)</Act>", TransitInfo("TTN-0000001"))
    End Sub

    <Fact>
    Public Sub RepealOfAnAcceptedWaybillWaitsForTheSupplier()
        Prepare()
        ' A stored Принята state is what makes repeal available.
        WriteTransitInfo("TTN-0000001", "Принята")
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        Answering(DialogResult.Yes, Sub() View.ButtonRepeal.PerformClick())
        Assert.EndsWith("Ожидание отмены проведения накладной...", View.Text)
        View.TmrAnswer.Interval = 100
        ' Repeal waits in two stages, the cancellation and then the supplier. The timer is sped up
        ' only after the first stage title has been checked.
        Assert.True(WaitFor(Function() View.Text.EndsWith("Ожидание распроведения от поставщика...")))
        Assert.Contains("отменено", AwaitAnswer(View).Single())
        ' A finished repeal removes TransitInfo and the wait marker, and re-enables accept,
        ' Button2 and reject.
        Assert.Equal("", TransitInfo("TTN-0000001"))
        Assert.Empty(Directory.GetFiles(TTN, "WaitAnswer_*"))
        Assert.True(View.Button1.Enabled And View.Button2.Enabled And View.Button3.Enabled)
    End Sub

    <Fact>
    Public Sub ReopenedWaybillResumesTheWait()
        Prepare()
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        Answering(DialogResult.Yes, Sub() View.Button1.PerformClick())
        ' The window closes while the act is awaited. The marker under TTN keeps the wait, so
        ' reopening polls at once, and the answer appears inside OpenWaybill.
        View.Close()
        Dim Shown As List(Of String) = Answering(DialogResult.OK, Sub() OpenWaybill("TTN-0000001.xml"))
        Assert.Contains("подтверждена", Shown.Single())
        Assert.Contains("<Act>Принята</Act>", TransitInfo("TTN-0000001"))
    End Sub

    <Fact>
    Public Sub BeerWriteOff()
        Prepare()
        Dim RSAFolder As String = Path.Combine(Folder, "db", "030000000001")
        ' OffCount 41 in the RSA folder's ActWriteOff_From.xml is the last act number, so the act
        ' sent below is numbered 42.
        File.WriteAllText(Path.Combine(RSAFolder, "ActWriteOff_From.xml"), "<?xml version=""1.0"" encoding=""UTF-8""?><OffCount>41</OffCount>")
        Forms.Form2.Show()
        ' A double click on the FormB row opens the write-off window and hides Form2.
        DoubleClickRow(Forms.Form2.LV, 0, "FB-000000000000013")
        Dim WriteOff As FormWriteOffBeer = Forms.FormWriteOffBeer
        Assert.False(Forms.Form2.Visible)
        Assert.Equal({"1", "Пиво светлое", "0000000000000003", "0", "3.5", "FB-000000000000013", "0"}, WriteOff.LV.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))

        ' Sending with nothing checked is refused. Button2 checks the row, then sending with a
        ' zero sale price is refused, and Button2 unchecks it again.
        Assert.Equal({"Отметьте необходимую продукцию"}, Answering(DialogResult.OK, Sub() WriteOff.Button1.PerformClick()))
        WriteOff.Button2.PerformClick()
        Assert.True(WriteOff.LV.Items(0).Checked)
        Assert.Equal({"Не указана цена продажи! Отправка запрещена!"}, Answering(DialogResult.OK, Sub() WriteOff.Button1.PerformClick()))
        WriteOff.Button2.PerformClick()
        Assert.False(WriteOff.LV.Items(0).Checked)

        ' A double click on a cell of Количество or Цена продажи edits it in Form1 (and turns the row's check).
        For Each Edit In {Tuple.Create(4, "3,75", "3.0000"), Tuple.Create(6, "85,5", "85.5")}
            Dim Cell As Rectangle = WriteOff.LV.Items(0).SubItems(Edit.Item1).Bounds
            ' The cursor is placed inside the cell because the double click carries no position,
            ' so the cursor decides which column is edited.
            Cursor.Position = WriteOff.LV.PointToScreen(New Point(Cell.X + 5, Cell.Y + Cell.Height \ 2))
            Dim Editor As Global.ЕГАИС.Form1 = Nothing
            ' Reply fills the editor and presses its OK itself. Returning None leaves the result
            ' to the editor.
            Answering(Function(w)
                          Editor = w
                          Editor.TextBox1.Text = Edit.Item2
                          Editor.ButtonOK.PerformClick()
                          Return DialogResult.None
                      End Function, Sub() Raise(WriteOff.LV, "DoubleClick", EventArgs.Empty))
            Assert.Equal("Пиво светлое", Editor.Text)
            Assert.Equal(WriteOff.LV.Columns(Edit.Item1).Text, Editor.Label1.Text)
            ' The quantity "3,75" is kept as 3.0000 and the price "85,5" as 85.5. These give the
            ' act's SumSale 256.5, which is 3 × 85.5.
            Assert.Equal(Edit.Item3, WriteOff.LV.Items(0).SubItems(Edit.Item1).Text)
        Next
        WriteOff.ComboBox1.Text = "Порча"
        ' Two edits turned the row's check twice, leaving it unchecked, so it is checked again
        ' before sending.
        WriteOff.LV.Items(0).Checked = True

        Answering(DialogResult.Yes, Sub() WriteOff.Button1.PerformClick())
        Dim Act As String = File.ReadAllText(Path.Combine(Folder, "request_files", "ActWriteOff_v3_beer.xml"))
        For Each Part As String In {">030000000001</FSRAR_ID>", "<ActNumber>42</ActNumber>", "<TypeWriteOff>Порча</TypeWriteOff>", "<ActDate>" & Date.Today.ToString("yyyy-MM-dd") & "</ActDate>", "<Quantity>3.0000</Quantity>", "<SumSale>256.5</SumSale>", ">FB-000000000000013</F2RegId>"}
            Assert.Contains(Part, Act)
        Next
        ' The sent act is archived unchanged as ActWriteOff_v3-1.xml. WaitOff.txt marks the
        ' pending answer.
        Assert.Equal(Act, File.ReadAllText(Path.Combine(Folder, "db", "Archived Write-off", "ActWriteOff_v3-1.xml")))
        Assert.True(File.Exists(Path.Combine(RSAFolder, "WaitOff.txt")))
        WriteOff.TmrAnswer.Interval = 100
        ' The wait ends when the answer removes WaitOff.txt. Its one message reports act 42 with
        ' one position and sum 256.5.
        Dim Shown As List(Of String) = Answering(DialogResult.OK, Sub() WaitFor(Function() Not File.Exists(Path.Combine(RSAFolder, "WaitOff.txt"))))
        Assert.StartsWith("Акт списания № 42 принят: позиций 1 на сумму 256.5", Shown.Single())
        Assert.True(WriteOff.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub ReopenedWriteOffWaitsAndAbandonsAfterItsQuestion()
        Prepare()
        Dim WaitOff As String = Path.Combine(GlobalRSAFolder, "WaitOff.txt")
        ' A WaitOff.txt marker makes the write-off window open as pending. FormBForAdvancedView
        ' selects the FormB without going through Form2.
        File.WriteAllText(WaitOff, Guid.NewGuid.ToString)
        FormBForAdvancedView = "FB-000000000000013"
        Dim WriteOff As FormWriteOffBeer = Forms.FormWriteOffBeer
        WriteOff.Show()
        Assert.Equal(strCancelAndNewRequest, WriteOff.Button1.Text)
        Assert.Equal(Color.Red, WriteOff.Button1.ForeColor)
        ' Answering Yes to the warning deletes the marker and gives Button1 its usual text back.
        Assert.Equal({strCancelAndNewRequestWarning}, Answering(DialogResult.Yes, Sub() WriteOff.Button1.PerformClick()))
        Assert.False(File.Exists(WaitOff))
        Assert.Equal("Списать с остатков", WriteOff.Button1.Text)
    End Sub

    <Fact>
    Public Sub UnreachableUtmShowsItsErrorWithThePollingPausedAndThenResumes()
        Prepare()
        File.WriteAllText(Path.Combine(TTN, "WaitAnswer_TTN-0000001.txt"), Guid.NewGuid.ToString)
        File.WriteAllText(Path.Combine(GlobalRSAFolder, "WaitOff.txt"), Guid.NewGuid.ToString)
        FormBForAdvancedView = "FB-000000000000013"
        ' Both markers make each form poll on opening. Port 9 has nothing answering, so each poll
        ' fails.
        LocalHost = "http://localhost:9"
        ' Each form polls at once on opening; while its error box is up, its timer must not open more.
        Dim Opens As New Dictionary(Of Func(Of Timer), Action) From {
            {Function() Forms.Form9.TmrAnswer, Sub() OpenWaybill("TTN-0000001.xml")},
            {Function() Forms.FormWriteOffBeer.TmrAnswer, Sub() Forms.FormWriteOffBeer.Show()}}
        For Each Open In Opens
            Dim Polling As New List(Of Boolean)
            Dim Shown As List(Of String) = Answering(Function(w)
                                                         ' Reply records whether the form's timer ran while
                                                         ' its error box was up. One False shows the polling
                                                         ' paused, and the check after Answering shows that
                                                         ' it resumed.
                                                         Polling.Add(Open.Key.Invoke().Enabled)
                                                         Return DialogResult.OK
                                                     End Function, Open.Value)
            Assert.Contains("Connection refused", Shown.Single())
            Assert.Equal({False}, Polling)
            Assert.True(Open.Key.Invoke().Enabled)
        Next
    End Sub
End Class
