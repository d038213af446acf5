' Finds messages of one data box whose delivery state changed in an optional date range, checks
' them against the database and downloads and stores fresh delivery info for those the database
' reports. Start writes the log header and launches ThrdWork, which first waits for
' ThrdDownloadInfo to fetch the change records, collapse them per message and verify them in
' batches through a stored procedure. When that leaves work, ThrdWork runs a producer and consumer
' pair: ThrdDownloadDelivery fetches each delivery and queues it, and ThrdStoreDelivery drains the
' queue into the database. The threads share the stop flags and the outcome fields (_opState,
' _opMessage, _opException), and ThrdWork reports the final result.
Imports Jallevex.DataBox2.Services
Imports System.Text


Namespace Workers
Partial Public Class DeliveryInfoOfChanges

    Implements IOperationWorker

#Region "Local definitions"
#End Region

#Region "Private declarations"
    ''' <summary>
    ''' Receives progress text, progress bar steps, the operation log and the final outcome. The
    ''' constructor registers this worker on it only when no worker is set yet.
    ''' </summary>
    Private WithEvents _interOp As InterOpObject
    Private _acct As ConfigRunningValues.ConfigRunningAccount
    ''' <summary>
    ''' ThrdDownloadInfo sets this on every exit path so that ThrdWork can continue. Being a
    ''' ManualResetEvent, a second Set leaves it signalled rather than failing.
    ''' </summary>
    Private _thrdDownloadARE As Threading.ManualResetEvent
    Private _thrdDownload As Threading.Thread
    Private _thrdWork As Threading.Thread
    Private _thrdDownloadDelivery As Threading.Thread
    Private _thrdDownloadDeliveryARE As Threading.ManualResetEvent
    Private _thrdStoreDelivery As Threading.Thread
    Private _thrdStoreDeliveryARE As Threading.ManualResetEvent
    ''' <summary>
    ''' Wakes the store thread when an item is queued, when downloading completes and when the
    ''' download thread fails. As an AutoResetEvent, several Sets before one WaitOne count as a
    ''' single wake-up, so the store thread must drain the whole queue each time.
    ''' </summary>
    Private _thrdStoreDeliveryQueueARE As Threading.AutoResetEvent
    ''' <summary>
    ''' Guards _storeQueue and _storeIsDownloadComplete, which the download and store threads both
    ''' touch.
    ''' </summary>
    Private _storeSyncObj As Object = New Object
    Private _storeQueue As Queue(Of DeliveryInfoInfo)
    Private _storeIsDownloadComplete As Boolean
    ''' <summary>
    ''' Set only by StopByUser. It decides whether the run is reported as cancelled and stops the
    ''' delivery download loop.
    ''' </summary>
    Private _callStop As Boolean
    ''' <summary>
    ''' Set by StopByUser and by failures in the download or store threads. It is what the
    ''' verification and store loops poll to end early.
    ''' </summary>
    Private _callStopInternal As Boolean
    ''' <summary>
    ''' Count of deliveries stored with an OK procedure state. ThrdWork copies it to the log as
    ''' RowsAffected.
    ''' </summary>
    Private _affectedRows As Integer
    Private _errStoreCnt As Integer
    ''' <summary>
    ''' Incremented for each row matched by the verification procedure across all batches, so within
    ''' a run it equals the number of items placed in _dlvrToDownload.
    ''' </summary>
    Private _infoByIdSpCount As Integer
    Private _fromDate As Nullable(Of Date)
    Private _toDate As Nullable(Of Date)
    Private _log As OperationLog
    ''' <summary>
    ''' Outcome shared by all threads. Any failure sets _opState to False, and ThrdWork reports
    ''' success only when it stays True and no user stop happened.
    ''' </summary>
    Private _opState As Boolean = True
    Private _opMessage As String = "OK"
    Private _opException As Exception = Nothing
    ''' <summary>
    ''' Set when ThrdDownloadInfo leaves nothing for the download and store phase, whether through
    ''' no changes, no matches, a stop or an error. ThrdWork then skips that phase.
    ''' </summary>
    Private _nothingToDo As Boolean
    ''' <summary>
    ''' Filled by ThrdDownloadInfo only when verification matched at least one item. Otherwise it
    ''' stays Nothing and _nothingToDo guards its use.
    ''' </summary>
    Private _dlvrToDownload As List(Of VerifiedItemInfo)
    ''' <summary>
    ''' Opened by ThrdDownloadInfo and used by ThrdDownloadExecuteResult for every batch.
    ''' ThrdDownloadInfo closes it in its Finally block.
    ''' </summary>
    Private _dbConnectorVerify As DatabaseConnector
#End Region

#Region "Constructor and finalizer"
    ''' <summary>
    ''' Both dates are optional and are passed unchanged to the change query.
    ''' </summary>
    Public Sub New(interOp As InterOpObject, dataBoxId As String, fromDate As Nullable(Of Date), toDate As Nullable(Of Date))
        Me._interOp = interOp
        Me._fromDate = fromDate
        Me._toDate = toDate

        Dim ex0 As Exception = Nothing
        Try
            ' ToArray()(0) throws when no enabled account matches the id. Any failure here is
            ' rethrown as an ArgumentException naming the id.
            _acct = ConfigRunningValues.GetEnabledAcctByDataBoxIds(New String() {dataBoxId}).ToArray()(0)
        Catch ex As Exception
            ex0 = ex
        End Try
        ' The original exception is dropped. Only the data box id reaches the caller.
        If ex0 IsNot Nothing Then
            Throw New ArgumentException("DataBoxId " & If(dataBoxId, "") & " nebyl nalezen.")
        End If

        ' An InterOpObject that already has a worker keeps it. This instance still uses it for
        ' messages and logging.
        If Me._interOp.Worker Is Nothing Then
            Me._interOp.Worker = Me
        End If
    End Sub

#End Region

#Region "Override methods"
#End Region

#Region "Worker methods"

    ''' <summary>
    ''' Returns as soon as the work thread starts, with fEx left untouched. fEx is set only when the
    ''' log header cannot be written, and then no thread is started. An unset date is shown as "---"
    ''' in the log header.
    ''' </summary>
    Public Sub Start(ByRef fEx As System.Exception) Implements IOperationWorker.Start
        Dim fromDateStr As String = If(Me._fromDate.HasValue, Me._fromDate.Value.ToString, "---")
        Dim toDateStr As String = If(Me._toDate.HasValue, Me._toDate.Value.ToString, "---")

        Me._log = OperationLog.CreateLog(Me._interOp.Core, "DeliveryInfoChanges")
        If Not Me._log.WriteBegin("DataBoxId: " & Me._acct.DataBoxId & " Od: " & fromDateStr & " Do: " & toDateStr) Then
            fEx = Me._log.LogException
            Exit Sub
        End If
        ' Assigned only after WriteBegin succeeds, so the interop object never holds a log whose
        ' header failed.
        Me._interOp.Log = Me._log

        Me._thrdWork = New Threading.Thread(AddressOf ThrdWork)
        ' A foreground thread, so the process stays alive until the whole operation finishes and
        ' WriteEnd has run.
        Me._thrdWork.IsBackground = False
        Me._thrdWork.Name = "DeliveryInfoChanges_Work"
        Me._thrdWork.Start()
    End Sub
    ''' <summary>
    ''' Only raises flags and changes the displayed state. It does not wait: each thread sees the
    ''' flags at its next check.
    ''' </summary>
    Friend Sub StopByUser() Implements IOperationWorker.StopByUser
        Me._interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "ISDS: Probíhá ukončení stahování uživatelem.")
        Me._callStop = True
        Me._callStopInternal = True
        Me._interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the phases in order: verification on ThrdDownloadInfo, then concurrent download and
    ''' store. The Finally block writes the log end and reports the outcome exactly once, whatever
    ''' happens in the phases.
    ''' </summary>
    Private Sub ThrdWork()
        Try
            Me._thrdDownloadARE = New Threading.ManualResetEvent(False)
            Me._thrdDownload = New Threading.Thread(AddressOf ThrdDownloadInfo)
            Me._thrdDownload.Name = "DeliveryInfoChanges_ISDSDownloadInfo_VerifyDB"
            Me._thrdDownload.IsBackground = False
            Me._interOp.WorkerBeginWork()
            Me._thrdDownload.Start()
            ' Blocks until ThrdDownloadInfo signals. That thread sets the event on every path,
            ' including its Finally block.
            Me._thrdDownloadARE.WaitOne()
            If Me._thrdDownloadARE IsNot Nothing Then
                Me._thrdDownloadARE.Close()
                Me._thrdDownloadARE = Nothing
            End If

            If Me._nothingToDo Then
            Else
                ' Each delivery advances the bar twice: once when downloaded and once when stored.
                ' A failed download advances it twice at once. For example, 3 deliveries give a
                ' maximum of 6.
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, CStr(Me._dlvrToDownload.Count * 2))

                ' The queue and both events exist before either thread starts, because both
                ' threads use them right away.
                Me._storeQueue = New Queue(Of DeliveryInfoInfo)
                Me._thrdStoreDeliveryQueueARE = New Threading.AutoResetEvent(False)
                Me._thrdStoreDelivery = New Threading.Thread(AddressOf ThrdStoreDelivery)
                Me._thrdStoreDelivery.Name = "DeliveryInfoChanges_StoreToDB"
                Me._thrdStoreDelivery.IsBackground = False
                Me._thrdStoreDeliveryARE = New Threading.ManualResetEvent(False)

                Me._thrdDownloadDelivery = New Threading.Thread(AddressOf ThrdDownloadDelivery)
                Me._thrdDownloadDelivery.Name = "DeliveryInfoChanges_ISDSDownloadDelivery"
                Me._thrdDownloadDelivery.IsBackground = False
                Me._thrdDownloadDeliveryARE = New Threading.ManualResetEvent(False)

                ' The queue event keeps a signal raised before the store thread reaches WaitOne,
                ' so the start order does not lose items.
                Me._thrdStoreDelivery.Start()
                Me._thrdDownloadDelivery.Start()

                ' Waits for the producer first, then for the consumer. The consumer ends only
                ' after it sees download completion or _callStopInternal, so waiting on both
                ' ensures every queued item is handled before reporting.
                Me._thrdDownloadDeliveryARE.WaitOne()
                If Me._thrdDownloadDeliveryARE IsNot Nothing Then
                    Me._thrdDownloadDeliveryARE.Close()
                    Me._thrdDownloadDeliveryARE = Nothing
                End If
                Me._thrdStoreDeliveryARE.WaitOne()
                If Me._thrdStoreDeliveryARE IsNot Nothing Then
                    Me._thrdStoreDeliveryARE.Close()
                    Me._thrdStoreDeliveryARE = Nothing
                End If
            End If

            Me._log.RowsAffected = Me._affectedRows
            ' Cancellation overrides the message set by the phases but keeps _opException. The
            ' reported state is then False because of _callStop.
            If Me._callStop Then
                Me._opMessage = "Operace přerušena uživatelem"
                Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, LoggerMsgIdEnum.OperationCanceledByUser, Me._opMessage, Nothing)
            End If
        Catch ex As Exception
            Me._opMessage = "Selhalo zpracování změnových doručenek odchozích zpráv."
            Me._opException = ex
            Me._log.OperationEventWrite(LoggerMsgTypeEnum.Critical, Me._opMessage, ex)
        Finally
            Me._log.WriteEnd(Me._opMessage)
            ' Success requires both no failure flag and no user stop.
            Me._interOp.WorkerFinishedWork(Me._opState AndAlso Not Me._callStop, Me._opMessage, Me._opException)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches change records, keeps the highest status per message, and asks the database in
    ''' batches which messages need new delivery info. The matches go to _dlvrToDownload, or
    ''' _nothingToDo is set. Every exit path signals _thrdDownloadARE.
    ''' </summary>
    Private Sub ThrdDownloadInfo()
        Dim conn As Connector = Nothing

        Dim result As List(Of Services.ISDSServices.WSDM_Info.tStateChangesRecord) = Nothing
        Dim exLocal As Exception = Nothing

        Try
            ' A stop before this point skips the remote call. result and exLocal then stay
            ' Nothing, and the check below exits.
            If Not Me._callStopInternal Then
                conn = New Connector(Me._acct)

                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování záznamů o změnách doručenek ze schránky " & Me._acct.Owner)
                ' Errors come back through exLocal rather than as an exception.
                result = Operations.Info_GetMessageStateChanges(conn, Me._fromDate, Me._toDate, exLocal)
                ' A failure to close the connection is ignored so that it does not mask the
                ' download result.
                Try
                    If conn IsNot Nothing Then conn.Close()
                Catch closeEx As Exception
                Finally
                    conn = Nothing
                End Try
                If exLocal Is Nothing Then
                    ' No changes is a normal outcome: the message is set but _opState stays True.
                    If result.Count = 0 Then
                        Me._opMessage = "Nebyla nalezena žádná změna ve schránce " & Me._acct.Owner
                        Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, Me._opMessage)
                        Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, Me._opMessage, Nothing)
                        Me._nothingToDo = True
                        Me._thrdDownloadARE.Set()
                        Exit Sub
                    End If
                    Dim opMsg As String = "Bylo staženo " & CStr(result.Count) & " záznamů změn doručenek ze schránky " & Me._acct.Owner
                    Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, opMsg, Nothing)
                    Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, opMsg)
                Else
                    Me._opException = exLocal
                    Me._opState = False
                    Me._opMessage = "Stažení informací o změnách doručenek skončilo chybou ISDS."
                    Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, Me._opMessage, exLocal)
                    Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, Me._opMessage)
                End If
            End If

            ' Or evaluates both sides. That is harmless here because neither side has side
            ' effects.
            If Me._callStopInternal Or exLocal IsNot Nothing Then
                Me._nothingToDo = True
                Me._thrdDownloadARE.Set()
                Exit Sub
            End If

            Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Příprava seznamu změn doručenek pro schránku " & Me._acct.Owner)

            ' Collapses repeated records to the highest status per message id. For example,
            ' records (A,5), (A,7), (B,3) give A→7 and B→3. Dictionary order then drives the
            ' batches below.
            Dim changes As New Dictionary(Of String, Integer)
            For Each stateChangeInfo As Services.ISDSServices.WSDM_Info.tStateChangesRecord In result
                If Not changes.ContainsKey(stateChangeInfo.dmID) Then
                    changes.Add(stateChangeInfo.dmID, stateChangeInfo.dmMessageStatus)
                Else
                    If changes(stateChangeInfo.dmID) < stateChangeInfo.dmMessageStatus Then
                        changes(stateChangeInfo.dmID) = stateChangeInfo.dmMessageStatus
                    End If
                End If
            Next

            Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bude ověřeno " & CStr(changes.Count) & " záznamů změn doručenek oproti databázi.", Nothing)


            Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Přihlašování k databázi.")

            ' Kept in a field because ThrdDownloadExecuteResult uses it for each batch.
            Me._dbConnectorVerify = New DatabaseConnector(Me._interOp.Core)
            Dim ex As Exception = Nothing
            Me._dbConnectorVerify.Connect(ex)
            If ex IsNot Nothing Then
                Me._opException = ex
                Me._opMessage = "Selhalo připojení k databázi"
                Me._opState = False
                Me._log.OperationEventWrite(LoggerMsgTypeEnum.Critical, Me._opMessage, ex)
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, Me._opMessage)
                Me._nothingToDo = True
                Me._thrdDownloadARE.Set()
                Exit Sub
            End If

            Dim records As List(Of VerifiedItemInfo) = Nothing
            Dim verified As New List(Of VerifiedItemInfo)
            Dim actualCount As Integer = 0
            Dim sumCount As Integer = 0
            ' Sends ids in batches of 1000. For example, 2500 changes give calls after 1000 and
            ' 2000 items in the loop, and a final call with 500 after it, with progress 1000/2500,
            ' 2000/2500, 2500/2500. Each batch gets a fresh records list when actualCount is back
            ' to 0.
            For Each verifyItem As KeyValuePair(Of String, Integer) In changes
                ' ex holds the failure of the previous batch call, so a failed batch stops the
                ' loop before the next item.
                If Me._callStopInternal Or ex IsNot Nothing Then
                    If Me._dbConnectorVerify IsNot Nothing Then
                        Me._dbConnectorVerify.Close()
                    End If
                    Me._nothingToDo = True
                    Me._thrdDownloadARE.Set()
                    Exit Sub
                End If

                If actualCount = 0 Then
                    records = New List(Of VerifiedItemInfo)
                End If
                ' The status is stored as a string. GetSerializedStringFromRecords converts it
                ' back with CInt.
                records.Add(New VerifiedItemInfo With {.DataBoxId = Me._acct.DataBoxId, .dmID = verifyItem.Key, .dmMessageStatus = CStr(verifyItem.Value)})
                actualCount += 1
                If actualCount = 1000 Then
                    sumCount += actualCount
                    Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ověřování doručenek v databázi (" & CStr(sumCount) & "/" & CStr(changes.Count) & ")")
                    ThrdDownloadExecuteResult(Me._acct.DataBoxId, records, verified, ex)
                    actualCount = 0
                End If
            Next

            If Me._callStopInternal Or ex IsNot Nothing Then
                If Me._dbConnectorVerify IsNot Nothing Then
                    Me._dbConnectorVerify.Close()
                End If
                Me._nothingToDo = True
                Me._thrdDownloadARE.Set()
                Exit Sub
            End If

            ' Sends the leftover batch smaller than 1000. It is skipped when the count was an
            ' exact multiple of 1000, since that batch was already sent in the loop.
            If actualCount <> 0 Then
                sumCount += actualCount
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ověřování doručenek v databázi (" & CStr(sumCount) & "/" & CStr(changes.Count) & ")")
                ThrdDownloadExecuteResult(Me._acct.DataBoxId, records, verified, ex)
            End If

            If Me._callStopInternal Or ex IsNot Nothing Then
                If Me._dbConnectorVerify IsNot Nothing Then
                    Me._dbConnectorVerify.Close()
                End If
                Me._nothingToDo = True
                Me._thrdDownloadARE.Set()
                Exit Sub
            End If

            ' No match means the database needs nothing. This is reported as success, and
            ' _dlvrToDownload stays Nothing.
            If verified.Count = 0 Then
                Me._opMessage = "Není zapotřebí stahovat doručenky. Doručenky za zadané období jsou aktuální."
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, Me._opMessage)
                Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, Me._opMessage, Nothing)
                Me._nothingToDo = True
            Else
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Bude staženo " & CStr(Me._infoByIdSpCount) & " doručenek.")
                Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bude staženo " & CStr(verified.Count) & " doručenek.", Nothing)
                Me._dlvrToDownload = verified
            End If

        Catch ex As Exception
            Me._opException = ex
            Me._opMessage = "Selhalo stahování změnových doručenek odchozíh zpráv."
            Me._opState = False
            Me._log.OperationEventWrite(LoggerMsgTypeEnum.Critical, Me._opMessage, ex)
            Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, Me._opMessage)
            Me._nothingToDo = True
        Finally
            ' On early exits the connection may already have been closed above, so Close can run
            ' twice on those paths.
            If Me._dbConnectorVerify IsNot Nothing Then
                Me._dbConnectorVerify.Close()
            End If
            ' An early exit has already set the event, and ThrdWork may have closed it since.
            If Me._thrdDownloadARE IsNot Nothing Then
                Try
                    Me._thrdDownloadARE.Set()
                Catch setEx As Exception
                End Try
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Verifies one batch. It serializes the ids and statuses, calls DataboxDeliveryInfoByIdsSp
    ''' with a 60-second timeout, and appends to result each item whose id comes back in column 0.
    ''' Column 1 is stored as InDbTable. A non-OK procedure state returns its exception in fex and
    ''' adds nothing.
    ''' </summary>
    Private Sub ThrdDownloadExecuteResult(databoxId As String, records As List(Of VerifiedItemInfo), result As List(Of VerifiedItemInfo), ByRef fex As Exception)
        fex = Nothing
        ' Keyed by dmID so that returned rows can be matched back to their items. The ids are
        ' unique because they come from the changes dictionary keys.
        Dim recordsDict As New Dictionary(Of String, VerifiedItemInfo)(records.Count)
        For Each item In records
            recordsDict.Add(item.dmID, item)
        Next
        Dim serializedString As String = GetSerializedStringFromRecords(records)
        Dim verifiedItem As VerifiedItemInfo
        Dim spResult As DataConnector.DataConnector.Results.StmtStoredProcedureResult = Me._dbConnectorVerify.ExecuteSP("DataboxDeliveryInfoByIdsSp", DataConnector.DataConnector.SqlParamValue.CreateParams(databoxId, serializedString), False, 60, Me._interOp)
        ' Events are logged even when the procedure completes. Only a state other than OK
        ' fails the batch.
        If spResult.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK OrElse spResult.Events.Count > 0 Then
            Me._log.OperationEventWrite("SP:DataboxDeliveryInfoByIdsSp", spResult)
            If spResult.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK Then
                fex = spResult.Exception
                Exit Sub
            End If
        End If
        ' Only the first result set is read. Ids the procedure returns that are not in this batch
        ' are ignored.
        If spResult.Results.Count > 0 Then
            For Each row In spResult.Results(0).Data
                If recordsDict.ContainsKey(CStr(row(0))) Then
                    verifiedItem = recordsDict(CStr(row(0)))
                    Me._infoByIdSpCount += 1
                    verifiedItem.InDbTable = CStr(row(1))
                    result.Add(verifiedItem)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Joins the items with ";". Each entry is the dmID followed directly by the status number,
    ''' with no separator between them, and status 10 is written as 0. For example, ("A1","7") and
    ''' ("B2","10") give "A17;B20". CInt throws if a status is not numeric, and an empty list gives
    ''' an empty string.
    ''' </summary>
    Friend Shared Function GetSerializedStringFromRecords(records As List(Of VerifiedItemInfo)) As String
        Dim sb As New StringBuilder
        Dim first As Boolean
        Dim intStatus As Integer
        For Each item In records
            ' first starts False and marks the first item: no separator goes before it.
            If Not first Then
                first = True
            Else
                sb.Append(";")
            End If
            intStatus = CInt(item.dmMessageStatus)
            If intStatus = 10 Then
                intStatus = 0
            End If
            sb.Append(item.dmID).Append(intStatus.ToString)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Producer. It uses one connection for all items, downloads each verified delivery and queues
    ''' it for the store thread. A failed item is logged and skipped. It always signals
    ''' _thrdDownloadDeliveryARE when done.
    ''' </summary>
    Private Sub ThrdDownloadDelivery()
        Dim conn As Connector = Nothing

        Dim actualCount As Integer = Me._dlvrToDownload.Count
        Dim beforeDownloadCnt As Integer = 0

        Try
            conn = New Connector(Me._acct)
            For Each itemToDownload As VerifiedItemInfo In Me._dlvrToDownload
                ' Only the user stop flag is checked here. Items already queued are still handed
                ' to the store thread.
                If Me._callStop Then
                    Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování doručenek bylo přerušeno uživatelem.")
                    Exit For
                End If
                ' Counts attempts, failed ones included, so the final "downloaded" count can
                ' exceed the number actually queued.
                beforeDownloadCnt += 1
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování doručenky (" & CStr(beforeDownloadCnt) & "/" & CStr(actualCount) & ")")

                Dim ex As Exception
                Dim itemInfo As DeliveryInfo = Operations.Info_GetDeliveryInfo(conn, itemToDownload.dmID, True, ex)
                ' A failed item will never be stored, so both of its progress steps are added here
                ' to keep the bar's maximum reachable.
                If ex IsNot Nothing Then
                    Me._log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Doručenka " & itemToDownload.dmID, ex)
                    Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    Continue For
                End If
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)

                'Uložit do zásobníku
                ThrdStoreAddToQueue(New DeliveryInfoInfo With {.DataBoxId = itemToDownload.DataBoxId, .InDbTable = itemToDownload.InDbTable, .MsgId = itemToDownload.dmID, .DeliveryInfo = itemInfo})
            Next

            'Předání dokončení stahování informací z ISDS do
            ThrdStoreResultComplete()

            If Not Me._callStop Then
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Bylo staženo " & CStr(beforeDownloadCnt) & " doručenek.")
            End If
            Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo staženo " & CStr(beforeDownloadCnt) & " doručenek.", Nothing)

            If conn IsNot Nothing Then
                conn.Close()
            End If
        Catch ex As Exception
            Try
                If conn IsNot Nothing Then conn.Close()
            Catch closeEx As Exception
            End Try
            Me._opMessage = "Selhalo stahování doručenky odchozí zprávy."
            Me._opException = ex
            Me._opState = False
            Me._callStopInternal = True
            Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, Me._opMessage)
            Me._log.OperationEventWrite(LoggerMsgTypeEnum.Critical, Me._opMessage, ex)
            Me._thrdStoreDeliveryQueueARE.Set()
        Finally
            ' Signalled on every path, so ThrdWork's first wait always returns.
            Me._thrdDownloadDeliveryARE.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Enqueue and signal happen under the same lock that the consumer uses to read the queue and
    ''' the completion flag.
    ''' </summary>
    Private Sub ThrdStoreAddToQueue(item As DeliveryInfoInfo)
        SyncLock Me._storeSyncObj
            Me._storeQueue.Enqueue(item)
            Me._thrdStoreDeliveryQueueARE.Set()
        End SyncLock
    End Sub
    ''' <summary>
    ''' Marks the end of production. The consumer leaves its outer loop once it has seen this flag
    ''' with an empty queue.
    ''' </summary>
    Private Sub ThrdStoreResultComplete()
        SyncLock Me._storeSyncObj
            Me._storeIsDownloadComplete = True
            Me._thrdStoreDeliveryQueueARE.Set()
        End SyncLock
    End Sub
    ''' <summary>
    ''' Consumer. It opens its own database connection, waits for a signal, then drains the queue
    ''' one item at a time through StoreDeliveryInfoToDB. It repeats until the queue is empty and
    ''' the producer has reported completion, or until _callStopInternal is set. Store errors are
    ''' counted and do not stop the loop.
    ''' </summary>
    Private Sub ThrdStoreDelivery()
        Dim queueCount As Integer
        Dim storeItem As DeliveryInfoInfo = Nothing
        Dim storeComplete As Boolean
        Dim storeCount As Integer = 0
        Try
            Dim dbConnector As New DatabaseConnector(Me._interOp.Core)
            Dim ex As Exception = Nothing
            dbConnector.Connect(ex)
            ' On connect failure, Exit Sub still runs the Finally block, so the event is set
            ' twice. That is harmless for a ManualResetEvent.
            If ex IsNot Nothing Then
                Me._opMessage = "Selhalo připojení k databázi."
                Me._opException = ex
                Me._opState = False
                Me._callStopInternal = True
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo přerušeno z důvodu selhání připojení k databázi.")
                Me._log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo připojení k databázi.", ex)
                Me._thrdStoreDeliveryARE.Set()
                Exit Sub
            End If

            Do
                Me._thrdStoreDeliveryQueueARE.WaitOne()

                ' A stop aborts without draining, so queued items are dropped.
                If Me._callStopInternal Then Exit Do

                Do
                    If Me._callStopInternal Then Exit Do

                    storeItem = Nothing
                    ' The count and the completion flag are read under the same lock. If
                    ' completion is seen after the last item was taken, the outer condition is
                    ' false and the loop ends. Otherwise the completion Set wakes the thread once
                    ' more.
                    SyncLock Me._storeSyncObj
                        queueCount = Me._storeQueue.Count
                        If queueCount > 0 Then
                            storeItem = Me._storeQueue.Dequeue
                            ' queueCount then reflects the items still waiting after this dequeue,
                            ' which feeds the outer loop condition.
                            queueCount -= 1
                        End If
                        If Me._storeIsDownloadComplete Then storeComplete = True
                    End SyncLock

                    If storeItem IsNot Nothing Then
                        If Me._callStopInternal Then Exit Do
                        storeCount += 1
                        Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenky ke zprávě " & storeItem.MsgId & " (" & CStr(storeCount) & ").")
                        ex = Nothing
                        StoreDeliveryInfoToDB(storeItem, dbConnector, ex)
                        ' The second progress step for this delivery. It is added whether or not
                        ' the store succeeded.
                        Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                        If ex IsNot Nothing Then
                            Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Nastala chyba při ukládání doručenky ke zprávě " & storeItem.MsgId & " (" & CStr(storeCount) & ").")
                        Else
                            Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Doručenka ke zprávě " & storeItem.MsgId & " byla uložena (" & CStr(storeCount) & ").")
                        End If
                    End If
                Loop While storeItem IsNot Nothing
                If Me._callStopInternal Then Exit Do

            Loop While queueCount > 0 Or Not storeComplete

            If dbConnector IsNot Nothing Then
                Try
                    dbConnector.Close()
                Catch ex2 As Exception
                    'Chyba uzavření připojení nemá vliv
                End Try
            End If

            ' The user stop is checked before _callStopInternal because StopByUser sets both
            ' flags.
            If Me._callStop Then
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo ukončeno uživatelem.")
            ElseIf Me._callStopInternal Then
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo přerušeno z důvodu chyby.")
            Else
                Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo úspěšně dokončeno (" & CStr(Me._affectedRows) & " doručenek).")
            End If
            Me._log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo uloženo " & CStr(Me._affectedRows) & " doručenek.", Nothing)
            ' Replaces the final message with the failure count but leaves _opState True, so
            ' partial store failures are still reported as success.
            If Me._errStoreCnt > 0 Then
                Me._opMessage = CStr(Me._errStoreCnt) & " doručenek nebylo uloženo z důvodu chyby."
                If Not Me._callStop Then
                    Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, Me._opMessage)
                End If
                Me._log.OperationEventWrite(LoggerMsgTypeEnum.Warning, Me._opMessage, Nothing)
            End If
        Catch ex As Exception
            Me._opMessage = "Selhalo ukládání změnových doručenek odchozíh zpráv."
            Me._opException = ex
            Me._opState = False
            Me._callStopInternal = True
            Me._interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Selhalo ukládání změnových doručenek odchozíh zpráv.")
            Me._log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo ukládání změnových doručenek odchozíh zpráv.", ex)
        Finally
            ' The null check and the swallowed exception let this Set run harmlessly after the
            ' connect-failure path has already set the event.
            If Me._thrdStoreDeliveryARE IsNot Nothing Then
                Try
                    Me._thrdStoreDeliveryARE.Set()
                Catch setEx As Exception
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores one delivery through DataboxDeliveryInfoStoreSp with a 60-second timeout. It counts
    ''' the result in _affectedRows or _errStoreCnt. Only the store thread calls it, so those
    ''' counters are updated from one thread.
    ''' </summary>
    Private Sub StoreDeliveryInfoToDB(result As DeliveryInfoInfo, dbConnector As DatabaseConnector, ByRef fEx As Exception)
        fEx = Nothing

        Dim serializedEvents As String = Fncs.GetSerializedEvents(result.DeliveryInfo.Events)
        Dim spResult As DataConnector.DataConnector.Results.StmtStoredProcedureResult
        Dim acceptanceTime As Nullable(Of Date)
        ' Drops the milliseconds from the time. For example, 10:15:30.457 becomes 10:15:30.000. An
        ' unset time stays Nothing and is passed as such.
        If result.DeliveryInfo.AcceptanceTime.HasValue Then acceptanceTime = result.DeliveryInfo.AcceptanceTime.Value.AddMilliseconds(-1 * result.DeliveryInfo.AcceptanceTime.Value.Millisecond)
        Dim deliveryTime As Nullable(Of Date)
        If result.DeliveryInfo.DeliveryTime.HasValue Then deliveryTime = result.DeliveryInfo.DeliveryTime.Value.AddMilliseconds(-1 * result.DeliveryInfo.DeliveryTime.Value.Millisecond)
        ' The parameter order must match the procedure: box, message id, table, the two times,
        ' hash algorithm and value, timestamp, status, signature, then the serialized events.
        spResult = dbConnector.ExecuteSP("DataboxDeliveryInfoStoreSp", DataConnector.DataConnector.SqlParamValue.CreateParams(
                                         result.DataBoxId, result.MsgId, result.InDbTable, acceptanceTime, deliveryTime,
                                         result.DeliveryInfo.HashAlgorithm, result.DeliveryInfo.HashValue,
                                         result.DeliveryInfo.QTimestamp, result.DeliveryInfo.MessageStatus, result.DeliveryInfo.Signature,
                                         serializedEvents), True, 60, Me._interOp)
        ' Procedure events are logged even on success. Only a non-OK state counts as a failure.
        If spResult.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK OrElse spResult.Events.Count > 0 Then
            Me._log.OperationEventWrite("SP:DataboxDeliveryInfoStoreSp", spResult)
            If spResult.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK Then
                fEx = spResult.Exception
                Me._errStoreCnt += 1
                Exit Sub
            End If
        End If
        Me._affectedRows += 1
    End Sub

#End Region

#Region "Private classes"
    ''' <summary>
    ''' One message to verify. dmMessageStatus holds its highest change status as text, and
    ''' InDbTable is filled from the verification result.
    ''' </summary>
    Friend Class VerifiedItemInfo
        Public Property InDbTable As String
        Public Property dmID As String
        Public Property dmMessageStatus As String
        Public Property DataBoxId As String
    End Class
    ''' <summary>
    ''' One downloaded delivery on its way from the download thread to the store thread, with the
    ''' table name taken from verification.
    ''' </summary>
    Friend Class DeliveryInfoInfo
        Public Property DataBoxId As String
        Public Property DeliveryInfo As DeliveryInfo
        Public Property MsgId As String
        Public Property InDbTable As String

    End Class
#End Region

End Class
End Namespace
