' Client proxy that calls eight SOAP document-literal operations over HTTP, with all transport and
' XML work done by the inherited SoapHttpClientProtocol. Each operation is offered four ways, and
' all of them go through the base class. A blocking call uses Invoke, and a Begin/End pair uses
' BeginInvoke and EndInvoke. An event-based XxxAsync call uses InvokeAsync, whose completion
' reaches a private OnXxxOperationCompleted handler that raises the public XxxCompleted event.
' Apart from inherited settings such as Url, the shared state per instance is the set of lazily
' created completion delegates and the event handler lists. Each End call needs the IAsyncResult
' from its own Begin call, and CancelAsync matches the userState passed to an XxxAsync call.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ISDSServices.WSDM_Operations

    ''' <summary>
    ''' XmlInclude registers the three listed types with the serializer up front, so it can write
    ''' and read them where they appear in place of a member's declared type. The binding attribute
    ''' gives the binding name and target namespace that every operation below belongs to.
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="dmOperationsBinding", [Namespace]:="http://isds.czechpoint.cz/v20"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tMultipleMessageEnvelopeSub)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tFile)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tMessageEnvelopeSub))>  _
    Public Class dmOperationsWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion delegates handed to InvokeAsync, one per operation. Each stays Nothing until
        ''' the first XxxAsync call for that operation, and is then reused for every later call on
        ''' this instance.
        ''' </summary>
        Private CreateMessageOperationCompleted As System.Threading.SendOrPostCallback

        Private MessageDownloadOperationCompleted As System.Threading.SendOrPostCallback

        Private SignedMessageDownloadOperationCompleted As System.Threading.SendOrPostCallback

        Private SignedSentMessageDownloadOperationCompleted As System.Threading.SendOrPostCallback

        Private DummyOperationOperationCompleted As System.Threading.SendOrPostCallback

        Private CreateMultipleMessageOperationCompleted As System.Threading.SendOrPostCallback

        Private AuthenticateMessageOperationCompleted As System.Threading.SendOrPostCallback

        Private ResignISDSDocumentOperationCompleted As System.Threading.SendOrPostCallback

        Public Sub New()
            MyBase.New()
            ' Default endpoint only. Invoke, BeginInvoke and InvokeAsync read Url when they are
            ' called, so assigning Url after construction redirects all later calls.
            Me.Url = "https://ws1.mojedatovaschranka.cz/DS/dz"
        End Sub

        ''' <summary>
        ''' VB backs each event with a hidden XxxCompletedEvent field, which the
        ''' OnXxxOperationCompleted handlers test. Handlers run through the synchronization context
        ''' captured when XxxAsync was called, for example the UI thread in a forms application.
        ''' </summary>
        Public Event CreateMessageCompleted As CreateMessageCompletedEventHandler

        Public Event MessageDownloadCompleted As MessageDownloadCompletedEventHandler

        Public Event SignedMessageDownloadCompleted As SignedMessageDownloadCompletedEventHandler

        Public Event SignedSentMessageDownloadCompleted As SignedSentMessageDownloadCompletedEventHandler

        Public Event DummyOperationCompleted As DummyOperationCompletedEventHandler

        Public Event CreateMultipleMessageCompleted As CreateMultipleMessageCompletedEventHandler

        Public Event AuthenticateMessageCompleted As AuthenticateMessageCompletedEventHandler

        Public Event ResignISDSDocumentCompleted As ResignISDSDocumentCompletedEventHandler

        ''' <summary>
        ''' With literal use and Bare style, the single argument is serialized as the whole SOAP
        ''' body element named by its XmlElement attribute. The response body element is read back
        ''' into the return type. The empty first argument sends an empty SOAPAction header.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function CreateMessage(<System.Xml.Serialization.XmlElementAttribute("CreateMessage", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal CreateMessage1 As tMessageCreateInput) As <System.Xml.Serialization.XmlElementAttribute("CreateMessageResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tMessageCreateOutput
            ' Invoke finds this method through reflection by the name string to read its
            ' attributes, so the string must stay equal to the method name. It blocks until the
            ' reply is parsed, and it throws SoapException on a SOAP fault or WebException on a
            ' transport failure.
            Dim results() As Object = Me.Invoke("CreateMessage", New Object() {CreateMessage1})
            ' Slot 0 of the result array holds the deserialized response body, which is cast to
            ' the declared output type.
            Return CType(results(0),tMessageCreateOutput)
        End Function

        ''' <summary>
        ''' Starts the same request without blocking the caller. The callback may run on a worker
        ''' thread, and asyncState comes back as IAsyncResult.AsyncState.
        ''' </summary>
        Public Function BeginCreateMessage(ByVal CreateMessage1 As tMessageCreateInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CreateMessage", New Object() {CreateMessage1}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Takes the IAsyncResult returned by BeginCreateMessage. It waits if the call is still
        ''' running and rethrows any fault or transport error raised during it.
        ''' </summary>
        Public Function EndCreateMessage(ByVal asyncResult As System.IAsyncResult) As tMessageCreateOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tMessageCreateOutput)
        End Function

        ''' <summary>
        ''' Shorthand with no userState, so the completed event reports Nothing as UserState.
        ''' </summary>
        Public Overloads Sub CreateMessageAsync(ByVal CreateMessage1 As tMessageCreateInput)
            Me.CreateMessageAsync(CreateMessage1, Nothing)
        End Sub

        Public Overloads Sub CreateMessageAsync(ByVal CreateMessage1 As tMessageCreateInput, ByVal userState As Object)
            ' The delegate is built once and cached in its field, so repeated asynchronous calls
            ' reuse it instead of allocating a new one each time.
            If (Me.CreateMessageOperationCompleted Is Nothing) Then
                Me.CreateMessageOperationCompleted = AddressOf Me.OnCreateMessageOperationCompleted
            End If
            ' Returns at once. When the reply or an error arrives, the base class posts
            ' OnCreateMessageOperationCompleted to the captured context with an
            ' InvokeCompletedEventArgs. userState travels through unchanged and is the key that
            ' CancelAsync uses to pick this call.
            Me.InvokeAsync("CreateMessage", New Object() {CreateMessage1}, Me.CreateMessageOperationCompleted, userState)
        End Sub

        Private Sub OnCreateMessageOperationCompleted(ByVal arg As Object)
            ' With no subscriber, no event args are built and the outcome of the call, including
            ' any error, is dropped.
            If (Not (Me.CreateMessageCompletedEvent) Is Nothing) Then
                ' The base class hands its completion data to this callback as a plain Object, so
                ' it is cast back before use.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are forwarded as received. Results holds
                ' the reply only when the call succeeded, while Error and Cancelled report the
                ' other outcomes.
                RaiseEvent CreateMessageCompleted(Me, New CreateMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes a tIDMessInput, the same input type used by the two signed download operations
        ''' below, so one request object can serve all three.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function MessageDownload(<System.Xml.Serialization.XmlElementAttribute("MessageDownload", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal MessageDownload1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("MessageDownloadResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tMessDownOutput
            ' As with CreateMessage, this name string must match the method name for the
            ' reflection lookup inside Invoke.
            Dim results() As Object = Me.Invoke("MessageDownload", New Object() {MessageDownload1})
            Return CType(results(0),tMessDownOutput)
        End Function

        Public Function BeginMessageDownload(ByVal MessageDownload1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MessageDownload", New Object() {MessageDownload1}, callback, asyncState)
        End Function

        Public Function EndMessageDownload(ByVal asyncResult As System.IAsyncResult) As tMessDownOutput
            ' Rethrows here any exception that ended the asynchronous call, before the cast is
            ' reached.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tMessDownOutput)
        End Function

        Public Overloads Sub MessageDownloadAsync(ByVal MessageDownload1 As tIDMessInput)
            Me.MessageDownloadAsync(MessageDownload1, Nothing)
        End Sub

        Public Overloads Sub MessageDownloadAsync(ByVal MessageDownload1 As tIDMessInput, ByVal userState As Object)
            If (Me.MessageDownloadOperationCompleted Is Nothing) Then
                Me.MessageDownloadOperationCompleted = AddressOf Me.OnMessageDownloadOperationCompleted
            End If
            Me.InvokeAsync("MessageDownload", New Object() {MessageDownload1}, Me.MessageDownloadOperationCompleted, userState)
        End Sub

        Private Sub OnMessageDownloadOperationCompleted(ByVal arg As Object)
            If (Not (Me.MessageDownloadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent MessageDownloadCompleted(Me, New MessageDownloadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Shares both its input and output types with SignedSentMessageDownload. Only the
        ''' operation name and the body elements sent and expected differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function SignedMessageDownload(<System.Xml.Serialization.XmlElementAttribute("SignedMessageDownload", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal SignedMessageDownload1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("SignedMessageDownloadResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tSignedMessDownOutput
            ' Because the argument and return types are identical to those of
            ' SignedSentMessageDownload, a wrong name string here would still compile and would
            ' quietly call the other operation.
            Dim results() As Object = Me.Invoke("SignedMessageDownload", New Object() {SignedMessageDownload1})
            Return CType(results(0),tSignedMessDownOutput)
        End Function

        Public Function BeginSignedMessageDownload(ByVal SignedMessageDownload1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SignedMessageDownload", New Object() {SignedMessageDownload1}, callback, asyncState)
        End Function

        Public Function EndSignedMessageDownload(ByVal asyncResult As System.IAsyncResult) As tSignedMessDownOutput
            ' The cast targets tSignedMessDownOutput, the same type returned by
            ' EndSignedSentMessageDownload.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tSignedMessDownOutput)
        End Function

        Public Overloads Sub SignedMessageDownloadAsync(ByVal SignedMessageDownload1 As tIDMessInput)
            Me.SignedMessageDownloadAsync(SignedMessageDownload1, Nothing)
        End Sub

        Public Overloads Sub SignedMessageDownloadAsync(ByVal SignedMessageDownload1 As tIDMessInput, ByVal userState As Object)
            If (Me.SignedMessageDownloadOperationCompleted Is Nothing) Then
                Me.SignedMessageDownloadOperationCompleted = AddressOf Me.OnSignedMessageDownloadOperationCompleted
            End If
            Me.InvokeAsync("SignedMessageDownload", New Object() {SignedMessageDownload1}, Me.SignedMessageDownloadOperationCompleted, userState)
        End Sub

        Private Sub OnSignedMessageDownloadOperationCompleted(ByVal arg As Object)
            ' Same subscriber check as the other completion handlers: without a handler the result
            ' is discarded.
            If (Not (Me.SignedMessageDownloadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SignedMessageDownloadCompleted(Me, New SignedMessageDownloadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same request and response types as SignedMessageDownload, but the body element is
        ''' SignedSentMessageDownload, so the server sees a different operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function SignedSentMessageDownload(<System.Xml.Serialization.XmlElementAttribute("SignedSentMessageDownload", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal SignedSentMessageDownload1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("SignedSentMessageDownloadResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tSignedMessDownOutput
            ' The name string and the XmlElement names on this method must stay in step with each
            ' other, or requests reach the wrong operation.
            Dim results() As Object = Me.Invoke("SignedSentMessageDownload", New Object() {SignedSentMessageDownload1})
            Return CType(results(0),tSignedMessDownOutput)
        End Function

        Public Function BeginSignedSentMessageDownload(ByVal SignedSentMessageDownload1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SignedSentMessageDownload", New Object() {SignedSentMessageDownload1}, callback, asyncState)
        End Function

        Public Function EndSignedSentMessageDownload(ByVal asyncResult As System.IAsyncResult) As tSignedMessDownOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tSignedMessDownOutput)
        End Function

        Public Overloads Sub SignedSentMessageDownloadAsync(ByVal SignedSentMessageDownload1 As tIDMessInput)
            Me.SignedSentMessageDownloadAsync(SignedSentMessageDownload1, Nothing)
        End Sub

        Public Overloads Sub SignedSentMessageDownloadAsync(ByVal SignedSentMessageDownload1 As tIDMessInput, ByVal userState As Object)
            ' Lazily cached delegate, the same pattern as the other Async overloads.
            If (Me.SignedSentMessageDownloadOperationCompleted Is Nothing) Then
                Me.SignedSentMessageDownloadOperationCompleted = AddressOf Me.OnSignedSentMessageDownloadOperationCompleted
            End If
            Me.InvokeAsync("SignedSentMessageDownload", New Object() {SignedSentMessageDownload1}, Me.SignedSentMessageDownloadOperationCompleted, userState)
        End Sub

        Private Sub OnSignedSentMessageDownloadOperationCompleted(ByVal arg As Object)
            If (Not (Me.SignedSentMessageDownloadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SignedSentMessageDownloadCompleted(Me, New SignedSentMessageDownloadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' OneWay makes this a fire-and-forget operation: the proxy sends the request and does not
        ''' read a SOAP response body, so no return value or SOAP fault from the service reaches the
        ''' caller. IsNullable lets a Nothing argument go out as an element marked xsi:nil instead
        ''' of being left out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", OneWay:=true, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Sub DummyOperation(<System.Xml.Serialization.XmlElementAttribute("DummyOperation", [Namespace]:="http://isds.czechpoint.cz/v20", IsNullable:=true)> ByVal DummyOperation1 As String)
            ' The result array is ignored because a one-way call carries no reply.
            Me.Invoke("DummyOperation", New Object() {DummyOperation1})
        End Sub

        Public Function BeginDummyOperation(ByVal DummyOperation1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DummyOperation", New Object() {DummyOperation1}, callback, asyncState)
        End Function

        Public Sub EndDummyOperation(ByVal asyncResult As System.IAsyncResult)
            ' Still needed after BeginDummyOperation to finish the call and to surface any
            ' transport error it raised.
            Me.EndInvoke(asyncResult)
        End Sub

        Public Overloads Sub DummyOperationAsync(ByVal DummyOperation1 As String)
            Me.DummyOperationAsync(DummyOperation1, Nothing)
        End Sub

        Public Overloads Sub DummyOperationAsync(ByVal DummyOperation1 As String, ByVal userState As Object)
            If (Me.DummyOperationOperationCompleted Is Nothing) Then
                Me.DummyOperationOperationCompleted = AddressOf Me.OnDummyOperationOperationCompleted
            End If
            Me.InvokeAsync("DummyOperation", New Object() {DummyOperation1}, Me.DummyOperationOperationCompleted, userState)
        End Sub

        Private Sub OnDummyOperationOperationCompleted(ByVal arg As Object)
            If (Not (Me.DummyOperationCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No reply values exist, so a plain AsyncCompletedEventArgs is raised, carrying
                ' only the error, the cancellation flag and the state.
                RaiseEvent DummyOperationCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same call shape as CreateMessage, but the multiple-message input and output types are
        ''' serialized under the CreateMultipleMessage and CreateMultipleMessageResponse elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function CreateMultipleMessage(<System.Xml.Serialization.XmlElementAttribute("CreateMultipleMessage", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal CreateMultipleMessage1 As tMultipleMessageCreateInput) As <System.Xml.Serialization.XmlElementAttribute("CreateMultipleMessageResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tMultipleMessageCreateOutput
            Dim results() As Object = Me.Invoke("CreateMultipleMessage", New Object() {CreateMultipleMessage1})
            Return CType(results(0),tMultipleMessageCreateOutput)
        End Function

        Public Function BeginCreateMultipleMessage(ByVal CreateMultipleMessage1 As tMultipleMessageCreateInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CreateMultipleMessage", New Object() {CreateMultipleMessage1}, callback, asyncState)
        End Function

        Public Function EndCreateMultipleMessage(ByVal asyncResult As System.IAsyncResult) As tMultipleMessageCreateOutput
            ' EndInvoke throws here if the asynchronous call failed, so the cast runs only for a
            ' completed reply.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tMultipleMessageCreateOutput)
        End Function

        Public Overloads Sub CreateMultipleMessageAsync(ByVal CreateMultipleMessage1 As tMultipleMessageCreateInput)
            Me.CreateMultipleMessageAsync(CreateMultipleMessage1, Nothing)
        End Sub

        Public Overloads Sub CreateMultipleMessageAsync(ByVal CreateMultipleMessage1 As tMultipleMessageCreateInput, ByVal userState As Object)
            If (Me.CreateMultipleMessageOperationCompleted Is Nothing) Then
                Me.CreateMultipleMessageOperationCompleted = AddressOf Me.OnCreateMultipleMessageOperationCompleted
            End If
            Me.InvokeAsync("CreateMultipleMessage", New Object() {CreateMultipleMessage1}, Me.CreateMultipleMessageOperationCompleted, userState)
        End Sub

        Private Sub OnCreateMultipleMessageOperationCompleted(ByVal arg As Object)
            ' Skips building event args when no handler is attached.
            If (Not (Me.CreateMultipleMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateMultipleMessageCompleted(Me, New CreateMultipleMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same call shape as the other request/response operations. The request and reply are the
        ''' authenticate input and output types under the namespace shared by the whole binding.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function AuthenticateMessage(<System.Xml.Serialization.XmlElementAttribute("AuthenticateMessage", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal AuthenticateMessage1 As tAuthenticateMessageInput) As <System.Xml.Serialization.XmlElementAttribute("AuthenticateMessageResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tAuthenticateMessageOutput
            Dim results() As Object = Me.Invoke("AuthenticateMessage", New Object() {AuthenticateMessage1})
            Return CType(results(0),tAuthenticateMessageOutput)
        End Function

        Public Function BeginAuthenticateMessage(ByVal AuthenticateMessage1 As tAuthenticateMessageInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AuthenticateMessage", New Object() {AuthenticateMessage1}, callback, asyncState)
        End Function

        Public Function EndAuthenticateMessage(ByVal asyncResult As System.IAsyncResult) As tAuthenticateMessageOutput
            ' Must receive the IAsyncResult from BeginAuthenticateMessage on this same proxy
            ' instance.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tAuthenticateMessageOutput)
        End Function

        Public Overloads Sub AuthenticateMessageAsync(ByVal AuthenticateMessage1 As tAuthenticateMessageInput)
            Me.AuthenticateMessageAsync(AuthenticateMessage1, Nothing)
        End Sub

        Public Overloads Sub AuthenticateMessageAsync(ByVal AuthenticateMessage1 As tAuthenticateMessageInput, ByVal userState As Object)
            If (Me.AuthenticateMessageOperationCompleted Is Nothing) Then
                Me.AuthenticateMessageOperationCompleted = AddressOf Me.OnAuthenticateMessageOperationCompleted
            End If
            Me.InvokeAsync("AuthenticateMessage", New Object() {AuthenticateMessage1}, Me.AuthenticateMessageOperationCompleted, userState)
        End Sub

        Private Sub OnAuthenticateMessageOperationCompleted(ByVal arg As Object)
            ' Subscriber check identical to the other handlers. Without a handler, errors from
            ' AuthenticateMessageAsync go unseen.
            If (Not (Me.AuthenticateMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AuthenticateMessageCompleted(Me, New AuthenticateMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The element names on the wire contain a hyphen, which a VB identifier cannot hold, so
        ''' the method uses another name. The XmlElement attributes supply the real request and
        ''' response element names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function ResignISDSDocument(<System.Xml.Serialization.XmlElementAttribute("Re-signISDSDocument", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal ResignISDSDocument1 As tResignDocInput) As <System.Xml.Serialization.XmlElementAttribute("Re-signISDSDocumentResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tResignDocOutput
            ' This string names the VB method, not the hyphenated wire element. Invoke resolves it
            ' by reflection, so it must equal ResignISDSDocument exactly.
            Dim results() As Object = Me.Invoke("ResignISDSDocument", New Object() {ResignISDSDocument1})
            Return CType(results(0),tResignDocOutput)
        End Function

        Public Function BeginResignISDSDocument(ByVal ResignISDSDocument1 As tResignDocInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ResignISDSDocument", New Object() {ResignISDSDocument1}, callback, asyncState)
        End Function

        Public Function EndResignISDSDocument(ByVal asyncResult As System.IAsyncResult) As tResignDocOutput
            ' Casts slot 0 to tResignDocOutput, the type mapped from the hyphenated response
            ' element.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tResignDocOutput)
        End Function

        Public Overloads Sub ResignISDSDocumentAsync(ByVal ResignISDSDocument1 As tResignDocInput)
            Me.ResignISDSDocumentAsync(ResignISDSDocument1, Nothing)
        End Sub

        Public Overloads Sub ResignISDSDocumentAsync(ByVal ResignISDSDocument1 As tResignDocInput, ByVal userState As Object)
            ' Cached on first use, like every other completion delegate in this class.
            If (Me.ResignISDSDocumentOperationCompleted Is Nothing) Then
                Me.ResignISDSDocumentOperationCompleted = AddressOf Me.OnResignISDSDocumentOperationCompleted
            End If
            Me.InvokeAsync("ResignISDSDocument", New Object() {ResignISDSDocument1}, Me.ResignISDSDocumentOperationCompleted, userState)
        End Sub

        Private Sub OnResignISDSDocumentOperationCompleted(ByVal arg As Object)
            ' As in the other handlers, nothing is raised and the outcome is dropped when no
            ' handler is attached.
            If (Not (Me.ResignISDSDocumentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ResignISDSDocumentCompleted(Me, New ResignISDSDocumentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Shadows the base CancelAsync, which is Protected, to make it public. It cancels the
        ''' pending XxxAsync call that was started with the same userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
    End Class

End Namespace
