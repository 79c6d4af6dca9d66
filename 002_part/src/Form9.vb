Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Xml
Imports System.Text
Public Class Form9
    Public TTN_FolderRSA As String = "db\" & "Archived TTN\" & RSA & "\"
    Public WaitAnswer_GUID As String = ""
    Public WaitAnswerWayBillAct_GUID_txt = ""
    Public WaitAnswer_Operation_file As String = ""
    Dim WaitAnswer_Repeal_file As String = ""
    Dim TTN_ID As String = ""
    Private Sub Form9_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Накладная " & GetWayBill_Name(LoadedTTNForAdvancedView) & " от " & GetWayBill_Provider(LoadedTTNForAdvancedView) & " (" & Date.Parse(GetWayBill_Date(LoadedTTNForAdvancedView)).ToLongDateString & ") на сумму " & GetWayBill_Summ(LoadedTTNForAdvancedView) & " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
            Dim TransitInfo_file As String = Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-TransitInfo.xml"
            If FileIO.FileSystem.FileExists(TransitInfo_file) Then
                Dim TransitInfo = New System.Xml.XmlDocument
                Try
                    TransitInfo.Load(TransitInfo_file)
                Catch ex As Exception
                    ErrorLogWrite(ex)
                End Try
                Dim OperationAct As String
                Dim OperationActDate As String
                For Each WayBillTransit As Xml.XmlElement In TransitInfo.GetElementsByTagName("WayBillTransit")
                    For Each XmlElement As Xml.XmlElement In WayBillTransit
                        If XmlElement.Name = "Act" Then
                            OperationAct = XmlElement.FirstChild.Value
                        End If
                        If XmlElement.Name = "ActDate" Then
                            OperationActDate = XmlElement.FirstChild.Value
                        End If
                    Next
                Next
                SetStateOperationsButtons(False)
                If OperationActDate <> "" Then SetStatus(OperationAct & " " & CDate(OperationActDate).ToLongDateString & " " & CDate(OperationActDate).ToLongTimeString)
            End If
            WaitAnswerWayBillAct_GUID_txt = TTN_FolderRSA & "WaitAnswer_" & FileIO.FileSystem.GetName(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4)) & ".txt"
            WaitAnswer_Operation_file = TTN_FolderRSA & "WaitAnswer_" & FileIO.FileSystem.GetName(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4)) & "_Operation.txt"
            WaitAnswer_Repeal_file = TTN_FolderRSA & "WaitAnswer_" & FileIO.FileSystem.GetName(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4)) & "_Repeal.txt"
            TTN_ID = GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId")
            LoadWayBill()
            LoadAmc()
            If LVamc.Items.Count = 0 Then SplitContainer1.Panel2Collapsed = True
            If FileIO.FileSystem.FileExists(WaitAnswerWayBillAct_GUID_txt) Then
                WaitAnswer_GUID = FileIO.FileSystem.ReadAllText(WaitAnswerWayBillAct_GUID_txt)
                If FileIO.FileSystem.FileExists(WaitAnswer_Repeal_file) Then
                    SetStatus("Ожидание распроведения от поставщика...")
                Else
                    SetStatus("Ожидание ответа по накладной из ЕГАИС...")
                End If
                TmrAnswer.Enabled = True
                SetStateOperationsButtons(False)
                ButtonRepeal.Enabled = False
                ButtonNoWait.Enabled = True
                TmrAnswer_Tick(Me, e)
            End If
        Catch ex As System.Exception
            ErrorLogWrite(ex)
        End Try
    End Sub
    Private Sub SetStatus(Optional msg As String = "")
        Try
            If msg <> "" Then
                Me.Text = "Накладная " & GetWayBill_Name(LoadedTTNForAdvancedView) & " от " & GetWayBill_Provider(LoadedTTNForAdvancedView) & " (" & Date.Parse(GetWayBill_Date(LoadedTTNForAdvancedView)).ToLongDateString & ") на сумму " & GetWayBill_Summ(LoadedTTNForAdvancedView) & " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & "  -  " & msg
            Else
                Me.Text = "Накладная " & GetWayBill_Name(LoadedTTNForAdvancedView) & " от " & GetWayBill_Provider(LoadedTTNForAdvancedView) & " (" & Date.Parse(GetWayBill_Date(LoadedTTNForAdvancedView)).ToLongDateString & ") на сумму " & GetWayBill_Summ(LoadedTTNForAdvancedView) & " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
            End If
        Catch ex As System.Exception
            ErrorLogWrite(ex)
        End Try
    End Sub
    Private Sub LoadWayBill()
        Try
            LV.Clear()
            With LV
                .View = View.Details
                .CheckBoxes = False
                .GridLines = True
                .Columns.Add("№", 30)
                .Columns.Add("Наименование", 400)
                .Columns.Add("Количество/декалитры", 160)
                .Columns.Add("Цена", 75)
                .Columns.Add("Сумма", 75)
                .Columns.Add("Объём", 70)
                .Columns.Add("Крепость", 70)
                .Columns.Add("Алкокод", 150)
                .Columns.Add("Справка А", 150)
                .Columns.Add("Справка Б", 150)
                .Columns.Add("Код продукта")
                .Columns.Add("Производитель", 120)
                .Columns.Add("Производитель (полностью)", 200)
                .Columns.Add("ИНН", 80)
                .Columns.Add("КПП", 80)
                .Columns.Add("FSRAR_ID", 100)
                .Columns.Add("Код страны")
                .Columns.Add("Код региона")
                .Columns.Add("Адрес")
                .Columns.Add("Импортёр", 120)
                .Columns.Add("Импортёр (полностью)", 200)
                .Columns.Add("ИНН импортёра", 80)
                .Columns.Add("КПП импортёра", 80)
                .Columns.Add("FSRAR_ID импортёра", 100)
                .Columns.Add("Код страны импортёра")
                .Columns.Add("Код региона импортёра")
                .Columns.Add("Адрес импортёра")
                .FullRowSelect = True
            End With
            Dim xmlfile As String = LoadedTTNForAdvancedView
            If FileIO.FileSystem.FileExists(xmlfile) Then
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(xmlfile)
                Dim xmlElem As Xml.XmlNodeList
                Dim ns As String = ""
                For Each kvp As KeyValuePair(Of String, String) In getAllNamespaces(xmlDoc)
                    If kvp.Value.Contains("TTN") Then
                        ns = kvp.Key
                        Exit For
                    End If
                Next

                xmlElem = xmlDoc.GetElementsByTagName(String.Format("{0}:Content", ns))
                If xmlElem.Count <= 0 Then
                    xmlElem = xmlDoc.GetElementsByTagName("wb2:Content")
                    If xmlElem.Count <= 0 Then
                        xmlElem = xmlDoc.GetElementsByTagName("wb3:Content")
                        If xmlElem.Count <= 0 Then
                            xmlElem = xmlDoc.GetElementsByTagName("wb4:Content")
                        End If
                    End If
                End If
                Dim xmlNode As Xml.XmlNode
                xmlNode = xmlElem.Item(0)
                For i As Integer = 0 To xmlNode.ChildNodes.Count - 1
                    Dim ChildNodes = xmlNode.ChildNodes.Item(i).ChildNodes
                    Dim Quantity As String = ""
                    Dim RegId As String = ""
                    Dim BRegId As String = ""
                    Dim Name As String = ""
                    Dim AlcCode As String = ""
                    Dim Price As String = ""
                    Dim Capacity As String = ""
                    Dim AlcVolume As String = ""
                    Dim ProductVCode As String = ""
                    Dim ClientRegId As String = ""
                    Dim INN As String = ""
                    Dim KPP As String = ""
                    Dim Country As String = ""
                    Dim RegionCode As String = ""
                    Dim FullName As String = ""
                    Dim shortName As String = ""
                    Dim Description As String = ""
                    Dim ImportCountry As String = ""
                    Dim ImportRegionCode As String = ""
                    Dim ImportDescription As String = ""
                    Dim INN_Importer As String = ""
                    Dim KPP_Importer As String = ""
                    Dim ClientRegId_Importer As String = ""
                    Dim ImporterShortName As String = ""
                    Dim ImporterFullName As String = ""
                    For Each ChildNode As XmlNode In ChildNodes
                        If ChildNode.LocalName = "Quantity" Then Quantity = ChildNode.InnerText
                        If ChildNode.LocalName = "Price" Then Price = ChildNode.InnerText
                        If ChildNode.LocalName = "InformA" Or ChildNode.LocalName = "InformF1" Or ChildNode.LocalName = "FARegId" Then
                            For Each ChildChildNode As XmlNode In ChildNode
                                If ChildChildNode.LocalName = "RegId" Or ChildChildNode.LocalName = "InformF1" Then RegId = ChildChildNode.InnerText
                                Try
                                    If ChildChildNode.Value <> "" Then RegId = ChildChildNode.InnerText
                                Catch ex As Exception
                                    ErrorLogWrite(ex)
                                End Try

                            Next
                        End If
                        If ChildNode.LocalName = "InformB" Or ChildNode.LocalName = "InformF2" Then
                            For Each ChildChildNode As XmlNode In ChildNode
                                If ChildChildNode.LocalName = "InformBItem" Or ChildChildNode.LocalName = "InformF2Item" Or ChildChildNode.LocalName = "F2RegId" Then
                                    For Each ChildChildChildNode As XmlNode In ChildChildNode
                                        If ChildChildChildNode.LocalName = "BRegId" Or ChildChildChildNode.LocalName = "F2RegId" Then BRegId = ChildChildChildNode.InnerText
                                        Try
                                            If ChildChildChildNode.Value <> "" Then BRegId = ChildChildChildNode.InnerText
                                        Catch ex As Exception
                                            ErrorLogWrite(ex)
                                        End Try
                                    Next
                                End If
                            Next
                        End If
                        If ChildNode.LocalName = "Product" Then
                            For Each ChildChildNode As XmlNode In ChildNode
                                If ChildChildNode.LocalName = "AlcCode" Then AlcCode = ChildChildNode.InnerText
                                If ChildChildNode.LocalName = "FullName" Then Name = ChildChildNode.InnerText
                                If ChildChildNode.LocalName = "Capacity" Then Capacity = ChildChildNode.InnerText
                                If ChildChildNode.LocalName = "AlcVolume" Then AlcVolume = ChildChildNode.InnerText
                                If ChildChildNode.LocalName = "ProductVCode" Then ProductVCode = ChildChildNode.InnerText
                                If ChildChildNode.LocalName = "Producer" Then
                                    For Each ChildChildChildNode As XmlElement In ChildChildNode
                                        If ChildChildChildNode.LocalName = "UL" Or ChildChildChildNode.LocalName = "UL" Or ChildChildChildNode.LocalName = "FO" Or ChildChildChildNode.LocalName = "TS" Then
                                            For Each ChildChildChildChildNode As XmlElement In ChildChildChildNode
                                                If ChildChildChildChildNode.LocalName = "ClientRegId" Then ClientRegId = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "INN" Then INN = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "KPP" Then KPP = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "FullName" Then FullName = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "ShortName" Then shortName = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "address" Then
                                                    For Each ChildChildChildChildChildNode As XmlElement In ChildChildChildChildNode
                                                        If ChildChildChildChildChildNode.LocalName = "Country" Then Country = ChildChildChildChildChildNode.InnerText
                                                        If ChildChildChildChildChildNode.LocalName = "RegionCode" Then RegionCode = ChildChildChildChildChildNode.InnerText
                                                        If ChildChildChildChildChildNode.LocalName = "description" Then Description = ChildChildChildChildChildNode.InnerText
                                                    Next
                                                End If
                                            Next
                                        End If
                                    Next
                                    For Each ChildChildChildNode As XmlElement In ChildChildNode
                                        If ChildChildChildNode.LocalName = "ClientRegId" Then ClientRegId = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "INN" Then INN = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "KPP" Then KPP = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "FullName" Then FullName = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "ShortName" Then shortName = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "address" Then
                                            For Each ChildChildChildChildNode As XmlElement In ChildChildChildNode
                                                If ChildChildChildChildNode.LocalName = "Country" Then Country = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "RegionCode" Then RegionCode = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "description" Then Description = ChildChildChildChildNode.InnerText
                                            Next
                                        End If
                                    Next
                                End If

                                If ChildChildNode.LocalName = "Importer" Then
                                    For Each ChildChildChildNode As XmlElement In ChildChildNode
                                        If ChildChildChildNode.LocalName = "ClientRegId" Then ClientRegId_Importer = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "INN" Then INN_Importer = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "KPP" Then KPP_Importer = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "ShortName" Then ImporterShortName = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "FullName" Then ImporterFullName = ChildChildChildNode.InnerText
                                        If ChildChildChildNode.LocalName = "address" Then
                                            For Each ChildChildChildChildNode As XmlElement In ChildChildChildNode
                                                If ChildChildChildChildNode.LocalName = "Country" Then ImportCountry = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "RegionCode" Then ImportRegionCode = ChildChildChildChildNode.InnerText
                                                If ChildChildChildChildNode.LocalName = "description" Then ImportDescription = ChildChildChildChildNode.InnerText
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next

                    Dim item As ListViewItem = LV.Items.Add(i + 1)
                    item.SubItems.Add(Name)
                    item.SubItems.Add(Replace(Quantity, ".", ","))
                    item.SubItems.Add(Price & " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol)
                    item.SubItems.Add(Double.Parse(Quantity, Globalization.CultureInfo.InvariantCulture) * Double.Parse(Price, Globalization.CultureInfo.InvariantCulture) & " " & Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol)
                    item.SubItems.Add(Capacity)
                    item.SubItems.Add(AlcVolume)
                    item.SubItems.Add(AlcCode)
                    item.SubItems.Add(RegId)
                    item.SubItems.Add(BRegId)
                    item.SubItems.Add(ProductVCode)
                    item.SubItems.Add(shortName)
                    item.SubItems.Add(FullName)
                    item.SubItems.Add(INN)
                    item.SubItems.Add(KPP)
                    item.SubItems.Add(ClientRegId)
                    item.SubItems.Add(Country)
                    item.SubItems.Add(RegionCode)
                    item.SubItems.Add(Description)
                    item.SubItems.Add(ImporterShortName)
                    item.SubItems.Add(ImporterFullName)
                    item.SubItems.Add(INN_Importer)
                    item.SubItems.Add(KPP_Importer)
                    item.SubItems.Add(ClientRegId_Importer)
                    item.SubItems.Add(ImportCountry)
                    item.SubItems.Add(ImportRegionCode)
                    item.SubItems.Add(ImportDescription)
                Next
            End If
        Catch ex As System.Exception
            ErrorLogWrite(ex)
        End Try
    End Sub
    Private Sub LoadAmc()
        LVamc.Clear()
        LVamc.Columns.Clear()
        With LVamc
            .View = View.Details
            .CheckBoxes = False
            .GridLines = True
            .ShowGroups = True
            .FullRowSelect = True
            .Columns.Add("Номер порядковый")
            .Columns.Add("Марка", 1000)
        End With
        Dim AmcList As Dictionary(Of String, List(Of String)) = GetAmcListFromWaybill(LoadedTTNForAdvancedView)
        Dim i As Integer
        If AmcList.Count <> 0 Then
            i = 0
            For Each item In AmcList
                Dim grp As ListViewGroup = LVamc.Groups.Add(item.Key, item.Key)

                For Each str As String In item.Value
                    i += 1
                    Dim lvi As ListViewItem = LVamc.Items.Add(i)
                    lvi.Group = grp
                    lvi.SubItems.Add(str)
                Next
            Next
        End If
    End Sub
    Private Sub Form9_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub
    Private Sub Form9_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Form6.Show()
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'ПРИНЯТЬ НАКЛАДНУЮ
        If OfflineMode = False Then
            Try
                Dim Style As MsgBoxStyle
                Style = vbYesNo + vbInformation
                If MsgBox("Вы действительно хотите ПРИНЯТЬ накладную?", Style, "Внимание") = MsgBoxResult.Yes Then
                    SetStatus("Обработка запроса...")
                    Dim WaybillAnswer As String = ""
                    Dim Version As String = GetWayBill_Version(LoadedTTNForAdvancedView)
                    If Version = "WayBill" Then
                        WaybillAnswer = WayBillAct(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), True)
                    End If
                    If Version = "WayBill_v2" Then
                        WaybillAnswer = WayBillAct_v2(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), True)
                    End If
                    If Version = "WayBill_v3" Then
                        WaybillAnswer = WayBillAct_v3(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), True)
                    End If
                    If Version = "WayBill_v4" Then
                        WaybillAnswer = WayBillAct_v4(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), True)
                    End If
                    If WaybillAnswer = "" Or Mid(WaybillAnswer, 1, 5) = "error" Then
                        MsgBox(WaybillAnswer)
                        SetStateOperationsButtons(True)
                        ButtonNoWait.Enabled = False
                        TmrAnswer.Stop()
                        SetStatus("")
                    Else
                        WaitAnswer_GUID = WaybillAnswer
                        If FileIO.FileSystem.DirectoryExists(TTN_FolderRSA) = False Then FileIO.FileSystem.CreateDirectory(TTN_FolderRSA)
                        FileIO.FileSystem.WriteAllText(WaitAnswerWayBillAct_GUID_txt, WaitAnswer_GUID, False)
                        FileIO.FileSystem.WriteAllText(WaitAnswer_Operation_file, "Принята", False)


                        SetStateOperationsButtons(False)
                        ButtonNoWait.Enabled = True
                        TmrAnswer.Start()
                        SetStatus("Ожидание акта подтверждения накладной...")
                    End If
                End If
            Catch ex As System.Exception
                ErrorLogWrite(ex)
            End Try
        Else
            MessageBox.Show("В режиме ""Оффлайн"" запросы невозможны. Перезапустите программу и подключитесь к УТМ в режиме ""Онлайн""", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private Sub WriteTransitInfo(ByVal state As String)
        Dim xmlDoc As New XmlDocument
        Dim TransitInfo_file As String = Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-TransitInfo.xml"
        If FileIO.FileSystem.FileExists(TransitInfo_file) Then
            xmlDoc.Load(TransitInfo_file)
            For Each WayBillTransit As Xml.XmlElement In xmlDoc.GetElementsByTagName("WayBillTransit")
                For Each XmlElement As Xml.XmlElement In WayBillTransit
                    If XmlElement.Name = "Act" Then
                        XmlElement.FirstChild.Value = state
                    End If
                    If XmlElement.Name = "ActDate" Then
                        XmlElement.FirstChild.Value = CStr(Date.Now)
                    End If
                Next
            Next
            xmlDoc.Save(TransitInfo_file)
        Else
            FileIO.FileSystem.WriteAllText(TransitInfo_file, "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" + "<WayBillTransit>" + "<Act>" + "0" + "</Act>" + "<ActDate>" & "0" & "</ActDate>" + "</WayBillTransit>", False)
            xmlDoc.Load(TransitInfo_file)
            For Each WayBillTransit As Xml.XmlElement In xmlDoc.GetElementsByTagName("WayBillTransit")
                For Each XmlElement As Xml.XmlElement In WayBillTransit
                    If XmlElement.Name = "Act" Then
                        XmlElement.FirstChild.Value = state
                    End If
                    If XmlElement.Name = "ActDate" Then
                        XmlElement.FirstChild.Value = CStr(Date.Now)
                    End If
                Next
            Next
            xmlDoc.Save(TransitInfo_file)
        End If
    End Sub
    Private Sub TmrAnswer_Tick(sender As Object, e As EventArgs) Handles TmrAnswer.Tick
        If OfflineMode = False Then
            Dim Answer_from_base_RSA = New System.Xml.XmlDocument
            Dim ticket_status As Boolean = False
            Dim ticket_Conclusion As String = ""
            Dim ticket_Comments As String = ""
            Dim ticket_OperationComment As String = ""
            Dim ticket_OperationResult As String = ""
            Dim ticket_OperationName As String = ""
            Dim ticket_DocType As String = ""
            Dim ticket_ConfirmRepealWB As String = ""
            Dim Check_Content As String = ""
            Try
                Answer_from_base_RSA.Load(LocalHost & "/opt/out")
                Dim urls As Xml.XmlNodeList = Answer_from_base_RSA.GetElementsByTagName("url")
                For i = 0 To urls.Count - 1 Step 1
                    If urls.Item(i).Attributes.Count = 1 AndAlso urls.Item(i).Attributes(0).Name = "replyId" AndAlso (urls.Item(i).Attributes.Item(0).Value = WaitAnswer_GUID Or GetAtrib_Single(urls.Item(i).InnerText, "tc:RegID") = TTN_ID) Then

                        ticket_status = True
                        Check_Content = urls.Item(i).InnerText
                        If Get_XMLType(Check_Content) = "ns:Ticket" Then
                            ticket_DocType = GetAtrib_Single(Check_Content, "tc:DocType")
                            If ticket_DocType.ToUpper.Contains("WAYBILLACT") Then
                                ticket_Conclusion = GetAtrib_Single(Check_Content, "tc:Conclusion")
                                ticket_Comments = GetAtrib_Single(Check_Content, "tc:Comments")
                            End If
                            If ticket_DocType.ToUpper = "WAYBILL" Then
                                ticket_OperationName = GetAtrib_Single(Check_Content, "tc:OperationName")
                                ticket_OperationResult = GetTicketOperationResult(Check_Content, "tc:OperationResult")
                                ticket_OperationComment = GetAtrib_Single(Check_Content, "tc:OperationComment")
                            End If
                            If ticket_DocType.ToUpper.Contains("REQUESTREPEALWB") Then
                                ticket_Conclusion = GetAtrib_Single(Check_Content, "tc:Conclusion")
                                ticket_Comments = GetAtrib_Single(Check_Content, "tc:Comments")
                            End If
                        End If
                        If Get_XMLType(Check_Content) = "ns:ConfirmRepealWB" Then
                            ticket_DocType = "ConfirmRepealWB"
                            ticket_ConfirmRepealWB = GetAtrib_Single(Check_Content, "wt:Note")
                            ticket_status = True
                        End If
                    End If
                Next
                If ticket_status = True Then
                    'Накладная ПРОВОДКА ПРОВЕДЕНА
                    If (ticket_Conclusion = "Accepted") Or FileIO.FileSystem.FileExists(WaitAnswer_Repeal_file) Then
                        If ticket_OperationName = "Confirm" Then
                            If ticket_OperationResult = "Accepted" Then
                                Dim msg As String = ticket_Comments & vbCrLf & vbCrLf & ticket_OperationComment
                                If FileIO.FileSystem.FileExists(WaitAnswer_Operation_file) Then
                                    Dim Operation_Name As String = FileIO.FileSystem.ReadAllText(WaitAnswer_Operation_file)
                                    WriteTransitInfo(Operation_Name)
                                    SetStatus(Operation_Name)
                                Else
                                    WriteTransitInfo("Обработана")
                                    SetStatus("Обработана")
                                End If
                                TmrAnswer.Stop()
                                TmrAnswer.Enabled = False
                                SetStateOperationsButtons(False)
                                ButtonNoWait.Enabled = False
                                ButtonRepeal.Enabled = True
                                NoWaitAnswer()
                                MsgBox(msg)
                            End If
                            If ticket_OperationResult = "Rejected" Then
                                Dim msg As String = ticket_Comments & vbCrLf & vbCrLf & ticket_OperationComment
                                SetStateOperationsButtons(True)
                                TmrAnswer.Stop()
                                TmrAnswer.Enabled = False
                                ButtonNoWait.Enabled = False
                                NoWaitAnswer()
                                MsgBox(msg)
                            End If
                        End If
                        If ticket_OperationName = "UnConfirm" Then
                            If ticket_OperationResult = "Accepted" Then
                                Dim msg As String = ticket_Comments & vbCrLf & vbCrLf & ticket_OperationComment
                                If ticket_OperationComment.ToLower.Contains("отказана") Then
                                    WriteTransitInfo("Отказана")
                                    SetStatus("Отказана")
                                    TmrAnswer.Stop()
                                    TmrAnswer.Enabled = False
                                    SetStateOperationsButtons(False)
                                    ButtonNoWait.Enabled = False
                                    ButtonRepeal.Enabled = True
                                    NoWaitAnswer()
                                    MsgBox(msg)
                                End If
                                If ticket_OperationComment.ToLower.Contains("отменен") Then
                                    TmrAnswer.Stop()
                                    TmrAnswer.Enabled = False
                                    SetStateOperationsButtons(True)
                                    ButtonNoWait.Enabled = False
                                    Dim TransitInfo_file As String = Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-TransitInfo.xml"
                                    If FileIO.FileSystem.FileExists(TransitInfo_file) Then FileIO.FileSystem.DeleteFile(TransitInfo_file)
                                    If FileIO.FileSystem.FileExists(WaitAnswer_Repeal_file) Then FileIO.FileSystem.DeleteFile(WaitAnswer_Repeal_file)
                                    NoWaitAnswer()
                                    MsgBox(msg)
                                    SetStatus()
                                End If
                            End If
                            If ticket_OperationResult = "Rejected" Then
                                Dim msg As String = ticket_Comments & vbCrLf & vbCrLf & ticket_OperationComment
                                SetStateOperationsButtons(True)
                                TmrAnswer.Stop()
                                TmrAnswer.Enabled = False
                                ButtonNoWait.Enabled = False
                                NoWaitAnswer()
                                MsgBox(msg)
                            End If
                        End If
                        If ticket_DocType.ToUpper.Contains("REQUESTREPEALWB") And ticket_OperationName = "" Then
                            If Not FileIO.FileSystem.FileExists(WaitAnswer_Repeal_file) Then
                                FileIO.FileSystem.WriteAllText(WaitAnswer_Repeal_file, "", False)
                                SetStatus("Ожидание распроведения от поставщика...")
                            End If
                        End If
                    End If


                    If ticket_Conclusion = "Rejected" Then
                        If ticket_Comments.StartsWith("Вами уже высылался акт на данную ТТН") Then
                            If FileIO.FileSystem.FileExists(WaitAnswer_Operation_file) Then
                                Dim Operation_Name As String = FileIO.FileSystem.ReadAllText(WaitAnswer_Operation_file)
                                WriteTransitInfo("Обработана ранее (" & Operation_Name & "?)")
                            Else
                                WriteTransitInfo("Обработана ранее")
                            End If
                            SetStateOperationsButtons(False)
                        Else
                            SetStateOperationsButtons(True)
                        End If
                        TmrAnswer.Stop()
                        TmrAnswer.Enabled = False
                        ButtonNoWait.Enabled = False
                        NoWaitAnswer()
                        MsgBox(ticket_Comments)
                    End If
                    'Накладная ОТМЕНА ПРОВЕДЕНИЯ
                    If ticket_DocType = "ConfirmRepealWB" Then
                        TmrAnswer.Stop()
                        TmrAnswer.Enabled = False
                        ButtonNoWait.Enabled = False
                        ButtonRepeal.Enabled = True
                        NoWaitAnswer()
                        If FileIO.FileSystem.FileExists(WaitAnswer_Repeal_file) Then FileIO.FileSystem.DeleteFile(WaitAnswer_Repeal_file)
                        MsgBox(ticket_ConfirmRepealWB)
                        SetStatus()
                    End If
                End If
            Catch ex As System.SystemException
                ErrorLogWrite(ex)
                ' The timer waits while the box is up, so that no second box opens over it.
                Dim Polling As Boolean = TmrAnswer.Enabled
                TmrAnswer.Stop()
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Ошибка!")
                TmrAnswer.Enabled = Polling
            End Try
        End If
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If OfflineMode = False Then
            Try
                Dim Style As MsgBoxStyle
                Style = vbYesNo + vbInformation
                If MsgBox("Вы действительно хотите ОТКАЗАТЬСЯ от накладной?", Style, "Внимание") = MsgBoxResult.Yes Then
                    SetStatus("Обработка запроса...")
                    Dim WaybillAnswer As String = ""
                    Dim Version As String = GetWayBill_Version(LoadedTTNForAdvancedView)
                    If Version = "WayBill" Then
                        WaybillAnswer = WayBillAct(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), False)
                    End If
                    If Version = "WayBill_v2" Then
                        WaybillAnswer = WayBillAct_v2(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), False)
                    End If
                    If Version = "WayBill_v3" Then
                        WaybillAnswer = WayBillAct_v3(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), False)
                    End If
                    If Version = "WayBill_v4" Then
                        WaybillAnswer = WayBillAct_v4(LocalHost, GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId"), False)
                    End If
                    If WaybillAnswer = "" Or Mid(WaybillAnswer, 1, 5) = "error" Then
                        MsgBox("Отправка акта не удалась: " & WaybillAnswer)
                        SetStateOperationsButtons(True)
                        TmrAnswer.Stop()
                        SetStatus("")
                    Else
                        WaitAnswer_GUID = WaybillAnswer
                        If FileIO.FileSystem.DirectoryExists(TTN_FolderRSA) = False Then FileIO.FileSystem.CreateDirectory(TTN_FolderRSA)
                        FileIO.FileSystem.WriteAllText(WaitAnswerWayBillAct_GUID_txt, WaitAnswer_GUID, False)
                        FileIO.FileSystem.WriteAllText(WaitAnswer_Operation_file, "Отказана", False)


                        SetStateOperationsButtons(False)
                        ButtonNoWait.Enabled = True
                        TmrAnswer.Start()
                        SetStatus("Ожидание акта отказа накладной...")

                    End If
                End If
            Catch ex As System.Exception
                ErrorLogWrite(ex)
            End Try
        Else
            MessageBox.Show("В режиме ""Оффлайн"" запросы невозможны. Перезапустите программу и подключитесь к УТМ в режиме ""Онлайн""", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private Sub ButtonRepeal_Click(sender As Object, e As EventArgs) Handles ButtonRepeal.Click 'ОТМЕНА ПРОВЕДЕНИЯ
        If OfflineMode = False Then
            Try
                Dim Style As MsgBoxStyle
                Style = vbYesNo + vbCritical + vbDefaultButton2

                If MsgBox("Вы действительно хотите ОТМЕНИТЬ ПРОВЕДЕНИЕ накладной?", Style, "Внимание!") = MsgBoxResult.Yes Then
                    SetStatus("Обработка запроса...")
                    Dim TTN_ID = GetAtrib_Single(Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-FormBRegInfo.xml", "wbr:WBRegId")
                    Dim WaybillAnswer As String = RequestRepealWB(LocalHost, TTN_ID)
                    If WaybillAnswer = "" Or Mid(WaybillAnswer, 1, 5) = "error" Then
                        TmrAnswer.Stop()
                        MsgBox("Отправка акта не удалась: " & WaybillAnswer)
                        ButtonRepeal.Enabled = True
                        SetStatus("")
                    Else
                        WaitAnswer_GUID = WaybillAnswer
                        If FileIO.FileSystem.DirectoryExists(TTN_FolderRSA) = False Then FileIO.FileSystem.CreateDirectory(TTN_FolderRSA)
                        FileIO.FileSystem.WriteAllText(WaitAnswerWayBillAct_GUID_txt, WaitAnswer_GUID, False)
                        ButtonRepeal.Enabled = False
                        TmrAnswer.Start()
                        SetStatus("Ожидание отмены проведения накладной...")
                    End If
                End If
            Catch ex As System.Exception
                ErrorLogWrite(ex)
            End Try

        Else
            MessageBox.Show("В режиме ""Оффлайн"" запросы невозможны. Перезапустите программу и подключитесь к УТМ в режиме ""Онлайн""", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If OfflineMode = False Then
            FormDivisive.Show()
            Me.Hide()
        Else
            MessageBox.Show("В режиме ""Оффлайн"" запросы невозможны. Перезапустите программу и подключитесь к УТМ в режиме ""Онлайн""", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Form11.ShowDialog(Me)
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        If OfflineMode = False Then
            FormVozvrat.Show()
            Me.Hide()
        Else
            MessageBox.Show("В режиме ""Оффлайн"" запросы невозможны. Перезапустите программу и подключитесь к УТМ в режиме ""Онлайн""", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private sortColumn As Integer = -1
    Private Sub LV_ColumnClick(ByVal sender As Object, _
ByVal e As ColumnClickEventArgs) Handles LV.ColumnClick

        If e.Column <> sortColumn Then
            ' Set the sort column to the new column.
            sortColumn = e.Column

            ' Set the sort order to ascending by default.
            LV.Sorting = SortOrder.Ascending
        Else
            ' Determine what the last sort order was and change it.
            If LV.Sorting = SortOrder.Ascending Then
                LV.Sorting = SortOrder.Descending
            Else
                LV.Sorting = SortOrder.Ascending
            End If
        End If

        ' Set the ListViewItemSorter property to a new ListViewItemComparer
        ' object.
        LV.ListViewItemSorter = New ListViewItemComparer(e.Column, _
         LV.Sorting)


    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ContextMenuStrip1.Show(Button7, New System.Drawing.Point(0, Button7.Height))
    End Sub

    Public Sub saveExcelFile(ByVal FileName As String)
        Dim excel As Object
        excel = CreateObject("Excel.Application")
        excel.screenupdating = True
        excel.Visible = False
        'get a new workbook.
        Dim wb As Object = excel.workbooks.add

        For i As Integer = 0 To LV.Columns.Count - 1 Step 1
            excel.workbooks(1).worksheets(1).cells(1, i + 1).value = LV.Columns(i).Text
            excel.workbooks(1).worksheets(1).cells(1, i + 1).Font.Bold = True
        Next
        excel.workbooks(1).worksheets(1).Columns("A:I").EntireColumn.AutoFit()
        For item As Integer = 1 To LV.Items.Count Step 1
            Application.DoEvents()
            SetStatus("Выгрузка в " & FileName & " - " & item & " из " & LV.Items.Count)
            excel.workbooks(1).worksheets(1).Columns.range("B" & item + 1 & ":" & "AA" & item).NumberFormatLocal = "@"
            For i As Integer = 0 To LV.Items(item - 1).SubItems.Count - 1 Step 1
                excel.workbooks(1).worksheets(1).cells(item + 1, i + 1).value = LV.Items(item - 1).SubItems(i).Text
            Next
        Next


        Try
            excel.DisplayAlerts = 0
            wb.SaveAs(FileName)
        Catch ex As Exception
            ErrorLogWrite(ex)
            Throw
        Finally
            excel.Workbooks.Close()
            excel.quit()
            excel.DisplayAlerts = 1
            excel = Nothing
        End Try

    End Sub
    Public Sub saveMarksExcelFile(ByVal FileName As String)
        Dim excel As Object
        excel = CreateObject("Excel.Application")
        excel.screenupdating = True
        excel.Visible = False
        'get a new workbook.
        Dim wb As Object = excel.workbooks.add

        For i As Integer = 0 To LVamc.Columns.Count - 1 Step 1
            excel.workbooks(1).worksheets(1).cells(1, i + 1).value = LVamc.Columns(i).Text
            excel.workbooks(1).worksheets(1).cells(1, i + 1).Font.Bold = True
            excel.workbooks(1).worksheets(1).rows(2).EntireColumn.AutoFit()
        Next
        excel.workbooks(1).worksheets(1).cells(1, 3).value = "F2RegId"
        excel.workbooks(1).worksheets(1).cells(1, 3).Font.Bold = True
        excel.workbooks(1).worksheets(1).Columns("A:I").EntireColumn.AutoFit()
        For item As Integer = 1 To LVamc.Items.Count Step 1
            Application.DoEvents()
            SetStatus("Выгрузка в " & FileName & " - " & item & " из " & LVamc.Items.Count)
            For i As Integer = 0 To LVamc.Items(item - 1).SubItems.Count - 1 Step 1
                excel.workbooks(1).worksheets(1).Columns.range("B" & item + 1 & ":" & "AA" & item).NumberFormatLocal = "@"
                excel.workbooks(1).worksheets(1).cells(item + 1, i + 1).value = LVamc.Items(item - 1).SubItems(i).Text
                excel.workbooks(1).worksheets(1).cells(item + 1, i + 2).value = LVamc.Items(item - 1).Group.Name
            Next
        Next


        Try
            excel.DisplayAlerts = 0
            wb.SaveAs(FileName)
        Catch ex As Exception
            ErrorLogWrite(ex)
            SetStatus("")
            Throw
        Finally
            excel.Workbooks.Close()
            excel.quit()
            excel.DisplayAlerts = 1
            excel = Nothing
        End Try

    End Sub

    Public Sub saveFreeOffice(ByVal FileName As String)
        saveFreeOfficeList(FileName, LV, False)
    End Sub
    Public Sub saveMarksFreeOffice(ByVal FileName As String)
        saveFreeOfficeList(FileName, LVamc, True)
    End Sub
    ''' <summary>
    ''' The OpenOffice/LibreOffice twin of saveExcelFile and saveMarksExcelFile: the list's header
    ''' row in bold and its rows (each row of marks followed by its group's name, the F2RegId) in
    ''' the first sheet of a new Calc document, stored as .ods at FileName.
    ''' </summary>
    Private Sub saveFreeOfficeList(ByVal FileName As String, ByVal List As ListView, ByVal WithGroup As Boolean)
        Dim ServiceManager As Object = CreateObject("com.sun.star.ServiceManager")
        Dim Desktop As Object = ServiceManager.createInstance("com.sun.star.frame.Desktop")
        Dim Document As Object = Desktop.loadComponentFromURL("private:factory/scalc", "_blank", 0, New Object() {MakePropertyValue(ServiceManager, "Hidden", True)})
        Dim Sheet As Object = Document.getSheets().getByIndex(0)
        Dim Header As New List(Of String)
        For Each Column As ColumnHeader In List.Columns
            Header.Add(Column.Text)
        Next
        If WithGroup Then Header.Add("F2RegId")
        For i As Integer = 0 To Header.Count - 1 Step 1
            Sheet.getCellByPosition(i, 0).setString(Header(i))
            Sheet.getCellByPosition(i, 0).CharWeight = 150
        Next
        For item As Integer = 1 To List.Items.Count Step 1
            Application.DoEvents()
            SetStatus("Выгрузка в " & FileName & " - " & item & " из " & List.Items.Count)
            Dim Row As ListViewItem = List.Items(item - 1)
            For i As Integer = 0 To Row.SubItems.Count - 1 Step 1
                Sheet.getCellByPosition(i, item).setString(Row.SubItems(i).Text)
            Next
            If WithGroup Then Sheet.getCellByPosition(Row.SubItems.Count, item).setString(Row.Group.Name)
        Next
        Try
            Document.storeToURL(New Uri(FileName).AbsoluteUri, New Object() {MakePropertyValue(ServiceManager, "FilterName", "calc8")})
        Catch ex As Exception
            ErrorLogWrite(ex)
            SetStatus("")
            Throw
        Finally
            Document.close(True)
        End Try
    End Sub

    Private Sub MicrosoftOfficeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MicrosoftOfficeToolStripMenuItem.Click
        Try
            If GetExcelVersion() <> "" Then
                Dim saveFileDialog1 As New SaveFileDialog()
                saveFileDialog1.Filter = "Файл Excel (*.xlsx)|*.xlsx|" & "Файл Excel (*.xls)|*.xls"
                saveFileDialog1.Title = "Сохранить список как файл Microsoft Excel"
                saveFileDialog1.FileName = ToAcceptedFileName(Me.Text)
                If saveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    If saveFileDialog1.FileName <> "" Then
                        saveExcelFile(saveFileDialog1.FileName)
                        MsgBox("Выгрузка завершена")
                        SetStatus()
                    End If
                End If
            Else
                MsgBox("Не установлен пакет Microsoft Office, выгрузка невозможна", MsgBoxStyle.Critical, "Внимание!")
            End If
        Catch ex As Exception
            ErrorLogWrite(ex)
            MsgBox("Выгрузка выполнена с ошибками: " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Внимание!")
            SetStatus()
        End Try

    End Sub

    Private Sub OpenOfficeLibreOfficeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenOfficeLibreOfficeToolStripMenuItem.Click
        Try
            If GetLibreOfficeVersion() <> "" Or GetOpenOfficeVersion() <> "" Then

                Dim saveFileDialog1 As New SaveFileDialog()
                saveFileDialog1.Filter = "Файл OpenDocument Spreadsheet|*.ods"

                saveFileDialog1.Title = "Сохранить список как файл OpenOffice/LibreOffice "
                saveFileDialog1.FileName = ToAcceptedFileName(Me.Text)
                If saveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    If saveFileDialog1.FileName <> "" Then
                        saveFreeOffice(saveFileDialog1.FileName)
                        MsgBox("Выгрузка завершена")
                        SetStatus()
                    End If
                End If
            Else
                MsgBox("Не установлен пакет OpenOffice или LibreOffice, выгрузка невозможна", MsgBoxStyle.Critical, "Внимание!")

            End If
        Catch ex As Exception
            ErrorLogWrite(ex)
            MsgBox("Выгрузка выполнена с ошибками: " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Внимание!")
            SetStatus()

        End Try
    End Sub

    Private Sub ButtonNoWait_Click(sender As Object, e As EventArgs) Handles ButtonNoWait.Click
        Dim Style As MsgBoxStyle
        Style = vbYesNo + vbInformation
        If MsgBox("Вы действительно хотите СБРОСИТЬ ОЖИДАНИЕ ответа по накладной?", Style, "Внимание") = MsgBoxResult.Yes Then
            SetStateOperationsButtons(True)
            NoWaitAnswer()
            SetStatus()
            Dim TransitInfo_file As String = Strings.Left(LoadedTTNForAdvancedView, LoadedTTNForAdvancedView.Length - 4) & "-TransitInfo.xml"
            If FileIO.FileSystem.FileExists(TransitInfo_file) Then FileIO.FileSystem.DeleteFile(TransitInfo_file)
            If FileIO.FileSystem.FileExists(WaitAnswer_Repeal_file) Then FileIO.FileSystem.DeleteFile(WaitAnswer_Repeal_file)
        End If
    End Sub
    Private Sub NoWaitAnswer()
        On Error Resume Next
        If FileIO.FileSystem.FileExists(WaitAnswerWayBillAct_GUID_txt) Then
            TmrAnswer.Enabled = False
            TmrAnswer.Stop()
            FileIO.FileSystem.DeleteFile(WaitAnswerWayBillAct_GUID_txt)
            If FileIO.FileSystem.FileExists(WaitAnswer_Operation_file) Then FileIO.FileSystem.DeleteFile(WaitAnswer_Operation_file)
            WaitAnswer_GUID = ""
        End If
    End Sub
    Public Sub SetStateOperationsButtons(ByVal OnOrOff As Boolean)
        Button1.Enabled = OnOrOff
        Button2.Enabled = OnOrOff
        Button3.Enabled = OnOrOff
    End Sub

    Private Sub МаркиMicrosoftOfficeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles МаркиMicrosoftOfficeToolStripMenuItem.Click
        Try
            If GetExcelVersion() <> "" Then
                Dim saveFileDialog1 As New SaveFileDialog()
                saveFileDialog1.Filter = "Файл Excel (*.xlsx)|*.xlsx|" & "Файл Excel (*.xls)|*.xls"
                saveFileDialog1.Title = "Сохранить список марок как файл Microsoft Excel"
                saveFileDialog1.FileName = ToAcceptedFileName(Me.Text & " (марки)")
                If saveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    If saveFileDialog1.FileName <> "" Then
                        saveMarksExcelFile(saveFileDialog1.FileName)
                        MsgBox("Выгрузка завершена")
                        SetStatus()
                    End If
                End If
            Else
                MsgBox("Не установлен пакет Microsoft Office, выгрузка невозможна", MsgBoxStyle.Critical, "Внимание!")
            End If
        Catch ex As Exception
            ErrorLogWrite(ex)
            MsgBox("Выгрузка выполнена с ошибками: " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Внимание!")
            SetStatus()

        End Try
    End Sub

    Private Sub МаркиOpenOfficeLibreOffceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles МаркиOpenOfficeLibreOffceToolStripMenuItem.Click
        Try
            If GetLibreOfficeVersion() <> "" Or GetOpenOfficeVersion() <> "" Then

                Dim saveFileDialog1 As New SaveFileDialog()
                saveFileDialog1.Filter = "Файл OpenDocument Spreadsheet|*.ods"

                saveFileDialog1.Title = "Сохранить список марок как файл OpenOffice/LibreOffice "
                saveFileDialog1.FileName = ToAcceptedFileName(Me.Text & " (марки)")
                If saveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    If saveFileDialog1.FileName <> "" Then
                        saveMarksFreeOffice(saveFileDialog1.FileName)
                        MsgBox("Выгрузка завершена")
                        SetStatus()
                    End If
                End If
            Else
                MsgBox("Не установлен пакет OpenOffice или LibreOffice, выгрузка невозможна", MsgBoxStyle.Critical, "Внимание!")

            End If
        Catch ex As Exception
            ErrorLogWrite(ex)
            MsgBox("Выгрузка выполнена с ошибками: " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Внимание!")

        End Try
    End Sub
End Class
