' Manages one named set of database sessions built from a ConnectionPoolParams. A single
' connection builder made from the params backs every session. CreateConnect opens a
' SessionDbObject, wraps it in a Session and registers it by its Guid. The pool removes it again
' when the session raises SessionClosed. An internal session, created on first need, is used to
' load stored procedure and function metadata, which later lookups read by lowercased name. Close
' shuts every registered session and the builder, leaving both the dictionary and the builder as
' Nothing.
Imports DataConnector.DataConnector.Results
Imports DataConnector.DataConnector.Metadata

Public Class ConnectionPool
    Private _poolParams As ConnectionPoolParams
    ''' <summary>
    ''' Session used for metadata loading; it is created through CreateConnect, so it is also
    ''' registered in _sessionDict and counted.
    ''' </summary>
    Private _poolConnect As Session
    Private _defaultConnectionBuilder As SessionConnectionBuilder
    Private _sessionDict As New Dictionary(Of Guid, Session)
    Private _metadataRoutinesSP As Dictionary(Of String, MetadataRoutineStoredProcedure)
    Private _metadataRoutinesFN As Dictionary(Of String, MetadataRoutineFunction)
    Private _defaultSessionParams As SessionParameters

    ''' <summary>
    ''' Raised by SetAsDefaultPool; ConnectionPoolCollection handles it to record this pool as its
    ''' default.
    ''' </summary>
    Public Event SetAsDefault As EventHandler

    Friend Sub New(ByVal poolParams As ConnectionPoolParams)
        _poolParams = poolParams

        '- connection builder for common use
        _defaultConnectionBuilder = New SessionConnectionBuilder() With {
            .Server = _poolParams.SQLServer,
            .Db = _poolParams.SQLDbName,
            .WinAuth = CBool(_poolParams.SQLWinAuth),
            .User = _poolParams.SQLUser,
            .Password = _poolParams.SQLPwd,
            .Timeout = _poolParams.ConnectionTimeout,
            .Language = _poolParams.Language
        }

        '- default parameters for new session
        _defaultSessionParams = New SessionParameters()
    End Sub

    Public Sub Close()
        '-- collection based on foreach does not work, sessions are closed by event triggered ClosedSession
        '- closes all sessions
        Dim sList As List(Of Session) = New List(Of Session)(_sessionDict.Values)
        Dim s As Session
        For Each s In sList
            s.Close(True)
        Next
        '- empty list
        sList.Clear()
        sList = Nothing
        '- empty dictionary
        _sessionDict.Clear()
        ' With the dictionary set to Nothing, CreateConnect and CurrentSessionCount have no
        ' dictionary to use after Close.
        _sessionDict = Nothing

        If _defaultConnectionBuilder IsNot Nothing Then
            _defaultConnectionBuilder.Close()
            _defaultConnectionBuilder = Nothing
        End If
    End Sub

    Public Function CreateConnect() As ConnectResult
        Return CreateConnect(_defaultSessionParams)
    End Function

    ''' <summary>
    ''' Connection errors are not thrown; they come back in a ConnectResult whose State is
    ''' Exception. On success the session is subscribed to SessionClosed and registered before it is
    ''' returned, so CurrentSessionCount includes it until it closes.
    ''' </summary>
    Public Function CreateConnect(sessionParams As SessionParameters) As ConnectResult
        Dim connectException As Exception = Nothing, sessDB As SessionDbObject, session As Session
        sessDB = New SessionDbObject(_defaultConnectionBuilder, sessionParams)

        '- connect to database
        Try
            sessDB.Connect()
        Catch ex As Exception
            connectException = ex
        End Try
        If connectException IsNot Nothing Then
            Return New ConnectResult() With {
                .State = SqlConnectStateEnum.Exception,
                .Exception = connectException
                }
        Else
            '- create session
            session = New Session(Me, sessDB)
            Dim result As New ConnectResult() With {
                .Session = session,
                .State = SqlConnectStateEnum.Ok
            }
            AddHandler session.SessionClosed, AddressOf EventSessionClosed
            _sessionDict.Add(session.SessionGId, session)

            Return result
        End If
    End Function

    Private Sub CreatePoolConnectIfNot()
        '- if pool sesh does not exists, creates
        If _poolConnect Is Nothing Then
            Dim cr As ConnectResult = CreateConnect()
            If cr.State <> SqlConnectStateEnum.Ok Then
                ' Unlike CreateConnect, a failed connect is rethrown here, so LoadMetadata reports
                ' connection errors as exceptions. _poolConnect stays Nothing and the next call
                ' tries again.
                Throw cr.Exception
            Else
                _poolConnect = cr.Session
            End If
        End If
    End Sub

    Private Sub EventSessionClosed(ByVal sender As Object, ByVal e As EventArgs)
        With DirectCast(sender, Session)
            ' Detaching first means the closed session no longer references the pool. The
            ' ContainsKey guard makes a repeated close notification harmless.
            RemoveHandler .SessionClosed, AddressOf EventSessionClosed
            If _sessionDict.ContainsKey(.SessionGId) Then
                _sessionDict.Remove(.SessionGId)
            End If
        End With
    End Sub

    Friend Function GetMetadataFunction(ByVal name As String) As MetadataRoutineFunction
        Dim routine As MetadataRoutineFunction = Nothing
        ' The name is lowercased before lookup, so it matches only lowercase keys; an unknown name
        ' returns Nothing.
        _metadataRoutinesFN.TryGetValue(name.ToLower(), routine)
        Return routine
    End Function

    Public Sub LoadMetadata()
        CreatePoolConnectIfNot()
        MetadataRoutineManager.RoutinesLoader(_poolParams, _poolConnect, _metadataRoutinesSP, _metadataRoutinesFN)
    End Sub

    ''' <summary>
    ''' On a miss the error is stored on the caller's stmtResult with state
    ''' RoutineMetadataSPNotFound and Nothing is returned. stmtResult must already be an instance,
    ''' and callers must check the return for Nothing.
    ''' </summary>
    Friend Function MetadataSPGet(ByVal spName As String, ByRef stmtResult As StmtStoredProcedureResult) As MetadataRoutine
        '- test SP name and load params
        Dim item As MetadataRoutineStoredProcedure = Nothing
        If _metadataRoutinesSP.TryGetValue(spName.ToLower(), item) Then
            Return item
        Else
            stmtResult.SetException(New SqlExecuteStmtException("EX_SQL_SP_ROUTINENOTFOUND", {spName}, 16, SqlStmtStateEnum.RoutineMetadataSPNotFound, Nothing))
            Return Nothing
        End If
    End Function
    Public Sub SetAsDefaultPool()
        RaiseEvent SetAsDefault(Me, New EventArgs())
    End Sub
    Public ReadOnly Property Name As String
        Get
            Return _poolParams.Name

        End Get
    End Property
    Public ReadOnly Property MaxSessionCount As Integer
        Get
            Return _poolParams.MaxSessionCount
        End Get
    End Property
    Public ReadOnly Property CurrentSessionCount As Integer
        Get
            ' Counts sessions still registered, including the internal metadata session once it
            ' exists.
            Return _sessionDict.Count
        End Get
    End Property

    Public ReadOnly Property DefaultSessionParams As SessionParameters
        Get
            Return _defaultSessionParams
        End Get
    End Property
End Class
