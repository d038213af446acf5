' Wraps a DataConnector session and routes each database call by the storage type read from the
' core's ConfigDB at construction. Only the dataConnector type is handled; for any other type,
' Connect and Close do nothing and every data method throws NotImplementedException. Connect must
' succeed first, because each data method calls through the session it stores. That session is
' drawn from ConfigDB.PoolDS, which creates the pool on first use.
Imports DataConnector.DataConnector

Public Class DatabaseConnector
    Dim _storageType As StorageTypeEnum
    Dim _ss As Session
    Dim _isConnected As Boolean
    Dim _core As Core

    Sub New(core As Core)
        _core = core
        ' The storage type is captured once, so later changes to ConfigDB.StorageType do not
        ' affect this connector.
        _storageType = core.ConfigDB.StorageType
    End Sub

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return _isConnected
        End Get
    End Property

    ''' <summary>
    ''' Failure is reported through fEx rather than thrown. fEx is cleared first, and for the
    ''' sqlOleDB type it stays Nothing without connecting, so callers should check IsConnected too.
    ''' </summary>
    Public Sub Connect(ByRef fEx As System.Exception)
        fEx = Nothing
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Dim sc As Results.ConnectResult = _core.ConfigDB.PoolDS.CreateConnect
                If sc.State = SqlConnectStateEnum.Ok Then
                    _ss = sc.Session
                    _isConnected = True
                Else
                    fEx = sc.Exception
                End If
            Case StorageTypeEnum.sqlOleDB

        End Select

    End Sub

    Public Sub Close()
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                If _ss IsNot Nothing Then
                    _ss.Close(True)
                End If
                ' IsConnected is cleared even when no session was ever opened.
                _isConnected = False

            Case StorageTypeEnum.sqlOleDB

        End Select

    End Sub

    ''' <summary>
    ''' Insert, update, delete and select pass their arguments unchanged to the session's
    ''' simple-statement executor and return its result object.
    ''' </summary>
    Public Function RawInsert(tableName As String, params() As SqlParam, Optional inTran As Boolean = False, Optional timeout As Integer = -2) As Results.StmtCommandResult
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Return _ss.ExecuteSimpleStmt.CommandInsert(tableName, params, inTran, timeout)
        End Select

        Throw New NotImplementedException
    End Function

    Public Function RawInsertWithReturnIdentity(tableName As String, params() As SqlParam, inTran As Boolean, timeout As Integer) As Results.StmtReturnScalarValueResult
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Return _ss.ExecuteSimpleStmt.CommandInsertWithReturnIdentity(tableName, params, inTran, timeout)
        End Select

        Throw New NotImplementedException
    End Function

    Public Function RawUpdate(tableName As String, params() As SqlParam, keys() As SqlParam, Optional inTran As Boolean = False, Optional timeout As Integer = -2) As Results.StmtCommandResult
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Return _ss.ExecuteSimpleStmt.CommandUpdate(tableName, params, keys, inTran, timeout)
        End Select

        Throw New NotImplementedException
    End Function

    Public Function RawDelete(tableName As String, keys() As SqlParam, Optional inTran As Boolean = False, Optional timeout As Integer = -2) As Results.StmtCommandResult
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Return _ss.ExecuteSimpleStmt.CommandDelete(tableName, keys, inTran, timeout)
        End Select

        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' Unlike the overload below, this one neither logs nor wraps errors.
    ''' </summary>
    Public Function ExecuteSP(spName As String, params() As SqlParam, inTran As Boolean, timeout As Integer) As Results.StmtStoredProcedureResult
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Return _ss.ExecuteSimpleStmt.ExecuteStoredProcedure(spName, params, SqlStmtParamsModeEnum.ReturnOnlyRWParams, inTran, timeout)
        End Select

        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' Errors thrown by the call are logged and rethrown as InvalidOperationException, with the
    ''' logged message and the original exception as the inner one. Errors reported in the result's
    ''' Exception are only logged, and the result is still returned, so callers must check it.
    ''' interOp must not be Nothing, because logging reads its Core.
    ''' </summary>
    Public Function ExecuteSP(spName As String, params() As SqlParamValue, inTran As Boolean, timeout As Integer, interOp As InterOpObject) As Results.StmtStoredProcedureResult
        Dim r As Results.StmtStoredProcedureResult
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Try
                    r = _ss.ExecuteSimpleStmt.ExecuteStoredProcedure(spName, params, SqlStmtParamsModeEnum.ReturnOnlyRWParams, inTran, timeout)
                Catch ex As Exception
                    Dim msg As String = WriteException(spName, params, interOp, ex)
                    Throw New InvalidOperationException(msg, ex)
                End Try

                If r.Exception IsNot Nothing Then
                    WriteException(spName, params, interOp, r.Exception)
                End If

                Return r
        End Select

        Throw New NotImplementedException

    End Function

    ''' <summary>
    ''' Builds a message from the procedure name and each parameter value, skipping Nothing entries.
    ''' For example, spName "spX" with values 5 and Nothing gives "Procedura spX , '5', '' provedla
    ''' neplatnou operaci.", which is logged as an error under DatabaseConnector.ExecuteSP.
    ''' </summary>
    Private Function WriteException(spName As String, params() As SqlParamValue, interOp As InterOpObject, ex As System.Exception) As String
        Dim sb As New System.Text.StringBuilder
        sb.Append(spName).Append(" ")
        If params IsNot Nothing Then
            For Each par As SqlParamValue In params
                If (par IsNot Nothing) Then
                    If par.Value IsNot Nothing Then
                        sb.AppendFormat(", '{0}'", par.Value.ToString)
                    Else
                        sb.Append(", ''")
                    End If
                End If
            Next
        End If

        Dim msg As String = "Procedura " & sb.ToString & " provedla neplatnou operaci."
        Dim operation As OperationLog = OperationLog.CreateLog(interOp.Core, "DatabaseConnector.ExecuteSP")
        operation.OperationEventWrite(LoggerMsgTypeEnum.Error, msg, ex)

        Return msg

    End Function

    Public Function ExecuteSelect(query As String, Optional inTran As Boolean = False, Optional timeout As Integer = -2) As Results.StmtCommandResult
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Return _ss.ExecuteSimpleStmt.CommandSelect(query, inTran, timeout)
        End Select

        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' The properties array is passed to the session's CreateBatch as given.
    ''' </summary>
    Public Function CreateBatch(inTransaction As Boolean, ParamArray properties() As String) As Batches.Batch
        Select Case _storageType
            Case StorageTypeEnum.dataConnector
                Return _ss.CreateBatch(inTransaction, properties)
        End Select

        Throw New NotImplementedException
    End Function


End Class
