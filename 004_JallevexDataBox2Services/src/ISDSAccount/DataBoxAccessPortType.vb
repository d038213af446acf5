' This is a WCF service contract for four account operations: GetOwnerInfoFromLogin,
' GetUserInfoFromLogin, ChangeISDSPassword and GetPasswordInfo. Each appears as a synchronous
' method and as a Begin/End pair. A proxy built on this interface can call either form to reach
' the same service operation. ConfigurationName links the contract to the endpoint entry of that
' name in the client configuration.
Imports System.ServiceModel

Namespace ISDSAccount
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(Namespace:="http://isds.czechpoint.cz/v20", ConfigurationName:="ISDSAccount.DataBoxAccessPortType")>  _
Public Interface DataBoxAccessPortType
    
    ''' <summary>
    ''' The empty Action sends requests with an empty action, and ReplyAction * accepts any reply
    ''' action. XmlSerializerFormat with SupportFaults makes WCF use XmlSerializer for both the
    ''' message body and fault details.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function GetOwnerInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginRequest) As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginResponse
    
    ''' <summary>
    ''' AsyncPattern True pairs this Begin method with EndGetOwnerInfoFromLogin by name, and WCF
    ''' treats the pair as the asynchronous form of the same operation. The callback fires when the
    ''' reply arrives.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="", ReplyAction:="*")>  _
    Function BeginGetOwnerInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
    
    ''' <summary>
    ''' Takes the IAsyncResult from the matching Begin call and returns the response, or rethrows a
    ''' fault the call produced.
    ''' </summary>
    Function EndGetOwnerInfoFromLogin(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.GetOwnerInfoFromLoginResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function GetUserInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginRequest) As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginResponse
    
    <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="", ReplyAction:="*")>  _
    Function BeginGetUserInfoFromLogin(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
    
    Function EndGetUserInfoFromLogin(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.GetUserInfoFromLoginResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ChangeISDSPassword(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordRequest) As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordResponse
    
    <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="", ReplyAction:="*")>  _
    Function BeginChangeISDSPassword(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
    
    Function EndChangeISDSPassword(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.ChangeISDSPasswordResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function GetPasswordInfo(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoRequest) As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoResponse
    
    <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="", ReplyAction:="*")>  _
    Function BeginGetPasswordInfo(ByVal request As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
    
    Function EndGetPasswordInfo(ByVal result As System.IAsyncResult) As Jallevex.DataBox2.Services.ISDSAccount.GetPasswordInfoResponse
End Interface

End Namespace
