Option Strict On
Option Explicit On

Namespace ISDSServices.WS_ChangePassword
    
    ''' <summary>
    ''' Members are serialized by name, so TOTP and HOTP must match the service's enumeration values
    ''' exactly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Serializable(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20/asws")>  _
    Public Enum tAuthType
        
        ''' <summary>
        ''' Kept as the bare name TOTP; renaming it changes the value sent to and read from the
        ''' service.
        ''' </summary>
        TOTP
        
        HOTP
    End Enum
    
    ''' <summary>
    ''' The handler receives the completion arguments declared below, which report the error,
    ''' cancellation and caller token through AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")>  _
    Public Delegate Sub SendSMSCodeCompletedEventHandler(ByVal sender As Object, ByVal e As SendSMSCodeCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0")>  _
    Public Delegate Sub ChangePasswordOTPCompletedEventHandler(ByVal sender As Object, ByVal e As ChangePasswordOTPCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SendSMSCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' This holds the call's raw return values as the array passed in. Assigning an array
        ''' stores a reference, so later changes to the caller's array show here.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps the error, the cancelled flag and the caller's token. Its
            ' RaiseExceptionIfNecessary throws a TargetInvocationException that wraps the error,
            ' or an InvalidOperationException when the call was cancelled.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ChangePasswordOTPCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps the error, cancelled flag and token in the same way as
            ' SendSMSCodeCompletedEventArgs, including the same RaiseExceptionIfNecessary
            ' behaviour.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
End Namespace
