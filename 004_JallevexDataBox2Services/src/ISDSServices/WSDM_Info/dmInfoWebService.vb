' Wraps fifteen SOAP operations of one binding in a client proxy built on SoapHttpClientProtocol,
' and offers each operation in three call styles: a blocking method, a Begin/End pair, and a pair
' of Async overloads that report through a Completed event. Every style passes the operation name
' as a string to the base class's Invoke, BeginInvoke or InvokeAsync. The base class then reads
' the serialization attributes of the blocking method with that name, so the blocking methods
' define the wire format for all three styles. All calls share the instance's Url and other
' base-class settings. End methods need the IAsyncResult from the matching Begin call, and
' Completed handlers must be attached before the call finishes.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ISDSServices.WSDM_Info
    
    ''' <summary>
    ''' The binding name and the XML namespace repeated in every element attribute below decide the
    ''' element names and namespace the serializer writes and expects, so they have to change
    ''' together with the server's contract and never one at a time. DebuggerStepThrough makes the
    ''' debugger step over these members. DesignerCategory code makes the class open in the code
    ''' editor rather than a designer surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="dmInfoBinding", [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class dmInfoWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds the completion callback for VerifyMessageAsync. It stays Nothing until the first
        ''' Async call, and every later call then reuses it, so one delegate serves all pending
        ''' calls while each call's identity travels in its userState.
        ''' </summary>
        Private VerifyMessageOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Uses the same lazily created callback pattern as the field above, with one field per
        ''' operation. Each field is assigned only by its own Async overload and points only at its
        ''' own completion handler.
        ''' </summary>
        Private MessageEnvelopeDownloadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private MarkMessageAsDownloadedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDeliveryInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSignedDeliveryInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListOfSentMessagesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListOfReceivedMessagesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMessageStateChangesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMessageAuthorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMessageAuthor2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private EraseMessageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListOfErasedMessagesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PickUpAsyncResponseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListForNotificationsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the last of the per-operation callback fields. Adding an operation means adding
        ''' a field here, plus an event, the blocking, Begin, End and two Async methods, and an
        ''' On…OperationCompleted handler, all keyed by the same operation name string.
        ''' </summary>
        Private RegisterForNotificationsOperationCompleted As System.Threading.SendOrPostCallback
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor leaves timeout, credentials and proxy at the base class's
            ' defaults and only Url is changed afterwards, so any other setting a caller needs
            ' must be assigned on the instance before the first call.
            MyBase.New
            ' This is the default endpoint for every operation. Each Invoke, BeginInvoke and
            ' InvokeAsync reads the current Url when it starts, so assigning another Url on the
            ' instance redirects every call made after that.
            Me.Url = "https://ws1.czebox.cz/DS/dx"
        End Sub
        
        '''<remarks/>
        Public Event VerifyMessageCompleted As VerifyMessageCompletedEventHandler
        
        '''<remarks/>
        Public Event MessageEnvelopeDownloadCompleted As MessageEnvelopeDownloadCompletedEventHandler
        
        '''<remarks/>
        Public Event MarkMessageAsDownloadedCompleted As MarkMessageAsDownloadedCompletedEventHandler
        
        '''<remarks/>
        Public Event GetDeliveryInfoCompleted As GetDeliveryInfoCompletedEventHandler
        
        '''<remarks/>
        Public Event GetSignedDeliveryInfoCompleted As GetSignedDeliveryInfoCompletedEventHandler
        
        '''<remarks/>
        Public Event GetListOfSentMessagesCompleted As GetListOfSentMessagesCompletedEventHandler
        
        '''<remarks/>
        Public Event GetListOfReceivedMessagesCompleted As GetListOfReceivedMessagesCompletedEventHandler
        
        '''<remarks/>
        Public Event GetMessageStateChangesCompleted As GetMessageStateChangesCompletedEventHandler
        
        '''<remarks/>
        Public Event GetMessageAuthorCompleted As GetMessageAuthorCompletedEventHandler
        
        '''<remarks/>
        Public Event GetMessageAuthor2Completed As GetMessageAuthor2CompletedEventHandler
        
        '''<remarks/>
        Public Event EraseMessageCompleted As EraseMessageCompletedEventHandler
        
        '''<remarks/>
        Public Event GetListOfErasedMessagesCompleted As GetListOfErasedMessagesCompletedEventHandler
        
        '''<remarks/>
        Public Event PickUpAsyncResponseCompleted As PickUpAsyncResponseCompletedEventHandler
        
        '''<remarks/>
        Public Event GetListForNotificationsCompleted As GetListForNotificationsCompletedEventHandler
        
        '''<remarks/>
        Public Event RegisterForNotificationsCompleted As RegisterForNotificationsCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function VerifyMessage(<System.Xml.Serialization.XmlElementAttribute("VerifyMessage", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal VerifyMessage1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("VerifyMessageResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tMessageVerifyOutput
            ' Blocks until the HTTP response arrives. The base class finds this method by the name
            ' VerifyMessage and serializes VerifyMessage1 as the VerifyMessage body element: Bare
            ' style puts the parameter itself in the SOAP body, and the empty first attribute
            ' argument sends an empty SOAPAction. A SOAP fault is thrown as SoapException and a
            ' transport failure as WebException instead of being returned.
            Dim results() As Object = Me.Invoke("VerifyMessage", New Object() {VerifyMessage1})
            ' Index 0 holds the deserialized return value because the operation has no out
            ' parameters. The cast only changes the static type from Object to
            ' tMessageVerifyOutput.
            Return CType(results(0),tMessageVerifyOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginVerifyMessage(ByVal VerifyMessage1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same request without blocking and returns at once. It reuses the SOAP
            ' metadata of the blocking VerifyMessage method, which the base class looks up by this
            ' string, so renaming that method without changing the string breaks this call as
            ' well. callback runs on a background thread once the response is ready.
            Return Me.BeginInvoke("VerifyMessage", New Object() {VerifyMessage1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndVerifyMessage(ByVal asyncResult As System.IAsyncResult) As tMessageVerifyOutput
            ' Waits if the request is still running, then deserializes the response. A fault or
            ' transport error from the request is thrown here, not from BeginVerifyMessage, and
            ' asyncResult must be the object that BeginVerifyMessage returned on this instance.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tMessageVerifyOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub VerifyMessageAsync(ByVal VerifyMessage1 As tIDMessInput)
            ' Passes Nothing as userState, so every call made through this overload carries the
            ' same empty token. A caller that runs several calls at once, or wants CancelAsync to
            ' target one of them, needs the two-argument overload with a distinct object.
            Me.VerifyMessageAsync(VerifyMessage1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub VerifyMessageAsync(ByVal VerifyMessage1 As tIDMessInput, ByVal userState As Object)
            ' Creates the shared callback on first use only, so later calls reuse the stored
            ' delegate instead of allocating one per request.
            If (Me.VerifyMessageOperationCompleted Is Nothing) Then
                Me.VerifyMessageOperationCompleted = AddressOf Me.OnVerifyMessageOperationCompleted
            End If
            ' Returns immediately. The base class captures the current SynchronizationContext
            ' through an AsyncOperation, so the callback, and with it the Completed event, runs on
            ' the calling thread when that thread has a context such as a UI thread, and on a pool
            ' thread otherwise. userState comes back unchanged in the event arguments.
            Me.InvokeAsync("VerifyMessage", New Object() {VerifyMessage1}, Me.VerifyMessageOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs typed as Object, because
        ''' SendOrPostCallback has a single Object parameter, and turns them into this operation's
        ''' own event arguments.
        ''' </summary>
        Private Sub OnVerifyMessageOperationCompleted(ByVal arg As Object)
            ' VerifyMessageCompletedEvent is the hidden delegate field that Visual Basic creates
            ' for the VerifyMessageCompleted event. Testing it skips building the argument object
            ' when nobody has subscribed, and a handler attached after this point misses the
            ' result.
            If (Not (Me.VerifyMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Forwards Results, Error, Cancelled and UserState unchanged. After a fault or
                ' cancellation, Error or Cancelled is set and Results may hold no usable value, so
                ' handlers check those two first.
                RaiseEvent VerifyMessageCompleted(Me, New VerifyMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function MessageEnvelopeDownload(<System.Xml.Serialization.XmlElementAttribute("MessageEnvelopeDownload", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal MessageEnvelopeDownload1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("MessageEnvelopeDownloadResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tMessEnvelDownOutput
            ' Shares the tIDMessInput request type with VerifyMessage, MarkMessageAsDownloaded,
            ' GetDeliveryInfo and GetSignedDeliveryInfo. Only the element names and the response
            ' type tMessEnvelDownOutput differ, so an input object built for one of these
            ' operations has the shape the others accept.
            Dim results() As Object = Me.Invoke("MessageEnvelopeDownload", New Object() {MessageEnvelopeDownload1})
            Return CType(results(0),tMessEnvelDownOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginMessageEnvelopeDownload(ByVal MessageEnvelopeDownload1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The string must match the blocking method's name exactly, because the base class
            ' looks the operation up by it. A typo shows up at run time, not at compile time.
            Return Me.BeginInvoke("MessageEnvelopeDownload", New Object() {MessageEnvelopeDownload1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndMessageEnvelopeDownload(ByVal asyncResult As System.IAsyncResult) As tMessEnvelDownOutput
            ' The cast to tMessEnvelDownOutput assumes asyncResult came from
            ' BeginMessageEnvelopeDownload. A result from another operation's Begin call carries a
            ' different response type and fails the cast with InvalidCastException.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tMessEnvelDownOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub MessageEnvelopeDownloadAsync(ByVal MessageEnvelopeDownload1 As tIDMessInput)
            ' Uses the same single-argument shortcut as VerifyMessageAsync, so this call cannot be
            ' told apart in the completion event from other calls made with a Nothing state.
            Me.MessageEnvelopeDownloadAsync(MessageEnvelopeDownload1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub MessageEnvelopeDownloadAsync(ByVal MessageEnvelopeDownload1 As tIDMessInput, ByVal userState As Object)
            If (Me.MessageEnvelopeDownloadOperationCompleted Is Nothing) Then
                Me.MessageEnvelopeDownloadOperationCompleted = AddressOf Me.OnMessageEnvelopeDownloadOperationCompleted
            End If
            ' The cached delegate points at OnMessageEnvelopeDownloadOperationCompleted, so
            ' completions of this operation raise only MessageEnvelopeDownloadCompleted and never
            ' another operation's event.
            Me.InvokeAsync("MessageEnvelopeDownload", New Object() {MessageEnvelopeDownload1}, Me.MessageEnvelopeDownloadOperationCompleted, userState)
        End Sub
        
        Private Sub OnMessageEnvelopeDownloadOperationCompleted(ByVal arg As Object)
            If (Not (Me.MessageEnvelopeDownloadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised with Me as sender, so one handler attached to several proxy instances can
                ' tell them apart by sender.
                RaiseEvent MessageEnvelopeDownloadCompleted(Me, New MessageEnvelopeDownloadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function MarkMessageAsDownloaded(<System.Xml.Serialization.XmlElementAttribute("MarkMessageAsDownloaded", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal MarkMessageAsDownloaded1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("MarkMessageAsDownloadedResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tMarkMessOutput
            ' Takes the same request type as VerifyMessage but returns tMarkMessOutput. The
            ' response element name in the return attribute is the element the serializer expects
            ' to find in the reply body.
            Dim results() As Object = Me.Invoke("MarkMessageAsDownloaded", New Object() {MarkMessageAsDownloaded1})
            Return CType(results(0),tMarkMessOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginMarkMessageAsDownloaded(ByVal MarkMessageAsDownloaded1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' asyncState is not sent to the server. It is only stored in the returned IAsyncResult
            ' for the callback or the caller to read back.
            Return Me.BeginInvoke("MarkMessageAsDownloaded", New Object() {MarkMessageAsDownloaded1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndMarkMessageAsDownloaded(ByVal asyncResult As System.IAsyncResult) As tMarkMessOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tMarkMessOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub MarkMessageAsDownloadedAsync(ByVal MarkMessageAsDownloaded1 As tIDMessInput)
            ' Delegates to the two-argument overload, so both overloads share the lazy callback
            ' setup below.
            Me.MarkMessageAsDownloadedAsync(MarkMessageAsDownloaded1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub MarkMessageAsDownloadedAsync(ByVal MarkMessageAsDownloaded1 As tIDMessInput, ByVal userState As Object)
            ' The field is checked on every call but assigned only on the first, so repeated
            ' MarkMessageAsDownloadedAsync calls allocate no new delegate.
            If (Me.MarkMessageAsDownloadedOperationCompleted Is Nothing) Then
                Me.MarkMessageAsDownloadedOperationCompleted = AddressOf Me.OnMarkMessageAsDownloadedOperationCompleted
            End If
            ' userState becomes the token the base class keeps for this pending call, and it is
            ' the value CancelAsync is matched against.
            Me.InvokeAsync("MarkMessageAsDownloaded", New Object() {MarkMessageAsDownloaded1}, Me.MarkMessageAsDownloadedOperationCompleted, userState)
        End Sub
        
        Private Sub OnMarkMessageAsDownloadedOperationCompleted(ByVal arg As Object)
            If (Not (Me.MarkMessageAsDownloadedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent MarkMessageAsDownloadedCompleted(Me, New MarkMessageAsDownloadedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetDeliveryInfo(<System.Xml.Serialization.XmlElementAttribute("GetDeliveryInfo", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetDeliveryInfo1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("GetDeliveryInfoResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tDeliveryMessageOutput
            ' Returns tDeliveryMessageOutput. Like the other blocking calls, it holds the calling
            ' thread for the whole round trip, bounded only by the base class's Timeout setting.
            Dim results() As Object = Me.Invoke("GetDeliveryInfo", New Object() {GetDeliveryInfo1})
            Return CType(results(0),tDeliveryMessageOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetDeliveryInfo(ByVal GetDeliveryInfo1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetDeliveryInfo", New Object() {GetDeliveryInfo1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetDeliveryInfo(ByVal asyncResult As System.IAsyncResult) As tDeliveryMessageOutput
            ' Blocks the calling thread if the response has not arrived yet. Called from the Begin
            ' callback, where the request has already finished, it returns without waiting.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tDeliveryMessageOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetDeliveryInfoAsync(ByVal GetDeliveryInfo1 As tIDMessInput)
            Me.GetDeliveryInfoAsync(GetDeliveryInfo1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetDeliveryInfoAsync(ByVal GetDeliveryInfo1 As tIDMessInput, ByVal userState As Object)
            If (Me.GetDeliveryInfoOperationCompleted Is Nothing) Then
                Me.GetDeliveryInfoOperationCompleted = AddressOf Me.OnGetDeliveryInfoOperationCompleted
            End If
            ' Several GetDeliveryInfoAsync calls can be pending at once, and each raises
            ' GetDeliveryInfoCompleted once with its own userState. Handlers match results to
            ' requests by that value, because completions need not arrive in the order the calls
            ' were made.
            Me.InvokeAsync("GetDeliveryInfo", New Object() {GetDeliveryInfo1}, Me.GetDeliveryInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDeliveryInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDeliveryInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' An exception thrown by a handler here does not propagate back to the
                ' GetDeliveryInfoAsync caller, which has already returned. It surfaces on
                ' whichever thread runs the posted callback.
                RaiseEvent GetDeliveryInfoCompleted(Me, New GetDeliveryInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetSignedDeliveryInfo(<System.Xml.Serialization.XmlElementAttribute("GetSignedDeliveryInfo", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetSignedDeliveryInfo1 As tIDMessInput) As <System.Xml.Serialization.XmlElementAttribute("GetSignedDeliveryInfoResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tSignDelivMessOutput
            ' Differs from GetDeliveryInfo only in its element names and in returning
            ' tSignDelivMessOutput; both take tIDMessInput.
            Dim results() As Object = Me.Invoke("GetSignedDeliveryInfo", New Object() {GetSignedDeliveryInfo1})
            Return CType(results(0),tSignDelivMessOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetSignedDeliveryInfo(ByVal GetSignedDeliveryInfo1 As tIDMessInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' callback may be Nothing when the caller prefers to poll IsCompleted or wait on
            ' AsyncWaitHandle before calling EndGetSignedDeliveryInfo.
            Return Me.BeginInvoke("GetSignedDeliveryInfo", New Object() {GetSignedDeliveryInfo1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetSignedDeliveryInfo(ByVal asyncResult As System.IAsyncResult) As tSignDelivMessOutput
            ' Any exception from the request is rethrown from this call, so error handling for
            ' server faults belongs around EndGetSignedDeliveryInfo, not around the Begin call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tSignDelivMessOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetSignedDeliveryInfoAsync(ByVal GetSignedDeliveryInfo1 As tIDMessInput)
            Me.GetSignedDeliveryInfoAsync(GetSignedDeliveryInfo1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetSignedDeliveryInfoAsync(ByVal GetSignedDeliveryInfo1 As tIDMessInput, ByVal userState As Object)
            If (Me.GetSignedDeliveryInfoOperationCompleted Is Nothing) Then
                Me.GetSignedDeliveryInfoOperationCompleted = AddressOf Me.OnGetSignedDeliveryInfoOperationCompleted
            End If
            Me.InvokeAsync("GetSignedDeliveryInfo", New Object() {GetSignedDeliveryInfo1}, Me.GetSignedDeliveryInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetSignedDeliveryInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSignedDeliveryInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSignedDeliveryInfoCompleted(Me, New GetSignedDeliveryInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetListOfSentMessages(<System.Xml.Serialization.XmlElementAttribute("GetListOfSentMessages", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetListOfSentMessages1 As tListOfSentInput) As <System.Xml.Serialization.XmlElementAttribute("GetListOfSentMessagesResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tListOfMessOutput
            ' Takes tListOfSentInput and returns tListOfMessOutput. This is the same output type
            ' as GetListOfReceivedMessages, so code that consumes the response object can serve
            ' both list operations.
            Dim results() As Object = Me.Invoke("GetListOfSentMessages", New Object() {GetListOfSentMessages1})
            Return CType(results(0),tListOfMessOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetListOfSentMessages(ByVal GetListOfSentMessages1 As tListOfSentInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begin and End form a pair. Each BeginGetListOfSentMessages is matched by one
            ' EndGetListOfSentMessages call, which is the only way to obtain the list or learn of
            ' a failure.
            Return Me.BeginInvoke("GetListOfSentMessages", New Object() {GetListOfSentMessages1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetListOfSentMessages(ByVal asyncResult As System.IAsyncResult) As tListOfMessOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tListOfMessOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetListOfSentMessagesAsync(ByVal GetListOfSentMessages1 As tListOfSentInput)
            Me.GetListOfSentMessagesAsync(GetListOfSentMessages1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetListOfSentMessagesAsync(ByVal GetListOfSentMessages1 As tListOfSentInput, ByVal userState As Object)
            If (Me.GetListOfSentMessagesOperationCompleted Is Nothing) Then
                Me.GetListOfSentMessagesOperationCompleted = AddressOf Me.OnGetListOfSentMessagesOperationCompleted
            End If
            Me.InvokeAsync("GetListOfSentMessages", New Object() {GetListOfSentMessages1}, Me.GetListOfSentMessagesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetListOfSentMessagesOperationCompleted(ByVal arg As Object)
            ' The field is tested before RaiseEvent because the argument object on the next lines
            ' is built before RaiseEvent runs. Relying on RaiseEvent's own Nothing check would
            ' still allocate those arguments when nobody has subscribed.
            If (Not (Me.GetListOfSentMessagesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListOfSentMessagesCompleted(Me, New GetListOfSentMessagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetListOfReceivedMessages(<System.Xml.Serialization.XmlElementAttribute("GetListOfReceivedMessages", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetListOfReceivedMessages1 As tListOfFReceivedInput) As <System.Xml.Serialization.XmlElementAttribute("GetListOfReceivedMessagesResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tListOfMessOutput
            ' The request type tListOfFReceivedInput is distinct from the sent-list input even
            ' though both operations return tListOfMessOutput, so passing the wrong input is
            ' caught at compile time by the parameter type.
            Dim results() As Object = Me.Invoke("GetListOfReceivedMessages", New Object() {GetListOfReceivedMessages1})
            Return CType(results(0),tListOfMessOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetListOfReceivedMessages(ByVal GetListOfReceivedMessages1 As tListOfFReceivedInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetListOfReceivedMessages", New Object() {GetListOfReceivedMessages1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetListOfReceivedMessages(ByVal asyncResult As System.IAsyncResult) As tListOfMessOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tListOfMessOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetListOfReceivedMessagesAsync(ByVal GetListOfReceivedMessages1 As tListOfFReceivedInput)
            Me.GetListOfReceivedMessagesAsync(GetListOfReceivedMessages1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetListOfReceivedMessagesAsync(ByVal GetListOfReceivedMessages1 As tListOfFReceivedInput, ByVal userState As Object)
            If (Me.GetListOfReceivedMessagesOperationCompleted Is Nothing) Then
                Me.GetListOfReceivedMessagesOperationCompleted = AddressOf Me.OnGetListOfReceivedMessagesOperationCompleted
            End If
            ' Both list operations have separate callback fields and events, so a
            ' GetListOfSentMessagesCompleted handler never fires for this call even though the
            ' result type is the same.
            Me.InvokeAsync("GetListOfReceivedMessages", New Object() {GetListOfReceivedMessages1}, Me.GetListOfReceivedMessagesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetListOfReceivedMessagesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListOfReceivedMessagesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListOfReceivedMessagesCompleted(Me, New GetListOfReceivedMessagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetMessageStateChanges(<System.Xml.Serialization.XmlElementAttribute("GetMessageStateChanges", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetMessageStateChanges1 As tGetStateChangesInput) As <System.Xml.Serialization.XmlElementAttribute("GetMessageStateChangesResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tGetStateChangesOutput
            ' tGetStateChangesInput and tGetStateChangesOutput are used by this operation only, so
            ' changes to those types affect no other call in this class.
            Dim results() As Object = Me.Invoke("GetMessageStateChanges", New Object() {GetMessageStateChanges1})
            Return CType(results(0),tGetStateChangesOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetMessageStateChanges(ByVal GetMessageStateChanges1 As tGetStateChangesInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetMessageStateChanges", New Object() {GetMessageStateChanges1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetMessageStateChanges(ByVal asyncResult As System.IAsyncResult) As tGetStateChangesOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tGetStateChangesOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetMessageStateChangesAsync(ByVal GetMessageStateChanges1 As tGetStateChangesInput)
            Me.GetMessageStateChangesAsync(GetMessageStateChanges1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetMessageStateChangesAsync(ByVal GetMessageStateChanges1 As tGetStateChangesInput, ByVal userState As Object)
            If (Me.GetMessageStateChangesOperationCompleted Is Nothing) Then
                Me.GetMessageStateChangesOperationCompleted = AddressOf Me.OnGetMessageStateChangesOperationCompleted
            End If
            ' Like every Async overload here, this returns before any network traffic completes.
            ' Its only result channel is GetMessageStateChangesCompleted, which must already have
            ' a handler attached when the response arrives.
            Me.InvokeAsync("GetMessageStateChanges", New Object() {GetMessageStateChanges1}, Me.GetMessageStateChangesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMessageStateChangesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMessageStateChangesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMessageStateChangesCompleted(Me, New GetMessageStateChangesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetMessageAuthor(<System.Xml.Serialization.XmlElementAttribute("GetMessageAuthor", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetMessageAuthor1 As tGetAuthorInput) As <System.Xml.Serialization.XmlElementAttribute("GetMessageAuthorResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tGetAuthorOutput
            ' Shares tGetAuthorInput with GetMessageAuthor2. The two differ in their response:
            ' this one returns tGetAuthorOutput.
            Dim results() As Object = Me.Invoke("GetMessageAuthor", New Object() {GetMessageAuthor1})
            Return CType(results(0),tGetAuthorOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetMessageAuthor(ByVal GetMessageAuthor1 As tGetAuthorInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetMessageAuthor", New Object() {GetMessageAuthor1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetMessageAuthor(ByVal asyncResult As System.IAsyncResult) As tGetAuthorOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tGetAuthorOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetMessageAuthorAsync(ByVal GetMessageAuthor1 As tGetAuthorInput)
            Me.GetMessageAuthorAsync(GetMessageAuthor1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetMessageAuthorAsync(ByVal GetMessageAuthor1 As tGetAuthorInput, ByVal userState As Object)
            If (Me.GetMessageAuthorOperationCompleted Is Nothing) Then
                Me.GetMessageAuthorOperationCompleted = AddressOf Me.OnGetMessageAuthorOperationCompleted
            End If
            Me.InvokeAsync("GetMessageAuthor", New Object() {GetMessageAuthor1}, Me.GetMessageAuthorOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMessageAuthorOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMessageAuthorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' GetMessageAuthorCompleted and GetMessageAuthor2Completed are separate events, so
                ' subscribing to one never reports results of the other operation.
                RaiseEvent GetMessageAuthorCompleted(Me, New GetMessageAuthorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetMessageAuthor2(<System.Xml.Serialization.XmlElementAttribute("GetMessageAuthor2", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetMessageAuthor21 As tGetAuthorInput) As <System.Xml.Serialization.XmlElementAttribute("GetMessageAuthor2Response", [Namespace]:="http://isds.czechpoint.cz/v20")> GetMessageAuthor2Response
            ' Returns GetMessageAuthor2Response, a type named after the response element itself.
            ' Unlike most output types in this class it has no t prefix, and the same
            ' tGetAuthorInput object can be sent to either author operation.
            Dim results() As Object = Me.Invoke("GetMessageAuthor2", New Object() {GetMessageAuthor21})
            Return CType(results(0),GetMessageAuthor2Response)
        End Function
        
        '''<remarks/>
        Public Function BeginGetMessageAuthor2(ByVal GetMessageAuthor21 As tGetAuthorInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The operation string is GetMessageAuthor2. Passing GetMessageAuthor would send the
            ' request under the other operation's metadata and element names, while
            ' EndGetMessageAuthor2 would still cast to GetMessageAuthor2Response.
            Return Me.BeginInvoke("GetMessageAuthor2", New Object() {GetMessageAuthor21}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetMessageAuthor2(ByVal asyncResult As System.IAsyncResult) As GetMessageAuthor2Response
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Casts to GetMessageAuthor2Response, so an IAsyncResult from BeginGetMessageAuthor,
            ' whose result is tGetAuthorOutput, fails here with an invalid cast.
            Return CType(results(0),GetMessageAuthor2Response)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetMessageAuthor2Async(ByVal GetMessageAuthor21 As tGetAuthorInput)
            Me.GetMessageAuthor2Async(GetMessageAuthor21, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetMessageAuthor2Async(ByVal GetMessageAuthor21 As tGetAuthorInput, ByVal userState As Object)
            If (Me.GetMessageAuthor2OperationCompleted Is Nothing) Then
                Me.GetMessageAuthor2OperationCompleted = AddressOf Me.OnGetMessageAuthor2OperationCompleted
            End If
            Me.InvokeAsync("GetMessageAuthor2", New Object() {GetMessageAuthor21}, Me.GetMessageAuthor2OperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMessageAuthor2OperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMessageAuthor2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMessageAuthor2Completed(Me, New GetMessageAuthor2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function EraseMessage(<System.Xml.Serialization.XmlElementAttribute("EraseMessage", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal EraseMessage1 As tEraseMessageIntput) As <System.Xml.Serialization.XmlElementAttribute("EraseMessageResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tEraseMessageOutput
            ' Sends tEraseMessageIntput and returns tEraseMessageOutput. Because faults are
            ' thrown, a returned object means the server answered with a normal response body,
            ' whatever status that body itself carries.
            Dim results() As Object = Me.Invoke("EraseMessage", New Object() {EraseMessage1})
            Return CType(results(0),tEraseMessageOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginEraseMessage(ByVal EraseMessage1 As tEraseMessageIntput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EraseMessage", New Object() {EraseMessage1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndEraseMessage(ByVal asyncResult As System.IAsyncResult) As tEraseMessageOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tEraseMessageOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EraseMessageAsync(ByVal EraseMessage1 As tEraseMessageIntput)
            Me.EraseMessageAsync(EraseMessage1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EraseMessageAsync(ByVal EraseMessage1 As tEraseMessageIntput, ByVal userState As Object)
            If (Me.EraseMessageOperationCompleted Is Nothing) Then
                Me.EraseMessageOperationCompleted = AddressOf Me.OnEraseMessageOperationCompleted
            End If
            ' The callback field for this operation is set once and kept for the instance's
            ' lifetime, so every EraseMessageAsync call on the instance reports through the same
            ' OnEraseMessageOperationCompleted handler.
            Me.InvokeAsync("EraseMessage", New Object() {EraseMessage1}, Me.EraseMessageOperationCompleted, userState)
        End Sub
        
        Private Sub OnEraseMessageOperationCompleted(ByVal arg As Object)
            If (Not (Me.EraseMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EraseMessageCompleted(Me, New EraseMessageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetListOfErasedMessages(<System.Xml.Serialization.XmlElementAttribute("GetListOfErasedMessages", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetListOfErasedMessages1 As tGetListOfErasedInput) As <System.Xml.Serialization.XmlElementAttribute("GetListOfErasedMessagesResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tGetListOfErasedOutput
            ' Takes tGetListOfErasedInput and returns tGetListOfErasedOutput. Its output type
            ' differs from the one the sent and received list operations share.
            Dim results() As Object = Me.Invoke("GetListOfErasedMessages", New Object() {GetListOfErasedMessages1})
            Return CType(results(0),tGetListOfErasedOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetListOfErasedMessages(ByVal GetListOfErasedMessages1 As tGetListOfErasedInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetListOfErasedMessages", New Object() {GetListOfErasedMessages1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetListOfErasedMessages(ByVal asyncResult As System.IAsyncResult) As tGetListOfErasedOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tGetListOfErasedOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetListOfErasedMessagesAsync(ByVal GetListOfErasedMessages1 As tGetListOfErasedInput)
            Me.GetListOfErasedMessagesAsync(GetListOfErasedMessages1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetListOfErasedMessagesAsync(ByVal GetListOfErasedMessages1 As tGetListOfErasedInput, ByVal userState As Object)
            If (Me.GetListOfErasedMessagesOperationCompleted Is Nothing) Then
                Me.GetListOfErasedMessagesOperationCompleted = AddressOf Me.OnGetListOfErasedMessagesOperationCompleted
            End If
            Me.InvokeAsync("GetListOfErasedMessages", New Object() {GetListOfErasedMessages1}, Me.GetListOfErasedMessagesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetListOfErasedMessagesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListOfErasedMessagesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListOfErasedMessagesCompleted(Me, New GetListOfErasedMessagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function PickUpAsyncResponse(<System.Xml.Serialization.XmlElementAttribute("PickUpAsyncResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal PickUpAsyncResponse1 As tPickUpAsyncInput) As <System.Xml.Serialization.XmlElementAttribute("PickUpAsyncResponseResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tPickUpAsyncOutput
            ' The response element is PickUpAsyncResponseResponse, the request element name with
            ' Response appended, the same rule every operation in this class follows. The
            ' attribute has to keep the doubled word to match the reply's element name.
            Dim results() As Object = Me.Invoke("PickUpAsyncResponse", New Object() {PickUpAsyncResponse1})
            Return CType(results(0),tPickUpAsyncOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginPickUpAsyncResponse(ByVal PickUpAsyncResponse1 As tPickUpAsyncInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PickUpAsyncResponse", New Object() {PickUpAsyncResponse1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndPickUpAsyncResponse(ByVal asyncResult As System.IAsyncResult) As tPickUpAsyncOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tPickUpAsyncOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub PickUpAsyncResponseAsync(ByVal PickUpAsyncResponse1 As tPickUpAsyncInput)
            Me.PickUpAsyncResponseAsync(PickUpAsyncResponse1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PickUpAsyncResponseAsync(ByVal PickUpAsyncResponse1 As tPickUpAsyncInput, ByVal userState As Object)
            If (Me.PickUpAsyncResponseOperationCompleted Is Nothing) Then
                Me.PickUpAsyncResponseOperationCompleted = AddressOf Me.OnPickUpAsyncResponseOperationCompleted
            End If
            ' Follows the same event-based pattern as the other Async overloads; the first Async
            ' in the method name belongs to the operation name PickUpAsyncResponse.
            Me.InvokeAsync("PickUpAsyncResponse", New Object() {PickUpAsyncResponse1}, Me.PickUpAsyncResponseOperationCompleted, userState)
        End Sub
        
        Private Sub OnPickUpAsyncResponseOperationCompleted(ByVal arg As Object)
            If (Not (Me.PickUpAsyncResponseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PickUpAsyncResponseCompleted(Me, New PickUpAsyncResponseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function GetListForNotifications(<System.Xml.Serialization.XmlElementAttribute("GetListForNotifications", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal GetListForNotifications1 As tListForNotifInput) As <System.Xml.Serialization.XmlElementAttribute("GetListForNotificationsResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tListForNotifOutput
            ' Takes tListForNotifInput and returns tListForNotifOutput, both used only by this
            ' operation.
            Dim results() As Object = Me.Invoke("GetListForNotifications", New Object() {GetListForNotifications1})
            Return CType(results(0),tListForNotifOutput)
        End Function
        
        '''<remarks/>
        Public Function BeginGetListForNotifications(ByVal GetListForNotifications1 As tListForNotifInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetListForNotifications", New Object() {GetListForNotifications1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetListForNotifications(ByVal asyncResult As System.IAsyncResult) As tListForNotifOutput
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tListForNotifOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetListForNotificationsAsync(ByVal GetListForNotifications1 As tListForNotifInput)
            Me.GetListForNotificationsAsync(GetListForNotifications1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetListForNotificationsAsync(ByVal GetListForNotifications1 As tListForNotifInput, ByVal userState As Object)
            If (Me.GetListForNotificationsOperationCompleted Is Nothing) Then
                Me.GetListForNotificationsOperationCompleted = AddressOf Me.OnGetListForNotificationsOperationCompleted
            End If
            Me.InvokeAsync("GetListForNotifications", New Object() {GetListForNotifications1}, Me.GetListForNotificationsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetListForNotificationsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListForNotificationsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListForNotificationsCompleted(Me, New GetListForNotificationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function RegisterForNotifications(<System.Xml.Serialization.XmlElementAttribute("RegisterForNotifications", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal RegisterForNotifications1 As RegisterForNotifications) As <System.Xml.Serialization.XmlElementAttribute("RegisterForNotificationsResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> RegisterForNotificationsResponse
            ' The parameter type RegisterForNotifications has the same name as this method, and in
            ' the As clause Visual Basic resolves it to the type. The response type
            ' RegisterForNotificationsResponse follows the element-named pattern of
            ' GetMessageAuthor2Response.
            Dim results() As Object = Me.Invoke("RegisterForNotifications", New Object() {RegisterForNotifications1})
            Return CType(results(0),RegisterForNotificationsResponse)
        End Function
        
        '''<remarks/>
        Public Function BeginRegisterForNotifications(ByVal RegisterForNotifications1 As RegisterForNotifications, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RegisterForNotifications", New Object() {RegisterForNotifications1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndRegisterForNotifications(ByVal asyncResult As System.IAsyncResult) As RegisterForNotificationsResponse
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the deserialized RegisterForNotificationsResponse from index 0 of the
            ' results array, as every End method here does for its own response type.
            Return CType(results(0),RegisterForNotificationsResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RegisterForNotificationsAsync(ByVal RegisterForNotifications1 As RegisterForNotifications)
            Me.RegisterForNotificationsAsync(RegisterForNotifications1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RegisterForNotificationsAsync(ByVal RegisterForNotifications1 As RegisterForNotifications, ByVal userState As Object)
            If (Me.RegisterForNotificationsOperationCompleted Is Nothing) Then
                Me.RegisterForNotificationsOperationCompleted = AddressOf Me.OnRegisterForNotificationsOperationCompleted
            End If
            Me.InvokeAsync("RegisterForNotifications", New Object() {RegisterForNotifications1}, Me.RegisterForNotificationsOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegisterForNotificationsOperationCompleted(ByVal arg As Object)
            If (Not (Me.RegisterForNotificationsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Like the other completion handlers, this one turns the base class's arguments
                ' into this operation's event arguments without inspecting Results. Checking Error
                ' or Cancelled is left to subscribers.
                RaiseEvent RegisterForNotificationsCompleted(Me, New RegisterForNotificationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Shadows exposes the base class's protected CancelAsync publicly. It cancels the
            ' pending InvokeAsync call whose userState equals the argument, after which that
            ' operation's Completed event reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
    End Class
    
End Namespace
