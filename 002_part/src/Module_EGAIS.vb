Imports System.Xml

''' <summary>
''' Reading ЕГАИС documents (waybills, tickets) and sending documents to the УТМ.
''' </summary>
Module Module_EGAIS
    ''' <summary>The first element whose local name is LocalName, or Nothing.</summary>
    Private Function FirstByLocalName(ByVal Parent As XmlNode, ByVal LocalName As String) As XmlElement
        ' Searches only the descendants of Parent, in document order, and compares LocalName, so a
        ' namespace prefix never matters and the first match wins.
        For Each Node As XmlElement In Parent.SelectNodes(".//*")
            If Node.LocalName = LocalName Then Return Node
        Next
        Return Nothing
    End Function

    Private Function LoadXml(ByVal FileOrUrl As String) As XmlDocument
        Dim XmlDoc As New XmlDocument
        ' XmlDocument.Load takes either a path or a URL, so the same helper reads archived files
        ' and addresses returned by the УТМ.
        XmlDoc.Load(FileOrUrl)
        Return XmlDoc
    End Function

    ''' <summary>The document under ns:Document: WayBill, WayBill_v2, WayBill_v3 or WayBill_v4.</summary>
    Public Function GetWayBill_Version(ByVal File As String) As String
        ' Each getter here reloads and reparses the whole file. When the element is absent,
        ' FirstByLocalName gives Nothing and the chained member access throws, which Form6 catches
        ' and logs.
        Return FirstByLocalName(LoadXml(File), "Document").FirstChild.LocalName
    End Function

    Public Function GetWayBill_Name(ByVal File As String) As String
        Return FirstByLocalName(LoadXml(File), "NUMBER").InnerText
    End Function

    Public Function GetWayBill_Date(ByVal File As String) As String
        ' Looking inside the first Header first means only a Date within it is returned, never one
        ' elsewhere in the document.
        Return FirstByLocalName(FirstByLocalName(LoadXml(File), "Header"), "Date").InnerText
    End Function

    Public Function GetWayBill_Provider(ByVal File As String) As String
        Return FirstByLocalName(FirstByLocalName(LoadXml(File), "Shipper"), "ShortName").InnerText
    End Function

    ''' <summary>Σ Quantity × Price over the waybill's positions.</summary>
    Public Function GetWayBill_Summ(ByVal File As String) As Double
        Dim Summ As Double = 0
        ' Positions are found by local name at any depth. Quantity and Price are parsed with the
        ' invariant culture, so they must use a dot as the decimal mark.
        For Each Position As XmlElement In LoadXml(File).SelectNodes("//*[local-name()='Position']")
            Summ += Double.Parse(FirstByLocalName(Position, "Quantity").InnerText, Globalization.CultureInfo.InvariantCulture) * Double.Parse(FirstByLocalName(Position, "Price").InnerText, Globalization.CultureInfo.InvariantCulture)
        Next
        ' The total is rounded once, half to even. For example, 1.5 × 10.25 = 15.375 plus 2 × 4 =
        ' 8 gives 23.375, which is returned as 23.38.
        Return Math.Round(Summ, 2)
    End Function

    ''' <summary>Text of the first element named Tag in a file or at a URL; "" when there is none.</summary>
    Public Function GetAtrib_Single(ByVal FileOrUrl As String, ByVal Tag As String) As String
        Try
            ' GetElementsByTagName matches the qualified name, so Tag must carry the document's
            ' prefix, as in "ns:Document". A load failure is swallowed without logging and also
            ' yields "".
            Dim Elements As XmlNodeList = LoadXml(FileOrUrl).GetElementsByTagName(Tag)
            If Elements.Count > 0 Then Return Elements.Item(0).InnerText
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>The name of the document under ns:Document ("ns:Ticket", "ns:ConfirmRepealWB" …).</summary>
    Public Function Get_XMLType(ByVal Url As String) As String
        Try
            ' XmlNodeList.Item gives Nothing when there is no ns:Document, so FirstChild throws.
            ' That failure and any load failure are logged and turned into "".
            Return LoadXml(Url).GetElementsByTagName("ns:Document").Item(0).FirstChild.Name
        Catch ex As Exception
            ErrorLogWrite(ex)
            Return ""
        End Try
    End Function

    ''' <summary>A ticket nests tc:OperationResult inside tc:OperationResult: the inner one's text.</summary>
    Public Function GetTicketOperationResult(ByVal Url As String, ByVal Tag As String) As String
        Try
            For Each Element As XmlElement In LoadXml(Url).GetElementsByTagName(Tag)
                ' The outer element's parent is the ticket, not a node of the same name, so only
                ' the inner one passes. For a ticket built like UTM's Ticket, Tag
                ' "tc:OperationResult" yields Accepted.
                If Element.ParentNode.Name = Tag Then Return Element.InnerText
            Next
        Catch ex As Exception
            ErrorLogWrite(ex)
        End Try
        Return ""
    End Function

    ''' <summary>Prefix → namespace URI of every declaration in the document.</summary>
    Public Function getAllNamespaces(ByVal XmlDoc As XmlDocument) As Dictionary(Of String, String)
        Dim Namespaces As New Dictionary(Of String, String)
        ' Every element is visited, so prefixes declared below the root are found too. The first
        ' URI seen for a prefix is kept. A default xmlns has an empty Prefix and is never
        ' collected.
        For Each Element As XmlElement In XmlDoc.SelectNodes("//*")
            For Each Attribute As XmlAttribute In Element.Attributes
                If Attribute.Prefix = "xmlns" AndAlso Not Namespaces.ContainsKey(Attribute.LocalName) Then Namespaces.Add(Attribute.LocalName, Attribute.Value)
            Next
        Next
        Return Namespaces
    End Function

    ''' <summary>справка Б (F2RegId) → the excise marks (amc) of that position's MarkInfo.</summary>
    Public Function GetAmcListFromWaybill(ByVal File As String) As Dictionary(Of String, List(Of String))
        Dim AmcList As New Dictionary(Of String, List(Of String))
        For Each MarkInfo As XmlElement In LoadXml(File).SelectNodes("//*[local-name()='MarkInfo']")
            ' The key is the first F2RegId anywhere under the MarkInfo's parent, or "" when there
            ' is none. MarkInfo elements with the same key pour their amc texts into one list.
            Dim F2RegId As XmlElement = FirstByLocalName(MarkInfo.ParentNode, "F2RegId")
            Dim Key As String = If(F2RegId Is Nothing, "", F2RegId.InnerText)
            If Not AmcList.ContainsKey(Key) Then AmcList.Add(Key, New List(Of String))
            For Each Amc As XmlElement In MarkInfo.SelectNodes(".//*[local-name()='amc']")
                AmcList(Key).Add(Amc.InnerText)
            Next
            ' Only a list that stayed empty is dropped. A MarkInfo without amc therefore adds no
            ' key, while a list already filled for the same key survives.
            If AmcList(Key).Count = 0 Then AmcList.Remove(Key)
        Next
        Return AmcList
    End Function

    ''' <summary>Posts the file to Url as multipart/form-data in the field "xml_file" and returns the answer.</summary>
    Public Function RequestUTM(ByVal Url As String, ByVal File As String) As String
        Dim Boundary As String = "----" & Guid.NewGuid.ToString("N")
        ' Backslashes become slashes so GetFileName strips the folder even where backslash is not
        ' a separator, as on Unix-like systems. The random boundary keeps the delimiter apart from
        ' the raw file bytes.
        Dim Head As Byte() = Text.Encoding.UTF8.GetBytes("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""xml_file""; filename=""" & IO.Path.GetFileName(File.Replace("\", "/")) & """" & vbCrLf & "Content-Type: text/xml" & vbCrLf & vbCrLf)
        Dim Tail As Byte() = Text.Encoding.UTF8.GetBytes(vbCrLf & "--" & Boundary & "--" & vbCrLf)
        Dim Body As Byte() = FileIO.FileSystem.ReadAllBytes(File)
        Dim Request As Net.HttpWebRequest = Net.WebRequest.Create(Url)
        Request.Method = "POST"
        Request.ContentType = "multipart/form-data; boundary=" & Boundary
        ' ContentLength counts bytes, not characters. The UTF-8 head, the raw file and the tail
        ' written below must add up exactly, or HttpWebRequest throws.
        Request.ContentLength = Head.Length + Body.Length + Tail.Length
        Using Stream As IO.Stream = Request.GetRequestStream()
            Stream.Write(Head, 0, Head.Length)
            Stream.Write(Body, 0, Body.Length)
            Stream.Write(Tail, 0, Tail.Length)
        End Using
        ' A non-success status makes GetResponse throw a WebException to the caller. A successful
        ' body is read as UTF-8 whatever charset it declares.
        Using Response As Net.WebResponse = Request.GetResponse(), Reader As New IO.StreamReader(Response.GetResponseStream(), Text.Encoding.UTF8)
            Return Reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Fills the template's elements named by Values (by local name), saves it under request_files\
    ''' and posts it to Url &amp; "/opt/in/" &amp; DocType. Returns the answer's url, "error: " and the
    ''' error, or "".
    ''' </summary>
    Private Function SendDocument(ByVal Url As String, ByVal DocType As String, ByVal Values As Dictionary(Of String, String)) As String
        Try
            ' The template and request_files paths are relative, so they resolve against the
            ' current directory rather than the exe folder that PathCon uses.
            Dim XmlDoc As XmlDocument = LoadXml("templates\" & DocType & ".xml")
            For Each Value In Values
                ' Every element with the key's local name is set, in any namespace and at any
                ' depth. A key the template lacks changes nothing.
                For Each Element As XmlElement In XmlDoc.SelectNodes("//*[local-name()='" & Value.Key & "']")
                    Element.InnerText = Value.Value
                Next
            Next
            Dim SendingXmlFilePath As String = "request_files\" & DocType & ".xml"
            XmlDoc.Save(SendingXmlFilePath)
            Dim Answer As XmlDocument = New XmlDocument
            ' The answer must be XML. A url element wins over error, and neither gives "". Any
            ' exception, an HTTP error included, is logged and returned as "error: " plus its
            ' message.
            Answer.LoadXml(RequestUTM(Url & "/opt/in/" & DocType, SendingXmlFilePath))
            If Answer.GetElementsByTagName("url").Count > 0 Then Return Answer.GetElementsByTagName("url").Item(0).InnerText
            If Answer.GetElementsByTagName("error").Count > 0 Then Return "error: " & Answer.GetElementsByTagName("error").Item(0).InnerText
            Return ""
        Catch ex As Exception
            ErrorLogWrite(ex)
            Return "error: " & ex.Message
        End Try
    End Function

    Private Function WayBillActValues(ByVal WBRegId As String, ByVal Accept As Boolean) As Dictionary(Of String, String)
        ' ACTNUMBER is the clock read as twelve digits, from year to second. IsAccept is Accepted
        ' or Rejected according to Accept.
        Return New Dictionary(Of String, String) From {{"FSRAR_ID", RSA}, {"IsAccept", If(Accept, "Accepted", "Rejected")}, {"ACTNUMBER", Date.Now.ToString("yyMMddHHmmss")}, {"ActDate", Date.Now.ToString("yyyy-MM-dd")}, {"WBRegId", WBRegId}}
    End Function

    ''' <summary>
    ''' The four variants differ only in DocType, which names both the template under templates\ and
    ''' the path under /opt/in/. All four send the same values.
    ''' </summary>
    Public Function WayBillAct(ByVal Url As String, ByVal WBRegId As String, ByVal Accept As Boolean) As String
        Return SendDocument(Url, "WayBillAct", WayBillActValues(WBRegId, Accept))
    End Function

    Public Function WayBillAct_v2(ByVal Url As String, ByVal WBRegId As String, ByVal Accept As Boolean) As String
        Return SendDocument(Url, "WayBillAct_v2", WayBillActValues(WBRegId, Accept))
    End Function

    Public Function WayBillAct_v3(ByVal Url As String, ByVal WBRegId As String, ByVal Accept As Boolean) As String
        Return SendDocument(Url, "WayBillAct_v3", WayBillActValues(WBRegId, Accept))
    End Function

    Public Function WayBillAct_v4(ByVal Url As String, ByVal WBRegId As String, ByVal Accept As Boolean) As String
        Return SendDocument(Url, "WayBillAct_v4", WayBillActValues(WBRegId, Accept))
    End Function

    Public Function RequestRepealWB(ByVal Url As String, ByVal WBRegId As String) As String
        ' FSRAR_ID and ClientId both get RSA. In RequestDate's format the T is not a specifier, so
        ' it is copied literally between the date and the time.
        Return SendDocument(Url, "RequestRepealWB", New Dictionary(Of String, String) From {{"FSRAR_ID", RSA}, {"ClientId", RSA}, {"RequestNumber", Date.Now.ToString("yyMMddHHmmss")}, {"RequestDate", Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")}, {"WBRegId", WBRegId}})
    End Function

    ''' <summary>The version of the Excel installed, "" when there is none.</summary>
    Public Function GetExcelVersion() As String
        Try
            ' This is late-bound COM: without a registered Excel, CreateObject throws and the
            ' catch gives "". Quit closes the instance that was started only to read Version.
            Dim Excel As Object = CreateObject("Excel.Application")
            Dim Version As String = Excel.Version
            Excel.Quit()
            Return Version
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function MakePropertyValue(ByVal ServiceManager As Object, ByVal Name As String, ByVal Value As Object) As Object
        ' UNO structs cannot be made with New over the COM bridge, so Bridge_GetStruct builds the
        ' PropertyValue that configuration calls take as arguments.
        Dim PropertyValue As Object = ServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        PropertyValue.Name = Name
        PropertyValue.Value = Value
        Return PropertyValue
    End Function

    ''' <summary>Product name and version under /org.openoffice.Setup/Product; Nothing when there is no suite.</summary>
    Private Function GetFreeOfficeProduct() As String()
        Try
            ' Any failure, from a missing suite to a missing key, ends in Nothing, which both
            ' version getters treat as no suite.
            Dim ServiceManager As Object = CreateObject("com.sun.star.ServiceManager")
            Dim ConfigProvider As Object = ServiceManager.createInstance("com.sun.star.configuration.ConfigurationProvider")
            Dim Args() As Object = {MakePropertyValue(ServiceManager, "nodepath", "/org.openoffice.Setup/Product")}
            Dim Product As Object = ConfigProvider.createInstanceWithArguments("com.sun.star.configuration.ConfigurationAccess", Args)
            Return {CStr(Product.getByName("ooName")), CStr(Product.getByName("ooSetupVersion"))}
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetLibreOfficeVersion() As String
        Dim Product As String() = GetFreeOfficeProduct()
        ' A substring test on the product name picks the suite, and each call repeats the whole
        ' COM lookup.
        If Product IsNot Nothing AndAlso Product(0).Contains("LibreOffice") Then Return Product(1)
        Return ""
    End Function

    Public Function GetOpenOfficeVersion() As String
        Dim Product As String() = GetFreeOfficeProduct()
        If Product IsNot Nothing AndAlso Product(0).Contains("OpenOffice") Then Return Product(1)
        Return ""
    End Function
End Module
