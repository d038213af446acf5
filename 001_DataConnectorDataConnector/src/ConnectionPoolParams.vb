''' <summary>
''' Immutable settings for one connection pool: server, database, authentication and login,
''' connection timeout, session language, an info column name and a session limit. They also cover
''' whether metadata loads at pool creation, and the reconnect try count and delay. Only the name is
''' validated: Nothing or whitespace throws, and the untrimmed name is kept as the pool's key in
''' ConnectionPoolCollection. ConnectionPool reads these values to build its shared connection
''' builder. The constructor takes reconnectTryCount before reconnectDelay.
''' </summary>
Public Class ConnectionPoolParams
    Private _name As String
    Private _server As String
    Private _dbName As String
    Private _winAuth As String
    Private _user As String
    Private _pwd As String
    Private _connectTimeout As Integer
    Private _language As String
    Private _infoColumnName As String
    Private _maxSessionCount As Integer
    Private _loadMetadataImmediatelly As Boolean
    Private _reconnectDelay As Integer
    Private _reconnectTryCount As Integer

    Public Sub New(ByVal name As String,
                   ByVal sqlServer As String,
                   ByVal sqlDbName As String,
                   ByVal sqlWinAuth As Boolean,
                   ByVal sqlUser As String,
                   ByVal sqlPwd As String,
                   ByVal connectionTimeout As Integer,
                   ByVal language As String, 'Different language on app server and database
                   ByVal infoColumnName As String,
                   ByVal maxSessionCount As Integer,
                   ByVal loadMetadataImmediatelly As Boolean,
                   ByVal reconnectTryCount As Integer,
                   ByVal reconnectDelay As Integer)
        If name Is Nothing OrElse name.Trim = "" Then
            Throw New ArgumentException("Parameter name cannot be null.")
        End If
        _name = name
        _server = sqlServer
        _dbName = sqlDbName
        _winAuth = sqlWinAuth
        _user = sqlUser
        _pwd = sqlPwd
        _connectTimeout = connectionTimeout
        _language = language 'Different language on app server and database
        '- WI-Information user on SQL Server
        _infoColumnName = infoColumnName
        _maxSessionCount = maxSessionCount
        _loadMetadataImmediatelly = loadMetadataImmediatelly
        _reconnectTryCount = reconnectTryCount
        _reconnectDelay = reconnectDelay
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property SQLServer As String
        Get
            Return _server
        End Get
    End Property
    Public ReadOnly Property SQLDbName As String
        Get
            Return _dbName
        End Get
    End Property
    Public ReadOnly Property SQLWinAuth As String
        Get
            Return _winAuth
        End Get
    End Property
    Public ReadOnly Property SQLUser As String
        Get
            Return _user
        End Get
    End Property
    Public ReadOnly Property SQLPwd As String
        Get
            Return _pwd
        End Get
    End Property
    Public ReadOnly Property ConnectionTimeout As Integer
        Get
            Return _connectTimeout
        End Get
    End Property
    Public ReadOnly Property Language As String 'Different language on app server and database
        Get
            Return _language
        End Get
    End Property
    Public ReadOnly Property InfoColumnName As String
        Get
            Return _infoColumnName
        End Get
    End Property
    Public ReadOnly Property MaxSessionCount As Integer
        Get
            Return _maxSessionCount
        End Get
    End Property
    Public ReadOnly Property LoadMetadataImmediatelly As Boolean
        Get
            Return _loadMetadataImmediatelly
        End Get
    End Property
    Public ReadOnly Property ReconnectDelay As Integer
        Get
            Return _reconnectDelay
        End Get
    End Property
    Public ReadOnly Property ReconnectTryCount As Integer
        Get
            Return _reconnectTryCount
        End Get
    End Property
End Class
