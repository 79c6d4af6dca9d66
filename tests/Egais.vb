Imports ЕГАИС

''' <summary>Starts ЕГАИС.exe's windows on a fresh copy of the sample data, as the program starts them.</summary>
Module Egais
    Public ReadOnly TTN As String = Path.Combine(Folder, "db", "Archived TTN", "030000000001")

    ''' <summary>Fresh data and settings (the УТМ stand-in, or an address where nothing answers), then the start's ReadSettings.</summary>
    Public Sub Prepare(Optional ByVal Online As Boolean = True)
        CloseAll()
        Environment.CurrentDirectory = Folder
        For Each Made As String In {"db", "request_files"}
            If Directory.Exists(Path.Combine(Folder, Made)) Then Directory.Delete(Path.Combine(Folder, Made), True)
        Next
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Folder, "data", "db"), Path.Combine(Folder, "db"))
        ' The УТМ stand-in remembers the waybills acted on in its run: each test has waybills of its own.
        For Each RegInfo As String In Directory.GetFiles(TTN, "*-FormBRegInfo.xml")
            File.WriteAllText(RegInfo, File.ReadAllText(RegInfo).Replace("</wbr:WBRegId>", "-" & Guid.NewGuid.ToString("N") & "</wbr:WBRegId>"))
        Next
        WriteConfig("[EGAIS]" & vbLf & "FSRAR_ID=030000000001" & vbLf & "UTM=" & If(Online, "http://localhost:8080", "http://localhost:9") & vbLf)
        ReadSettings()
        Assert.Equal(Not Online, OfflineMode)
    End Sub

    ''' <summary>The program's start before its main window: My.MyApplication's settings, applied as its Run applies them.</summary>
    Public Sub StartUp()
        Dim Start As New Global.ЕГАИС.My.MyApplication
        Start.GetType.GetMethod("OnInitialize", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Start, {New ObjectModel.ReadOnlyCollection(Of String)({"/nosplash"})})
    End Sub

    Public Sub CloseAll()
        For Each Window As Form In Application.OpenForms.Cast(Of Form).ToList()
            Window.Dispose()
        Next
    End Sub

    Public Function Forms() As Global.ЕГАИС.My.MyProject.MyForms
        Return Global.ЕГАИС.My.MyProject.Forms
    End Function

    ''' <summary>Double-clicks the first row of List whose column Column reads Text.</summary>
    Public Sub DoubleClickRow(ByVal List As ListView, ByVal Column As Integer, ByVal Text As String)
        Dim Row As ListViewItem = List.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(Column).Text = Text)
        Row.Selected = True
        Raise(List, "DoubleClick", EventArgs.Empty)
        Application.DoEvents()
    End Sub

    ''' <summary>From the main window through the waybills to Form9 showing the waybill File.</summary>
    Public Function OpenWaybill(ByVal File As String) As Form9
        Forms.Form2.Show()
        Forms.Form2.ButtonTTN.PerformClick()
        DoubleClickRow(Forms.Form6.LV, 3, File)
        Return Forms.Form9
    End Function

    Public Sub WriteTransitInfo(ByVal Waybill As String, ByVal Act As String)
        File.WriteAllText(Path.Combine(TTN, Waybill & "-TransitInfo.xml"), "<?xml version=""1.0"" encoding=""UTF-8""?><WayBillTransit><Act>" & Act & "</Act><ActDate>01.12.2026 10:00:00</ActDate></WayBillTransit>")
    End Sub

    Public Function Title(ByVal Number As String, ByVal Provider As String, ByVal Day As String, ByVal Sum As String) As String
        Return "Накладная " & Number & " от " & Provider & " (" & Date.Parse(Day).ToLongDateString & ") на сумму " & Sum & " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
    End Function
End Module
