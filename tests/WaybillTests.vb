Imports ЕГАИС

''' <summary>ЕГАИС.exe's start and the waybill view (Form2, Form6, Form9).</summary>
Public Class WaybillTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test and disposes it afterwards, so CloseAll runs once
    ''' after every test and the next test starts with no forms left open.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub StartListsFormBAndTheButtonOpensTheWaybills()
        Prepare(Online:=False)
        Forms.Form2.Show()
        ' In offline mode the start form is expected to list exactly one справка Б, by its item
        ' text.
        Assert.Equal({"FB-000000000000013"}, Forms.Form2.LV.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Forms.Form2.ButtonTTN.PerformClick()
        Assert.False(Forms.Form2.Visible)
        Assert.True(Forms.Form6.Visible)
        ' Column 3 of the waybill list holds the file name, and OrderBy makes the check
        ' independent of the order in which the files are listed.
        Assert.Equal({"TTN-0000001.xml", "TTN-0000002.xml", "TTN-0000003.xml"}, Forms.Form6.LV.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub WaybillOpensWithItsPositionsAndMarks()
        Prepare()
        StartUp()
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        Assert.False(Forms.Form6.Visible)
        ' The window title is built from the waybill number, supplier, date and sum.
        Assert.Equal(Title("А-17", "ООО Поставщик", "2026-12-01", "1901"), View.Text)
        Assert.Equal(2, View.LV.Items.Count)
        ' Money cells end in a space and the current culture's currency symbol, so the expected
        ' text follows the machine's culture.
        Dim Symbol As String = " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        ' Row 0 is checked in full: 27 cells, the last eight empty.
        Assert.Equal({"1", "Водка ""Северная"" 0,5 л", "2", "350.50" & Symbol, "701" & Symbol, "0.5000", "40.000", "0000000000000001", "FA-000000000000001", "FB-000000000000011", "200",
                      "ЛВЗ", "АО ""Ликёро-водочный завод""", "7700000004", "770001004", "010000000004", "643", "50", "Московская обл.", "", "", "", "", "", "", "", ""},
                     View.LV.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
        ' Only the second row's producer and later columns are compared, from cell 11 onward.
        Assert.Equal({"ABL", "Armenian Brandy Ltd", "", "", "010000000005", "051", "", "Ереван", "Импорт", "ООО ""Импорт""", "7700000006", "770001006", "010000000006", "643", "78", "Санкт-Петербург"},
                     View.LV.Items(1).SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(11).Select(Function(s) s.Text))
        ' Marks are grouped by справка Б: two under the first one, one under the second.
        Assert.Equal({"FB-000000000000011", "FB-000000000000011", "FB-000000000000012"}, View.LVamc.Items.Cast(Of ListViewItem).Select(Function(i) i.Group.Name))
        Assert.Equal("22N00000000000000000000003", View.LVamc.Items(2).SubItems(1).Text)
        ' Each справка Б's header stands over its marks.
        Assert.True(View.LVamc.Items(2).Bounds.Top > View.LVamc.Items(1).Bounds.Bottom)
        ' The second panel is expected open for this waybill and collapsed for TTN-0000002.
        Assert.False(View.SplitContainer1.Panel2Collapsed)

        View.Close()
        Assert.True(Forms.Form6.Visible)
        View = OpenWaybill("TTN-0000002.xml")
        Assert.Equal(Title("Б-5", "Пивоварня", "2026-12-02", "350"), View.Text)
        ' The quantity is expected with a comma, while the prices above use a point.
        Assert.Equal("3,5", View.LV.Items(0).SubItems(2).Text)
        Assert.True(View.SplitContainer1.Panel2Collapsed)
    End Sub

    <Fact>
    Public Sub TransitInfoShowsTheActAndLocksTheOperations()
        Prepare()
        WriteTransitInfo("TTN-0000001", "Принята")
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        Assert.Contains("  -  Принята " & New Date(2026, 12, 1).ToLongDateString, View.Text)
        ' Or-ing the three flags makes the assert fail if any one of the buttons is still enabled.
        Assert.False(View.Button1.Enabled Or View.Button2.Enabled Or View.Button3.Enabled)
    End Sub

    <Fact>
    Public Sub ColumnClickSortsAndASecondClickReverses()
        Prepare()
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        ' Сумма: 701 ₽ before 1200 ₽ as numbers; Производитель: ABL before ЛВЗ as text.
        For Each Column As Integer In {4, 11}
            ' The first click sorts ascending. By sum, row "1" (701) comes first. By producer, row
            ' "2" (ABL) comes first.
            Dim Ascending As String() = If(Column = 4, {"1", "2"}, {"2", "1"})
            Raise(View.LV, "ColumnClick", New ColumnClickEventArgs(Column))
            Assert.Equal(Ascending, View.LV.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            ' A second click on the same column reverses the order.
            Raise(View.LV, "ColumnClick", New ColumnClickEventArgs(Column))
            Assert.Equal(Ascending.Reverse(), View.LV.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Next
    End Sub

    <Fact>
    Public Sub NumbersCompareAsNumbersWithEitherDecimalMarkAndTheRestAsText()
        Dim Symbol As String = " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        Dim Cells As String() = {"3000" & Symbol, "FB-1", "1951,2" & Symbol, "650.40" & Symbol, "359,6" & Symbol}
        Dim Rows As ListViewItem() = Cells.Select(Function(c) New ListViewItem(c)).ToArray()
        ' Descending, the text cell comes before every number. The numbers then order by value,
        ' whichever decimal mark they use: 3000 > 1951,2 > 650.40 > 359,6. As plain text, "650.40"
        ' would outrank "1951,2".
        Array.Sort(Rows, New ListViewItemComparer(0, SortOrder.Descending))
        Assert.Equal({"FB-1", "3000" & Symbol, "1951,2" & Symbol, "650.40" & Symbol, "359,6" & Symbol}, Rows.Select(Function(r) r.Text))
    End Sub

    <Fact>
    Public Sub OfflineEveryRequestWarnsAndSendsNothing()
        Prepare(Online:=False)
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        For Each Button As Button In {View.Button1, View.Button3, View.ButtonRepeal, View.Button2, View.Button6}
            ' Each of the five requests must raise exactly one message containing "Оффлайн".
            Dim Shown As List(Of String) = Answering(DialogResult.OK, Sub() Button.PerformClick())
            Assert.Contains("Оффлайн", Assert.Single(Shown))
        Next
        ' No request file may be written while offline, and the view stays open.
        Assert.Empty(Directory.GetFiles(Path.Combine(Folder, "request_files")))
        Assert.True(View.Visible)
    End Sub

    <Fact>
    Public Sub InformationDiscrepancyAndReturnOpenAndGiveTheWaybillBack()
        Prepare()
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        ' The information button raises exactly one message, "Информация", answered with Cancel.
        Assert.Equal({"Информация"}, Answering(DialogResult.Cancel, Sub() View.Button5.PerformClick()))
        ' The discrepancy and return buttons hide the view while their form is open, and closing
        ' that form shows the view again.
        View.Button2.PerformClick()
        Assert.True(Forms.FormDivisive.Visible)
        Assert.False(View.Visible)
        Forms.FormDivisive.Close()
        Assert.True(View.Visible)
        View.Button6.PerformClick()
        Assert.Equal("Возврат поставщику", Forms.FormVozvrat.Text)
        Assert.False(View.Visible)
        Forms.FormVozvrat.Close()
        Assert.True(View.Visible)
    End Sub

    <Theory>
    <InlineData("WayBill", "TTNSingle")>
    <InlineData("WayBill_v2", "TTNSingle_v2")>
    <InlineData("WayBill_v3", "TTNSingle_v3")>
    <InlineData("WayBill_v4", "TTNSingle_v4")>
    Public Sub EveryWayBillVersionIsReadFromItsNamespace(ByVal Version As String, ByVal Space As String)
        Prepare()
        Dim Sample As String = Path.Combine(TTN, "TTN-0000001.xml")
        ' The sample is written as v3, so the test swaps in each version's element and namespace
        ' names. For v3 the replacement leaves the text unchanged.
        File.WriteAllText(Sample, File.ReadAllText(Sample).Replace("WayBill_v3", Version).Replace("TTNSingle_v3", Space))
        Assert.Equal(Version, GetWayBill_Version(Sample))
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        Assert.Equal(2, View.LV.Items.Count)
        ' The sum read from the file matches the 1901 shown in the v3 title.
        Assert.Equal(1901.0, GetWayBill_Summ(Sample))
    End Sub
End Class
