' WSInfo is the info-service client with a connection flag that expires. Connect copies user
' agent, credentials, timeout, proxy and client certificate from IWSConnect onto the inherited
' client and records the time. Connected turns False 59 minutes later, so a later Connect applies
' the settings again.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Public Class WSInfo
    Inherits Jallevex.DataBox2.Services.ISDSServices.WSDM_Info.dmInfoWebService

    Private _connected As Boolean = False
    ''' <summary>
    ''' Starting 61 minutes back puts the stamp plus 59 minutes 2 minutes in the past, so a new
    ''' object reads as not connected.
    ''' </summary>
    Private _lastAuthenticationTime As DateTime = DateTime.Now.AddMinutes(-61)

    Public Property Connected As Boolean
        Get
            If _lastAuthenticationTime.AddMinutes(59) < DateTime.Now Then _connected = False
            Return _connected
        End Get
        Private Set(value As Boolean)
            _connected = value
        End Set
    End Property

    Sub Connect(connectInfo As IWSConnect)

        If Not Connected Then

            Me.AllowAutoRedirect = True
            Me.UserAgent = connectInfo.UserAgent
            Me.Credentials = connectInfo.Credentials
            Me.Timeout = connectInfo.WSTimeout
            Me.PreAuthenticate = True
            If Not connectInfo.Proxy Is Nothing Then
                Me.Proxy = connectInfo.Proxy
            End If
            If Not connectInfo.Certificate Is Nothing Then
                ' The check keeps a repeated Connect from adding the same certificate twice.
                If Not Me.ClientCertificates.Contains(connectInfo.Certificate) Then
                    Me.ClientCertificates.Add(connectInfo.Certificate)
                End If
            End If

            _lastAuthenticationTime = DateTime.Now
            Connected = True
        End If

    End Sub
End Class
