Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web.Services.Protocols
Imports System
Imports System.Xml.Serialization

Namespace ISDSServices.WSDM_Info
    
    ''' <summary>
    ''' Holds the outcome of one asynchronous GetSignedDeliveryInfo call. DebuggerStepThrough makes
    ''' the debugger step over these members, so stopping inside them needs a breakpoint.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetSignedDeliveryInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Stays as set by the constructor; nothing in this class replaces it.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend limits construction to this assembly. The array is kept by reference, not copied,
        ''' so later writes to it by its creator show through Result.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps these three values and exposes them as Error, Cancelled and
            ' UserState, and VB only allows this call as the first statement of a constructor.
            ' UserState returns the userState object unchanged, so a handler with several calls in
            ' flight can tell which one completed.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The returned tSignDelivMessOutput holds dmSignature as bytes already decoded from
        ''' base64, and dmStatus as a separate tStatus object. Either can be Nothing when its
        ''' element was absent from the reply. A failed or cancelled call never reaches the cast,
        ''' because the check below throws first.
        ''' </summary>
        Public ReadOnly Property Result() As tSignDelivMessOutput
            Get
                ' This must run before the array is read. It throws a TargetInvocationException
                ' wrapping Error when the call failed, or an InvalidOperationException when it was
                ' cancelled. Reading first could hide that cause behind a null or index error if
                ' no results were supplied.
                Me.RaiseExceptionIfNecessary
                ' Only element 0 is read, and any further elements are ignored. CType throws
                ' InvalidCastException if the element has another type, and a Nothing element
                ' comes back as Nothing.
                Return CType(Me.results(0),tSignDelivMessOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern as GetSignedDeliveryInfoCompletedEventArgs. Result rethrows the call's error or
    ''' cancellation before it reads element 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetListOfSentMessagesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' With a zero-length array and no error or cancellation, Result throws
        ''' IndexOutOfRangeException, since nothing guards the read of index 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' A non-Nothing exception is reported through Error even when cancelled is False, and
            ' RaiseExceptionIfNecessary then throws for it. Only Nothing and False together let
            ' Result reach the array.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The records sit two levels down, in Result.dmRecords.dmRecord, and each level can be
        ''' Nothing when its element was missing, so a handler has to check both before iterating.
        ''' dmStatus arrives in the same object, beside the records.
        ''' </summary>
        Public ReadOnly Property Result() As tListOfMessOutput
            Get
                ' When exception is set and cancelled is also True, the error wins. The base
                ' method tests Error before Cancelled, so the caller gets a
                ' TargetInvocationException whose InnerException is that error, not an
                ' InvalidOperationException.
                Me.RaiseExceptionIfNecessary
                ' The received-messages wrapper returns this same tListOfMessOutput type, so one
                ' handler can process both lists.
                Return CType(Me.results(0),tListOfMessOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Built the same way as GetListOfSentMessagesCompletedEventArgs, and only the class name
    ''' differs. Both Result properties hand back a tListOfMessOutput with identical nesting.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetListOfReceivedMessagesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As tListOfMessOutput
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tListOfMessOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result yields tGetStateChangesOutput, whose records each carry only a message ID and a
    ''' status number kept as text. No other record fields are available from this call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMessageStateChangesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As tGetStateChangesOutput
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tGetStateChangesOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' tGetAuthorOutput declares no members, so after a successful call Result gives an object with
    ''' nothing to read. A handler learns only that no error or cancellation was recorded and
    ''' whether element 0 was Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMessageAuthorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As tGetAuthorOutput
            Get
                Me.RaiseExceptionIfNecessary
                ' Returning Nothing here is not an error. RaiseExceptionIfNecessary looks only at
                ' Error and Cancelled, so a Nothing at index 0 reaches the caller as Nothing.
                Return CType(Me.results(0),tGetAuthorOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' GetMessageAuthor2Response is an anonymous XML type with no members, so, as with the author
    ''' call above, Result carries no readable data beyond its existence.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMessageAuthor2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' This and the RegisterForNotifications wrapper return a Response type, where the other
        ''' wrappers return a t-prefixed output type.
        ''' </summary>
        Public ReadOnly Property Result() As GetMessageAuthor2Response
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),GetMessageAuthor2Response)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' tEraseMessageOutput declares no members, so reading Result serves mainly to have an error or
    ''' cancellation thrown.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EraseMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As tEraseMessageOutput
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tEraseMessageOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' tGetListOfErasedOutput has no members, so no entries of any kind can be read from Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetListOfErasedMessagesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As tGetListOfErasedOutput
            Get
                ' Each Result read repeats the error check, so it throws on every access after a
                ' failed or cancelled call, not only the first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tGetListOfErasedOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' tPickUpAsyncOutput declares no members, and any content the reply carried under that element
    ''' is skipped when it is deserialized into this type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PickUpAsyncResponseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As tPickUpAsyncOutput
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tPickUpAsyncOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' tListForNotifOutput is likewise empty, so Result exposes only whether the call completed
    ''' without error or cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetListForNotificationsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As tListForNotifOutput
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tListForNotifOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' RegisterForNotificationsResponse is an anonymous type with no members, and the request type
    ''' RegisterForNotifications in the same namespace is also empty.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegisterForNotificationsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Cast to RegisterForNotificationsResponse after the error and cancellation check, with
        ''' the same cast rules as the other wrappers.
        ''' </summary>
        Public ReadOnly Property Result() As RegisterForNotificationsResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),RegisterForNotificationsResponse)
            End Get
        End Property
    End Class
    
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class VerifyMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tMessageVerifyOutput
            Get
                ' If the call failed, this throws before the cast. Otherwise tMessageVerifyOutput,
                ' which has no members, comes back as an empty object or Nothing.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tMessageVerifyOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MessageEnvelopeDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tMessEnvelDownOutput
            Get
                ' tMessEnvelDownOutput declares no members, so this Result exposes no fields at
                ' all.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tMessEnvelDownOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MarkMessageAsDownloadedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tMarkMessOutput
            Get
                ' tMarkMessOutput holds only dmStatus, so a successful read gives the status code
                ' and message and nothing else.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tMarkMessOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDeliveryInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tDeliveryMessageOutput
            Get
                ' tDeliveryMessageOutput nests its data: dmDelivery holds dmDm, dmHash,
                ' dmQTimestamp, two times, dmMessageStatus and dmEvents, and dmStatus sits beside
                ' it. Every nested level may be Nothing.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tDeliveryMessageOutput)
            End Get
        End Property
    End Class
    
End Namespace
