' Stand-in for the DraroLorWS SOAP service (SOAP 1.1, document/literal, namespace
' http://tempuri.org/), on HttpListener at http://localhost:PORT/DraroLorWS/Service.asmx.
' It serves the letter tags of a data file (rows with text and value), the file's last write
' time as the sync stamp, and a count of custom fields given as an option.
Imports System.IO
Imports System.Net
Imports System.Xml

Public Module DraroLorWsStandIn
    Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Const XsiNs As String = "http://www.w3.org/2001/XMLSchema-instance"

    ' Options: --port N (2467), --data FILE (LetterTags.xml beside the program), --custom-fields N (2).
    Public Sub Main(ByVal args() As String)
        Dim port As Integer = 2467
        Dim customFields As Integer = 2
        Dim dataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LetterTags.xml")
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : port = CInt(args(i + 1))
                Case "--data" : dataFile = Path.GetFullPath(args(i + 1))
                Case "--custom-fields" : customFields = CInt(args(i + 1))
            End Select
        Next
        Start(port, dataFile, customFields)
        Console.WriteLine("DraroLorWS stand-in at http://localhost:{0}/DraroLorWS/Service.asmx serving {1}", port, dataFile)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ' Serves on a background thread until the returned listener is closed.
    Public Function Start(ByVal port As Integer, ByVal dataFile As String, ByVal customFields As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://localhost:" & port & "/DraroLorWS/")
        listener.Start()
        Dim serve As New Threading.Thread(
            Sub()
                Try
                    Do
                        Answer(listener.GetContext(), dataFile, customFields)
                    Loop
                Catch ex As HttpListenerException ' the listener was closed
                End Try
            End Sub)
        serve.IsBackground = True
        serve.Start()
        Return listener
    End Function

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal dataFile As String, ByVal customFields As Integer)
        Dim response As HttpListenerResponse = context.Response
        If context.Request.HttpMethod <> "POST" OrElse context.Request.Url.AbsolutePath <> "/DraroLorWS/Service.asmx" Then
            response.StatusCode = 404
            response.Close()
            Return
        End If
        Dim action As String = If(context.Request.Headers("SOAPAction"), "").Trim(""""c).Replace("http://tempuri.org/", "")
        response.ContentType = "text/xml; charset=utf-8"
        Dim body As New MemoryStream
        Using w As XmlWriter = XmlWriter.Create(body, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
            w.WriteStartElement("soap", "Envelope", SoapNs)
            w.WriteAttributeString("xmlns", "xsi", Nothing, XsiNs)
            w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            w.WriteStartElement("Body", SoapNs)
            Try
                Select Case action
                    Case "GetLetterTags"
                        Dim tags As New Data.DataSet
                        tags.ReadXml(dataFile)
                        WriteResult(w, action, Nothing, Nothing)
                        tags.WriteXmlSchema(w)
                        tags.WriteXml(w, Data.XmlWriteMode.DiffGram)
                    Case "GetLastSyncDateTime"
                        ' "s" gives whole seconds.
                        WriteResult(w, action, "xsd:dateTime", File.GetLastWriteTime(dataFile).ToString("s"))
                    Case "GetLetterTagsCustomFieldCounts"
                        WriteResult(w, action, "xsd:int", customFields.ToString)
                    Case Else
                        Throw New InvalidOperationException("Server did not recognize the value of HTTP Header SOAPAction: " & action & ".")
                End Select
                w.WriteEndElement()
                w.WriteEndElement()
            Catch ex As Exception
                w.WriteStartElement("Fault", SoapNs)
                w.WriteElementString("faultcode", "soap:Client")
                w.WriteElementString("faultstring", ex.Message)
                response.StatusCode = 500
            End Try
            w.WriteEndDocument()
        End Using
        response.OutputStream.Write(body.ToArray(), 0, CInt(body.Length))
        response.Close()
    End Sub

    ' Opens <actionResponse><actionResult>, typed with xsi:type where a type is given, and
    ' writes the value if one is given.
    Private Sub WriteResult(ByVal w As XmlWriter, ByVal action As String, ByVal xsiType As String, ByVal value As String)
        w.WriteStartElement(action & "Response", "http://tempuri.org/")
        w.WriteStartElement(action & "Result", "http://tempuri.org/")
        If xsiType IsNot Nothing Then w.WriteAttributeString("type", XsiNs, xsiType)
        If value IsNot Nothing Then w.WriteString(value)
    End Sub
End Module
