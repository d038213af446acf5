Imports DataConnector.DataConnector.Batches.Commands
Imports DataConnector.DataConnector.Results

Namespace Batches
''' <summary>
''' <para lang="cs">
''' Obsluhuje dávku SQL požadavků
''' </para>
''' <para lang="en">
''' Handles a batch of SQL requests
''' </para>
''' </summary>
Public Class Batch
    Inherits Object

#Region "Private fields"

    ''' <summary>
    ''' Errors
    ''' </summary>
    Private _sbErrors As SessionBatchErrors

    ''' <summary>
    ''' Connection pool
    ''' </summary>
    Private _pool As ConnectionPool

    ''' <summary>
    ''' Statements
    ''' </summary>
    Private _stmts As List(Of SessionBatchCmdBase)

    ''' <summary>
    ''' Index of current statement
    ''' </summary>
    Private _currentIndex As Integer

    ''' <summary>
    ''' Owner session
    ''' </summary>
    Private _session As Session

    ''' <summary>
    ''' Is the batch closed?
    ''' </summary>
    Private _isClosed As Boolean

    ''' <summary>
    ''' batch states
    ''' </summary>
    Private _sbs As SessionBatchState

#End Region

#Region "Init and close"

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="session"></param>
    ''' <param name="inTransaction"></param>
    Friend Sub New(ByVal session As Session,
                   ByVal inTransaction As Boolean,
                   ByVal properties() As String)
        _session = session
        _sbErrors = New SessionBatchErrors
        _stmts = New List(Of SessionBatchCmdBase)
        _currentIndex = 0
        ' The state is shared by every command added later. Commands look up batch properties in
        ' it when they are built, so the property names must be given here, before any command is
        ' added.
        _sbs = New SessionBatchState(inTransaction, properties)
    End Sub

    ''' <summary>
    ''' <para lang="cs">Uzavírá databázovou dávku</para>
    ''' <para lang="en">Closes the session batch</para>
    ''' </summary>
    Public Sub [Close]()
        ' Only the first call does anything. It tells the session once that its batch is closed,
        ' and every later add is refused as closed.
        If Not Me._isClosed Then
            Me._isClosed = True
            If Me._stmts IsNot Nothing Then
                Me._stmts.Clear()
            End If
            Me._stmts = Nothing
            If Me._session IsNot Nothing Then
                Me._session.CloseSessionBatch()
            End If
            Me._session = Nothing
        End If
    End Sub

#End Region

#Region "Statements"

    Public Sub CommandInsert(ByVal table As String,
                             ByVal params As SqlParam(),
                             ByVal timeout As Integer)
        Dim fEx As Exception = Nothing
        ' Checks run in this order: a closed batch first, then an earlier prepare error. Once one
        ' command fails to prepare, its error stays on the state and every later add throws the
        ' previous-error exception.
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        If _sbs.BatchPrepareException IsNot Nothing Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_PREVIOUSERROR")
        End If

        ' The constructor reports bad input through fEx instead of throwing. The command is added
        ' only when fEx is still Nothing.
        Dim stmt As SessionBatchCmdBase =
            New SessionBatchCmdInsertCommand(table, params, timeout, _sbs, fEx)
        If fEx IsNot Nothing Then
            ' The command constructors only report SqlBatchPrepareException, so this cast holds.
            _sbs.BatchPrepareException = CType(fEx, SqlBatchPrepareException)
            Throw fEx
        Else
            _stmts.Add(stmt)
        End If
    End Sub

    Public Sub CommandNonQuery(ByVal command As String,
                               ByVal timeout As Integer)
        Dim fEx As Exception = Nothing
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        If _sbs.BatchPrepareException IsNot Nothing Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_PREVIOUSERROR")
        End If

        Dim stmt As SessionBatchCmdBase =
            New SessionBatchCmdNonQuery(command, timeout,
                                        _sbs, fEx)
        If fEx IsNot Nothing Then
            _sbs.BatchPrepareException = CType(fEx, SqlBatchPrepareException)
            Throw fEx
        Else
            _stmts.Add(stmt)
        End If
    End Sub

    Public Sub CommandUpdate(ByVal table As String,
                             ByVal params As SqlParam(),
                             ByVal keys As SqlParam(),
                             ByVal timeout As Integer)
        Dim fEx As Exception = Nothing
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        If _sbs.BatchPrepareException IsNot Nothing Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_PREVIOUSERROR")
        End If

        Dim stmt As SessionBatchCmdBase =
            New SessionBatchCmdUpdateCommand(table, params, keys, timeout, _sbs, fEx)
        If fEx IsNot Nothing Then
            _sbs.BatchPrepareException = CType(fEx, SqlBatchPrepareException)
            Throw fEx
        Else
            _stmts.Add(stmt)
        End If
    End Sub

    ''' <summary>
    ''' <para lang="cs">Vykoná databázovou dávku</para>
    ''' <para lang="en">Executes session batch</para>
    ''' </summary>
    ''' <returns></returns>
    Public Function ExecuteBatch() As SessionBatchState
        Dim fEx As Exception = Nothing
        Dim lastStmtIndex As Integer = -1
        Dim offset As Integer = 0
        ' begin transaction
        If _sbs.ExecuteInTransaction Then
            ' If beginning the transaction fails, TransactionState is not set to pending. The
            ' commit below is then skipped, but the statements still run.
            _session.SDb.TranBeginInternal(fEx)
            If fEx Is Nothing Then
                _sbs.TransactionState = SqlTransactionHandlingEnum.TransactionPending
            End If
        End If
        ' An empty batch only begins and commits the transaction, and State is not set here.
        If _stmts.Count > 0 Then
            ' dočasnou instanci vytvoříme jen z toho důvodu, aby uživatel nemohl provádět dávkové příkazy z vrstvy,
            ' která rozhraní (třídu) dostane jako parametr funkce
            Dim sbh As BatchHelper = New BatchHelper(_session.Pool, _session.SDb)
            Dim lastIndex As Integer = _stmts.Count - 1
            Dim i As Integer = offset
            Dim isDone As Boolean = False
            ' Statements run in order until one sets AbortBatch. If every statement ran, the batch
            ' ends OK. After an abort it stops, unless the connection was lost and reconnect
            ' attempts remain; in that case it reconnects and goes round again.
            While True
                ' Once i passes the last index, control drops to the abort check below. With
                ' AbortBatch false, that ends the loop with OK.
                If i <= lastIndex Then
                    lastStmtIndex = i
                    _stmts(i).Exec(sbh, _sbs)
                    If Not _sbs.AbortBatch Then
                        i += 1
                        Continue While
                    End If
                End If
                If Not _sbs.AbortBatch Then
                    _sbs.State = SqlStmtStateEnum.OK
                    isDone = True
                    Exit While
                End If
                ' A retry needs three things: the connection is no longer Open, TryReconnectsCount
                ' is positive, and fewer reconnects than that have been tried. Example:
                ' TryReconnectsCount = 2 allows two reconnects, and a third abort ends the loop.
                If _sbs.ConnectionState = Data.ConnectionState.Open _
                   OrElse (_session.Parameters.TryReconnectsCount <= 0 OrElse
                   _sbs.ReconnectsCount >= _session.Parameters.TryReconnectsCount) Then
                    Exit While
                End If
                ' The count goes up before the attempt, so a failed reconnect also uses one try.
                _sbs.ReconnectsCount += 1
                If Not TryReconnect() Then
                    Exit While
                End If
                ' After a reconnect the statement that aborted runs again. Inside a transaction the
                ' batch states are reset and the batch starts again from its first statement,
                ' since the lost transaction took the work of the earlier ones with it.
                If _sbs.ExecuteInTransaction Then
                    _sbs.ResetStates()
                    offset = 0
                Else
                    offset = lastStmtIndex
                End If
                i = offset
            End While
            ' The loop ended on an abort. The batch takes the state and exception of the last
            ' result, or SystemError when there is no result at all.
            If Not isDone Then
                If _sbs.LastResult Is Nothing Then
                    _sbs.State = SqlStmtStateEnum.SystemError
                Else
                    _sbs.State = _sbs.LastResult.State
                    _sbs.StateException = _sbs.LastResult.Exception
                End If
            End If
        End If
        ' commit transaction
        If _sbs.ExecuteInTransaction AndAlso _sbs.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
            _session.SDb.TranCommitInternal(fEx)
            If fEx Is Nothing Then
                _sbs.TransactionState = SqlTransactionHandlingEnum.Commited
            End If
        End If
        Return _sbs
    End Function

    ''' <summary>
    ''' Adds a step that copies the previous statement's scalar value into batch property gpName, so
    ''' commands added after it can read the value. This overload uses result 0, row 0, column 0.
    ''' </summary>
    Public Sub SetLastResultScalarAsSBP(ByVal gpName As String)
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        Dim stmt As SessionBatchCmdBase =
          New SessionBatchCmdSetLastResultScalarAsSBP(gpName)
        _stmts.Add(stmt)
    End Sub

    Public Sub SetLastResultScalarAsSBP(ByVal gpName As String, ByVal resultIndex As Integer, ByVal row As Integer, ByVal column As Integer)
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        Dim stmt As SessionBatchCmdBase =
          New SessionBatchCmdSetLastResultScalarAsSBP(gpName, resultIndex, row, column)
        _stmts.Add(stmt)
    End Sub

    ''' <summary>
    ''' <para lang="cs">Provádí databázovou proceduru</para>
    ''' <para lang="en">Executes database stored procedure</para>
    ''' </summary>
    ''' <param name="name">
    ''' <para lang="cs">Jméno databázové procedury</para>
    ''' <para lang="en">Name of stored procedure</para>
    ''' </param>
    ''' <param name="values">
    ''' <para lang="cs">Hodnoty parametrů procedury</para>
    ''' <para lang="en">Values of stored procedure parameters</para>
    ''' </param>
    ''' <param name="mode">
    ''' <para lang="cs">Příznak, zda hodnoty lze zadávat pro volání procedury</para>
    ''' <para lang="en">Flag, if can value input values for stored procedure</para>
    ''' </param>
    ''' <param name="timeout">
    ''' <para lang="cs">Časový limit pro provedení</para>
    ''' <para lang="en">Execution Timeout</para>
    ''' </param>
    ''' <remarks>
    ''' <para lang="cs">Vstupní a dle nastavení vstupně-výstupní hodnoty parametrů jsou načteny z <paramref name="values"/>.
    ''' Parametry a jejich typy jsou získány z databáze.</para>
    ''' <para lang="en">Input and/or input-output values of parameters are read from <paramref name="values"/>.
    ''' Parameters and its types are read from database itself.</para>
    ''' </remarks>
    Public Sub StoredProcedure(ByVal name As String,
                               ByVal values As ISqlParam(),
                               ByVal mode As SqlStmtParamsModeEnum,
                               ByVal timeout As Integer)
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        Dim stmt As SessionBatchCmdBase =
          New SessionBatchCmdStoredProcedure(name, values, mode, timeout)

        _stmts.Add(stmt)
    End Sub

    Public Sub StoredProcedure(ByVal name As String,
                               ByVal values As ISqlParamValue(),
                               ByVal mode As SqlStmtParamsModeEnum,
                               ByVal timeout As Integer)
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        Dim stmt As SessionBatchCmdBase =
          New SessionBatchCmdStoredProcedure(name, values, mode, timeout)

        _stmts.Add(stmt)
    End Sub

    ''' <summary>
    ''' <para lang="cs">Provádí funkci. Počká na uvolnění tabulky </para>
    ''' <para lang="en">Execute function. Waiting for release of table</para>
    ''' </summary>
    Public Sub TableFirstFreeValue(ByVal name As String,
                                   ByVal column As String,
                                   ByVal defaultValue As Integer,
                                   ByVal keys As SqlParam(),
                                   ByVal toPropertyName As String,
                                   ByVal useTablockX As Boolean,
                                   ByVal timeout As Integer)
        Dim fEx As Exception = Nothing
        If _isClosed Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_ISCLOSED")
        End If
        If _sbs.BatchPrepareException IsNot Nothing Then
            Throw New  _
                SqlBatchPrepareException("EX_SQL_BATCHPREPARE_CANTADDCOMMAND_PREVIOUSERROR")
        End If

        Dim stmt As SessionBatchCmdBase =
            New SessionBatchCmdTableFirstFreeValue(name, column, defaultValue, keys, toPropertyName, useTablockX, timeout, _sbs, fEx)
        If fEx IsNot Nothing Then
            _sbs.BatchPrepareException = CType(fEx, SqlBatchPrepareException)
            Throw fEx
        Else
            _stmts.Add(stmt)
        End If
    End Sub

#End Region

#Region "Execute"

    ''' <summary>
    ''' <para lang="cs">Provádí opětovné připojení k databázi v případě výpadku připojení</para>
    ''' <para lang="en">Handles reconnection to DB in case of lost connection</para>
    ''' </summary>
    ''' <returns>
    ''' <para lang="cs">Vrací hodnotu True pokud je opětovné připojení obnoveno</para>
    ''' <para lang="en">Returns True if connection is reestablished</para>
    ''' </returns>
    Private Function TryReconnect() As Boolean
        Dim fEx As Exception = Nothing
        ' connect (reconnect)
        Try
            ' Any exception from Connect becomes False. The caller learns only whether the
            ' reconnect worked.
            _session.SDb.Connect()
        Catch ex As Exception
            fEx = ex
        End Try
        Return fEx Is Nothing
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' <para lang="cs">Dávka je uzavřena</para>
    ''' <para lang="en">Batch is closed</para>
    ''' </summary>
    Friend ReadOnly Property IsClosed As Boolean
        Get
            Return _isClosed
        End Get
    End Property

#End Region

End Class
End Namespace
