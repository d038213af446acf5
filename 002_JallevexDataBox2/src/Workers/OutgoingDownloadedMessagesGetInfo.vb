Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Info
Imports Jallevex.DataBox2.DataObjects
Imports DataConnector.DataConnector
Imports System.Threading
Imports System.Text

Namespace Workers
    Partial Public Class OutgoingDownloadedMessagesGetInfo
        Implements IOperationWorker


        ''' <summary>
        ''' The shared channel to the caller for status texts, state changes, the finish report and
        ''' delivery of results.
        ''' </summary>
        Private WithEvents _interOp As InterOpObject
        Private _acct As ConfigRunningValues.ConfigRunningAccount
        Private _thrdDownload As Thread

        Private _connector As Services.Connector

        Private _objSentMessagesPartialResult As ListOfSentMessagesPartialResult
        Private _downloadingQueue As DownloadingQueue

        Private _fromDate As Date?
        Private _toDate As Date?

        ''' <summary>
        ''' Registers itself as the worker only when none is set yet. The queue built here is handed
        ''' to the partial-result sink, which links the service download to the database stage. The
        ''' queue also creates its database connector, but it does not connect yet.
        ''' </summary>
        Public Sub New(ByVal interOp As InterOpObject, ByVal dataBoxId As String, ByVal fromDate As Date?, ByVal toDate As Date?)
            _interOp = interOp
            _acct = ConfigRunningValues.GetAcctByDataBoxId(dataBoxId)

            _fromDate = fromDate
            _toDate = toDate

            If _interOp.Worker Is Nothing Then _interOp.Worker = Me

            _downloadingQueue = New DownloadingQueue(interOp, dataBoxId)

            _objSentMessagesPartialResult = New ListOfSentMessagesPartialResult(_downloadingQueue)

        End Sub

        ''' <summary>
        ''' fEx is never set here. The database consumer thread is started before the download
        ''' thread, so it is already waiting when the first batch is enqueued.
        ''' </summary>
        Public Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start

            _connector = New Services.Connector(_acct)

            _thrdDownload = New Thread(AddressOf ThrdDownload)
            ' As a foreground thread it keeps the process alive until the download call returns.
            _thrdDownload.IsBackground = False

            _interOp.WorkerBeginWork()

            _downloadingQueue.Start()

            _thrdDownload.Start()

        End Sub


        ''' <summary>
        ''' Stops both stages. The sink reports the stop back to the service on its next part, and
        ''' the queue wakes its consumer so it leaves its wait.
        ''' </summary>
        Friend Sub StopByUser() Implements IOperationWorker.StopByUser
            _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "ISDS: Probíhá ukončení stahování uživatelem.")

            _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)

            _objSentMessagesPartialResult.CallStop()
            _downloadingQueue.CallStop()
        End Sub

        ''' <summary>
        ''' The service operation passes each downloaded page to PartDownloaded and the final state
        ''' to DownloadComplete on the sink. Failures are only logged, and the service connector is
        ''' closed whatever happens.
        ''' </summary>
        Private Sub ThrdDownload()

            Dim log As OperationLog


            Try
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "ISDS: Připojování k serveru ISDS.")

                Services.Operations.Info_GetListOfSentMessages(_connector, _objSentMessagesPartialResult, _fromDate, _toDate)

            Catch ex As Exception
                log = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedMessagesGetInfo")
                log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo stažení seznamu odeslaných zpráv z ISDS.", ex)
            Finally
                Try
                    ' uzavření konulace
                    _connector.Close()
                Catch ex As Exception

                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Callback sink between the service download and the DownloadingQueue; it keeps its own
        ''' stop flag, separate from the queue's.
        ''' </summary>
        Public Class ListOfSentMessagesPartialResult
            Implements Services.IListOfMessagesPartialResult

            Private _downloadingQueue As DownloadingQueue
            Private _isStopCommand As Boolean

            Friend Sub New(downloadingQueue As DownloadingQueue)
                _downloadingQueue = downloadingQueue
            End Sub

            Public Sub CallStop()
                _isStopCommand = True
            End Sub

            ''' <summary>
            ''' After a stop request it sets the ByRef isStopCommand for the service and drops the
            ''' part. A Nothing list is ignored. Otherwise the part's record array is enqueued with
            ''' the running total.
            ''' </summary>
            Public Sub PartDownloaded(dataBoxId As String, list As tListOfMessOutput, countSum As Integer, ByRef isStopCommand As Boolean) _
                                  Implements Services.IListOfMessagesPartialResult.PartDownloaded
                If _isStopCommand Then
                    isStopCommand = True
                    Exit Sub
                End If

                If list Is Nothing Then
                    Return
                End If

                _downloadingQueue.ISDSAddResult(list.dmRecords.dmRecord, countSum)
            End Sub

            ''' <summary>
            ''' Forwards the final state to the queue, which blocks here until the database stage
            ''' ends, and then drops the queue reference.
            ''' </summary>
            Public Sub DownloadComplete(dataBoxId As String, countSum As Integer, state As Integer, ex As Exception) _
                                    Implements Services.IListOfMessagesPartialResult.DownloadComplete
                _downloadingQueue.ISDSDownloadComplete(countSum, state, ex)
                _downloadingQueue = Nothing
            End Sub
        End Class

        ''' <summary>
        ''' A producer-consumer pair. The download thread enqueues record arrays through
        ''' ISDSAddResult, and ThrdToDB dequeues them and checks them against the database. _syncObj
        ''' guards the queue and the completion flag, _are wakes the consumer, and _waitForDBThrd
        ''' lets ISDSDownloadComplete wait for the consumer to end.
        ''' </summary>
        Friend Class DownloadingQueue

            Private _queue As Queue(Of tRecord())
            ''' <summary>
            ''' Created signaled, so the consumer's first WaitOne returns at once and it checks the
            ''' queue straight away.
            ''' </summary>
            Private _are As Threading.AutoResetEvent
            Private _thrdToDB As Thread
            Private _syncObj As New Object
            Private _closed As Boolean

            Private _interOp As InterOpObject
            Private _dbConnector As DatabaseConnector
            Private _dataBoxId As String

            Private _callStop As Boolean
            ''' <summary>
            ''' Set only once, in ThrdToDB's Finally block.
            ''' </summary>
            Private _waitForDBThrd As Threading.AutoResetEvent
            Private _isDownloadComplete As Boolean
            ''' <summary>
            ''' Starts at 1, the complete state. 2 shows the user-interrupt text, 3 shows the error
            ''' text and counts as failure. Any value above 1 makes the consumer stop.
            ''' </summary>
            Private _downloadingState As Integer = 1
            Private _isThrdToDBStopped As Boolean
            Private _dbEx As Exception

            Friend Sub New(interOp As InterOpObject, dataBoxId As String)
                _dataBoxId = dataBoxId
                _are = New Threading.AutoResetEvent(True)
                _waitForDBThrd = New AutoResetEvent(False)
                _queue = New Queue(Of tRecord())
                _thrdToDB = New Thread(AddressOf ThrdToDB)

                _interOp = interOp

                _dbConnector = New DatabaseConnector(_interOp.Core)
            End Sub

            ''' <summary>
            ''' Does nothing once Close has run, because the thread object has been released by
            ''' then.
            ''' </summary>
            Friend Sub Start()
                If _closed Then Exit Sub
                _thrdToDB.Start()
            End Sub

            ''' <summary>
            ''' The Set is what lets a consumer blocked in WaitOne see the flag and exit.
            ''' </summary>
            Friend Sub CallStop()
                _callStop = True
                _are.Set()
            End Sub

            ''' <summary>
            ''' Enqueues and signals under the lock only while not stopped and not closed, so
            ''' nothing is added after Close. The status text is sent outside the lock.
            ''' </summary>
            Friend Sub ISDSAddResult(records() As tRecord, countSum As Integer)

                SyncLock _syncObj
                    If Not _callStop AndAlso Not _closed Then
                        _queue.Enqueue(records)
                        _are.Set()
                    End If
                End SyncLock

                If Not _callStop Then _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text,
                                                                "ISDS: Staženo " & countSum & " záznamů.")

            End Sub

            ''' <summary>
            ''' Runs on the download thread. It records the state, wakes the consumer, and blocks
            ''' until the consumer has finished before closing and reporting. The run counts as
            ''' successful only with no stop, a state other than 3 and no database exception; the
            ''' reported exception is the download's if there is one, else the database's.
            ''' </summary>
            Friend Sub ISDSDownloadComplete(countSum As Integer, state As Integer, fEx As Exception)

                If state = 1 Then
                    _downloadingState = state
                    'kompletní

                    SyncLock _syncObj
                        ' Set before the wake, so the woken thread sees that nothing more comes.
                        _isDownloadComplete = True
                        If Not _callStop AndAlso Not _closed Then
                            _are.Set()
                        End If
                    End SyncLock

                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text,
                                           "ISDS: Bylo staženo celkem " & countSum & " záznamů.")

                    ' Signals again when nothing was downloaded, which wakes the consumer even if
                    ' a stop request skipped the Set above.
                    If countSum = 0 Then
                        _are.Set()
                    End If
                Else
                    ' In this branch the flag and state are set outside the lock, and the consumer
                    ' leaves on its next state check.
                    _isDownloadComplete = True
                    _downloadingState = state
                    'aborted, error
                    If state = 2 Then
                        _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text,
                                                  "ISDS: Stahování bylo přerušeno uživatelem.")
                    ElseIf state = 3 Then

                        _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text,
                                                  "ISDS: Nastala chyba při stahování.")
                        _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByException, Nothing)
                    End If
                    ' probudí vlákno ThrdToDB, aby skončilo
                    SyncLock _syncObj
                        If Not _closed Then _are.Set()
                    End SyncLock
                End If

                ' Without this wait, Close could dispose the events while the consumer still uses
                ' them, and _dbEx might not be final yet.
                _waitForDBThrd.WaitOne()


                Close()

                _interOp.WorkerFinishedWork(Not _callStop AndAlso state <> 3 AndAlso _dbEx Is Nothing, "", If(fEx, _dbEx))
            End Sub

            ''' <summary>
            ''' The _closed guard lets the method run only once, and ISDSAddResult checks the same
            ''' flag so nothing is enqueued afterwards.
            ''' </summary>
            Private Sub Close()
                If _closed Then Exit Sub

                _closed = True

                _queue.Clear()
                _queue = Nothing

                _are.Close()
                _are = Nothing

                _thrdToDB = Nothing

                _waitForDBThrd.Close()
                _waitForDBThrd = Nothing
            End Sub

            ''' <summary>
            ''' The outer loop waits for a signal. The inner loop then drains the queue one array at
            ''' a time while the state is 1. Example: arrays A and B are queued and the download is
            ''' complete. The first wake dequeues A (one remaining), then B (none remaining), and
            ''' the next pass finds nothing, ending the inner loop. The outer condition then holds,
            ''' since no arrays remain and the download is complete. Without completion, it waits
            ''' for the next signal.
            ''' </summary>
            Private Sub ThrdToDB()
                Dim recsCount As Integer
                Dim result() As tRecord
                Dim downloadingComplete As Boolean

                Try

                    Do

                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text,
                                                  "Databáze: Čeká se na data z ISDS.")
                        _are.WaitOne()

                        If (_callStop) Then Exit Do


                        Do

                            If (_callStop) Then Exit Do

                            result = Nothing

                            SyncLock _syncObj
                                recsCount = _queue.Count
                                If recsCount > 0 Then
                                    result = _queue.Dequeue
                                    ' recsCount now holds the number of arrays still queued, which
                                    ' the outer loop condition relies on.
                                    recsCount -= 1
                                End If
                                If _isDownloadComplete Then
                                    downloadingComplete = True
                                End If
                            End SyncLock

                            ' Any state other than 1 leaves the remaining queued arrays
                            ' unprocessed.
                            If _downloadingState = 1 Then
                                If (Not result Is Nothing) Then
                                    If (_callStop) Then Exit Do

                                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text,
                                                              "Databáze: Ověřování vůči záznamům v databázi.")

                                    ExecuteResult(result)
                                End If
                            Else
                                Exit Do
                            End If


                        Loop Until result Is Nothing

                        ' A stop or an abort leaves the outer loop at once instead of waiting for
                        ' another signal that may never come.
                        If _callStop Or _downloadingState > 1 Then Exit Do

                    Loop Until recsCount <= 0 And downloadingComplete


                    If _callStop Or _downloadingState > 1 Then
                        If _downloadingState < 3 Then

                            _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo2Text,
                                                      "Databáze: Ověřování bylo přerušeno uživatelem.")
                        Else
                            _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo2Text,
                                                      "Databáze: Ověřování bylo zastaveno z důvodu chyby.")
                        End If
                    Else
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text,
                                                  "Databáze: Ověřování bylo dokončeno.")
                    End If

                Catch ex As Exception
                    ' Kept so ISDSDownloadComplete can include it in the finish report.
                    _dbEx = ex
                    Dim log As OperationLog = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedMessagesGetInfo")
                    log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo ověřování odeslaných zpráv.", ex)
                Finally
                    Try
                        ' uzavření pripojení do databáze
                        If _dbConnector IsNot Nothing Then _dbConnector.Close()
                    Catch ex As Exception

                    End Try
                    ' Signaled in Finally so the wait in ISDSDownloadComplete ends even after an
                    ' exception.
                    _isThrdToDBStopped = True
                    _waitForDBThrd.Set()
                End Try

            End Sub

            ''' <summary>
            ''' Indexes the batch by dmID and sends all id-recipient pairs to the stored procedure
            ''' in one string. Each returned row is matched back to its record by column 0, and
            ''' columns 1 to 4 fill the message. Rows are read by position up to the batch size, so
            ''' the procedure must return at least that many rows.
            ''' </summary>
            Private Sub ExecuteResult(result() As tRecord)
                Dim resData As String
                Dim resDataConn As DataConnector.DataConnector.Results.StmtStoredProcedureResult
                Dim dicResult As Dictionary(Of String, tRecord)
                Dim rec As tRecord
                Dim ex As Exception = Nothing

                dicResult = New Dictionary(Of String, tRecord)(result.Length)
                For Each rec In result
                    ' Add throws if two records in one batch share a dmID.
                    dicResult.Add(rec.dmID, rec)
                Next
                resData = GetSerializedStringFromRecords(result)

                ' The connection opens on the first batch, is reused for later batches, and is
                ' closed in ThrdToDB's Finally block.
                If Not _dbConnector.IsConnected Then
                    _dbConnector.Connect(ex)
                End If

                resDataConn = _dbConnector.ExecuteSP("DataboxOutgoingDownloadedMessagesGetInfoSp",
                                             SqlParamValue.CreateParams(_dataBoxId, resData),
                                             False, 60, _interOp)
                Dim rows As List(Of Object())

                rows = resDataConn.Results(0).Data

                For cnt As Integer = 0 To result.Length - 1
                    rec = Nothing
                    ' A row whose first column matches no record in this batch is skipped.
                    If dicResult.TryGetValue(rows(cnt)(0), rec) Then
                        Dim message As New OutgoingDownloadedMessage(rec,
                                                                  rows(cnt)(1),
                                                                  IIf(IsDBNull(rows(cnt)(2)), Nothing, rows(cnt)(2)),
                                                                  IIf(IsDBNull(rows(cnt)(3)), Nothing, rows(cnt)(3)),
                                                                  rows(cnt)(4).ToString)

                        If _interOp.UsingUI Then
                            ' The first and last flags come from the row position within this
                            ' batch, so each batch marks its own first and last item.
                            _interOp.BaseUIObject.ResponseItemComplete(message, cnt = 0, cnt = result.Length - 1)
                        Else
                            CType(_interOp.Result, List(Of OutgoingDownloadedMessage)).Add(message)
                        End If
                    End If
                Next

                dicResult.Clear()
                dicResult = Nothing
            End Sub

            ''' <summary>
            ''' Writes "dmID,dbIDRecipient" per record, joined by ";", with no separator before the
            ''' first; two records give "id1,r1;id2,r2".
            ''' </summary>
            Private Shared Function GetSerializedStringFromRecords(records() As tRecord) As String
                Dim sb As New StringBuilder
                Dim isFirst As Boolean

                For Each rec As tRecord In records
                    If Not isFirst Then
                        isFirst = True

                    Else
                        sb.Append(";")
                    End If
                    sb.Append(rec.dmID).Append(",").Append(rec.dbIDRecipient)

                Next

                Return sb.ToString

            End Function
        End Class

    End Class

End Namespace
