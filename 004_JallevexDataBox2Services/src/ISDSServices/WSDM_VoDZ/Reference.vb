' Client proxy for a SOAP 1.2 web service with seven operations: uploading and downloading
' attachments, and creating, authenticating and downloading big messages. Each operation can be
' called in three ways: a blocking call, a Begin/End pair, or an event-based Async call. All three
' pass the operation name and one request object to the SoapHttpClientProtocol base, which sends
' it as a bare literal body element and returns an object array whose first entry is cast to the
' response type. The Async path keeps one lazily created completion callback per operation, which
' wraps the base's completion data in an operation-specific event-args class. The constructor and
' the Url and UseDefaultCredentials overrides share one flag that decides whether default
' credentials, switched on automatically for a local endpoint, are switched off again when the URL
' moves elsewhere.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Security.Permissions
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ISDSServices.WSDM_VoDZ
    
    ''' <summary>
    ''' XmlInclude registers tFile with the XmlSerializer, so instances of it can be written and
    ''' read where a less specific declared type appears in a message. The binding attribute
    ''' supplies the binding name and namespace that every SoapDocumentMethod below belongs to.
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="dmVoDZBinding", [Namespace]:="http://isds.czechpoint.cz/v20"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tFile))>  _
    Public Class dmVoDZWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback handed to InvokeAsync by UploadAttachmentAsync. It stays Nothing
        ''' until the first Async call, which points it at OnUploadAttachmentOperationCompleted;
        ''' later calls reuse the same delegate instead of allocating a new one. The six fields
        ''' below follow the same rule for their own operations.
        ''' </summary>
        Private UploadAttachmentOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DownloadAttachmentOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateBigMessageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AuthenticateBigMessageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SignedBigMessageDownloadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SignedSentBigMessageDownloadOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Last of the seven per-operation callbacks; each is touched only by its own Async method,
        ''' so adding an operation needs a matching field, event, handler and event-args class.
        ''' </summary>
        Private BigMessageDownloadOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor itself turned on default credentials because the
        ''' starting URL was local. Any assignment through the UseDefaultCredentials property sets
        ''' it True, and from then on the Url setter leaves credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Fixes the SOAP version, sets the endpoint and decides the initial credential mode, in
        ''' that order.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Requests are sent as SOAP 1.2 envelopes rather than the base's 1.1 default.
            Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
            ' Goes through the Url override below, so its credential check runs against whatever
            ' the base held beforehand. The default endpoint is an https URL with no explicit
            ' port, so Uri.Port gives 443; that is below 1024, so the local test fails and the
            ' Else branch runs.
            Me.Url = "https://ws2.czebox.cz/DS/vodz"
            ' Only a localhost endpoint on port 1024 or higher gets default credentials enabled
            ' automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must follow the assignment above: that assignment went through the
                ' UseDefaultCredentials override, which set the flag True. Resetting it here marks
                ' the credentials as automatic. Swapping the two lines would leave the flag True,
                ' and the Url setter would then never switch them off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Returns True only when the URL's host is the name localhost, compared
        ''' case-insensitively, and its port is 1024 or higher. Examples: localhost on port 8080
        ''' gives True; localhost on http's default port 80 gives False; a numeric loopback address
        ''' on port 8080 gives False, because only the host text is compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Guards against constructing a Uri from a missing URL, which would throw; both cases
            ' count as not local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes this constructor throw a UriFormatException,
            ' which is not caught here and reaches the caller.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' AndAlso short-circuits, so the host comparison only runs for ports 1024 and up.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
        
        ''' <summary>
        ''' Shadows the base Url so that changing endpoints can undo automatically enabled default
        ''' credentials. Trace: built with a local URL, the flag is False and credentials are on.
        ''' Setting a non-local URL makes all three tests true, so credentials go off. If the caller
        ''' had assigned UseDefaultCredentials at any point, the second test fails and nothing
        ''' changes.
        ''' </summary>
        Public Overloads Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Because of AndAlso, the new value is only parsed when the current URL is local
                ' and the flag is False. In every other case a malformed value passes straight to
                ' the base without this check throwing.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase so the flag stays False. Moving back to a local URL
                    ' later does not turn credentials on again; only the constructor does that.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned in every case, after any credential change.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller chose a value. Any assignment
        ''' counts, even one that repeats the current value, and it permanently stops the Url setter
        ''' from changing credentials.
        ''' </summary>
        Public Overloads Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' The seven completion events are raised only by the handlers behind the Async methods.
        ''' Blocking calls and Begin/End pairs never raise them.
        ''' </summary>
        Public Event UploadAttachmentCompleted As UploadAttachmentCompletedEventHandler
        
        Public Event DownloadAttachmentCompleted As DownloadAttachmentCompletedEventHandler
        
        Public Event CreateBigMessageCompleted As CreateBigMessageCompletedEventHandler
        
        Public Event AuthenticateBigMessageCompleted As AuthenticateBigMessageCompletedEventHandler
        
        Public Event SignedBigMessageDownloadCompleted As SignedBigMessageDownloadCompletedEventHandler
        
        Public Event SignedSentBigMessageDownloadCompleted As SignedSentBigMessageDownloadCompletedEventHandler
        
        Public Event BigMessageDownloadCompleted As BigMessageDownloadCompletedEventHandler
        
        ''' <summary>
        ''' The empty first argument sends an empty SOAPAction. Bare parameter style puts the
        ''' request object directly in the body as the element named by the parameter's XmlElement
        ''' attribute, and the response is read from the element named on the return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function UploadAttachment(<System.Xml.Serialization.XmlElementAttribute("UploadAttachment", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal UploadAttachment1 As UploadAttachment) As <System.Xml.Serialization.XmlElementAttribute("UploadAttachmentResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> UploadAttachmentResponse
            ' The string must match this method's name, because the base looks up the SOAP and
            ' serialization metadata by that name. A SOAP fault or transport error is thrown from
            ' here to the caller.
            Dim results() As Object = Me.Invoke("UploadAttachment", New Object() {UploadAttachment1})
            ' Bare style yields a single result, the deserialized response element, at index 0.
            Return CType(results(0),UploadAttachmentResponse)
        End Function
        
        ''' <summary>
        ''' Starts the request and returns at once. The callback fires on completion, and
        ''' EndUploadAttachment must be given the returned IAsyncResult to obtain the response or
        ''' the error.
        ''' </summary>
        Public Function BeginUploadAttachment(ByVal UploadAttachment1 As UploadAttachment, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UploadAttachment", New Object() {UploadAttachment1}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call has finished if it has not yet, then rethrows any failure or
        ''' returns the single result.
        ''' </summary>
        Public Function EndUploadAttachment(ByVal asyncResult As System.IAsyncResult) As UploadAttachmentResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),UploadAttachmentResponse)
        End Function
        
        ''' <summary>
        ''' Convenience overload; the completion event then reports a UserState of Nothing.
        ''' </summary>
        Public Overloads Sub UploadAttachmentAsync(ByVal UploadAttachment1 As UploadAttachment)
            Me.UploadAttachmentAsync(UploadAttachment1, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts a non-blocking call whose outcome arrives through UploadAttachmentCompleted.
        ''' userState travels unchanged to the event and is the value CancelAsync matches against.
        ''' </summary>
        Public Overloads Sub UploadAttachmentAsync(ByVal UploadAttachment1 As UploadAttachment, ByVal userState As Object)
            If (Me.UploadAttachmentOperationCompleted Is Nothing) Then
                Me.UploadAttachmentOperationCompleted = AddressOf Me.OnUploadAttachmentOperationCompleted
            End If
            ' InvokeAsync posts the completion callback through the async operation context, so
            ' handlers run on the context that was current when this call was made (the UI thread
            ' in a forms app).
            Me.InvokeAsync("UploadAttachment", New Object() {UploadAttachment1}, Me.UploadAttachmentOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs built by the base. With no subscribers the method
        ''' does nothing, so the response and any error are dropped.
        ''' </summary>
        Private Sub OnUploadAttachmentOperationCompleted(ByVal arg As Object)
            ' UploadAttachmentCompletedEvent is the delegate field Visual Basic creates behind the
            ' event; it is Nothing until a handler is added.
            If (Not (Me.UploadAttachmentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied as received. Results may be
                ' empty when Error is set, which is why Result checks for errors first.
                RaiseEvent UploadAttachmentCompleted(Me, New UploadAttachmentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request pattern as UploadAttachment, mapping the DownloadAttachment request and
        ''' response elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function DownloadAttachment(<System.Xml.Serialization.XmlElementAttribute("DownloadAttachment", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal DownloadAttachment1 As DownloadAttachment) As <System.Xml.Serialization.XmlElementAttribute("DownloadAttachmentResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> DownloadAttachmentResponse
            Dim results() As Object = Me.Invoke("DownloadAttachment", New Object() {DownloadAttachment1})
            Return CType(results(0),DownloadAttachmentResponse)
        End Function
        
        Public Function BeginDownloadAttachment(ByVal DownloadAttachment1 As DownloadAttachment, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DownloadAttachment", New Object() {DownloadAttachment1}, callback, asyncState)
        End Function
        
        Public Function EndDownloadAttachment(ByVal asyncResult As System.IAsyncResult) As DownloadAttachmentResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),DownloadAttachmentResponse)
        End Function
        
        Public Overloads Sub DownloadAttachmentAsync(ByVal DownloadAttachment1 As DownloadAttachment)
            Me.DownloadAttachmentAsync(DownloadAttachment1, Nothing)
        End Sub
        
        ''' <summary>
        ''' Mirrors UploadAttachmentAsync; its callback field is created on first use and reused
        ''' afterwards.
        ''' </summary>
        Public Overloads Sub DownloadAttachmentAsync(ByVal DownloadAttachment1 As DownloadAttachment, ByVal userState As Object)
            If (Me.DownloadAttachmentOperationCompleted Is Nothing) Then
                Me.DownloadAttachmentOperationCompleted = AddressOf Me.OnDownloadAttachmentOperationCompleted
            End If
            Me.InvokeAsync("DownloadAttachment", New Object() {DownloadAttachment1}, Me.DownloadAttachmentOperationCompleted, userState)
        End Sub
        
        Private Sub OnDownloadAttachmentOperationCompleted(ByVal arg As Object)
            If (Not (Me.DownloadAttachmentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DownloadAttachmentCompleted(Me, New DownloadAttachmentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike the other operations, the request and response use the shared tBigMessageInput
        ''' and tBigMessageOutput types. The element names CreateBigMessage and
        ''' CreateBigMessageResponse on the wire are fixed by the XmlElement attributes rather than
        ''' by those type names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function CreateBigMessage(<System.Xml.Serialization.XmlElementAttribute("CreateBigMessage", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal CreateBigMessage1 As tBigMessageInput) As <System.Xml.Serialization.XmlElementAttribute("CreateBigMessageResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tBigMessageOutput
            Dim results() As Object = Me.Invoke("CreateBigMessage", New Object() {CreateBigMessage1})
            ' The cast target is tBigMessageOutput, so a response deserialized as any other type
            ' would fail here with an InvalidCastException.
            Return CType(results(0),tBigMessageOutput)
        End Function
        
        Public Function BeginCreateBigMessage(ByVal CreateBigMessage1 As tBigMessageInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CreateBigMessage", New Object() {CreateBigMessage1}, callback, asyncState)
        End Function
        
        Public Function EndCreateBigMessage(ByVal asyncResult As System.IAsyncResult) As tBigMessageOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tBigMessageOutput)
        End Function
        
        Public Overloads Sub CreateBigMessageAsync(ByVal CreateBigMessage1 As tBigMessageInput)
            Me.CreateBigMessageAsync(CreateBigMessage1, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback pattern; the completion event carries a tBigMessageOutput through
        ''' CreateBigMessageCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub CreateBigMessageAsync(ByVal CreateBigMessage1 As tBigMessageInput, ByVal userState As Object)
            If (Me.CreateBigMessageOperationCompleted Is Nothing) Then
                Me.CreateBigMessageOperationCompleted = AddressOf Me.OnCreateBigMessageOperationCompleted
            End If
            Me.InvokeAsync("CreateBigMessage", New Object() {CreateBigMessage1}, Me.CreateBigMessageOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateBigMessageOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateBigMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateBigMessageCompleted(Me, New CreateBigMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request pattern, mapping the AuthenticateBigMessage request and response elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function AuthenticateBigMessage(<System.Xml.Serialization.XmlElementAttribute("AuthenticateBigMessage", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal AuthenticateBigMessage1 As AuthenticateBigMessage) As <System.Xml.Serialization.XmlElementAttribute("AuthenticateBigMessageResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> AuthenticateBigMessageResponse
            Dim results() As Object = Me.Invoke("AuthenticateBigMessage", New Object() {AuthenticateBigMessage1})
            Return CType(results(0),AuthenticateBigMessageResponse)
        End Function
        
        Public Function BeginAuthenticateBigMessage(ByVal AuthenticateBigMessage1 As AuthenticateBigMessage, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AuthenticateBigMessage", New Object() {AuthenticateBigMessage1}, callback, asyncState)
        End Function
        
        Public Function EndAuthenticateBigMessage(ByVal asyncResult As System.IAsyncResult) As AuthenticateBigMessageResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AuthenticateBigMessageResponse)
        End Function
        
        Public Overloads Sub AuthenticateBigMessageAsync(ByVal AuthenticateBigMessage1 As AuthenticateBigMessage)
            Me.AuthenticateBigMessageAsync(AuthenticateBigMessage1, Nothing)
        End Sub
        
        Public Overloads Sub AuthenticateBigMessageAsync(ByVal AuthenticateBigMessage1 As AuthenticateBigMessage, ByVal userState As Object)
            If (Me.AuthenticateBigMessageOperationCompleted Is Nothing) Then
                Me.AuthenticateBigMessageOperationCompleted = AddressOf Me.OnAuthenticateBigMessageOperationCompleted
            End If
            Me.InvokeAsync("AuthenticateBigMessage", New Object() {AuthenticateBigMessage1}, Me.AuthenticateBigMessageOperationCompleted, userState)
        End Sub
        
        Private Sub OnAuthenticateBigMessageOperationCompleted(ByVal arg As Object)
            If (Not (Me.AuthenticateBigMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AuthenticateBigMessageCompleted(Me, New AuthenticateBigMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request pattern, mapping the SignedBigMessageDownload request and response
        ''' elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function SignedBigMessageDownload(<System.Xml.Serialization.XmlElementAttribute("SignedBigMessageDownload", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal SignedBigMessageDownload1 As SignedBigMessageDownload) As <System.Xml.Serialization.XmlElementAttribute("SignedBigMessageDownloadResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> SignedBigMessageDownloadResponse
            Dim results() As Object = Me.Invoke("SignedBigMessageDownload", New Object() {SignedBigMessageDownload1})
            Return CType(results(0),SignedBigMessageDownloadResponse)
        End Function
        
        Public Function BeginSignedBigMessageDownload(ByVal SignedBigMessageDownload1 As SignedBigMessageDownload, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SignedBigMessageDownload", New Object() {SignedBigMessageDownload1}, callback, asyncState)
        End Function
        
        Public Function EndSignedBigMessageDownload(ByVal asyncResult As System.IAsyncResult) As SignedBigMessageDownloadResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),SignedBigMessageDownloadResponse)
        End Function
        
        Public Overloads Sub SignedBigMessageDownloadAsync(ByVal SignedBigMessageDownload1 As SignedBigMessageDownload)
            Me.SignedBigMessageDownloadAsync(SignedBigMessageDownload1, Nothing)
        End Sub
        
        Public Overloads Sub SignedBigMessageDownloadAsync(ByVal SignedBigMessageDownload1 As SignedBigMessageDownload, ByVal userState As Object)
            If (Me.SignedBigMessageDownloadOperationCompleted Is Nothing) Then
                Me.SignedBigMessageDownloadOperationCompleted = AddressOf Me.OnSignedBigMessageDownloadOperationCompleted
            End If
            Me.InvokeAsync("SignedBigMessageDownload", New Object() {SignedBigMessageDownload1}, Me.SignedBigMessageDownloadOperationCompleted, userState)
        End Sub
        
        Private Sub OnSignedBigMessageDownloadOperationCompleted(ByVal arg As Object)
            If (Not (Me.SignedBigMessageDownloadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SignedBigMessageDownloadCompleted(Me, New SignedBigMessageDownloadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request pattern, mapping the SignedSentBigMessageDownload request and response
        ''' elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function SignedSentBigMessageDownload(<System.Xml.Serialization.XmlElementAttribute("SignedSentBigMessageDownload", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal SignedSentBigMessageDownload1 As SignedSentBigMessageDownload) As <System.Xml.Serialization.XmlElementAttribute("SignedSentBigMessageDownloadResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> SignedSentBigMessageDownloadResponse
            Dim results() As Object = Me.Invoke("SignedSentBigMessageDownload", New Object() {SignedSentBigMessageDownload1})
            Return CType(results(0),SignedSentBigMessageDownloadResponse)
        End Function
        
        Public Function BeginSignedSentBigMessageDownload(ByVal SignedSentBigMessageDownload1 As SignedSentBigMessageDownload, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SignedSentBigMessageDownload", New Object() {SignedSentBigMessageDownload1}, callback, asyncState)
        End Function
        
        Public Function EndSignedSentBigMessageDownload(ByVal asyncResult As System.IAsyncResult) As SignedSentBigMessageDownloadResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),SignedSentBigMessageDownloadResponse)
        End Function
        
        Public Overloads Sub SignedSentBigMessageDownloadAsync(ByVal SignedSentBigMessageDownload1 As SignedSentBigMessageDownload)
            Me.SignedSentBigMessageDownloadAsync(SignedSentBigMessageDownload1, Nothing)
        End Sub
        
        Public Overloads Sub SignedSentBigMessageDownloadAsync(ByVal SignedSentBigMessageDownload1 As SignedSentBigMessageDownload, ByVal userState As Object)
            If (Me.SignedSentBigMessageDownloadOperationCompleted Is Nothing) Then
                Me.SignedSentBigMessageDownloadOperationCompleted = AddressOf Me.OnSignedSentBigMessageDownloadOperationCompleted
            End If
            Me.InvokeAsync("SignedSentBigMessageDownload", New Object() {SignedSentBigMessageDownload1}, Me.SignedSentBigMessageDownloadOperationCompleted, userState)
        End Sub
        
        Private Sub OnSignedSentBigMessageDownloadOperationCompleted(ByVal arg As Object)
            If (Not (Me.SignedSentBigMessageDownloadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SignedSentBigMessageDownloadCompleted(Me, New SignedSentBigMessageDownloadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request pattern, mapping the BigMessageDownload request and response elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function BigMessageDownload(<System.Xml.Serialization.XmlElementAttribute("BigMessageDownload", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal BigMessageDownload1 As BigMessageDownload) As <System.Xml.Serialization.XmlElementAttribute("BigMessageDownloadResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> BigMessageDownloadResponse
            Dim results() As Object = Me.Invoke("BigMessageDownload", New Object() {BigMessageDownload1})
            Return CType(results(0),BigMessageDownloadResponse)
        End Function
        
        Public Function BeginBigMessageDownload(ByVal BigMessageDownload1 As BigMessageDownload, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("BigMessageDownload", New Object() {BigMessageDownload1}, callback, asyncState)
        End Function
        
        Public Function EndBigMessageDownload(ByVal asyncResult As System.IAsyncResult) As BigMessageDownloadResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),BigMessageDownloadResponse)
        End Function
        
        Public Overloads Sub BigMessageDownloadAsync(ByVal BigMessageDownload1 As BigMessageDownload)
            Me.BigMessageDownloadAsync(BigMessageDownload1, Nothing)
        End Sub
        
        Public Overloads Sub BigMessageDownloadAsync(ByVal BigMessageDownload1 As BigMessageDownload, ByVal userState As Object)
            If (Me.BigMessageDownloadOperationCompleted Is Nothing) Then
                Me.BigMessageDownloadOperationCompleted = AddressOf Me.OnBigMessageDownloadOperationCompleted
            End If
            Me.InvokeAsync("BigMessageDownload", New Object() {BigMessageDownload1}, Me.BigMessageDownloadOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raised only when a handler is attached; otherwise the completed download's result is
        ''' discarded.
        ''' </summary>
        Private Sub OnBigMessageDownloadOperationCompleted(ByVal arg As Object)
            If (Not (Me.BigMessageDownloadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BigMessageDownloadCompleted(Me, New BigMessageDownloadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base method is Protected, so shadowing it as Public lets callers cancel a pending
        ''' Async call by passing the same userState they started it with. The matching completion
        ''' event then reports Cancelled, and reading its Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
    End Class
    
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UploadAttachmentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw result array from the base. It is read only through Result, after the
        ''' error check.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only this assembly creates these objects, in
        ''' OnUploadAttachmentOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As UploadAttachmentResponse
            Get
                ' Throws a TargetInvocationException wrapping Error if the call failed, or an
                ' InvalidOperationException if it was cancelled. This way a missing results array
                ' is never indexed.
                Me.RaiseExceptionIfNecessary
                ' Index 0 is the single response element, as in the blocking call.
                Return CType(Me.results(0),UploadAttachmentResponse)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownloadAttachmentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built only by OnDownloadAttachmentOperationCompleted, from the base's completion data.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DownloadAttachmentResponse
            Get
                ' Error or cancellation surfaces here as an exception instead of a Nothing result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),DownloadAttachmentResponse)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CreateBigMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built only by OnCreateBigMessageOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tBigMessageOutput
            Get
                Me.RaiseExceptionIfNecessary
                ' Casts to the shared output type, matching the cast in the blocking
                ' CreateBigMessage.
                Return CType(Me.results(0),tBigMessageOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AuthenticateBigMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built only by OnAuthenticateBigMessageOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As AuthenticateBigMessageResponse
            Get
                ' Throws instead of returning when the call failed or was cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),AuthenticateBigMessageResponse)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SignedBigMessageDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built only by OnSignedBigMessageDownloadOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SignedBigMessageDownloadResponse
            Get
                ' Throws instead of returning when the call failed or was cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),SignedBigMessageDownloadResponse)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SignedSentBigMessageDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built only by OnSignedSentBigMessageDownloadOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As SignedSentBigMessageDownloadResponse
            Get
                ' Throws instead of returning when the call failed or was cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),SignedSentBigMessageDownloadResponse)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BigMessageDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built only by OnBigMessageDownloadOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As BigMessageDownloadResponse
            Get
                ' Throws instead of returning when the call failed or was cancelled, so results(0)
                ' is only read after a successful download.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),BigMessageDownloadResponse)
            End Get
        End Property
    End Class
    
End Namespace
