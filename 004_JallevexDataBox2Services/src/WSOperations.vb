' Message-operations web-service client that applies its connection settings once. Connect copies
' credentials, timeout, proxy and client certificate from IWSConnect and sets process-wide TLS
' options. After that, Connected stays True for the life of the object.
Imports System.Net
Public Class WSOperations
    Inherits ISDSServices.WSDM_Operations.dmOperationsWebService

    Private _connected As Boolean = False
    Private _lastAuthenticationTime As DateTime = Date.Now.AddMinutes(-61)

    Public Sub New()
        MyBase.New
    End Sub

    Public Property Connected As Boolean
        Get
            Return _connected
        End Get
        Private Set(value As Boolean)
            _connected = value
        End Set
    End Property

    Public Sub Connect(connectInfo As IWSConnect)
        ' Later calls do nothing, so changed connectInfo values are not applied.
        If Connected = False Then
            AllowAutoRedirect = True
            UserAgent = connectInfo.UserAgent
            Credentials = connectInfo.Credentials
            Timeout = connectInfo.WSTimeout
            PreAuthenticate = True
            If Not connectInfo.Proxy Is Nothing Then
                Proxy = connectInfo.Proxy
            End If
            If Not connectInfo.Certificate Is Nothing Then
                ' The check keeps a repeated certificate from being added twice.
                If Not ClientCertificates.Contains(connectInfo.Certificate) Then
                    ClientCertificates.Add(connectInfo.Certificate)
                End If
            End If
            ' ServicePointManager settings are shared by the whole process, so this affects every
            ' HttpWebRequest-based connection made afterwards, not only this client.
            NET.ServicePointManager.SecurityProtocol = NET.SecurityProtocolType.Tls12
            NET.ServicePointManager.Expect100Continue = False
            Connected = True
        End If
    End Sub

End Class
