' Connector holds one IWSConnect configuration and hands out the four clients WSInfo,
' WSOperations, WSSearch and WSVoDZ. Each CallWS method first sets process-wide TLS 1.2 and turns
' off Expect 100-continue. It then either builds a client or returns the one cached in its field.
' To build one, it picks an address (built-in URL, then WS base, then override property, then a
' test/production host rewrite) and calls Connect with the configuration. Close drops the cached
' clients and the configuration, so it comes at the end of the object's use.
Option Strict On

''' <summary>
''' These are the settings Connector reads and passes to each client's Connect. A non-empty WS
''' replaces everything before the path of the built-in client URLs. TestDS selects which host
''' fragment the URL rewrite produces.
''' </summary>
Public Interface IWSConnect
    ReadOnly Property WS As String
    ReadOnly Property Certificate As System.Security.Cryptography.X509Certificates.X509Certificate
    ReadOnly Property Proxy As System.Net.WebProxy
    ReadOnly Property Credentials As System.Net.NetworkCredential
    ReadOnly Property WSTimeout As Integer
    ReadOnly Property UserAgent As String

    ReadOnly Property DataBoxId As String
    ReadOnly Property Owner As String
    ReadOnly Property TestDS As Boolean
    ReadOnly Property VODZURL As String

    ReadOnly Property AutomatickyStahovatVODZ As Boolean
    ReadOnly Property OdesilatVODZ As Boolean
    ReadOnly Property LimitProObycejneZpravy As Long
End Interface

Public Class Connector
    ''' <summary>
    ''' This is the configuration given to the constructor. Every pass-through property and every
    ''' client build reads it, and Close sets it to Nothing.
    ''' </summary>
    Private _internalCI As IWSConnect

    ''' <summary>
    ''' When these are left empty, each client keeps its URL from IWSConnect.WS or its built-in URL.
    ''' The test/production rewrite still applies.
    ''' </summary>
    Public Property DataBoxInfoUri As String
    Public Property DataBoxSearchUri As String
    Public Property DataBoxOperationsUri As String

    ''' <summary>
    ''' Cached clients are filled by the first CallWS call with useTemporary False and cleared by
    ''' Close.
    ''' </summary>
    Private _objWSInfo As WSInfo
    Private _objWSOperations As WSOperations
    Private _objWSSearch As WSSearch
    Private _objWSVoDZ As WSVoDZ

    ReadOnly Property LimitProObycejneZpravy As Long
        Get
            Return Me._internalCI.LimitProObycejneZpravy
        End Get
    End Property

    ReadOnly Property OdesilatVODZ As Boolean
        Get
            Return Me._internalCI.OdesilatVODZ
        End Get
    End Property

    ReadOnly Property AutomatickyStahovatVODZ As Boolean
        Get
            Return Me._internalCI.AutomatickyStahovatVODZ
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other three address overrides, this one is not settable here; it comes straight
    ''' from IWSConnect.VODZURL.
    ''' </summary>
    ReadOnly Property DataBoxOperationsVODZUri As String
        Get
            Return Me._internalCI.VODZURL
        End Get
    End Property

    Public ReadOnly Property InternalCI As IWSConnect
        Get
            Return Me._internalCI
        End Get
    End Property

    Sub New(ci As IWSConnect)
        Me._internalCI = ci
    End Sub

    ReadOnly Property DataBoxId As String
        Get
            Return Me._internalCI.DataBoxId
        End Get
    End Property

    ''' <summary>
    ''' With useTemporary True, a new client is built on every call and never cached. With False,
    ''' the first call builds and caches it, and later calls return the cache without redoing the
    ''' address or Connect. Example: two calls with False give the same object; a True call in
    ''' between gives a different one and leaves the cache unchanged.
    ''' </summary>
    Function CallWSInfo(useTemporary As Boolean) As Jallevex.DataBox2.Services.WSInfo
        Dim ws As WSInfo = Nothing
        ' ServicePointManager settings are process-wide, so each call reapplies them for every
        ' HTTP connection in the application.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = False
        System.Net.ServicePointManager.Expect100Continue = False
        If useTemporary OrElse _objWSInfo Is Nothing Then
            ws = New WSInfo()
            ' The address steps run in order: built-in URL, then WS base, then a non-empty
            ' DataBoxInfoUri, which overrides both.
            ws.Url = UrlFromWS(ws.Url)
            If Not String.IsNullOrEmpty(DataBoxInfoUri) Then
                If Not ws.Url = DataBoxInfoUri Then
                    ws.Url = DataBoxInfoUri
                End If
            End If
            ' The host rewrite runs last, so it also changes an override address. A URL containing
            ' neither fragment passes through unchanged.
            If Me._internalCI.TestDS Then
                ws.Url = ws.Url.Replace("mojedatovaschranka", "czebox")
            Else
                ws.Url = ws.Url.Replace("czebox", "mojedatovaschranka")
            End If
            ws.Connect(Me._internalCI)
        End If
        ' When a cached client exists, the If block above was skipped, so ws is still Nothing here
        ' and is replaced by the cache.
        If Not useTemporary Then
            If _objWSInfo Is Nothing Then
                _objWSInfo = ws
            Else
                ws = _objWSInfo
            End If
        End If
        Return ws
    End Function
    ''' <summary>
    ''' This follows the same build-or-cache flow as CallWSInfo, with DataBoxOperationsUri as the
    ''' override.
    ''' </summary>
    Function CallWSOperations(useTemporary As Boolean) As Jallevex.DataBox2.Services.WSOperations
        Dim ws As WSOperations = Nothing
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = False
        System.Net.ServicePointManager.Expect100Continue = False
        If useTemporary OrElse _objWSOperations Is Nothing Then
            ws = New WSOperations()
            ws.Url = UrlFromWS(ws.Url)
            If Not String.IsNullOrEmpty(DataBoxOperationsUri) Then
                If Not ws.Url = DataBoxOperationsUri Then
                    ws.Url = DataBoxOperationsUri
                End If
            End If
            If Me._internalCI.TestDS Then
                ws.Url = ws.Url.Replace("mojedatovaschranka", "czebox")
            Else
                ws.Url = ws.Url.Replace("czebox", "mojedatovaschranka")
            End If

            ws.Connect(Me._internalCI)
        End If
        If Not useTemporary Then
            If _objWSOperations Is Nothing Then
                _objWSOperations = ws
            Else
                ws = _objWSOperations
            End If
        End If
        Return ws
    End Function
    ''' <summary>
    ''' This follows the same flow but without the WS base step: the address is the built-in one or
    ''' a non-empty VODZURL, followed by the host rewrite.
    ''' </summary>
    Function CallWSVoDZ(useTemporary As Boolean) As Jallevex.DataBox2.Services.WSVoDZ
        Dim ws As WSVoDZ = Nothing
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = False
        If useTemporary OrElse _objWSVoDZ Is Nothing Then
            ws = New WSVoDZ()
            If Not String.IsNullOrEmpty(DataBoxOperationsVODZUri) Then
                If Not ws.Url = DataBoxOperationsVODZUri Then
                    ws.Url = DataBoxOperationsVODZUri
                End If
            End If
            If Me._internalCI.TestDS Then
                ws.Url = ws.Url.Replace("mojedatovaschranka", "czebox")
            Else
                ws.Url = ws.Url.Replace("czebox", "mojedatovaschranka")
            End If

            ws.Connect(Me._internalCI)
        End If
        If Not useTemporary Then
            If _objWSVoDZ Is Nothing Then
                _objWSVoDZ = ws
            Else
                ws = _objWSVoDZ
            End If
        End If
        Return ws
    End Function

    ''' <summary>
    ''' This follows the same build-or-cache flow as CallWSInfo, with DataBoxSearchUri as the
    ''' override.
    ''' </summary>
    Function CallWSSearch(useTemporary As Boolean) As Jallevex.DataBox2.Services.WSSearch
        Dim ws As WSSearch = Nothing
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = False
        System.Net.ServicePointManager.Expect100Continue = False
        If useTemporary OrElse _objWSSearch Is Nothing Then
            ws = New WSSearch()
            ws.Url = UrlFromWS(ws.Url)
            If Not String.IsNullOrEmpty(DataBoxSearchUri) Then
                If Not ws.Url = DataBoxSearchUri Then
                    ws.Url = DataBoxSearchUri
                End If
            End If
            If Me._internalCI.TestDS Then
                ws.Url = ws.Url.Replace("mojedatovaschranka", "czebox")
            Else
                ws.Url = ws.Url.Replace("czebox", "mojedatovaschranka")
            End If

            ws.Connect(Me._internalCI)
        End If
        If Not useTemporary Then
            If _objWSSearch Is Nothing Then
                _objWSSearch = ws
            Else
                ws = _objWSSearch
            End If

        End If


        Return ws
    End Function

    ''' <summary>
    ''' With IWSConnect.WS set, a client's address is WS followed by the path of its built-in
    ''' address (/DS/dx, /DS/dz, /DS/df, /DS/DsManage). Without it, the built-in address stays.
    ''' </summary>
    Friend Function UrlFromWS(builtInUrl As String) As String
        If String.IsNullOrEmpty(Me._internalCI.WS) Then Return builtInUrl
        ' Only AbsolutePath of the built-in address is kept, so any query part is dropped.
        ' Trimming a trailing slash from WS leaves a single slash at the join. A relative
        ' builtInUrl makes New Uri throw.
        Return Me._internalCI.WS.TrimEnd("/"c) & New Uri(builtInUrl).AbsolutePath
    End Function

    ''' <summary>
    ''' Clears the cached clients and the configuration; clients already returned to callers keep
    ''' the settings they were given.
    ''' </summary>
    Sub Close()
        If _objWSInfo IsNot Nothing Then
            _objWSInfo = Nothing
        End If
        If _objWSSearch IsNot Nothing Then
            _objWSSearch = Nothing
        End If
        If _objWSOperations IsNot Nothing Then
            _objWSOperations = Nothing
        End If
        If _objWSVoDZ IsNot Nothing Then
            _objWSVoDZ = Nothing
        End If
        _internalCI = Nothing

    End Sub
End Class
