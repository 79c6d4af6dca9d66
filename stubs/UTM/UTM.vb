' Stand-in for УТМ, the ЕГАИС transport module (a local HTTP service). It takes documents at
' POST /opt/in/<DocType> and lists at GET /opt/out the replies it works out from them, as the
' ЕГАИС service behind a real УТМ would. Replies are kept in memory for the run.
' Start: mono UTM.exe <Config.ini>; it listens at the address of [EGAIS] UTM= in that file.
Imports System.Net
Imports System.Text
Imports System.Xml
Imports <xmlns:ns="http://fsrar.ru/WEGAIS/WB_DOC_SINGLE_01">
Imports <xmlns:tc="http://fsrar.ru/WEGAIS/Ticket">
Imports <xmlns:wt="http://fsrar.ru/WEGAIS/ConfirmRepealWB">

Module UTM
    Private Class Reply
        Public Url As String
        Public ReplyId As String
        Public Document As String
        ' For a delayed reply: GETs of /opt/out still to pass before it is listed, and the WBRegId
        ' it frees for a new act.
        Public Delay As Integer
        Public Frees As String
    End Class

    Private Address As String
    Private ReadOnly Replies As New List(Of Reply)
    Private ReadOnly Delayed As New List(Of Reply)
    Private ReadOnly Acted As New HashSet(Of String)

    Sub Main(ByVal args As String())
        Address = IO.File.ReadAllLines(args(0)).Select(Function(l) l.Trim()).First(Function(l) l.StartsWith("UTM=", StringComparison.OrdinalIgnoreCase)).Substring(4).TrimEnd("/"c)
        Dim Listener As New HttpListener
        Listener.Prefixes.Add(Address & "/")
        Listener.Start()
        Console.WriteLine("УТМ stand-in at " & Address)
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Answer As String
            Try
                Answer = Handle(Context.Request)
                If Answer Is Nothing Then Context.Response.StatusCode = 404 : Answer = ""
            Catch ex As Exception
                Context.Response.StatusCode = 500
                Answer = ex.Message
            End Try
            Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Answer)
            Context.Response.ContentType = "text/xml; charset=utf-8"
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Context.Response.Close()
        Loop
    End Sub

    Private Function Handle(ByVal Request As HttpListenerRequest) As String
        Dim Path As String = Request.Url.AbsolutePath.TrimEnd("/"c)
        SyncLock Replies
            If Request.HttpMethod = "POST" AndAlso Path.StartsWith("/opt/in/") Then Return Receive(Path.Substring(8), Request)
            If Path = "/opt/out" Then
                For Each Late As Reply In Delayed.ToList()
                    ' Delays count GETs of /opt/out, not time. A reply added with Delay 1 is
                    ' listed on the second GET after it, whereas a real УТМ lists replies when
                    ' ЕГАИС sends them.
                    Late.Delay -= 1
                    If Late.Delay >= 0 Then Continue For
                    Delayed.Remove(Late)
                    Replies.Add(Late)
                    Acted.Remove(Late.Frees)
                Next
                Return New XElement("A", Replies.Select(Function(r) New XElement("url", New XAttribute("replyId", r.ReplyId), r.Url)), New XElement("ver", 2)).ToString()
            End If
            ' Every other request, DELETE included, only returns the matching document, and
            ' nothing ever leaves the list. A real УТМ removes a reply from /opt/out on DELETE.
            Return Replies.Where(Function(r) New Uri(r.Url).AbsolutePath = Path).Select(Function(r) r.Document).FirstOrDefault()
        End SyncLock
    End Function

    Private Function Receive(ByVal DocType As String, ByVal Request As HttpListenerRequest) As String
        Dim Body As String
        Using Reader As New IO.StreamReader(Request.InputStream, Encoding.UTF8)
            Body = Reader.ReadToEnd()
        End Using
        Dim Boundary As String = "--" & Request.ContentType.Split({"boundary="}, StringSplitOptions.None).Last().Trim(""""c)
        Dim Part As String = Body.Split({Boundary}, StringSplitOptions.None).FirstOrDefault(Function(p) p.Contains("name=""xml_file"""))
        If Part Is Nothing Then Return Answer("error", "Нет файла в поле xml_file")
        Dim Document As New XmlDocument
        Try
            Document.LoadXml(Part.Substring(Part.IndexOf(vbCrLf & vbCrLf) + 4).Trim().TrimStart(ChrW(&HFEFF)))
        Catch ex As XmlException
            Return Answer("error", "Документ не разобран: " & ex.Message)
        End Try
        Dim Owner As String = Value(Document, "FSRAR_ID")
        If Owner = "" Then Return Answer("error", "В документе нет FSRAR_ID")
        Dim Id As String = Guid.NewGuid().ToString()
        Dim WBRegId As String = Value(Document, "WBRegId")
        If DocType.StartsWith("WayBillAct", StringComparison.OrdinalIgnoreCase) Then
            If Acted.Contains(WBRegId) Then
                Add(Id, Ticket(Owner, Id, DocType.ToUpper(), Id, "Rejected", "Вами уже высылался акт на данную ТТН " & WBRegId))
            Else
                Dim Accepted As Boolean = Value(Document, "IsAccept") = "Accepted"
                Acted.Add(WBRegId)
                Add(Id, Ticket(Owner, Id, DocType.ToUpper(), Id, "Accepted", "Акт " & Value(Document, "ACTNUMBER") & " на накладную " & WBRegId & " принят"))
                Add(Id, Ticket(Owner, Id, "WAYBILL", WBRegId, Nothing, Nothing, If(Accepted, "Confirm", "UnConfirm"), "Накладная " & WBRegId & If(Accepted, " подтверждена", " отказана")))
            End If
        ElseIf DocType.Equals("RequestRepealWB", StringComparison.OrdinalIgnoreCase) Then
            Add(Id, Ticket(Owner, Id, "REQUESTREPEALWB", Id, "Accepted", "Запрос на отмену проведения накладной " & WBRegId & " принят"))
            Add(Id, ConfirmRepealWB(Owner, WBRegId), 1, WBRegId)
            Add(Id, Ticket(Owner, Id, "WAYBILL", WBRegId, Nothing, Nothing, "UnConfirm", "Проведение накладной " & WBRegId & " отменено"), 1, WBRegId)
        ElseIf DocType.Equals("ActWriteOff_v3", StringComparison.OrdinalIgnoreCase) Then
            Add(Id, WriteOffTicket(Document, Owner, Id))
        End If
        Return Answer("url", Id)
    End Function

    Private Function Answer(ByVal Name As String, ByVal Text As String) As String
        Return New XElement("A", New XElement(Name, Text), New XElement("ver", 2)).ToString()
    End Function

    Private Function Value(ByVal Node As XmlNode, ByVal LocalName As String) As String
        Dim Element As XmlNode = Node.SelectSingleNode(".//*[local-name()='" & LocalName & "']")
        Return If(Element Is Nothing, "", Element.InnerText.Trim())
    End Function

    Private Sub Add(ByVal ReplyId As String, ByVal Document As XDocument, Optional ByVal Delay As Integer = -1, Optional ByVal Frees As String = Nothing)
        Dim Type As String = Document.Root.Elements().Last().Elements().First().Name.LocalName
        Dim Reply As New Reply With {.ReplyId = ReplyId, .Document = Document.Declaration.ToString() & Document.ToString(), .Delay = Delay, .Frees = Frees}
        Reply.Url = Address & "/opt/out/" & Type & "/" & (Replies.Count + Delayed.Count + 1)
        If Delay < 0 Then Replies.Add(Reply) Else Delayed.Add(Reply)
    End Sub

    ''' <summary>A ticket with a Result (Conclusion, Comments) or an OperationResult.</summary>
    Private Function Ticket(ByVal Owner As String, ByVal TransportId As String, ByVal DocType As String, ByVal RegId As String, ByVal Conclusion As String, ByVal Comments As String,
                            Optional ByVal OperationName As String = Nothing, Optional ByVal OperationComment As String = Nothing) As XDocument
        Return <?xml version="1.0" encoding="UTF-8"?>
               <ns:Documents Version="1.0">
                   <ns:Owner><ns:FSRAR_ID><%= Owner %></ns:FSRAR_ID></ns:Owner>
                   <ns:Document>
                       <ns:Ticket>
                           <tc:TicketDate><%= Date.Now.ToString("s") %></tc:TicketDate>
                           <tc:TransportId><%= TransportId %></tc:TransportId>
                           <tc:RegID><%= RegId %></tc:RegID>
                           <tc:DocType><%= DocType %></tc:DocType>
                           <%= If(Conclusion Is Nothing, Nothing,
                               <tc:Result>
                                   <tc:Conclusion><%= Conclusion %></tc:Conclusion>
                                   <tc:ConclusionDate><%= Date.Now.ToString("s") %></tc:ConclusionDate>
                                   <tc:Comments><%= Comments %></tc:Comments>
                               </tc:Result>) %>
                           <%= If(OperationName Is Nothing, Nothing,
                               <tc:OperationResult>
                                   <tc:OperationName><%= OperationName %></tc:OperationName>
                                   <tc:OperationResult>Accepted</tc:OperationResult>
                                   <tc:OperationComment><%= OperationComment %></tc:OperationComment>
                                   <tc:OperationDate><%= Date.Now.ToString("s") %></tc:OperationDate>
                               </tc:OperationResult>) %>
                       </ns:Ticket>
                   </ns:Document>
               </ns:Documents>
    End Function

    ''' <summary>The supplier's confirmation that the posting of the waybill is cancelled.</summary>
    Private Function ConfirmRepealWB(ByVal Owner As String, ByVal WBRegId As String) As XDocument
        Return <?xml version="1.0" encoding="UTF-8"?>
               <ns:Documents Version="1.0">
                   <ns:Owner><ns:FSRAR_ID><%= Owner %></ns:FSRAR_ID></ns:Owner>
                   <ns:Document>
                       <ns:ConfirmRepealWB>
                           <wt:Header>
                               <wt:IsConfirm>Accepted</wt:IsConfirm>
                               <wt:ConfirmDate><%= Date.Now.ToString("s") %></wt:ConfirmDate>
                               <wt:WBRegId><%= WBRegId %></wt:WBRegId>
                               <wt:Note><%= "Поставщик подтвердил отмену проведения накладной " & WBRegId %></wt:Note>
                           </wt:Header>
                       </ns:ConfirmRepealWB>
                   </ns:Document>
               </ns:Documents>
    End Function

    ''' <summary>Accepted with the act's number, count of positions and total of SumSale; Rejected when a position lacks its Quantity, SumSale or F2RegId.</summary>
    Private Function WriteOffTicket(ByVal Document As XmlDocument, ByVal Owner As String, ByVal Id As String) As XDocument
        Dim Total As Decimal = 0
        Dim Positions As XmlNodeList = Document.SelectNodes("//*[local-name()='Content']/*[local-name()='Position']")
        For Each Position As XmlNode In Positions
            For Each Name As String In {"Quantity", "SumSale", "F2RegId"}
                If Value(Position, Name) = "" Then Return Ticket(Owner, Id, "ACTWRITEOFF_V3", Id, "Rejected", "Позиция " & Value(Position, "Identity") & ": не указано " & Name)
            Next
            Total += Decimal.Parse(Value(Position, "SumSale"), Globalization.CultureInfo.InvariantCulture)
        Next
        Return Ticket(Owner, Id, "ACTWRITEOFF_V3", Id, "Accepted", "Акт списания № " & Value(Document, "ActNumber") & " принят: позиций " & Positions.Count & " на сумму " & Total.ToString(Globalization.CultureInfo.InvariantCulture))
    End Function
End Module
