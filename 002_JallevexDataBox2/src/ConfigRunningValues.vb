' Holds the application's runtime web-service settings and account list in shared fields that only
' UpdateFromConfig assigns, from a loaded Config. Until UpdateFromConfig has run, WS, Proxy and
' Certificate are Nothing, CertificateType is its default None and no account is found. Lookups
' read ConfigRunningAccount objects from a dictionary keyed by data box ID. Each
' ConfigRunningAccount keeps its own credentials and flags. It reads WS, proxy, certificate,
' timeout and user agent from the outer shared fields on every access, so one reload changes those
' values for every account object still held by callers.
Imports Jallevex.DataBox2.Services

''' <summary>
''' Konfigurační hodnoty pro běh aplikace
''' </summary>
Public Class ConfigRunningValues

    ''' <summary>
    ''' WebServisy
    ''' </summary>
    Private Shared _ws As String

    ''' <summary>
    ''' WetService timeout
    ''' </summary>
    Private Shared _wsTimeout As Integer = 1000000

    ''' <summary>
    ''' Nastaveni proxy pro instancovani WS
    ''' </summary>
    Private Shared _proxy As Net.WebProxy

    ''' <summary>
    ''' Využité certifikáty na straně klienta
    ''' </summary>
    Private Shared _certType As CertificateTypeEnum

    ''' <summary>
    ''' Instance na certifikát klienta
    ''' </summary>
    Private Shared _cert As Security.Cryptography.X509Certificates.X509Certificate

    ''' <summary>
    ''' Seznam racunu pro běh aplikace
    ''' </summary>
    Private Shared _accounts As New Dictionary(Of String, ConfigRunningAccount)

    ''' <summary>
    ''' User agent - Název systému
    ''' </summary>
    Private Shared _userAgent As String = "DalleLin"

    Public Shared ReadOnly Property WS As String
        Get
            Return _ws
        End Get
    End Property

    Public Shared ReadOnly Property Proxy As Net.WebProxy
        Get
            Return _proxy
        End Get
    End Property

    Public Shared ReadOnly Property UserAgent As String
        Get
            Return _userAgent
        End Get
    End Property

    Public Shared ReadOnly Property CertificateType As CertificateTypeEnum
        Get
            Return _certType
        End Get
    End Property

    Public Shared ReadOnly Property Certificate As Security.Cryptography.X509Certificates.X509Certificate
        Get
            Return _cert
        End Get
    End Property

    ''' <summary>
    ''' WebService Timeout
    ''' </summary>
    Public Shared ReadOnly Property WSTimeout As Integer
        Get
            ' Fixed at its initializer, because UpdateFromConfig never assigns it, so every
            ' account reports this same value.
            Return _wsTimeout
        End Get
    End Property

    ''' <summary>
    ''' Vraci aktivni ucet datove schranky s ID
    ''' </summary>
    ''' <param name="dataBoxId">ID hledaneho uctu</param>
    Public Shared Function GetAcctByDataBoxId(dataBoxId As String) As ConfigRunningAccount
        ' Nothing stays the result when the ID is not a key. A Nothing ID makes TryGetValue throw,
        ' as Dictionary does for null keys.
        Dim res As ConfigRunningAccount = Nothing
        _accounts.TryGetValue(dataBoxId, res)
        Return res
    End Function

    ''' <summary>
    ''' Vraci seznam ID ucty s nastavenim pristupu
    ''' </summary>
    Public Shared Function GetEnabledAcctIds() As List(Of String)

        Dim lst As New List(Of String)

        ' Since UpdateFromConfig never stores disabled accounts, the Disabled check below lets
        ' every loaded account through, and the result lists every stored ID in the dictionary's
        ' enumeration order.
        For Each o As KeyValuePair(Of String, ConfigRunningAccount) In _accounts
            If o.Value.Disabled Then Continue For
            ' The value's DataBoxId equals its key, because UpdateFromConfig adds each account
            ' under its own DataBoxId.
            lst.Add(o.Value.DataBoxId)
        Next

        Return lst
    End Function

    ''' <summary>
    ''' Vraci seznam aktivnich uctu
    ''' </summary>
    Public Shared Function GetEnabledAcctByDataBoxIds(ByVal ParamArray dataBoxId() As String) As List(Of ConfigRunningAccount)
        Dim lst As New List(Of ConfigRunningAccount)

        ' A ParamArray call with no arguments passes an empty array rather than Nothing, and both
        ' cases give an empty list.
        If dataBoxId Is Nothing OrElse dataBoxId.Length < 1 Then Return lst
        Dim acct As ConfigRunningAccount

        ' Unknown and disabled IDs are skipped silently, and an ID given twice yields the same
        ' account twice. For example, ("A", "A", "X") with only A loaded returns [A, A].
        For Each o As String In dataBoxId
            acct = GetAcctByDataBoxId(o)
            If acct Is Nothing Then Continue For
            If acct.Disabled Then Continue For
            lst.Add(acct)
        Next

        Return lst
    End Function

    ''' <summary>
    ''' Mapovani seznamu konfiguracnich uctu do rozhrani
    ''' </summary>
    Public Shared Function GetListOfAccount() As List(Of IConfigAccount)
        Dim res As New List(Of IConfigAccount)

        ' There is no Disabled filter here. The items are the same ConfigRunningAccount instances
        ' held in the dictionary, exposed through IConfigAccount.
        For Each o As KeyValuePair(Of String, ConfigRunningAccount) In _accounts
            res.Add(o.Value)
        Next

        Return res
    End Function

    ''' <summary>
    ''' Přemapování načtené konfigurace na běh programu
    ''' </summary>
    Friend Shared Sub UpdateFromConfig(config As Config)

        ' Runtime state is replaced in this order: WS, proxy, certificate, then accounts.
        _ws = config.WS

        ' With the proxy off, any previous proxy is cleared. With it on, a new WebProxy is built
        ' for ProxyServer with bypass-on-local set to True.
        If Not config.UseProxy Then
            _proxy = Nothing
        Else
            _proxy = New Net.WebProxy(config.ProxyServer, True)
            ' Credentials are attached only when ProxyUser is non-empty; otherwise the proxy
            ' carries none.
            If Not String.IsNullOrEmpty(config.ProxyUser) Then
                _proxy.Credentials = New Net.NetworkCredential(config.ProxyUser, config.ProxyPwd)
            End If
        End If

        _certType = config.CertType
        If _certType = CertificateTypeEnum.None Then
            _cert = Nothing
        Else
            ' Cleared before the search so that a failed lookup leaves Nothing rather than the
            ' certificate from an earlier load.
            _cert = Nothing
            Dim store As New System.Security.Cryptography.X509Certificates.X509Store( _
                                     System.Security.Cryptography.X509Certificates.StoreName.My, _
                                     System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
            ' OpenExistingOnly makes Open fail instead of creating the current user's My store
            ' when it does not exist.
            store.Open(Security.Cryptography.X509Certificates.OpenFlags.OpenExistingOnly)
            Dim fc As Security.Cryptography.X509Certificates.X509Certificate2Collection = _
                        store.Certificates.Find(Security.Cryptography.X509Certificates.X509FindType.FindByIssuerName, "", False)
            Dim o As Security.Cryptography.X509Certificates.X509Certificate2
            Dim e As Security.Cryptography.X509Certificates.X509Certificate2Enumerator = fc.GetEnumerator
            ' Takes the first certificate whose GetCertHashString equals config.CertHash exactly.
            ' That method returns uppercase hex without separators, so a stored hash in another
            ' letter case or with spaces finds no match.
            While e.MoveNext()
                o = e.Current
                If o.GetCertHashString() = config.CertHash Then
                    _cert = o
                    Exit While
                End If
            End While
            store.Close()
            ' Falling back to None keeps the two values consistent after every load:
            ' CertificateType is None exactly when Certificate is Nothing.
            If _cert Is Nothing Then _certType = CertificateTypeEnum.None
        End If

        ' Accounts are rebuilt from scratch. Objects handed out earlier keep working but are no
        ' longer found by lookups.
        _accounts.Clear()
        For Each acct As ConfigAccount In config.Accounts
            ' Disabled accounts are never stored, so every lookup in this class only finds enabled
            ' ones.
            If acct.Disabled Then Continue For
            ' Add throws ArgumentException when two enabled accounts share a DataBoxId and
            ' ArgumentNullException for a Nothing ID. The accounts added before the failing one
            ' stay in the dictionary.
            _accounts.Add(acct.DataBoxId, _
                          New ConfigRunningAccount( _
                                   acct.Owner, acct.DataBoxId, _
                                          acct.Disabled, acct.UserName, acct.Pwd, acct.IsOVM, _
                                          acct.TestDS, _
                                          acct.VoDZURL, acct.OdesilatVODZ, acct.AutomatickyStahovatVODZ, acct.LimitProObycejneZpravy))
        Next
    End Sub


    ''' <summary>
    ''' Per-account connection data, given to services through IWSConnect and to callers through
    ''' IConfigAccount. Its constructor is Friend, so only code in this assembly, here
    ''' UpdateFromConfig, creates instances.
    ''' </summary>
    Public Class ConfigRunningAccount
        Implements Services.IWSConnect, IConfigAccount

        Private _owner As String
        Private _dataBoxId As String
        Private _disabled As Boolean
        Private _incomingMessageUseAcceptanceTime As Boolean

        Private _cred As Net.NetworkCredential
        Private _testDS As Boolean

        Private _vodzURL As String
        Private _automatickyStahovatVODZ As Boolean
        Private _odesilatVODZ As Boolean

        ''' <summary>
        ''' Počet u uživatele bez nese info.DS informace o počtu zpráv ve schranice
        ''' </summary>
        Private _limitProObycejneZpravy As Long

        Friend Sub New( _
                    owner As String, _
                    dataBoxId As String, _
                    disabled As Boolean, _
                    userName As String, pwd As String, _
                    isOVM As Boolean, _
                    testDS As Boolean, _
                    vodzURL As String, _
                    odesilatVODZ As Boolean, automatickyStahovatVODZ As Boolean, _
                    limitProObycejneZpravy As Long _
                    )
            _owner = owner
            _dataBoxId = dataBoxId
            _disabled = disabled
            ' The user name and password are kept only inside this credential, which Credentials
            ' returns.
            _cred = New Net.NetworkCredential(userName, pwd)
            ' The value is the inverse of isOVM: True gives False, and False gives True.
            _incomingMessageUseAcceptanceTime = Not isOVM
            _testDS = testDS

            _vodzURL = vodzURL
            _automatickyStahovatVODZ = automatickyStahovatVODZ
            _odesilatVODZ = odesilatVODZ

            _limitProObycejneZpravy = limitProObycejneZpravy

        End Sub

        ''' <summary>
        ''' Účet je diaktivován z uživatelského nastavení
        ''' </summary>
        Public ReadOnly Property Disabled As Boolean
            Get
                Return _disabled
            End Get
        End Property

        ''' <summary>
        ''' Vlastnik účtu
        ''' </summary>
        Public ReadOnly Property Owner As String Implements IWSConnect.Owner
            Get
                Return _owner
            End Get
        End Property

        Public ReadOnly Property DataBoxId As String Implements IWSConnect.DataBoxId, IConfigAccount.DataBoxId
            Get
                Return _dataBoxId
            End Get
        End Property

        Public ReadOnly Property Certificate As System.Security.Cryptography.X509Certificates.X509Certificate Implements IWSConnect.Certificate
            Get
                ' Read from the outer shared field on every call rather than copied at
                ' construction, so it follows the latest UpdateFromConfig.
                Return ConfigRunningValues._cert
            End Get
        End Property

        Public ReadOnly Property Credentials As System.Net.NetworkCredential Implements IWSConnect.Credentials
            Get
                Return _cred
            End Get
        End Property

        Public ReadOnly Property Proxy As Net.WebProxy Implements IWSConnect.Proxy
            Get
                ' Every account returns the same shared proxy object, so a change made to it
                ' through one account is seen by all of them.
                Return ConfigRunningValues._proxy
            End Get
        End Property

        Public ReadOnly Property WSTimeout As Integer Implements IWSConnect.WSTimeout
            Get
                Return ConfigRunningValues._wsTimeout
            End Get
        End Property

        Public ReadOnly Property UserAgent As String Implements IWSConnect.UserAgent
            Get
                Return ConfigRunningValues._userAgent
            End Get
        End Property

        ''' <summary>
        ''' Pro příchozí zásilky bude brán jako datum doručení časové razítko doručení
        ''' </summary>
        Public ReadOnly Property IncomingMessageUseAcceptanceTime As Boolean
            Get
                Return _incomingMessageUseAcceptanceTime
            End Get
        End Property

        Public ReadOnly Property WS As String Implements IWSConnect.WS
            Get
                Return ConfigRunningValues._ws
            End Get
        End Property

        Public ReadOnly Property TestDS As Boolean Implements IWSConnect.TestDS, IConfigAccount.TestDS
            Get
                Return _testDS
            End Get
        End Property

        ''' <summary>
        ''' URL na which can be uploaded VODZ object
        ''' </summary>
        Public ReadOnly Property VODZURL As String Implements IWSConnect.VODZURL, IConfigAccount.VODZURL
            Get
                Return _vodzURL
            End Get
        End Property

        ''' <summary>
        ''' Set to true or False
        ''' </summary>
        Public ReadOnly Property AutomatickyStahovatVODZ As Boolean Implements IWSConnect.AutomatickyStahovatVODZ, IConfigAccount.AutomatickyStahovatVODZ
            Get
                Return _automatickyStahovatVODZ
            End Get
        End Property

        ''' <summary>
        ''' Set to true or False
        ''' </summary>
        Public ReadOnly Property OdesilatVODZ As Boolean Implements IWSConnect.OdesilatVODZ, IConfigAccount.OdesilatVODZ
            Get
                Return _odesilatVODZ
            End Get
        End Property

        ''' <summary>
        ''' Počet u uživatele bez nese info.DS informace o počtu zpráv ve schranice
        ''' </summary>
        Public ReadOnly Property LimitProObycejneZpravy As Long Implements IWSConnect.LimitProObycejneZpravy, IConfigAccount.LimitProObycejneZpravy
            Get
                Return _limitProObycejneZpravy
            End Get
        End Property

    End Class


End Class
