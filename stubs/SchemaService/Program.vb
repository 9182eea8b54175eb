' Stand-in for the OBTAFEN schema web service (OBTAFENSchemaService.asmx): a small SOAP 1.1 server
' answering the two calls the workbook makes, DS_SchemaVersion and DownLoadXmlSchema, from the
' Df<TYPE>.xsd files in its schema folder.
'
' Usage: SchemaService.exe <port> [schemaFolder]
' The folder defaults to Schemas beside the exe. It runs until the process is stopped.

Module Program
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const ServiceNamespace As String = "http://tempuri.org/"
    Private Const SchemaNamespace As String = "http://www.w3.org/2001/XMLSchema"

    Private schemaFolder As String

    Function Main(ByVal args() As String) As Integer
        Dim port As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: SchemaService.exe <port> [schemaFolder]")
            Return 2
        End If
        If args.Length > 1 Then
            schemaFolder = Path.GetFullPath(args(1))
        Else
            schemaFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas")
        End If

        Dim prefix As String = "http://127.0.0.1:" & port & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        Try
            listener.Start()
        Catch ex As Exception
            Console.Error.WriteLine("cannot listen on " & prefix & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("listening on " & prefix)

        ' One request at a time is enough for the workbook's calls.
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context)
            Catch ex As Exception
                Console.Error.WriteLine("request failed: " & ex.Message)
                Try
                    context.Response.Abort()
                Catch
                End Try
            End Try
        Loop
    End Function

    Private Sub Answer(ByVal context As HttpListenerContext)
        If context.Request.HttpMethod <> "POST" Then
            context.Response.StatusCode = 405
            context.Response.Close()
            Return
        End If

        ' The method is the element inside soap:Body, e.g. <DS_SchemaVersion xmlns="http://tempuri.org/"/>.
        Dim body As XmlElement = Nothing
        Try
            Dim request As New XmlDocument()
            request.XmlResolver = Nothing
            request.Load(context.Request.InputStream)
            Dim nsmgr As New XmlNamespaceManager(request.NameTable)
            nsmgr.AddNamespace("soap", SoapNamespace)
            body = CType(request.SelectSingleNode("/soap:Envelope/soap:Body/*[1]", nsmgr), XmlElement)
        Catch ex As XmlException
        End Try
        If body Is Nothing Then
            WriteFault(context, "soap:Client", "The request is not a SOAP 1.1 message.")
            Return
        End If

        ' This stub picks the method from the name of the first element in the body and ignores
        ' the SOAPAction header, whereas an .asmx service routes calls by SOAPAction by default.
        Dim method As String = body.LocalName
        If body.NamespaceURI <> ServiceNamespace Then method = ""
        Select Case method
            Case "DS_SchemaVersion"
                WriteResult(context, method, Sub(writer) WriteSchemaList(writer))
            Case "DownLoadXmlSchema"
                Dim schemaName As String = ""
                Dim parameter As XmlNode = body.Item("schemaName", ServiceNamespace)
                If parameter IsNot Nothing Then schemaName = parameter.InnerText
                Dim schemaFile As String = FindSchemaFile(schemaName)
                If schemaFile Is Nothing Then
                    WriteFault(context, "soap:Server", "Schema not found: " & schemaName)
                Else
                    Dim bytes() As Byte = File.ReadAllBytes(schemaFile)
                    WriteResult(context, method, Sub(writer) writer.WriteBase64(bytes, 0, bytes.Length))
                End If
            Case Else
                WriteFault(context, "soap:Client", "Unknown method: " & body.Name)
        End Select
    End Sub

    ''' <summary>
    ''' One row per .xsd file: Name is the file's base name, Version the fixed value of its
    ''' schemaVersion attribute (empty if it has none).
    ''' </summary>
    Private Sub WriteSchemaList(ByVal writer As XmlWriter)
        Dim ds As New DataSet()
        Dim table As DataTable = ds.Tables.Add("SchemaList")
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Version", GetType(String))
        If Directory.Exists(schemaFolder) Then
            Dim files() As String = Directory.GetFiles(schemaFolder, "*.xsd")
            Array.Sort(files, StringComparer.Ordinal)
            For Each schemaFile As String In files
                table.Rows.Add(Path.GetFileNameWithoutExtension(schemaFile), ReadSchemaVersion(schemaFile))
            Next
        End If
        ds.AcceptChanges()
        ds.WriteXmlSchema(writer)
        ds.WriteXml(writer, XmlWriteMode.DiffGram)
    End Sub

    Private Function ReadSchemaVersion(ByVal schemaFile As String) As String
        Try
            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            doc.Load(schemaFile)
            Dim nsmgr As New XmlNamespaceManager(doc.NameTable)
            nsmgr.AddNamespace("xs", SchemaNamespace)
            Dim version As XmlNode = doc.SelectSingleNode("//xs:attribute[@name='schemaVersion']/@fixed", nsmgr)
            If version IsNot Nothing Then Return version.Value
        Catch ex As Exception
            Console.Error.WriteLine("cannot read " & Path.GetFileName(schemaFile) & ": " & ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The file whose base name is schemaName, or Nothing. Only names listed in the folder match,
    ''' so a name carrying path characters never reaches a file outside it.
    ''' </summary>
    Private Function FindSchemaFile(ByVal schemaName As String) As String
        schemaName = schemaName.Trim()
        If Not Directory.Exists(schemaFolder) Then Return Nothing
        For Each schemaFile As String In Directory.GetFiles(schemaFolder, "*.xsd")
            If String.Equals(Path.GetFileNameWithoutExtension(schemaFile), schemaName, StringComparison.OrdinalIgnoreCase) Then
                Return schemaFile
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes &lt;methodResponse&gt;&lt;methodResult&gt;…&lt;/methodResult&gt;&lt;/methodResponse&gt;
    ''' in a SOAP envelope, as an .asmx service answers a document/literal wrapped call.
    ''' </summary>
    Private Sub WriteResult(ByVal context As HttpListenerContext, ByVal method As String, ByVal writeContent As Action(Of XmlWriter))
        WriteEnvelope(context, 200,
            Sub(writer)
                writer.WriteStartElement(method & "Response", ServiceNamespace)
                writer.WriteStartElement(method & "Result", ServiceNamespace)
                writeContent(writer)
                writer.WriteEndElement()
                writer.WriteEndElement()
            End Sub)
    End Sub

    Private Sub WriteFault(ByVal context As HttpListenerContext, ByVal code As String, ByVal message As String)
        WriteEnvelope(context, 500,
            Sub(writer)
                writer.WriteStartElement("soap", "Fault", SoapNamespace)
                writer.WriteElementString("faultcode", "", code)
                writer.WriteElementString("faultstring", "", message)
                writer.WriteElementString("detail", "", "")
                writer.WriteEndElement()
            End Sub)
    End Sub

    Private Sub WriteEnvelope(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal writeBody As Action(Of XmlWriter))
        Dim buffer As New MemoryStream()
        Dim settings As New XmlWriterSettings()
        settings.Encoding = New UTF8Encoding(False)
        Using writer As XmlWriter = XmlWriter.Create(buffer, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement("soap", "Envelope", SoapNamespace)
            writer.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
            writer.WriteAttributeString("xmlns", "xsd", Nothing, SchemaNamespace)
            writer.WriteStartElement("soap", "Body", SoapNamespace)
            writeBody(writer)
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
        End Using

        Dim response As HttpListenerResponse = context.Response
        response.StatusCode = status
        response.ContentType = "text/xml; charset=utf-8"
        response.ContentLength64 = buffer.Length
        response.OutputStream.Write(buffer.GetBuffer(), 0, CInt(buffer.Length))
        response.Close()
    End Sub
End Module
