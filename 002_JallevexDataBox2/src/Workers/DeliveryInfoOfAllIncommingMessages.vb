' Downloads the list of received messages for one enabled data box account, optionally within a
' date range. It then checks that list against the database in batches of 250 to find which
' delivery receipts are still needed, downloads those receipts and stores them through stored
' procedures. Start launches a foreground coordinator thread. That thread first runs the
' list-and-verify thread and waits on its event. It then starts a store consumer and a download
' producer, which share a locked queue and an AutoResetEvent, and waits for both to finish. Two
' flags carry stop requests across the threads: _callStop for a user stop, and _callStopInternal
' for a user stop or a fatal error. The outcome collected in _opState, _opMessage and _opException
' is reported once, from the Finally block of ThrdWork.
Imports System.Threading
Imports Jallevex.DataBox2.Services
Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Info
Imports DataConnector.DataConnector
Imports DataConnector.DataConnector.Results

Namespace Workers
Partial Public Class DeliveryInfoOfAllIncommingMessages
    Implements IOperationWorker

    ''' <summary>
    ''' Shared with the host for progress messages and state changes; the constructor registers this
    ''' worker on it when no worker is set yet.
    ''' </summary>
    Private WithEvents _interOp As InterOpObject
    Private _acct As ConfigRunningValues.ConfigRunningAccount

    ''' <summary>
    ''' Manual-reset event that ThrdDownloadInfo sets on every exit path, so ThrdWork can never
    ''' block on it forever; ThrdWork closes it and sets the field to Nothing after waking.
    ''' </summary>
    Private _thrdDownloadARE As ManualResetEvent  'Po dokončení stahování seznamu příchozích zpráv
    Private _thrdDownload As Thread               'Vlákno pro stahování seznamu příchozích zpráv
    Private _thrdWork As Thread                   'Hlavní vlákno práce

    ''' <summary>
    ''' Download thread, store thread and their completion events, all used only when verification
    ''' leaves receipts to fetch; each thread sets its ManualResetEvent in its Finally block or
    ''' error exit.
    ''' </summary>
    Private _thrdDownloadDelivery As Thread
    Private _thrdDownloadDeliveryARE As ManualResetEvent
    Private _thrdStoreDelivery As Thread
    Private _thrdStoreDeliveryARE As ManualResetEvent
    ''' <summary>
    ''' Auto-reset event that wakes the store thread. One Set can stand for several enqueued items,
    ''' so the consumer drains the whole queue on each wake.
    ''' </summary>
    Private _thrdStoreDeliveryQueueARE As AutoResetEvent
    ''' <summary>
    ''' Lock that guards _storeQueue and _storeIsDownloadComplete together, so the consumer reads
    ''' the queue count and the completion flag as one consistent pair.
    ''' </summary>
    Private _storeSyncObj As New Object
    Private _storeQueue As Queue(Of DeliveryInfoInfo)
    Private _storeIsDownloadComplete As Boolean

    Private _callStop As Boolean                  'Voláno ukončení práce uživatelem
    ''' <summary>
    ''' Read by the verification loop and the store loop; StopByUser and the fatal error paths set
    ''' it, so a user stop also halts storing.
    ''' </summary>
    Private _callStopInternal As Boolean          'Pokud nastane fatální chyba, parametr se nastavuje na True

    ''' <summary>
    ''' Written only by the store thread; ThrdWork reads it into the log after waiting on the store
    ''' event.
    ''' </summary>
    Private _affectedRows As Integer              'Počet ovlivněných řádků při ukládání

    Private _errStoreCnt As Integer               'Počet nepovedených uložení doručenek do databáze
    Private _partResult As ListOfReceivedMessagesPartialResult 'Dílčí výsledek stahování seznamu zpráv
    ''' <summary>
    ''' Counts the rows matched by the verification procedure across all batches; shown to the user
    ''' as the number of receipts to download.
    ''' </summary>
    Private _infoByIdSpCount As Integer

    Private _fromDate As Date?
    Private _toDate As Date?
    Private _log As OperationLog                  'Log

    ''' <summary>
    ''' Written by several threads, so the last failure to write these three fields decides what
    ''' WorkerFinishedWork reports.
    ''' </summary>
    Private _opState As Boolean = True            'Stav celé operace - pokud False, pak došlo alespoň k jedné chybě
    Private _opMessage As String = "OK"           'Základní informační text operace
    Private _opException As Exception = Nothing
    ''' <summary>
    ''' Set when there is nothing left for phase two, whether the list is empty, everything is
    ''' current, or a stop or error occurred; ThrdWork then skips the download and store threads.
    ''' </summary>
    Private _nothingToDo As Boolean
    ''' <summary>
    ''' Assigned only when verification finds at least one receipt to fetch; ThrdWork reads it only
    ''' when _nothingToDo is False.
    ''' </summary>
    Private _dlvrToDownload As List(Of VerifiedItemInfo)
    Private _dbConnectorVerify As DatabaseConnector
    Private _organizationUnitNumber As String
    Private _messageStatus As String
    ''' <summary>
    ''' Nothing means no filter; an empty list filters out every message, which leads to the
    ''' nothing-to-do path.
    ''' </summary>
    Private _allowedDataMessagesIDs As List(Of String)

    Public Sub New(interOp As InterOpObject, dataBoxId As String, fromDate As Date?, toDate As Date?, organizationUnitNumber As String, messageStatus As String, Optional allowedDataMessagesIDs As List(Of String) = Nothing)
        _interOp = interOp
        _fromDate = fromDate
        _toDate = toDate
        _organizationUnitNumber = organizationUnitNumber
        _messageStatus = messageStatus
        _allowedDataMessagesIDs = allowedDataMessagesIDs

        ' An empty account result makes the (0) index throw. Any such failure becomes an
        ' ArgumentException naming the data box id, and the original exception is not passed on.
        Dim ex As Exception = Nothing
        'Načtení účtu pro výpis
        Try
            _acct = ConfigRunningValues.GetEnabledAcctByDataBoxIds(dataBoxId).ToArray()(0)
        Catch lex As Exception
            ex = lex
        End Try
        If Not ex Is Nothing Then
            Throw New ArgumentException("DataBoxId " & If(dataBoxId Is Nothing, "", dataBoxId) & " nebyl nalezen.")
        End If

        ' Registers itself only if the shared object has no worker yet, so an existing
        ' registration is kept.
        If _interOp.Worker Is Nothing Then _interOp.Worker = Me
    End Sub

    ''' <summary>
    ''' Date bounds are only formatted for the log header. If writing the log start fails, the log's
    ''' exception goes back through fEx and no thread is started.
    ''' </summary>
    Public Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start
        Dim fromDateStr As String
        If _fromDate.HasValue Then fromDateStr = _fromDate.Value.ToString Else fromDateStr = "---"
        Dim toDateStr As String
        If _toDate.HasValue Then toDateStr = _toDate.Value.ToString Else toDateStr = "---"

        _log = OperationLog.CreateLog(_interOp.Core, "DeliveryInfoOfAllIncommingMessages")
        If Not _log.WriteBegin("DataBoxId: " & _acct.DataBoxId & " Od: " & fromDateStr & " Do: " & toDateStr) Then
            fEx = _log.LogException
            Exit Sub
        End If
        ' Publishes the log on the shared object before the work thread starts, so the worker
        ' threads and the host write to the same log.
        _interOp.Log = _log

        _thrdWork = New Thread(AddressOf ThrdWork)
        ' Foreground thread, so the process keeps running until the operation has reported its
        ' end.
        _thrdWork.IsBackground = False
        _thrdWork.Name = "DeliveryInfoOfAllIncommingMessages_Work"
        _thrdWork.Start()
    End Sub

    ''' <summary>
    ''' Sets both stop flags and forwards the stop to the partial result, so list paging halts at
    ''' its next PartDownloaded callback and the verify, download and store loops end at their next
    ''' check.
    ''' </summary>
    Friend Sub StopByUser()
        _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "ISDS: Probíhá ukončení stahování uživatelem.")
        _callStop = True
        _callStopInternal = True
        If Not _partResult Is Nothing Then _partResult.CallStop()
        _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)
    End Sub
    Private Sub IOperationWorker_StopByUser() Implements IOperationWorker.StopByUser
        StopByUser()
    End Sub

    ''' <summary>
    ''' Runs the phases in order: list and verify on one thread, then parallel download and store.
    ''' It blocks on each phase's event and always reports completion from its Finally block.
    ''' </summary>
    Private Sub ThrdWork()
        Try

            ' Created before the list thread starts, so StopByUser can reach it as soon as it is
            ' assigned.
            _partResult = New ListOfReceivedMessagesPartialResult(_interOp)
            _thrdDownloadARE = New ManualResetEvent(False)
            _thrdDownload = New Thread(AddressOf ThrdDownloadInfo)
            _thrdDownload.Name = "DeliveryInfoOfAllIncommingMessages_ISDSDownloadInfo_VerifyDB"
            _thrdDownload.IsBackground = False
            _interOp.WorkerBeginWork()
            _thrdDownload.Start()
            ' Blocks until ThrdDownloadInfo signals. That thread's Finally sets the event only
            ' while the field is not Nothing, which protects against a set after the close below.
            _thrdDownloadARE.WaitOne()

            If Not _thrdDownloadARE Is Nothing Then
                _thrdDownloadARE.Close()
                _thrdDownloadARE = Nothing
            End If

            ' When _nothingToDo is set, phase two is skipped and control goes straight to the log
            ' and the final report.
            If _nothingToDo Then
            Else
                ' Each receipt advances the bar twice, once when downloaded and once when stored;
                ' with 5 receipts the maximum is 10.
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, CStr(_dlvrToDownload.Count * 2))

                _storeQueue = New Queue(Of DeliveryInfoInfo)
                _thrdStoreDeliveryQueueARE = New AutoResetEvent(False)
                _thrdStoreDelivery = New Thread(AddressOf ThrdStoreDelivery) 'Uložení stažených doručenek do databáze
                _thrdStoreDelivery.Name = "DeliveryInfoOfAllIncommingMessages_StoreToDB"
                _thrdStoreDelivery.IsBackground = False

                _thrdStoreDeliveryARE = New ManualResetEvent(False)
                _thrdDownloadDelivery = New Thread(AddressOf ThrdDownloadDelivery) 'Stahování doručenek z ISDS
                _thrdDownloadDelivery.Name = "DeliveryInfoOfAllIncommingMessages_ISDSDownloadDelivery"
                _thrdDownloadDelivery.IsBackground = False
                _thrdDownloadDeliveryARE = New ManualResetEvent(False)

                ' The consumer is started before the producer so it is already waiting when the
                ' first item is queued; ThrdWork then waits for the download event first and the
                ' store event second.
                _thrdStoreDelivery.Start()
                _thrdDownloadDelivery.Start()
                _thrdDownloadDeliveryARE.WaitOne()
                If Not _thrdDownloadDeliveryARE Is Nothing Then
                    _thrdDownloadDeliveryARE.Close()
                    _thrdDownloadDeliveryARE = Nothing
                End If
                _thrdStoreDeliveryARE.WaitOne()
                If Not _thrdStoreDeliveryARE Is Nothing Then
                    _thrdStoreDeliveryARE.Close()
                    _thrdStoreDeliveryARE = Nothing
                End If
            End If

            ' Holds the number of receipts stored successfully, taken from StoreDeliveryInfoToDB's
            ' counter.
            _log.RowsAffected = _affectedRows

            If _callStop Then
                _opMessage = "Operace přerušena uživatelem"
                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, LoggerMsgIdEnum.OperationCanceledByUser, _opMessage, Nothing)
            End If

        Catch fex As Exception
            _opMessage = "Selhalo zpracování doručenek příchozích zpráv."
            _opException = fex
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, fex)

        Finally
            _log.WriteEnd(_opMessage)
            ' Success requires that no phase cleared _opState and that the user did not stop the
            ' operation.
            _interOp.WorkerFinishedWork(_opState AndAlso Not _callStop, _opMessage, _opException)
        End Try
    End Sub

    ''' <summary>
    ''' Phase one: fetches the full received-message list, applies the optional id filter, and
    ''' verifies the remaining items against the database in batches. It leaves the result in
    ''' _dlvrToDownload or sets _nothingToDo. Every return path signals _thrdDownloadARE.
    ''' </summary>
    Private Sub ThrdDownloadInfo()
        Try

            Dim ex As Exception = Nothing
            Dim conn As Connector = Nothing
            Dim lstDeliveryInfo As List(Of tRecord) = Nothing
            If Not _callStopInternal Then
                'Stahování seznamu přijatých zpráv z ISDS
                conn = New Connector(_acct)

                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování seznamu přijatých zpráv ze systému Contoso pro DS " & _acct.Owner)
                ' Blocks while the partial result gathers pages; afterwards its Ex and Result
                ' properties hold the outcome.
                Operations.Info_GetListOfReceivedMessages(conn, _partResult, _fromDate, _toDate, _organizationUnitNumber, _messageStatus)
                Try
                    ' A failure while closing the connection is ignored so it cannot hide the
                    ' outcome of the list download.
                    If Not conn Is Nothing Then conn.Close()
                Catch lex As Exception
                Finally
                    conn = Nothing
                End Try
                ' A user stop during paging ends phase one without examining the partial list.
                If _callStop Then
                    _nothingToDo = True
                    _thrdDownloadARE.Set()
                    Exit Sub
                End If
                ex = _partResult.Ex
                lstDeliveryInfo = _partResult.Result
                ' Filtering happens before the empty check, so a filter that matches nothing is
                ' reported as an empty list.
                If _allowedDataMessagesIDs IsNot Nothing Then
                    lstDeliveryInfo = lstDeliveryInfo.Where(Function(x) _allowedDataMessagesIDs.Contains(x.dmID)).ToList
                End If

                If ex Is Nothing Then
                    If lstDeliveryInfo.Count = 0 Then
                        _opMessage = "Nebyla nalezen žádný záznam v seznamu přijatých zpráv ve schránce " & _acct.Owner
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                        _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, Nothing)
                        _nothingToDo = True
                        _thrdDownloadARE.Set()
                        Exit Sub
                    End If
                    Dim stat As String = "Bylo staženo " & lstDeliveryInfo.Count & " záznamů seznamu přijatých zpráv ze schránky " & _acct.Owner
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Info, stat, Nothing)
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, stat)
                Else
                    ' Records the service error but does not exit here; the combined check below
                    ' ends the phase.
                    _opException = ex
                    _opState = False
                    _opMessage = "Stažení seznamu přijatých zpráv skončilo chybou ISDS."
                    If Not ex Is Nothing Then _opMessage &= " " & ex.Message
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, ex)
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                End If

            End If

            If _callStopInternal Or Not ex Is Nothing Then
                _nothingToDo = True
                _thrdDownloadARE.Set()
                Exit Sub
            End If

            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bude ověřeno " & lstDeliveryInfo.Count & " záznamů přijatých zpráv oproti databázi.", Nothing)

            'Oveření, které doručenky bude nutné stáhnout
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Přihlašování k databázi.")
            ' Verification uses its own database connection, separate from the one the store
            ' thread opens later.
            _dbConnectorVerify = New DatabaseConnector(_interOp.Core)
            _dbConnectorVerify.Connect(ex)

            If Not ex Is Nothing Then
                _opException = ex
                _opMessage = "Selhalo připojení k databázi"
                _opState = False
                _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                _nothingToDo = True
                _thrdDownloadARE.Set()
                Exit Sub
            End If

            Dim toBeDownload As New List(Of VerifiedItemInfo)
            Dim records As List(Of VerifiedItemInfo) = Nothing
            Dim verifyCount As Integer
            Dim sumCount As Integer

            ' Builds batches of 250 and calls the procedure for each full batch. For 600 records,
            ' two calls run inside the loop (progress 250, then 500) and the last 100 go out after
            ' it (progress 600).
            For Each itm As tRecord In lstDeliveryInfo
                ' Checked before each item, so a stop or a failed batch ends verification at the
                ' next item.
                If _callStopInternal Or Not ex Is Nothing Then
                    If Not _dbConnectorVerify Is Nothing Then
                        _dbConnectorVerify.Close()
                    End If

                    _nothingToDo = True
                    _thrdDownloadARE.Set()
                    Exit Sub
                End If
                ' A fresh list is started after each sent batch, so each procedure call gets only
                ' its own items.
                If verifyCount = 0 Then
                    records = New List(Of VerifiedItemInfo)
                End If
                records.Add(New VerifiedItemInfo With {.DataBoxId = _acct.DataBoxId, .dmID = itm.dmID, .dmMessageStatus = itm.dmMessageStatus})
                verifyCount = verifyCount + 1
                If verifyCount = 250 Then
                    sumCount = sumCount + verifyCount
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ověřování seznamu přijatých zpráv v databázi (" & sumCount & "/" & lstDeliveryInfo.Count & ")")
                    ThrdDownloadExecuteResult(_acct.DataBoxId, records, toBeDownload, ex)
                    verifyCount = 0
                End If
            Next itm

            If _callStopInternal Or Not ex Is Nothing Then
                If Not _dbConnectorVerify Is Nothing Then
                    _dbConnectorVerify.Close()
                End If

                _nothingToDo = True
                _thrdDownloadARE.Set()
                Exit Sub
            End If

            ' Sends the final partial batch; if the record count is an exact multiple of 250,
            ' nothing remains and this is skipped.
            If verifyCount <> 0 Then
                sumCount = sumCount + verifyCount
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ověřování seznamu přijatých zpráv v databázi (" & sumCount & "/" & lstDeliveryInfo.Count & ")")
                ThrdDownloadExecuteResult(_acct.DataBoxId, records, toBeDownload, ex)
            End If

            If _callStopInternal Or Not ex Is Nothing Then
                If Not _dbConnectorVerify Is Nothing Then
                    _dbConnectorVerify.Close()
                End If

                _nothingToDo = True
                _thrdDownloadARE.Set()
                Exit Sub
            End If

            ' Zero matches means the database already holds current receipts for every listed
            ' message.
            If toBeDownload.Count = 0 Then
                _opMessage = "Není zapotřebí stahovat doručenky. Doručenky za zadané období jsou aktuální."
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, _opMessage, Nothing)
                _nothingToDo = True
            Else
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Bude staženo " & CStr(_infoByIdSpCount) & " doručenek.")
                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bude staženo " & toBeDownload.Count & " doručenek.", Nothing)
                _dlvrToDownload = toBeDownload
            End If

        Catch ex As Exception
            _opException = ex
            _opMessage = "Selhalo ověřování přijatých zpráv pro doručenky"
            _opState = False
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, _opMessage, ex)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
            _nothingToDo = True
        Finally
            ' Closes the verification connection on every path, including the normal one.
            If Not _dbConnectorVerify Is Nothing Then _dbConnectorVerify.Close()
            ' An early exit has already set the event, and ThrdWork may have closed it since.
            If Not _thrdDownloadARE Is Nothing Then
                Try
                    _thrdDownloadARE.Set()
                Catch ex2 As Exception
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One message to check, or one receipt to fetch. InDbTable stays empty until the verification
    ''' procedure fills it from its second result column.
    ''' </summary>
    Friend Class VerifiedItemInfo 'Class pro identifikaci položek které se teprve mají stahovat
        Public Property InDbTable As String
        Public Property dmID As String
        Public Property dmMessageStatus As String
        Public Property DataBoxId As String
    End Class

    ''' <summary>
    ''' Sends one batch to the verification procedure as a serialized string. It adds to result
    ''' every item whose dmID appears in the first column of the returned rows, with InDbTable taken
    ''' from the second column. A dmID that occurs twice in one batch makes Dictionary.Add throw,
    ''' and the caller's Catch ends verification. fex is Nothing on success.
    ''' </summary>
    Private Sub ThrdDownloadExecuteResult(databoxId As String, records As List(Of VerifiedItemInfo), result As List(Of VerifiedItemInfo), ByRef fex As Exception)
        fex = Nothing
        Dim serializedString As String = GetSerializedStringFromRecords(records)
        Dim dicRec As New Dictionary(Of String, VerifiedItemInfo)(records.Count)

        For Each itm As VerifiedItemInfo In records
            dicRec.Add(itm.dmID, itm)
        Next itm

        Dim spResult As StmtStoredProcedureResult
        'Kontrola, jaké doručenky ve schránce nejsou staženy
        spResult = _dbConnectorVerify.ExecuteSP("DataboxDeliveryInfoByIdsSpIncommingMessages", _
                                                         SqlParamValue.CreateParams(databoxId, serializedString), False, 60, _interOp)

        'Ověření funkce uložené procedury a logování chyby
        If spResult.State <> SqlStmtStateEnum.OK OrElse spResult.Events.Count > 0 Then
            _log.OperationEventWrite("SP:DataboxDeliveryInfoByIdsSpIncommingMessages", spResult)
            'Hodnoty jsou 0 nebo chyba - je nutné vrátit chybu
            If spResult.State <> SqlStmtStateEnum.OK Then
                fex = spResult.Exception
                Exit Sub
            End If
        End If

        Dim verifiedItem As VerifiedItemInfo
        For Each dr() As Object In spResult.Results(0).Data
            ' Returned ids that are not in this batch are ignored, so result holds only items that
            ' were sent.
            If dicRec.ContainsKey(dr(0)) Then
                verifiedItem = dicRec(dr(0))
                _infoByIdSpCount += 1
                verifiedItem.InDbTable = dr(1)
                result.Add(verifiedItem)
            End If
        Next dr
    End Sub

    ''' <summary>
    ''' Joins the items as dmID followed by the numeric status, separated by semicolons. For ("123",
    ''' "10") and ("456", "9") it returns "1230;4569". The status string is converted implicitly to
    ''' Integer, so a non-numeric status makes the conversion throw.
    ''' </summary>
    Friend Shared Function GetSerializedStringFromRecords(records As List(Of VerifiedItemInfo)) As String
        Dim sb As New Text.StringBuilder()
        Dim first As Boolean
        For Each itm As VerifiedItemInfo In records
            ' first starts False, so no separator is written before the first item and one is
            ' written before each later item.
            If Not first Then first = True Else sb.Append(";")
            Dim msgStatus As Integer = itm.dmMessageStatus
            ' Status 10 is sent as 0, so the procedure does not treat it as equal to status 9.
            If msgStatus = 10 Then msgStatus = 0 'Stav 10 není ekvivalentní 9 pro stažení doručenky nebo stavu
            sb.Append(itm.dmID).Append(msgStatus.ToString)
        Next itm
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Producer: downloads each receipt in _dlvrToDownload over one connection and queues the
    ''' successful ones for the store thread. Every path ends with ThrdStoreResultComplete and the
    ''' download event, so the consumer and ThrdWork are both released.
    ''' </summary>
    Private Sub ThrdDownloadDelivery()
        Dim conn As Connector = Nothing
        Dim ex As Exception = Nothing
        Dim infoRaw As DeliveryInfo
        Dim cntTotal As Integer = _dlvrToDownload.Count
        Dim cnt As Integer = 0
        Try
            conn = New Connector(_acct)

            For Each itm As VerifiedItemInfo In _dlvrToDownload
                ' Only the user stop flag is checked here. On stop the loop breaks, but completion
                ' is still announced below so the consumer can finish.
                If _callStop Then
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování doručenek bylo přerušeno uživatelem.")
                    Exit For
                End If
                cnt = cnt + 1
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Stahování doručenky (" & CStr(cnt) & "/" & CStr(cntTotal) & ")")
                infoRaw = Operations.Info_GetDeliveryInfo(conn, itm.dmID, True, ex)
                ' A failed receipt is logged and skipped. Both of its progress ticks are added at
                ' once because it will never reach the store step, which keeps the bar total
                ' consistent.
                If Not ex Is Nothing Then
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Doručenka " & itm.dmID, ex)
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    Continue For
                End If
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)

                ThrdStoreAddToQueue(New DeliveryInfoInfo With {.DataBoxId = itm.DataBoxId, .InDbTable = itm.InDbTable, .MsgId = itm.dmID, .DeliveryInfo = infoRaw})
            Next itm

            ' Marks the queue finished after the last enqueue, so the consumer ends once the queue
            ' is empty.
            ThrdStoreResultComplete()

            If Not _callStop Then _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Bylo staženo " & cnt & " doručenek.")
            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo staženo " & cnt & " doručenek.", Nothing)

            If Not conn Is Nothing Then conn.Close()
        Catch fex As Exception
            If Not conn Is Nothing Then
                Try
                    conn.Close()
                Catch ex2 As Exception
                    'Uzavření bez výsledku.
                End Try
            End If
            _opMessage = "Selhalo stahování doručenek příchozích zpráv."
            _opException = fex
            _opState = False
            _callStopInternal = True
            ' The store thread may wait on its queue; completion wakes it to see the stop.
            ThrdStoreResultComplete()
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Selhalo stahování doručenek příchozích zpráv.")
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo stahování doručenek příchozích zpráv.", fex)
        Finally
            _thrdDownloadDeliveryARE.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Enqueues and signals under the same lock the consumer uses to dequeue, so no item can be
    ''' added between the consumer's count check and its completion check.
    ''' </summary>
    Private Sub ThrdStoreAddToQueue(item As DeliveryInfoInfo)
        SyncLock _storeSyncObj
            _storeQueue.Enqueue(item)
            _thrdStoreDeliveryQueueARE.Set()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Setting the flag and signaling under the lock guarantees the consumer wakes at least once
    ''' more and sees the flag together with the final queue count.
    ''' </summary>
    Private Sub ThrdStoreResultComplete()
        SyncLock _storeSyncObj
            _storeIsDownloadComplete = True
            _thrdStoreDeliveryQueueARE.Set()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Consumer: opens its own database connection, waits for signals, and stores queued receipts
    ''' one at a time until the queue is empty and downloading is complete, or until
    ''' _callStopInternal is set. It always sets _thrdStoreDeliveryARE before returning.
    ''' </summary>
    Private Sub ThrdStoreDelivery()
        Dim queueCount As Integer
        Dim item As DeliveryInfoInfo
        Dim isDownloadComplete As Boolean
        Dim cnt As Integer = 0
        Dim ex As Exception = Nothing
        Dim dbConnector As New DatabaseConnector(_interOp.Core)

        ' On a failed connection it sets the internal stop flag and signals completion without
        ' reading the queue.
        dbConnector.Connect(ex)
        If Not ex Is Nothing Then
            _opMessage = "Selhalo připojení k databázi."
            _opException = ex
            _opState = False
            _callStopInternal = True
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo přerušeno z důvodu selhání připojení k databázi.")
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo připojení k databázi.", ex)
            _thrdStoreDeliveryARE.Set()
            Exit Sub
        End If

        Try
            Do
                _thrdStoreDeliveryQueueARE.WaitOne()
                If _callStopInternal Then Exit Do

                ' Drains every queued item on each wake, because one auto-reset signal can cover
                ' several enqueues. Example: three items queued and then completion announced may
                ' produce a single wake that stores all three before the exit check.
                Do
                    If _callStopInternal Then Exit Do
                    item = Nothing
                    SyncLock _storeSyncObj
                        queueCount = _storeQueue.Count
                        If queueCount > 0 Then
                            item = _storeQueue.Dequeue()
                            queueCount = queueCount - 1
                        End If
                        ' Once seen, completion stays set; it is read in the same lock as the
                        ' count, so an item queued just before completion is still stored.
                        If _storeIsDownloadComplete Then isDownloadComplete = True
                    End SyncLock
                    If Not item Is Nothing Then
                        If _callStopInternal Then Exit Do
                        cnt = cnt + 1
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenky ke zprávě " & item.MsgId & " (" & cnt & ").")
                        ex = Nothing
                        ' A failed store is counted inside StoreDeliveryInfoToDB and shown to the
                        ' user, and the loop goes on to the next item.
                        StoreDeliveryInfoToDB(item, dbConnector, ex)
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                        If Not ex Is Nothing Then
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Nastala chyba při ukládání doručenky ke zprávě " & item.MsgId & " (" & cnt & ").")
                        Else
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Doručenka ke zprávě " & item.MsgId & " byla uložena (" & cnt & ").")
                        End If

                    End If
                Loop Until item Is Nothing

                If _callStopInternal Then Exit Do
            Loop Until queueCount <= 0 And isDownloadComplete

            If Not dbConnector Is Nothing Then
                Try
                    dbConnector.Close()
                Catch iex As Exception
                    'Uzavření bez výsledku
                End Try
            End If

            ' The final label follows a priority order: user stop first, then internal stop or
            ' error, then success with the stored count.
            If _callStop Then
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo ukončeno uživatelem.")
            ElseIf _callStopInternal Then
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo přerušeno z důvodu chyby.")
            Else
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Ukládání doručenek bylo úspěšně dokončeno (" & _affectedRows & " doručenek).")
            End If

            _log.OperationEventWrite(LoggerMsgTypeEnum.Info, "Bylo uloženo " & _affectedRows & " doručenek.", Nothing)

            ' Replaces only the message text. _opState is left as it is, so store failures alone
            ' do not mark the whole operation failed.
            If _errStoreCnt > 0 Then
                _opMessage = _errStoreCnt & " doručenek nebylo uloženo z důvodu chyby."
                If Not _callStop Then _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, _opMessage)
                _log.OperationEventWrite(LoggerMsgTypeEnum.Warning, _opMessage, Nothing)
            End If

        Catch fex As Exception
            If Not dbConnector Is Nothing Then
                Try
                    dbConnector.Close()
                Catch ex3 As Exception
                    'Uzavření bez výsledku.
                End Try
            End If
            _opMessage = "Selhalo ukládání doručenek příchozích zpráv."
            _opException = fex
            _opState = False
            _callStopInternal = True
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "Selhalo ukládání doručenek příchozích zpráv.")
            _log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhalo ukládání doručenek příchozích zpráv.", fex)
        Finally
            _thrdStoreDeliveryARE.Set()
        End Try

    End Sub

    ''' <summary>
    ''' Stores one receipt through the store procedure. Parameters are data box id, message id,
    ''' target table, acceptance time, delivery time, hash algorithm, hash value, timestamp, message
    ''' status, signature and the serialized events. Success adds to _affectedRows; a non-OK state
    ''' counts in _errStoreCnt and is returned through fEx.
    ''' </summary>
    Private Sub StoreDeliveryInfoToDB(result As DeliveryInfoInfo, dbConnector As DatabaseConnector, ByRef fEx As Exception)
        fEx = Nothing
        Dim dbParams() As Object

        Dim serializedEvents As String = Fncs.GetSerializedEvents(result.DeliveryInfo.Events)
        dbParams = New Object() {result.DataBoxId, result.MsgId, result.InDbTable,
                                 result.DeliveryInfo.AcceptanceTime, result.DeliveryInfo.DeliveryTime, result.DeliveryInfo.HashAlgorithm,
                                 result.DeliveryInfo.HashValue, result.DeliveryInfo.QTimestamp, result.DeliveryInfo.MessageStatus,
                                 result.DeliveryInfo.Signature, serializedEvents}

        'Ukládání doručenky do db
        Dim spResult As StmtStoredProcedureResult
        spResult = dbConnector.ExecuteSP("DataboxDeliveryInfoStoreSpIncommingMessage",
                                           SqlParamValue.CreateParams(dbParams), True, 60, _interOp)

        'Vypsání událostí
        If spResult.State <> SqlStmtStateEnum.OK OrElse spResult.Events.Count > 0 Then
            _log.OperationEventWrite("SP:DataboxDeliveryInfoStoreSpIncommingMessage", spResult)
            If spResult.State <> SqlStmtStateEnum.OK Then
                fEx = spResult.Exception
                _errStoreCnt = _errStoreCnt + 1
                Exit Sub
            End If
        End If
        _affectedRows = _affectedRows + 1
    End Sub

    ''' <summary>
    ''' Unit of work passed from the download thread to the store thread through the queue.
    ''' </summary>
    Friend Class DeliveryInfoInfo 'Zpracované info k uložení
        Public Property DataBoxId As String
        Public Property DeliveryInfo As DeliveryInfo
        Public Property MsgId As String
        Public Property InDbTable As String
    End Class

    ''' <summary>
    ''' Callback sink for the paged received-message download. It appends each page's records to one
    ''' list, turns CallStop into a stop answer on the next page, and keeps the final state,
    ''' exception and total count once the download completes.
    ''' </summary>
    Public Class ListOfReceivedMessagesPartialResult
        Implements IListOfMessagesPartialResult

        Private _stopCalled As Boolean
        Private _lst As New List(Of tRecord)
        Private _state As Integer
        Private _ex As Exception
        Private _countSum As Integer
        Private _interOp As InterOpObject

        Friend Sub New(interOp As InterOpObject)
            _interOp = interOp
        End Sub

        Public ReadOnly Property Result As List(Of tRecord)
            Get
                Return _lst
            End Get
        End Property

        Public ReadOnly Property State As Integer
            Get
                Return _state
            End Get
        End Property

        Public ReadOnly Property Ex As Exception
            Get
                Return _ex
            End Get
        End Property

        Public ReadOnly Property CountSum As Integer
            Get
                Return _countSum
            End Get
        End Property

        Public Sub CallStop()
            _stopCalled = True
        End Sub

        ''' <summary>
        ''' Stop is checked before the page is added, so the page that arrives after CallStop is
        ''' discarded.
        ''' </summary>
        Private Sub IListOfMessagesPartialResult_PartDownloaded(dataBoxId As String, list As tListOfMessOutput, countSum As Integer, ByRef isStopCommand As Boolean) Implements IListOfMessagesPartialResult.PartDownloaded
            If _stopCalled Then
                isStopCommand = True
                Exit Sub
            End If
            If Not list Is Nothing Then
                _lst.AddRange(list.dmRecords.dmRecord)
            End If
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Staženo " & CStr(countSum) & " záznamů seznamu odeslaných zpráv ze schránky.")
        End Sub

        ''' <summary>
        ''' Clears the reference to the shared object once the download has finished; the caller
        ''' reads the outcome through Ex, Result, State and CountSum.
        ''' </summary>
        Private Sub IListOfMessagesPartialResult_DownloadComplete(dataBoxId As String, countSum As Integer, state As Integer, ex As Exception) Implements IListOfMessagesPartialResult.DownloadComplete
            _state = state
            _ex = ex
            _countSum = countSum
            _interOp = Nothing
        End Sub

    End Class

End Class
End Namespace
