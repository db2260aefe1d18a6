' Stand-in for head office's stock web service (the SOAP service src/WebReference calls): an
' HttpListener on loopback answering, in SOAP 1.1 document/literal, the three operations the proxy
' calls.
' PostBranchStock keeps the stock a branch posts in the data folder; getStock answers every other
' branch's stock and getStock_bybranch one branch's, as br_code, BranchStock and CentralProductCode.
' Usage: StockService.exe <service address> <data folder>
Imports System.Net
Imports System.Xml.Serialization

''' <summary>
''' Main serves one request at a time in an endless loop, answering 404 to anything but a POST to
''' the configured address. Answer picks the operation by the local name of the first element in the
''' SOAP body, and any exception during dispatch becomes a SOAP fault with status 500. Posted stock
''' is saved as one XML file with its schema per branch code. Stock builds its answer by reading
''' those files back and filtering on the code in each file name.
''' </summary>
Public Module Program
    Private Const Soap As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const Service As String = "http://tempuri.org/"
    Private DataFolder As String

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: StockService.exe <service address> <data folder>")
            Return 2
        End If
        DataFolder = args(1)
        Directory.CreateDirectory(DataFolder)
        Dim address As New Uri(args(0))
        Dim listener As New HttpListener
        listener.Prefixes.Add(args(0).Substring(0, args(0).LastIndexOf("/"c) + 1))
        listener.Start()
        Console.WriteLine("stock service stand-in listening at " & args(0))
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                If context.Request.Url.AbsolutePath <> address.AbsolutePath OrElse context.Request.HttpMethod <> "POST" Then
                    context.Response.StatusCode = 404
                Else
                    Answer(context)
                End If
            Catch ex As Exception
                Console.Error.WriteLine("error: " & ex.Message)
            Finally
                context.Response.Close()
            End Try
        End While
        Return 0
    End Function

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As New XmlDocument
        request.Load(context.Request.InputStream)
        Dim ns As New XmlNamespaceManager(request.NameTable)
        ns.AddNamespace("soap", Soap)
        Dim operation As XmlElement = CType(request.SelectSingleNode("/soap:Envelope/soap:Body/*", ns), XmlElement)
        Dim response As New MemoryStream
        Using w As XmlWriter = XmlWriter.Create(response, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
            w.WriteStartElement("soap", "Envelope", Soap)
            w.WriteStartElement("Body", Soap)
            Try
                Dim result As String = operation.LocalName & "Result"
                Select Case operation.LocalName
                    Case "PostBranchStock"
                        Dim ds As DataSet = ReadDataSet(operation("ds", Service))
                        Dim branch As String = operation("BranchCode", Service).InnerText
                        ds.WriteXml(StockFile(branch), XmlWriteMode.WriteSchema)
                        w.WriteStartElement(operation.LocalName & "Response", Service)
                        w.WriteElementString(result, Service, "true")
                        w.WriteEndElement()
                    Case "getStock", "getStock_bybranch"
                        Dim branch As String = operation("BrCode", Service).InnerText
                        Dim answer As DataSet = Stock(branch, operation.LocalName = "getStock")
                        w.WriteStartElement(operation.LocalName & "Response", Service)
                        Dim serializer As New XmlSerializer(GetType(DataSet), New XmlRootAttribute(result) With {.Namespace = Service})
                        serializer.Serialize(w, answer)
                        w.WriteEndElement()
                    Case Else
                        Throw New InvalidOperationException("Server did not recognize the value of HTTP Header SOAPAction: " & operation.LocalName)
                End Select
            Catch ex As Exception
                context.Response.StatusCode = 500
                w.WriteStartElement("Fault", Soap)
                w.WriteElementString("faultcode", "soap:Server")
                w.WriteElementString("faultstring", ex.Message)
                w.WriteEndElement()
            End Try
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        context.Response.ContentType = "text/xml; charset=utf-8"
        Dim bytes As Byte() = response.ToArray()
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    Private Function ReadDataSet(ByVal element As XmlElement) As DataSet
        Dim serializer As New XmlSerializer(GetType(DataSet), New XmlRootAttribute(element.LocalName) With {.Namespace = element.NamespaceURI})
        Return CType(serializer.Deserialize(New XmlNodeReader(element)), DataSet)
    End Function

    Private Function StockFile(ByVal branch As String) As String
        Return Path.Combine(DataFolder, "stock_" & branch & ".xml")
    End Function

    ''' <summary>The posted stock of one branch, or of every branch but that one.</summary>
    Private Function Stock(ByVal branch As String, ByVal others As Boolean) As DataSet
        Dim result As New DataSet("Stock")
        Dim table As DataTable = result.Tables.Add("BranchStock")
        table.Columns.Add("br_code", GetType(String))
        table.Columns.Add("CentralProductCode", GetType(String))
        table.Columns.Add("BranchStock", GetType(Decimal))
        For Each file As String In Directory.GetFiles(DataFolder, "stock_*.xml")
            Dim posted As New DataSet
            posted.ReadXml(file, XmlReadMode.ReadSchema)
            If posted.Tables.Count = 0 Then Continue For
            Dim code As String = Path.GetFileNameWithoutExtension(file).Substring(6)
            If String.Equals(code, branch, StringComparison.OrdinalIgnoreCase) = others Then Continue For
            For Each row As DataRow In posted.Tables(0).Rows
                table.Rows.Add(code, row("Central_Product_Code"), row("Physical_Qty"))
            Next
        Next
        Return result
    End Function
End Module
