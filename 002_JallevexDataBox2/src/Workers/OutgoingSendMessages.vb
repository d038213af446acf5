' Sends the queued outgoing data-box messages of one account on its own worker thread and reports
' progress and the outcome through the shared InterOpObject. Start opens an operation log and
' launches ThrdWork. ThrdWork asks the database for the pending messages. For each one it runs a
' store procedure that returns an envelope row and file rows, builds a tMessageCreateInput with
' PrepareMessage, and hands it to SendAndFinalize. SendAndFinalize picks the ordinary or the
' large-message service call by total attachment size, then records the outcome through
' FinalizeMessage. StopByUser only raises a flag that the loop polls, and each exit path of
' ThrdWork ends by calling FinishWithException.
Imports System.IO
Imports DataConnector.DataConnector
Imports Jallevex.DataBox2.Services
Imports Jallevex.DataBox2.Services.ISDSServices.WSDM_Operations

Namespace Workers

    Partial Public Class OutgoingSendMessages
        Implements IOperationWorker

        ''' <summary>
        ''' Channel to the caller: it receives label and progress-bar messages, the operation log,
        ''' and the begin and finish notifications, and it carries the log whose LogId the prepare
        ''' procedure needs.
        ''' </summary>
        Private WithEvents _interOp As InterOpObject
        ''' <summary>
        ''' Account resolved once in the constructor; it supplies the DataBoxId and Owner used in
        ''' the log header and procedure parameters, and it is handed to the service Connector.
        ''' </summary>
        Private _acct As ConfigRunningValues.ConfigRunningAccount
        Private _thrdWork As Threading.Thread
        ''' <summary>
        ''' Set by StopByUser and polled by ThrdWork, once before the message list is walked and
        ''' once before each message, so a message already being sent is completed.
        ''' </summary>
        Private _callStop As Boolean
        Private _callStopInternal As Boolean
        ''' <summary>
        ''' Created in Start. ThrdWork writes events and RowsAffected to it, and FinishWithException
        ''' closes it with WriteEnd, so Start must run before the worker thread does anything.
        ''' </summary>
        Private _log As OperationLog

        ''' <summary>
        ''' Outcome fields that FinishWithException fills in before it notifies the caller; the
        ''' initial values stand until then.
        ''' </summary>
        Private _opState As Boolean = True
        Private _opMessage As String = "OK"
        Private _opException As Exception = Nothing

        ''' <summary>
        ''' Resolves the enabled account for the given data box id by taking the first match. Any
        ''' failure of that lookup, including an empty match list with no element 0, becomes an
        ''' ArgumentException naming the id, and a null id is shown as empty text. The instance
        ''' registers itself as the InterOpObject's worker only when no worker is set yet, so an
        ''' existing worker is kept.
        ''' </summary>
        Public Sub New(interOp As InterOpObject, dataBoxId As String)
            _interOp = interOp
            Dim lookupEx As Exception = Nothing
            Try
                _acct = ConfigRunningValues.GetEnabledAcctByDataBoxIds({dataBoxId}).ToArray()(0)
            Catch ex As Exception
                lookupEx = ex
            End Try

            If Not lookupEx Is Nothing Then
                Dim id As String = ""
                If Not dataBoxId Is Nothing Then id = dataBoxId
                Throw New ArgumentException($"DataBoxId {id} nebyl nalezen.")
            End If

            If _interOp.Worker Is Nothing Then
                _interOp.Worker = Me
            End If
        End Sub

        ''' <summary>
        ''' Opens the operation log before any thread exists. If WriteBegin fails, the log's
        ''' exception is handed back through fEx and no thread is started, so the caller must check
        ''' fEx. On success the log is also published on _interOp, where ThrdWork later reads its
        ''' LogId.
        ''' </summary>
        Public Sub Start(ByRef fEx As Exception) Implements IOperationWorker.Start
            _log = OperationLog.CreateLog(_interOp.Core, "SendMessages")
            If _log.WriteBegin($"DataBoxId: {_acct.DataBoxId} Name: {_acct.Owner}") = False Then
                fEx = _log.LogException
                Exit Sub
            End If
            _interOp.Log = _log

            _thrdWork = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThrdWork))
            ' A foreground thread, so the process does not exit while messages are still being
            ' sent.
            _thrdWork.IsBackground = False
            _thrdWork.Name = "SendMessages_Work"
            ' The caller is told that work has begun before the thread starts, so the finish
            ' notification from FinishWithException cannot arrive first.
            _interOp.WorkerBeginWork()
            _thrdWork.Start()
        End Sub

        ''' <summary>
        ''' Only requests a stop: it updates the label, raises the flags and switches the reported
        ''' state to StoppingByUser. The running thread notices the flag at its next check. Because
        ''' _callStop is then set, FinishWithException reports the run as not successful even for an
        ''' Info finish.
        ''' </summary>
        Friend Sub StopByUser()
            _interOp.WorkerSetMessage(5, WorkerMessageTypeEnum.LabelInfo1Text, "Probíhá ukončení uživatelem.")
            _callStop = True
            _callStopInternal = True
            _interOp.WorkerChangeState(WorkerWorkStateEnum.StoppingByUser, Nothing)
        End Sub

        ''' <summary>
        ''' Interface entry point that forwards to the Friend StopByUser.
        ''' </summary>
        Private Sub IOperationWorker_StopByUser() Implements IOperationWorker.StopByUser
            StopByUser()
        End Sub

        ''' <summary>
        ''' Body of the worker thread. It connects to the database, fetches the pending messages for
        ''' the account owner under this log's id, and processes them one at a time. A failure
        ''' inside one message is logged and the loop moves on. Only failures before the loop or
        ''' outside the per-message handler end the run early.
        ''' </summary>
        Private Sub ThrdWork()
            Dim connectEx As Exception = Nothing
            Dim ct As Integer = 0
            Dim connector As Services.Connector = Nothing
            Dim dbConnector As DatabaseConnector = Nothing

            Try
                dbConnector = New DatabaseConnector(_interOp.Core)
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Připojování k databázi")
                dbConnector.Connect(connectEx)
                If Not connectEx Is Nothing Then
                    FinishWithException(LoggerMsgTypeEnum.Critical, "Selhalo připojení k databázi", connectEx)
                    Exit Sub
                End If

                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, "Seznam zpráv pro odeslání")
                Dim result As Results.StmtStoredProcedureResult
                ' Column 0 of each returned row is used below as the message's external id.
                result = dbConnector.ExecuteSP("DataboxSendMessagesPrepareSp", SqlParamValue.CreateParams(_acct.Owner, _interOp.Log.LogId), False, 0, _interOp)
                If result.State <> SqlStmtStateEnum.OK Then
                    FinishWithException(LoggerMsgTypeEnum.Critical, "Selhalo volání SP: DataboxSendMessagesPrepareSp", result.Exception)
                    If dbConnector Is Nothing = False Then dbConnector.Close() : dbConnector = Nothing
                    Exit Sub
                End If

                Dim ctAll As Integer = result.ActiveResult.Data.Count
                ' An empty list ends the run as an Info outcome with nothing sent and no log event
                ' apart from WriteEnd.
                If ctAll = 0 Then
                    FinishWithException(LoggerMsgTypeEnum.Info, "Nebyla nalezena žádná zpráva pro odeslání", Nothing)
                    If dbConnector Is Nothing = False Then dbConnector.Close() : dbConnector = Nothing
                    Exit Sub
                End If

                ' A stop requested while the list was being prepared ends the run before any
                ' message is touched.
                If _callStop Then
                    FinishWithException(LoggerMsgTypeEnum.Info, "Operace přerušena uživatelem", result.Exception)
                    If Not dbConnector Is Nothing Then dbConnector.Close() : dbConnector = Nothing
                    Exit Sub
                End If

                _log.OperationEventWrite(LoggerMsgTypeEnum.Info, $"Bylo nalezeno {ctAll} zpráv k odeslání", Nothing)
                ' The bar gets three units per message. Each failure branch in the loop before
                ' sending adds one unit after the store call and two more before it skips, so a
                ' skipped message still uses its full three. For example, 4 messages give a
                ' maximum of 12.
                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarSetMaxValue, ctAll * 3)

                For Each row In result.ActiveResult.Data
                    Try
                        If _callStop Then Exit For

                        ct += 1
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, $"Zpracování zprávy ({ct}/{ctAll})")
                        ' Stores and prepares one message from the data box id and the external
                        ' id. The first returned parameter is read as the internal MsgId. Result
                        ' set 0 must hold the envelope and result set 1 the file list.
                        result = dbConnector.ExecuteSP("DataboxSendMessagesStoreExecuteSp", SqlParamValue.CreateParams(_acct.DataBoxId, row(0), Nothing), True, 60, _interOp)
                        _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                        If result.State <> SqlStmtStateEnum.OK Then
                            ' A UserError from the procedure is recorded against the row with
                            ' status code EC and the procedure's message. Any other failure is
                            ' only logged. Either way the message is skipped.
                            If result.State = SqlStmtStateEnum.UserError Then
                                Dim resultUpdate As Results.StmtStoredProcedureResult
                                resultUpdate = dbConnector.ExecuteSP("DataboxSendMessagesUpdatePodatelnaStavSp", SqlParamValue.CreateParams(row(0), "EC", result.Exception.Message), True, 60, _interOp)
                                _log.OperationEventWrite(LoggerMsgTypeEnum.Error, result.Exception.Message, Nothing)
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                            Else
                                _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Selhala příprava zprávy s ExternalID = " & row(0), result.Exception)
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                                _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                            End If
                            Continue For
                        End If

                        ' Fewer than two result sets means the envelope or the file list is
                        ' missing, so the message is skipped without being sent.
                        If result.Results.Count < 2 Then
                            '***byl výsledek SELECTem -> env + soubory
                            _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Zpráva " & result.ReturnedParams.Item(0).Value & ": Po přípravě zprávy se vrátilo málo resultů.", Nothing)
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                            Continue For
                        End If

                        ' The envelope set must have exactly one row because only row 0 is read
                        ' below; zero or several rows skip the message.
                        If result.Results.Item(0).Data.Count <> 1 Then
                            _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Zpráva " & result.ReturnedParams.Item(0).Value & ": Pro obálku zprávy se vrátil nesprávný počet záznamů.", Nothing)
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                            Continue For
                        End If

                        ' A call that succeeded but has a non-Success severity only adds a warning
                        ' built from the first event; the message is still sent.
                        If result.Severity <> Results.StmtResult.SeverityEnum.Success Then
                            '***nastala nějaká chyba, že call SP a získání dat jsou OK, informace píšu do logu jako WARNING
                            _log.OperationEventWrite(LoggerMsgTypeEnum.Warning, "Zpráva " & result.ReturnedParams.Item(0).Value & ": " & result.Events(0).Error.Message, Nothing)
                        End If

                        Dim msg As New MsgInfo
                        With msg
                            .ExternalId = row(0)
                            .MsgId = CType(result.ReturnedParams.Item(0).Value, Integer)
                        End With
                        Dim rowEnv As DataRow
                        Dim rowFiles As DataRowCollection
                        rowEnv = result.Results.Item(0).GetDataTable.Rows(0)
                        rowFiles = result.Results.Item(1).GetDataTable.Rows
                        msg.Msg = PrepareMessage(rowEnv, rowFiles)
                        ' The service connector is created by the first message that reaches
                        ' sending and reused for the rest, so a run that skips every message never
                        ' opens it.
                        If connector Is Nothing Then
                            connector = New Services.Connector(_acct)
                        End If

                        SendAndFinalize(connector, dbConnector, msg)
                    Catch ex As Exception
                        _log.OperationEventWrite(LoggerMsgTypeEnum.Error, "Zpráva " & result.ReturnedParams.Item(0).Value & ": " & ex.Message, ex)
                    End Try
                Next

                '***vše v try proběhlo, teď probeha commit transakcí a quit
                If Not dbConnector Is Nothing Then dbConnector.Close() : dbConnector = Nothing
                ' Both connections are set to Nothing after closing so that the outer Catch does
                ' not close them again.
                If connector Is Nothing = False Then connector.Close() : connector = Nothing

                Dim ex1 As Exception = Nothing
                ' Only the exception of the last store result, if any, is carried into the final
                ' report; earlier per-message errors appear only in the log.
                If Not result Is Nothing AndAlso Not result.Exception Is Nothing Then ex1 = result.Exception
                If _callStop Then
                    FinishWithException(LoggerMsgTypeEnum.Info, "Operace přerušena uživatelem", ex1)
                Else
                    FinishWithException(LoggerMsgTypeEnum.Info, "Operace byla dokončena", ex1)
                End If

            Catch ex As Exception
                ' Reached for exceptions outside the per-message handler; both connections are
                ' closed before the run is reported as Critical.
                If Not dbConnector Is Nothing Then dbConnector.Close() : dbConnector = Nothing
                If connector Is Nothing = False Then connector.Close() : connector = Nothing
                FinishWithException(LoggerMsgTypeEnum.Critical, "Selhalo odeslání zpráv.", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Sends one prepared message and records the outcome. A message with no files array is not
        ''' sent and is finalized as failed. Otherwise the attachment total picks the path: with a
        ''' limit of 4,000 bytes, a 5,000-byte total goes to the large-message call when
        ''' OdesilatVODZ is true, and otherwise fails with an exception that FinalizeMessage stores
        ''' with state 0. RowsAffected grows by one for each message that completes this method.
        ''' </summary>
        Private Sub SendAndFinalize(connector As Services.Connector, dbConnector As DatabaseConnector, msgInfo As MsgInfo)
            Dim sendEx As Exception = Nothing
            Dim newMsgId As String = Nothing
            If msgInfo.Msg.dmFiles Is Nothing Then
                Dim m As String = "Zpráva ExternalId = " & msgInfo.ExternalId & " MsgId = " & msgInfo.MsgId & " nemá žádné přílohy"
                _log.OperationEventWrite(LoggerMsgTypeEnum.Error, m, Nothing)
                sendEx = New Exception(m)
            End If

            Dim sumFsize As Long
            If sendEx Is Nothing Then
                ' Only attachments whose Item is set count toward the size, an XML one with its
                ' UTF-8 text. For example, items of 1,000, 2,000 and 500 bytes sum to 3,500, and
                ' that total is compared with the account's limit for ordinary messages.
                sumFsize = msgInfo.Msg.dmFiles.Where(Function(x) Not x.Item Is Nothing).Select(Function(x) If(TypeOf x.Item Is Byte(), CType(x.Item, Byte()).Length, System.Text.Encoding.UTF8.GetByteCount(CType(x.Item, Xml.XmlElement).OuterXml))).Sum
                If sumFsize <= connector.LimitProObycejneZpravy Then
                    ' Both service calls hand back any failure through sendEx, and their return
                    ' value is kept as the new message id.
                    newMsgId = Operations.Operations_CreateMessage(connector, msgInfo.Msg, sendEx)
                Else
                    If connector.OdesilatVODZ Then
                        newMsgId = Operations.Operations_VODZ_CreateBigMessage(connector, msgInfo.Msg, sendEx)
                    Else
                        sendEx = New Exception("Máte nastaveno v účtu " & connector.DataBoxId & " že nechcete oesílat velkoobjemové zprávy.")
                    End If
                End If
            End If
            If Not sendEx Is Nothing Then
                ' A WebException adds one progress unit and returns without calling
                ' FinalizeMessage, so the finalize procedure is not called for this message.
                If TypeOf sendEx Is System.Net.WebException Then
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Error, $"Zpráva ExternalId = {msgInfo.ExternalId} MsgId = {msgInfo.MsgId}", sendEx)
                    _log.RowsAffected += 1
                    Exit Sub
                End If
                ' An ISDS error is logged with its StatusCode as the event code when that code is
                ' numeric, and with the code appended to the text otherwise. Every non-web failure
                ' is stored on msgInfo so that FinalizeMessage records it.
                If TypeOf sendEx Is ISDSException Then
                    msgInfo.Ex = sendEx
                    If IsNumeric(CType(sendEx, ISDSException).StatusCode) Then
                        _log.OperationEventWrite(LoggerMsgTypeEnum.Error, CInt(CType(sendEx, ISDSException).StatusCode), $"Odeslání zprávy ExternalId = {msgInfo.ExternalId} MsgId = {msgInfo.MsgId} skončilo chybou.", sendEx.Message)
                    Else
                        _log.OperationEventWrite(LoggerMsgTypeEnum.Error, $"Odeslání zprávy ExternalId = {msgInfo.ExternalId} MsgId = {msgInfo.MsgId} skončilo chybou. SC={CType(sendEx, ISDSException).StatusCode}", sendEx)
                    End If
                Else
                    msgInfo.Ex = sendEx
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Error, $"Odeslání zprávy ExternalId = {msgInfo.ExternalId} MsgId = {msgInfo.MsgId} skončilo chybou.", sendEx)
                End If
            Else
                ' The id assigned by the service is kept and passed to the finalize procedure as
                ' its third parameter.
                msgInfo.Id = newMsgId
            End If
            FinalizeMessage(dbConnector, msgInfo)
            _log.RowsAffected += 1
        End Sub

        ''' <summary>
        ''' Builds the service input from one envelope row and the file rows. IDRecipient is always
        ''' copied. Every other envelope or file column is copied only when it is not DBNull, so
        ''' those members keep their defaults otherwise. Files keep the order of their rows. With no
        ''' file rows dmFiles stays Nothing, which SendAndFinalize reports as a message without
        ''' attachments.
        ''' </summary>
        Private Function PrepareMessage(rowEnv As DataRow, rowFiles As DataRowCollection) As tMessageCreateInput
            Dim msg As New tMessageCreateInput
            Dim msgEnv As New tMessageCreateInputDmEnvelope
            msg.dmEnvelope = msgEnv
            With msgEnv
                .dbIDRecipient = rowEnv("IDRecipient").ToString
                If IsDBNull(rowEnv("AllowSubstDelivery")) = False Then .dmAllowSubstDelivery = rowEnv("AllowSubstDelivery")
                If IsDBNull(rowEnv("Annotation")) = False Then .dmAnnotation = rowEnv("Annotation")
                If IsDBNull(rowEnv("LegalTitleLaw")) = False Then .dmLegalTitleLaw = rowEnv("LegalTitleLaw")
                If IsDBNull(rowEnv("LegalTitlePar")) = False Then .dmLegalTitlePar = rowEnv("LegalTitlePar")
                If IsDBNull(rowEnv("LegalTitlePoint")) = False Then .dmLegalTitlePoint = rowEnv("LegalTitlePoint")
                If IsDBNull(rowEnv("LegalTitleSect")) = False Then .dmLegalTitleSect = rowEnv("LegalTitleSect")
                If IsDBNull(rowEnv("LegalTitleYear")) = False Then .dmLegalTitleYear = rowEnv("LegalTitleYear")
                If IsDBNull(rowEnv("PersonalDelivery")) = False Then .dmPersonalDelivery = rowEnv("PersonalDelivery")
                If IsDBNull(rowEnv("RecipientIdent")) = False Then .dmRecipientIdent = rowEnv("RecipientIdent")
                If IsDBNull(rowEnv("RecipientOrgUnit")) = False Then .dmRecipientOrgUnit = rowEnv("RecipientOrgUnit")
                If IsDBNull(rowEnv("RecipientOrgUnitNum")) = False Then .dmRecipientOrgUnitNum = rowEnv("RecipientOrgUnitNum")
                If IsDBNull(rowEnv("RecipientRefNumber")) = False Then .dmRecipientRefNumber = rowEnv("RecipientRefNumber")
                If IsDBNull(rowEnv("SenderIdent")) = False Then .dmSenderIdent = rowEnv("SenderIdent")
                If IsDBNull(rowEnv("SenderOrgUnit")) = False Then .dmSenderOrgUnit = rowEnv("SenderOrgUnit")
                If IsDBNull(rowEnv("SenderOrgUnitNum")) = False Then .dmSenderOrgUnitNum = rowEnv("SenderOrgUnitNum")
                If IsDBNull(rowEnv("SenderRefNumber")) = False Then .dmSenderRefNumber = rowEnv("SenderRefNumber")
                If IsDBNull(rowEnv("ToHands")) = False Then .dmToHands = rowEnv("ToHands")
                ' dmOVM is a value type, so its Specified flag is raised with it; this is the
                ' usual XmlSerializer convention for emitting an optional value-type member.
                If IsDBNull(rowEnv("OVM")) = False Then .dmOVM = rowEnv("OVM") : .dmOVMSpecified = True
            End With

            If rowFiles Is Nothing = False AndAlso rowFiles.Count > 0 Then
                ReDim msg.dmFiles(rowFiles.Count - 1)
                Dim dmFile As tFilesArrayDmFile
                Dim rowFile As DataRow
                Dim packState As ZfoPackStateEnum
                Dim Binary As Byte()
                Dim Binary_orgSize As Integer
                Dim xml As Xml.XmlDocument
                For i = 0 To rowFiles.Count - 1
                    rowFile = rowFiles(i)
                    dmFile = New tFilesArrayDmFile
                    With dmFile
                        If IsDBNull(rowFile("FileDescr")) = False Then .dmFileDescr = rowFile("FileDescr")
                        If IsDBNull(rowFile("FileGuid")) = False Then .dmFileGuid = rowFile("FileGuid")
                        ' FileMetaType is stored as the name of an enum member. Text that names no
                        ' member makes Enum.Parse throw, which ends this message in ThrdWork's
                        ' per-message Catch.
                        If IsDBNull(rowFile("FileMetaType")) = False Then .dmFileMetaType = CType([Enum].Parse(GetType(tFilesArrayDmFileDmFileMetaType), rowFile("FileMetaType").ToString), tFilesArrayDmFileDmFileMetaType)
                        If IsDBNull(rowFile("Format")) = False Then .dmFormat = rowFile("Format")
                        If IsDBNull(rowFile("UpFileGuid")) = False Then .dmUpFileGuid = rowFile("UpFileGuid")
                        If IsDBNull(rowFile("MimeType")) = False Then .dmMimeType = rowFile("MimeType").ToString
                    End With
                    ' FileState decides how Item is filled: raw bytes, bytes decompressed to
                    ' FileOrgSize, or an XmlElement parsed from the XmlItem text or from the
                    ' bytes, decompressed first when packed. A state outside these cases leaves
                    ' Item unset, so the file adds nothing to the size total in SendAndFinalize.
                    packState = CType(rowFile("FileState"), ZfoPackStateEnum)
                    If IsDBNull(rowFile("BinaryItem")) = False Then
                        Binary = rowFile("BinaryItem") : Binary_orgSize = rowFile("FileOrgSize")
                    Else
                        ' Without binary content, Binary is Nothing and the original size is -1.
                        ' For the BinaryNotTry and BinaryNotPacked states Item then stays Nothing
                        ' and is left out of the size sum.
                        Binary = Nothing : Binary_orgSize = -1
                    End If
                    Select Case packState
                        Case ZfoPackStateEnum.BinaryNotTry, ZfoPackStateEnum.BinaryNotPacked
                            dmFile.Item = Binary
                        Case ZfoPackStateEnum.BinaryPacked
                            Binary = Fncs.Decompress(Binary, 0, Binary.Length, Binary_orgSize)
                            dmFile.Item = Binary
                        Case ZfoPackStateEnum.XML
                            xml = New Xml.XmlDocument
                            ' This state reads the separate XmlItem text column rather than
                            ' BinaryItem and parses it as UTF-8 bytes.
                            xml.Load(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(rowFile("XmlItem").ToString())))
                            dmFile.Item = xml.DocumentElement
                        Case ZfoPackStateEnum.XMLBinaryNotTry, ZfoPackStateEnum.XMLBinaryNotPacked
                            Dim stream As New MemoryStream(Binary)
                            xml = New Xml.XmlDocument
                            xml.Load(stream)
                            dmFile.Item = xml.DocumentElement
                        Case ZfoPackStateEnum.XMLBinaryPacked
                            Binary = Fncs.Decompress(Binary, 0, Binary.Length, Binary_orgSize)
                            Dim stream As New MemoryStream(Binary)
                            xml = New Xml.XmlDocument
                            xml.Load(stream)
                            dmFile.Item = xml.DocumentElement
                    End Select
                    msg.dmFiles(i) = dmFile
                Next
            End If

            Return msg
        End Function

        ''' <summary>
        ''' Reports the send outcome to the database. Success sends state 1 with no error text;
        ''' failure sends state 0 with the exception message. ExternalId, MsgId and the service id
        ''' go with it, and the service id is Nothing when sending failed. A WebException returns
        ''' early after one progress unit without calling the procedure. A failing finalize call is
        ''' logged, not thrown, so the loop goes on.
        ''' </summary>
        Private Sub FinalizeMessage(dbConnector As DatabaseConnector, msgInfo As MsgInfo)
            Dim result As Results.StmtStoredProcedureResult
            Dim prms As Object()
            Dim sendStav As Byte
            Dim errorMessage As String
            If msgInfo.Ex Is Nothing Then
                '***OK -> odesláno
                sendStav = 1
                errorMessage = Nothing
            Else
                '***ERROR
                sendStav = 0
                errorMessage = msgInfo.Ex.Message
                If TypeOf msgInfo.Ex Is System.Net.WebException Then
                    _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
                    _log.OperationEventWrite(LoggerMsgTypeEnum.Error, $"Zpráva ExternalId = {msgInfo.ExternalId} MsgId = {msgInfo.MsgId}", msgInfo.Ex)
                    Return
                End If
            End If

            prms = {msgInfo.ExternalId, msgInfo.MsgId, msgInfo.Id, sendStav, errorMessage}
            result = dbConnector.ExecuteSP("DataboxSendMessagesFinalizeSp", SqlParamValue.CreateParams(prms), True, 60, _interOp)
            ' Progress unit for the finalize step, added whether or not the procedure succeeded.
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.ProgressBarAdd1ToValue, Nothing)
            If result.State <> SqlStmtStateEnum.OK Then
                _log.OperationEventWrite($"Zpráva ExternalId = {msgInfo.ExternalId} MsgId = {msgInfo.MsgId} se nepodařila finalizovat.", result)
            End If
        End Sub

        ''' <summary>
        ''' Records the run's outcome and notifies the caller. Only the Info type counts as success;
        ''' Warning, Error and Critical store false. The exception is written as a log event only
        ''' when one is given, so a finish without an exception leaves just the label text and
        ''' WriteEnd.
        ''' </summary>
        Private Sub FinishWithException(type As LoggerMsgTypeEnum, msg As String, fex As Exception)
            _opException = fex
            _opMessage = msg
            _opState = IIf(type = LoggerMsgTypeEnum.Info, True, False)
            If Not fex Is Nothing Then _log.OperationEventWrite(type, _opMessage, fex)
            _interOp.WorkerSetMessage(0, WorkerMessageTypeEnum.LabelInfo1Text, _opMessage)
            _log.WriteEnd(_opMessage)
            ' The flag passed on is true only for an Info finish without a stop request. For
            ' example, a Critical finish passes false.
            _interOp.WorkerFinishedWork(_opState AndAlso Not _callStop, _opMessage, _opException)
        End Sub

        ''' <summary>
        ''' Carries one message through the send path: ExternalId from the list row, MsgId from the
        ''' store procedure's returned parameter, the built service input, and either the service id
        ''' or the send exception, which FinalizeMessage turns into state 1 or 0.
        ''' </summary>
        Friend Class MsgInfo
            Property ExternalId As Integer
            Property MsgId As Integer
            Property Id As String
            Property Ex As Exception
            Property Msg As tMessageCreateInput
        End Class

    End Class

End Namespace
