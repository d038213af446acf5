' Builds and runs SQL Server statements for one session. Delete, insert and update text is
' assembled from bracketed table and column names, with values bound as numbered @p parameters;
' select and non-query text runs as given; stored procedures get their parameters from routine
' metadata supplied by the pool; and one query finds the next free value of a column. Every
' execution goes through the SessionDbObject given at construction, which fills the caller's
' result object, and a state still Pending afterwards becomes OK. The stored-procedure and
' transaction methods read and update the shared SessionBatchState: a missing procedure or a
' parameter count mismatch sets AbortBatch and rolls back a pending transaction. Commit and
' rollback act only after TransactionBegin has moved the batch to TransactionPending.
Imports System.Data.SqlClient
Imports System.Text

Public MustInherit Class SessionStmt

#Region "Declarations"

    ''' <summary>
    ''' Session connection wrapper that creates each command and carries out each execution and
    ''' transaction call of this class.
    ''' </summary>
    Private _sdb As SessionDbObject
    ''' <summary>
    ''' Pool used only to look up stored-procedure metadata through MetadataSPGet.
    ''' </summary>
    Private _pool As ConnectionPool

#End Region

#Region "Ctors"

    Friend Sub New(ByVal pool As ConnectionPool, ByVal sdb As SessionDbObject)
        _sdb = sdb
        _pool = pool
    End Sub

#End Region

#Region "Public methods"

    Protected Sub CommandDelete(ByVal table As String,
                                ByVal keys() As SqlParam,
                                ByVal timeout As Integer,
                                ByRef stmtResult As Results.StmtCommandResult,
                                ByVal batchState As Batches.SessionBatchState)
        Dim sb As New StringBuilder
        Dim prms As New List(Of SqlParameter)
        sb.Append("delete from [").Append(EscapeName(table)).Append("]").AppendLine()

        If Not keys Is Nothing AndAlso keys.Length > 0 Then
            ' False until the first key is written; the first key gets two spaces and later keys
            ' get 'and ' so the names line up.
            Dim first As Boolean
            Dim x As SqlParam

            sb.Append("where").AppendLine()
            For Each x In keys
                sb.Append("  ")
                If first Then
                    sb.Append("and ")
                Else
                    sb.Append("  ")
                    first = True
                End If
                sb.Append("[").Append(EscapeName(x.Name)).Append("] ")
                If Not x.Value Is Nothing AndAlso Not IsDBNull(x.Value) Then
                    sb.Append("= ").Append(AddValueParam(prms, x.Value)).AppendLine()
                Else
                    sb.Append("is null").AppendLine()
                End If
            Next
        End If

        ExecuteCommand(sb.ToString, prms, timeout, False, stmtResult, batchState)
    End Sub

    Protected Sub CommandInsert(ByVal table As String,
                                ByVal params() As SqlParam,
                                ByVal returnIdentity As Boolean,
                                ByVal timeout As Integer,
                                ByRef stmtResult As Results.StmtCommandResult,
                                ByVal batchState As Batches.SessionBatchState)
        ' sb1 gets the column list and later the whole statement, while sb2 collects the matching
        ' value list, so both lists come from one pass over params.
        Dim sb1 As New StringBuilder
        Dim sb2 As New StringBuilder
        Dim prms As New List(Of SqlParameter)

        sb1.Append("insert into [").Append(EscapeName(table)).Append("] (").AppendLine()

        Dim first As Boolean
        Dim x As SqlParam
        For Each x In params
            sb1.Append("  ")
            If first Then
                sb1.Append(", ")
                sb2.Append(", ")
            Else
                sb1.Append("  ")
                sb2.Append("  ")
                first = True
            End If
            sb1.Append("[").Append(EscapeName(x.Name)).Append("]").AppendLine()
            sb2.Append(AddValueParam(prms, x.Value)).AppendLine()
        Next
        ' Example for A=1 and B=2: column lines '    [A]' and '  , [B]', then value lines '
        ' @p0' and '  , @p1'.
        sb1.Append(")").AppendLine().Append("values (").AppendLine()

        sb1.Append(sb2.ToString)
        sb1.Append(")").AppendLine()

        sb2.Clear()

        If returnIdentity Then
            sb1.Append("select scope_identity()").AppendLine()
        End If

        ExecuteCommand(sb1.ToString, prms, timeout, False, stmtResult, batchState)

        'Nasypat vysledek posledniho Insertu do standardniho zpusobu prace s vysledkem
        If stmtResult.State = SqlStmtStateEnum.OK AndAlso stmtResult.Results.Count > 0 Then

            ' When the last result set is exactly one row with one cell holding a number or NULL,
            ' it is taken as the identity. A number goes into the scalar Value, and the set is
            ' removed from Results in either case. This check runs whether or not returnIdentity
            ' was set.
            Dim lst As List(Of Object()) = stmtResult.Results(stmtResult.Results.Count - 1).Data
            If lst.Count = 1 AndAlso lst(0).Length = 1 Then
                Dim v As Object = lst(0)(0)
                If IsDBNull(v) OrElse IsNumeric(v) Then
                    If IsNumeric(v) Then
                        ' stmtResult must be a StmtReturnScalarValueResult here, or the cast
                        ' throws.
                        CType(stmtResult, Results.StmtReturnScalarValueResult).Value = v
                    End If
                    stmtResult.Results.RemoveAt(stmtResult.Results.Count - 1)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs caller-written text without parameters and passes readMetadata through to
    ''' ExecuteReaderWithResult.
    ''' </summary>
    Protected Sub CommandSelect(ByVal command As String,
                                ByVal timeout As Integer, ByVal readMetadata As Boolean, ByRef stmtResult As Results.StmtCommandResult,
                                ByVal batchState As Batches.SessionBatchState)
        ExecuteCommand(command, timeout, readMetadata, stmtResult, batchState)
    End Sub

    Protected Sub CommandUpdate(ByVal table As String,
                                ByVal params() As SqlParam,
                                ByVal keys() As SqlParam,
                                ByVal timeout As Integer,
                                ByRef stmtResult As Results.StmtCommandResult,
                                ByVal batchState As Batches.SessionBatchState)

        Dim first As Boolean
        Dim sb As New StringBuilder
        Dim prms As New List(Of SqlParameter)

        sb.Append("update [").Append(EscapeName(table)).Append("]").AppendLine() _
          .Append("set").AppendLine()

        Dim x As SqlParam
        For Each x In params
            sb.Append("  ")
            If first Then
                sb.Append(", ")
            Else
                sb.Append("  ")
                first = True
            End If
            sb.Append("[").Append(EscapeName(x.Name)).Append("] = ").Append(AddValueParam(prms, x.Value)).AppendLine()
        Next

        If Not keys Is Nothing AndAlso keys.Length > 0 Then
            ' Reset because the set list left it True, so the first key must not get 'and'.
            first = False

            sb.Append("where").AppendLine()

            Dim y As SqlParam
            For Each y In keys
                sb.Append("  ")
                If first Then
                    sb.Append("and ")
                Else
                    sb.Append("  ")
                    first = True
                End If
                sb.Append("[").Append(EscapeName(y.Name)).Append("] ")
                If Not y.Value Is Nothing AndAlso Not IsDBNull(y.Value) Then
                    sb.Append("= ").Append(AddValueParam(prms, y.Value)).AppendLine()
                Else
                    sb.Append("is null").AppendLine()
                End If
            Next
        End If

        ExecuteCommand(sb.ToString, prms, timeout, False, stmtResult, batchState)
    End Sub

    Private Sub ExecuteCommand(ByVal command As String,
                               ByVal timeout As Integer, ByVal readMetadata As Boolean, ByRef stmtResult As Results.StmtCommandResult,
                               ByVal batchState As Batches.SessionBatchState)
        ExecuteCommand(command, Nothing, timeout, readMetadata, stmtResult, batchState)
    End Sub

    ''' <summary>
    ''' Shared runner: the parameters are attached to a text command created with the timeout, then
    ''' ExecuteReaderWithResult fills stmtResult. Only a state still Pending afterwards becomes OK,
    ''' so any other state written during execution is kept.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal command As String, ByVal parameters As List(Of SqlParameter),
                               ByVal timeout As Integer, ByVal readMetadata As Boolean, ByRef stmtResult As Results.StmtCommandResult,
                               ByVal batchState As Batches.SessionBatchState)
        Dim cm As SqlCommand = _sdb.CreateCommandText(command, timeout)
        If Not parameters Is Nothing Then
            For Each p As SqlParameter In parameters
                cm.Parameters.Add(p)
            Next
        End If
        _sdb.ExecuteReaderWithResult(cm, CommandBehavior.Default, readMetadata, stmtResult, batchState)
        If stmtResult.State = SqlStmtStateEnum.Pending Then stmtResult.State = SqlStmtStateEnum.OK
    End Sub

    Private Shared Function AddValueParam(ByVal prms As List(Of SqlParameter), ByVal value As Object) As String
        Dim name As String = "@p" & prms.Count.ToString
        prms.Add(New SqlParameter(name, If(value Is Nothing, CObj(DBNull.Value), value)))
        Return name
    End Function

    ''' <summary>
    ''' Doubles each ] so the name can sit inside [ ]; for example 'a]b' becomes 'a]]b'. Nothing is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function EscapeName(ByVal name As String) As String
        Return If(name Is Nothing, name, name.Replace("]", "]]"))
    End Function

    ''' <summary>
    ''' Runs text through ExecuteNonQuery and promotes Pending to OK as ExecuteCommand does.
    ''' stmtResult is passed by value here, so the caller's variable cannot be reassigned.
    ''' </summary>
    Friend Sub NonQueryCommand(ByVal command As String,
                               ByVal timeout As Integer, ByVal stmtResult As Results.StmtCommandResult,
                               ByVal batchState As Batches.SessionBatchState)
        _sdb.ExecuteNonQuery(command, timeout, stmtResult, batchState)
        If stmtResult.State = SqlStmtStateEnum.Pending Then stmtResult.State = SqlStmtStateEnum.OK
    End Sub

    Protected Sub StoredProcedure(ByVal spName As String,
                                  ByVal params() As ISqlParam, ByVal mode As SqlStmtParamsModeEnum,
                                  ByVal timeout As Integer, ByRef stmtResult As Results.StmtStoredProcedureResult,
                                  ByVal batchState As Batches.SessionBatchState)
        Dim paramsRet As New List(Of ISqlParam)
        Dim infoParam As SqlParameter = Nothing
        ' Maps each SqlParameter sent to the caller's object that receives its value after the
        ' call.
        Dim dctProcParams As New Dictionary(Of SqlParameter, ISqlParam)
        Dim spMetadata As Metadata.MetadataRoutineStoredProcedure

        spMetadata = _pool.MetadataSPGet(spName, stmtResult)

        ' Unknown procedure: the result gets a severity 17 exception, the batch is aborted and a
        ' pending transaction is rolled back.
        If spMetadata Is Nothing Then
            stmtResult.SetException(New SqlExecuteStmtException("SP: " + spName + " was not found.", 17, SqlStmtStateEnum.RoutineMetadataSPNotFound, Nothing))
            batchState.AbortBatch = True
            If batchState.ExecuteInTransaction And batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                TransactionRollback(batchState, Nothing)
                ' Records the rollback in the batch state when it is still pending after the call.
                If batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                    batchState.TransactionState = SqlTransactionHandlingEnum.Rollbacked
                End If
            End If
        Else
            Dim cm As SqlCommand = _sdb.CreateCommandSP(spName, timeout)

            Dim paramsCount As Integer
            ' Nothing and an empty array both mean the procedure is called without caller
            ' parameters.
            If Not params Is Nothing AndAlso params.Length <> 0 Then
                paramsCount = params.Length
            Else
                paramsCount = 0
            End If

            Dim i As Integer
            For i = 0 To paramsCount - 1
                Dim x As ISqlParam = params(i)

                Dim mdParam As Metadata.MetadataRoutineParam = spMetadata.Item("@" & x.Name.ToLower)
                If mdParam Is Nothing Then
                    Throw New NotImplementedException("DOPLNIT")
                End If
                Dim param As SqlParameter
                ' A Nothing value is turned into DBNull before GetParam.
                If Not x.Value Is Nothing Then
                    param = mdParam.GetParam(x.Value)
                Else
                    param = mdParam.GetParam(DBNull.Value)
                End If

                ' ReturnOnlyRWParams keeps only InputOutput parameters. Any other mode returns
                ' none, though every value is still sent.
                Select Case mode
                    Case SqlStmtParamsModeEnum.ReturnAllParams
                        dctProcParams.Add(param, x)
                        paramsRet.Add(x)

                    Case SqlStmtParamsModeEnum.ReturnOnlyRWParams
                        If param.Direction = ParameterDirection.InputOutput Then
                            dctProcParams.Add(param, x)
                            paramsRet.Add(x)
                        End If
                End Select

                ' If more than one parameter is marked as the info parameter, the last one is
                ' used.
                If mdParam.IsInfoParam Then
                    infoParam = param
                End If

                cm.Parameters.Add(param)
            Next

            _sdb.ExecuteReaderWithResult(cm, CommandBehavior.Default, True, stmtResult, batchState)
            If stmtResult.State = SqlStmtStateEnum.Pending Then
                stmtResult.State = SqlStmtStateEnum.OK
            End If
            ' A blank or whitespace-only info value gives Nothing, and so does DBNull, whose text
            ' is empty; any other value is stored as a string.
            If Not infoParam Is Nothing Then
                stmtResult.Info = If(infoParam.Value.ToString.Trim = "", Nothing, CStr(infoParam.Value))
            End If

            Dim kvp As KeyValuePair(Of SqlParameter, ISqlParam)
            For Each kvp In dctProcParams
                ' The value is written through the caller's ISqlParam, so that object's setter
                ' decides how DBNull is stored.
                kvp.Value.Value = kvp.Key.Value
            Next

            dctProcParams.Clear()

            ' The command must carry a parameter named RETURN_VALUE; its value, the procedure's
            ' return code, is stored as Severity.
            stmtResult.Severity = cm.Parameters("RETURN_VALUE").Value
            stmtResult.ReturnedParams = paramsRet.ToArray

            paramsRet.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Positional variant. stmtResult is replaced by a new StmtStoredProcedureResult, params(i)
    ''' feeds the i-th metadata parameter, and the number of values must equal the metadata's
    ''' ParametersCount. The parameters returned are new SqlParam objects named after their
    ''' SqlParameter, holding first the value sent and then the output value.
    ''' </summary>
    Protected Sub StoredProcedure(ByVal spName As String,
                                  ByVal params() As ISqlParamValue, ByVal mode As SqlStmtParamsModeEnum,
                                  ByVal timeout As Integer, ByRef stmtResult As Results.StmtStoredProcedureResult,
                                  ByVal batchState As Batches.SessionBatchState)
        Dim paramsRet As New List(Of ISqlParam)
        Dim infoParam As SqlParameter = Nothing
        stmtResult = New Results.StmtStoredProcedureResult()
        Dim dctProcParams As New Dictionary(Of SqlParameter, ISqlParam)
        Dim spMetadata As Metadata.MetadataRoutineStoredProcedure

        spMetadata = _pool.MetadataSPGet(spName, stmtResult)

        If spMetadata Is Nothing Then
            stmtResult.SetException(New SqlExecuteStmtException("SP: " + spName + " was not found.", 17, SqlStmtStateEnum.RoutineMetadataSPNotFound, Nothing))
            batchState.AbortBatch = True
            If batchState.ExecuteInTransaction And batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                TransactionRollback(batchState, Nothing)
                If batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                    batchState.TransactionState = SqlTransactionHandlingEnum.Rollbacked
                End If
            End If
        Else
            Dim cm As SqlCommand = _sdb.CreateCommandSP(spName, timeout)

            Dim paramsCount As Integer = If(params IsNot Nothing, params.Length, 0)

            ' Example: a procedure with three metadata parameters called with two values fails
            ' with severity 16 and RoutineMetadataSPParamsCountDiff before anything runs, and the
            ' batch is aborted as for a missing procedure.
            If Not spMetadata.ParametersCount = paramsCount Then
                stmtResult.SetException(New SqlExecuteStmtException("SP: " + spName + " params count different.", 16, SqlStmtStateEnum.RoutineMetadataSPParamsCountDiff, Nothing))
                batchState.AbortBatch = True
                If batchState.ExecuteInTransaction And batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                    TransactionRollback(batchState, Nothing)
                    If batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
                        batchState.TransactionState = SqlTransactionHandlingEnum.Rollbacked
                    End If
                End If
            Else
                Dim i As Integer
                For i = 0 To paramsCount - 1
                    Dim x As ISqlParamValue = params(i)

                    ' Matching is by index i only; names are not compared.
                    Dim mdParam As Metadata.MetadataRoutineParam = spMetadata.Item(i)

                    Dim param As SqlParameter
                    If Not x.Value Is Nothing Then
                        param = mdParam.GetParam(x.Value)
                    Else
                        param = mdParam.GetParam(DBNull.Value)
                    End If

                    Dim retParam As ISqlParam

                    Select Case mode
                        Case SqlStmtParamsModeEnum.ReturnAllParams
                            retParam = New SqlParam(param.ParameterName, x.Value)
                            dctProcParams.Add(param, retParam)
                            paramsRet.Add(retParam)

                        Case SqlStmtParamsModeEnum.ReturnOnlyRWParams
                            If param.Direction = ParameterDirection.InputOutput Then
                                retParam = New SqlParam(param.ParameterName, x.Value)
                                dctProcParams.Add(param, retParam)
                                paramsRet.Add(retParam)
                            End If
                    End Select

                    If mdParam.IsInfoParam Then
                        infoParam = param
                    End If

                    cm.Parameters.Add(param)
                Next

                _sdb.ExecuteReaderWithResult(cm, CommandBehavior.Default, True, stmtResult, batchState)
                If stmtResult.State = SqlStmtStateEnum.Pending Then
                    stmtResult.State = SqlStmtStateEnum.OK
                End If
                If Not infoParam Is Nothing Then
                    stmtResult.Info = If(infoParam.Value.ToString.Trim = "", Nothing, CStr(infoParam.Value))
                End If

                Dim kvp As KeyValuePair(Of SqlParameter, ISqlParam)
                For Each kvp In dctProcParams
                    ' retParam is a SqlParam, whose setter turns DBNull into Nothing, so a NULL
                    ' output arrives as Nothing.
                    kvp.Value.Value = kvp.Key.Value
                Next

                dctProcParams.Clear()

                stmtResult.Severity = cm.Parameters("RETURN_VALUE").Value
                stmtResult.ReturnedParams = paramsRet.ToArray

                paramsRet.Clear()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns one more than the column's maximum among the rows that match keys, or defaultValue
    ''' when no row matches: a maximum of 7 gives 8, and no rows give defaultValue. The statement is
    ''' 'select isnull(max(column + 1), default) from table', with an optional lock hint and where
    ''' list.
    ''' </summary>
    Protected Sub TableFirstFreeValue(ByVal table As String, ByVal column As String, ByVal defaultValue As Integer,
                                      ByVal keys As SqlParam(), ByVal useTablockX As Boolean,
                                      ByVal timeout As Integer, ByRef stmtResult As Results.StmtReturnScalarValueResult,
                                      ByVal batchState As Batches.SessionBatchState)
        Dim sb As New StringBuilder
        Dim prms As New List(Of SqlParameter)

        sb.Append("select isnull(max(").Append(column).Append(" + 1), ").Append(defaultValue.ToString).Append(")")
        sb.Append(" from ").Append(table)

        ' The exclusive table lock is requested only inside a transaction, where SQL Server holds
        ' it until commit or rollback, so other sessions cannot change the table before then.
        If useTablockX And batchState.ExecuteInTransaction Then
            sb.Append(" with (tablockx)")
        End If

        If Not keys Is Nothing AndAlso keys.Length > 0 Then
            Dim x As SqlParam
            Dim first As Boolean

            sb.Append(" where ")

            For Each x In keys
                If first Then
                    sb.Append(" and ")
                Else
                    first = True
                End If
                sb.Append(x.Name)
                If Not x.Value Is Nothing AndAlso Not IsDBNull(x.Value) Then
                    sb.Append(" = ").Append(AddValueParam(prms, x.Value))
                Else
                    sb.Append(" is null")
                End If
            Next
        End If

        ExecuteCommand(sb.ToString, prms, timeout, False, stmtResult, batchState)

        ' Same extraction as after an insert, but into the typed scalar result: a single numeric
        ' cell becomes Value and its result set is removed.
        If stmtResult.State = SqlStmtStateEnum.OK AndAlso stmtResult.Results.Count > 0 Then

            Dim lst As List(Of Object()) = stmtResult.Results(stmtResult.Results.Count - 1).Data
            If lst.Count = 1 AndAlso lst(0).Length = 1 Then
                Dim v As Object = lst(0)(0)
                If IsDBNull(v) OrElse IsNumeric(v) Then
                    If IsNumeric(v) Then
                        stmtResult.Value = v
                    End If
                    stmtResult.Results.RemoveAt(stmtResult.Results.Count - 1)
                End If

            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' TranBeginInternal reports any problem through fEx, which is reset to Nothing first. The
    ''' batch moves from TransactionWillBegin to TransactionPending; any other state is left
    ''' unchanged.
    ''' </summary>
    Friend Sub TransactionBegin(ByVal batchState As Batches.SessionBatchState, ByRef fEx As Exception)
        fEx = Nothing
        _sdb.TranBeginInternal(fEx)
        If batchState.TransactionState = SqlTransactionHandlingEnum.TransactionWillBegin Then
            batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending
        End If
    End Sub

    ''' <summary>
    ''' Commits only while the batch is TransactionPending; otherwise it does nothing and fEx stays
    ''' Nothing. TransactionState is not changed here.
    ''' </summary>
    Friend Sub TransactionCommit(ByVal batchState As Batches.SessionBatchState, ByRef fEx As Exception)
        fEx = Nothing
        If batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
            _sdb.TranCommitInternal(fEx)
        End If
    End Sub

    ''' <summary>
    ''' Rolls back only while TransactionPending and does not change TransactionState itself, so
    ''' callers record Rollbacked.
    ''' </summary>
    Friend Sub TransactionRollback(ByVal batchState As Batches.SessionBatchState, ByRef fEx As Exception)
        fEx = Nothing
        If batchState.TransactionState = SqlTransactionHandlingEnum.TransactionPending Then
            _sdb.TranRollbackInternal(fEx)
        End If
    End Sub

    Friend ReadOnly Property SDb() As SessionDbObject
        Get
            Return _sdb
        End Get
    End Property

End Class
