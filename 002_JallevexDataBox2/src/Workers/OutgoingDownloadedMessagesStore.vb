' Stores a batch of already-downloaded outgoing data-box messages in the database, first resolving
' a client record for each message that does not yet have one. ThrdWork sends messages that
' already have a client straight to a StoreQueue thread, which writes each one through a stored
' procedure. It groups the other messages by recipient ID into RecipientInfo entries. For those
' entries, a search thread looks each recipient up in ISDS and passes the results to a
' RecipientsQueue thread, which matches or creates the client and forwards the tagged messages to
' the store queue. Completion moves through ManualResetEvents and the
' SendComplete/ISDSDownloadComplete flags, while StopByUser sets stop flags that every loop polls.
Imports Jallevex.DataBox2.Services.ISDSServices
Imports Jallevex.DataBox2.Services

Namespace Workers

  Partial Public Class OutgoingDownloadedMessagesStore

    Implements IOperationWorker

    ''' <summary>
    ''' Shared by the worker and both nested queues for status text, progress steps, logging and the
    ''' database core; each queue receives it in its constructor.
    ''' </summary>
    Private WithEvents _interOp As InterOpObject
    ''' <summary>
    ''' Resolved from the data-box ID; it supplies the ISDS connector, the data-box ID for the
    ''' recipient queue, and the Owner value that StoreQueue receives.
    ''' </summary>
    Private _acct As ConfigRunningValues.ConfigRunningAccount

    Private _thrdWork As Threading.Thread
    Private _thrdDownloadUsers As Threading.Thread
    ''' <summary>
    ''' StoreQueue's thread sets this in its Finally; ThrdWork's Finally waits on it, so completion
    ''' is reported only after the last write has ended.
    ''' </summary>
    Private _storeQueueAREComplete As Threading.ManualResetEvent
    Private _storeQueue As StoreQueue
    Private _toDo As List(Of DataObjects.OutgoingDownloadedMessage)
    ''' <summary>
    ''' Two steps per distinct recipient, one from the search and one from
    ''' RecipientsQueue.ExecuteResult, plus one per stored message.
    ''' </summary>
    Private _progressStepsCount As Integer
    ''' <summary>
    ''' Set by StopByUser from the caller's thread and read by the search loop and by ThrdWork's
    ''' final report.
    ''' </summary>
    Private _callStop As Boolean
    ''' <summary>
    ''' Starts True and is cleared by a failure in ThrdWork or by either queue reporting IsFailed.
    ''' </summary>
    Private _opState As Boolean = True

    ''' <summary>
    ''' True when any message needs a recipient lookup; it decides whether the recipient threads are
    ''' created and whether the store queue waits for SendComplete.
    ''' </summary>
    Private _isRcptToDownload As Boolean
    Private _recipientsQueue As RecipientsQueue
    ''' <summary>
    ''' Set only by ThrdRecipientsDownload's Finally, so ThrdWork knows the search has ended.
    ''' </summary>
    Private _recipientsDownloadsARE As Threading.ManualResetEvent
    Private _recipientsToDbARE As Threading.ManualResetEvent
    ''' <summary>
    ''' Keyed by recipient ID so that one ISDS search serves every unresolved message to that
    ''' recipient.
    ''' </summary>
    Private _recipientsToDownloadLst As Dictionary(Of String, RecipientInfo)

    Public Sub New(interOp As InterOpObject, dataBoxId As String, toDo As List(Of DataObjects.OutgoingDownloadedMessage))

      _interOp = interOp
      _acct = ConfigRunningValues.GetAcctByDataBoxId(dataBoxId)

      ' The first worker attached to the interop object becomes its Worker; an existing assignment
      ' is left unchanged.
      If _interOp.Worker Is Nothing Then _interOp.Worker = Me

      _toDo = toDo
      _recipientsToDownloadLst = New Dictionary(Of String, RecipientInfo)

      _storeQueueAREComplete = New Threading.ManualResetEvent(False)
      ' The account owner is passed as both the owner ID and the account ID, which become the last
      ' two parameters of the store procedure.
      _storeQueue = New StoreQueue(_interOp, dataBoxId, _storeQueueAREComplete, toDo.Count, _acct.Owner, _acct.Owner)

    End Sub

    ''' <summary>
    ''' Runs all work on a foreground thread, so the process stays alive until the writes finish;
    ''' fEx is not assigned here.
    ''' </summary>
    Public Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start

      _thrdWork = New Threading.Thread(AddressOf ThrdWork)
      _thrdWork.IsBackground = False
      _interOp.WorkerBeginWork()
      _thrdWork.Start()

    End Sub

    ''' <summary>
    ''' Each queue thread is waiting on its AutoResetEvent; CallStop sets that event, the thread
    ''' sees the flag and leaves its loop, and queued items are not written.
    ''' </summary>
    Friend Sub StopByUser()

      _callStop = True
      _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "Probíhá ukončení uživatelem.")
      _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)

      ' The recipient queue exists only when a lookup is needed, so it is only called in that
      ' case.
      If _isRcptToDownload Then _recipientsQueue.CallStop()
      _storeQueue.CallStop()

    End Sub

    Private Sub IOperationWorker_StopByUser() Implements IOperationWorker.StopByUser
      StopByUser()
    End Sub

    ''' <summary>
    ''' Splits the batch, starts the recipient threads if needed, starts the store thread, then
    ''' waits for all of them before reporting the outcome once.
    ''' </summary>
    Private Sub ThrdWork()

      Dim reset As Boolean
      Dim isStoreStarted As Boolean

      Try

        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Příprava dat")

        ' The store thread is started only after this loop, so the unlocked AddResultNotSync runs
        ' before any reader exists.
        For Each rec As DataObjects.OutgoingDownloadedMessage In _toDo
          If rec.ISWasKlientFound Then
            _storeQueue.AddResultNotSync(rec)
            reset = True
          Else
            ' The first message to a recipient creates the entry, and later messages with the same
            ' ID join its Messages list.
            If Not _recipientsToDownloadLst.ContainsKey(rec.RecipientId) Then
              _recipientsToDownloadLst.Add(rec.RecipientId,
                                         New RecipientInfo(rec, rec.RecipientId, rec.Recipient, rec.RecipientAddress))
            Else
              _recipientsToDownloadLst(rec.RecipientId).Messages.Add(rec)
            End If
          End If
        Next

        _isRcptToDownload = _recipientsToDownloadLst.Count > 0

        ' Example: five messages, two with a client found and three unresolved going to two
        ' distinct recipients, give 2*2 + 5 = 9 steps.
        _progressStepsCount = _recipientsToDownloadLst.Count * 2 + _toDo.Count
        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, _progressStepsCount)

        If _isRcptToDownload Then

          _recipientsDownloadsARE = New Threading.ManualResetEvent(False)
          _recipientsToDbARE = New Threading.ManualResetEvent(False)

          ' The recipient queue holds the store queue so it can forward tagged messages and call
          ' SendComplete when its thread ends.
          _recipientsQueue = New RecipientsQueue(_interOp, _acct.DataBoxId, _recipientsToDbARE, _storeQueue)
          _recipientsQueue.Start()


          _thrdDownloadUsers = New Threading.Thread(AddressOf ThrdRecipientsDownload)
          _thrdDownloadUsers.IsBackground = False
          _thrdDownloadUsers.Start()

        End If

        ' When no lookup is needed, the store thread treats its input as complete and stops once
        ' the messages enqueued above are written; otherwise it waits for SendComplete.
        _storeQueue.Start(_isRcptToDownload)
        ' From here the store thread owns setting _storeQueueAREComplete, which the Catch relies
        ' on.
        isStoreStarted = True

        If _isRcptToDownload Then

          ' Waits for the search thread first and then the recipient thread; each event is closed
          ' only after its own wait returns.
          _recipientsDownloadsARE.WaitOne()
          _recipientsDownloadsARE.Close()
          _recipientsDownloadsARE = Nothing

          _recipientsToDbARE.WaitOne()
          _recipientsToDbARE.Close()
          _recipientsToDbARE = Nothing

        End If

      Catch ex As Exception

        ' Any exception here marks the run as failed, but the Finally still waits for the store
        ' thread before reporting.
        _opState = False
        Dim logger As OperationLog = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedMessagesStore")
        logger.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo uložení odeslaných zpráv.", ex)
        ' The store thread sets the event when it ends; one that never started cannot.
        If Not isStoreStarted Then _storeQueueAREComplete.Set()
      Finally

        ' Waits until the store thread has ended; only then are both queues' IsFailed flags final.
        _storeQueueAREComplete.WaitOne()
        If _storeQueue.IsFailed OrElse (_recipientsQueue IsNot Nothing AndAlso _recipientsQueue.IsFailed) Then _opState = False

        ' The work is reported as successful only when the user did not stop it and no thread
        ' failed.
        _interOp.WorkerFinishedWork(_opState AndAlso Not _callStop, "", Nothing)

      End Try

    End Sub

    ''' <summary>
    ''' Searches ISDS once per distinct recipient, uses the first match, and records the outcome in
    ''' DownloadState. Each result goes to the recipient queue at once, so database matching
    ''' overlaps the remaining searches.
    ''' </summary>
    Private Sub ThrdRecipientsDownload()

      Dim conn As Connector
      Dim ex As Exception = Nothing
      Dim olst As List(Of WSDB_Search.tDbOwnerInfoExt)
      Dim dbInfo As WSDB_Search.tDbOwnerInfoExt
      Dim cntMax As Integer
      Dim cnt As Integer
      Dim info As RecipientInfo

      Try

        cntMax = _recipientsToDownloadLst.Count
        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Připojování")
        conn = New Connector(_acct)
        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Dohledávání příjemců (" & cntMax & ")")
        ' A stop requested before the connection is made skips every search, but the Finally still
        ' signals completion.
        If Not _callStop Then
          For Each entry As KeyValuePair(Of String, RecipientInfo) In _recipientsToDownloadLst
            info = entry.Value

            Try
              ' Failure of the search call is detected through ex after the call, not by an
              ' exception.
              olst = Operations.Search_FindDataBox(conn, info.RecipientId, ex)

              If ex Is Nothing Then
                If olst Is Nothing OrElse olst.Count < 1 Then
                  'Not Found
                  info.DownloadState = RecipientInfo.DownloadStateEnum.NotFound
                Else
                  ' Only the first returned box is used, even when the search returns several.
                  dbInfo = olst(0)
                  info.IC = dbInfo.ic
                  info.Person_FirstName = dbInfo.pnFirstName
                  info.Person_LastName = dbInfo.pnLastName

                  ' The birth date is copied only when the search result carries one.
                  If dbInfo.biDate.HasValue AndAlso Not String.IsNullOrEmpty(dbInfo.biDate.Value) Then info.Birth_Date = dbInfo.biDate

                  info.DownloadState = RecipientInfo.DownloadStateEnum.Ok

                  ' A missing type leaves DbType empty and DbTypeId at -1; ExecuteResult then
                  ' finds no "FO" in the empty text and classifies it as unsupported.
                  If dbInfo.dbType.HasValue Then
                    info.DbType = dbInfo.dbType.Value.ToString
                    info.DbTypeId = dbInfo.dbType.Value
                  Else
                    info.DbType = ""
                    info.DbTypeId = -1
                  End If

                End If
              Else
                info.DownloadState = RecipientInfo.DownloadStateEnum.Exception
                info.Exception = ex
              End If

              ' Each recipient adds one progress step here, the first of its two steps in
              ' _progressStepsCount.
              _recipientsQueue.ISDSAddResult(info)
              cnt += 1
              _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Dohledávání příjemců (" & cnt & "/" & cntMax & ")")
              _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)

            Catch ex2 As Exception

            End Try

            ' The stop flag is checked only between recipients, so a search already running
            ' completes first.
            If _callStop Then Exit For

          Next
        End If

        If Not _callStop Then

          _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Bylo prohledáno " & cntMax & " příjemců.")

        Else

          _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo2Text, "ISDS: Dohledávání příjemců bylo přerušeno.")

        End If

        Try
          If conn IsNot Nothing Then conn.Close()
        Catch ex2 As Exception

        End Try

      Catch exc As Exception
        Dim logger As OperationLog = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedMessagesStore")
        logger.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo dohledávání příjemců.", exc)
      Finally

        ' This always runs, even after an exception, so the recipient thread can leave its loop
        ' and ThrdWork's wait returns.
        _recipientsQueue.ISDSDownloadComplete()

        _recipientsDownloadsARE.Set()

      End Try

    End Sub

    ''' <summary>
    ''' Holds one recipient's ISDS lookup result together with every message addressed to it.
    ''' </summary>
    Friend Class RecipientInfo

      Private _messages As List(Of DataObjects.OutgoingDownloadedMessage)

      Public Sub New(msg As DataObjects.OutgoingDownloadedMessage, recipientId As String, recipient As String, recipientAddress As String)

        _messages = New List(Of DataObjects.OutgoingDownloadedMessage)
        _messages.Add(msg)
        Me.RecipientId = recipientId
        Me.Recipient = recipient
        Me.RecipientAddress = recipientAddress

      End Sub

      Friend ReadOnly Property Messages As List(Of DataObjects.OutgoingDownloadedMessage)
        Get
          Return _messages
        End Get
      End Property

      Public Enum DownloadStateEnum
        Ok = 0
        NotFound = 1
        Exception = 2
      End Enum

      Friend Property DownloadState As DownloadStateEnum
      Friend Property RecipientId As String
      Friend Property Recipient As String
      Friend Property RecipientAddress As String
      Friend Property IC As String
      Friend Property Person_FirstName As String
      Friend Property Person_LastName As String
      Friend Property Birth_Date As Date?
      Friend Property Exception As Exception

      Friend Property DbType As String
      Friend Property DbTypeId As Integer

      ''' <summary>
      ''' Stamps the found type on every grouped message and returns them as an array; the array
      ''' holds the same message objects, so the stamps reach the store queue.
      ''' </summary>
      Friend Function GetResult(foundType As Byte) As DataObjects.OutgoingDownloadedMessage()

        For Each mess As DataObjects.OutgoingDownloadedMessage In _messages
          mess.ISKlientFoundType = foundType
        Next

        Return _messages.ToArray

      End Function

      ''' <summary>
      ''' Same as the single-argument overload, but also attaches the matched client and
      ''' client-address IDs to every message.
      ''' </summary>
      Friend Function GetResult(idKlient As Integer?, idKlientAdr As Integer?, foundType As Byte) As DataObjects.OutgoingDownloadedMessage()

        For Each mess As DataObjects.OutgoingDownloadedMessage In _messages
          mess.ISIdKlient = idKlient
          mess.ISIdKlientAdr = idKlientAdr
          mess.ISKlientFoundType = foundType
        Next

        Return _messages.ToArray

      End Function

      ''' <summary>
      ''' Called after GetResult; the returned array already holds the message references, so
      ''' clearing the list does not empty it. GetResult cannot be used afterwards, because the list
      ''' is Nothing.
      ''' </summary>
      Friend Sub Close()

        _messages.Clear()
        _messages = Nothing
        Exception = Nothing

      End Sub

    End Class

    ''' <summary>
    ''' Runs a single consumer thread that takes search results in arrival order, matches them to
    ''' client records and forwards the messages to the store queue.
    ''' </summary>
    Friend Class RecipientsQueue

      Private _queue As Queue(Of RecipientInfo)
      Private _storeQueue As StoreQueue
      Private _interOp As InterOpObject
      Private _dataBoxId As String
      Private _syncObj As Object = New Object
      ''' <summary>
      ''' Set by ISDSDownloadComplete from the search thread and read inside the lock by ThrdToDB.
      ''' </summary>
      Private _isDownloadComplete As Boolean

      Private _are As Threading.AutoResetEvent
      Private _queueAREComplete As Threading.ManualResetEvent
      Private _thrdToDB As Threading.Thread
      Private _closed As Boolean
      Private _dbConnector As DatabaseConnector

      Private _callStop As Boolean

      Friend Property IsFailed As Boolean

      Friend Sub New(interOp As InterOpObject, dataBoxId As String, queueAREComplete As Threading.ManualResetEvent, storeQueue As StoreQueue)

        _dataBoxId = dataBoxId
        _storeQueue = storeQueue
        ' Created signaled, so the consumer's first WaitOne returns at once and the queue is
        ' checked immediately.
        _are = New Threading.AutoResetEvent(True)
        _queue = New Queue(Of RecipientInfo)
        _thrdToDB = New Threading.Thread(AddressOf ThrdToDB)
        _queueAREComplete = queueAREComplete
        _interOp = interOp

        _dbConnector = New DatabaseConnector(_interOp.Core)

      End Sub

      Friend Sub Start()
        If _closed Then Exit Sub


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
      ''' Results that arrive after a stop or after Close are dropped, and Set wakes the consumer
      ''' for each accepted result.
      ''' </summary>
      Friend Sub ISDSAddResult(ByRef recipientInfo As RecipientInfo)
        SyncLock _syncObj
          If Not _callStop AndAlso Not _closed Then
            _queue.Enqueue(recipientInfo)
            _are.Set()
          End If
        End SyncLock
      End Sub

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
      ''' Runs on the consumer thread once it ends; later ISDSAddResult calls are skipped through
      ''' _closed, and the Set calls guard against _are being Nothing.
      ''' </summary>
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
      ''' The outer loop waits for a signal, and the inner loop takes one item at a time under the
      ''' lock until the queue is empty. The outer loop repeats while items remain or the search has
      ''' not finished. Example: the search ends while one item is queued; the inner loop handles
      ''' it, reads cnt 0 with isComplete True, and the thread exits.
      ''' </summary>
      Private Sub ThrdToDB()

        Dim cnt As Integer
        Dim info As RecipientInfo
        Dim isComplete As Boolean

        Try

          Do
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo3Text, "Příjemci: Čeká se na data z ISDS.")
            _are.WaitOne()

            If _callStop Then Exit Do

            Do
              If _callStop Then Exit Do

              info = Nothing

              SyncLock _syncObj
                cnt = _queue.Count

                If cnt > 0 Then
                  info = _queue.Dequeue
                  cnt = cnt - 1
                End If
                ' The search thread sets the flag only after its last enqueue, and enqueues take
                ' this lock, so a true flag means the count read here already includes every
                ' result.
                If _isDownloadComplete Then isComplete = True
              End SyncLock

              If info IsNot Nothing Then

                If _callStop Then Exit Do

                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo3Text, "Příjemci: Ověřování vůči záznamům v databázi.")
                ExecuteResult(info)

              End If
            Loop While info IsNot Nothing
            ' A stop leaves both loops at once, without waiting for the search to finish.
            If _callStop Then Exit Do
          Loop While cnt > 0 Or Not isComplete

          If _callStop Then

            _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo3Text, "Příjemci: Ověřování bylo přerušeno uživatelem.")

          Else

            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo3Text, "Příjemci: Ověřování bylo dokončeno.")

          End If

          Try
            If _dbConnector IsNot Nothing Then _dbConnector.Close()
          Catch ex As Exception

          End Try

        Catch ex As Exception
          IsFailed = True
          Dim logger As OperationLog = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedMessagesStore")
          logger.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhalo ověřování příjemců.", ex)
        Finally

          ' Runs even after a failure: SendComplete lets the store thread finish, then the queue
          ' is closed and ThrdWork's wait is released.
          If _storeQueue IsNot Nothing Then _storeQueue.SendComplete()
          Close()
          If _queueAREComplete IsNot Nothing Then _queueAREComplete.Set()
          _queueAREComplete = Nothing

        End Try

      End Sub

      ''' <summary>
      ''' Turns one search outcome into a found type, through the client procedure in the Ok case,
      ''' and forwards the tagged messages to the store queue.
      ''' </summary>
      Private Sub ExecuteResult(result As RecipientInfo)

        Dim stmRes As DataConnector.DataConnector.Results.StmtStoredProcedureResult
        Dim params As Object()
        Dim ex As Exception = Nothing
        Dim klientType As Byte

        Select Case result.DownloadState

          Case RecipientInfo.DownloadStateEnum.Exception

            _storeQueue.AddResult(result.GetResult(DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.RecipientOnISNoDbMatch))
            result.Close()

          Case RecipientInfo.DownloadStateEnum.NotFound

            _storeQueue.AddResult(result.GetResult(DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.RecipientNotOnISMatch))
            result.Close()

          Case RecipientInfo.DownloadStateEnum.Ok

            ' Classification depends only on whether the type text contains "FO".
            If result.DbType.Contains("FO") Then
              klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.OneMatch
            Else
              klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.UnsupportedIsdsDbType
            End If

            If klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.OneMatch Or
              klientType = DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.UnsupportedIsdsDbType Then

              ' Connects on first use; the connection is reused for later recipients and closed
              ' when the thread ends.
              If Not _dbConnector.IsConnected Then _dbConnector.Connect(ex)
              ' Thirteen values in a fixed order; returned parameters 0, 1 and 2 are read below as
              ' client ID, client-address ID and found type.
              params = New Object() {
                result.RecipientId, klientType, result.IC, result.Person_FirstName,
                result.Person_LastName, result.Birth_Date, result.Recipient, result.RecipientAddress,
                result.DbType, Nothing, Nothing, Nothing, Nothing}

              stmRes = _dbConnector.ExecuteSP("DataboxKlientCreateIfNotFoundSp", DataConnector.DataConnector.SqlParamValue.CreateParams(params), True, 60, _interOp)
              ' Throwing ends ThrdToDB through its Catch, which sets IsFailed and makes ThrdWork
              ' report failure.
              If stmRes.Exception IsNot Nothing Then Throw stmRes.Exception

              Dim foundType As Byte = CType(stmRes.ReturnedParams(2).Value, Byte)

              Dim klientId As Integer = CType(stmRes.ReturnedParams(0).Value, Integer)
              Dim klientAdrId As Integer = CType(stmRes.ReturnedParams(1).Value, Integer)

              ' Client IDs are attached unless the procedure returns RecipientNotOnISNoDbMatch, in
              ' which case only the type is stamped.
              If foundType <> DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.RecipientNotOnISNoDbMatch Then
                _storeQueue.AddResult(result.GetResult(klientId, klientAdrId, foundType))
              Else
                _storeQueue.AddResult(result.GetResult(foundType))
              End If

              result.Close()
            Else
              _storeQueue.AddResult(result.GetResult(DataObjects.OutgoingDownloadedMessage.ISKlientFoundTypeEnum.NoSupportedIsdsDbType))
              result.Close()
            End If

            ' The recipient's second progress step is added here, only in the Ok case.
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)

        End Select

      End Sub

    End Class

    ''' <summary>
    ''' Runs a single thread that writes queued messages to the database one by one until its input
    ''' is complete or a stop is requested.
    ''' </summary>
    Friend Class StoreQueue

      Private _queue As Queue(Of DataObjects.OutgoingDownloadedMessage)
      Private _interOp As InterOpObject
      Private _dataBoxId As String
      Private _syncObj As Object = New Object
      Private _isComplete As Boolean

      Private _are As Threading.AutoResetEvent
      Private _queueAREComplete As Threading.ManualResetEvent
      Private _thrdToDB As Threading.Thread
      Private _closed As Boolean
      Private _dbConnector As DatabaseConnector
      ''' <summary>
      ''' Used only as the total in status text.
      ''' </summary>
      Private _maxCnt As Integer
      Private _idVlastnik As String
      Private _idUcet As String

      Private _isKlientSearch As Boolean

      Private _callStop As Boolean

      Friend Property IsFailed As Boolean

      Friend Sub New(interOp As InterOpObject, dataBoxId As String,
                     queueAREComplete As Threading.ManualResetEvent, maxCnt As Integer,
                     idVlastnik As String, idUcet As String)

        _dataBoxId = dataBoxId

        _are = New Threading.AutoResetEvent(True)
        _queue = New Queue(Of DataObjects.OutgoingDownloadedMessage)
        _thrdToDB = New Threading.Thread(AddressOf ThrdToDB)
        _queueAREComplete = queueAREComplete
        _interOp = interOp

        _maxCnt = maxCnt
        _idVlastnik = idVlastnik
        _idUcet = idUcet

        _dbConnector = New DatabaseConnector(_interOp.Core)

      End Sub

      Friend Sub Start(isKlientSearch As Boolean)

        If _closed Then Exit Sub

        _isKlientSearch = isKlientSearch
        ' Without a recipient lookup no SendComplete will come, so the queue starts out complete.
        If Not _isKlientSearch Then _isComplete = True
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
      ''' Unlocked; it is only called before Start, while no reader thread exists.
      ''' </summary>
      Friend Sub AddResultNotSync(message As DataObjects.OutgoingDownloadedMessage)

        _queue.Enqueue(message)

      End Sub


      ''' <summary>
      ''' Adds a whole batch under the lock and wakes the writer once; batches that arrive after a
      ''' stop or close are dropped.
      ''' </summary>
      Friend Sub AddResult(ByRef messages As DataObjects.OutgoingDownloadedMessage())
        SyncLock _syncObj
          If Not _callStop AndAlso Not _closed Then
            For Each rec As DataObjects.OutgoingDownloadedMessage In messages
              _queue.Enqueue(rec)
            Next

            _are.Set()

          End If
        End SyncLock
      End Sub

      ''' <summary>
      ''' Called by the recipient queue's Finally; after it, the writer ends once its queue is
      ''' empty.
      ''' </summary>
      Friend Sub SendComplete()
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
      ''' Same drain pattern as RecipientsQueue.ThrdToDB. Example with no lookup and two queued
      ''' messages: the initially set event passes, both are written, cnt is 0 and isComplete is
      ''' True, so the thread exits.
      ''' </summary>
      Private Sub ThrdToDB()

        Dim cnt As Integer
        Dim info As DataObjects.OutgoingDownloadedMessage
        Dim isComplete As Boolean

        Dim processedCnt As Integer = 0

        Try

          Do
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Zprávy: Čeká se na data (" & processedCnt & "/" & _maxCnt & ").")
            _are.WaitOne()

            If _callStop Then Exit Do

            Do
              If _callStop Then Exit Do

              info = Nothing

              SyncLock _syncObj
                cnt = _queue.Count

                If cnt > 0 Then
                  info = _queue.Dequeue
                  cnt = cnt - 1
                End If
                If _isComplete Then isComplete = True
              End SyncLock

              If info IsNot Nothing Then

                If _callStop Then Exit Do

                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Zprávy: Zápis do databáze (" & processedCnt & "/" & _maxCnt & ").")
                ExecuteResult(info)
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                ' Incremented after the write, so the status text shows the count done before the
                ' current message.
                processedCnt += 1

              End If
            Loop While info IsNot Nothing
            If _callStop Then Exit Do
          Loop While cnt > 0 Or Not isComplete

          If _callStop Then

            _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "Zprávy: Zápis byl přerušen uživatelem.")

          Else

            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Příjemci: Zápis " & _maxCnt & "  zpráv byl dokončen.")

          End If

        Catch ex As Exception
          IsFailed = True
          Dim logger As OperationLog = OperationLog.CreateLog(_interOp.Core, "OutgoingDownloadedMessagesStore")
          logger.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhal zápis příjemců.", ex)
        Finally

          ' The Finally always runs, so the event ThrdWork waits on is set even when a write
          ' fails.
          Try
            If _dbConnector IsNot Nothing Then _dbConnector.Close()
          Catch ex As Exception

          End Try

          Close()

          _queueAREComplete.Set()
          _queueAREComplete = Nothing

        End Try

      End Sub

      ''' <summary>
      ''' Writes one message with its ISDS envelope fields and resolved client data through a single
      ''' stored-procedure call.
      ''' </summary>
      Private Sub ExecuteResult(result As DataObjects.OutgoingDownloadedMessage)

        Dim stmRes As DataConnector.DataConnector.Results.StmtStoredProcedureResult
        Dim params As Object()
        Dim ex As Exception = Nothing
        Dim msgData As WSDM_Info.tRecord = result.MessageData
        Dim acceptanceTimeMs As Date?
        Dim deliveryTimeMs As Date?

        ' Drops the milliseconds; for example, 10:15:30.456 becomes 10:15:30.000.
        If result.AcceptanceTime IsNot Nothing Then
          acceptanceTimeMs = result.AcceptanceTime.Value.AddMilliseconds(-1 * result.AcceptanceTime.Value.Millisecond)
        End If

        If result.DeliveryTime IsNot Nothing Then
          deliveryTimeMs = result.DeliveryTime.Value.AddMilliseconds(-1 * result.DeliveryTime.Value.Millisecond)
        End If

        ' Connects lazily, and the connection is kept for the following messages.
        If Not _dbConnector.IsConnected Then _dbConnector.Connect(ex)
        ' A plain ordered array of 33 values, so reordering it changes which value goes to which
        ' procedure parameter.
        params = New Object() {_dataBoxId, result.MsgId, acceptanceTimeMs,
          deliveryTimeMs, result.Status, msgData.dmAllowSubstDelivery,
          msgData.dmAnnotation, msgData.dmLegalTitleLaw, msgData.dmLegalTitlePar, msgData.dmLegalTitlePoint,
          msgData.dmLegalTitleSect, msgData.dmLegalTitleYear, msgData.dmPersonalDelivery, msgData.dbIDRecipient,
          msgData.dmRecipient, msgData.dmRecipientAddress, msgData.dmRecipientIdent, msgData.dmRecipientOrgUnit,
          msgData.dmRecipientOrgUnitNum, msgData.dmRecipientRefNumber, msgData.dbIDSender, msgData.dmSender,
          msgData.dmSenderAddress, msgData.dmSenderIdent, msgData.dmSenderOrgUnit, msgData.dmSenderOrgUnitNum,
          msgData.dmSenderRefNumber, msgData.dmToHands, result.ISIdKlient, result.ISIdKlientAdr, result.ISKlientFoundType, _idVlastnik, _idUcet}

        stmRes = _dbConnector.ExecuteSP("DataboxOutgoingDownloadedMessageStoreSp", DataConnector.DataConnector.SqlParamValue.CreateParams(params), True, 60, _interOp)
        ' A failed write ends the storing, so the run is not reported as stored.
        If stmRes.Exception IsNot Nothing Then Throw stmRes.Exception

      End Sub

    End Class

  End Class

End Namespace
