' Collects delivery receipts for every message sent from one data box in an optional date range
' and stores them through database stored procedures. Start runs ThrdWork on its own thread.
' ThrdWork first waits for ThrdDownloadInfo, which downloads the sent-message list through
' ListOfSentMessagesPartialResult and checks it against the database in batches. It then runs a
' producer and consumer pair: ThrdDownloadDelivery fetches each receipt and queues it, and
' ThrdStoreDelivery drains the queue into the database. The threads share the stop flags, the
' queue under _storeSyncObj, and the _opState/_opMessage/_opException result, which ThrdWork
' reports only after every thread has signalled its event.
Imports WSDM_Info = Jallevex.DataBox2.Services.ISDSServices.WSDM_Info
Imports DC = DataConnector.DataConnector

Namespace Workers
  Partial Public Class DeliveryInfoOfAllSentMessages
    Implements IOperationWorker

    ''' <summary>
    ''' Shared by every thread; it carries the UI messages, the progress bar, the state changes and
    ''' the final result.
    ''' </summary>
    Private WithEvents _interOp As InterOpObject
    Private _acct As ConfigRunningValues.ConfigRunningAccount

    Private _thrdDownloadARE As Threading.ManualResetEvent ' fajront vlákna
    Private _thrdDownload As Threading.Thread
    Private _thrdWork As Threading.Thread

    ''' <summary>
    ''' The download thread produces items into _storeQueue and the store thread consumes them. Each
    ''' thread has a ManualResetEvent that ThrdWork waits on, and _thrdStoreDeliveryQueueARE wakes
    ''' the consumer.
    ''' </summary>
    Private _thrdDownloadDelivery As Threading.Thread
    Private _thrdDownloadDeliveryARE As Threading.ManualResetEvent
    Private _thrdStoreDelivery As Threading.Thread
    Private _thrdStoreDeliveryARE As Threading.ManualResetEvent
    Private _thrdStoreDeliveryQueueARE As Threading.AutoResetEvent
    Private _storeSyncObj As New Object
    Private _storeQueue As Queue(Of DeliveryInfoInfo)
    ''' <summary>
    ''' Set once by the producer, after its last enqueue, under _storeSyncObj, so the consumer can
    ''' tell that the queue will not grow again.
    ''' </summary>
    Private _storeIsDownloadComplete As Boolean

    ''' <summary>
    ''' _callStop means only a user stop and selects the user-stop messages. _callStopInternal is
    ''' also set on errors and is the flag the worker loops poll.
    ''' </summary>
    Private _callStop As Boolean
    Private _callStopInternal As Boolean
    Private _affectedRows As Integer
    Private _errStoreCnt As Integer

    Private _partResult As ListOfSentMessagesPartialResult
    Private _infoByIdSpCount As Integer


    Public Sub New(interOp As InterOpObject, dataBoxId As String, fromDate As DateTime?, toDate As DateTime?)
      _interOp = interOp
      _fromDate = fromDate
      _toDate = toDate
      Dim ex As Exception = Nothing
      Try
        ' Any lookup failure, including an empty result where indexing (0) throws, becomes the
        ' ArgumentException below, and the original exception is dropped.
        _acct = ConfigRunningValues.GetEnabledAcctByDataBoxIds(New String() {dataBoxId}).ToArray()(0)
      Catch ex2 As Exception
        ex = ex2
      End Try
      If ex IsNot Nothing Then
        Throw New ArgumentException($"DataBoxId {If(dataBoxId, "")} nebyl nalezen.")
      End If
      ' The worker is registered only if the InterOpObject has none yet.
      If (_interOp.Worker Is Nothing) Then _interOp.Worker = Me
    End Sub

    Private _fromDate As DateTime?
    Private _toDate As DateTime?
    Private _log As OperationLog

    ''' <summary>
    ''' Starts out as success. Any thread may set it to False, and ThrdWork reads it in its Finally
    ''' after all worker threads have signalled.
    ''' </summary>
    Private _opState As Boolean = True
    Private _opMessage As String = "OK"
    Private _opException As Exception = Nothing

    ''' <summary>
    ''' If WriteBegin fails, no thread is started and the log's exception is handed back through
    ''' fEx, so the caller must check it.
    ''' </summary>
    Public Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start
      Dim fInfo As String
      If (_fromDate.HasValue) Then fInfo = _fromDate.Value.ToString Else fInfo = "---"
      Dim tInfo As String
      If (_toDate.HasValue) Then tInfo = _toDate.Value.ToString Else tInfo = "---"
      _log = OperationLog.CreateLog(_interOp.Core, "DeliveryInfoAllSentMessages")
      If (_log.WriteBegin($"DataBoxId: {_acct.DataBoxId} Od: {fInfo} Do: {tInfo}")) Then
        _interOp.Log = _log
        _thrdWork = New Threading.Thread(AddressOf ThrdWork)
        ' A foreground thread keeps the process alive until the operation ends.
        _thrdWork.IsBackground = False
        _thrdWork.Name = "DeliveryInfoAllSentMessages_Work"

        _thrdWork.Start()
      Else
        fEx = _log.LogException
      End If
    End Sub

    Friend Sub StopByUser()
      _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "ISDS: Probíhá ukončení stahování uživatelem.")
      _callStop = True : _callStopInternal = True

      ' _partResult is Nothing if the stop comes before ThrdWork creates it. Otherwise the stop is
      ' passed to the list download through its next PartDownloaded callback.
      If _partResult IsNot Nothing Then _partResult.CallStop()
      _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)
    End Sub

    Private Sub IOperationWorker_StopByUser() Implements IOperationWorker.StopByUser
      StopByUser()
    End Sub


    ''' <summary>
    ''' Runs in two phases. First it blocks until ThrdDownloadInfo signals, then it runs the receipt
    ''' download and store threads, and waits for both, unless _nothingToDo was set.
    ''' </summary>
    Private Sub ThrdWork()
      Try
        Try
          _partResult = New ListOfSentMessagesPartialResult(_interOp)

          _thrdDownloadARE = New Threading.ManualResetEvent(False)
          _thrdDownload = New Threading.Thread(AddressOf ThrdDownloadInfo)
          _thrdDownload.Name = "DeliveryInfoAllSentMessages_ISDSDownloadInfo_VerifyDB"
          _thrdDownload.IsBackground = False

          _interOp.WorkerBeginWork()
          _thrdDownload.Start() 'Stahování a ověřování
          _thrdDownloadARE.WaitOne()
          ' The event is closed and set to Nothing once the wait returns. Threads that set it
          ' afterwards guard against this.
          If _thrdDownloadARE IsNot Nothing Then _thrdDownloadARE.Close() : _thrdDownloadARE = Nothing

          If _nothingToDo Then

          Else
            ' Each receipt adds two progress steps: one when it is downloaded and one when it is
            ' stored. For example, 3 receipts give a maximum of 6. A failed download adds both
            ' steps at once, so the bar still fills.
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, _dlvrToDownload.Count * 2)

            ' The queue and its wake-up event must exist before either thread starts, because the
            ' producer enqueues into them straight away.
            _storeQueue = New Queue(Of DeliveryInfoInfo)
            _thrdStoreDeliveryQueueARE = New Threading.AutoResetEvent(False)
            _thrdStoreDelivery = New Threading.Thread(AddressOf ThrdStoreDelivery)
            _thrdStoreDelivery.Name = "DeliveryInfoAllSentMessages_StoreToDB"
            _thrdStoreDelivery.IsBackground = False
            _thrdStoreDeliveryARE = New Threading.ManualResetEvent(False)

            _thrdDownloadDelivery = New Threading.Thread(AddressOf ThrdDownloadDelivery)
            _thrdDownloadDelivery.Name = "DeliveryInfoAllSentMessages_ISDSDownloadDelivery"
            _thrdDownloadDelivery.IsBackground = False
            _thrdDownloadDeliveryARE = New Threading.ManualResetEvent(False)

            _thrdStoreDelivery.Start()
            _thrdDownloadDelivery.Start()
            _thrdDownloadDeliveryARE.WaitOne()
            If _thrdDownloadDeliveryARE IsNot Nothing Then _thrdDownloadDeliveryARE.Close() : _thrdDownloadDeliveryARE = Nothing

            ' The store thread is awaited second, because it finishes only after the producer has
            ' called ThrdStoreResultComplete or a stop flag is set.
            _thrdStoreDeliveryARE.WaitOne()
            If _thrdStoreDeliveryARE IsNot Nothing Then _thrdStoreDeliveryARE.Close() : _thrdStoreDeliveryARE = Nothing
          End If

          _log.RowsAffected = _affectedRows

          If _callStop Then
            _opMessage = "Operace přerušena uživatelem"
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, LoggerMsgIdEnum.OperationCanceledByUser, _opMessage, Nothing)
          End If

        Catch ex As Exception
          _opMessage = "Selhalo zpracování doručenek odchozích zpráv."
          _opException = ex
          _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
        End Try
      Finally
        _log.WriteEnd(_opMessage)
        ' Success is reported only when no thread set _opState to False and the user did not stop
        ' the operation.
        _interOp.WorkerFinishedWork(_opState AndAlso (_callStop = False), _opMessage, _opException)
      End Try
    End Sub

    ''' <summary>
    ''' Used by ThrdDownloadExecuteResult during verification. It is closed in ThrdDownloadInfo's
    ''' Finally block.
    ''' </summary>
    Private _dbConnectorVerify As DatabaseConnector
    Private _nothingToDo As Boolean


    ''' <summary>
    ''' Downloads the full sent-message list, then sends the records to DataboxDeliveryInfoByIdsSp
    ''' in batches of 250. The records that the procedure returns become _dlvrToDownload. Every exit
    ''' path sets _nothingToDo or _dlvrToDownload and then signals _thrdDownloadARE.
    ''' </summary>
    Private Sub ThrdDownloadInfo()
      Dim conn As Services.Connector = Nothing

      Dim result As List(Of WSDM_Info.tRecord) = Nothing
      Dim ex As Exception = Nothing
      Dim actualCount As Integer
      Dim collection As List(Of VerifiedItemInfo) = Nothing
      Dim cntSum As Integer
      Dim verified As List(Of VerifiedItemInfo)
      Dim closeEx As Exception

      Try
        If Not _callStopInternal Then
          conn = New Services.Connector(_acct)
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, $"Stahování seznamu odeslaných zpráv ze schránky {_acct.Owner}")

          ' _partResult is the callback receiver: PartDownloaded appends each page of records and
          ' DownloadComplete stores the final exception.
          Services.Operations.Info_GetListOfSentMessages(conn, _partResult, _fromDate, _toDate)

          Try
            If conn IsNot Nothing Then conn.Close()
          Catch ex2 As Exception
            closeEx = ex2
          Finally
            conn = Nothing
          End Try

          ' A user stop during the list download skips verification entirely.
          If _callStop Then
            _nothingToDo = True
            _thrdDownloadARE.Set()
            Return
          End If

          ex = _partResult.Ex

          result = _partResult.Result
          If ex Is Nothing Then
            ' An empty list ends the run as a success with this message, because _opState stays
            ' True.
            If result.Count = 0 Then
              _opMessage = $"Nebyla nalezen žádný záznam v seznamu odeslaných zpráv ve schránce {_acct.Owner}"
              _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
              _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, Nothing)
              _nothingToDo = True
              _thrdDownloadARE.Set()
              Return
            Else
              Dim msg = $"Bylo staženo {result.Count} záznamů seznamu odeslaných zpráv ze schránky {_acct.Owner}"
              _log.OperationEventWrite(LoggerMsgTypeEnum.Info, msg, Nothing)
              _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, msg)
            End If
          Else
            _opException = ex
            _opState = False
            _opMessage = "Stažení seznamu odeslaných zpráv skončilo chybou ISDS."
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, ex)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
          End If
        End If

        ' At this point ex can only come from the list download.
        If _callStopInternal Or ex IsNot Nothing Then
          _nothingToDo = True
          _thrdDownloadARE.Set()
          Return
        End If

        _log.OperationEventWrite(LoggerMsgTypeEnum.Info, $"Bude ověřeno {result.Count} záznamů odeslaných zpráv oproti databázi.", Nothing)
        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Přihlašování k databázi.")
        _dbConnectorVerify = New DatabaseConnector(_interOp.Core)
        _dbConnectorVerify.Connect(ex)
        If ex IsNot Nothing Then
          _opException = ex
          _opMessage = "Selhalo připojení k databázi"
          _opState = False
          _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
          _nothingToDo = True
          _thrdDownloadARE.Set()
          Return
        End If

        verified = New List(Of VerifiedItemInfo)
        For Each rec As WSDM_Info.tRecord In result
          ' ex is set by the previous batch's ThrdDownloadExecuteResult, so a failed batch stops
          ' the loop at the next record.
          If _callStopInternal Or ex IsNot Nothing Then
            If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
            _nothingToDo = True
            _thrdDownloadARE.Set()
            Return
          End If

          ' A new list is started for each batch, so a batch already handed to the procedure is
          ' never changed.
          If actualCount = 0 Then collection = New List(Of VerifiedItemInfo)
          collection.Add(New VerifiedItemInfo With {
            .DataBoxId = _acct.DataBoxId,
            .dmID = rec.dmID,
            .dmMessageStatus = rec.dmMessageStatus
          })
          actualCount += 1
          ' For example, 600 records run as batches of 250 and 250 inside the loop (cntSum 250,
          ' 500), and the remaining 100 run after the loop (cntSum 600).
          If actualCount = 250 Then
            cntSum += actualCount
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, $"Ověřování seznamu odeslaných zpráv v databázi ({cntSum}/{result.Count})")
            ThrdDownloadExecuteResult(_acct.DataBoxId, collection, verified, ex)
            actualCount = 0
          End If
        Next

        If _callStopInternal Or ex IsNot Nothing Then
          If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
          _nothingToDo = True
          _thrdDownloadARE.Set()
          Return
        End If

        ' Sends the last partial batch, if any records are left over.
        If actualCount <> 0 Then
          cntSum += actualCount
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, $"Ověřování seznamu odeslaných zpráv v databázi ({cntSum}/{result.Count})")
          ThrdDownloadExecuteResult(_acct.DataBoxId, collection, verified, ex)
        End If

        If _callStopInternal Or ex IsNot Nothing Then
          If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
          _nothingToDo = True
          _thrdDownloadARE.Set()
          Return
        End If

        ' Empty when the procedure matched no ID in any batch, so there is nothing to download.
        If verified.Count = 0 Then
          _opMessage = "Není zapotřebí stahovat doručenky. Doručenky za zadané období jsou aktuální."
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
          _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, Nothing)
          _nothingToDo = True
        Else
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, $"Bude staženo {_infoByIdSpCount} doručenek.")
          _log.OperationEventWrite(LoggerMsgTypeEnum.Info, $"Bude staženo {verified.Count} doručenek.", Nothing)
          _dlvrToDownload = verified
        End If
      Catch fex As Exception
        _opException = fex
        _opMessage = "Selhalo stahování doručenek odchozích zpráv."
        _opState = False
        _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, fex)
        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
        _nothingToDo = True
      Finally
        If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
        ' An early return has already set the event, and ThrdWork may have closed it since.
        If _thrdDownloadARE IsNot Nothing Then
          Try
            _thrdDownloadARE.Set()
          Catch exx As Exception
          End Try
        End If
      End Try
    End Sub

    ''' <summary>
    ''' One record from the sent-message list. InDbTable is filled from the second column that
    ''' DataboxDeliveryInfoByIdsSp returns for that ID.
    ''' </summary>
    Friend Class VerifiedItemInfo
      Public Property InDbTable As String
      Public Property dmID As String
      Public Property dmMessageStatus As String
      Public Property DataBoxId As String
    End Class

    ''' <summary>
    ''' Sends one batch to DataboxDeliveryInfoByIdsSp and appends every returned row whose dmID
    ''' belongs to the batch to result. Rows with unknown IDs are ignored. Failure is reported
    ''' through fex, not thrown.
    ''' </summary>
    Private Sub ThrdDownloadExecuteResult(databoxId As String, records As List(Of VerifiedItemInfo), result As List(Of VerifiedItemInfo), ByRef fex As Exception)
      fex = Nothing

      Dim recordDictionary As New Dictionary(Of String, VerifiedItemInfo)(records.Count)
      For Each oneRecord In records
        ' Dictionary.Add throws if a dmID appears twice in one batch. The exception escapes to
        ' ThrdDownloadInfo's Catch block and ends the run as a failure.
        recordDictionary.Add(oneRecord.dmID, oneRecord)
      Next

      Dim serializedString As String = GetSerializedStringFromRecords(records)

      Dim spResult = _dbConnectorVerify.ExecuteSP("DataboxDeliveryInfoByIdsSp", DC.SqlParamValue.CreateParams(databoxId, serializedString), False, 60, _interOp)

      ' A result with events but the OK state is only logged and processing goes on; any other
      ' state ends the batch with its exception.
      If spResult.State <> DC.SqlStmtStateEnum.OK OrElse spResult.Events.Count > 0 Then
        _log.OperationEventWrite($"SP:DataboxDeliveryInfoByIdsSp {databoxId}, {serializedString}", spResult)
        If spResult.State <> DC.SqlStmtStateEnum.OK Then
          fex = spResult.Exception
          Return
        End If
      End If

      Dim row As VerifiedItemInfo
      ' Reads only the first result set: column 0 is the message ID and column 1 is the value
      ' stored as InDbTable.
      For Each dbRow In spResult.Results.Item(0).Data
        If recordDictionary.ContainsKey(dbRow(0)) Then
          row = recordDictionary.Item(dbRow(0))
          ' This field is never reset, so it counts matches across all batches of the run.
          _infoByIdSpCount += 1

          row.InDbTable = dbRow(1)

          result.Add(row)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Joins the records with ";" and writes each record as its dmID immediately followed by its
    ''' status number, with no separator between them. For example, ("123", status "10") and ("456",
    ''' status "5") give "1230;4565".
    ''' </summary>
    Friend Shared Function GetSerializedStringFromRecords(records As List(Of VerifiedItemInfo)) As String
      Dim sb As New System.Text.StringBuilder
      Dim first As Boolean
      Dim msgStatus As Integer

      For Each recordInfo As VerifiedItemInfo In records
        ' first starts False, so only the first record is written without a leading separator.
        If Not first Then first = True Else sb.Append(";")
        ' The status string is converted to Integer implicitly, so a status that is not numeric
        ' throws.
        msgStatus = recordInfo.dmMessageStatus
        If msgStatus = 10 Then msgStatus = 0
        sb.Append(recordInfo.dmID).Append(msgStatus.ToString)
      Next
      Return sb.ToString
    End Function

    ''' <summary>
    ''' The producer. It uses one ISDS connection for all receipts and queues each receipt it
    ''' downloads for ThrdStoreDelivery. However it ends, it marks the queue complete and signals
    ''' _thrdDownloadDeliveryARE.
    ''' </summary>
    Private Sub ThrdDownloadDelivery()
      Dim conn As Services.Connector = Nothing

      Dim all As Integer = _dlvrToDownload.Count
      Dim i As Integer = 0

      Dim deliveryInfo As Services.DeliveryInfo
      Dim ex As Exception = Nothing

      Try
        conn = New Services.Connector(_acct)

        For Each row In _dlvrToDownload

          ' Only the user stop is checked here. ThrdStoreDelivery setting _callStopInternal does
          ' not end this loop.
          If _callStop Then
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování doručenek bylo přerušeno uživatelem.")
            Exit For
          End If
          i += 1

          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, $"Stahování doručenky ({i}/{all})")
          deliveryInfo = Services.Operations.Info_GetDeliveryInfo(conn, row.dmID, True, ex)

          If ex IsNot Nothing Then
            _log.OperationEventWrite(LoggerMsgTypeEnum.Error, $"Doručenka {row.dmID}", ex)
            ' Adds two steps because a failed receipt never reaches the store thread, which adds
            ' the second step for the others.
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
          Else
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
            ThrdStoreAddToQueue(New DeliveryInfoInfo With {
              .DataBoxId = row.DataBoxId,
              .InDbTable = row.InDbTable,
              .MsgId = row.dmID,
              .DeliveryInfo = deliveryInfo
            })
          End If
        Next

        ' Called after the last enqueue, so the consumer stops only once it has drained everything
        ' queued.
        ThrdStoreResultComplete()
        If Not _callStop Then _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, $"Bylo staženo {i} doručenek.")
        _log.OperationEventWrite(LoggerMsgTypeEnum.Info, $"Bylo staženo {i} doručenek.", Nothing)

        If conn IsNot Nothing Then conn.Close()
      Catch fex As Exception
        If conn IsNot Nothing Then
          Try
            conn.Close()
          Catch exx As Exception
          End Try
        End If
        _opMessage = "Selhalo stahování doručenek odchozích zpráv."
        _opException = fex
        _opState = False
        ' Tells the store thread to stop without reporting a user stop; completion wakes it if it
        ' waits on its queue.
        _callStopInternal = True
        ThrdStoreResultComplete()
        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Selhalo stahování doručenek odchozích zpráv.")
        _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo stahování doručenek odchozích zpráv.", fex)
      Finally
        ' Always signalled, so ThrdWork's wait cannot hang even when the download fails.
        _thrdDownloadDeliveryARE.Set()
      End Try
    End Sub

    ''' <summary>
    ''' Each enqueue signals the consumer. Enqueueing and signalling under the lock keeps them
    ''' ordered with the consumer's check of the queue and the complete flag.
    ''' </summary>
    Private Sub ThrdStoreAddToQueue(item As DeliveryInfoInfo)
      SyncLock _storeSyncObj
        _storeQueue.Enqueue(item)
        _thrdStoreDeliveryQueueARE.Set()
      End SyncLock
    End Sub

    Private Sub ThrdStoreResultComplete()
      SyncLock _storeSyncObj
        _storeIsDownloadComplete = True
        _thrdStoreDeliveryQueueARE.Set()
      End SyncLock
    End Sub

    ''' <summary>
    ''' The consumer. It uses its own database connection, waits on the queue event, drains the
    ''' queue each time it wakes, and stops when the queue is empty and completion has been seen, or
    ''' when _callStopInternal is set.
    ''' </summary>
    Private Sub ThrdStoreDelivery()
      Dim cnt As Integer
      Dim item As DeliveryInfoInfo
      Dim isComplete As Boolean
      Dim i As Integer = 0
      Dim ex As Exception = Nothing

      Try
        Dim dbc As New DatabaseConnector(_interOp.Core)
        dbc.Connect(ex)
        If ex IsNot Nothing Then
          _opMessage = "Selhalo připojení k databázi."
          _opException = ex
          _opState = False
          ' Stops the consumer loop only. The producer checks _callStop alone, so it may keep
          ' downloading receipts that are never stored.
          _callStopInternal = True
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo přerušeno z důvodu selhání připojení k databázi.")
          _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo připojení k databázi.", ex)
          _thrdStoreDeliveryARE.Set()
          Return
        End If

        Do
          ' An AutoResetEvent turns several Set calls made before this wait into one wake-up, so
          ' the inner loop must drain the whole queue rather than take one item.
          _thrdStoreDeliveryQueueARE.WaitOne()
          If _callStopInternal Then Exit Do

          Do
            If _callStopInternal Then Exit Do
            item = Nothing

            SyncLock _storeSyncObj
              cnt = _storeQueue.Count
              If cnt > 0 Then
                item = _storeQueue.Dequeue
                cnt -= 1
              End If
              ' The complete flag is read under the same lock as the queue count. If it is True
              ' while the queue is empty, no further item can arrive.
              If _storeIsDownloadComplete Then
                isComplete = True
              End If
            End SyncLock

            If item IsNot Nothing Then
              If _callStopInternal Then Exit Do
              i += 1
              _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenky ke zprávě " & item.MsgId & $" ({i}).")
              ex = Nothing
              StoreDeliveryInfoToDB(item, dbc, ex)
              _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
              If ex IsNot Nothing Then
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Nastala chyba při ukládání doručenky ke zprávě " & item.MsgId & $" ({i}).")
              Else
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Doručenka ke zprávě " & item.MsgId & $" byla uložena ({i}).")
              End If
            End If
          Loop While item IsNot Nothing 'Poslední interace

          If _callStopInternal Then Exit Do
        Loop While cnt > 0 Or Not isComplete

        If dbc IsNot Nothing Then
          Try
            dbc.Close()
          Catch exx As Exception
          End Try
        End If

        ' A user stop takes precedence over an internal error when choosing the final message.
        If _callStop Then
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo ukončeno uživatelem.")
        Else
          If _callStopInternal Then
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo přerušeno z důvodu chyby.")
          Else
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo úspěšně dokončeno (" & _affectedRows & " doručenek).")
          End If
        End If

        _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo uloženo " & _affectedRows & " doručenek.", Nothing)
        If _errStoreCnt > 0 Then
          ' The failure count replaces the final message but does not set _opState to False.
          _opMessage = _errStoreCnt & " doručenek nebylo uloženo z důvodu chyby."
          If Not _callStop Then _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, _opMessage)
          _log.OperationEventWrite(LoggerMsgTypeEnum.Warning, _opMessage, Nothing)
        End If

      Catch fex As Exception
        _opMessage = "Selhalo ukládání doručenek odchozích zpráv."
        _opException = fex
        _opState = False
        _callStopInternal = True
        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Selhalo ukládání doručenek odchozích zpráv.")
        _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo ukládání doručenek odchozích zpráv.", fex)
      Finally
        ' ThrdWork may already have closed the event and set it to Nothing after an earlier Set,
        ' for example on the connect-failure return, so this is guarded.
        If _thrdStoreDeliveryARE IsNot Nothing Then
          Try
            _thrdStoreDeliveryARE.Set()
          Catch exx As Exception
          End Try
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Stores one receipt through DataboxDeliveryInfoStoreSp. Success increments _affectedRows and
    ''' failure increments _errStoreCnt. Only the store thread calls it, so the counters are updated
    ''' by one thread.
    ''' </summary>
    Private Sub StoreDeliveryInfoToDB(result As DeliveryInfoInfo, dbConnector As DatabaseConnector, ByRef fEx As Exception)
      fEx = Nothing

      Dim events As String = Fncs.GetSerializedEvents(result.DeliveryInfo.Events)

      ' These are positional parameters, so their order must match the procedure's parameter
      ' order.
      Dim params() As Object =
      {
        result.DataBoxId,
        result.MsgId,
        result.InDbTable,
        result.DeliveryInfo.AcceptanceTime,
        result.DeliveryInfo.DeliveryTime,
        result.DeliveryInfo.HashAlgorithm,
        result.DeliveryInfo.HashValue,
        result.DeliveryInfo.QTimestamp,
        result.DeliveryInfo.MessageStatus,
        result.DeliveryInfo.Signature,
        events
      }

      Dim spResult = dbConnector.ExecuteSP("DataboxDeliveryInfoStoreSp", DC.SqlParamValue.CreateParams(params), True, 60, _interOp)

      ' A result in the OK state that carries events is logged and still counted as stored.
      If spResult.State <> DC.SqlStmtStateEnum.OK OrElse spResult.Events.Count > 0 Then
        _log.OperationEventWrite("SP:DataboxDeliveryInfoStoreSp", spResult)
        If spResult.State <> DC.SqlStmtStateEnum.OK Then
          fEx = spResult.Exception
          _errStoreCnt += 1
          Return
        End If
      End If

      _affectedRows += 1
    End Sub

    ''' <summary>
    ''' Assigned only when verification matched at least one record. ThrdWork reads it only when
    ''' _nothingToDo is False.
    ''' </summary>
    Private _dlvrToDownload As List(Of VerifiedItemInfo)

    Friend Class DeliveryInfoInfo
      Public Property DataBoxId As String
      Public Property DeliveryInfo As Services.DeliveryInfo
      Public Property MsgId As String
      Public Property InDbTable As String
    End Class

    ''' <summary>
    ''' Callback receiver for Info_GetListOfSentMessages. It accumulates the pages of records, turns
    ''' CallStop into a stop request on the next page, and keeps the final state and exception for
    ''' ThrdDownloadInfo.
    ''' </summary>
    Public Class ListOfSentMessagesPartialResult
      Implements Services.IListOfMessagesPartialResult

      Private _stopCalled As Boolean

      Friend Sub New(interOp As InterOpObject)
        _interOp = interOp
      End Sub

      Private _lst As New List(Of WSDM_Info.tRecord)
      Public ReadOnly Property Result As List(Of WSDM_Info.tRecord)
        Get
          Return _lst
        End Get
      End Property
      Private _state As Integer
      Public ReadOnly Property State As Integer
        Get
          Return _state
        End Get
      End Property
      Private _ex As Exception
      Public ReadOnly Property Ex As Exception
        Get
          Return _ex
        End Get
      End Property

      Private _countSum As Integer
      Public ReadOnly Property CountSum As Integer
        Get
          Return _countSum
        End Get
      End Property

      Private _interOp As InterOpObject

      Public Sub CallStop()
        _stopCalled = True
      End Sub

      ''' <summary>
      ''' Once CallStop has been called, the page is dropped and isStopCommand asks the caller to
      ''' stop. A page with no list is skipped, but progress is still shown.
      ''' </summary>
      Private Sub ListOfMessagesPartialResult_PartDownloaded(dataBoxId As String, list As WSDM_Info.tListOfMessOutput, countSum As Integer, ByRef isStopCommand As Boolean) Implements Services.IListOfMessagesPartialResult.PartDownloaded
        If _stopCalled Then
          isStopCommand = True
        Else
          If list IsNot Nothing Then _lst.AddRange(list.dmRecords.dmRecord)
          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Staženo " & countSum & " záznamů seznamu odeslaných zpráv ze schránky.")
        End If
      End Sub

      ''' <summary>
      ''' Keeps the final state, exception and total for the caller, then releases the InterOpObject
      ''' reference.
      ''' </summary>
      Private Sub ListOfMessagesPartialResult_DownloadComplete(dataBoxId As String, countSum As Integer, state As Integer, ex As Exception) Implements Services.IListOfMessagesPartialResult.DownloadComplete
        _state = state
        _ex = ex
        _countSum = countSum
        _interOp = Nothing
      End Sub

    End Class

  End Class
End Namespace
