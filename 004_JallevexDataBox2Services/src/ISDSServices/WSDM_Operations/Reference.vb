' Declares the XML-serializable data classes for a SOAP message service, plus the event-argument
' classes that return the results of its asynchronous operations. The data classes are
' field-backed properties with no logic. Their attributes alone shape the XML: element names,
' which empty values become xsi:nil, which are left out, and how arrays are wrapped. Each
' event-argument class is built inside this assembly from an object array of call results, an
' error, a cancel flag and a user state. Reading Result first rethrows any error or cancellation,
' then casts the first array slot to that operation's output type.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ISDSServices.WSDM_Operations
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Partial Public Class tReturnedMessageDmDm
        
        ''' <summary>
        ''' The class is an anonymous schema type, so it has no XML type name of its own and is
        ''' serialized only inside its parent element. Unlike most string members here, dmID has no
        ''' IsNullable setting, so a value of Nothing drops the element instead of writing xsi:nil.
        ''' </summary>
        Private dmIDField As String
        
        ''' <summary>
        ''' This member and the other IsNullable strings below write Nothing as an element with
        ''' xsi:nil="true". Reading such an element gives Nothing back, so a nil element and an
        ''' unset value look the same after a round trip.
        ''' </summary>
        Private dbIDSenderField As String
        
        Private dmSenderField As String
        
        Private dmSenderAddressField As String
        
        ''' <summary>
        ''' This is a value type with no Specified companion, so the element is always written. An
        ''' unset instance sends 0, and a reply without the element also leaves 0, which cannot be
        ''' told apart from a real 0.
        ''' </summary>
        Private dmSenderTypeField As Integer
        
        Private dmRecipientField As String
        
        Private dmRecipientAddressField As String
        
        ''' <summary>
        ''' Three states can reach the XML. With dmAmbiguousRecipientSpecified False the element is
        ''' omitted. With it True and the value Nothing, an xsi:nil element is written. Otherwise
        ''' true or false is written.
        ''' </summary>
        Private dmAmbiguousRecipientField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' The serializer sets this to True when the element appears during reading. A caller that
        ''' assigns dmAmbiguousRecipient must also set this to True, or the value is left out of the
        ''' output.
        ''' </summary>
        Private dmAmbiguousRecipientFieldSpecified As Boolean
        
        Private dmSenderOrgUnitField As String
        
        ''' <summary>
        ''' The schema type is xs:integer but the value is kept as text, so no Int32 range or
        ''' numeric conversion applies in this class. A value such as "-5" or "120034" passes
        ''' through exactly as written.
        ''' </summary>
        Private dmSenderOrgUnitNumField As String
        
        Private dbIDRecipientField As String
        
        Private dmRecipientOrgUnitField As String
        
        ''' <summary>
        ''' This uses the same text-held xs:integer form as the sender's unit number, so leading
        ''' zeros or very long digit strings are not normalized here.
        ''' </summary>
        Private dmRecipientOrgUnitNumField As String
        
        Private dmToHandsField As String
        
        Private dmAnnotationField As String
        
        Private dmRecipientRefNumberField As String
        
        ''' <summary>
        ''' Sender and recipient reference numbers are independent free-text values. Neither is
        ''' derived from dmID or from the other.
        ''' </summary>
        Private dmSenderRefNumberField As String
        
        Private dmRecipientIdentField As String
        
        Private dmSenderIdentField As String
        
        ''' <summary>
        ''' Law number and year (next field) are the only legal-title parts typed as xs:integer.
        ''' Both are held as strings, for example "89" and "2012", and no conversion is done.
        ''' </summary>
        Private dmLegalTitleLawField As String
        
        Private dmLegalTitleYearField As String
        
        ''' <summary>
        ''' Section, paragraph and point have no integer typing, so any text is accepted. A mix such
        ''' as "5a" is carried unchanged.
        ''' </summary>
        Private dmLegalTitleSectField As String
        
        Private dmLegalTitleParField As String
        
        Private dmLegalTitlePointField As String
        
        ''' <summary>
        ''' Neither this member nor dmAllowSubstDelivery has a Specified companion, so each is
        ''' always emitted. Nothing becomes an xsi:nil element rather than being omitted, unlike
        ''' dmAmbiguousRecipient.
        ''' </summary>
        Private dmPersonalDeliveryField As System.Nullable(Of Boolean)
        
        Private dmAllowSubstDeliveryField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' This serializes as a dmFiles wrapper holding one dmFile element per array entry. The
        ''' items are declared non-nillable, so no entry is written as xsi:nil. A Nothing array
        ''' leaves out the wrapper, while an empty array writes an empty wrapper.
        ''' </summary>
        Private dmFilesField() As tFilesArrayDmFile
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbIDSender() As String
            Get
                Return Me.dbIDSenderField
            End Get
            Set
                Me.dbIDSenderField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSender() As String
            Get
                Return Me.dmSenderField
            End Get
            Set
                Me.dmSenderField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderAddress() As String
            Get
                Return Me.dmSenderAddressField
            End Get
            Set
                Me.dmSenderAddressField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmSenderType() As Integer
            Get
                Return Me.dmSenderTypeField
            End Get
            Set
                Me.dmSenderTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipient() As String
            Get
                Return Me.dmRecipientField
            End Get
            Set
                Me.dmRecipientField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientAddress() As String
            Get
                Return Me.dmRecipientAddressField
            End Get
            Set
                Me.dmRecipientAddressField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAmbiguousRecipient() As System.Nullable(Of Boolean)
            Get
                Return Me.dmAmbiguousRecipientField
            End Get
            Set
                ' Assigning a value here does not change dmAmbiguousRecipientSpecified. That flag
                ' alone decides whether the element is written at all.
                Me.dmAmbiguousRecipientField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmAmbiguousRecipientSpecified() As Boolean
            Get
                Return Me.dmAmbiguousRecipientFieldSpecified
            End Get
            Set
                Me.dmAmbiguousRecipientFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderOrgUnit() As String
            Get
                Return Me.dmSenderOrgUnitField
            End Get
            Set
                Me.dmSenderOrgUnitField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmSenderOrgUnitNum() As String
            Get
                Return Me.dmSenderOrgUnitNumField
            End Get
            Set
                Me.dmSenderOrgUnitNumField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbIDRecipient() As String
            Get
                Return Me.dbIDRecipientField
            End Get
            Set
                Me.dbIDRecipientField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientOrgUnit() As String
            Get
                Return Me.dmRecipientOrgUnitField
            End Get
            Set
                Me.dmRecipientOrgUnitField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmRecipientOrgUnitNum() As String
            Get
                Return Me.dmRecipientOrgUnitNumField
            End Get
            Set
                Me.dmRecipientOrgUnitNumField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmToHands() As String
            Get
                Return Me.dmToHandsField
            End Get
            Set
                Me.dmToHandsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAnnotation() As String
            Get
                Return Me.dmAnnotationField
            End Get
            Set
                Me.dmAnnotationField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientRefNumber() As String
            Get
                Return Me.dmRecipientRefNumberField
            End Get
            Set
                Me.dmRecipientRefNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderRefNumber() As String
            Get
                Return Me.dmSenderRefNumberField
            End Get
            Set
                Me.dmSenderRefNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientIdent() As String
            Get
                Return Me.dmRecipientIdentField
            End Get
            Set
                Me.dmRecipientIdentField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderIdent() As String
            Get
                Return Me.dmSenderIdentField
            End Get
            Set
                Me.dmSenderIdentField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmLegalTitleLaw() As String
            Get
                Return Me.dmLegalTitleLawField
            End Get
            Set
                Me.dmLegalTitleLawField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmLegalTitleYear() As String
            Get
                Return Me.dmLegalTitleYearField
            End Get
            Set
                Me.dmLegalTitleYearField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitleSect() As String
            Get
                Return Me.dmLegalTitleSectField
            End Get
            Set
                Me.dmLegalTitleSectField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitlePar() As String
            Get
                Return Me.dmLegalTitleParField
            End Get
            Set
                Me.dmLegalTitleParField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitlePoint() As String
            Get
                Return Me.dmLegalTitlePointField
            End Get
            Set
                Me.dmLegalTitlePointField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmPersonalDelivery() As System.Nullable(Of Boolean)
            Get
                Return Me.dmPersonalDeliveryField
            End Get
            Set
                Me.dmPersonalDeliveryField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAllowSubstDelivery() As System.Nullable(Of Boolean)
            Get
                Return Me.dmAllowSubstDeliveryField
            End Get
            Set
                Me.dmAllowSubstDeliveryField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("dmFile", IsNullable:=false)>  _
        Public Property dmFiles() As tFilesArrayDmFile()
            Get
                ' This returns the stored array itself, not a copy, so changes a caller makes to
                ' its elements show through this object.
                Return Me.dmFilesField
            End Get
            Set
                ' The caller's array reference is stored as is, so later changes to that array
                ' change what gets serialized.
                Me.dmFilesField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Partial Public Class tMessDownOutput
        
        ''' <summary>
        ''' This member is nillable, so a reply carrying xsi:nil here deserializes to Nothing. Code
        ''' that reads the downloaded message must handle Nothing and look at dmStatus for the
        ''' outcome.
        ''' </summary>
        Private dmReturnedMessageField As tReturnedMessage
        
        ''' <summary>
        ''' Unlike dmReturnedMessage, this member is not marked nillable, so a status of Nothing is
        ''' left out of the XML instead of being written as nil.
        ''' </summary>
        Private dmStatusField As tStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmReturnedMessage() As tReturnedMessage
            Get
                Return Me.dmReturnedMessageField
            End Get
            Set
                Me.dmReturnedMessageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Partial Public Class tIDMessInput
        
        ''' <summary>
        ''' This is the sole member of the request shape. A Nothing identifier omits the dmID
        ''' element, leaving the request element empty.
        ''' </summary>
        Private dmIDField As String
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Partial Public Class tMessageCreateOutput
        
        ''' <summary>
        ''' Neither member of this output is nillable. Each is omitted from the XML when Nothing,
        ''' and stays Nothing after reading a reply that lacks it.
        ''' </summary>
        Private dmIDField As String
        
        Private dmStatusField As tStatus
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CreateMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the operation's return values in order. Result reads only slot 0, and the array
        ''' reference is kept without copying.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The constructor is Friend, so only code in this assembly creates these objects. The
        ''' exception, cancelled and userState arguments go to AsyncCompletedEventArgs, which
        ''' exposes them as Error, Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tMessageCreateOutput
            Get
                ' This throws before any cast. If Error is set, it throws a
                ' TargetInvocationException wrapping that error; otherwise, if Cancelled is True,
                ' it throws an InvalidOperationException. Result is therefore reachable only after
                ' a successful call.
                Me.RaiseExceptionIfNecessary
                ' Casts slot 0. A slot holding another type throws InvalidCastException, Nothing
                ' passes through as Nothing, and an empty array throws IndexOutOfRangeException.
                Return CType(Me.results(0),tMessageCreateOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class MessageDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This has the same single-array layout as the other completion classes. Only the first
        ''' element is ever read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Arguments are stored without validation, so a Nothing results array is only detected
        ''' when Result indexes it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tMessDownOutput
            Get
                ' The exception check runs on every read of Result, so reading it twice after a
                ' failure throws twice.
                Me.RaiseExceptionIfNecessary
                ' The cast targets tMessDownOutput. The message inside can still be Nothing when
                ' the reply marks it nil.
                Return CType(Me.results(0),tMessDownOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SignedMessageDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Construction matches the other completion classes. Only the declared type of Result
        ''' differs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tSignedMessDownOutput
            Get
                ' This gate runs first, so a failed download never reaches the cast below.
                Me.RaiseExceptionIfNecessary
                ' Uses tSignedMessDownOutput, the same type as
                ' SignedSentMessageDownloadCompletedEventArgs, so the two differ only in which
                ' operation's completion they report.
                Return CType(Me.results(0),tSignedMessDownOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SignedSentMessageDownloadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The userState passed here lets a handler match this completion to the call that started
        ''' it when several downloads run at once.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tSignedMessDownOutput
            Get
                Me.RaiseExceptionIfNecessary
                ' The cast is identical to the received-message variant. Callers cannot tell the
                ' two results apart by type alone.
                Return CType(Me.results(0),tSignedMessDownOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CreateMultipleMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The result array is still read only at slot 0, even though this operation creates
        ''' several messages. The single output object carries them.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tMultipleMessageCreateOutput
            Get
                ' Cancellation or error is raised here, before any per-message data in the output
                ' can be read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),tMultipleMessageCreateOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class AuthenticateMessageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This follows the same results-array pattern. Code that builds it must put the output
        ''' object in slot 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tAuthenticateMessageOutput
            Get
                Me.RaiseExceptionIfNecessary
                ' The cast target is tAuthenticateMessageOutput. An object of any other type in
                ' slot 0 throws InvalidCastException.
                Return CType(Me.results(0),tAuthenticateMessageOutput)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ResignISDSDocumentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This is the last completion class in the file, with the same storage and ownership rules
        ''' as those above.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As tResignDocOutput
            Get
                ' As elsewhere, an error set on this object takes priority over the cancelled flag
                ' when the exception is raised.
                Me.RaiseExceptionIfNecessary
                ' Returns slot 0 as tResignDocOutput. A Nothing in that slot comes back as Nothing
                ' rather than throwing.
                Return CType(Me.results(0),tResignDocOutput)
            End Get
        End Property
    End Class
End Namespace
