Imports ЕГАИС

''' <summary>The four exports of a waybill, through the office stand-ins beside the tests.</summary>
Public Class ExportTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes each test's instance after the test, so any window it left open is disposed
    ''' before the next test runs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Theory>
    <InlineData("saveExcelFile", False)>
    <InlineData("saveFreeOffice", False)>
    <InlineData("saveMarksExcelFile", True)>
    <InlineData("saveMarksFreeOffice", True)>
    Public Sub ExportWritesTheHeaderAndEveryRow(ByVal Export As String, ByVal Marks As Boolean)
        ' Offline, Prepare asserts that the program is in offline mode. The exports only read the
        ' sample waybill already copied under db.
        Prepare(Online:=False)
        Dim View As Form9 = OpenWaybill("TTN-0000001.xml")
        Dim Title As String = View.Text
        ' A fresh name in the temp folder, so runs never meet an earlier file. Whatever the
        ' extension, the result is read back as tab-separated text lines.
        Dim Saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xlsx")
        ' CallByName calls the Form9 method named by Export with the path as its one argument, so
        ' one theory covers all four exports.
        CallByName(View, Export, CallType.Method, Saved)
        Dim Lines As String() = File.ReadAllLines(Saved)
        If Marks Then
            Assert.Equal({"Номер порядковый" & vbTab & "Марка" & vbTab & "F2RegId", "1" & vbTab & "22N00000000000000000000001" & vbTab & "FB-000000000000011",
                          "2" & vbTab & "22N00000000000000000000002" & vbTab & "FB-000000000000011", "3" & vbTab & "22N00000000000000000000003" & vbTab & "FB-000000000000012"}, Lines)
        Else
            ' The header row must repeat the list's column texts in order. There are 27 of them,
            ' and the two sample rows make three lines in all.
            Assert.Equal(View.LV.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text), Lines(0).Split(vbTab))
            Assert.Equal(27, Lines(0).Split(vbTab).Length)
            Assert.Equal(3, Lines.Length)
            Assert.Equal(View.LV.Items(1).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text), Lines(2).Split(vbTab))
        End If
        ' After a successful export, the window title keeps its text and gains "  -  Выгрузка в "
        ' and the path.
        Assert.StartsWith(Title & "  -  Выгрузка в " & Saved, View.Text)
        ' A file that can't be written reaches the menu's caller as an error, not as a finished export.
        Assert.ThrowsAny(Of IOException)(Sub() CallByName(View, Export, CallType.Method, Path.Combine(Saved, "x.xlsx")))
    End Sub

    <Fact>
    Public Sub SuitesBesideTheProgramAreFoundAndFileNamesLoseForbiddenCharacters()
        ' These versions come from the office suites placed beside the program: Excel 16.0,
        ' LibreOffice 7.4, and no OpenOffice, which gives an empty string.
        Assert.Equal("16.0", GetExcelVersion())
        Assert.Equal("7.4", GetLibreOfficeVersion())
        Assert.Equal("", GetOpenOfficeVersion())
        ' Forbidden characters are deleted, not replaced, and spaces stay: "a - b: c*?…" loses ":"
        ' and the trailing "*?\"<>|/\", leaving "a - b c".
        Assert.Equal("a - b c", ToAcceptedFileName("a - b: c*?""<>|/\"))
    End Sub
End Class
