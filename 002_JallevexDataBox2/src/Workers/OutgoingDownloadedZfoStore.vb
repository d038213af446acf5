' Downloads the signed copies of sent messages for one data box and writes them to the database
' through a pipeline of threads. A coordinator thread starts a download thread, which hands one
' ZfoInfo per message either to a compression queue or straight to the store queue. When
' compression is used, the compression queue forwards each item to the store queue. Each consumer
' thread drains its queue until it is empty and its producer has called OpComplete, then sets a
' ManualResetEvent that the coordinator waits on. A user stop sets a flag in every stage and wakes
' the waiting threads, which then leave their loops.
Option Explicit On
Imports DataConnector.DataConnector.Results
Imports Jallevex.DataBox2.DataObjects
Imports Jallevex.DataBox2.Services
Namespace Workers
Partial Public Class OutgoingDownloadedZfoStore
    Implements IOperationWorker

    ''' <summary>
    ''' Shared with both queues; every stage reports status text, progress steps and state changes
    ''' through it.
    ''' </summary>
    Private WithEvents _interOp As InterOpObject
    Private _acct As ConfigRunningValues.ConfigRunningAccount
    Private _thrdWork As Threading.Thread
    Private _thrdZfoDownload As Threading.Thread
    ''' <summary>
    ''' Set by StoreQueue when its thread ends; the coordinator waits on it last, because storing is
    ''' the final stage.
    ''' </summary>
    Private _storeQueueAREComplete As Threading.ManualResetEvent
    Private _storeQueue As StoreQueue
    ''' <summary>
    ''' The count of this list sets the progress bar maximum and the store queue's total shown in
    ''' its status text.
    ''' </summary>
    Private _toDo As List(Of OutgoingDownloadedMessage)
    Private _logId As Integer
    Private _progressStepsCount As Integer
    ''' <summary>
    ''' Written by StopByUser on the caller's thread and read without locking by the download loop
    ''' and the coordinator.
    ''' </summary>
    Private _callStop As Boolean
    ''' <summary>
    ''' Created in ThrdWork only when compression is requested; set when the compression thread
    ''' finishes.
    ''' </summary>
    Private _zfoPackARE As Threading.ManualResetEvent
    Private _zfoPack As Boolean
    Private _zfoPackQueue As ZfoPackQueue
    Private _zfoDownloadsARE As Threading.ManualResetEvent
    Private _log As OperationLog
    Private _opMessage As String = "OK"
    Private _opState As Boolean = True
    ''' <summary>
    ''' The store queue is created here, before Start, while the compression queue is created later
    ''' in ThrdWork and only when zfoPack is True.
    ''' </summary>
    Public Sub New(interOp As InterOpObject, dataBoxId As String, toDo As List(Of OutgoingDownloadedMessage), overwriteArchive As Boolean, zfoPack As Boolean)
        _interOp = interOp
        _acct = ConfigRunningValues.GetAcctByDataBoxId(dataBoxId)
        ' Registers this object as the worker only when no worker is registered yet.
        If _interOp.Worker Is Nothing Then _interOp.Worker = Me
        _toDo = toDo
        _zfoPack = zfoPack

        _storeQueueAREComplete = New Threading.ManualResetEvent(False)
        _storeQueue = New StoreQueue(_interOp, dataBoxId, _storeQueueAREComplete, toDo.Count, overwriteArchive)
    End Sub
    ''' <summary>
    ''' When the begin entry cannot be written to the log, fEx receives the log's exception and
    ''' neither WorkerBeginWork nor the thread is started. The thread is a foreground thread, so the
    ''' process waits for it to end.
    ''' </summary>
    Public Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start
        _thrdWork = New Threading.Thread(AddressOf ThrdWork)
        _thrdWork.IsBackground = False
        _log = OperationLog.CreateLog(_interOp.Core, "OutgoingZfoStore")
        If Not _log.WriteBegin("DataBoxId: " & _acct.DataBoxId & " PocetZFO:" & _toDo.Count) Then
            fEx = _log.LogException
            Exit Sub
        End If
        _interOp.WorkerBeginWork()
        _thrdWork.Start()
    End Sub
    ''' <summary>
    ''' Sets the flag and wakes both consumers, then returns at once; each thread notices the flag
    ''' at its next check.
    ''' </summary>
    Friend Sub StopByUser() Implements IOperationWorker.StopByUser
        _callStop = True
        _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "Probíhá ukončení uživatelem.")
        _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)
        If _zfoPack Then
            _zfoPackQueue.CallStop()
        End If
        _storeQueue.CallStop()
    End Sub
    Private Sub ThrdWork()
        Dim conToDb = New DatabaseConnector(_interOp.Core)
        Try
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Příprava dat")
            ' Each message counts once per stage: once when downloaded, once when stored, and once
            ' when compressed if packing. For example, 10 messages with packing give a maximum of
            ' 30.
            _progressStepsCount = _toDo.Count * IIf(Me._zfoPack, 3, 2)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, CStr(_progressStepsCount))
            _thrdZfoDownload = New Threading.Thread(AddressOf ThrdZfoDownload)
            _zfoDownloadsARE = New Threading.ManualResetEvent(False)
            ' Both consumers are started before the downloader; their auto-reset events start
            ' signaled, so the first wait passes and they find an empty queue.
            If _zfoPack Then
                _zfoPackARE = New Threading.ManualResetEvent(False)
                _zfoPackQueue = New ZfoPackQueue(_interOp, _acct.DataBoxId, _zfoPackARE, _storeQueue)
                'Start
                _zfoPackQueue.Start()
            End If
            _storeQueue.Start()
            _thrdZfoDownload.Start()


            ' Waits follow the pipeline order. Every stage sets its event in a Finally block, so
            ' these waits also end when a stage fails.
            _zfoDownloadsARE.WaitOne()
            If _zfoPack Then
                _zfoPackARE.WaitOne()
            End If
            _storeQueueAREComplete.WaitOne()
            ' Set to the requested count, whether or not single downloads failed.
            _log.RowsAffected = _toDo.Count
            If _callStop Then
                _opMessage = "Operace přerušena uživatelem"
                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, LoggerMsgIdEnum.OperationCanceledByUser, _opMessage, Nothing)
            ElseIf _storeQueue.IsFailed Then
                ' Storage failed and logged it.
                _opState = False
                _opMessage = "Selhalo ukládání ZFO"
            End If
        Catch ex As Exception
            _opState = False
            _opMessage = "Selhalo ukládání ZFO"
            _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo ukládání ZFO", ex)
        Finally
            _log.WriteEnd(_opMessage)
            ' Success is reported whenever the user did not stop the run and neither this thread
            ' nor storage failed, even if single messages failed to download.
            _interOp.WorkerFinishedWork(_opState AndAlso Not _callStop, "", Nothing)
            If _storeQueue IsNot Nothing Then
                _storeQueue.OpComplete()
            End If
            If _zfoPackQueue IsNot Nothing Then
                _zfoPackQueue.OpComplete()
            End If
            If _zfoDownloadsARE IsNot Nothing Then
                _zfoDownloadsARE.Set()
            End If
            If _storeQueueAREComplete IsNot Nothing Then
                _storeQueueAREComplete.Set()
            End If
            If _zfoPackARE IsNot Nothing Then
                _zfoPackARE.Set()
            End If
            If conToDb IsNot Nothing Then
                conToDb.Close()
                conToDb = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Downloads the messages one after another over a single connection. Each iteration yields one
    ''' ZfoInfo, holding either the bytes or the error, and passes it to the next stage.
    ''' </summary>
    Private Sub ThrdZfoDownload()
        Dim conWs As Connector
        Dim ex As Exception = Nothing
        Dim cnt As Integer
        Dim cur As Integer
        Dim zfoBytes As Byte()
        Dim zfoInfo As ZfoInfo

        Try
            cnt = _toDo.Count
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Připojování")
            conWs = New Connector(_acct)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Stahování ZFO (" & cnt & ")")
            If Not _callStop Then
                For Each item As OutgoingDownloadedMessage In _toDo
                    ' ex is passed ByRef, so it is cleared on each iteration; otherwise a success
                    ' would carry the previous item's error.
                    ex = Nothing
                    cur += 1
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Stahování ZFO (" & cur & "/" & cnt & ")")
                    zfoBytes = Operations.Operations_SignedSentMessageDownload(conWs, item.MsgId, ex)
                    ' Progress advances once per item, whether the download succeeded or failed.
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    If ex IsNot Nothing Then
                        ' A failed item is still passed on, with Data left empty and StateOK
                        ' False; later stages forward it or skip it.
                        zfoInfo = New ZfoInfo With {
                            .MsgId = item.MsgId,
                            .Exception = ex,
                            .StateOK = False,
                            .Msg = item
                        }
                    Else
                        ' OrgSize keeps the uncompressed length, even if compression later
                        ' replaces Data.
                        zfoInfo = New ZfoInfo With {
                            .MsgId = item.MsgId,
                            .Data = zfoBytes,
                            .StateOK = True,
                            .Msg = item,
                            .OrgSize = zfoBytes.Length
                        }
                    End If
                    If Not zfoInfo.StateOK Then
                        _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "ZFO " & zfoInfo.MsgId, ex)
                    End If
                    If Me._zfoPack Then
                        _zfoPackQueue.AddResult(zfoInfo)
                    Else
                        _storeQueue.AddResult(zfoInfo)
                    End If
                    If _callStop Then Exit For
                Next item
            End If
            If Not _callStop Then
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Bylo staženo " & cnt & " ZFO.")
            Else
                _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Stahování ZFO bylo přerušeno.")
            End If
            ' An error while closing the connection is ignored, so it does not count as a download
            ' failure.
            Try
                If conWs IsNot Nothing Then
                    conWs.Close()
                End If
            Catch ex1 As Exception
            End Try
        Catch ex2 As Exception
            _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo stažení ZFO", ex2)
        Finally
            If Me._zfoPack Then
                If _zfoPackQueue IsNot Nothing Then
                    _zfoPackQueue.OpComplete()
                End If
            Else
                If _storeQueue IsNot Nothing Then
                    _storeQueue.OpComplete()
                End If
            End If
            If _zfoDownloadsARE IsNot Nothing Then
                _zfoDownloadsARE.Set()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The result for one message as it passes between stages. PackState keeps BinaryNotTry for
    ''' failed items and when compression is off.
    ''' </summary>
    Friend Class ZfoInfo
        Friend Property MsgId As String
        Friend Property Data As Byte()
        Friend Property Exception As Exception
        Friend Property StateOK As Boolean
        Friend Property PackState As ZfoPackStateEnum = ZfoPackStateEnum.BinaryNotTry
        Friend Property Msg As OutgoingDownloadedMessage
        Friend Property OrgSize As Integer
    End Class
    ''' <summary>
    ''' Producer/consumer stage: the download thread enqueues items, and its own thread compresses
    ''' them and forwards each one to the store queue.
    ''' </summary>
    Friend Class ZfoPackQueue
        Private _queue As Queue(Of ZfoInfo)
        Private _storeQueue As StoreQueue
        Private _interOp As InterOpObject
        Private _dataBoxId As String
        ''' <summary>
        ''' Guards the queue and the consumer's read of the completion flag, so the count and the
        ''' flag are seen together.
        ''' </summary>
        Private _syncObj As New Object
        Private _isDownloadComplete As Boolean
        ''' <summary>
        ''' Auto-reset event: several Set calls made before a wait collapse into one wake-up, so the
        ''' consumer empties the whole queue on each wake.
        ''' </summary>
        Private _are As Threading.AutoResetEvent
        Private _queueAREComplete As Threading.ManualResetEvent
        Private _thrdPack As Threading.Thread
        Private _closed As Boolean
        Private _dbConnector As DatabaseConnector
        Private _callStop As Boolean
        Friend Sub New(interOp As InterOpObject, dataBoxId As String, queueAREComplete As Threading.ManualResetEvent, storeQueue As StoreQueue)
            _dataBoxId = dataBoxId
            _storeQueue = storeQueue
            ' Created signaled, so the first WaitOne in ThrdPack returns at once.
            _are = New Threading.AutoResetEvent(True)
            'Vlákno pro naplnění objektu
            _queue = New Queue(Of ZfoInfo)()
            _thrdPack = New Threading.Thread(AddressOf ThrdPack)
            _queueAREComplete = queueAREComplete
            _interOp = interOp
            _dbConnector = New DatabaseConnector(_interOp.Core)
        End Sub
        Friend Sub Start()
            If Me._closed Then Exit Sub
            _thrdPack.Start()
        End Sub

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
        ''' After a stop or after Close, items are dropped without notice. Setting the event wakes
        ''' the consumer for the new item.
        ''' </summary>
        Friend Sub AddResult(ByRef zfoInfo As ZfoInfo)
            'Pokusím se vložit data do fronty
            SyncLock _syncObj
                If _callStop OrElse _closed Then Exit Sub
                _queue.Enqueue(zfoInfo)
                _are.Set()
            End SyncLock
        End Sub
        ''' <summary>
        ''' Sets the flag and wakes the consumer, which may already wait with an empty queue.
        ''' </summary>
        Friend Sub OpComplete()
            _isDownloadComplete = True
            If _are IsNot Nothing Then
                Try
                    _are.Set()
                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Runs once, from ThrdPack's Finally. Later calls to AddResult return on _closed, and
        ''' CallStop and OpComplete skip the released event.
        ''' </summary>
        Private Sub Close()
            If _closed Then Exit Sub
            _closed = True
            'Vyprázdním kontejner a dám ho k dispozici.
            _queue.Clear()
            _queue = Nothing
            _are.Close()
            _are = Nothing
            _thrdPack = Nothing
            _interOp = Nothing
            _storeQueue = Nothing
        End Sub
        ''' <summary>
        ''' The outer loop waits for a signal; the inner loop dequeues until the queue is empty. The
        ''' thread ends only when the queue is empty and the download is complete, or when a stop is
        ''' requested.
        ''' </summary>
        Private Sub ThrdPack()
            Dim queueCount As Integer
            Dim ziObj As ZfoInfo
            Dim isComplete As Boolean
            Try
                Do
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo3Text, "Komprimace: Čeká se na data z ISDS.")
                    _are.WaitOne()
                    If _callStop Then Exit Do
                    Do
                        If _callStop Then Exit Do
                        ziObj = Nothing
                        SyncLock _syncObj
                            queueCount = _queue.Count
                            If queueCount > 0 Then
                                ziObj = _queue.Dequeue()
                                queueCount -= 1
                            End If
                            If _isDownloadComplete Then
                                isComplete = True
                            End If
                        End SyncLock
                        If ziObj IsNot Nothing Then
                            If _callStop Then Exit Do
                            If Not ziObj.StateOK Then
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo3Text, "Komprimace: Je chyba.")
                            Else
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo3Text, "Komprimace: Komprimace souboru.")
                            End If
                            ExecuteResult(ziObj)
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                        End If
                    Loop Until ziObj Is Nothing
                    If _callStop Then Exit Do
                Loop While queueCount > 0 Or Not isComplete
                If _callStop Then
                    _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo3Text, "Komprimace: Bylo přerušeno uživatelem.")
                Else
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo3Text, "Komprimace: Bylo dokončeno.")
                End If
            Catch ex As Exception
                ' Logged under a new log only; no failure flag is set, because the coordinator
                ' checks only the store queue's IsFailed.
                Dim log = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedZfoStore")
                log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhala komprimace dat ZFO.", ex)
            Finally
                Try
                    If _dbConnector IsNot Nothing Then
                        _dbConnector.Close()
                    End If
                Catch ex As Exception
                End Try
                ' The store queue is told first that no more input will come, so it can finish;
                ' only then does the coordinator's wait on this stage end.
                _storeQueue.OpComplete()
                Close()
                _queueAREComplete.Set()
                _queueAREComplete = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Keeps whichever form is smaller. A 1000 byte file that compresses to 1000 bytes or more
        ''' stays unchanged with BinaryNotPacked. If it compresses to 600 bytes, Data is replaced,
        ''' PackState is BinaryPacked, and OrgSize stays 1000. Failed items are forwarded unchanged.
        ''' </summary>
        Private Sub ExecuteResult(result As OutgoingDownloadedZfoStore.ZfoInfo)
            Dim packed As Byte()
            If result.StateOK Then
                packed = Fncs.Compress(result.Data, 0, result.Data.Length)
                If packed.Length >= result.Data.Length Then
                    result.PackState = ZfoPackStateEnum.BinaryNotPacked
                Else
                    result.PackState = ZfoPackStateEnum.BinaryPacked
                    result.Data = packed
                End If
            End If
            _storeQueue.AddResult(result)
        End Sub
    End Class
    ''' <summary>
    ''' Last stage: its own thread writes each successful item through a stored procedure and flags
    ''' the whole run as failed on the first error.
    ''' </summary>
    Friend Class StoreQueue
        Private _queue As Queue(Of ZfoInfo)
        Private _interOp As InterOpObject
        Private _dataBoxId As String
        Private _syncObj As New Object
        Private _isComplete As Boolean
        Private _are As Threading.AutoResetEvent
        Private _queueAREComplete As Threading.ManualResetEvent
        Private _thrdToDB As Threading.Thread
        Private _closed As Boolean
        Private _dbConnector As DatabaseConnector
        ''' <summary>
        ''' Used only in status text, as the total in "done/total".
        ''' </summary>
        Private _maxCnt As Integer
        Private _callStop As Boolean
        Private _overwriteArchive As Boolean
        ''' <summary>
        ''' Set by the store thread when it fails, and read by the coordinator after this queue's
        ''' completion event.
        ''' </summary>
        Friend Property IsFailed As Boolean
        Friend Sub New(interOp As InterOpObject, dataBoxId As String, queueAREComplete As Threading.ManualResetEvent, maxCnt As Integer, overwriteArchive As Boolean)
            _dataBoxId = dataBoxId
            _overwriteArchive = overwriteArchive
            _are = New Threading.AutoResetEvent(True)
            _queue = New Queue(Of ZfoInfo)
            _thrdToDB = New Threading.Thread(AddressOf ThrdToDB)
            _queueAREComplete = queueAREComplete
            _interOp = interOp
            _maxCnt = maxCnt
            _dbConnector = New DatabaseConnector(interOp.Core)
        End Sub
        Friend Sub Start()
            If Me._closed Then Exit Sub
            _thrdToDB.Start()
        End Sub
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
        ''' Same rules as the compression queue: items are dropped after a stop or after Close.
        ''' </summary>
        Friend Sub AddResult(ByRef zfoInfo As ZfoInfo)
            'Pokusím se vložit data do fronty
            SyncLock _syncObj
                If _callStop OrElse _closed Then Exit Sub
                _queue.Enqueue(zfoInfo)
                _are.Set()
            End SyncLock
        End Sub
        ''' <summary>
        ''' Called by whichever stage feeds this queue, and again by the coordinator's Finally;
        ''' repeated calls only set the flag and signal again.
        ''' </summary>
        Friend Sub OpComplete()
            _isComplete = True
            If _are IsNot Nothing Then
                Try
                    _are.Set()
                Catch ex As Exception
                End Try
            End If
        End Sub
        Private Sub Close()
            If _closed Then Exit Sub
            _closed = True
            _queue.Clear()
            _queue = Nothing
            _are.Close()
            _are = Nothing
            _thrdToDB = Nothing
            _interOp = Nothing
        End Sub
        ''' <summary>
        ''' Same draining loop as the compression thread. cnt counts every processed item, including
        ''' failed ones, for the status text.
        ''' </summary>
        Private Sub ThrdToDB()
            Dim zfoObj As ZfoInfo
            Dim isComplete As Boolean
            Dim queueCount As Integer
            Dim cnt As Integer = 0
            Try
                Do
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ukládání: Čeká se na data (" & cnt & "/" & _maxCnt & ").")
                    _are.WaitOne()
                    If _callStop Then Exit Do
                    Do
                        If _callStop Then Exit Do
                        zfoObj = Nothing
                        SyncLock _syncObj
                            queueCount = _queue.Count
                            If queueCount > 0 Then
                                zfoObj = _queue.Dequeue()
                                queueCount -= 1
                            End If
                            If _isComplete Then
                                isComplete = True
                            End If
                        End SyncLock
                        If zfoObj IsNot Nothing Then
                            If _callStop Then Exit Do
                            If Not zfoObj.StateOK Then
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ukládání: Je chyba (" & cnt & "/" & _maxCnt & ").")
                            Else
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ukládání: Zápis do databáze (" & cnt & "/" & _maxCnt & ").")
                            End If
                            ExecuteResult(zfoObj)
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                            cnt += 1
                        End If
                    Loop Until zfoObj Is Nothing
                    If _callStop Then Exit Do
                Loop While queueCount > 0 Or Not isComplete
                If _callStop Then
                    _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "Ukládání: Zápis ZFO přerušen uživatelem.")
                Else
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Ukládání: Zápis " & _maxCnt & "  ZFO byl dokončen.")
                End If
            Catch ex As Exception
                ' Any exception from ExecuteResult ends this thread, so items still queued are not
                ' written.
                IsFailed = True
                Dim log = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedZfoStore")
                log.OperationEventWrite(LoggerMsgTypeEnum.Critical, "Selhal zápis ZFO.", ex)
            Finally
                Try
                    If _dbConnector IsNot Nothing Then
                        _dbConnector.Close()
                    End If
                Catch ex As Exception
                End Try
                ' The queue is closed before the event is set, so by the time the coordinator
                ' continues, this stage accepts no more items.
                Close()
                _queueAREComplete.Set()
                _queueAREComplete = Nothing
            End Try
        End Sub
        ''' <summary>
        ''' Failed downloads are skipped here, since the downloader already logged them. The
        ''' connection is opened on the first successful item and reused for the rest.
        ''' </summary>
        Private Sub ExecuteResult(result As OutgoingDownloadedZfoStore.ZfoInfo)
            Dim rso As StmtStoredProcedureResult
            Dim prms As Object()
            Dim ex As Exception = Nothing
            If result.StateOK Then
                If Not _dbConnector.IsConnected Then _dbConnector.Connect(ex)
                If ex IsNot Nothing Then Throw ex
                ' Parameter order for the stored procedure is box id, message id, pack state as a
                ' byte, original size, the stored bytes, then whether an archived ZFO is overwritten.
                prms = New Object() {_dataBoxId, result.MsgId, CByte(result.PackState), result.OrgSize, result.Data, _overwriteArchive}
                rso = _dbConnector.ExecuteSP("DataboxOutgoingDownloadedZfoStoreSp", DataConnector.DataConnector.SqlParamValue.CreateParams(prms), True, 60, _interOp)
                ' A failed write ends the storing, so the run is not reported as stored.
                If rso.Exception IsNot Nothing Then Throw rso.Exception
            End If
        End Sub
    End Class

End Class

End Namespace
