' Stands in for the ISDS web services (the Czech data-box system), which can't be reached here.
'
' A console program that serves, on a loopback port, the SOAP operations the product calls:
'   /DS/dx  dm_info        /DS/dz  dm_operations     /DS/df  db_search      (SOAP 1.1)
'   /DS/vodz  VoDZ (SOAP 1.2)                        /DS/DsManage  db_access GetPasswordInfo (WCF client, SOAP 1.1)
' Request and response bodies are (de)serialized with the product's own proxy types: the element
' name, namespace and type of each operation are read from the attributes of the client classes.
' Every request needs HTTP Basic credentials of a user in the state file (401 challenge first; a
' wrong login or an expired password gets 401 again, as ISDS answers).
'
' Command line:  mono ISDS.exe <port> <state file> [<PKCS#12 file> [<its password>]]
'   port        loopback port to listen on (http://127.0.0.1:<port>/)
'   state file  XML with data boxes, users and messages; loaded at start, saved after each change
'               (stubs/ISDS/sample-state.xml is a sample: three boxes, FO, PO and OVM, one user each)
'   PKCS#12     key and certificate that sign the signed answers (CMS SignedData); default ISDS.p12
'               beside ISDS.exe, password "isds". ISDS.p12 is a self-signed test certificate made with
'               openssl req -x509 and openssl pkcs12 -export -legacy; it signs nothing else.
' It prints "ISDS listening on <url>" once it serves, and runs until killed.
Public Class Program

    Public Const V20 As String = "http://isds.czechpoint.cz/v20"
    Private Const Soap11 As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const Soap12 As String = "http://www.w3.org/2003/05/soap-envelope"

    ''' <summary>One operation: request element and type, response element and type.</summary>
    Private Class Op
        Public Name As String
        Public RequestType As Type
        Public ResponseName As String
        Public ResponseType As Type
        Public RequestSerializer As XmlSerializer
        Public ResponseSerializer As XmlSerializer
    End Class

    Private Shared ReadOnly _ops As New Dictionary(Of String, Op)
    Private Shared _store As Store

    Public Shared Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: ISDS.exe <port> <state file> [<PKCS#12 file> [<password>]]")
            Return 2
        End If
        Dim p12 As String = If(args.Length > 2, args(2), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ISDS.p12"))
        Dim cert As New X509Certificate2(p12, If(args.Length > 3, args(3), "isds"), X509KeyStorageFlags.Exportable)
        _store = New Store(args(1), cert)

        AddClient("/DS/dx", GetType(WSDM_Info.dmInfoWebService))
        AddClient("/DS/dz", GetType(WSDM_Operations.dmOperationsWebService))
        AddClient("/DS/df", GetType(WSDB_Search.DataBoxSearch))
        AddClient("/DS/vodz", GetType(WSDM_VoDZ.dmVoDZWebService))
        AddContract("/DS/DsManage", GetType(Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType))

        Dim url As String = "http://127.0.0.1:" & CInt(args(0)) & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Console.WriteLine("ISDS listening on " & url)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        Loop
    End Function

    ''' <summary>The operations of a wsdl.exe client: Bare literal, one parameter element, one result element.</summary>
    Private Shared Sub AddClient(path As String, client As Type)
        For Each m As MethodInfo In client.GetMethods()
            If m.GetCustomAttribute(Of Web.Services.Protocols.SoapDocumentMethodAttribute)() Is Nothing OrElse m.ReturnType Is GetType(Void) Then Continue For
            Dim p As ParameterInfo = m.GetParameters()(0)
            Dim req As XmlElementAttribute = p.GetCustomAttribute(Of XmlElementAttribute)()
            Dim res As XmlElementAttribute = m.ReturnParameter.GetCustomAttribute(Of XmlElementAttribute)()
            _ops(path & "|" & req.ElementName) = New Op With {.Name = req.ElementName, .RequestType = p.ParameterType,
                                                            .ResponseName = res.ElementName, .ResponseType = m.ReturnType}
        Next
    End Sub

    ''' <summary>The operations of a WCF contract with unwrapped message contracts: the one body member is the element.</summary>
    Private Shared Sub AddContract(path As String, contract As Type)
        For Each m As MethodInfo In contract.GetMethods()
            If m.Name.StartsWith("Begin") OrElse m.Name.StartsWith("End") Then Continue For
            Dim req As FieldInfo = BodyMember(m.GetParameters()(0).ParameterType)
            Dim res As FieldInfo = BodyMember(m.ReturnType)
            Dim reqName As String = If(req.GetCustomAttribute(Of ServiceModel.MessageBodyMemberAttribute)().Name, req.Name)
            _ops(path & "|" & reqName) = New Op With {.Name = reqName, .RequestType = req.FieldType,
                                                    .ResponseName = If(res.GetCustomAttribute(Of ServiceModel.MessageBodyMemberAttribute)().Name, res.Name), .ResponseType = res.FieldType}
        Next
    End Sub

    Private Shared Function BodyMember(t As Type) As FieldInfo
        Return t.GetFields().First(Function(f) f.GetCustomAttribute(Of ServiceModel.MessageBodyMemberAttribute)() IsNot Nothing)
    End Function

    Private Shared Sub Serve(ctx As HttpListenerContext)
        Try
            Dim user As User = Login(ctx.Request.Headers("Authorization"))
            If user Is Nothing Then
                ctx.Response.StatusCode = 401
                ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=""ISDS""")
                ctx.Response.Close()
                Return
            End If
            Dim doc As New XmlDocument()
            doc.Load(ctx.Request.InputStream)
            Dim envNs As String = doc.DocumentElement.NamespaceURI
            Dim body As XmlElement = doc.DocumentElement.ChildNodes.OfType(Of XmlElement)().First(Function(e) e.LocalName = "Body")
            Dim reqEl As XmlElement = body.ChildNodes.OfType(Of XmlElement)().First()
            Dim op As Op = Nothing
            Dim result As Object = Nothing
            Dim fault As String = Nothing
            If Not _ops.TryGetValue(ctx.Request.Url.AbsolutePath & "|" & reqEl.LocalName, op) OrElse reqEl.NamespaceURI <> V20 Then
                fault = "Operation " & reqEl.LocalName & " is not served at " & ctx.Request.Url.AbsolutePath
            Else
                SyncLock _ops
                    If op.RequestSerializer Is Nothing Then
                        op.RequestSerializer = New XmlSerializer(op.RequestType, New XmlRootAttribute(op.Name) With {.Namespace = V20})
                        op.ResponseSerializer = New XmlSerializer(op.ResponseType, New XmlRootAttribute(op.ResponseName) With {.Namespace = V20})
                    End If
                End SyncLock
                Dim request As Object = op.RequestSerializer.Deserialize(New XmlNodeReader(reqEl))
                SyncLock _store
                    result = _store.Handle(op.Name, request, user)
                End SyncLock
            End If
            Respond(ctx, envNs, op, result, fault)
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            Try
                Respond(ctx, Soap11, Nothing, Nothing, ex.Message)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>The user whose Basic credentials these are, if the password is right and has not expired.</summary>
    Private Shared Function Login(authorization As String) As User
        If authorization Is Nothing OrElse Not authorization.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Dim pair As String = Encoding.UTF8.GetString(Convert.FromBase64String(authorization.Substring(6).Trim()))
        Dim i As Integer = pair.IndexOf(":"c)
        If i < 0 Then Return Nothing
        SyncLock _store
            Return _store.State.Users.FirstOrDefault(Function(u) u.UserName = pair.Substring(0, i) AndAlso u.Password = pair.Substring(i + 1) AndAlso
                                                         (Not u.PasswordExpires.HasValue OrElse u.PasswordExpires.Value > Date.Now))
        End SyncLock
    End Function

    Private Shared Sub Respond(ctx As HttpListenerContext, envNs As String, op As Op, result As Object, fault As String)
        Dim ms As New MemoryStream()
        Using w As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            w.WriteStartElement("soap", "Envelope", envNs)
            w.WriteStartElement("soap", "Body", envNs)
            If fault Is Nothing Then
                op.ResponseSerializer.Serialize(w, result)
            ElseIf envNs = Soap12 Then
                w.WriteStartElement("soap", "Fault", envNs)
                w.WriteStartElement("soap", "Code", envNs)
                w.WriteElementString("soap", "Value", envNs, "soap:Receiver")
                w.WriteEndElement()
                w.WriteStartElement("soap", "Reason", envNs)
                w.WriteStartElement("soap", "Text", envNs)
                w.WriteAttributeString("xml", "lang", Nothing, "en")
                w.WriteString(fault)
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteEndElement()
            Else
                w.WriteStartElement("soap", "Fault", envNs)
                w.WriteElementString("faultcode", "soap:Server")
                w.WriteElementString("faultstring", fault)
                w.WriteEndElement()
            End If
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        ctx.Response.StatusCode = If(fault Is Nothing, 200, 500)
        ctx.Response.ContentType = If(envNs = Soap12, "application/soap+xml; charset=utf-8", "text/xml; charset=utf-8")
        ctx.Response.ContentLength64 = ms.Length
        ctx.Response.OutputStream.Write(ms.ToArray(), 0, CInt(ms.Length))
        ctx.Response.Close()
    End Sub
End Class
