Option Strict Off
Option Explicit On

Namespace ISDSAccount
    
    ''' <summary>
    ''' WCF client of the db_access service (DsManage). The caller gives the binding and the address.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class DataBoxAccessPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType)
        Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType
        
        ''' <summary>
        ''' Binding and address come only from these arguments, so no endpoint section of a
        ''' configuration file is read. The same client serves all four operations below over one
        ''' channel.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Blocks until the reply arrives or the binding's send timeout elapses. A SOAP fault
        ''' arrives as FaultException, and a network failure as CommunicationException or
        ''' TimeoutException. The service's own status code and message come back in dbStatus of the
        ''' returned object.
        ''' </summary>
        Public Function GetOwnerInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginRequest) As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.GetOwnerInfoFromLogin
            ' Channel is created and opened on first access and reused by later calls. Once a call
            ' faults the channel, later calls on this client fail as well, so the client has to be
            ' aborted and a new one made.
            Return MyBase.Channel.GetOwnerInfoFromLogin(request)
        End Function
        
        ''' <summary>
        ''' Begin returns at once. The callback runs on a pool thread when the reply is in, possibly
        ''' before Begin itself has returned, and asyncState comes back unchanged as AsyncState of
        ''' the IAsyncResult.
        ''' </summary>
        Public Function BeginGetOwnerInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.BeginGetOwnerInfoFromLogin
            Return MyBase.Channel.BeginGetOwnerInfoFromLogin(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Takes the IAsyncResult of the matching Begin call and blocks if the call is still
        ''' running. Any error of the call is raised here, when End is called, not by Begin.
        ''' </summary>
        Public Function EndGetOwnerInfoFromLogin(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.EndGetOwnerInfoFromLogin
            ' Calling End without a Begin on this client, or twice for the same result, fails with
            ' an exception.
            Return MyBase.Channel.EndGetOwnerInfoFromLogin(result)
        End Function
        
        ''' <summary>
        ''' Like the owner call, its request is only the placeholder tDummyInput. Of the four
        ''' operations, only ChangeISDSPassword sends data of its own.
        ''' </summary>
        Public Function GetUserInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginRequest) As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.GetUserInfoFromLogin
            Return MyBase.Channel.GetUserInfoFromLogin(request)
        End Function
        
        Public Function BeginGetUserInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.BeginGetUserInfoFromLogin
            Return MyBase.Channel.BeginGetUserInfoFromLogin(request, callback, asyncState)
        End Function
        
        Public Function EndGetUserInfoFromLogin(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.EndGetUserInfoFromLogin
            Return MyBase.Channel.EndGetUserInfoFromLogin(result)
        End Function
        
        ''' <summary>
        ''' Old and new passwords go into the message body as plain strings, so their protection on
        ''' the wire rests wholly on the binding handed to the constructor.
        ''' </summary>
        Public Function ChangeISDSPassword(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordRequest) As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.ChangeISDSPassword
            Return MyBase.Channel.ChangeISDSPassword(request)
        End Function
        
        Public Function BeginChangeISDSPassword(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.BeginChangeISDSPassword
            Return MyBase.Channel.BeginChangeISDSPassword(request, callback, asyncState)
        End Function
        
        Public Function EndChangeISDSPassword(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.EndChangeISDSPassword
            ' The outcome of the change is read from ChangeISDSPasswordResponse1.dbStatus of the
            ' returned message.
            Return MyBase.Channel.EndChangeISDSPassword(result)
        End Function
        
        ''' <summary>
        ''' The result's pswExpDate is Nothing for a password without expiry. Check HasValue before
        ''' reading Value, which throws InvalidOperationException when empty.
        ''' </summary>
        Public Function GetPasswordInfo(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoRequest) As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.GetPasswordInfo
            ' The data sits one level down, in GetPasswordInfoResponse1 of the returned message.
            Return MyBase.Channel.GetPasswordInfo(request)
        End Function
        
        Public Function BeginGetPasswordInfo(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.BeginGetPasswordInfo
            Return MyBase.Channel.BeginGetPasswordInfo(request, callback, asyncState)
        End Function
        
        Public Function EndGetPasswordInfo(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoResponse Implements Jallevex.DataBox2.Services.ISDSAccount.DataBoxAccessPortType.EndGetPasswordInfo
            Return MyBase.Channel.EndGetPasswordInfo(result)
        End Function
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetPasswordInfoRequest
        
        ''' <summary>
        ''' With IsWrapped false, this element is the whole body and is named after the field, since
        ''' no Name is set. The v20 namespace has to match the service schema, or the service does
        ''' not recognise the element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public GetPasswordInfo As tDummyInput
        
        ''' <summary>
        ''' The parameterless constructor lets WCF create the message before filling it; the body
        ''' member stays Nothing until set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Lets a caller build the request in one expression, for example New
        ''' GetPasswordInfoRequest(New tDummyInput()).
        ''' </summary>
        Public Sub New(ByVal GetPasswordInfo As tDummyInput)
            MyBase.New
            Me.GetPasswordInfo = GetPasswordInfo
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetPasswordInfoResponse
        
        ''' <summary>
        ''' A VB member may not share its class's name, hence the suffix 1 on the field. Name and
        ''' ElementName map it back to the GetPasswordInfoResponse element, so these two attribute
        ''' values, not the field name, decide which XML element is read.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPasswordInfoResponse", [Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(ElementName:="GetPasswordInfoResponse", [Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public GetPasswordInfoResponse1 As tGetPasswInfoOutput
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetPasswordInfoResponse1 As tGetPasswInfoOutput)
            MyBase.New
            Me.GetPasswordInfoResponse1 = GetPasswordInfoResponse1
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetOwnerInfoFromLoginRequest
        
        ''' <summary>
        ''' Same unwrapped, namespace-bound shape as GetPasswordInfoRequest. The element name
        ''' GetOwnerInfoFromLogin is taken from the field name, so renaming the field changes the
        ''' XML that is sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public GetOwnerInfoFromLogin As tDummyInput
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetOwnerInfoFromLogin As tDummyInput)
            MyBase.New
            Me.GetOwnerInfoFromLogin = GetOwnerInfoFromLogin
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetOwnerInfoFromLoginResponse
        
        ''' <summary>
        ''' As in GetPasswordInfoResponse, the field can be renamed freely because Name and
        ''' ElementName fix the XML element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOwnerInfoFromLoginResponse", [Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(ElementName:="GetOwnerInfoFromLoginResponse", [Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public GetOwnerInfoFromLoginResponse1 As tGetOwnInfoOutput
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetOwnerInfoFromLoginResponse1 As tGetOwnInfoOutput)
            MyBase.New
            Me.GetOwnerInfoFromLoginResponse1 = GetOwnerInfoFromLoginResponse1
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetUserInfoFromLoginRequest
        
        ''' <summary>
        ''' No Name or ElementName is given, so this field's name is also the body element's name on
        ''' the wire.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public GetUserInfoFromLogin As tDummyInput
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetUserInfoFromLogin As tDummyInput)
            MyBase.New
            Me.GetUserInfoFromLogin = GetUserInfoFromLogin
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetUserInfoFromLoginResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetUserInfoFromLoginResponse", [Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(ElementName:="GetUserInfoFromLoginResponse", [Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public GetUserInfoFromLoginResponse1 As tGetUserInfoOutput
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetUserInfoFromLoginResponse1 As tGetUserInfoOutput)
            MyBase.New
            Me.GetUserInfoFromLoginResponse1 = GetUserInfoFromLoginResponse1
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ChangeISDSPasswordRequest
        
        ''' <summary>
        ''' The only request here with content: a tChngPasswInput written under the element named by
        ''' this field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public ChangeISDSPassword As tChngPasswInput
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ChangeISDSPassword As tChngPasswInput)
            MyBase.New
            Me.ChangeISDSPassword = ChangeISDSPassword
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ChangeISDSPasswordResponse
        
        ''' <summary>
        ''' The reply to a password change carries nothing beyond its status, held in
        ''' tReqStatusOutput.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ChangeISDSPasswordResponse", [Namespace]:="http://isds.czechpoint.cz/v20", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(ElementName:="ChangeISDSPasswordResponse", [Namespace]:="http://isds.czechpoint.cz/v20")>  _
        Public ChangeISDSPasswordResponse1 As tReqStatusOutput
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal ChangeISDSPasswordResponse1 As tReqStatusOutput)
            MyBase.New
            Me.ChangeISDSPasswordResponse1 = ChangeISDSPasswordResponse1
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDummyInput
        
        ''' <summary>
        ''' When this field is left Nothing, XmlSerializer writes no dbDummy element, so the request
        ''' body is just the empty element of the operation.
        ''' </summary>
        Private dbDummyField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property dbDummy() As String
            Get
                Return Me.dbDummyField
            End Get
            Set
                Me.dbDummyField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' pswExpDate is nil when the password does not expire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetPasswInfoOutput
        
        ''' <summary>
        ''' With IsNullable true, Nothing is written as an element with xsi:nil="true", and such an
        ''' element reads back as Nothing. For example, a password without expiry gives
        ''' pswExpDate.HasValue = False while the element is still present in the XML.
        ''' </summary>
        Private pswExpDateField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Order 1 places dbStatus after pswExpDate; XmlSerializer expects the elements in this
        ''' declared sequence.
        ''' </summary>
        Private dbStatusField As tDbReqStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property pswExpDate() As System.Nullable(Of Date)
            Get
                Return Me.pswExpDateField
            End Get
            Set
                Me.pswExpDateField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property dbStatus() As tDbReqStatus
            Get
                Return Me.dbStatusField
            End Get
            Set
                Me.dbStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDbReqStatus
        
        ''' <summary>
        ''' Once Order is set on one element member, XmlSerializer requires it on every such member
        ''' of the class. A member added here without Order makes building the serializer for the
        ''' type fail.
        ''' </summary>
        Private dbStatusCodeField As String
        
        Private dbStatusMessageField As String
        
        ''' <summary>
        ''' Third element (Order 2), after code and message.
        ''' </summary>
        Private dbStatusRefNumberField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property dbStatusCode() As String
            Get
                ' The code is kept as text, so it has to be compared with the exact string the
                ' service sends.
                Return Me.dbStatusCodeField
            End Get
            Set
                Me.dbStatusCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property dbStatusMessage() As String
            Get
                Return Me.dbStatusMessageField
            End Get
            Set
                Me.dbStatusMessageField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property dbStatusRefNumber() As String
            Get
                Return Me.dbStatusRefNumberField
            End Get
            Set
                Me.dbStatusRefNumberField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetOwnInfoOutput
        
        ''' <summary>
        ''' Only dbStatus is mapped. Any further elements in the reply are skipped by XmlSerializer
        ''' rather than failing the read, and their values are not kept.
        ''' </summary>
        Private dbStatusField As tDbReqStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property dbStatus() As tDbReqStatus
            Get
                Return Me.dbStatusField
            End Get
            Set
                Me.dbStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetUserInfoOutput
        
        ''' <summary>
        ''' Mapped like tGetOwnInfoOutput: unmapped reply elements are skipped and only the status
        ''' is kept.
        ''' </summary>
        Private dbStatusField As tDbReqStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property dbStatus() As tDbReqStatus
            Get
                Return Me.dbStatusField
            End Get
            Set
                Me.dbStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tChngPasswInput
        
        ''' <summary>
        ''' Sent first (Order 0), before the new password. Both stay in memory as managed strings at
        ''' least while this object is referenced.
        ''' </summary>
        Private dbOldPasswordField As String
        
        Private dbNewPasswordField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property dbOldPassword() As String
            Get
                Return Me.dbOldPasswordField
            End Get
            Set
                Me.dbOldPasswordField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property dbNewPassword() As String
            Get
                Return Me.dbNewPasswordField
            End Get
            Set
                ' Sent second (Order 1), exactly as set; the setter does not change the value.
                Me.dbNewPasswordField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tReqStatusOutput
        
        ''' <summary>
        ''' The caller learns the outcome of a password change only from this status, or from a
        ''' fault raised by the call.
        ''' </summary>
        Private dbStatusField As tDbReqStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property dbStatus() As tDbReqStatus
            Get
                Return Me.dbStatusField
            End Get
            Set
                Me.dbStatusField = value
            End Set
        End Property
    End Class
    
End Namespace
