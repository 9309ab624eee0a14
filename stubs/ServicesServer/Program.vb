' Stand-in for the maker's SOAP web services, which can't be had here: CheckUpdates.asmx,
' DownloadUpdate.asmx and AutoReg.asmx, as the proxies in UpdatesComponent and ProductActivation
' call them (SOAP 1.1, document/literal, wrapped). It listens on 127.0.0.1 and answers both as the service host
' itself (a service base URL such as http://127.0.0.1:8731) and as the HTTP proxy that http_proxy
' names, so the code's fixed hosts reach it unchanged.
'   ServicesServer.exe <updates folder> [port]       (port 8731 when none is given)
' The updates folder holds one catalog entry per update, a file named *.update with lines
' "Name=value" for Version_ID, Filename, Product_Tag, Product_Name, Description, Version, M1, S1,
' Parameters, RequiresAdmin, P1 and DateAvailable (yyyy-MM-dd); the file that Filename names sits
' beside it. The registration (licence) service always refuses.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml

Module Program
    Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Const XsiNs As String = "http://www.w3.org/2001/XMLSchema-instance"
    Const Refusal As String = "Refused: registration is not available here"

    Private UpdatesFolder As String

    Sub Main(ByVal args() As String)
        If args.Length < 1 Then
            Console.WriteLine("usage: ServicesServer.exe <updates folder> [port]")
            Return
        End If
        UpdatesFolder = Path.GetFullPath(args(0))
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), 8731)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Services stand-in on http://127.0.0.1:" & port & ", updates from " & UpdatesFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Threading.Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Reads one HTTP request, answers it and closes the connection. The answer says so in both
    ''' forms: through a proxy, Mono's client goes by Proxy-Connection when it reuses a connection.
    ''' </summary>
    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim requestLine As String = ReadLine(stream)
            If String.IsNullOrEmpty(requestLine) Then Return
            Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Do
                Dim line As String = ReadLine(stream)
                If String.IsNullOrEmpty(line) Then Exit Do
                Dim colon As Integer = line.IndexOf(":"c)
                If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            Loop
            If headers.ContainsKey("Expect") Then WriteText(stream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            Dim body(If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0) - 1) As Byte
            Dim got As Integer = 0
            While got < body.Length
                Dim n As Integer = stream.Read(body, got, body.Length - got)
                If n = 0 Then Exit While
                got += n
            End While

            Dim status As String = "200 OK"
            Dim reply As String
            Try
                reply = Answer(body)
            Catch ex As Exception
                status = "500 Internal Server Error"
                reply = Fault(ex.Message)
            End Try
            Console.WriteLine(requestLine & " -> " & status)
            Dim replyBytes() As Byte = Encoding.UTF8.GetBytes(reply)
            WriteText(stream, "HTTP/1.1 " & status & vbCrLf & "Content-Type: text/xml; charset=utf-8" & vbCrLf & _
                      "Content-Length: " & replyBytes.Length & vbCrLf & "Connection: close" & vbCrLf & _
                      "Proxy-Connection: close" & vbCrLf & vbCrLf)
            stream.Write(replyBytes, 0, replyBytes.Length)
        End Using
    End Sub

    Private Function ReadLine(ByVal stream As Stream) As String
        Dim sb As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 OrElse b = 10 Then Exit Do
            If b <> 13 Then sb.Append(ChrW(b))
        Loop
        Return sb.ToString()
    End Function

    Private Sub WriteText(ByVal stream As Stream, ByVal text As String)
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' The operation is the element inside soap:Body; its children are the parameters by name.
    ''' </summary>
    Private Function Answer(ByVal body() As Byte) As String
        Dim doc As New XmlDocument
        doc.Load(New MemoryStream(body))
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("soap", SoapNs)
        Dim op As XmlElement = CType(doc.SelectSingleNode("/soap:Envelope/soap:Body/*", ns), XmlElement)
        If op Is Nothing Then Throw New InvalidDataException("No SOAP body")
        Dim param As Func(Of String, String) = Function(name As String) op.Item(name, op.NamespaceURI)?.InnerText

        Select Case op.LocalName
            Case "CheckUpdates"
                Return Response(op, "Ok", Sub(w) WriteUpdateItems(w, op.NamespaceURI, param("p2")))
            Case "DownloadUpdate"
                Dim data() As Byte = Nothing
                Dim result As String = ReadUpdateRange(CInt(param("p3")), CLng(param("p5")), CLng(param("p6")), data)
                Return Response(op, result, Sub(w) If data IsNot Nothing Then w.WriteElementString("p7", op.NamespaceURI, Convert.ToBase64String(data)))
            Case "AutoReg", "NewAutoRegister"
                Return Response(op, Refusal, Nothing)
            Case Else
                Throw New InvalidDataException("Unknown operation " & op.LocalName)
        End Select
    End Function

    ''' <summary>
    ''' Writes &lt;OpResponse&gt;&lt;OpResult&gt;result&lt;/OpResult&gt;...out parameters...&lt;/OpResponse&gt;.
    ''' </summary>
    Private Function Response(ByVal op As XmlElement, ByVal result As String, ByVal outParams As Action(Of XmlWriter)) As String
        Dim sb As New StringBuilder
        Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.Encoding = Encoding.UTF8})
            w.WriteStartElement("soap", "Envelope", SoapNs)
            w.WriteAttributeString("xmlns", "xsi", Nothing, XsiNs)
            w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            w.WriteStartElement("Body", SoapNs)
            w.WriteStartElement(op.LocalName & "Response", op.NamespaceURI)
            w.WriteElementString(op.LocalName & "Result", op.NamespaceURI, result)
            If outParams IsNot Nothing Then outParams(w)
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        Return sb.ToString().Replace("utf-16", "utf-8")
    End Function

    Private Function Fault(ByVal message As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNs & """><soap:Body><soap:Fault>" & _
               "<faultcode>soap:Server</faultcode><faultstring>" & System.Security.SecurityElement.Escape(message) & _
               "</faultstring></soap:Fault></soap:Body></soap:Envelope>"
    End Function

    ''' <summary>
    ''' Each *.update file in the updates folder, read as Name=value lines.
    ''' </summary>
    Private Function Catalog() As List(Of Dictionary(Of String, String))
        Dim entries As New List(Of Dictionary(Of String, String))
        For Each entryFile As String In Directory.GetFiles(UpdatesFolder, "*.update")
            Dim entry As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each line As String In File.ReadAllLines(entryFile)
                Dim eq As Integer = line.IndexOf("="c)
                If eq > 0 Then entry(line.Substring(0, eq).Trim()) = line.Substring(eq + 1).Trim()
            Next
            entries.Add(entry)
        Next
        Return entries
    End Function

    Private Sub WriteUpdateItems(ByVal w As XmlWriter, ByVal ns As String, ByVal productTag As String)
        w.WriteStartElement("p10", ns)
        For Each entry In Catalog()
            If Not String.Equals(entry("Product_Tag"), productTag, StringComparison.OrdinalIgnoreCase) Then Continue For
            w.WriteStartElement("UpdateItem", ns)
            w.WriteElementString("Filename", ns, entry("Filename"))
            w.WriteElementString("Version_ID", ns, entry("Version_ID"))
            w.WriteElementString("Product_Tag", ns, entry("Product_Tag"))
            w.WriteElementString("Product_Name", ns, entry("Product_Name"))
            w.WriteElementString("Filesize", ns, CStr(New FileInfo(Path.Combine(UpdatesFolder, entry("Filename"))).Length))
            w.WriteElementString("Description", ns, entry("Description"))
            w.WriteElementString("M1", ns, XmlBool(entry("M1")))
            w.WriteElementString("S1", ns, XmlBool(entry("S1")))
            w.WriteElementString("Version", ns, entry("Version"))
            w.WriteElementString("DateAvailable", ns, XmlConvert.ToString(Date.Parse(entry("DateAvailable"), Globalization.CultureInfo.InvariantCulture), XmlDateTimeSerializationMode.Unspecified))
            w.WriteElementString("Parameters", ns, entry("Parameters"))
            w.WriteElementString("P1", ns, entry("P1"))
            ' RequiresAdmin is an Object on the client, so its type travels with it.
            w.WriteStartElement("RequiresAdmin", ns)
            w.WriteAttributeString("type", XsiNs, "xsd:boolean")
            w.WriteString(XmlBool(entry("RequiresAdmin")))
            w.WriteEndElement()
            w.WriteEndElement()
        Next
        w.WriteEndElement()
    End Sub

    Private Function XmlBool(ByVal value As String) As String
        Return XmlConvert.ToString(Boolean.Parse(value))
    End Function

    ''' <summary>
    ''' Returns "Ok" with exactly length bytes from offset of the update's file, or the reason there
    ''' are none.
    ''' </summary>
    Private Function ReadUpdateRange(ByVal versionId As Integer, ByVal length As Long, ByVal offset As Long, ByRef data() As Byte) As String
        For Each entry In Catalog()
            If CInt(entry("Version_ID")) <> versionId Then Continue For
            Using fs As New FileStream(Path.Combine(UpdatesFolder, entry("Filename")), FileMode.Open, FileAccess.Read, FileShare.Read)
                If offset < 0 OrElse length < 0 OrElse offset + length > fs.Length Then
                    Return "Error: range " & offset & "+" & length & " is past the end of update " & versionId & " (" & fs.Length & " bytes)"
                End If
                ReDim data(CInt(length) - 1)
                fs.Position = offset
                Dim got As Integer = 0
                While got < length
                    got += fs.Read(data, got, CInt(length) - got)
                End While
                Return "Ok"
            End Using
        Next
        Return "Error: no update with Version_ID " & versionId
    End Function
End Module
