' Wraps one SQL Server connection for a session. It opens the connection and records its server
' process id, and it builds text and stored-procedure commands that join the session's open
' transaction. It runs statements into a StmtResult and begins, commits or rolls back that
' transaction. While ExecuteNonQuery or ExecuteReaderWithResult runs, the statement result and
' batch state sit in fields, so the InfoMessage and StateChange handlers can attach messages,
' errors and connection changes to the running statement; both methods clear those fields before
' returning. Execution errors therefore reach the caller as exceptions set on the StmtResult plus
' the AbortBatch flag, not as thrown exceptions. Connect must run before any command method, and
' Close ends the session once.
Imports System.Data.SqlClient

Friend Class SessionDbObject

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever connection is assigned;
    ''' it is Nothing before Connect and after Close.
    ''' </summary>
    Public WithEvents _gcn As SqlConnection
    ''' <summary>
    ''' Set by the first Close, so later calls return without closing again or raising SessionClosed
    ''' a second time.
    ''' </summary>
    Private _closed As Boolean
    Private _csb As SessionConnectionBuilder
    Private _spid As Int16
    Private _params As SessionParameters
    ''' <summary>
    ''' The open transaction, if any; every command built here joins it, and commit or rollback
    ''' disposes it and resets it to Nothing.
    ''' </summary>
    Private _currentTran As SqlTransaction
    ''' <summary>
    ''' Set only while ExecuteNonQuery or ExecuteReaderWithResult runs; _gcn_InfoMessage and
    ''' HandleException write the statement's events and exception into it.
    ''' </summary>
    Private _stmtResultCurrent As Results.StmtResult
    Private _sessionBatchState As Batches.SessionBatchState
    ''' <summary>
    ''' True while an internal helper command runs, so that command's server messages are not
    ''' reported into the current statement result.
    ''' </summary>
    Private _isInternalCommand As Boolean

    Public Event SessionClosed As EventHandler

    Friend Sub New(ByVal csb As SessionConnectionBuilder, ByVal [params] As SessionParameters)
        _csb = csb
        _params = [params]
    End Sub

    Private Sub _gcn_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs) Handles _gcn.InfoMessage
        ' FireInfoMessageEventOnUserErrors is set in ConnectInternal, so server errors of severity
        ' 16 or lower arrive here instead of being thrown; this handler is where those errors fail
        ' the running statement.
        If _isInternalCommand Then Exit Sub
        Dim fConstraintName As String = Nothing
        For Each fErr As SqlError In e.Errors
            Dim fEvent As StmtEvent = Nothing
            ' Number 0 is a PRINT or informational message; it becomes a text-only event unless
            ' SuppressPrints is set.
            If fErr.Number = 0 Then
                'INFO SERVER print messages 
                If _params.SuppressPrints Then Continue For
                fEvent = New StmtEvent(fErr.Message)
            Else
                'Raise SQL Server Database Engine errors
                If fErr.Number >= 50000 Then
                    'ERROR from RAISERROR with number >= 50000
                    fEvent = New StmtEvent(fErr)
                    ' Class is the severity, and above 10 counts as an error: RAISERROR('x', 16,
                    ' 1) arrives with number 50000 and class 16, aborts the batch and fails the
                    ' statement as UserError, while severity 10 only adds the event.
                    If fErr.Class > 10 Then
                        Dim fException As Exception = New SqlExecuteStmtException(
                                fErr.Message, fErr.Class, SqlStmtStateEnum.UserError, fErr, fConstraintName, Nothing)
                        Me._sessionBatchState.AbortBatch = True
                        Me._stmtResultCurrent.SetException(fException)
                    Else
                        'raise with severity <= 10 sets no error
                    End If

                ElseIf fErr.Number < 50000 Then
                    'SQL Server's own message
                    fEvent = New StmtEvent(fErr)
                    ' The same severity rule applies to engine messages; 547 and 2627 get their
                    ' own states so callers can tell constraint violations apart, and every other
                    ' number becomes SystemError.
                    If fErr.Class > 10 Then
                        'Server SQL Other error
                        'completion statement with error
                        Dim fexSqlState As SqlStmtStateEnum = SqlStmtStateEnum.SystemError
                        Dim fConstraintDetails() As String
                        Select Case fErr.Number
                            Case 547
                                'FK Constraint error
                                fexSqlState = SqlStmtStateEnum.ForeignKeyViolation
                                fConstraintDetails = Split(fErr.Message, """")
                            Case 2627
                                'Primary Key Violation
                                fexSqlState = SqlStmtStateEnum.PrimaryKeyViolation
                                fConstraintDetails = Split(fErr.Message, "'")
                            Case Else
                                fexSqlState = SqlStmtStateEnum.SystemError
                        End Select
                        Dim fException As Exception = New SqlExecuteStmtException(
                                fErr.Message, fErr.Class, fexSqlState, fErr, fConstraintName, Nothing)
                        Me._sessionBatchState.AbortBatch = True
                        Me._stmtResultCurrent.SetException(fException)
                    Else
                        'Server SQL Other warning
                    End If
                End If
            End If
            ' Every message that was not suppressed, whether error or warning, is also recorded as
            ' an event on the statement, in the order the server sent it.
            If Not fEvent Is Nothing Then Me._stmtResultCurrent.AddEvent(fEvent)
        Next
    End Sub

    Private Sub _gcn_StateChange(sender As Object, e As StateChangeEventArgs) Handles _gcn.StateChange
        ' Only changes away from Open are recorded, so the batch state learns the connection
        ' broke; HandleException then reports ConnectionError instead of a server error.
        If e.OriginalState = ConnectionState.Open And Not e.CurrentState = e.OriginalState Then
            ' No batch state means no statement is running, so nothing is recorded.
            If Not _sessionBatchState Is Nothing Then _sessionBatchState.ConnectionState = e.CurrentState
        End If
    End Sub

    Friend Sub BulkCopy(ByVal destinationTable As String, ByVal reader As IDataReader, ByVal batchSize As Integer)
        ' The bulk copy joins the session's pending transaction, if any.
        Dim BC As New SqlBulkCopy(_gcn, SqlBulkCopyOptions.Default, _currentTran) With {.DestinationTableName = destinationTable}
        ' -1 keeps the SqlBulkCopy default, which sends all rows in a single batch.
        If Not batchSize = -1 Then BC.BatchSize = batchSize
        ' Failures are not caught here and propagate to the caller.
        BC.WriteToServer(reader)
        BC.Close()
    End Sub

    Friend Sub Close(ByVal releaseNETPool As Boolean)
        If _closed Then Exit Sub
        _closed = True
        If Not _gcn Is Nothing Then
            ' Errors from Close are ignored, so the session still ends up marked closed and
            ' SessionClosed still fires.
            Try
                _gcn.Close()
            Catch ex As Exception

            Finally
                ' ClearPool discards the pooled connections for this connection string, so the
                ' next session opens a new physical connection instead of reusing one.
                If Not _gcn Is Nothing AndAlso releaseNETPool Then SqlConnection.ClearPool(_gcn)
                _gcn = Nothing
            End Try
        End If
        ' Raised even when no connection was ever opened.
        RaiseEvent SessionClosed(Me, New EventArgs)
    End Sub

    Friend Sub Connect()
        ConnectInternal()
    End Sub

    Private Sub ConnectInternal()
        Dim fExOpenConnection As Exception = Nothing
        Dim fConnection As New SqlConnection With {.ConnectionString = _csb.GetConnectionString()}
        Try
            fConnection.Open()
        Catch ex As Exception
            fConnection = Nothing
            fExOpenConnection = ex
        End Try
        ' An open failure leaves _gcn unassigned and is rethrown to the caller.
        If Not fExOpenConnection Is Nothing Then
            Throw fExOpenConnection
        End If
        _gcn = fConnection
        Dim fCmd As New SqlCommand("select @@spid", _gcn)
        Dim fExGetSpid As Exception = Nothing
        Try
            ' @@spid is a smallint on the server, so it fits Int16; the query also proves the new
            ' connection can run a command.
            _spid = CType(fCmd.ExecuteScalar, Int16)
        Catch ex As Exception
            fExGetSpid = ex
        End Try
        If fExGetSpid Is Nothing Then
            ' Set only after the spid query, so that query's failure still arrives as an
            ' exception; from here on, user errors of severity 16 or lower go to _gcn_InfoMessage
            ' instead of being thrown.
            fConnection.FireInfoMessageEventOnUserErrors = True

        Else
            'reading the process id failed on this connection: exit
            Try
                ' The connection is closed and its pool cleared so the failed connection is not
                ' handed out again; cleanup errors are swallowed so the spid error is the one
                ' thrown.
                _gcn.Close()
                SqlConnection.ClearPool(_gcn)
                _gcn = Nothing
            Catch ex As Exception

            End Try
            Throw fExGetSpid
        End If
    End Sub

    Friend Function CreateCommandSP(ByVal spName As String, timeout As Integer) As SqlCommand
        Dim cmd As New SqlCommand(spName, _gcn)
        If Not _currentTran Is Nothing Then
            cmd.Transaction = _currentTran
        End If
        ' Timeout rule shared with CreateCommandText: 0 or more is used as seconds (0 waits
        ' without limit), -2 takes the session CommandTimeout, and any other negative value such
        ' as -1 keeps the SqlCommand default of 30 seconds.
        If timeout >= 0 Then
            cmd.CommandTimeout = timeout
        ElseIf timeout = -2 Then
            cmd.CommandTimeout = Me._params.CommandTimeout
        End If

        cmd.CommandType = CommandType.StoredProcedure
        ' Holds the procedure's return code after execution.
        Dim fPrmRetVal As New SqlParameter With {
            .ParameterName = "RETURN_VALUE",
            .Direction = ParameterDirection.ReturnValue
        }
        ' After execution the caller reads the procedure's return code back by the name
        ' RETURN_VALUE.
        cmd.Parameters.Add(fPrmRetVal)
        Return cmd
    End Function


    Friend Function CreateCommandText(ByVal command As String, ByVal timeout As Integer) As SqlCommand
        Dim cmd As New SqlCommand(command, _gcn)
        If Not _currentTran Is Nothing Then
            cmd.Transaction = _currentTran
        End If
        If timeout >= 0 Then
            cmd.CommandTimeout = timeout
        ElseIf timeout = -2 Then
            '{Default} given as timeout --> the default taken over from the session is used
            cmd.CommandTimeout = Me._params.CommandTimeout
        End If
        cmd.CommandType = CommandType.Text
        Return cmd
    End Function

    Friend Sub ExecuteNonQuery(ByVal command As String, ByVal timeout As Integer,
                               ByRef stmtResult As Results.StmtResult,
                               ByVal batchState As Batches.SessionBatchState)
        Dim fEx As Exception = Nothing
        ' These fields let _gcn_InfoMessage attach messages and errors of severity 16 or lower to
        ' this statement while it runs; they are cleared at the end so later messages are not
        ' attributed to it.
        Me._stmtResultCurrent = stmtResult
        Me._sessionBatchState = batchState
        Dim fCmd As SqlCommand = CreateCommandText(command, timeout)
        Try
            If Not _currentTran Is Nothing Then fCmd.Transaction = _currentTran
            fCmd.ExecuteNonQuery()
        Catch ex As Exception
            fEx = ex
        End Try

        If fEx Is Nothing Then
            'the results are there
            stmtResult.State = SqlStmtStateEnum.OK
        Else
            ' HandleException records the error on stmtResult and sets AbortBatch instead of
            ' throwing.
            HandleException(fEx)
        End If
        fCmd.Dispose()
        fCmd = Nothing
        Me._stmtResultCurrent = Nothing
        Me._sessionBatchState = Nothing
    End Sub

    ''' <summary>
    ''' Runs cmd and copies every result set that has columns into stmtResult, with schema tables
    ''' only when readMetadata is set; errors end in HandleException or in AbortBatch set by
    ''' _gcn_InfoMessage rather than escaping.
    ''' </summary>
    Friend Sub ExecuteReaderWithResult(ByVal cmd As SqlCommand, ByVal behavior As CommandBehavior, ByVal readMetadata As Boolean, ByRef stmtResult As Results.StmtResult, ByVal batchState As Batches.SessionBatchState)
        Dim DRs As SqlDataReader = Nothing
        Dim fEx As Exception = Nothing
        Me._stmtResultCurrent = stmtResult
        Me._sessionBatchState = batchState

        Try
            DRs = cmd.ExecuteReader(behavior)
        Catch ex As Exception
            fEx = ex
        End Try
        If Not fEx Is Nothing Then
            If Not DRs Is Nothing Then
                DRs.Close()
                DRs = Nothing
            End If
            HandleException(fEx)
            ' Exits only when HandleException aborted the batch. A SqlException that carries no
            ' errors leaves AbortBatch unchanged and goes on to the check below.
            If Me._sessionBatchState.AbortBatch Then
                Me._stmtResultCurrent = Nothing
                Me._sessionBatchState = Nothing
                Exit Sub
            End If
        End If

        ' AbortBatch may already be set by _gcn_InfoMessage during ExecuteReader, for an error
        ' that was reported without being thrown; the rows are then discarded and a transaction
        ' that is still pending is rolled back here.
        If batchState.AbortBatch Then
            If Not DRs Is Nothing Then
                DRs.Close()
                DRs = Nothing
            End If
            If batchState.ExecuteInTransaction Then
                If batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                    TranRollbackInternal(fEx)
                End If
                If Not fEx Is Nothing Then
                    ResetConnection()
                End If
            End If
            Me._stmtResultCurrent = Nothing
            Me._sessionBatchState = Nothing
            Exit Sub
        End If

        Try
            Do
                ' Statements without columns yield a result set with FieldCount 0 and are skipped,
                ' so "update t set a = 1; select a, b from t" produces one result with 2 columns.
                If DRs.FieldCount > 0 Then
                    'put current resultset into statement result set
                    If readMetadata Then
                        ' GetSchemaTable returns one row per column describing it, and it is read
                        ' only when the caller asks for metadata.
                        stmtResult.CreateResultData(DRs.FieldCount, DRs.GetSchemaTable)
                    Else
                        stmtResult.CreateResultData(DRs.FieldCount, Nothing)
                    End If

                    If DRs.HasRows Then
                        Do While DRs.Read
                            ' A new array per row, so each row passed to AddDataToActiveResult is a
                            ' separate array.
                            Dim fVals() As Object = New Object(DRs.FieldCount - 1) {}
                            DRs.GetValues(fVals)
                            stmtResult.AddDataToActiveResult(fVals)
                        Loop
                    End If
                End If
            Loop While DRs.NextResult()
        Catch ex As Exception
            fEx = ex
        Finally
            ' Closing in Finally frees the connection for its next command even when reading
            ' fails, since a connection serves one open reader at a time.
            DRs.Close()
            DRs = Nothing
        End Try
        ' An error while reading fails the statement as an error of ExecuteReader does.
        If Not fEx Is Nothing Then HandleException(fEx)
        Me._stmtResultCurrent = Nothing
        Me._sessionBatchState = Nothing
    End Sub

    ''' <summary>
    ''' Rolls back any transaction first, then classifies the failure by the first error's
    ''' number. Every SqlException that carries errors, and every other exception, aborts the batch.
    ''' </summary>
    Private Sub HandleException(ByVal ex As Exception)
        Dim fRollBackEx As Exception = Nothing
        If TypeOf ex Is SqlException Then
            Dim SqlEx As SqlException = DirectCast(ex, SqlException)
            If SqlEx.Errors.Count > 0 Then
                Dim fError As SqlError = SqlEx.Errors(0)
                If Me._sessionBatchState.ExecuteInTransaction Then
                    ' A connection that is no longer open can't roll back, so only the reset runs;
                    ' on an open connection a failed rollback also leads to a reset.
                    If Not Me._sessionBatchState.ConnectionState = ConnectionState.Open Then
                        ResetConnection()
                    Else
                        TranRollbackInternal(fRollBackEx)
                        If Not fRollBackEx Is Nothing Then
                            ResetConnection()
                        End If

                    End If
                    ' The state is marked Rollbacked whether or not the rollback ran or succeeded.
                    If Me._sessionBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                        Me._sessionBatchState.TransactionState = SqlTransactionHandlingEnum.Rollbacked

                    End If

                End If

                ' Classification uses the first error's number; -2 is the number SqlClient gives a
                ' command timeout.
                Select Case fError.Number
                    Case -2
                        'Execution timeout expired
                        Me._sessionBatchState.AbortBatch = True
                        ' A message key with an empty parameter list and severity 16 is passed
                        ' instead of the server text, and the original exception is passed as the
                        ' last argument.
                        Me._stmtResultCurrent.SetException(
                                        New SqlExecuteStmtException(
                                            "EX_SQL_TIMEOUT",
                                            New String() {},
                                            16,
                                            SqlStmtStateEnum.ExecTimeout, ex))
                    Case 233
                        'Connection ended
                        Me._sessionBatchState.AbortBatch = True
                        Me._stmtResultCurrent.SetException(
                                        New SqlExecuteStmtException(
                                            "EX_SQL_CONNECTION_ERROR",
                                            New String() {},
                                            16,
                                            SqlStmtStateEnum.ConnectionError, ex))
                    Case Else
                        Me._sessionBatchState.AbortBatch = True
                        ' If StateChange recorded that the connection left Open during the
                        ' command, any other number is also reported as ConnectionError.
                        If Not Me._sessionBatchState.ConnectionState = ConnectionState.Open Then
                            'Connection ended
                            Me._stmtResultCurrent.SetException(
                                            New SqlExecuteStmtException(
                                                "EX_SQL_CONNECTION_ERROR",
                                                New String() {},
                                                16,
                                                SqlStmtStateEnum.ConnectionError, ex))
                        Else
                            ' The server number is the single parameter, so number 208 gives
                            ' {"208"}, and the exception's own Class is kept as the severity.
                            Dim fParams(0) As String
                            fParams(0) = CStr(SqlEx.Number)
                            Me._stmtResultCurrent.SetException(
                                            New SqlExecuteStmtException(
                                                "EX_SQL_EXCEPTION_UNHANDLED",
                                                fParams,
                                                SqlEx.Class,
                                                SqlStmtStateEnum.SystemError, ex))
                        End If
                End Select
            End If
        Else
            ' Not from the server, e.g. a value of a type SqlClient can't send or a closed
            ' connection: the statement fails and a pending transaction is rolled back.
            If Me._sessionBatchState.ExecuteInTransaction Then TranRollbackInternal(fRollBackEx)
            Me._sessionBatchState.AbortBatch = True
            ' Failures that do not come from the server always report severity 16 with the
            ' exception's own message.
            Me._stmtResultCurrent.SetException(New SqlExecuteStmtException(ex.Message, 16, SqlStmtStateEnum.SystemError, ex))
        End If
    End Sub

    ''' <summary>
    ''' Runs a helper statement inside the current transaction and returns any failure in fEx
    ''' instead of throwing or touching a statement result.
    ''' </summary>
    Private Sub InternalCmdNonQuery(ByVal text As String, ByRef fEx As Exception)
        fEx = Nothing
        ' Saving and restoring the previous flag keeps it set when this runs inside another
        ' internal command.
        Dim fwasInternalCommand As Boolean = _isInternalCommand
        _isInternalCommand = True
        Dim fCmd As New SqlCommand(text, _gcn)
        Try
            If Not _currentTran Is Nothing Then fCmd.Transaction = _currentTran
            fCmd.ExecuteNonQuery()
        Catch ex As Exception
            fEx = ex
        End Try
        _isInternalCommand = fwasInternalCommand
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row of the first result set, or Nothing when the
    ''' command fails or returns no columns or rows; failures come back in fEx.
    ''' </summary>
    Private Function InternalExecuteReaderScalar(ByVal cmd As SqlCommand, ByVal behavior As CommandBehavior, ByRef fEx As Exception) As Object
        Dim DRs As SqlDataReader = Nothing
        Dim fReturnValue As Object = Nothing
        Dim fwasInternalCommand As Boolean = _isInternalCommand
        _isInternalCommand = True
        fEx = Nothing
        Try
            DRs = cmd.ExecuteReader(behavior)
        Catch ex As Exception
            fEx = ex
        End Try
        If Not fEx Is Nothing Then
            If Not DRs Is Nothing Then
                Try
                    ' Close errors are swallowed so the execution error stays the one reported.
                    DRs.Close()
                Catch ex As Exception

                End Try
                DRs = Nothing
            End If
            _isInternalCommand = fwasInternalCommand
            Return Nothing
        End If

        Try
            If DRs.FieldCount > 0 Then
                'put current resultset into statement result set
                If DRs.HasRows Then
                    If DRs.Read Then
                        fReturnValue = DRs.GetValue(0)
                    End If
                End If
            End If
        Catch ex As Exception
            fEx = ex
        End Try
        If Not DRs Is Nothing Then
            Try
                ' Close errors are swallowed here as well, so a read error already in fEx is kept.
                DRs.Close()
            Catch ex As Exception

            End Try
            DRs = Nothing
        End If
        _isInternalCommand = fwasInternalCommand
        Return fReturnValue
    End Function


    Private Function InternalExecuteScalar(ByVal text As String, ByRef fEx As Exception) As Object
        ' UseDefault (-2) applies the session CommandTimeout.
        Dim fCmdScalar As SqlCommand = CreateCommandText(text, TriState.UseDefault)
        Dim fReturnVal As Object = InternalExecuteReaderScalar(fCmdScalar, CommandBehavior.Default, fEx)
        If Not fCmdScalar Is Nothing Then fCmdScalar.Dispose()
        Return fReturnVal
    End Function

    Private Sub ResetConnection()
    End Sub

    Friend Sub TranBeginInternal(ByRef fEx As Exception)
        ' From here on, commands built by CreateCommandText or CreateCommandSP join this
        ' transaction.
        _currentTran = _gcn.BeginTransaction()
        If Not _sessionBatchState Is Nothing Then
            ' Only the WillBegin to Pending step is taken, marking the transaction as open on the
            ' server.
            If _sessionBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionWillBegin Then
                _sessionBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending
            End If
        End If
    End Sub

    Friend Sub TranCommitInternal(ByRef fEx As Exception)
        If Not _currentTran Is Nothing Then
            Try
                ' A failed commit is returned in fEx; the transaction is disposed and cleared
                ' either way, so later commands run without it.
                _currentTran.Commit()
            Catch ex As Exception
                fEx = ex
            Finally
                _currentTran.Dispose()
                _currentTran = Nothing
            End Try
        End If
        If Not _sessionBatchState Is Nothing Then
            ' The state becomes Commited even when the commit failed, so callers must check fEx.
            If _sessionBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                _sessionBatchState.TransactionState = SqlTransactionHandlingEnum.Commited
            End If
        End If
    End Sub

    Friend Sub TranRollbackInternal(ByRef fEx As Exception)
        If Not _currentTran Is Nothing Then
            Try
                ' A failed rollback is returned in fEx; the transaction is still disposed and
                ' cleared.
                _currentTran.Rollback()
            Catch ex As Exception
                fEx = ex
            Finally
                _currentTran.Dispose()
                _currentTran = Nothing
            End Try
        End If
        ' ExecuteReaderWithResult and HandleException both rely on this Pending to Rollbacked step
        ' when they roll back.
        If Not _sessionBatchState Is Nothing Then
            If _sessionBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                _sessionBatchState.TransactionState = SqlTransactionHandlingEnum.Rollbacked
            End If
        End If
    End Sub

    Friend ReadOnly Property SessionParams As SessionParameters
        Get
            Return _params
        End Get
    End Property

    ''' <summary>
    ''' Server process id read once in Connect; it is 0 until then.
    ''' </summary>
    Friend ReadOnly Property SPID As Int16
        Get
            Return _spid
        End Get
    End Property

End Class
