''' <summary>
''' Lists the positions of one archived справка Б and sends a priced write-off act for the checked
''' rows to the local UTM service, then waits for its ticket. Load fills the list through LoadFormB,
''' and the user edits quantity and price cells by double-clicking. Button1_Click checks the prices
''' and calls ActWriteOffWithPrice, which fills the template, saves and archives it, posts it, and
''' returns the text of the reply's url element. That value is kept both in WaitAnswerGUID_Off and
''' in WaitOff.txt, so TmrAnswer_Tick can poll /opt/out for the matching replyId, and a reopened
''' form resumes waiting. While WaitOff.txt exists, Button1 acts as the cancel button.
''' </summary>
Public Class FormWriteOffBeer
    ''' <summary>
    ''' Identifies the request being waited for; it is empty when nothing is pending. It is compared
    ''' with each replyId attribute in /opt/out and mirrored in WaitOff.txt.
    ''' </summary>
    Public WaitAnswerGUID_Off As String = ""
    ''' <summary>
    ''' Records whether Button2 last checked every row. False means the next click checks all rows;
    ''' true means it unchecks them.
    ''' </summary>
    Dim IsPressedChecked As Boolean = False
    ''' <summary>
    ''' Holds Button1's normal caption, saved only when Load resumes a pending wait. It is restored
    ''' when the wait ends or is cancelled.
    ''' </summary>
    Private DefTextButton1 As String
    ''' <summary>
    ''' Holds the form title captured at load. SetStatus appends its status text to this value.
    ''' </summary>
    Public msg_norm As String = ""
    ''' <summary>
    ''' Starts at -1, which matches no column, so the first click on any header sorts ascending.
    ''' </summary>
    Private sortColumn As Integer = -1
    ''' <summary>
    ''' Points to the справка Б XML that LoadFormB reads. It is built once at load from RSA and
    ''' FormBForAdvancedView.
    ''' </summary>
    Dim FormBPath As String
    ''' <summary>
    ''' Shows its hint over the whole list. LV_MouseMove hides it away from the editable cells.
    ''' </summary>
    Dim tooltip As New ToolTip()


    Private Sub FormWriteOffBeer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The title is captured before any SetStatus call, because SetStatus rebuilds Me.Text from
        ' msg_norm.
        msg_norm = Me.Text
        FormBPath = PathCon("db\Archived FormB\" & RSA & "\") & FormBForAdvancedView & ".xml"
        LoadFormB()

        ' The write-off types offered to the user. ActWriteOff and ActWriteOffWithPrice copy the
        ' chosen text into the act's TypeWriteOff element.
        ComboBox1.Items.Add("Пересортица")
        ComboBox1.Items.Add("Недостача")
        ComboBox1.Items.Add("Уценка")
        ComboBox1.Items.Add("Порча")
        ComboBox1.Items.Add("Потери")
        ComboBox1.Items.Add("Проверки")
        ComboBox1.Items.Add("Арест")
        ComboBox1.Items.Add("Иные цели")

        ComboBox1.Items.Add("Реализация")
        ComboBox1.Items.Add("Производственные потери")

        ComboBox1.Text = "Реализация"




        ' A leftover WaitOff.txt means an act was sent earlier without a final answer. Waiting
        ' resumes with its saved id, and Button1 turns into the cancel-and-new-request button.
        If FileIO.FileSystem.FileExists(GlobalRSAFolder & "\WaitOff.txt") Then
            WaitAnswerGUID_Off = FileIO.FileSystem.ReadAllText(GlobalRSAFolder & "\WaitOff.txt")
            TmrAnswer.Enabled = True
            DefTextButton1 = Button1.Text
            Button1.Text = strCancelAndNewRequest
            Button1.ForeColor = Color.Red
            SetStatus("Ожидание списания...")
            ' Polls once right away, so an answer that is already available is shown without
            ' waiting for the first interval.
            Call TmrAnswer_Tick(Me, e)
        End If

        ' Delays are in milliseconds: the hint appears after 750 ms, stays for 5 s and reappears
        ' after 500 ms.
        tooltip.AutoPopDelay = 5000
        tooltip.InitialDelay = 750
        tooltip.ReshowDelay = 500
        tooltip.ShowAlways = True
        tooltip.IsBalloon = True
        tooltip.SetToolTip(LV, "Двойной клик для изменения")

    End Sub

    ''' <summary>
    ''' Lists the positions of the справка Б document at FormBPath: each element holding a Product
    ''' and a Quantity is a row, read by LocalName as Form9.LoadWayBill reads. The справка Б is the
    ''' position's F2RegId (or InformF2RegId), else FormBForAdvancedView; the sale price starts at "0".
    ''' </summary>
    Private Sub LoadFormB()
        Try
            ' Clear also removes the columns, so they are added again here. Other methods rely on
            ' this column order: 4 is quantity, 5 is справка Б and 6 is sale price.
            LV.Clear()
            With LV
                .View = View.Details
                .CheckBoxes = True
                .FullRowSelect = True
                .Columns.Add("№", 30)
                .Columns.Add("Наименование", 400)
                .Columns.Add("Алкокод", 150)
                .Columns.Add("Объём", 70)
                .Columns.Add("Количество", 100)
                .Columns.Add("Справка Б", 150)
                .Columns.Add("Цена продажи", 100)
            End With
            ' With no archived file the list keeps its headers and stays empty, so there is
            ' nothing to check or send.
            If Not FileIO.FileSystem.FileExists(FormBPath) Then Exit Sub
            Dim xmlDoc As New Xml.XmlDocument
            xmlDoc.Load(FormBPath)
            For Each Position As Xml.XmlElement In xmlDoc.SelectNodes("//*[*[local-name()='Product'] and *[local-name()='Quantity']]")
                Dim Name As String = ""
                Dim AlcCode As String = ""
                Dim Capacity As String = ""
                Dim Quantity As String = ""
                Dim F2RegId As String = FormBForAdvancedView
                For Each ChildNode As Xml.XmlNode In Position.ChildNodes
                    If ChildNode.LocalName = "Quantity" Then Quantity = ChildNode.InnerText
                    If ChildNode.LocalName = "Product" Then
                        For Each ChildChildNode As Xml.XmlNode In ChildNode
                            If ChildChildNode.LocalName = "FullName" Then Name = ChildChildNode.InnerText
                            If ChildChildNode.LocalName = "AlcCode" Then AlcCode = ChildChildNode.InnerText
                            If ChildChildNode.LocalName = "Capacity" Then Capacity = ChildChildNode.InnerText
                        Next
                    End If
                Next
                Dim RegId As Xml.XmlNode = Position.SelectSingleNode(".//*[local-name()='F2RegId' or local-name()='InformF2RegId']")
                If RegId IsNot Nothing Then F2RegId = RegId.InnerText
                ' The row text is a 1-based running number, so the third position read gets "3".
                ' Sorting moves this number along with its row.
                Dim item As ListViewItem = LV.Items.Add(LV.Items.Count + 1)
                item.SubItems.Add(Name)
                item.SubItems.Add(AlcCode)
                item.SubItems.Add(Capacity)
                item.SubItems.Add(Quantity)
                item.SubItems.Add(F2RegId)
                ' "0" is the exact text that Button1_Click treats as a missing price, so each row
                ' must be edited before sending.
                item.SubItems.Add("0")
            Next
        Catch ex As Exception
            ' A load or parse error is only logged. Rows added before the error stay in the list.
            ErrorLogWrite(ex)
        End Try
    End Sub

    Private Sub FormWriteOffBeer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' FormClosed runs after FormClosing, which has already disposed the list and the form. Any
        ' exception from repeating that work is logged, and Form2 is shown again only if no
        ' exception occurs first.
        Try
            Me.LV.Clear()
            Me.LV.Dispose()
            Me.Dispose()
            Form2.Show()
        Catch ex As Exception
            ErrorLogWrite(ex)
        End Try
    End Sub

    Private Sub FormWriteOffBeer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Frees the list and the form while closing. Errors are logged and the close continues.
        Try
            Me.LV.Clear()
            Me.LV.Dispose()
            Me.Dispose()
        Catch ex As Exception
            ErrorLogWrite(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Has two modes chosen by WaitOff.txt: with no pending request it sends a new act, and with
    ''' one it offers to drop the wait.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        If Not FileIO.FileSystem.FileExists(GlobalRSAFolder & "\WaitOff.txt") Then

            ' At least one checked row is required; otherwise the user is only told to check some
            ' rows.
            If LV.CheckedItems.Count <> 0 Then

                For index As Integer = 0 To LV.CheckedItems.Count - 1
                    ' Any checked row whose price cell still reads exactly "0" stops the whole
                    ' send before any act number is taken.
                    If LV.CheckedItems.Item(index).SubItems(6).Text = "0" Then  'Проверка наличия Цены Продажи
                        MsgBox("Не указана цена продажи! Отправка запрещена!", MsgBoxStyle.Critical, "Внимание!")
                        Exit Sub
                    End If
                Next

                Dim msgBadBarcode As String = ""
                If MsgBox("Списать данные позиции (" & LV.CheckedItems.Count & ") с Первого и Третьего Регистра?" & vbCrLf & vbCrLf & msgBadBarcode, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    SetStatus("Обработка запроса...")
                    Dim ActWriteOffAnswer = ActWriteOffWithPrice(LocalHost)
                    ' ActWriteOffWithPrice gives Nothing when offline, when a number fails to
                    ' parse or when an exception occurs. It gives an empty string when the reply
                    ' has neither url nor error, and VB string comparison treats both as equal to
                    ' Nothing, so all these cases land here.
                    If Mid(ActWriteOffAnswer, 1, 5) = "error" Or ActWriteOffAnswer = Nothing Then
                        MsgBox(ActWriteOffAnswer)
                        Button1.Enabled = True
                        TmrAnswer.Stop()
                        SetStatus()
                    Else
                        ' Success: the returned id is kept in memory and in WaitOff.txt, so the
                        ' wait survives closing the form. Button1 stays disabled until an answer
                        ' arrives.
                        WaitAnswerGUID_Off = ActWriteOffAnswer
                        FileIO.FileSystem.WriteAllText(GlobalRSAFolder & "\WaitOff.txt", WaitAnswerGUID_Off, False)
                        Button1.Enabled = False
                        TmrAnswer.Start()
                        SetStatus("Ожидание списания...")
                    End If
                End If

            Else
                MsgBox("Отметьте необходимую продукцию", MsgBoxStyle.Information)
            End If

        Else
            ' Cancelling clears only local state: the timer, the id, WaitOff.txt and the button's
            ' caption and colour. The act already sent is left as it is.
            If MsgBox(strCancelAndNewRequestWarning, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Внимание!") = MsgBoxResult.Yes Then
                TmrAnswer.Stop()
                TmrAnswer.Enabled = False
                WaitAnswerGUID_Off = ""
                Button1.Enabled = True
                If FileIO.FileSystem.FileExists(GlobalRSAFolder & "\WaitOff.txt") Then
                    FileIO.FileSystem.DeleteFile(GlobalRSAFolder & "\WaitOff.txt")
                End If
                Me.Button1.Text = DefTextButton1
                Me.Button1.ForeColor = Color.Black
                SetStatus()
            End If

        End If

    End Sub

    Private Sub LV_KeyDown(sender As Object, e As KeyEventArgs) Handles LV.KeyDown

    End Sub

    Private Sub LV_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LV.MouseDoubleClick

    End Sub



    ''' <summary>
    ''' Builds a write-off act from the same template that ActWriteOffWithPrice uses, without
    ''' prices. Quantity is set to the number of checked rows, and the first MarkCodeInfo is filled
    ''' with one element per checked row. It saves, archives and posts the act the same way and
    ''' returns the url or "error: …" text, or Nothing.
    ''' </summary>
    Function ActWriteOff(url) As String
        Try
            Dim NewActNumber As String = ""
            Dim XmlB As New Xml.XmlDocument
            Dim Xml_file As String = "templates\ActWriteOff_v3_beer.xml"
            Dim SendingXmlFilePath As String = "request_files\ActWriteOff_v3_beer.xml"
            XmlB.Load(Xml_file)

            ' Every FSRAR_ID element in the template is set to RSA.
            For Each FSRAR_ID As Xml.XmlElement In XmlB.GetElementsByTagName("FSRAR_ID")
                FSRAR_ID.FirstChild.Value = RSA
            Next

            ' The act number comes from OffCount in ActWriteOff_From.xml, which is incremented and
            ' saved before sending, so a failed send still uses up a number. For example, OffCount
            ' 7 gives act 8 and leaves 8 in the file. A missing file is created with 0, so the
            ' first act is 1. The counter advances once for each ActNumber element in the
            ' template.
            For Each ActNumber As Xml.XmlElement In XmlB.GetElementsByTagName("ActNumber")
                Dim RSA_Xml As New Xml.XmlDocument
                If FileIO.FileSystem.FileExists(GlobalRSAFolder & "\ActWriteOff_From.xml") Then
                    RSA_Xml.Load(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    For Each Count As Xml.XmlElement In RSA_Xml.GetElementsByTagName("OffCount")
                        ' String plus integer is added numerically in VB, so "7" + 1 gives 8, not
                        ' "71".
                        NewActNumber = Count.FirstChild.Value + 1
                        Count.FirstChild.Value = NewActNumber
                    Next
                    RSA_Xml.Save(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    ActNumber.FirstChild.Value = NewActNumber
                Else
                    FileIO.FileSystem.WriteAllText(GlobalRSAFolder & "\ActWriteOff_From.xml", "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?><OffCount>0</OffCount>", False)
                    RSA_Xml.Load(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    For Each Count As Xml.XmlElement In RSA_Xml.GetElementsByTagName("OffCount")
                        NewActNumber = Count.FirstChild.Value + 1
                        Count.FirstChild.Value = NewActNumber
                    Next
                    RSA_Xml.Save(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    ActNumber.FirstChild.Value = NewActNumber
                End If
            Next

            ' A fresh GUID goes into the first child of each ActWriteOff_v3, so the template must
            ' keep the identifier first. An empty ComboBox1 leaves the template's own TypeWriteOff
            ' text in place.
            For Each ActWriteOff_v3 As Xml.XmlElement In XmlB.GetElementsByTagName("ActWriteOff_v3")
                ActWriteOff_v3.FirstChild.InnerText = Guid.NewGuid.ToString
                For Each ActWriteOff_v3_Header As Xml.XmlElement In ActWriteOff_v3
                    If ComboBox1.Text <> "" Then
                        If ActWriteOff_v3_Header.Name = "Header" Then
                            For Each TypeWriteOff As Xml.XmlElement In ActWriteOff_v3_Header
                                If TypeWriteOff.Name = "TypeWriteOff" Then
                                    TypeWriteOff.InnerText = ComboBox1.Text
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            Next

            ' Builds the date as year-month-day with zero padding, so month 3 and day 5 become
            ' "03" and "05".
            Dim Date_t As Date = DateTimePicker1.Value
            Dim Year = Date_t.Date.Year.ToString
            Dim Month = Date_t.Month.ToString
            Dim Day = Date_t.Date.Day.ToString
            If Month.Length < 2 Then
                Month = "0" & Month
            End If
            If Day.Length < 2 Then
                Day = "0" & Day
            End If

            Dim IssueDate As String = Year & "-" & Month & "-" & Day
            For Each ActDate As Xml.XmlElement In XmlB.GetElementsByTagName("ActDate")
                ActDate.FirstChild.Value = IssueDate
            Next

            For Each F2RegId As Xml.XmlElement In XmlB.GetElementsByTagName("F2RegId")
                F2RegId.FirstChild.Value = FormBForAdvancedView
            Next

            ' Every Quantity element receives the count of checked rows, not any quantity cell.
            For Each Quantity As Xml.XmlElement In XmlB.GetElementsByTagName("Quantity")
                Quantity.FirstChild.Value = LV.CheckedItems.Count
            Next

            For Each F2RegId As Xml.XmlElement In XmlB.GetElementsByTagName("F2RegId")
                F2RegId.FirstChild.Value = FormBForAdvancedView
            Next

            Dim MarkCodeInfos As Xml.XmlNodeList = XmlB.GetElementsByTagName("MarkCodeInfo")

            ' Only the first MarkCodeInfo is rebuilt. Its first child supplies the element name
            ' before RemoveAll clears its children and attributes, and new elements are created
            ' with the "ce" prefix in the CommonV3 namespace.
            For Each MarkCodeInfo As Xml.XmlElement In MarkCodeInfos
                Dim xmlMark As Xml.XmlElement = MarkCodeInfo.FirstChild
                MarkCodeInfo.RemoveAll()
                For q = 0 To LV.CheckedItems.Count - 1
                    Dim xmlMark_new As Xml.XmlElement = XmlB.CreateElement("ce", xmlMark.LocalName, "http://fsrar.ru/WEGAIS/CommonV3")

                    xmlMark_new.InnerText = LV.CheckedItems.Item(q).SubItems(1).Text

                    MarkCodeInfo.AppendChild(xmlMark_new)
                Next

                Exit For
            Next

            ' The request file is rewritten for every act, so it always holds the latest one sent.
            If FileIO.FileSystem.FileExists(SendingXmlFilePath) Then
                FileIO.FileSystem.DeleteFile(SendingXmlFilePath)
                XmlB.Save(SendingXmlFilePath)
            Else
                XmlB.Save(SendingXmlFilePath)
            End If

            Dim fileName = ""

            If Not FileIO.FileSystem.DirectoryExists("db\Archived Write-off") Then
                FileIO.FileSystem.CreateDirectory("db\Archived Write-off")
            End If

            ' An archive copy goes to the first unused number from 1 to 10000. If all are taken,
            ' no copy is kept, but sending still goes ahead.
            For i = 1 To 10000
                fileName = "db\Archived Write-off\" & "ActWriteOff_v3-" & i.ToString & ".xml"

                If FileIO.FileSystem.FileExists(fileName) = False Then
                    XmlB.Save(fileName)
                    Exit For
                End If
            Next

            Dim AnswerUrl As String = ""
            Dim AnswerXml As New Xml.XmlDocument

            SetStatus()
            ' In offline mode nothing is posted and the function ends without a value, so it
            ' returns Nothing, which the caller treats as a failure.
            If OfflineMode = False Then
                ' The reply from RequestUTM is parsed as XML. The last url element wins; if there
                ' is none, the last error element becomes "error: <text>"; if neither exists, the
                ' result is an empty string.
                AnswerXml.LoadXml(RequestUTM(url & "/opt/in/ActWriteOff_v3", SendingXmlFilePath))
                For Each url_t As Xml.XmlElement In AnswerXml.GetElementsByTagName("url")
                    AnswerUrl = url_t.FirstChild.Value
                Next
                If AnswerUrl = "" Then
                    For Each err As Xml.XmlElement In AnswerXml.GetElementsByTagName("error")
                        AnswerUrl = "error: " & err.FirstChild.Value
                    Next
                End If

                Return AnswerUrl
            End If

        Catch ex As Exception
            ' The error is logged and shown, and the function returns Nothing. By this point the
            ' act counter may already have advanced.
            ErrorLogWrite(ex)
            MsgBox("Во время выполнения запроса возникла ошибка: " & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Used by Button1_Click. Its header steps (FSRAR_ID, counter-based act number, GUID, type,
    ''' date) match ActWriteOff, but it replaces the template's Content with one priced Position per
    ''' checked row. It then saves, archives and posts the act, returning the url text, an "error:
    ''' …" string, an empty string or Nothing.
    ''' </summary>
    Function ActWriteOffWithPrice(url) As String
        Try
            Dim NewActNumber As String = ""
            Dim XmlB As New Xml.XmlDocument
            Dim Xml_file As String = "templates\ActWriteOff_v3_beer.xml"
            Dim SendingXmlFilePath As String = "request_files\ActWriteOff_v3_beer.xml"
            XmlB.Load(Xml_file)

            For Each FSRAR_ID As Xml.XmlElement In XmlB.GetElementsByTagName("FSRAR_ID")
                FSRAR_ID.FirstChild.Value = RSA
            Next

            For Each ActNumber As Xml.XmlElement In XmlB.GetElementsByTagName("ActNumber")
                Dim RSA_Xml As New Xml.XmlDocument
                If FileIO.FileSystem.FileExists(GlobalRSAFolder & "\ActWriteOff_From.xml") Then
                    RSA_Xml.Load(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    For Each Count As Xml.XmlElement In RSA_Xml.GetElementsByTagName("OffCount")
                        NewActNumber = Count.FirstChild.Value + 1
                        Count.FirstChild.Value = NewActNumber
                    Next
                    RSA_Xml.Save(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    ActNumber.FirstChild.Value = NewActNumber
                Else
                    FileIO.FileSystem.WriteAllText(GlobalRSAFolder & "\ActWriteOff_From.xml", "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?><OffCount>0</OffCount>", False)
                    RSA_Xml.Load(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    For Each Count As Xml.XmlElement In RSA_Xml.GetElementsByTagName("OffCount")
                        NewActNumber = Count.FirstChild.Value + 1
                        Count.FirstChild.Value = NewActNumber
                    Next
                    RSA_Xml.Save(GlobalRSAFolder & "\ActWriteOff_From.xml")
                    ActNumber.FirstChild.Value = NewActNumber
                End If
            Next

            For Each ActWriteOff_v3 As Xml.XmlElement In XmlB.GetElementsByTagName("ActWriteOff_v3")
                ActWriteOff_v3.FirstChild.InnerText = Guid.NewGuid.ToString
                For Each ActWriteOff_v3_Header As Xml.XmlElement In ActWriteOff_v3
                    If ComboBox1.Text <> "" Then
                        If ActWriteOff_v3_Header.Name = "Header" Then
                            For Each TypeWriteOff As Xml.XmlElement In ActWriteOff_v3_Header
                                If TypeWriteOff.Name = "TypeWriteOff" Then
                                    TypeWriteOff.InnerText = ComboBox1.Text
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
            Next

            Dim Date_t As Date = DateTimePicker1.Value
            Dim Year = Date_t.Date.Year.ToString
            Dim Month = Date_t.Month.ToString
            Dim Day = Date_t.Date.Day.ToString
            If Month.Length < 2 Then
                Month = "0" & Month
            End If
            If Day.Length < 2 Then
                Day = "0" & Day
            End If

            Dim IssueDate As String = Year & "-" & Month & "-" & Day
            For Each ActDate As Xml.XmlElement In XmlB.GetElementsByTagName("ActDate")
                ActDate.FirstChild.Value = IssueDate
            Next



            ' The template's positions are discarded. Positions are added in the order of
            ' LV.CheckedItems, with Identity numbered from 1.
            For Each Content As Xml.XmlNode In XmlB.GetElementsByTagName("Content")
                If Content.Name = "Content" Then
                    Content.RemoveAll()
                    For i = 0 To LV.CheckedItems.Count - 1
                        ' Position takes Content's prefix and namespace, and its children take
                        ' Position's, so the new nodes match the template's namespace layout.
                        Dim np As Xml.XmlNode = XmlB.CreateNode(Xml.XmlNodeType.Element, Content.Prefix, "Position", Content.NamespaceURI)

                        Dim np_Identity As Xml.XmlNode = XmlB.CreateNode(Xml.XmlNodeType.Element, np.Prefix, "Identity", np.NamespaceURI)
                        np_Identity.InnerText = (i + 1)
                        np.AppendChild(np_Identity)

                        Dim np_Quantity As Xml.XmlNode = XmlB.CreateNode(Xml.XmlNodeType.Element, np.Prefix, "Quantity", np.NamespaceURI)
                        ' Quantity is copied exactly as shown in column 4, for example "2.0000"
                        ' after the editor has padded it.
                        np_Quantity.InnerText = LV.CheckedItems.Item(i).SubItems(4).Text
                        np.AppendChild(np_Quantity)

                        Dim np_SumSale As Xml.XmlNode = XmlB.CreateNode(Xml.XmlNodeType.Element, np.Prefix, "SumSale", np.NamespaceURI)
                        ' The cells hold dot decimals (the editor turns a comma into a dot), read
                        ' and written whatever the regional settings: "2.0000" × "85.5" gives 171,
                        ' written as "171".
                        Dim quantityStr As String = LV.CheckedItems.Item(i).SubItems(4).Text
                        Dim priceStr As String = LV.CheckedItems.Item(i).SubItems(6).Text
                        Dim quantity As Double
                        Dim price As Double
                        If Double.TryParse(quantityStr, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, quantity) AndAlso Double.TryParse(priceStr, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, price) Then
                            np_SumSale.InnerText = (quantity * price).ToString(Globalization.CultureInfo.InvariantCulture)
                            np.AppendChild(np_SumSale)
                        Else
                            ' A value that fails to parse stops the function without saving or
                            ' sending, and it returns Nothing. The act counter has already been
                            ' incremented at this point.
                            MessageBox.Show("Ошибка преобразования количества и/или цены продажи в число")
                            Exit Function
                        End If

                        ' Each Position gets InformF1F2/InformF2/F2RegId with the справка Б from
                        ' column 5. F2RegId keeps InformF2's prefix but is placed in the
                        ' ProductRef_v2 namespace.
                        Dim np_InformF1F2 As Xml.XmlNode = XmlB.CreateNode(Xml.XmlNodeType.Element, np.Prefix, "InformF1F2", np.NamespaceURI)
                        Dim np_InformF2 As Xml.XmlNode = XmlB.CreateNode(Xml.XmlNodeType.Element, np_InformF1F2.Prefix, "InformF2", np_InformF1F2.NamespaceURI)
                        Dim np_F2RegId As Xml.XmlNode = XmlB.CreateNode(Xml.XmlNodeType.Element, np_InformF2.Prefix, "F2RegId", "http://fsrar.ru/WEGAIS/ProductRef_v2")
                        np_F2RegId.InnerText = LV.CheckedItems.Item(i).SubItems(5).Text
                        np_InformF2.AppendChild(np_F2RegId)
                        np_InformF1F2.AppendChild(np_InformF2)
                        np.AppendChild(np_InformF1F2)

                        Content.AppendChild(np)
                    Next
                End If
            Next

            ' Saving, archiving, posting and reading the answer work exactly as in ActWriteOff.
            If FileIO.FileSystem.FileExists(SendingXmlFilePath) Then
                FileIO.FileSystem.DeleteFile(SendingXmlFilePath)
                XmlB.Save(SendingXmlFilePath)
            Else
                XmlB.Save(SendingXmlFilePath)
            End If

            Dim fileName = ""

            If Not FileIO.FileSystem.DirectoryExists("db\Archived Write-off") Then
                FileIO.FileSystem.CreateDirectory("db\Archived Write-off")
            End If

            For i = 1 To 10000
                fileName = "db\Archived Write-off\" & "ActWriteOff_v3-" & i.ToString & ".xml"

                If FileIO.FileSystem.FileExists(fileName) = False Then
                    XmlB.Save(fileName)
                    Exit For
                End If
            Next

            Dim AnswerUrl As String = ""
            Dim AnswerXml As New Xml.XmlDocument

            SetStatus()
            If OfflineMode = False Then
                AnswerXml.LoadXml(RequestUTM(url & "/opt/in/ActWriteOff_v3", SendingXmlFilePath))
                For Each url_t As Xml.XmlElement In AnswerXml.GetElementsByTagName("url")
                    AnswerUrl = url_t.FirstChild.Value
                Next
                If AnswerUrl = "" Then
                    For Each err As Xml.XmlElement In AnswerXml.GetElementsByTagName("error")
                        AnswerUrl = "error: " & err.FirstChild.Value
                    Next
                End If

                Return AnswerUrl
            End If

        Catch ex As Exception
            ErrorLogWrite(ex)
            MsgBox("Во время выполнения запроса возникла ошибка: " & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' An empty message restores the plain title; otherwise the message follows " - ", for example
    ''' "&lt;title&gt; - Ожидание списания...".
    ''' </summary>
    Sub SetStatus(Optional msg As String = "")
        If msg <> "" Then
            Me.Text = msg_norm & " - " & msg
        Else
            Me.Text = msg_norm
        End If
    End Sub

    ''' <summary>
    ''' Polls /opt/out on LocalHost and does nothing in offline mode. A url element counts only if
    ''' it has exactly one attribute, named replyId, whose value equals WaitAnswerGUID_Off.
    ''' </summary>
    Private Sub TmrAnswer_Tick(sender As Object, e As EventArgs) Handles TmrAnswer.Tick
        If OfflineMode = False Then
            Dim OptOut As New Xml.XmlDocument
            Dim IsAllAnswersDone As Boolean = False
            Dim AllResultString As String = ""
            Dim CommentsString As String = ""
            Dim OperationCommentString As String = ""
            Try
                OptOut.Load(LocalHost & "/opt/out")
                Dim url As Xml.XmlNodeList = OptOut.GetElementsByTagName("url")
                For i = 0 To url.Count - 1
                    If url.Item(i).Attributes.Count = 1 Then
                        If url.Item(i).Attributes.Item(0).Name = "replyId" Then
                            If url.Item(i).Attributes.Item(0).Value = WaitAnswerGUID_Off Then
                                ' Any match ends the wait, but only matches reported as ns:Ticket
                                ' add text. Comments and OperationComment are collected, or an
                                ' "unknown result" line with the address when both are empty.
                                IsAllAnswersDone = True
                                If Get_XMLType(url.Item(i).InnerText) = "ns:Ticket" Then
                                    CommentsString = GetAtrib_Single(url.Item(i).InnerText, "tc:Comments")
                                    OperationCommentString = GetAtrib_Single(url.Item(i).InnerText, "tc:OperationComment")
                                    If CommentsString <> "" Then
                                        AllResultString &= CommentsString & vbCrLf & vbCrLf
                                    End If
                                    If OperationCommentString <> "" Then
                                        AllResultString &= OperationCommentString & vbCrLf & vbCrLf
                                    End If
                                    If CommentsString = "" And OperationCommentString = "" Then
                                        AllResultString &= "Незвестный результат по ссылке " & url.Item(i).InnerText & vbCrLf & vbCrLf
                                    End If
                                    SetStatus()
                                End If
                            End If
                        End If
                    End If
                Next
                ' Ending the wait stops the timer, shows all collected text and clears the id and
                ' WaitOff.txt. It also re-enables Button1, restoring its caption only when one was
                ' saved at load.
                If IsAllAnswersDone = True Then
                    TmrAnswer.Stop()
                    TmrAnswer.Enabled = False
                    MsgBox(AllResultString)
                    WaitAnswerGUID_Off = ""
                    Button1.Enabled = True
                    If DefTextButton1 <> "" Then Me.Button1.Text = DefTextButton1
                    Me.Button1.ForeColor = Color.Black
                    If FileIO.FileSystem.FileExists(GlobalRSAFolder & "\WaitOff.txt") Then
                        FileIO.FileSystem.DeleteFile(GlobalRSAFolder & "\WaitOff.txt")
                    End If
                End If
            Catch exception As SystemException
                ErrorLogWrite(exception)
                ' The timer waits while the box is up, so that no second box opens over it.
                Dim Polling As Boolean = TmrAnswer.Enabled
                TmrAnswer.Stop()
                MsgBox(exception.Message, MsgBoxStyle.Critical, "Ошибка!")
                ' The timer's earlier state is restored, so polling retries on the next tick after
                ' the user closes the error box.
                TmrAnswer.Enabled = Polling
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Toggles between checking and unchecking all rows, and the caption names the next action. The
    ''' flag flips even if the loop throws.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If IsPressedChecked = False Then
            Try
                For i As Integer = 0 To LV.Items.Count - 1
                    LV.Items.Item(i).Checked = True
                Next
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Me.Button2.Text = "Снять отметку со всех"
        Else
            Try
                For i As Integer = 0 To LV.Items.Count - 1
                    LV.Items.Item(i).Checked = False
                Next
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Me.Button2.Text = "Отметить Всё"
        End If

        IsPressedChecked = Not (IsPressedChecked)
    End Sub

    Private Sub LV_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LV.ColumnClick


        ' Если вы нажали на тот же столбец, измените порядок сортировки.
        If e.Column <> sortColumn Then
            ' Установка номера столбца сортировки в новом значении.
            sortColumn = e.Column
            ' Установка порядка сортировки для сортировки по возрастанию.
            LV.Sorting = Windows.Forms.SortOrder.Ascending
        Else
            ' Определение следующего порядка сортировки на основе 
            ' в настоящее время порядок сортировки.
            If LV.Sorting = Windows.Forms.SortOrder.Ascending Then
                LV.Sorting = Windows.Forms.SortOrder.Descending
            Else
                LV.Sorting = Windows.Forms.SortOrder.Ascending
            End If
        End If


        ' Вызовите сортировку пользовательской ListViewItemComparer.

        LV.ListViewItemSorter = New ListViewItemComparer(e.Column, LV.Sorting)


    End Sub

    Private Sub LV_DoubleClick(sender As Object, e As EventArgs) Handles LV.DoubleClick
        ' The hit test uses the current cursor position, converted to list coordinates, because
        ' DoubleClick carries no location.
        Dim mousePos = LV.PointToClient(MousePosition)
        Dim item As ListViewHitTestInfo = LV.HitTest(mousePos)

        If Not Nothing Is item AndAlso Not Nothing Is item.Item Then
            ' A double-click on a row flips its check box.
            item.Item.Checked = Not item.Item.Checked
        End If


        If Not Nothing Is item.SubItem Then
            Dim subitemindex = item.Item.SubItems.IndexOf(item.SubItem)

            ' Only column 4 (quantity) and column 6 (sale price) open the editor; other cells stop
            ' after the check toggle.
            If subitemindex <> 4 And subitemindex <> 6 Then
                Exit Sub
            End If
            Dim lvCol = LV.Columns.Item(subitemindex)
            Dim lvVal = item.SubItem.Text

            ' Form1 serves as a modal editor: its title is the product name, its label is the
            ' column header and its text box holds the current value.
            Form1.Text = LV.Items.Item(item.Item.Index).SubItems(1).Text
            Form1.Label1.Text = lvCol.Text

            Form1.TextBox1.Text = lvVal
            Form1.ShowDialog()
            ' The text box is read after ShowDialog returns, and commas become dots. Quantity
            ' keeps only its whole part plus ".0000", so "3" becomes "3.0000" and "2,5" becomes
            ' "2.0000". A price is kept as typed, so "85,5" becomes "85.5".
            lvVal = Form1.TextBox1.Text.Replace(",", ".")
            If subitemindex = 4 Then
                If lvVal.Contains(".") = False Then
                    lvVal = lvVal & ".0000"
                Else
                    For i = 0 To lvVal.Length - 1
                        If lvVal.Chars(i) = "." Then
                            lvVal = lvVal.Substring(0, i) & ".0000"
                            Exit For
                        End If
                    Next
                End If
            End If
            item.SubItem.Text = lvVal
        End If
    End Sub

    Private Sub LV_MouseMove(sender As Object, e As MouseEventArgs) Handles LV.MouseMove
        ' The hint is hidden whenever the pointer is not over a quantity or price cell, so it
        ' shows only where a double-click edits.
        Dim item As ListViewHitTestInfo = LV.HitTest(e.Location)

        If Not Nothing Is item.SubItem Then
            Dim subitemindex = item.Item.SubItems.IndexOf(item.SubItem)

            If subitemindex <> 4 And subitemindex <> 6 Then
                tooltip.Hide(LV)
                Exit Sub
            End If
        Else
            tooltip.Hide(LV)
        End If

    End Sub
End Class
