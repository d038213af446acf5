' SOAP client for the data-box search service, holding a single operation, FindDataBox, in three
' call styles: blocking FindDataBox, the BeginFindDataBox/EndFindDataBox pair, and
' FindDataBoxAsync, which ends by raising FindDataBoxCompleted. Each style wraps the tFindDBInput
' in a one-element object array for the SoapHttpClientProtocol Invoke family and reads the reply
' from the first returned element. Url is set in the constructor and may be changed before a call.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ISDSServices.WSDB_Search
    
    ''' <summary>
    ''' Client of the data-box search service (db_search). Only FindDataBox is called by this
    ''' library, so it is the one operation held here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DataBoxSearchBinding", [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class DataBoxSearch
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback delegate for InvokeAsync; it is created on the first FindDataBoxAsync call and
        ''' reused after that.
        ''' </summary>
        Private FindDataBoxOperationCompleted As System.Threading.SendOrPostCallback
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Fixed default endpoint; assign Url after construction to call another server.
            Me.Url = "https://ws1.mojedatovaschranka.cz/DS/df"
        End Sub
        
        '''<remarks/>
        Public Event FindDataBoxCompleted As FindDataBoxCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
        Public Function FindDataBox(<System.Xml.Serialization.XmlElementAttribute("FindDataBox", [Namespace]:="http://isds.czechpoint.cz/v20")> ByVal FindDataBox1 As tFindDBInput) As <System.Xml.Serialization.XmlElementAttribute("FindDataBoxResponse", [Namespace]:="http://isds.czechpoint.cz/v20")> tFindDBOuput
            ' The string must equal this method's name, since Invoke uses it to find the method's
            ' SOAP attributes; the one response element comes back as results(0).
            Dim results() As Object = Me.Invoke("FindDataBox", New Object() {FindDataBox1})
            Return CType(results(0),tFindDBOuput)
        End Function
        
        '''<remarks/>
        Public Function BeginFindDataBox(ByVal FindDataBox1 As tFindDBInput, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FindDataBox", New Object() {FindDataBox1}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndFindDataBox(ByVal asyncResult As System.IAsyncResult) As tFindDBOuput
            ' EndInvoke waits for the call if it is still running, and any error of the call is
            ' thrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),tFindDBOuput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub FindDataBoxAsync(ByVal FindDataBox1 As tFindDBInput)
            Me.FindDataBoxAsync(FindDataBox1, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub FindDataBoxAsync(ByVal FindDataBox1 As tFindDBInput, ByVal userState As Object)
            If (Me.FindDataBoxOperationCompleted Is Nothing) Then
                Me.FindDataBoxOperationCompleted = AddressOf Me.OnFindDataBoxOperationCompleted
            End If
            ' When the call ends, the callback gets an InvokeCompletedEventArgs with the results,
            ' error, cancellation flag and userState.
            Me.InvokeAsync("FindDataBox", New Object() {FindDataBox1}, Me.FindDataBoxOperationCompleted, userState)
        End Sub
        
        Private Sub OnFindDataBoxOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the outcome is dropped, errors included.
            If (Not (Me.FindDataBoxCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors are not thrown here: they travel in the event arguments and are thrown
                ' only when a handler reads Result.
                RaiseEvent FindDataBoxCompleted(Me, New FindDataBoxCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels a pending FindDataBoxAsync call that was started with the same userState.
            MyBase.CancelAsync(userState)
        End Sub
    End Class
End Namespace
