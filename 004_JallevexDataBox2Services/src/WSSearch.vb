' Data-box search client whose connection setup expires. Connect applies the IWSConnect settings
' and records the time. Once 59 minutes have passed, Connected reads False again, so the next
' Connect reapplies them.
Imports System.Net

Public Class WSSearch
    Inherits ISDSServices.WSDB_Search.DataBoxSearch

    Private _connected As Boolean = False
    ''' <summary>
    ''' Starts 61 minutes back so that the first read of Connected is False.
    ''' </summary>
    Private _lastAuthenticationTime As DateTime = Date.Now.AddMinutes(-61)

    Public Sub New()
        MyBase.New
    End Sub

    Public Property Connected As Boolean
        Get
            ' For example, a Connect at 10:00 sets the limit at 10:59, and a read at 10:59:01
            ' resets _connected and returns False.
            If _lastAuthenticationTime.AddMinutes(59) < Date.Now Then
                _connected = False
            End If
            Return _connected
        End Get
        Private Set(value As Boolean)
            _connected = value
        End Set
    End Property

    Public Sub Connect(connectInfo As IWSConnect)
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
            _lastAuthenticationTime = Date.Now
            Connected = True
        End If
    End Sub

End Class
