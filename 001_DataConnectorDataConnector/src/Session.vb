''' <summary>
''' One connected session of a pool. It owns its database object (and so its SqlConnection) and
''' hands out the statement runners that work over it.
''' </summary>
Public Class Session

    Private _pool As ConnectionPool
    Private _sdb As SessionDbObject
    Private _sessionGId As Guid
    Private _simpleStmt As SessionSimpleStmt
    Private _batch As Batches.Batch

    Public Event SessionClosed As EventHandler

    ''' <summary>
    ''' Called by the pool only after sdb.Connect succeeded.
    ''' </summary>
    Friend Sub New(ByVal pool As ConnectionPool, ByVal sdb As SessionDbObject)
        _pool = pool
        _sdb = sdb
        _sessionGId = Guid.NewGuid
        _simpleStmt = New SessionSimpleStmt(pool, sdb)
        AddHandler _sdb.SessionClosed, AddressOf SdbSessionClosed
    End Sub

    Private Sub SdbSessionClosed(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler _sdb.SessionClosed, AddressOf SdbSessionClosed
        RaiseEvent SessionClosed(Me, e)
    End Sub

    ''' <summary>
    ''' Closes an open batch first, then the connection; releaseNETPool also clears the .NET pool.
    ''' </summary>
    Public Sub Close(ByVal releaseNETPool As Boolean)
        If _batch IsNot Nothing Then _batch.Close()
        _sdb.Close(releaseNETPool)
    End Sub

    Public Function CreateBatch(ByVal inTransaction As Boolean, ByVal properties() As String) As Batches.Batch
        _batch = New Batches.Batch(Me, inTransaction, properties)
        Return _batch
    End Function

    Friend Sub CloseSessionBatch()
        _batch = Nothing
    End Sub

    Public ReadOnly Property SessionGId As Guid
        Get
            Return _sessionGId
        End Get
    End Property

    Public ReadOnly Property ExecuteSimpleStmt As SessionSimpleStmt
        Get
            Return _simpleStmt
        End Get
    End Property

    Public ReadOnly Property Parameters As SessionParameters
        Get
            Return _sdb.SessionParams
        End Get
    End Property

    Public ReadOnly Property SPID As Int16
        Get
            Return _sdb.SPID
        End Get
    End Property

    Friend ReadOnly Property SDb As SessionDbObject
        Get
            Return _sdb
        End Get
    End Property

    Friend ReadOnly Property Pool As ConnectionPool
        Get
            Return _pool
        End Get
    End Property

End Class
