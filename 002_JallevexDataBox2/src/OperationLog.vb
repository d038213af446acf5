' Logs one operation to the database. WriteBegin inserts a row into databoxOperations, event
' writes add rows to databoxOperationEvents keyed by that row's identity, and WriteEnd updates the
' row with counts, timing and the highest message level seen. CreateLog builds the instance and
' connects without throwing; failures from connecting or writing are kept in LogException and
' reported as False returns. All database writes and Close share one lock object. The expected
' order is CreateLog, WriteBegin, any event writes, then WriteEnd, which closes the connector.
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient

Public Class OperationLog
    Dim _dataConnector As DatabaseConnector
    Dim _opName As String
    ''' <summary>
    ''' Holds the most recent failure from connecting or any write. Each later failure overwrites
    ''' it, and a success never clears it.
    ''' </summary>
    Dim _logException As Exception = Nothing
    ''' <summary>
    ''' Identity of the operation row, set by WriteBegin. It stays zero before that, so events
    ''' written earlier carry OperationId 0.
    ''' </summary>
    Dim _logId As Integer
    ''' <summary>
    ''' Serialises WriteBegin, WriteEnd, event inserts and Close on the shared connector and fields.
    ''' </summary>
    Dim _syncObj As New Object
    Dim _affectedRows As Integer
    Dim _warningsCount As Integer
    Dim _errorCount As Integer
    Dim _isCritical As Boolean
    Dim _eventsCount As Integer
    ''' <summary>
    ''' Only ever raised, by comparing enum values, so the ordering of LoggerMsgTypeEnum decides
    ''' which level wins. WriteEnd stores it as OpState.
    ''' </summary>
    Dim _maxLevel As LoggerMsgTypeEnum = LoggerMsgTypeEnum.Info
    Dim _startTime As DateTime

    Public ReadOnly Property LogId As Integer
        Get
            Return _logId
        End Get
    End Property

    ''' <summary>
    ''' Private, so instances come only from CreateLog, which also connects.
    ''' </summary>
    Private Sub New(core As Core, opName As String)
        _opName = opName
        _dataConnector = New DatabaseConnector(core)
    End Sub

    Public Shared Function CreateLog(core As Core, opName As String) As OperationLog
        Dim log As New OperationLog(core, opName)

        ' Connect is handed the log's exception field, and its outcome is not checked here. A
        ' failed connection surfaces through LogException or through later writes returning False.
        If Not log._dataConnector.IsConnected Then
            log._dataConnector.Connect(log._logException)
        End If

        Return log
    End Function

    Public ReadOnly Property LogException As Exception
        Get
            Return _logException
        End Get
    End Property

    Public ReadOnly Property OperationName As String
        Get
            Return _opName
        End Get
    End Property

    ''' <summary>
    ''' Callers may overwrite this directly. WriteEnd sends whatever value it holds at that moment.
    ''' </summary>
    Public Property RowsAffected As Integer
        Set(ByVal value As Integer)
            _affectedRows = value
        End Set
        Get
            Return _affectedRows
        End Get
    End Property

    ''' <summary>
    ''' The event writers also increment this, so assigning it replaces any count they have already
    ''' made.
    ''' </summary>
    Public Property WarningsCount As Integer
        Set(ByVal value As Integer)
            _warningsCount = value
        End Set
        Get
            Return _warningsCount
        End Get
    End Property

    ''' <summary>
    ''' Error and Critical events both increment this. A caller's assignment replaces that running
    ''' total.
    ''' </summary>
    Public Property ErrorCount As Integer
        Set(ByVal value As Integer)
            _errorCount = value
        End Set
        Get
            Return _errorCount
        End Get
    End Property

    Public Function WriteBegin(startParams As String) As Boolean
        SyncLock _syncObj
            _startTime = DateAndTime.Now
            ' Inserts the start row and asks for its identity back, so that later events and
            ' WriteEnd can refer to the same row.
            Dim res As DataConnector.DataConnector.Results.StmtReturnScalarValueResult = _dataConnector.RawInsertWithReturnIdentity("databoxOperations",
                                                                       New DataConnector.DataConnector.SqlParam() {
                                                                        New DataConnector.DataConnector.SqlParam("OpName", _opName),
                                                                        New DataConnector.DataConnector.SqlParam("StartTime", _startTime),
                                                                        New DataConnector.DataConnector.SqlParam("StartParams", startParams)
                                                                       }, False, -2)
            If res.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK Then
                ' Leaves _logId at its previous value, so the caller must check the False return
                ' before writing events.
                _logException = res.Exception : Return False
            End If

            ' Converts the returned identity scalar to the Integer id used as the key for every
            ' later write.
            _logId = CType(res.Value, Integer)
            Return True
        End SyncLock
    End Function

    Public Function WriteEnd(ByVal [message] As String) As Boolean
        Dim ok As Boolean = False
        Dim endDt As DateTime = DateAndTime.Now
        SyncLock _syncObj
            ' Measures elapsed time from WriteBegin in whole seconds with CInt rounding. For
            ' example, 2.6 s becomes 3 and 2.5 s becomes 2 under banker's rounding.
            Dim usedTime As Integer = CInt((New TimeSpan(endDt.Ticks - _startTime.Ticks)).TotalSeconds)
            ' Updates only the row whose Id matches _logId, writing the final counters and the
            ' highest level.
            Dim res As DataConnector.DataConnector.Results.StmtCommandResult = _dataConnector.RawUpdate("databoxOperations",
                                                                        New DataConnector.DataConnector.SqlParam() {
                                                                         New DataConnector.DataConnector.SqlParam("OpState", CByte(_maxLevel)),
                                                                         New DataConnector.DataConnector.SqlParam("EndMessage", [message]),
                                                                         New DataConnector.DataConnector.SqlParam("EndTime", endDt),
                                                                         New DataConnector.DataConnector.SqlParam("UsedTime", usedTime),
                                                                         New DataConnector.DataConnector.SqlParam("RowsAffected", _affectedRows),
                                                                         New DataConnector.DataConnector.SqlParam("WarningsCount", _warningsCount),
                                                                         New DataConnector.DataConnector.SqlParam("ErrorCount", _errorCount),
                                                                         New DataConnector.DataConnector.SqlParam("EventsCount", _eventsCount)
                                                                        },
                                                                       New DataConnector.DataConnector.SqlParam() {
                                                                        New DataConnector.DataConnector.SqlParam("Id", _logId)
                                                                       }, False, -2)
            ' A failed update still falls through to Close, so the connector is released either
            ' way.
            If res.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK Then
                _logException = res.Exception
            Else
                ok = True
            End If
        End SyncLock

        ' Close takes the lock itself, so an event write under way finishes first. Once the
        ' connector is dropped, later event writes fail inside the Try and return False.
        Close()
        Return ok
    End Function

    ''' <summary>
    ''' Shared by all public event writers. It inserts one event row under the lock and counts it.
    ''' </summary>
    Private Function OperationEventWriteInternal(ByVal msgType As LoggerMsgTypeEnum, ByVal msgId As Integer, ByVal msg As String, ByVal ex As String) As Boolean
        SyncLock _syncObj
            Try
                ' The level is raised before the insert, so a failed insert still affects the
                ' OpState that WriteEnd writes.
                If _maxLevel < msgType Then
                    _maxLevel = msgType
                End If

                Dim res As DataConnector.DataConnector.Results.StmtReturnScalarValueResult = _dataConnector.RawInsert("databoxOperationEvents",
                                                New DataConnector.DataConnector.SqlParam() {
                                                New DataConnector.DataConnector.SqlParam("OperationId", _logId),
                                                New DataConnector.DataConnector.SqlParam("EventDate", DateAndTime.Now),
                                                New DataConnector.DataConnector.SqlParam("MsgType", CByte(msgType)),
                                                New DataConnector.DataConnector.SqlParam("MsgId", msgId),
                                                New DataConnector.DataConnector.SqlParam("Msg", [msg]),
                                                New DataConnector.DataConnector.SqlParam("Ex", ex)
                                                }, False, -2)
                If res.State <> DataConnector.DataConnector.SqlStmtStateEnum.OK Then
                    _logException = res.Exception : Return False
                End If

                ' Only inserts that succeed are counted, so EventsCount can be lower than the
                ' number of calls.
                _eventsCount += 1
                Return True
            Catch ex2 As Exception
                _logException = ex2 : Return False
            End Try

        End SyncLock
    End Function


    ''' <summary>
    ''' Counters change outside the lock, hence Interlocked. They rise even when the row insert
    ''' later fails. Critical counts as an error and also sets _isCritical.
    ''' </summary>
    Public Function OperationEventWrite(ByVal msgType As LoggerMsgTypeEnum, ByVal msgId As Integer, ByVal msg As String, ByVal ex As String) As Boolean
        Select Case msgType
            Case LoggerMsgTypeEnum.Error
                Threading.Interlocked.Increment(_errorCount)
            Case LoggerMsgTypeEnum.Warning
                Threading.Interlocked.Increment(_warningsCount)
            Case LoggerMsgTypeEnum.Critical
                Threading.Interlocked.Increment(_errorCount) : _isCritical = True
        End Select

        Return OperationEventWriteInternal(msgType, msgId, msg, ex)
    End Function

    ''' <summary>
    ''' Same counting as the overload above. The message id comes from the exception's Number when
    ''' the exception is a SqlException or the connector's statement exception.
    ''' </summary>
    Public Function OperationEventWrite(ByVal msgType As LoggerMsgTypeEnum, ByVal msg As String, ByVal ex As Exception) As Boolean
        Dim exMsgId As Integer
        Dim exStr As String = Nothing
        Select Case msgType
            Case LoggerMsgTypeEnum.Error
                Threading.Interlocked.Increment(_errorCount)
            Case LoggerMsgTypeEnum.Warning
                Threading.Interlocked.Increment(_warningsCount)
            Case LoggerMsgTypeEnum.Critical
                Threading.Interlocked.Increment(_errorCount) : _isCritical = True
        End Select

        ' A Nothing exception stores Nothing as the text, and the message id falls to -1.
        If ex IsNot Nothing Then
            exStr = ex.ToString()
        End If

        If TypeOf ex Is SqlException Then
            exMsgId = DirectCast(ex, SqlException).Number
        ElseIf TypeOf ex Is DataConnector.DataConnector.SqlExecuteStmtException Then
            exMsgId = DirectCast(ex, DataConnector.DataConnector.SqlExecuteStmtException).Number
        Else
            exMsgId = -1
        End If
        Return OperationEventWriteInternal(msgType, exMsgId, msg, exStr)
    End Function


    ''' <summary>
    ''' Writes one event row per event collected on a statement result, all with the same msg. An
    ''' empty Events list writes nothing and returns True.
    ''' </summary>
    Public Function OperationEventWrite(ByVal msg As String, ByVal stmtResult As DataConnector.DataConnector.Results.StmtResult) As Boolean
        Dim msgId As Integer
        Dim ex As String
        Dim [type] As LoggerMsgTypeEnum
        Dim sts As Boolean = True


        For Each stmtEvent As DataConnector.DataConnector.StmtEvent In stmtResult.Events
            If stmtEvent.Type = DataConnector.DataConnector.SqlStmtEventTypeEnum.Print Then
                ' Print output is logged at Debug level with id 0, and its text goes in the Ex
                ' column. It does not touch the warning or error counters.
                [type] = LoggerMsgTypeEnum.Debug : ex = stmtEvent.PrintText : msgId = 0
            Else
                ' Server error class decides the level. For example, class 10 is logged as a
                ' Warning, while class 16 is logged as an Error and increments _errorCount.
                If stmtEvent.Error.Class < 11 Then
                    [type] = LoggerMsgTypeEnum.Warning : Threading.Interlocked.Increment(_warningsCount)
                Else
                    [type] = LoggerMsgTypeEnum.Error : Threading.Interlocked.Increment(_errorCount)
                End If

                msgId = stmtEvent.Error.Number : ex = stmtEvent.Error.Message
            End If

            sts = OperationEventWriteInternal([type], msgId, msg, ex)
            ' Stops at the first failed insert, so the remaining events are neither written nor
            ' counted.
            If Not sts Then Exit For
        Next

        Return sts
    End Function

    ''' <summary>
    ''' Safe to call repeatedly: the connector is closed once and then set to Nothing, so later
    ''' calls do nothing.
    ''' </summary>
    Public Sub Close()
        SyncLock _syncObj
            If _dataConnector IsNot Nothing Then
                _dataConnector.Close()
                _dataConnector = Nothing
            End If
        End SyncLock
    End Sub
End Class
