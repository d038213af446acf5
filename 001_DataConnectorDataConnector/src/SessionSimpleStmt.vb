Imports DataConnector.DataConnector.Results

Partial Public Class SessionSimpleStmt
    Inherits SessionStmt

    ''' <summary>
    ''' Each public command below runs as its own batch with a new SessionBatchState.
    ''' </summary>
    Friend Sub New(pool As ConnectionPool, ByVal sdb As SessionDbObject)
        MyBase.New(pool, sdb)
    End Sub

    Public Sub BulkCopy(ByVal destinationTable As String, ByVal reader As IDataReader, ByVal batchSize As Integer)
        ' Bypasses batch state and statement results, so exceptions reach the caller directly.
        SDb.BulkCopy(destinationTable, reader, batchSize)
    End Sub

    ''' <summary>
    ''' Pattern shared by the commands below: optionally begin a transaction, run the statement,
    ''' then commit or roll back. This happens only while the transaction is still Pending; if
    ''' HandleException already rolled back, the state is Rollbacked and nothing more is done.
    ''' </summary>
    Public Function CommandDelete(ByVal table As String, ByVal keys() As SqlParam, ByVal inTran As Boolean, ByVal timeout As Integer) As StmtCommandResult
        ' fResult is not returned by the base call; the base fills it in, and its Severity
        ' afterwards decides whether the transaction is committed or rolled back.
        Dim fResult As New StmtCommandResult
        Dim fEx As Exception = Nothing
        ' The batch state carries the transaction for this single call; ExecuteInTransaction and
        ' TransactionState are read back from it once the statement has run.
        Dim fBatchState As New Batches.SessionBatchState(inTran)
        If inTran Then
            ' The transaction is begun before the delete so that the statement runs inside it and
            ' the commit or rollback below covers it.
            TransactionBegin(fBatchState, fEx)
        End If
        MyBase.CommandDelete(table, keys, timeout, fResult, fBatchState)
        ' The decision follows ExecuteInTransaction rather than inTran, so it reflects the batch
        ' state as it stands after begin and execute; without a transaction the result is returned
        ' unchanged.
        If fBatchState.ExecuteInTransaction Then
            If fBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                ' Severity above 10 is a SQL Server error; 10 and below is informational only,
                ' so the work is committed.
                If fResult.Severity > 10 Then
                    ' For example, Severity 16 leads to a rollback here, while Severity 10 or 0
                    ' takes the commit branch.
                    TransactionRollback(fBatchState, fEx)
                Else
                    TransactionCommit(fBatchState, fEx)
                End If
            End If
        End If
        ' The result is returned whether the work was committed, rolled back or run without a
        ' transaction, so callers check its Severity themselves.
        Return fResult
    End Function

    ''' <summary>
    ''' Both public insert commands share CommandInsertInternal and differ only in the
    ''' returnIdentity flag.
    ''' </summary>
    Public Function CommandInsert(ByVal table As String, ByVal params() As SqlParam, ByVal inTran As Boolean, ByVal timeout As Integer) As StmtReturnScalarValueResult
        ' False: the identity value is not returned.
        Return CommandInsertInternal(table, params, False, inTran, timeout)
    End Function

    Private Function CommandInsertInternal(ByVal table As String, ByVal params() As SqlParam, ByVal returnIdentity As Boolean, ByVal inTran As Boolean, ByVal timeout As Integer) As StmtReturnScalarValueResult
        Dim fResult As New StmtReturnScalarValueResult
        Dim fEx As Exception = Nothing
        Dim fBatchState As New Batches.SessionBatchState(inTran)
        If inTran Then
            TransactionBegin(fBatchState, fEx)
        End If
        ' returnIdentity is forwarded together with fResult, a scalar-value result, so the base
        ' call decides what value is placed in it.
        MyBase.CommandInsert(table, params, returnIdentity, timeout, fResult, fBatchState)
        If fBatchState.ExecuteInTransaction Then
            If fBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                If fResult.Severity > 10 Then
                    TransactionRollback(fBatchState, fEx)
                Else
                    TransactionCommit(fBatchState, fEx)
                End If
            End If
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' This is the same path as CommandInsert but with returnIdentity set to True.
    ''' </summary>
    Public Function CommandInsertWithReturnIdentity(ByVal table As String, ByVal params() As SqlParam, ByVal inTran As Boolean, ByVal timeout As Integer) As StmtReturnScalarValueResult
        Return CommandInsertInternal(table, params, True, inTran, timeout)
    End Function

    ''' <summary>
    ''' Here inTran is an Integer, unlike the Boolean in the other commands.
    ''' </summary>
    Public Function CommandSelect(ByVal command As String, ByVal inTran As Integer, ByVal timeout As Integer) As StmtCommandResult
        ' Reads the schema table for every result set.
        Return CommandSelect(command, inTran, timeout, True)
    End Function

    ''' <summary>
    ''' Friend callers can pass readMetadata as False to skip reading the schema table; the
    ''' transaction handling is the same as in the other commands.
    ''' </summary>
    Friend Function CommandSelect(ByVal command As String, ByVal inTran As Integer, ByVal timeout As Integer, ByVal readMetadata As Boolean) As StmtCommandResult
        Dim fResult As New StmtCommandResult
        Dim fEx As Exception = Nothing
        Dim fBatchState As New Batches.SessionBatchState(inTran)
        ' In Visual Basic an Integer in an If condition is True for any nonzero value, so inTran
        ' values such as 1 or -1 begin a transaction and 0 does not.
        If inTran Then
            TransactionBegin(fBatchState, fEx)
        End If
        MyBase.CommandSelect(command, timeout, readMetadata, fResult, fBatchState)
        If fBatchState.ExecuteInTransaction Then
            If fBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                If fResult.Severity > 10 Then
                    TransactionRollback(fBatchState, fEx)
                Else
                    TransactionCommit(fBatchState, fEx)
                End If
            End If
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' params and keys are forwarded to the base update as two separate arrays, in that order.
    ''' </summary>
    Public Function CommandUpdate(ByVal table As String, ByVal params() As SqlParam, ByVal keys() As SqlParam, ByVal inTran As Boolean, ByVal timeout As Integer) As StmtCommandResult
        Dim fResult As New StmtCommandResult
        Dim fEx As Exception = Nothing
        Dim fBatchState As New Batches.SessionBatchState(inTran)
        If inTran Then
            TransactionBegin(fBatchState, fEx)
        End If
        MyBase.CommandUpdate(table, params, keys, timeout, fResult, fBatchState)
        If fBatchState.ExecuteInTransaction Then
            If fBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                If fResult.Severity > 10 Then
                    TransactionRollback(fBatchState, fEx)
                Else
                    TransactionCommit(fBatchState, fEx)
                End If
            End If
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' The declared return type is StmtResult, but the object built is a StmtStoredProcedureResult,
    ''' so callers need a cast to reach its specific members.
    ''' </summary>
    Public Function ExecuteStoredProcedure(ByVal name As String, params() As ISqlParam, ByVal mode As SqlStmtParamsModeEnum, ByVal inTran As Boolean, ByVal timeout As Integer) As Results.StmtResult
        Dim fResult As New StmtStoredProcedureResult
        Dim fEx As Exception = Nothing
        Dim fBatchState As New Batches.SessionBatchState(inTran)
        If inTran Then
            TransactionBegin(fBatchState, fEx)
        End If
        ' Overload resolution on the ISqlParam array selects the StoredProcedure variant that
        ' takes parameter definitions, and mode is passed through unchanged.
        StoredProcedure(name, params, mode, timeout, fResult, fBatchState)
        If fBatchState.ExecuteInTransaction Then
            If fBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                If fResult.Severity > 10 Then
                    TransactionRollback(fBatchState, fEx)
                Else
                    TransactionCommit(fBatchState, fEx)
                End If
            End If
        End If
        Return fResult
    End Function
    ''' <summary>
    ''' This overload takes ISqlParamValue items and returns the typed StmtStoredProcedureResult
    ''' directly, while running the same begin, execute and commit-or-rollback sequence.
    ''' </summary>
    Public Function ExecuteStoredProcedure(ByVal name As String, values() As ISqlParamValue, ByVal mode As SqlStmtParamsModeEnum, ByVal inTran As Boolean, ByVal timeout As Integer) As StmtStoredProcedureResult
        Dim fResult As New StmtStoredProcedureResult
        Dim fEx As Exception = Nothing
        Dim fBatchState As New Batches.SessionBatchState(inTran)
        If inTran Then
            TransactionBegin(fBatchState, fEx)
        End If
        ' Here the ISqlParamValue array selects the StoredProcedure variant that takes values.
        StoredProcedure(name, values, mode, timeout, fResult, fBatchState)
        If fBatchState.ExecuteInTransaction Then
            If fBatchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                If fResult.Severity > 10 Then
                    TransactionRollback(fBatchState, fEx)
                Else
                    TransactionCommit(fBatchState, fEx)
                End If
            End If
        End If
        Return fResult
    End Function

    ''' <summary>
    ''' No inTran parameter is offered, so callers cannot request a transaction; defaultValue and
    ''' keys are forwarded to the base call as given.
    ''' </summary>
    Public Function TableFirstFreeValue(ByVal table As String, ByVal column As String, ByVal defaultValue As Integer, ByVal keys() As SqlParam, ByVal timeout As Integer) As StmtReturnScalarValueResult
        Dim fResult As New StmtReturnScalarValueResult
        ' Always runs outside a transaction.
        MyBase.TableFirstFreeValue(table, column, defaultValue, keys, False, timeout, fResult, New Batches.SessionBatchState(False))
        ' Without a transaction there is no commit or rollback step, so the result comes back
        ' exactly as the base call left it.
        Return fResult
    End Function

End Class
