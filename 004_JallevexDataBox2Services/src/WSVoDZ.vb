Imports System.Net
Public Class WSVoDZ
    Inherits ISDSServices.WSDM_VoDZ.dmVoDZWebService

    ''' <summary>
    ''' Only Connect sets this, so once it is True, later Connect calls keep the first settings.
    ''' </summary>
    Private _connected As Boolean = False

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

    ''' <summary>
    ''' Same settings as WSOperations.Connect, applied once.
    ''' </summary>
    Public Sub Connect(connectInfo As IWSConnect)
        ' A second call with a different user agent, credentials, timeout, proxy or certificate
        ' changes nothing on this instance.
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
                If Not ClientCertificates.Contains(connectInfo.Certificate) Then
                    ClientCertificates.Add(connectInfo.Certificate)
                End If
            End If
            ' ServicePointManager settings apply to the whole process, so they also change every
            ' other HTTP client there. With Expect100Continue off, the request body is sent
            ' without first waiting for a 100 Continue reply.
            NET.ServicePointManager.SecurityProtocol = NET.SecurityProtocolType.Tls12
            NET.ServicePointManager.Expect100Continue = False
            Connected = True
        End If
    End Sub

End Class
