' Downloads the incoming messages of one ISDS data box and stores them in the database, running
' the work as a chain of foreground threads that ThrdWork starts and then waits for in turn.
' ThrdDownloadInfo fetches the message headers, checks them against the database in batches, and
' fills _dlvrToDownload and _unknownSenders; the second groups the selected messages whose sender
' has no client record. When such senders exist, ThrdSendersDownload looks each one up in ISDS and
' feeds RecipientsQueue, whose own thread matches or creates clients and writes the client ids
' back into the shared VerifiedItemInfo objects. Only after that do ThrdDownloadIncomingMessage
' and ThrdStoreDelivery run as producer and consumer over _storeQueue, and
' StoreIncomingMessageToDB writes each message with its files in one batch. Stop requests and
' failures travel through shared flags and the _op* fields, which ThrdWork reports once every
' thread has finished.
Option Strict On

Imports System.Text
Imports Jallevex.DataBox2.Services
Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations
Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Info

Namespace Workers
Partial Public Class IncomingDownloadMessages
    Implements IOperationWorker
    ''' <summary>
    ''' Link to the host. It supplies Core, holds the operation log, shows progress and label
    ''' messages, and receives the final result through WorkerFinishedWork.
    ''' </summary>
    Private WithEvents _interOp As InterOpObject
    ''' <summary>
    ''' The account the constructor found for the data box id. Every thread uses its connection
    ''' settings, DataBoxId and Owner.
    ''' </summary>
    Private _acct As ConfigRunningValues.ConfigRunningAccount
#Region "Operation"
    ''' <summary>
    ''' ThrdDownloadInfo sets this event when header download and verification end, whether they
    ''' succeed, find nothing or fail. ThrdWork blocks on it and then closes it.
    ''' </summary>
    Private _thrdDownloadARE As Threading.ManualResetEvent
    Private _thrdDownload As Threading.Thread

    Private _thrdWork As Threading.Thread

    ''' <summary>
    ''' Each worker thread has a ManualResetEvent that it sets when it ends. ThrdWork waits on these
    ''' events in a fixed order: info first, then senders and the recipient queue, then download and
    ''' store.
    ''' </summary>
    Private _thrdDownloadDelivery As Threading.Thread
    Private _thrdDownloadDeliveryARE As Threading.ManualResetEvent
    Private _thrdStoreDelivery As Threading.Thread
    Private _thrdStoreDeliveryARE As Threading.ManualResetEvent
    ''' <summary>
    ''' Auto-reset wake-up for the store thread. Every enqueue and the completion call set it, and
    ''' several sets made before a wait collapse into one wake-up, which is why the store loop
    ''' drains the whole queue after each wake.
    ''' </summary>
    Private _thrdStoreDeliveryQueueARE As Threading.AutoResetEvent
    Private _thrdSenders As Threading.Thread
    Private _thrdSendersARE As Threading.ManualResetEvent
    ''' <summary>
    ''' Guards _storeQueue and _storeIsDownloadComplete together, so the store thread reads the
    ''' completion flag and the queue count as one consistent snapshot.
    ''' </summary>
    Private _storeSyncObj As New Object
    ''' <summary>
    ''' Messages that have been downloaded and are waiting to be stored. ThrdDownloadIncomingMessage
    ''' fills it and ThrdStoreDelivery empties it.
    ''' </summary>
    Private _storeQueue As Queue(Of VerifiedItemInfo)
    Private _storeIsDownloadComplete As Boolean
    ''' <summary>
    ''' Only StopByUser raises _callStop, and the sender and message download loops check it.
    ''' _callStopInternal is raised by StopByUser and by sender or store failures, and it stops
    ''' verification and storing.
    ''' </summary>
    Private _callStop As Boolean
    Private _callStopInternal As Boolean
    ''' <summary>
    ''' Count the messages whose store batch succeeded or failed. Only StoreIncomingMessageToDB
    ''' changes them, and within this class that method runs on the store thread alone.
    ''' </summary>
    Private _affectedRows As Integer
    Private _errStoreCnt As Integer
    ''' <summary>
    ''' Senders without a client record, keyed by dbIDSender. Each entry holds every selected
    ''' message from that sender.
    ''' </summary>
    Private _unknownSenders As Dictionary(Of String, RecipientInfo)
    Private _infoByIdSpCount As Integer
    Private _fromDate As Date?
    Private _toDate As Date?
    Private _organizationUnitNumber As String
    Private _messageStatus As String
    Private _onlyNotDownloaded As Boolean
    ''' <summary>
    ''' Created only when there are unknown senders; StopByUser checks it for Nothing before
    ''' stopping it.
    ''' </summary>
    Private _recipientsQueue As RecipientsQueue
    Private _recipientsQueueARE As Threading.ManualResetEvent
    Private _partialResult As ListOfReceivedMessagesPartialResult
    Private _log As OperationLog
    ''' <summary>
    ''' The outcome of the whole operation. Any thread may overwrite these fields on failure, the
    ''' last write wins, and ThrdWork passes them to WorkerFinishedWork.
    ''' </summary>
    Private _opState As Boolean = True
    Private _opMessage As String = "OK"
    Private _opException As Exception = Nothing
    ''' <summary>
    ''' Set when a phase finds nothing to do or fails before the download phase, so ThrdWork skips
    ''' the sender, download and store phases.
    ''' </summary>
    Private _nothingToDo As Boolean
    ''' <summary>
    ''' Messages chosen for download, keyed by dmID. The same VerifiedItemInfo instances are also
    ''' held in RecipientInfo lists, so client ids written there reach the store step.
    ''' </summary>
    Private _dlvrToDownload As Dictionary(Of String, VerifiedItemInfo)
    ''' <summary>
    ''' Database connection used only for the header verification batches; ThrdDownloadInfo opens
    ''' and closes it.
    ''' </summary>
    Private _dbConnectorVerify As DatabaseConnector
    ''' <summary>
    ''' The account lookup takes element 0 of the enabled accounts for the id. An empty result, or
    ''' any failure inside the lookup, becomes an ArgumentException whose message carries the id.
    ''' The worker registers itself with interOp only if no worker is set yet.
    ''' </summary>
    Sub New(interOp As InterOpObject, dataBoxId As String, fromDate As Date?, toDate As Date?, organizationUnitNumber As String, messageStatus As String, onlyNotDownloaded As Boolean)
        _interOp = interOp
        _fromDate = fromDate
        _toDate = toDate
        _organizationUnitNumber = organizationUnitNumber
        _messageStatus = messageStatus
        _onlyNotDownloaded = onlyNotDownloaded
        _partialResult = New ListOfReceivedMessagesPartialResult
        _unknownSenders = New Dictionary(Of String, RecipientInfo)
        Dim fEx As Exception = Nothing
        Try
            _acct = ConfigRunningValues.GetEnabledAcctByDataBoxIds(dataBoxId).ToArray()(0)
        Catch ex As Exception
            fEx = ex
        End Try
        If fEx IsNot Nothing Then Throw New ArgumentException("DataBoxId " & If(dataBoxId, "") & " nebyl nalezen.")
        If _interOp.Worker Is Nothing Then _interOp.Worker = Me
    End Sub
    ''' <summary>
    ''' Writes the begin record with the filter values, using "---" for each filter left empty, and
    ''' then starts ThrdWork. If the begin record cannot be written, the log's exception goes back
    ''' through fEx and no thread starts, so the caller must check fEx.
    ''' </summary>
    Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start
        Dim fromDateStr As String = If(_fromDate.HasValue, _fromDate.Value.ToString, "---")
        Dim toDateStr As String = If(_toDate.HasValue, _toDate.Value.ToString, "---")
        Dim orgUnitStr As String = If(_organizationUnitNumber Is Nothing, "---", _organizationUnitNumber)
        Dim msgStatusStr As String = If(_messageStatus Is Nothing, "---", _messageStatus)
        _log = OperationLog.CreateLog(_interOp.Core, "IncomingMessages")
        If Not _log.WriteBegin("DataBoxId: " & _acct.DataBoxId & " Od: " & fromDateStr & " Do: " & toDateStr & " OrgNumber: " & orgUnitStr &
                               " MsgStatus: " & msgStatusStr & " OnlyNotDownloaded: " & _onlyNotDownloaded.ToString) Then
            fEx = _log.LogException
            Return
        End If
        _interOp.Log = _log
        _thrdWork = New Threading.Thread(AddressOf ThrdWork)
        ' A foreground thread keeps the process alive until the operation has written its end
        ' record and reported its result.
        _thrdWork.IsBackground = False
        _thrdWork.Name = "IncomingMessages_Work"
        _thrdWork.Start()
    End Sub
    ''' <summary>
    ''' Raises both stop flags and tells the recipient queue to stop. The threads notice the flags
    ''' at their next check, so stopping is not immediate, and each thread still sets its finish
    ''' event.
    ''' </summary>
    Friend Sub StopByUser()
        _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "ISDS: Probíhá ukončení stahování uživatelem.")
        _callStop = True
        _callStopInternal = True
        If _recipientsQueue IsNot Nothing Then _recipientsQueue.CallStop()
        _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)
    End Sub
    Private Sub IOperationWorker_StopByUser() Implements IOperationWorker.StopByUser
        StopByUser()
    End Sub
    ''' <summary>
    ''' Runs the phases in strict order. Verification must finish before senders start, because
    ''' ThrdDownloadExecuteResult fills _unknownSenders. Sender matching must finish before storing,
    ''' because it writes IdKlient, IdKlientAdr and KlientFoundType into the items that
    ''' StoreIncomingMessageToDB reads.
    ''' </summary>
    Private Sub ThrdWork()
        Try
            _thrdDownloadARE = New Threading.ManualResetEvent(False)
            _thrdDownload = New Threading.Thread(AddressOf ThrdDownloadInfo)
            _thrdDownload.Name = "IncomingMessages_ISDSDownloadInfo_VerifyDB"
            _thrdDownload.IsBackground = False
            _interOp.WorkerBeginWork()
            _thrdDownload.Start()
            ' Blocks until ThrdDownloadInfo sets the event. The field is then closed and cleared,
            ' and the Finally of ThrdDownloadInfo checks it for Nothing before setting it again.
            _thrdDownloadARE.WaitOne()
            If _thrdDownloadARE IsNot Nothing Then
                _thrdDownloadARE.Close()
                _thrdDownloadARE = Nothing
            End If
            If Not _nothingToDo Then
                If _unknownSenders.Count > 0 Then
                    ' Each sender gets one progress unit from its ISDS lookup and one from
                    ' matching in RecipientsQueue. Each message gets one when downloaded and one
                    ' when stored, or both at once when its download fails. With 3 senders and 10
                    ' messages the maximum is 3*2 + 10*2 = 26.
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, CStr(_unknownSenders.Count * 2 + _dlvrToDownload.Count * 2))
                    _recipientsQueueARE = New Threading.ManualResetEvent(False)
                    ' The queue's thread starts first and waits for results, so senders already
                    ' found can be matched in the database while later ones are still being looked
                    ' up in ISDS.
                    _recipientsQueue = New RecipientsQueue(_interOp, _acct.DataBoxId, _recipientsQueueARE)
                    _recipientsQueue.Start()
                    _thrdSendersARE = New Threading.ManualResetEvent(False)
                    _thrdSenders = New Threading.Thread(AddressOf ThrdSendersDownload)
                    _thrdSenders.Name = "IncomingMessages_Senders"
                    _thrdSenders.IsBackground = False
                    _thrdSenders.Start()
                    ' Waits for the producer to finish, then for the queue's thread. That thread
                    ' ends only after ISDSDownloadComplete with an empty queue, or after a stop or
                    ' failure.
                    _thrdSendersARE.WaitOne()
                    If _thrdSendersARE IsNot Nothing Then
                        _thrdSendersARE.Close()
                        _thrdSendersARE = Nothing
                    End If
                    _recipientsQueueARE.WaitOne()
                    If _recipientsQueueARE IsNot Nothing Then
                        _recipientsQueueARE.Close()
                        _recipientsQueueARE = Nothing
                    End If
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Odesilatelé byli staženi (" & CStr(_unknownSenders.Count) & ")", Nothing)
                Else
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, CStr(_dlvrToDownload.Count * 2))
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Odesilatelé jsou aktuální.", Nothing)
                End If
                ' The queue and its auto-reset event must exist before either thread starts, since
                ' the download thread enqueues into them and the store thread waits on them right
                ' away.
                _storeQueue = New Queue(Of VerifiedItemInfo)
                _thrdStoreDeliveryQueueARE = New Threading.AutoResetEvent(False)
                _thrdStoreDelivery = New Threading.Thread(AddressOf ThrdStoreDelivery)
                _thrdStoreDelivery.Name = "IncomingMessages_StoreToDB"
                _thrdStoreDelivery.IsBackground = False

                _thrdStoreDeliveryARE = New Threading.ManualResetEvent(False)
                _thrdDownloadDelivery = New Threading.Thread(AddressOf ThrdDownloadIncomingMessage)
                _thrdDownloadDelivery.Name = "IncomingMessages_ISDSDownloadMessage"
                _thrdDownloadDelivery.IsBackground = False

                _thrdDownloadDeliveryARE = New Threading.ManualResetEvent(False)
                ' The start order does not matter here. The auto-reset event stays set until the
                ' store thread waits on it, so an item queued before that wait still wakes the
                ' thread.
                _thrdStoreDelivery.Start()
                _thrdDownloadDelivery.Start()
                ' Download finishes first, and its completion call lets the store thread drain the
                ' queue; ThrdWork then waits for storing to end.
                _thrdDownloadDeliveryARE.WaitOne()
                If _thrdDownloadDeliveryARE IsNot Nothing Then
                    _thrdDownloadDeliveryARE.Close()
                    _thrdDownloadDeliveryARE = Nothing
                End If

                _thrdStoreDeliveryARE.WaitOne()
                If _thrdStoreDeliveryARE IsNot Nothing Then
                    _thrdStoreDeliveryARE.Close()
                    _thrdStoreDeliveryARE = Nothing
                End If
            End If

            ' Rows affected means the messages stored successfully, as counted by
            ' StoreIncomingMessageToDB.
            _log.RowsAffected = _affectedRows
            ' A user stop replaces the operation message and makes the reported success false,
            ' even if every step that ran succeeded.
            If _callStop Then
                _opMessage = "Operace přerušena uživatelem"
                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, LoggerMsgIdEnum.OperationCanceledByUser, _opMessage, Nothing)
            End If
        Catch ex As Exception
            _opMessage = "Selhalo zpracování příchozích zpráv."
            _opException = ex
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
        Finally
            ' The end record and the result report always run, so the host learns of the end after
            ' success, failure or stop.
            _log.WriteEnd(_opMessage)
            _interOp.WorkerFinishedWork(_opState AndAlso Not _callStop, _opMessage, _opException)
        End Try

    End Sub
#Region "ISDSDownloadInfo"
    ''' <summary>
    ''' Downloads the header list into _partialResult, checks the headers against the database, and
    ''' fills _dlvrToDownload and _unknownSenders. Every exit sets _thrdDownloadARE, either just
    ''' before Return or in Finally, because ThrdWork blocks until it is set.
    ''' </summary>
    Private Sub ThrdDownloadInfo()
        Dim conn As Services.Connector = Nothing
        Dim fEx As Exception = Nothing
        Dim cnt As Integer
        Dim recs As Dictionary(Of String, VerifiedItemInfo) = Nothing
        Dim sumCount As Integer

        _dlvrToDownload = New Dictionary(Of String, VerifiedItemInfo)

        Try
            If Not _callStopInternal Then
                conn = New Services.Connector(_acct)
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování příchozích zpráv ze schránky " & _acct.Owner)
                ' The list arrives through the _partialResult callbacks. PartDownloaded adds the
                ' records and DownloadComplete stores any error, which is checked below instead of
                ' being thrown.
                Operations.Info_GetListOfReceivedMessages(conn, _partialResult, _fromDate, _toDate, _organizationUnitNumber, _messageStatus)
                ' The ISDS connector is closed right after the list arrives, since verification
                ' needs only the database. A failing close is ignored.
                Try
                    If conn IsNot Nothing Then conn.Close()
                Catch ex As Exception

                Finally
                    conn = Nothing
                End Try
                If _partialResult.Exception Is Nothing Then
                    ' No headers means nothing to verify or download, so the operation ends with a
                    ' success message and no further phases.
                    If _partialResult.Result.Count = 0 Then
                        _opMessage = "Nebyla nalezena žádná příchozí zpráva ve schránce " & _acct.Owner
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                        _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, Nothing)
                        _nothingToDo = True
                        _thrdDownloadARE.Set()
                        Return
                    Else
                        Dim msg As String = "Bylo staženo " & CStr(_partialResult.Result.Count) & " hlaviček příchozích zpráv ze schránky " & _acct.Owner
                        _log.OperationEventWrite(LoggerMsgTypeEnum.Info, msg, Nothing)
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, msg)
                    End If
                Else
                    ' An ISDS error marks the operation as failed; the check below then ends the
                    ' thread without verification.
                    fEx = _partialResult.Exception
                    _opException = fEx
                    _opState = False
                    _opMessage = "Stažení příchozích zpráv skončilo chybou ISDS."
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, fEx)
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                End If

            End If

            ' Also catches a stop requested while the header list was downloading.
            If _callStopInternal Or fEx IsNot Nothing Then
                _nothingToDo = True
                _thrdDownloadARE.Set()
                Return
            End If

            'verify ids vs db
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Ověřování " & CStr(_partialResult.Result.Count) & " hlaviček příchozích zpráv v databázi.", Nothing)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Přihlašování k databázi.")
            _dbConnectorVerify = New DatabaseConnector(_interOp.Core)
            _dbConnectorVerify.Connect(fEx)
            If fEx IsNot Nothing Then
                _opException = fEx
                _opMessage = "Selhalo připojení k databázi"
                _opState = False
                _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, fEx)
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                _nothingToDo = True
                _thrdDownloadARE.Set()
                Return
            Else
                ' Headers go to the database in batches of 1000. With 2500 headers the procedure
                ' runs after records 1000 and 2000, and the remaining 500 are sent after the loop.
                ' The check at the top of each iteration sees a stop request or a failure left by
                ' the previous batch.
                For Each dat As KeyValuePair(Of String, tRecord) In _partialResult.Result
                    If _callStopInternal Or fEx IsNot Nothing Then
                        If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
                        _nothingToDo = True
                        _thrdDownloadARE.Set()
                        Return
                    Else
                        If cnt = 0 Then
                            ' A fresh dictionary starts each batch, so a batch holds only its own
                            ' records.
                            recs = New Dictionary(Of String, VerifiedItemInfo)
                        End If
                        ' The header record, its id and its VoDZ flag travel with the item; the
                        ' flag later decides which download call is used.
                        recs.Add(dat.Key, New VerifiedItemInfo With {.DataBoxId = _acct.DataBoxId, .dmID = dat.Key, .Msg = dat.Value, .VoDZ = dat.Value.dmVODZ})
                        cnt += 1
                        If cnt = 1000 Then
                            sumCount += cnt
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ověřování příchozích zpráv v databázi (" &
                                                      CStr(sumCount) & "/" & CStr(_partialResult.Result.Count) & ")")
                            ThrdDownloadExecuteResult(_acct.DataBoxId, recs, _onlyNotDownloaded, _dlvrToDownload, fEx)
                            cnt = 0
                        End If
                    End If
                Next
            End If

            If _callStopInternal Or fEx IsNot Nothing Then
                If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
                _nothingToDo = True
                _thrdDownloadARE.Set()
                Return
            End If

            ' Sends the last, partial batch. cnt is nonzero here only when the header count is not
            ' a multiple of 1000.
            If cnt <> 0 Then
                sumCount += cnt
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ověřování příchozích zpráv v databázi (" &
                                          CStr(sumCount) & "/" & CStr(_partialResult.Result.Count) & ")")
                ThrdDownloadExecuteResult(_acct.DataBoxId, recs, _onlyNotDownloaded, _dlvrToDownload, fEx)
            End If

            If _callStopInternal Or fEx IsNot Nothing Then
                If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
                _nothingToDo = True
                _thrdDownloadARE.Set()
                Return
            End If

            ' Every header may be filtered out, for example when each message already has a status
            ' and only not-downloaded messages were requested.
            If _dlvrToDownload.Count = 0 Then
                _opMessage = "Není zapotřebí stahovat příchozí zprávy. Příchozí zprávy jsou aktuální."
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, Nothing)
                _nothingToDo = True
            Else
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Bude staženo " & CStr(_dlvrToDownload.Count) & " příchozích zpráv.")
                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bude staženo " & CStr(_dlvrToDownload.Count) & " příchozích zpráv.", Nothing)
            End If
        Catch ex As Exception
            _opException = ex
            _opMessage = "Selhalo stahování příchozích zpráv."
            _opState = False
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
            _nothingToDo = True
        Finally
            ' The verify connection is closed on every path, including the early returns that
            ' closed it already.
            If _dbConnectorVerify IsNot Nothing Then _dbConnectorVerify.Close()
            ' An early exit has already set the event, and ThrdWork may have closed it since.
            If _thrdDownloadARE IsNot Nothing Then
                Try
                    _thrdDownloadARE.Set()
                Catch ex As Exception
                End Try
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sends one batch to DataboxIncomingMessagesInfoByIdsSp as a serialized id list and reads one
    ''' row per message it returns. Column 0 is the message id, column 1 its status, and columns 3
    ''' and 4 the client and client address ids. A message id the procedure returns no row for is
    ''' never selected. A procedure failure comes back through fex and adds nothing from this batch.
    ''' </summary>
    Private Sub ThrdDownloadExecuteResult(databoxId As String, ByRef records As Dictionary(Of String, VerifiedItemInfo), onlyNotDownloaded As Boolean, result As Dictionary(Of String, VerifiedItemInfo), ByRef fex As Exception)
        fex = Nothing
        Dim serializedString As String = GetSerializedStringFromRecords(records.Values.ToArray)
        Dim spResult As DataConnector.DataConnector.Results.StmtStoredProcedureResult = _dbConnectorVerify.ExecuteSP("DataboxIncomingMessagesInfoByIdsSp",
                                DataConnector.DataConnector.SqlParamValue.CreateParams(
                                    databoxId, serializedString), False, 60, _interOp)
        ' Events are logged even when the procedure executed. Only a state other than OK
        ' stops the verification, which it does through fex.
        If spResult.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK OrElse spResult.Events.Count > 0 Then
            _log.OperationEventWrite("SP:DataboxIncomingMessagesInfoByIdsSp", spResult)
            If spResult.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK Then
                fex = spResult.Exception
                Return
            End If
        End If
        ' Only the first result set is read. A returned id that is not in records fails the lookup
        ' below, and that exception ends verification in the caller's Catch.
        If spResult.Results.Count > 0 Then
            Dim counter As Integer = 0
            For Each row As Object() In spResult.Results(0).Data
                counter += 1
                Dim stat As Object
                Dim item As VerifiedItemInfo
                Dim typ As String
                Dim klientExists As Boolean
                Dim done As Boolean
                done = False
                stat = row(1)
                item = records(CStr(row(0)))
                typ = CStr(row(2))
                ' The client counts as known only when the address id in column 4 is present; in
                ' that case both ids are copied to the item.
                If row(4) Is Nothing OrElse IsDBNull(row(4)) Then
                    klientExists = False
                Else
                    item.IdKlient = CType(row(3), Integer?)
                    item.IdKlientAdr = CType(row(4), Integer?)
                    klientExists = True
                End If
                ' A null status always selects the message. A status value selects it only when
                ' onlyNotDownloaded is False, so with onlyNotDownloaded True a row with status 3
                ' is skipped and its sender is not collected.
                If stat Is Nothing OrElse IsDBNull(stat) Then
                    item.Stat = Nothing
                    result.Add(CStr(row(0)), item)
                    done = True
                Else
                    If onlyNotDownloaded = False Then
                        item.Stat = CType(stat, Byte?)
                        result.Add(CStr(row(0)), item)
                        done = True
                    End If
                End If
                ' Only selected messages without a client join the sender groups, so a sender
                ' whose messages are all skipped is never looked up.
                If done Then
                    If klientExists = False Then
                        ' A sender's first message creates its RecipientInfo and later messages
                        ' are appended, so each sender is looked up once however many messages it
                        ' sent.
                        If _unknownSenders.ContainsKey(item.Msg.dbIDSender) = False Then
                            _unknownSenders.Add(item.Msg.dbIDSender, New RecipientInfo(item, item.Msg.dbIDSender, item.Msg.dmSender, item.Msg.dmSenderAddress))
                        Else
                            _unknownSenders(item.Msg.dbIDSender).Messages.Add(item)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Producer for RecipientsQueue. It looks up each unknown sender in ISDS and hands each
    ''' RecipientInfo to the queue with DownloadState set, so the queue's thread can match or create
    ''' a client. Finally reports completion to the queue and sets _thrdSendersARE; without that,
    ''' the queue thread and ThrdWork would keep waiting.
    ''' </summary>
    Private Sub ThrdSendersDownload()
        Dim fex As Exception = Nothing
        Dim conn As Services.Connector
        Dim found As List(Of Services.ISDSServices.WSDB_Search.tDbOwnerInfoExt)
        Dim dbInfo As Services.ISDSServices.WSDB_Search.tDbOwnerInfoExt
        Dim cnt As Integer
        Dim total As Integer = _unknownSenders.Count
        Try
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Odesilatelé: Připojování k ISDS")
            conn = New Services.Connector(_acct)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Odesilatelé: Dohledávání odesilatelů (" & CStr(total) & ")")
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Dohledávání odesilatelů (" & CStr(total) & ")", Nothing)
            If Not _callStop Then
                For Each rec As RecipientInfo In _unknownSenders.Values
                    ' Each sender's step runs in its own Try. An exception there is dropped and
                    ' the loop moves to the next sender, and that sender is then neither queued
                    ' nor counted.
                    Try
                        ' Only the first match is used. An empty or missing result marks the
                        ' sender NotFound, and a lookup error marks it Exception and keeps the
                        ' error.
                        found = Operations.Search_FindDataBox(conn, rec.SenderId, fex)
                        If fex Is Nothing Then
                            If found Is Nothing OrElse found.Count < 1 Then
                                rec.DownloadState = RecipientInfo.DownloadStateEnum.NotFound
                            Else
                                dbInfo = found(0)
                                rec.IC = dbInfo.ic
                                rec.Person_FirstName = dbInfo.pnFirstName
                                rec.Person_LastName = dbInfo.pnLastName
                                ' Without a type, DbType is an empty string and DbTypeId is -1.
                                ' ExecuteResult then takes the unsupported-type path, because the
                                ' string contains no "FO".
                                If dbInfo.dbType.HasValue Then
                                    rec.DbType = dbInfo.dbType.Value.ToString
                                    rec.DbTypeId = CInt(dbInfo.dbType.Value)
                                Else
                                    rec.DbType = ""
                                    rec.DbTypeId = -1
                                End If
                                ' Birth_Date is set only when ISDS returned a date; otherwise it
                                ' stays Nothing for the procedure.
                                If dbInfo.biDate.HasValue AndAlso Not String.IsNullOrEmpty(CStr(dbInfo.biDate.Value)) Then rec.Birth_Date = dbInfo.biDate

                                rec.DownloadState = RecipientInfo.DownloadStateEnum.Ok
                            End If
                        Else
                            rec.DownloadState = RecipientInfo.DownloadStateEnum.Exception
                            rec.Exception = fex
                            _log.OperationEventWrite(LoggerMsgTypeEnum.Warning, "Při dohledání odesilatele " & rec.SenderId & " nastala chyba", fex)
                        End If
                        _recipientsQueue.ISDSAddResult(rec)
                        cnt += 1
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Odesilatelé: Dohledávání odesilatelů (" & CStr(cnt) & "/" & CStr(total) & ")")
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    Catch exp As Exception

                    End Try
                    ' A user stop ends the loop after the current sender.
                    If _callStop Then Exit For
                Next
            End If

            ' The logged count is the number of unknown senders, not the number actually looked up
            ' before a stop.
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo dohledáno " & CStr(total) & " odesilatelů", Nothing)

            If Not _callStop Then
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Odesilatelé: Bylo prohledáno " & CStr(total) & " odesilatelů.")
            Else
                _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "Odesilatelé: Dohledávání odesilatelů bylo přerušeno.")
            End If
            Try
                If conn IsNot Nothing Then conn.Close()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' A failure outside the per-sender steps also raises _callStopInternal, which stops
            ' verification and storing.
            _opMessage = "Selhalo zpracování odesílatelů."
            _opException = ex
            _opState = False
            _callStopInternal = True
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, _opMessage)
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
        Finally
            _recipientsQueue.ISDSDownloadComplete()
            _thrdSendersARE.Set()
        End Try
    End Sub
#End Region
#Region "Delivery"

    ''' <summary>
    ''' Builds "id,senderId" pairs joined by ";" in array order, so two items yield "A,S1;B,S2". The
    ''' flag named first starts False and is set after the first item, so only later items get a
    ''' separator. An empty array yields no pairs.
    ''' </summary>
    Friend Shared Function GetSerializedStringFromRecords(records() As VerifiedItemInfo) As String
        Dim sb As New StringBuilder
        Dim first As Boolean
        For Each it As VerifiedItemInfo In records
            If Not first Then
                first = True
            Else
                sb.Append(";")
            End If
            sb.Append(it.dmID).Append(",").Append(it.Msg.dbIDSender)
        Next
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Producer for the store thread. It downloads each selected message from ISDS in dictionary
    ''' order and queues it once the download succeeds. A failed message is logged and skipped, so
    ''' it is neither queued nor stored. Completion is signalled after the loop, and also from the
    ''' Catch after a crash, so the store thread can finish.
    ''' </summary>
    Private Sub ThrdDownloadIncomingMessage()
        Dim conn As Services.Connector = Nothing
        Dim total As Integer = _dlvrToDownload.Count
        Dim counter As Integer
        Dim fEx As Exception = Nothing
        Try
            conn = New Services.Connector(_acct)
            For Each dat As KeyValuePair(Of String, VerifiedItemInfo) In _dlvrToDownload
                If _callStop Then
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování příchozích zpráv bylo přerušeno uživatelem.")
                    Exit For
                End If
                fEx = Nothing
                counter += 1
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování příchozí zprávy (" & CStr(counter) & "/" & CStr(total) & ")")
                Dim msg As IncomingMessage
                ' Items marked VoDZ use a separate download call, allowed only when the
                ' connector's AutomatickyStahovatVODZ is set. Otherwise an error is made for that
                ' item alone and the loop continues.
                If Not dat.Value.VoDZ Then
                    msg = Operations.Operations_SignedMessageDownload(conn, dat.Value.dmID, fEx)
                Else
                    If Not conn.AutomatickyStahovatVODZ Then
                        fEx = New Exception("Automaticé stahování velkobojemových zprávy je zákazáno v " & conn.DataBoxId)
                    Else
                        msg = Operations.DownloadVODZ(conn, fEx, dat.Value.dmID)
                    End If
                End If
                ' A failed item adds both of its progress units here, because the store thread
                ' will never count it.
                If fEx IsNot Nothing Then
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Příchozí zpráva " & dat.Value.dmID, fEx)
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                Else
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    ' The message is attached to the shared item before it is queued, so the store
                    ' thread reads it together with the client ids set earlier.
                    dat.Value.IncomingMessage = msg
                    ThrdStoreAddToQueue(dat.Value)
                End If
            Next
            ' Completion is also signalled when a user stop ends the loop. The store thread itself
            ' stops on _callStopInternal, which StopByUser raises too.
            ThrdStoreResultComplete()
            If Not _callStop Then
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Bylo staženo " & CStr(counter) & " příchozích zpráv.")
            End If
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo staženo " & CStr(counter) & " příchozích zpráv.", Nothing)
            If conn IsNot Nothing Then conn.Close()
        Catch ex As Exception
            If conn IsNot Nothing Then conn.Close()
            _opException = ex
            _opMessage = "Selhalo stahování příchozí zprávy."
            _opState = False
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
            _nothingToDo = True
            ' The store thread may wait on its queue; completion lets it store what is queued and
            ' end.
            ThrdStoreResultComplete()
        Finally
            _thrdDownloadDeliveryARE.Set()
        End Try
    End Sub
    ''' <summary>
    ''' The enqueue and the wake-up happen under the same lock as the completion flag, so the store
    ''' thread never sees completion before an item that was queued ahead of it.
    ''' </summary>
    Private Sub ThrdStoreAddToQueue(item As VerifiedItemInfo)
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
    ''' Consumer for _storeQueue. It waits on the auto-reset event, then takes items one at a time
    ''' under the lock and stores each with StoreIncomingMessageToDB. It ends when the download side
    ''' has signalled completion and the queue is empty, or when _callStopInternal is raised. It
    ''' uses its own database connection, and its ISDS connector is created on the first item and
    ''' passed by reference.
    ''' </summary>
    Private Sub ThrdStoreDelivery()
        Dim cnt As Integer
        Dim item As VerifiedItemInfo
        Dim storeComplete As Boolean
        Dim storeCount As Integer = 0
        Dim fEx As Exception = Nothing
        Dim dbConnector As DatabaseConnector
        Dim conn As Services.Connector = Nothing
        Try
            dbConnector = New DatabaseConnector(_interOp.Core)
            dbConnector.Connect(fEx)
            ' Without a database connection nothing can be stored. The thread raises
            ' _callStopInternal and sets its event before returning, and the Finally sets the
            ' event again.
            If fEx IsNot Nothing Then
                _opMessage = "Selhalo připojení k databázi."
                _opException = fEx
                _opState = False
                _callStopInternal = True
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání příchozích zpráv bylo přerušeno z důvodu selhání připojení k databázi.")
                _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo připojení k databázi.", fEx)
                _thrdStoreDeliveryARE.Set()
                Return
            End If

            Do
                _thrdStoreDeliveryQueueARE.WaitOne()
                If _callStopInternal Then Exit Do
                ' The inner loop drains every queued item after one wake-up, since several
                ' enqueues may have produced a single signal.
                Do
                    If _callStopInternal Then Exit Do
                    item = Nothing
                    SyncLock _storeSyncObj
                        cnt = _storeQueue.Count
                        If cnt > 0 Then
                            item = _storeQueue.Dequeue
                            cnt -= 1
                        End If
                        ' The flag is read under the same lock as the count, so once it is seen
                        ' with an empty queue no item can still arrive. After the last message is
                        ' queued and completion is set, one pass takes that message with cnt 0 and
                        ' storeComplete True, the next pass finds nothing, and the outer loop
                        ' ends.
                        If _storeIsDownloadComplete Then storeComplete = True
                    End SyncLock
                    If item IsNot Nothing Then
                        If _callStopInternal Then Exit Do
                        storeCount += 1
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání příchozí zprávy " & item.dmID & " (" & CStr(storeCount) & ").")
                        fEx = Nothing
                        If conn Is Nothing Then conn = New Services.Connector(_acct)
                        StoreIncomingMessageToDB(item, dbConnector, conn, fEx)
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                        If fEx IsNot Nothing Then
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Nastala chyba při ukládání příchozí zprávy " & item.dmID & " (" & CStr(storeCount) & ").")
                            _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Nastala chyba při ukládání příchozí zprávy " & item.dmID & " (" & CStr(storeCount) & ").", fEx)
                        Else
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Příchozí zpráva " & item.dmID & " byla uložena (" & CStr(storeCount) & ").")
                        End If
                    End If
                Loop While item IsNot Nothing

                ' A stop leaves the outer loop at once. Otherwise the loop waits again only while
                ' items remain or the download side has not finished.
                If _callStopInternal Then
                    Exit Do
                End If
            Loop While cnt > 0 Or Not storeComplete

            If dbConnector IsNot Nothing Then
                Try
                    dbConnector.Close()
                Catch ex As Exception

                End Try
            End If
            If conn IsNot Nothing Then conn.Close()
            ' The final label follows the cause: a user stop, an internal stop, or success with
            ' the stored count.
            If _callStop Then
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání příchozích zpráv bylo ukončeno uživatelem.")
            Else
                If _callStopInternal Then
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání příchozích zpráv bylo přerušeno z důvodu chyby.")
                Else
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání příchozích zpráv bylo úspěšně dokončeno (" & CStr(_affectedRows) & " záznamů).")
                End If
            End If
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo uloženo " & CStr(_affectedRows) & " příchozích zpráv.", Nothing)
            ' Store failures do not fail the operation, but their count replaces the operation
            ' message that ThrdWork reports.
            If _errStoreCnt > 0 Then
                _opMessage = CStr(_errStoreCnt) & " příchozích zpráv nebylo uloženo z důvodu chyby."
                If Not _callStop Then
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, _opMessage)
                End If
                _log.OperationEventWrite(LoggerMsgTypeEnum.Warning, _opMessage, Nothing)
            End If
        Catch ex As Exception
            _opMessage = "Selhalo ukládání odchozích zpráv."
            _opException = ex
            _opState = False
            _callStopInternal = True
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, _opMessage)
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
        Finally
            If _thrdStoreDeliveryARE IsNot Nothing Then
                Try
                    _thrdStoreDeliveryARE.Set()
                Catch ex As Exception
                End Try
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one downloaded message in one batch. The file rows go into the session temp table
    ''' #incomingFiles, then DataboxIncomingMessageStoreSp receives the header, the signed ZFO
    ''' content and the client ids. Success adds one to _affectedRows; failure adds one to
    ''' _errStoreCnt and returns the batch error through fEx. Exceptions thrown inside are not
    ''' caught here.
    ''' </summary>
    Public Sub StoreIncomingMessageToDB(result As VerifiedItemInfo, dbConnector As DatabaseConnector, ByRef connector As Services.Connector, ByRef fEx As Exception)
        fEx = Nothing
        Dim i As Integer
        Try
            ' dmLegalTitlePar is kept only when it parses as an Integer. Any other text, such as
            ' "12a", is replaced by Nothing, so the procedure gets no value for it.
            If result.IncomingMessage.ReturnedMessage.dmDm.dmLegalTitlePar IsNot Nothing Then i = Integer.Parse(result.IncomingMessage.ReturnedMessage.dmDm.dmLegalTitlePar)
        Catch ex As Exception
            result.IncomingMessage.ReturnedMessage.dmDm.dmLegalTitlePar = Nothing
        End Try
        With result.IncomingMessage
            Dim fileContent As Byte()
            Dim fileName As String
            Dim state As ZfoPackStateEnum

            ' The signed content is stored packed only when packing makes it smaller. A 1000-byte
            ' signature that packs to 1200 bytes is kept as is under "<dmID>.zfo". One that packs
            ' to 600 bytes goes as "<dmID>.zfo.zip" with state BinaryPacked.
            If .Signature IsNot Nothing Then
                fileContent = Fncs.Compress(.Signature, 0, .Signature.Length)
                If fileContent.Length >= .Signature.Length Then
                    state = ZfoPackStateEnum.BinaryNotPacked
                    fileContent = .Signature
                    fileName = result.dmID & ".zfo"
                Else
                    state = ZfoPackStateEnum.BinaryPacked
                    fileName = result.dmID & ".zfo.zip"
                End If
            Else
                ' Without a signature the field becomes an empty array, so ZfoOrgSize below reads
                ' 0.
                .Signature = New Byte() {}
            End If

            Dim batch As DataConnector.DataConnector.Batches.Batch
            Dim batchState As DataConnector.DataConnector.Batches.SessionBatchState
            batch = dbConnector.CreateBatch(True, "dimMsgId", "difSeq")
            ' The temp table lives in the database session, so it is created for the first message
            ' and emptied for each later one. Without the delete, rows from earlier messages would
            ' still be in the table when the next message is written.
            batch.CommandNonQuery(
                "if object_id ('tempdb..#incomingFiles') is null" &
                " create table #incomingFiles (" &
                "FileDescr nvarchar(max), " &
                "FileGuid nvarchar(max), " &
                "FileMetaType nvarchar(max), " &
                "Format nvarchar(max), " &
                "MimeType nvarchar(max), " &
                "UpFileGuid nvarchar(max), " &
                "BinaryItem varbinary(max), " &
                "XmlItem xml, " &
                "FileState int, " &
                "FileOrgSize int, " &
                "JeXml bit" &
                ")" &
                " else" &
                " delete #incomingFiles", -2)

            With result.IncomingMessage.ReturnedMessage
                With .dmDm
                    ' fileNames holds the original descriptions seen so far in this message, and
                    ' the duplicate suffix below is counted from it.
                    Dim fileNames As New List(Of String)(If(.dmFiles Is Nothing, 0, .dmFiles.Length))
                    If .dmFiles IsNot Nothing Then
                        For Each fil As Services.ISDSServices.WSDM_Operations.tFilesArrayDmFile In result.IncomingMessage.ReturnedMessage.dmDm.dmFiles
                            ' A duplicate description gets a suffix that counts the earlier files
                            ' with the same original name, so three files named "a.pdf" become
                            ' "a.pdf", "a_1.pdf" and "a_2.pdf". fileNames keeps the original names, so
                            ' the count does not depend on earlier renames.
                            Dim sameNameCount As Integer = fileNames.Where(Function(x) x = fil.dmFileDescr).Count
                            fileNames.Add(fil.dmFileDescr)
                            If sameNameCount > 0 Then
                                fil.dmFileDescr = IO.Path.GetFileNameWithoutExtension(fil.dmFileDescr) & "_" & sameNameCount.ToString & IO.Path.GetExtension(fil.dmFileDescr)
                            End If
                            Dim xmlItem As String = Nothing
                            Dim orgSize As Integer = 0
                            Dim content As Byte() = Nothing
                            Dim fileState As ZfoPackStateEnum
                            Dim name As String
                            Dim jeXml As Boolean
                            ' Binary items follow the same pack-if-smaller rule as the signature,
                            ' with ".zip" added to the name when packed. FileOrgSize keeps the
                            ' unpacked length.
                            If TypeOf fil.Item Is Byte() Then
                                orgSize = CType(fil.Item, Byte()).Length
                                content = Fncs.Compress(CType(fil.Item, Byte()), 0, orgSize)
                                If content.Length >= orgSize Then
                                    fileState = ZfoPackStateEnum.BinaryNotPacked
                                    content = CType(fil.Item, Byte())
                                    name = fil.dmFileDescr
                                Else
                                    fileState = ZfoPackStateEnum.BinaryPacked
                                    name = fil.dmFileDescr & ".zip"
                                End If
                                jeXml = False
                            Else
                                ' Any other item is treated as an XML element and stored as its
                                ' outer XML text, with no binary content and an original size of
                                ' 0.
                                xmlItem = CType(fil.Item, Xml.XmlElement).OuterXml
                                fileState = ZfoPackStateEnum.XML
                                content = Nothing
                                jeXml = True
                            End If
                            batch.CommandInsert("#incomingFiles", New DataConnector.DataConnector.SqlParam() {
                                                New DataConnector.DataConnector.SqlParam("FileDescr", fil.dmFileDescr),
                                                New DataConnector.DataConnector.SqlParam("FileGuid", fil.dmFileGuid),
                                                New DataConnector.DataConnector.SqlParam("FileMetaType", fil.dmFileMetaType.ToString),
                                                New DataConnector.DataConnector.SqlParam("Format", fil.dmFormat),
                                                New DataConnector.DataConnector.SqlParam("MimeType", fil.dmMimeType),
                                                New DataConnector.DataConnector.SqlParam("UpFileGuid", fil.dmUpFileGuid),
                                                New DataConnector.DataConnector.SqlParam("BinaryItem", content),
                                                New DataConnector.DataConnector.SqlParam("XmlItem", xmlItem),
                                                New DataConnector.DataConnector.SqlParam("FileState", CByte(fileState)),
                                                New DataConnector.DataConnector.SqlParam("FileOrgSize", orgSize),
                                                New DataConnector.DataConnector.SqlParam("JeXML", jeXml)}, 60)
                        Next
                    End If
                End With

                ' Milliseconds are subtracted from both times, so 10:15:30.789 becomes
                ' 10:15:30.000; ticks below one millisecond are kept.
                Dim msgAcceptanceTime As Date? = Nothing
                Dim msgDeliveryTime As Date? = Nothing
                If result.IncomingMessage.ReturnedMessage.dmAcceptanceTime.HasValue Then
                    msgAcceptanceTime = result.IncomingMessage.ReturnedMessage.dmAcceptanceTime.Value.AddMilliseconds(-1 * result.IncomingMessage.ReturnedMessage.dmAcceptanceTime.Value.Millisecond)
                End If
                If result.IncomingMessage.ReturnedMessage.dmDeliveryTime.HasValue Then
                    msgDeliveryTime = result.IncomingMessage.ReturnedMessage.dmDeliveryTime.Value.AddMilliseconds(-1 * result.IncomingMessage.ReturnedMessage.dmDeliveryTime.Value.Millisecond)
                End If
                ' IdKlient, IdKlientAdr and KlientFoundType come from verification or from
                ' RecipientsQueue matching. They stay Nothing, Nothing and 0 for items that
                ' neither step filled.
                batch.StoredProcedure("DataboxIncomingMessageStoreSp", New DataConnector.DataConnector.SqlParam() {
                                      New DataConnector.DataConnector.SqlParam("DataBoxId", _acct.DataBoxId),
                                      New DataConnector.DataConnector.SqlParam("Id", result.dmID),
                                      New DataConnector.DataConnector.SqlParam("MsgAcceptanceTime", msgAcceptanceTime),
                                      New DataConnector.DataConnector.SqlParam("MsgDeliveryTime", msgDeliveryTime),
                                      New DataConnector.DataConnector.SqlParam("MsgMessageStatus", .dmMessageStatus),
                                      New DataConnector.DataConnector.SqlParam("MsgHashAlgorithm", .dmHash.algorithm),
                                      New DataConnector.DataConnector.SqlParam("MsgHash", .dmHash.Value),
                                      New DataConnector.DataConnector.SqlParam("MsgTimestamp", .dmQTimestamp),
                                      New DataConnector.DataConnector.SqlParam("MsgAttachmentSize", .dmAttachmentSize),
                                      New DataConnector.DataConnector.SqlParam("DmAllowSubstDelivery", .dmDm.dmAllowSubstDelivery),
                                      New DataConnector.DataConnector.SqlParam("DmAnnotation", .dmDm.dmAnnotation),
                                      New DataConnector.DataConnector.SqlParam("DmLegalTitleLaw", .dmDm.dmLegalTitleLaw),
                                      New DataConnector.DataConnector.SqlParam("DmLegalTitlePar", .dmDm.dmLegalTitlePar),
                                      New DataConnector.DataConnector.SqlParam("DmLegalTitlePoint", .dmDm.dmLegalTitlePoint),
                                      New DataConnector.DataConnector.SqlParam("DmLegalTitleSect", .dmDm.dmLegalTitleSect),
                                      New DataConnector.DataConnector.SqlParam("DmLegalTitleYear", .dmDm.dmLegalTitleYear),
                                      New DataConnector.DataConnector.SqlParam("DmPersonalDelivery", .dmDm.dmPersonalDelivery),
                                      New DataConnector.DataConnector.SqlParam("DmIDRecipient", .dmDm.dbIDRecipient),
                                      New DataConnector.DataConnector.SqlParam("DmRecipient", .dmDm.dmRecipient),
                                      New DataConnector.DataConnector.SqlParam("DmRecipientAddress", .dmDm.dmRecipientAddress),
                                      New DataConnector.DataConnector.SqlParam("DmRecipientIdent", .dmDm.dmRecipientIdent),
                                      New DataConnector.DataConnector.SqlParam("DmRecipientOrgUnit", .dmDm.dmRecipientOrgUnit),
                                      New DataConnector.DataConnector.SqlParam("DmRecipientOrgUnitNum", .dmDm.dmRecipientOrgUnitNum),
                                      New DataConnector.DataConnector.SqlParam("DmRecipientOrgRefNumber", .dmDm.dmRecipientRefNumber),
                                      New DataConnector.DataConnector.SqlParam("DmIDSender", .dmDm.dbIDSender),
                                      New DataConnector.DataConnector.SqlParam("DmSender", .dmDm.dmSender),
                                      New DataConnector.DataConnector.SqlParam("DmSenderAddress", .dmDm.dmSenderAddress),
                                      New DataConnector.DataConnector.SqlParam("DmSenderIdent", .dmDm.dmSenderIdent),
                                      New DataConnector.DataConnector.SqlParam("DmSenderOrgUnit", .dmDm.dmSenderOrgUnit),
                                      New DataConnector.DataConnector.SqlParam("DmSenderOrgUnitNum", .dmDm.dmSenderOrgUnitNum),
                                      New DataConnector.DataConnector.SqlParam("DmSenderOrgRefNumber", .dmDm.dmSenderRefNumber),
                                      New DataConnector.DataConnector.SqlParam("DmAmbiguousRecipient", .dmDm.dmAmbiguousRecipient),
                                      New DataConnector.DataConnector.SqlParam("DmToHands", .dmDm.dmToHands),
                                      New DataConnector.DataConnector.SqlParam("ZfoFileName", fileName),
                                      New DataConnector.DataConnector.SqlParam("ZfoFileContent", fileContent),
                                      New DataConnector.DataConnector.SqlParam("ZfoFileState", CByte(state)),
                                      New DataConnector.DataConnector.SqlParam("ZfoOrgSize", result.IncomingMessage.Signature.Length),
                                      New DataConnector.DataConnector.SqlParam("IdKlient", result.IdKlient),
                                      New DataConnector.DataConnector.SqlParam("IdKlientAdr", result.IdKlientAdr),
                                      New DataConnector.DataConnector.SqlParam("FoundType", result.KlientFoundType),
                                      New DataConnector.DataConnector.SqlParam("UseAcceptanceTime", _acct.IncomingMessageUseAcceptanceTime),
                                      New DataConnector.DataConnector.SqlParam("IdVlastnik", _acct.Owner),
                                      New DataConnector.DataConnector.SqlParam("IdUcet", _acct.Owner)},
                                      DataConnector.DataConnector.SqlStmtParamsModeEnum.ReturnOnlyRWParams, 60)
            End With
            ' The batch runs all its queued commands at once and is closed before its state is
            ' checked.
            batchState = batch.ExecuteBatch
            batch.Close()
            If batchState.State = DataConnector.DataConnector.SqlStmtStateEnum.OK Then
                _affectedRows += 1
            Else
                fEx = batchState.StateException
                _errStoreCnt += 1
            End If
        End With
    End Sub

#End Region
    ''' <summary>
    ''' Carries one message from verification to storage. ThrdDownloadInfo sets the header record
    ''' and ids, the verify procedure or RecipientsQueue sets Stat and the client ids, and the
    ''' download thread sets IncomingMessage.
    ''' </summary>
    Public Class VerifiedItemInfo
        Public Property dmID As String
        Public Property Msg As tRecord
        Public Property DataBoxId As String
        Public Property Stat As Byte?
        Public Property IncomingMessage As IncomingMessage
        Public Property IdKlient As Integer?
        Public Property IdKlientAdr As Integer?
        Public Property KlientFoundType As Byte
        Public Property VoDZ As Boolean
    End Class

#End Region
#Region "PartialResulting"
    ''' <summary>
    ''' Receives the header list from Info_GetListOfReceivedMessages through callbacks and keeps the
    ''' records keyed by dmID. After the call returns, the caller reads Exception to learn whether
    ''' the download failed.
    ''' </summary>
    Public Class ListOfReceivedMessagesPartialResult
        Implements IListOfMessagesPartialResult
        Private _isStopCommand As Boolean
        Private _lst As Dictionary(Of String, tRecord)
        Private _countSum As Integer
        Private _fEx As Exception
        Private _state As Integer
        Friend Sub New()
            _lst = New Dictionary(Of String, tRecord)
        End Sub
        Sub CallStop()
            _isStopCommand = True
        End Sub
        Public ReadOnly Property Exception As Exception
            Get
                Return _fEx
            End Get
        End Property
        Public ReadOnly Property State As Integer
            Get
                Return _state
            End Get
        End Property
        Public ReadOnly Property Result As Dictionary(Of String, tRecord)
            Get
                Return _lst
            End Get
        End Property
        Public ReadOnly Property CountSum As Integer
            Get
                Return _countSum
            End Get
        End Property
        ''' <summary>
        ''' Once CallStop has been called, the download is asked to stop through isStopCommand and
        ''' the part is dropped. Records are added with Dictionary.Add, so a repeated dmID throws
        ''' ArgumentException into the caller.
        ''' </summary>
        Sub PartDownloaded(dataBoxId As String, list As Services.ISDSServices.WSDM_Info.tListOfMessOutput, countSum As Integer, ByRef isStopCommand As Boolean) Implements IListOfMessagesPartialResult.PartDownloaded
            If _isStopCommand Then
                isStopCommand = True
                Return
            End If
            If list Is Nothing Then Return
            For Each i As tRecord In list.dmRecords.dmRecord
                _lst.Add(i.dmID, i)
            Next
        End Sub
        ''' <summary>
        ''' Records the final state. A non-null ex is what ThrdDownloadInfo treats as an ISDS
        ''' failure.
        ''' </summary>
        Sub DownloadComplete(dataBoxId As String, countSum As Integer, state As Integer, ex As Exception) Implements IListOfMessagesPartialResult.DownloadComplete
            _fEx = ex
            _countSum = countSum
            _state = state
        End Sub
    End Class
#End Region

#Region "Klienti"
    ''' <summary>
    ''' One sender looked up in ISDS, together with every selected message it sent. After matching,
    ''' GetResult writes the outcome into all of those messages.
    ''' </summary>
    Public Class RecipientInfo
        Private _messages As List(Of VerifiedItemInfo)
        Public Enum DownloadStateEnum
            Ok
            NotFound
            [Exception]
        End Enum
        Public Property DownloadState As DownloadStateEnum
        Public Property SenderId As String
        Public Property Sender As String
        Public Property SenderAddress As String
        Public Property IC As String
        Public Property Person_FirstName As String
        Public Property Person_LastName As String
        Public Property Birth_Date As Date?
        Public Property [Exception] As Exception
        Public Property DbType As String
        Public Property DbTypeId As Integer

        Public Sub New(msg As VerifiedItemInfo, senderId As String, sender As String, senderAddress As String)
            _messages = New List(Of VerifiedItemInfo)
            _messages.Add(msg)
            Me.SenderId = senderId
            Me.Sender = sender
            Me.SenderAddress = senderAddress
        End Sub
        Friend ReadOnly Property Messages As List(Of VerifiedItemInfo)
            Get
                Return _messages
            End Get
        End Property
        ''' <summary>
        ''' Sets only the found type on every message and leaves their client ids as they were. The
        ''' returned array is a copy of the list.
        ''' </summary>
        Friend Function GetResult(foundType As Byte) As VerifiedItemInfo()
            For Each i As VerifiedItemInfo In _messages
                i.KlientFoundType = foundType
            Next
            Return _messages.ToArray
        End Function
        Friend Function GetResult(idKlient As Integer?, idKlientAdr As Integer?, foundType As Byte) As VerifiedItemInfo()
            For Each i As VerifiedItemInfo In _messages
                i.IdKlient = idKlient
                i.IdKlientAdr = idKlientAdr
                i.KlientFoundType = foundType
            Next
            Return _messages.ToArray
        End Function
        ''' <summary>
        ''' Clearing drops this sender's references to the messages; the items stay reachable
        ''' through _dlvrToDownload.
        ''' </summary>
        Friend Sub Close()
            Messages.Clear()
            _messages = Nothing
            Me.Exception = Nothing
        End Sub
    End Class
    ''' <summary>
    ''' Consumer for sender lookups. ISDSAddResult queues each RecipientInfo and wakes ThrdToDB,
    ''' which matches it against the database and writes the client ids into its messages. After
    ''' ISDSDownloadComplete the thread ends once the queue is drained; after CallStop it ends at
    ''' its next check. Either way it sets the completion event passed in when it ends.
    ''' </summary>
    Friend Class RecipientsQueue
        Private _queue As Queue(Of RecipientInfo)
        Private _interOp As InterOpObject
        Private _dataBoxId As String
        Private _syncObj As New Object
        Private _isDownloadComplete As Boolean
        Private _are As Threading.AutoResetEvent
        Private _queueAREComplete As Threading.ManualResetEvent
        Private _thrdToDB As Threading.Thread
        Private _closed As Boolean
        Private _dbConnector As DatabaseConnector
        Private _callStop As Boolean
        Friend Sub New(interOp As InterOpObject, dataBoxId As String, queueAREComplete As Threading.ManualResetEvent)
            _dataBoxId = dataBoxId
            ' The event starts signalled, so the thread's first wait passes at once and the loop
            ' checks the still empty queue before it blocks.
            _are = New Threading.AutoResetEvent(True)
            _queue = New Queue(Of RecipientInfo)
            _thrdToDB = New Threading.Thread(AddressOf ThrdToDB)
            _queueAREComplete = queueAREComplete
            _interOp = interOp
            _dbConnector = New DatabaseConnector(_interOp.Core)
        End Sub
        Friend Sub Start()
            If _closed Then Return
            _thrdToDB.Start()
        End Sub
        ''' <summary>
        ''' Setting the event wakes ThrdToDB from its wait so it sees the flag. A failure to set it,
        ''' such as on an already closed event, is ignored.
        ''' </summary>
        Friend Sub CallStop()
            _callStop = True
            If _are IsNot Nothing Then
                Try
                    _are.Set()
                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Results that arrive after a stop or after Close are dropped.
        ''' </summary>
        Friend Sub ISDSAddResult(ByRef recipientInfo As RecipientInfo)
            SyncLock _syncObj
                If _callStop OrElse _closed Then Return
                _queue.Enqueue(recipientInfo)
                _are.Set()
            End SyncLock
        End Sub
        ''' <summary>
        ''' The flag is set outside the lock. The set wakes the thread so it can notice completion
        ''' even when the queue is empty.
        ''' </summary>
        Friend Sub ISDSDownloadComplete()
            _isDownloadComplete = True
            If _are IsNot Nothing Then
                Try
                    _are.Set()
                Catch ex As Exception

                End Try
            End If
        End Sub
        ''' <summary>
        ''' Runs at the end of ThrdToDB. Afterwards _are is Nothing, which CallStop and
        ''' ISDSDownloadComplete check before setting it.
        ''' </summary>
        Private Sub Close()
            If _closed Then Return
            _closed = True
            _queue.Clear()
            _queue = Nothing
            _are.Close()
            _are = Nothing

            _thrdToDB = Nothing
            _interOp = Nothing
        End Sub

        ''' <summary>
        ''' Uses the same wait-and-drain pattern as ThrdStoreDelivery. After each wake it takes
        ''' items one by one under the lock, and it stops once the producer has finished and the
        ''' queue is empty. The Finally closes the database connection and this queue and sets the
        ''' completion event, since ThrdWork waits on it.
        ''' </summary>
        Private Sub ThrdToDB()
            Dim cnt As Integer
            Dim item As RecipientInfo
            Dim complete As Boolean
            Try
                Do
                    'Tady se zprava ceka na ISDS
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Odesilatelé: Čeká se na data z ISDS.")
                    _are.WaitOne()
                    If _callStop Then Exit Do
                    Do
                        If _callStop Then Exit Do
                        item = Nothing
                        'Tady se zpracovavaji prichozi zpravu
                        SyncLock _syncObj
                            cnt = _queue.Count
                            If cnt > 0 Then
                                item = _queue.Dequeue
                                cnt -= 1
                            End If
                            ' The producer queues every result before it calls
                            ' ISDSDownloadComplete. So when complete is seen together with an
                            ' empty queue, no item is left.
                            If _isDownloadComplete Then complete = True
                        End SyncLock

                        If item IsNot Nothing Then
                            If _callStop Then Exit Do
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Odesilatelé: Ověřování vůči záznamům v databázi.")
                            ExecuteResult(item)
                        End If
                    Loop While item IsNot Nothing
                    If _callStop Then
                        Exit Do
                    End If
                Loop While cnt > 0 Or Not complete
                If _callStop Then
                    _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo2Text, "Odesilatelé: Ověřování bylo přerušeno uživatelem.")
                Else
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Odesilatelé: Ověřování bylo dokončeno.")
                End If
            Catch ex As Exception
                ' A failure here is logged through a new log, not the operation's log, and the
                ' operation itself is not marked as failed.
                Dim logger As OperationLog = OperationLog.CreateLog(_interOp.Core, "IncommingDownloadMessages")
                logger.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo zpracování odesílatelů.", ex)
            Finally
                Try
                    If _dbConnector IsNot Nothing Then _dbConnector.Close()
                Catch ex As Exception

                End Try
                Try
                    Me.Close()
                Catch ex2 As Exception
                End Try
                _queueAREComplete.Set()
                _queueAREComplete = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Turns one sender's lookup outcome into a found type. For a successful lookup it also
        ''' gets client ids from DataboxKlientCreateIfNotFoundSp. It writes the result into all of
        ''' the sender's messages through GetResult and then releases the sender.
        ''' </summary>
        Private Sub ExecuteResult(result As RecipientInfo)
            Dim stmRes As DataConnector.DataConnector.Results.StmtStoredProcedureResult
            Dim param() As Object
            Dim fex As Exception = Nothing
            Select Case result.DownloadState
                Case RecipientInfo.DownloadStateEnum.Exception
                    result.GetResult(DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.RecipientOnISNoDbMatch)
                    result.Close()
                Case RecipientInfo.DownloadStateEnum.NotFound
                    result.GetResult(DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.RecipientNotOnISMatch)
                    result.Close()
                Case RecipientInfo.DownloadStateEnum.Ok
                    Dim klientType As Byte
                    ' A DbType containing "FO" becomes OneMatch and any other becomes
                    ' UnsupportedIsdsDbType. Both go to the procedure, which returns the found
                    ' type to use.
                    If result.DbType.Contains("FO") Then klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.OneMatch Else klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.UnsupportedIsdsDbType
                    If klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.UnsupportedIsdsDbType Or klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.OneMatch Then
                        ' The connection is opened when first needed and reused for every later
                        ' sender.
                        If _dbConnector.IsConnected = False Then _dbConnector.Connect(fex)
                        param = {result.SenderId, klientType, result.IC, result.Person_FirstName, result.Person_LastName, result.Birth_Date,
                                     result.Sender, result.SenderAddress, result.DbType, Nothing, Nothing, Nothing, Nothing}
                        stmRes = _dbConnector.ExecuteSP("DataboxKlientCreateIfNotFoundSp",
                                DataConnector.DataConnector.SqlParamValue.CreateParams(param), True, 60, _interOp)
                        ' Returned parameters 0, 1 and 2 are read as client id, address id and
                        ' found type. When the found type is RecipientNotOnISNoDbMatch, only the
                        ' type is written and the messages keep their client ids unset.
                        Dim foundType As Byte = CByte(stmRes.ReturnedParams(2).Value)
                        Dim klientId As Integer = CInt(stmRes.ReturnedParams(0).Value)
                        Dim klientAdrId As Integer = CInt(stmRes.ReturnedParams(1).Value)
                        If foundType <> DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.RecipientNotOnISNoDbMatch Then
                            result.GetResult(klientId, klientAdrId, foundType)
                        Else
                            result.GetResult(foundType)
                        End If
                        result.Close()
                    Else
                        result.GetResult(DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.NoSupportedIsdsDbType)
                        result.Close()
                    End If
                    ' Progress advances here only for the Ok case.
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
            End Select
        End Sub
    End Class
#End Region
End Class
End Namespace
