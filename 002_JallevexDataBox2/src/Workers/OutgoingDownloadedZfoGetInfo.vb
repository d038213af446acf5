Imports Jallevex.DataBox2.DataObjects
Imports DataConnector.DataConnector
Imports System.Threading

Namespace Workers
    Partial Public Class OutgoingDownloadedZfoGetInfo
        Implements IOperationWorker

        Private WithEvents _interOp As InterOpObject
        Private _acct As ConfigRunningValues.ConfigRunningAccount
        Private _thrdWork As Thread
        Private _log As OperationLog
        Private _dbConnector As DatabaseConnector

        ''' <summary>
        ''' Set by StopByUser on the caller's thread and checked by Exec between rows.
        ''' </summary>
        Private _callStop As Boolean
        Private _fromDeliveryDate As Date
        Private _toDeliveryDate As Date
        Private _onlyWithoutZfo As Boolean
        Private _onlyAccepted As Boolean
        Private _logId As Integer

        ''' <summary>
        ''' Counts delivered rows. It also gives the row position for the first and last flags and
        ''' the final RowsAffected.
        ''' </summary>
        Private _workerIndex As Integer
        Private _stmtEx As Exception

        ''' <summary>
        ''' Only stores the filters and resolves the account. It registers itself as the worker only
        ''' when none is set, and opens no connection.
        ''' </summary>
        Public Sub New(ByVal interOp As InterOpObject, ByVal dataBoxId As String, ByVal fromDeliveryDate As Date,
                       ByVal toDeliveryDate As Date, ByVal onlyWithoutZfo As Boolean, ByVal onlyAccepted As Boolean)

            _interOp = interOp
            _onlyWithoutZfo = onlyWithoutZfo
            _onlyAccepted = onlyAccepted
            _acct = ConfigRunningValues.GetAcctByDataBoxId(dataBoxId)
            _fromDeliveryDate = fromDeliveryDate
            _toDeliveryDate = toDeliveryDate

            If _interOp.Worker Is Nothing Then _interOp.Worker = Me
        End Sub

        ''' <summary>
        ''' If the opening log entry cannot be written, the exception is returned through fEx and
        ''' neither WorkerBeginWork nor the thread is started.
        ''' </summary>
        Public Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start
            _log = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedZfoGetInfo")
            If Not _log.WriteBegin("DataBoxId: " & _acct.DataBoxId & " Od: " & _fromDeliveryDate.ToString & " Do: " & _toDeliveryDate.ToString) Then
                fEx = _log.LogException
                Exit Sub
            End If

            _thrdWork = New Thread(AddressOf ThrdWork)
            _thrdWork.IsBackground = False

            _interOp.WorkerBeginWork()
            _thrdWork.Start()
        End Sub

        ''' <summary>
        ''' Only marks the stop. Rows already fetched stop being delivered at the next check in
        ''' Exec.
        ''' </summary>
        Friend Sub StopByUser() Implements IOperationWorker.StopByUser
            _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "Databáze: ")
            _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)
            _callStop = True

        End Sub

        ''' <summary>
        ''' Connects, runs Exec and writes the closing log entry. WorkerFinishedWork runs in Finally
        ''' on every path and reports success only when nothing failed and no stop was requested.
        ''' </summary>
        Private Sub ThrdWork()

            Dim exCore As Exception = Nothing
            Dim result As Boolean = True
            Dim mess As String = "OK"
            Dim ex As Exception = Nothing

            Dim log As OperationLog

            Try

                _dbConnector = New DatabaseConnector(_interOp.Core)
                If Not _dbConnector.IsConnected Then _dbConnector.Connect(exCore)
                If (exCore IsNot Nothing) Then
                    result = False
                    mess = "Selhalo přihlášení k databázi"
                    ex = exCore
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Error, mess, exCore)
                    _log.WriteEnd(mess)
                    ' Leaving through Return still runs the Finally block, so the connection
                    ' failure is reported as a failed finish.
                    Return
                End If


                'datove pripojeni
                Exec(exCore)


                If (exCore IsNot Nothing) Then
                    result = False
                    mess = "Selhalo načtení dat"
                    ex = exCore
                End If

                _log.WriteEnd(mess)

            Catch exCatch As Exception
                ' An unexpected exception is written to a fresh log instance and its message
                ' becomes the finish text.
                exCore = exCatch
                result = False
                mess = exCore.Message
                ex = exCore
                log = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedZfoGetInfo")
                log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo načtení dat ZFO.", exCatch)

            Finally
                _interOp.WorkerFinishedWork(result AndAlso Not _callStop, mess, ex)
            End Try

        End Sub

        ''' <summary>
        ''' Runs the stored procedure with the account and filters and a 120-second timeout. If the
        ''' state is not OK or the call produced events, the result is logged. A non-OK state
        ''' returns its exception through fEx; otherwise each row becomes a message delivered to the
        ''' UI or to the result list.
        ''' </summary>
        Private Sub Exec(ByRef fEx As Exception)
            Dim resDataConn As DataConnector.DataConnector.Results.StmtStoredProcedureResult

            fEx = Nothing

            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text,
                                      "Databáze: Procházení ZFO.")


            resDataConn = _dbConnector.ExecuteSP("DataboxOutgoingDownloadedZfoGetInfoSp",
                         SqlParamValue.CreateParams(_acct.DataBoxId, _fromDeliveryDate, _toDeliveryDate, _onlyWithoutZfo, _onlyAccepted),
                             False, 120, _interOp)

            ' All rows are already held in resDataConn, so the connection is closed before they
            ' are processed.
            _dbConnector.Close()

            ' Events are logged even when the state is OK, but only a non-OK state stops
            ' processing.
            If resDataConn.State <> SqlStmtStateEnum.OK OrElse resDataConn.Events.Count > 0 Then
                _log.OperationEventWrite("SP:DataboxOutgoingDownloadedZfoGetInfoSp", resDataConn)
                If resDataConn.State <> SqlStmtStateEnum.OK Then
                    fEx = resDataConn.Exception
                    Exit Sub
                End If
            End If

            Dim len As Integer
            If resDataConn.Results.Count > 0 Then
                ' The total row count, needed to flag the last row delivered.
                len = resDataConn.Results(0).Data.Count
                For Each rec In resDataConn.Results(0).Data

                    ' A stop ends delivery early, and messages already delivered are kept.
                    If _callStop Then Exit For

                    ' Columns 0, 1, 2 and 5 may be DBNull and become Nothing; the other columns
                    ' are passed as they are.
                    Dim message As New OutgoingDownloadedMessage(
                        IIf(IsDBNull(rec(0)), Nothing, rec(0)),
                        IIf(IsDBNull(rec(1)), Nothing, rec(1)),
                        IIf(IsDBNull(rec(2)), Nothing, rec(2)),
                        rec(3),
                        rec(4),
                        IIf(IsDBNull(rec(5)), Nothing, rec(5)),
                        rec(6),
                        rec(7))

                    If _interOp.UsingUI Then
                        _interOp.BaseUIObject.ResponseItemComplete(message, _workerIndex = 0, _workerIndex = len - 1)
                    Else
                        CType(_interOp.Result, List(Of OutgoingDownloadedMessage)).Add(message)
                    End If
                    _workerIndex += 1
                Next
            End If

            ' Equals the number of delivered rows, which is less than len when a stop cut the loop
            ' short.
            _log.RowsAffected = _workerIndex

        End Sub

    End Class
End Namespace
